''' <summary>
''' An entity that can stand as a term of an equation (a cutset term, for example). It adds nothing to
''' <see cref="IEntity"/>: its implementers inherit their IEntity implementation from <see cref="Entity"/>.
''' </summary>
Public Interface IEquationTerm
	Inherits IEntity
End Interface

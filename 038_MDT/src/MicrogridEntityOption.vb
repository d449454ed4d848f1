Imports Common
Imports Common.Entities
Imports Common.Util

''' <summary>
''' A generic model entity technology option whose entity belongs to a microgrid.
''' </summary>
<TypeNameAttribute("microgrid entity option")>
Public MustInherit Class MicrogridEntityOption(Of EntityT As IEntity) : Inherits ModelEntityOption(Of EntityT)

#Region "Instance Properties and Methods"

  ''' <inheritdoc/>
  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of MicrogridEntityOption(Of EntityT))(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' The microgrid into which this option can be installed.
  ''' </summary>
  Public ReadOnly Property Microgrid As Microgrid
    Get
      ' Converts the base model to Microgrid; the constructors only accept a Microgrid, so the
      ' conversion holds.
      Return myModel
    End Get
  End Property

#End Region 'Instance Properties and Methods

#Region "Constructors and Generators"

  ''' <summary>
  ''' Constructor for a microgrid entity technology option.
  ''' </summary>
  ''' <param name="forMG">The microgrid into which the new option should be installed.</param>
  ''' <param name="forEnt">The entity corresponding to this option.</param>
  ''' <param name="sid">StringID of new option if given.</param>
  Public Sub New(forMG As Microgrid, forEnt As EntityT, Optional sid As String = Nothing)
    ' The microgrid is passed as the model, which is what makes the Microgrid property's
    ' conversion valid.
    MyBase.New(forMG, forEnt, sid)
  End Sub

  ''' <summary>
  ''' Copy constructor for this microgrid entity technology option.
  ''' </summary>
  ''' <param name="copy">The option to copy.</param>
  ''' <param name="copyUID">If true, copies copy's UID as well.</param>
  Public Sub New(copy As MicrogridEntityOption(Of EntityT), Optional copyUID As Boolean = True)
    ' Copies into the source option's own microgrid.
    Me.New(copy, copy.Microgrid, copyUID)
  End Sub

  ''' <summary>
  ''' Copy constructor for this microgrid entity technology option.
  ''' </summary>
  ''' <param name="copy">The option to copy.</param>
  ''' <param name="forMG">The microgrid into which this option is being installed.</param>
  ''' <param name="copyUID">If true, copies copy's UID as well.</param>
  Public Sub New(copy As MicrogridEntityOption(Of EntityT), forMG As Microgrid, Optional copyUID As Boolean = True)
    MyBase.New(copy, forMG, copyUID)
  End Sub

#End Region ' Constructors and Generators

End Class 'MicrogridEntityOption

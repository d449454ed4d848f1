' Represents line choices in a microgrid design. Each option is tied to one line of its microgrid
' and is installed or priced through a specification suboption carrying a LineSpec. After loading,
' ResolveAllReferences finds the line by its stored ID among the microgrid's lines.
Imports Common
Imports TMO = DRANONO

''' <summary>
''' A class to represent options for lines in a microgrid design problem.
''' </summary>
<Util.TypeName("line design option")> _
Public Class LineOption

    Inherits MicrogridEntityOption(Of Line)    

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Util.UtilFuncs.GetTypeName(Of LineOption)(Me, "Name")
        End Get
    End Property

#Region "Installation"

    Public Overrides Sub Install(ByVal subOpt As TMO.ModelTechnologySuboption, ByVal into As MicrogridRealization)
        ' Lines are looked up on the microgrid itself rather than on busses, so the
        ' microgrid-level helper is used. Its callbacks either remove the line or assign the given
        ' spec.
        InstallMicrogridEntitySpec(Of Line, LineOption, LineSpec)(Entity, Me, subOpt, into, Sub(b, ent) b.RemoveLine(ent), Sub(b, ent, spec) b.LineSpecification(ent) = spec)
    End Sub

#End Region

#Region "Cost"

    Public Overrides Function ComputePurchaseCost(ByVal subOpt As TMO.ModelTechnologySuboption) As Decimal
        Dim s As SpecificationSuboption(Of LineSpec) = TryCast(subOpt, SpecificationSuboption(Of LineSpec))
        ' Any suboption not carrying a LineSpec is rejected with an error naming its actual type.
        If (s Is Nothing) Then Throw New Common.Exceptions.ApplicationError("A LineOption was asked to compute purchase cost for a non SpecificationSuboption(Of LineSpec) (Type was " & subOpt.GetType.Name & ").")
        ' Line capital cost has its own helper, which takes the line and the chosen spec.
        Return UtilFuncs.ComputeCapitalLineCost(Entity, s.Specification)
    End Function

#End Region

#Region "Cloning and resolution"

    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As Entities.IEntity
        Return New LineOption(Me, copyUID)
    End Function

    Public Overrides Function Clone(ByVal forModel As TMO.Model, Optional ByVal copyUID As Boolean = False) As TMO.IModelEntity
        'Have to override this too, since microgrid entity options can only be cloned to a microgrid model
        Dim mgModel As Microgrid = TryCast(forModel, Microgrid)
        ' Only a Microgrid can host the clone, and any other model raises an error naming both
        ' entities.
        If (mgModel Is Nothing) Then Throw New Common.Exceptions.ApplicationError("Attempt made to clone " & Me.GetTypeAndIDString & " for " & forModel.GetTypeAndIDString & " which is not a Microgrid")
        Return New LineOption(Me, mgModel, copyUID)
    End Function

    Public Overrides Sub ResolveAllReferences()

        MyBase.ResolveAllReferences()

        If (_resDat Is Nothing) Then Return

        Dim l As Line = Nothing

        ' If the ID is not among the microgrid's lines, _resDat stays set and the entity remains
        ' unbound.
        If (Me.Microgrid.Lines.TryGetItem(_resDat.EntityID, l)) Then

            Me.SetEntity(l)
            _resDat = Nothing

        End If

    End Sub

#End Region

#Region "Construction"

    Public Sub New(ByVal forGrid As Microgrid)

        ' No line is bound yet, and ResolveAllReferences or a later SetEntity can supply it.
        MyBase.New(forGrid, Nothing)

    End Sub

    Public Sub New(ByVal forGrid As Microgrid, ByVal forLine As Line)
        MyBase.New(forGrid, forLine)
    End Sub

    Public Sub New(ByVal copy As LineOption, ByVal forGrid As Microgrid, Optional ByVal copyUID As Boolean = True)
        MyBase.New(copy, forGrid, copyUID)
    End Sub

    ''' <summary>
    ''' Constructs a copy of the input line option for the same microgrid as the input.
    ''' </summary>
    Public Sub New(ByVal copy As LineOption, Optional copyUID As Boolean = True)
        ' Copies onto the source's own microgrid. Here copyUID defaults to True, whereas Clone
        ' passes False unless told otherwise.
        Me.New(copy, copy.Model, copyUID)
    End Sub

#End Region

End Class

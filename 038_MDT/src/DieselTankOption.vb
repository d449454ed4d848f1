<Common.Util.TypeName("diesel tank design option")>
Public Class DieselTankOption
    Inherits MicrogridEntityOption(Of DieselTank)

#Region "Properties"

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of DieselTankOption)(Me, "Name")
        End Get
    End Property
#End Region

#Region "Methods"

    ''' <summary>
    ''' Diesel tanks are found in the grid's own DieselTanks list, not on a bus, so this uses the
    ''' microgrid-level installer. Inverters and gas generators use the bus one. The lambdas supply
    ''' the tank-specific removal and specification setter.
    ''' </summary>
    Public Overrides Sub Install(subOpt As DRANONO.ModelTechnologySuboption, into As MicrogridRealization)
        ' Install the entity, and set the buses if needed.
        InstallMicrogridEntitySpec(Of DieselTank, DieselTankOption, DieselTankSpec)(Me.Entity, Me, subOpt, into,
                            Sub(b, ent) b.RemoveDieselTank(ent),
                            Sub(b, ent, spec) b.DieselTankSpecification(ent) = spec)
    End Sub

    Public Overrides Function ComputePurchaseCost(subOpt As DRANONO.ModelTechnologySuboption) As Decimal

        ' Cast the suboption to a specification suboption so we can get its specification (can't use Option.Specification because the 
        ' point of this function is that we don't *have* the option installed).
        Dim specCast = TryCast(subOpt, SpecificationSuboption(Of DieselTankSpec))

        ' If we failed to do that then throw an exception because we can't find the capital cost without knowing its specification
        If specCast Is Nothing Then
            Throw New Common.Exceptions.ApplicationError("A DieselTankOption was asked to compute purchase cost for a non " &
                                                    "SpecificationSuboption(Of DieselTankSpec) (Type was " & subOpt.GetType().Name & ").")
        End If

        ' The price pairs this option's tank with the suboption's spec, so one option can be
        ' priced under each candidate spec without being installed.
        Return UtilFuncs.ComputeCapitalCost(Of DieselTankSpec)(Me.Entity, specCast.Specification)

    End Function

#End Region

#Region "Cloning and Copying"

    ' Returns a deep copy of this option (but not its parents).  The UID is retained if and only if copyUID is true.
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
        ' The copy stays attached to this option's own model. Use the other overload to copy into
        ' another grid.
        Return New DieselTankOption(Me, copyUID)
    End Function

    ''' <summary>
    ''' Creates a copy of this object but for a potentially different model. The copy is a deep copy
    ''' for which parents are appropriately set.  UID's are copied only if copyUID is true.
    ''' </summary>
    ''' <param name="forModel">the model for which the copy will be made</param>
    ''' <param name="copyUID">True if this entity's UID should be copied in the new clone</param>
    ''' <returns>The deep copy</returns>
    Public Overrides Function Clone(forModel As DRANONO.Model, Optional copyUID As Boolean = False) As DRANONO.IModelEntity
        ' A model that is not a Microgrid becomes an ApplicationError here instead of a null grid
        ' reaching the base constructor.
        Dim grid As Microgrid = TryCast(forModel, Microgrid)
        If grid Is Nothing Then
            Throw New Common.Exceptions.ApplicationError("Attempt made to clone " & GetTypeAndIDString() & " for " & forModel.GetTypeAndIDString() & " which is not a " &
                                    "Microgrid")
        End If
        Return New DieselTankOption(Me, grid, copyUID)
    End Function

    ''' <summary>
    ''' Resolves any type(s) of data which were not serialized, so could not be resolved
    ''' by the deserialization process. DeserializadData should be set to null in the end.
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        ' Resolve the diesel tank if necessary
        If Me._resDat IsNot Nothing Then
            Dim tank As DieselTank = Nothing
            ' If no tank has the saved EntityID, _resDat stays set and the entity stays unset.
            If Me.Microgrid.DieselTanks.TryGetItem(Me._resDat.EntityID, tank) Then
                Me.SetEntity(tank)
                Me._resDat = Nothing
            End If
        End If
    End Sub

#End Region

#Region "Constructors"

    ''' <summary>
    ''' The entity starts as Nothing until SetEntity is called, for example by ResolveAllReferences.
    ''' </summary>
    Public Sub New(forGrid As Microgrid)
        MyBase.New(forGrid, Nothing)
    End Sub

    Public Sub New(forGrid As Microgrid, forTank As DieselTank)
        MyBase.New(forGrid, forTank)
    End Sub

    Public Sub New(copy As DieselTankOption, forGrid As Microgrid, Optional copyUID As Boolean = True)
        MyBase.New(copy, forGrid, copyUID)
    End Sub

    ''' <summary>
    ''' Unlike Clone, this defaults copyUID to True, so a direct New keeps the UID. A model that is
    ''' not a Microgrid fails the DirectCast with InvalidCastException, not ApplicationError.
    ''' </summary>
    Public Sub New(copy As DieselTankOption, Optional copyUID As Boolean = True)
        Me.New(copy, DirectCast(copy.Model, Microgrid), copyUID)
    End Sub

#End Region

End Class

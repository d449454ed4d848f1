Imports System.Numerics
Imports DRANONO
Imports Common.Logging
Imports Common.Undoing
Imports Common.Collections

''' <summary>
''' A transformer used within the context of a modeling domain.
''' </summary>
<Common.Util.TypeNameAttribute("transformer")>
Public Class Transformer
    Inherits SpecifiedUnreliableFragileMicrogridNodeEntity(Of TransformerSpec)
    Implements IGridComponent

    ''' <summary>
    ''' A counting log for this and its derived classes.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(Transformer), False)

    ''' <summary>
    ''' Class-defined wye-wye transformer styles.
    ''' </summary>
    Public Enum StyleEnum As Byte
        Wye
    End Enum
    Private Enum ERRS
        UNDERSIZED
        UNOWNED
    End Enum


    ''' <summary>
    ''' Runs once before the type is first used. The UNOWNED prototype must be in place before
    ''' CheckIsOwned adds that entry.
    ''' </summary>
    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.UNOWNED) =
            MakePrototype(
                LogCategories.Information,
                "{0} is not part of a microgrid or a microgrid design option.",
                "This can happen when a transformer is created but not explicitly added to a microgrid or microgrid design option.",
                {"The type and name of the this generator."}
            )
        LOGENTMGR.AssertEntityType(GetType(Transformer))
    End Sub

    ''' <summary>
    ''' The MODEL.DRIVER that contains this model.
    ''' </summary>
    Protected WithEvents myDriver As Driver

    ''' <summary>
    ''' The TypeName for an Transformer.
    ''' </summary>
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of Transformer)(Me, "Name")
        End Get
    End Property

    ''' <summary>
    ''' Loads the PropertyEntries for this transformer that are sensitive to the site-specific dispatch and financials for this.
    ''' </summary>
    ''' <param name="pe">The PropertyEntry to load those entries into.</param>
    ''' <param name="sr">The optional SiteRealization to pull the customized data from.</param>
    Public Overrides Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing)
        MyBase.LoadPropertyEntries(pe, sr)

        Dim mr As MicrogridRealization = sr?(Microgrid)
        Dim trs As CapacityLimitedUnreliableOperablePowerflowStatistics = mr?.TransformerStatistics(Me)
        ' A non-null trs implies that sr and mr are non-null, so sr.PowerUtilityStatistics is
        ' safe here. When sr is Nothing or has no realization for this microgrid, only the
        ' base entries are loaded.
        If trs IsNot Nothing Then trs.LoadCapacityLimitedUnreliableOperablePowerflowStatisticsPropertyEntries(Of FailureMode)(Me, mr.TransformerSpecification(Me), sr.PowerUtilityStatistics, pe, "Failure Statistics", "Operating Statistics", True)
    End Sub

    ''' <summary>
    ''' Gets the TransformerSpec for this transformer from the given SiteRealization.
    ''' </summary>
    ''' <param name="fromSR">The optional SiteRealization to get site-specific data from.</param>
    ''' <returns>The TransformerSpec for this in the given SiteRealization, or Nothing if none is given.</returns>
    Public Overrides Function GetChosenSpecification(fromSR As SiteRealization) As TransformerSpec
        ' Returns Nothing when fromSR is Nothing or holds no realization for this
        ' transformer's microgrid.
        Dim mr As MicrogridRealization = fromSR?(Microgrid)
        Return mr?.TransformerSpecification(Me)
    End Function

    ''' <summary>
    ''' The minimum number of conections required to be made to this transformer for it to be considered to be connected.
    ''' </summary>
    Public Overrides ReadOnly Property MinConnections As Integer
        Get
            ' A transformer with fewer than two connections is not counted as connected.
            Return 2
        End Get
    End Property

    ''' <summary>
    ''' This always returns EMPTY_LOG. Connections between two Transformers are not appropriate in a mircogrid topology.
    ''' </summary>
    ''' <param name="other">The IMicrogridNode to test.</param>
    ''' <returns>Whether this IMicrogridNode can be connected to from this.</returns>
    Default Public Overrides ReadOnly Property TestCanBeConnectedToByPath(other As IMicrogridNode) As Log
        Get
            ' Every other node gets the same EMPTY_LOG, and other is never examined.
            Return EMPTY_LOG
        End Get
    End Property

    ''' <summary>
    ''' The NullSpecification for this SiteEntity.
    ''' </summary>
    Public Overrides ReadOnly Property NullSpecification As Specification
        Get
            Return Driver.INSTANCE.NullTransformerSpec
        End Get
    End Property

    ''' <summary>
    ''' The AllSpecifications that could AllowableSpecifications for this SiteEntity.
    ''' </summary>
    Public Overrides ReadOnly Property AllSpecifications As IEnumerable(Of Specification)
        Get
            Return Driver.INSTANCE.TransformerSpecifications
        End Get
    End Property

    ''' <summary>
    ''' Gets all the LogEntryPrototypes associated with this instance of an Entity.
    ''' </summary>
    ''' <param name="into">The List to fill with the prototypes.</param>
    Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' Registers all the LogEntries for this Entity and it's derived Entitys.
    ''' </summary>
    ''' <param name="reg">The LogEntryRegistry to register them into.</param>
    Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        ' Shared methods are not dispatched through inheritance, and Shadows hides the base
        ' version. The chain therefore has to be called explicitly, registering the base
        ' entries before this type's own.
        SpecifiedUnreliableFragileSiteEntity(Of TransformerSpec).RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

    ''' <summary>
    ''' Compresses the specialized log entries of this type so there are no entries with fewer occurrences than the given threshold.
    ''' </summary>
    ''' <param name="errLog">The log containing the log entries assumed to contain CapacityLimitedUnreliableOperablePowerflowStatistics for this transformer.</param>
    ''' <param name="entTypeName">The name of the type of object that will be used to call the particular type.</param>
    ''' <param name="threshold">The threshold such that any possibility with fewer occurrences will be removed.</param>
    Public Shared Shadows Sub CompressLogEntries(errLog As Log, Optional entTypeName As String = "transformers", Optional threshold As Integer = 10)
        ' Entries for possibilities seen fewer than threshold times are dropped. With the
        ' default of 10, a possibility seen 9 times is removed and one seen 10 times is kept.
        SpecifiedUnreliableFragileSiteEntity(Of TransformerSpec).CompressLogEntries(errLog, entTypeName, threshold)
    End Sub

    ''' <summary>
    ''' Add this transformer to its microgrid.
    ''' </summary>
    ''' <param name="into">The microgrid to add this transformer into.</param>
    ''' <param name="undos">The optional IUndoPack to which any Undoables that implrement this change should be added.</param>
    Public Overrides Sub Install(into As Microgrid, Optional undos As IUndoPack = Nothing)
        ' The ID is regenerated against the transformers already in the target microgrid
        ' before this one is added, so the added entry does not clash with an existing name.
        Me.StringID = Common.Identified.UtilFuncs.GenerateTempName(Me.StringID, 1, into.Transformers, True, False)
        into.Transformers.Add(Me, undos)
    End Sub

    ''' <summary>
    ''' Adds this SiteEntity to the given site.
    ''' </summary>
    ''' <param name="into">Site to install this SiteEntity into.</param>
    ''' <param name="undos">The optional IUndoPack to which any Undoables that implrement this change should be added.</param>
    Public Overrides Sub Install(into As Site, Optional undos As IUndoPack = Nothing)
        InstallMicrogridEntity(Me, into, "Transformer", undos)
    End Sub

    ''' <summary>
    ''' Whether this entity is in a ComplexOption.
    ''' </summary>
    Public ReadOnly Property IsInComplexOption As Boolean Implements IGridComponent.IsInComplexOption
        Get
            ' The design options are searched on every access, so this result is never cached.
            Return ComplexOption IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Gets the ComplexOption to which this ComplexGridComponent belongs.
    ''' </summary>
    Public ReadOnly Property ComplexOption As IComplexOption Implements IGridComponent.ComplexOption
        Get
            Return FindMicrogridEntityComplexOption(Me, Function(mdo As MicrogridDesignOption) mdo.Transformers)
        End Get
    End Property

    ''' <summary>
    ''' Makes a new ModelTechnologyOption given its ModelTechnology.
    ''' </summary>
    '''<returns>The new ModelTechnologyOption.</returns>
    Public Overrides Function MakeTechnologyOption() As ModelTechnologyOption
        ' With fewer than two allowable specifications there is nothing to choose between, so
        ' no option is built. Callers must handle Nothing.
        If Specifications.Count < 2 Then Return Nothing
        Dim into As TransformerOption = New TransformerOption(myMicrogrid, Me)
        ConditionTechnologyOption(into)

        ' Adds one suboption per allowable specification; for example, three specs give three
        ' suboptions.
        MakeAllSuboptions(into)

        Return into
    End Function

    ''' <summary>
    ''' Gets an IEnumerable version of the given complex Voltage.
    ''' </summary>
    ''' <returns>An IEnumerable version of the given complex Voltage.</returns>
    Public Function TransformedVoltages() As IEnumerable(Of Complex)
        ' Paths are searched again on every call, so the voltages follow the microgrid
        ' topology as it is at call time.
        Return FindAllVoltages(FindAllPaths(myMicrogrid, Me, False), False)
    End Function

    ''' <summary>
    ''' Gets whether every one of this Transformer's AllowableSpecifications all have an impedance 
    ''' </summary>
    ''' <returns>Whether every one of this Transformer's AllowableSpecifications all have an impedance </returns>
    Public ReadOnly Property AllAllowableSpecsHaveImpedance As Boolean
        Get
            ' True only when no allowable specification reports a zero-magnitude impedance.
            Return Not Specifications.HasAnyZeroMagImpedances()
        End Get
    End Property

    ''' <summary>
    ''' Checks if this transformer is owned by its microgrid.
    ''' </summary>
    ''' <param name="errLog">The log to write the problems to if they occur.</param>
    ''' <returns>The LogItemSet containing the problems found.</returns>
    Public Overrides Function CheckIsOwned(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' Belonging to a design option counts as owned even when the microgrid's own
        ' Transformers collection does not list this transformer.
        If IsInComplexOption Then Return errLog
        ' Ownership is checked by GUID, not by instance, so any transformer whose GUID is a
        ' key in Microgrid.Transformers passes, including a clone made with copyUID.
        If Microgrid IsNot Nothing AndAlso Microgrid.Transformers.ContainsKey(GUID) Then Return errLog
        ' The type-and-ID string fills the {0} placeholder of the UNOWNED prototype, with its
        ' first character raised to upper case to start the message.
        LOGENTMGR.AddEntryIf(ERRS.UNOWNED, errLog, Me, Driver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()))

        Return errLog
    End Function

    ''' <summary>
    ''' Clones this IEntity. Calls the other Clone method so derived classes don't need to override this.
    ''' </summary>
    ''' <param name="copyUID">Whether the new Transformer should copy its parent's UID or be given a new one.</param>
    ''' <returns>The cloned Transformer.</returns>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
        Return New Transformer(Me, copyUID)
    End Function

    ''' <summary>
    ''' Clones this Transformer.
    ''' </summary>
    ''' <param name="forMG">The microgrid to give this as a parent.</param>
    ''' <param name="copyUID">Whether the new Transformer should copy its parent's UID or be given a new one.</param>
    ''' <returns>The cloned Transformer.</returns>
    Public Overrides Function Clone(forMG As Microgrid, Optional copyUID As Boolean = False) As IMicrogridEntity
        Return New Transformer(Me, forMG, copyUID)
    End Function

    ''' <summary>
    ''' Resolves the IDependent object references used for dependency injection.
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        ResolveSpecificationReferences(Driver.INSTANCE.TransformerSpecifications)
    End Sub

    ''' <summary>
    ''' Handles when a TransformerSpecification is removed from this Transformer's Driver.
    ''' </summary>
    ''' <param name="sender">The Driver that removed the transfomer spec.</param>
    ''' <param name="args">The ModifiedListWithUndoEventArgs holding the event arguments.</param>
    Private Sub myDriver_RemovedTransformerSpecification(sender As Driver, args As Common.Events.ModifiedListWithUndoEventArgs(Of TransformerSpec)) Handles myDriver.RemovedTransformerSpecification
        Specifications.Remove(args.Item, args.UndoPack)
        ' The baseline is reset in the same undo pack as the removal, so a single undo
        ' restores both the allowable spec and the baseline choice. The comparison is by
        ' reference.
        If args.Item Is BaselineSpecification Then Me.BaselineSpecification(args.UndoPack) = Driver.INSTANCE.NullTransformerSpec
    End Sub

    ''' <summary>
    ''' Makes all suboptions of this TransformerOption.
    ''' </summary>
    ''' <param name="into">The TransformerOption to add the suboptions to.</param>
    Private Sub MakeAllSuboptions(into As TransformerOption)
        If into Is Nothing Then Return
        ' Suboptions follow the enumeration order of Specifications.
        For Each o As TransformerSpec In Specifications
            MakeSuboption(o, into)
        Next
    End Sub

    ''' <summary>
    ''' Add a TransformerSpecSuboption for the given TransformerSpecification into the given TransformerOption.
    ''' </summary>
    ''' <param name="forSpec">The TransformerSpecification to make a suboption for.</param>
    ''' <param name="into">The TransformerOption to add the suboption to.</param>
    Private Sub MakeSuboption(forSpec As TransformerSpec, into As TransformerOption)
        If into Is Nothing Then Return
        into.ModelSuboptions.Add(New TransformerSpecSuboption(into, myMicrogrid, forSpec))
    End Sub

    ''' <summary>
    ''' Creates a new Transformer with blank name and the given parent.
    ''' </summary>
    Public Sub New(mg As Microgrid)
        MyClass.New(mg, String.Empty)
    End Sub

    ''' <summary>
    ''' Creates a new Transformer with the given parent.
    ''' </summary>
    ''' <param name="mg">The Microgrid that is the parent of this Transformer.</param>
    ''' <param name="name">The name for this Transformer.</param>
    Public Sub New(mg As Microgrid, name As String)
        MyBase.New(mg, name)
        ' myDriver must reference the driver so that the WithEvents handler receives
        ' RemovedTransformerSpecification; without it, removing a spec from the driver would
        ' leave it in this transformer's Specifications.
        myDriver = Driver.INSTANCE
        ' A new transformer starts with the null spec as its baseline. This is set after the
        ' base constructor has run.
        BaselineSpecification = Driver.INSTANCE.NullTransformerSpec
    End Sub

    ''' <summary>
    ''' Creates a clone of the given Transformer.
    ''' </summary>
    ''' <param name="copy">The Transformer to clone.</param>
    ''' <param name="copyUID">Whether the new Transformer should copy its parent's UID or be given a new one.</param>
    Public Sub New(copy As Transformer, Optional copyUID As Boolean = False)
        MyClass.New(copy, copy.Microgrid, copyUID)
    End Sub

    ''' <summary>
    ''' Creates a clone of the given Transformer into the given parent.
    ''' </summary>
    ''' <param name="copy">The Transformer to clone.</param>
    ''' <param name="forMG">The Microgrid that is the parent of this Transformer.</param>
    ''' <param name="copyUID">Whether the new Transformer should copy its parent's UID or be given a new one.</param>
    Public Sub New(copy As Transformer, forMG As Microgrid, Optional copyUID As Boolean = False)
        MyBase.New(copy, forMG, copyUID)
        ' A clone needs its own myDriver reference, since WithEvents handlers are bound per
        ' instance and are not carried over from the source.
        myDriver = Driver.INSTANCE
    End Sub

End Class

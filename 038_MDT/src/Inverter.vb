' Models an inverter that sits on a bus (or is installed into a microgrid or site) and holds a
' list of candidate inverter specifications plus a baseline one. Specification and statistics
' lookups go from a site realization to this microgrid's bus realization, then to the entry for
' this inverter. Ownership counts when the inverter is in a complex option or listed in its bus's
' inverter table; otherwise an error is logged. With two or more specifications it builds a
' technology option with one suboption per specification. It listens to the driver singleton so
' that removed specifications leave its list and baseline.
Imports MDT.UtilFuncs
Imports Common.Collections
Imports Common.Undoing
Imports Common.Util
Imports DRANONO

<Common.Util.TypeName("inverter")>
Public Class Inverter
  Inherits SpecifiedUnreliableFragileBusNodeEntity(Of InverterSpec)
  Implements IGridComponent

#Region "Private types"

  ''' <summary>
  ''' Error codes converted to the Integer keys of the shared log entry manager below.
  ''' </summary>
  Private Enum ERRS
    UNOWNED
  End Enum

#End Region 'Private types

#Region "Constructors"

  ''' <summary>
  ''' Runs once for the type, before any instance exists, so the UNOWNED prototype is registered
  ''' before CheckIsOwned can log it; its {0} placeholder takes the type-and-ID string.
  ''' </summary>
  Shared Sub New()
    LOGENTMGR.Prototype(ERRS.UNOWNED) = Common.Logging.UtilFuncs.MakePrototype(
      Common.Logging.LogCategories.Error,
      "{0} is not part of a bus or a bus design option.",
      "This can happen when an inverter is created but not explicitly added to a bus or bus design option.",
      {"The type and name of the this inverter."})
    LOGENTMGR.AssertEntityType(GetType(Inverter))
  End Sub

  Public Sub New(forMG As Microgrid)
    MyBase.New(forMG)
    ' A new inverter starts with the driver's null specification as its baseline, not with one of
    ' the real specifications.
    BaselineSpecification = Driver.INSTANCE.NullInverterSpec
  End Sub

  Public Sub New(forBus As Bus)
    ' Delegates with an empty name, so both bus constructors set up the same baseline.
    Me.New(forBus, String.Empty)
  End Sub

  Public Sub New(forBus As Bus,
                 name As String)
    MyBase.New(forBus, name)
    BaselineSpecification = Driver.INSTANCE.NullInverterSpec
  End Sub

  ''' <summary>
  ''' Copies <paramref name="copy"/> into a new <see cref="Inverter"/>, optinally
  ''' copying the UID as well.
  ''' </summary>
  ''' <param name="copy">The <see cref="Inverter"/> to be copied.</param>
  ''' <param name="copyUID">Whether to copy the UID as well.</param>
  Public Sub New(copy As Inverter,
                 Optional copyUID As Boolean = False)
    ' Passes the source's own bus, so the copy belongs to the same bus as the original.
    Me.New(copy, copy.Bus, copyUID)
  End Sub

  ''' <summary>
  ''' Copies <paramref name="copy"/> into a new <see cref="Inverter"/>, optinally
  ''' copying the UID as well.
  ''' </summary>
  ''' <param name="copy">The <see cref="Inverter"/> to be copied.</param>
  ''' <param name="forBus">The <see cref="Bus"/> that the new inverter will belong
  ''' to.</param>
  ''' <param name="copyUID">Whether to copy the UID as well.</param>
  Public Sub New(copy As Inverter,
                 forBus As Bus,
                 Optional copyUID As Boolean = False)
    MyBase.New(copy, forBus, copyUID)
  End Sub

#End Region 'Constructors

#Region "Private fields"

  Private Shared ReadOnly LOGENTMGR As New Common.Logging.LogEntryManager(Of
                                                 Integer)(GetType(Inverter), False)

#End Region 'Private fields

#Region "Types"

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of Inverter)(Me, "Name")
    End Get
  End Property

  Public Overrides Sub LoadPropertyEntries(pe As PropertyEntry,
                                           Optional sr As SiteRealization = Nothing)
    MyBase.LoadPropertyEntries(pe, sr)
    ' Each ?. stops at Nothing, so with no realization, no microgrid entry or no bus entry, br is
    ' Nothing and only the base entries load.
    Dim br As BusRealization = sr?(Microgrid)?.BusRealization(Bus)
    Dim ss As UnreliableOperableStatistics = br?.InverterStatistics(Me)
    ' ss can only be non-Nothing when br is, so br is safe to dereference here.
    ss?.LoadUnreliableOperablePropertyEntries(Of FailureMode)(Me,
                                                              br.InverterSpecification(Me),
                                                              pe,
                                                              "Failure Statistics",
                                                              "Operating Statistics")
  End Sub

  Public Overrides Function GetChosenSpecification(
      fromSR As SiteRealization) As InverterSpec
    ' Yields Nothing when fromSR is Nothing or has no realization for this microgrid or bus.
    Dim br As BusRealization = fromSR?(Microgrid)?.BusRealization(Bus)
    Return br?.InverterSpecification(Me)
  End Function

  Public Overrides ReadOnly Property MinConnections As Integer
    Get
      Return 2
    End Get
  End Property

  Public Overrides ReadOnly Property NullSpecification As Specification
    Get
      Return Driver.INSTANCE.NullInverterSpec
    End Get
  End Property

  Public Overrides ReadOnly Property AllSpecifications As _
      IEnumerable(Of Specification)
    Get
      Return Driver.INSTANCE.InverterSpecifications
    End Get
  End Property

#Region "IGridComponent"

  Public ReadOnly Property IsInComplexOption As Boolean Implements IGridComponent.IsInComplexOption
    Get
      Return ComplexOption IsNot Nothing
    End Get
  End Property

  Public ReadOnly Property ComplexOption As IComplexOption Implements IGridComponent.ComplexOption
    Get
      ' Searches design options by their Inverters collections; a result of Nothing makes
      ' IsInComplexOption false.
      Return FindBusEntityComplexOption(Of Inverter)(Me, Function(bdo)
                                                          Return bdo.Inverters
                                                        End Function)
    End Get
  End Property

#End Region 'IGridComponent

  Public Overloads Overrides Sub Install(into As Bus,
                                         Optional undos As IUndoPack = Nothing)
    ' The selector names the bus collection the inverter is added to; undos, when given, record
    ' the change.
    InstallBusEntity(Of Inverter)(Me, into, Function(b) b.Inverters, undos)
  End Sub

  Public Overloads Overrides Sub Install(into As Microgrid,
                                         Optional undos As IUndoPack = Nothing)
    InstallBusEntity(Me, into, "Inverter", undos)
  End Sub


#End Region 'Types

#Region "Methods"

  Public Overloads Overrides Sub Install(into As Site, Optional undos As IUndoPack = Nothing)
    InstallMicrogridEntity(Me, into, "Inverter", undos)
  End Sub

  Public Overrides Function MakeTechnologyOption() As ModelTechnologyOption
    ' With fewer than two specifications there is no choice to model; one specification gives
    ' Nothing.
    If Me.Specifications.Count < 2 Then Return Nothing
    Dim result As New InverterOption(Me.myMicrogrid, Me)
    ' The option is conditioned before any suboptions are added to it.
    UtilFuncs.ConditionTechnologyOption(result)
    Me.MakeAllSuboptions(result)
    Return result
  End Function

  ''' <inheritdoc/>
  Public Overrides Function CheckIsOwned(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)
    ' Membership in a complex option counts as owned even when the inverter has no bus.
    If IsInComplexOption Then Return errLog
    ' The bus table is keyed by GUID, so a bus that lists another inverter with equal fields does
    ' not count.
    If Bus IsNot Nothing AndAlso Bus.Inverters.ContainsKey(GUID) Then Return errLog
    ' Capitalises the first letter of the type-and-ID string to fill the {0} of the UNOWNED
    ' message.
    LOGENTMGR.AddEntryIf(ERRS.UNOWNED, errLog,
                         Me,
                         Driver.LogEntryRegistry,
                         Common.Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString()))

    Return errLog
  End Function

  Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
    Return New Inverter(Me, copyUID)
  End Function

  Public Overrides Function Clone(forBus As Bus, Optional copyUID As Boolean = False) As IBusEntity
    Return New Inverter(Me, forBus, copyUID)
  End Function

  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim b As Inverter = TryCast(obj, Inverter)
    ' Uses the = operator below, which compares through the base entity's operator.
    Return b IsNot Nothing AndAlso Me = b
  End Function

  Public Overrides Function [Equals](other As Common.Entities.IEntity,
                                     idMap As Common.Entities.GUIDMapManager) As _
                                 Boolean
    If other Is Me Then Return True
    ' TypeOf on Nothing is False, so a null or non-inverter argument returns False before the base
    ' comparison.
    If Not TypeOf other Is Inverter Then Return False
    Return MyBase.Equals(other, idMap)
  End Function

  Public Overrides Function NonGUIDEquals(other As Common.Identified.IUniquelyIdentified) As Boolean
    If other Is Me Then Return True
    If Not TypeOf other Is Inverter Then Return False
    Return MyBase.NonGUIDEquals(other)
  End Function

  Public Shared Operator =(o1 As Inverter, o2 As Inverter) As Boolean
    ' Casting both sides to the base type makes the base class's = operator run rather than this
    ' one, so the call does not recurse.
    Return CType(o1, SpecifiedUnreliableFragileSiteNodeEntity(Of InverterSpec)) _
           = CType(o2, SpecifiedUnreliableFragileSiteNodeEntity(Of InverterSpec))
  End Operator

  Public Shared Operator <>(o1 As Inverter, o2 As Inverter) As Boolean
    Return Not (o1 = o2)
  End Operator

  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()
    ' Once base references are resolved, specification references are resolved against the
    ' driver's inverter list.
    Me.ResolveSpecificationReferences(Driver.INSTANCE.InverterSpecifications)
  End Sub

  ''' <summary>
  ''' WithEvents is needed for the Handles clause below; each inverter subscribes to the singleton
  ''' driver.
  ''' </summary>
  Protected WithEvents myDriver As Driver = Driver.INSTANCE

  Private Sub myDriver_RemovedInverterSpecification(sender As Driver,
                                                    args As Common.Events.ModifiedListWithUndoEventArgs(Of InverterSpec)) _
                                                      Handles myDriver.RemovedInverterSpecification
    ' Uses the event's undo pack, so an undo of the driver removal also restores this list entry.
    Me.Specifications.Remove(args.Item, args.UndoPack)
    ' Resets the baseline to the null specification so it never keeps a specification the driver
    ' has removed.
    If args.Item Is Me.BaselineSpecification Then
      Me.BaselineSpecification(args.UndoPack) = Driver.INSTANCE.NullInverterSpec
    End If
  End Sub

  Private Sub MakeAllSuboptions(into As InverterOption)
    ' A Nothing option, for example from a failed construction, adds no suboptions.
    If into Is Nothing Then Return
    For Each spec As InverterSpec In Specifications
      Me.MakeSuboption(spec, into)
    Next
  End Sub

  Private Sub MakeSuboption(forspec As InverterSpec,
                            into As InverterOption)
    If into Is Nothing Then Return
    ' Each suboption links the parent option, this microgrid and one specification, so n
    ' specifications give n suboptions.
    into.ModelSuboptions.Add(New InverterSpecSuboption(into, myMicrogrid, forspec))
  End Sub

#End Region 'Methods

End Class

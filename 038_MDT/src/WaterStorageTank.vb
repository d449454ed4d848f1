Option Strict Off

Imports Common.Events
Imports Common.Serialization
Imports Common.Logging
Imports Common.Collections
Imports Common.Units
Imports Common.Units.Managed
Imports Common.Undoing
Imports Common.Entities
Imports Common.Identified
Imports Common.Util
Imports DRANONO
Imports MDT.GUI
Imports System.ComponentModel

#Region "Classes"

''' <summary>
''' Represents water tanks in a site/water network.
''' </summary>
<TypeNameAttribute("water storage tank")>
Public Class WaterStorageTank
  Inherits SpecifiedUnreliableFragileWaterNodeEntity(Of WaterStorageTankSpec)
  Implements IElevated, IGridComponent

  #Region "Events"

    Public Shadows Event ChangingElevation As Common.Events.UtilFuncs.EventHandler(Of IElevated, ModifyingValueEventArgs(Of Double)) Implements IElevated.ChangingElevation
    Public Shadows Event AfterChangingElevation As Common.Events.UtilFuncs.EventHandler(Of IElevated, ModifyingValueEventArgs(Of Double)) Implements IElevated.AfterChangingElevation
    Public Shadows Event ChangedElevation As Common.Events.UtilFuncs.EventHandler(Of IElevated, ModifiedValueWithUndoEventArgs(Of Double)) Implements IElevated.ChangedElevation
    Public Shadows Event ChangeElevationCanceled As Common.Events.UtilFuncs.EventHandler(Of IElevated, ModifyValueCanceledEventArgs(Of Double)) Implements IElevated.ChangeElevationCanceled

    Public Event ChangingInitialLevel As Common.Events.UtilFuncs.EventHandler(Of WaterStorageTank, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingInitialLevel As Common.Events.UtilFuncs.EventHandler(Of WaterStorageTank, ModifyingValueEventArgs(Of Double))
    Public Event ChangedInitialLevel As Common.Events.UtilFuncs.EventHandler(Of WaterStorageTank, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeInitialLevelCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterStorageTank, ModifyValueCanceledEventArgs(Of Double))

  #End Region

  #Region "Private members"

    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) =
        New LogEntryManager(Of Integer)(GetType(WaterStorageTank), False)

    Private Shared ReadOnly INIT_LEV_PROP As System.Reflection.PropertyInfo =
        GetType(WaterStorageTank).GetProperty("InitialLevel", Type.EmptyTypes)
    Private Shared ReadOnly ELEVATION_PROP As System.Reflection.PropertyInfo =
        GetType(WaterStorageTank).GetProperty(ELEV_TAG, Type.EmptyTypes)

    Private Const INIT_LEV_TAG As String = "Initial Level",
                  ELEV_TAG As String = "Elevation"

    ''' <summary>
    ''' Enumeration of error flags
    ''' </summary>
    Private Enum ERRS As Integer

        #Region "Values"

        ''' <summary>
        ''' Flag for warning about a negative initial water level
        ''' </summary>
        NEGATIVE_INITIAL_LEVEL

        ''' <summary>
        ''' Flag for warning about an initial water level that doesn't fit
        ''' within the min and max values of the specifications
        ''' </summary>
        INVALID_INITIAL_LEVEL

        #End Region

    End Enum

    Private Shared ReadOnly ATTRIBUTES As WaterControlAttribute()

  #End Region 

  #Region "Properties"

    ''' <summary>
    ''' Shadows and WithEvents give this class its own handle on the driver singleton, which the
    ''' Handles clause on the specification-removal handler needs.
    ''' </summary>
    Protected Shadows WithEvents myDriver As Driver = Driver.INSTANCE

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Me, "Name")
        End Get
    End Property


    ''' <summary>
    ''' Adds properties of this structure to the PropertyTable
    ''' </summary>
    Public Overrides Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing)
        MyBase.LoadPropertyEntries(pe, sr)
        ' The level is shown under the "Water Level" group in LevelUnits, and the elevation
        ' under "Basic Properties" in ElevationUnits. Both units follow the network's current
        ' unit system.
        pe.AddSubProperty("Initial", InitialLevel, "Water Level",
                          "", PropertyEntry.MakeStyle("", "#,##0.##", LevelUnits),
                          Nothing, Nothing)
        pe.AddSubProperty(ELEV_TAG, Elevation, "Basic Properties",
                          "", PropertyEntry.MakeStyle("", "#,##0.##", ElevationUnits),
                          Nothing,
                          Nothing)
    End Sub

    ''' <summary>
    ''' A WaterStorageTank does not have any reliable specification. Therefore, this function
    ''' always returns Nothing.
    ''' </summary>
    Public Overrides Function GetChosenSpecification(fromSR As SiteRealization) As WaterStorageTankSpec
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns 1, since a water tank must be connected to the network via one connection.
    ''' </summary>
    Public Overrides ReadOnly Property MinConnections() As Integer
        Get
            Return 1
        End Get
    End Property

    ''' <summary>
    ''' Overriden to return the system null specification for water tanks
    ''' </summary>
    Public Overrides ReadOnly Property NullSpecification() As Specification
        Get
            Return Driver.INSTANCE.NullWaterTankSpec
        End Get
    End Property

    ''' <summary>
    ''' Overriden to return water tank specifications.
    ''' </summary>
    Public Overrides ReadOnly Property AllSpecifications() As IEnumerable(Of Specification)
        Get
            Return Driver.INSTANCE.WaterTankSpecifications
        End Get
    End Property

#Region "IElevated"

   ''' <summary>
   ''' <see cref="IElevated.Elevation"/>
   ''' </summary>
   Private _elevation As Double = 0
   Public Overloads Property Elevation() As Double Implements IElevated.Elevation
     Get
           Return _elevation
     End Get
       Set(ByVal value As Double)
           ' Each direct assignment gets its own new undo pack and so becomes a separate undo
           ' step. Use the overload that takes a pack to group several edits.
           Elevation(New UndoPack("")) = value
       End Set
   End Property
   Public Overloads WriteOnly Property Elevation(ByVal undos As IUndoPack) As Double Implements IElevated.Elevation
     Set(ByVal value As Double)
              ' Routes the change through the undo manager, which raises the
              ' Changing/AfterChanging/Changed or Canceled events, records an undo step in the
              ' given pack and applies the value through ResetElevation. ELEV_TAG doubles as
              ' the property name for ELEVATION_PROP and the label in the change description.
              UndoManager.ExecuteUndoablePropertyChange(Of WaterStorageTank, IElevated, Double)(Me, Me,
                                                                                    ELEV_TAG,
                                                                                    _elevation, value,
                                                                                    Sub(v As Double) ResetElevation(v),
                                                                                    ChangingElevationEvent, AfterChangingElevationEvent,
                                                                                    ChangedElevationEvent, ChangeElevationCanceledEvent,
                                                                                    Sub(s) RaisePropertyChanged(s), ELEVATION_PROP,
                                                                                    "elevation change",
                                                                                    Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)(ELEV_TAG, Me, _elevation, value),
                                                                                    undos, Nothing, True)
     End Set
  End Property
    ''' <summary>
    ''' Gets the human-readable description of the elevation property
    ''' </summary>
    Public Shared ReadOnly Property ElevationDescription As String
        Get
            Return UtilFuncs.GetDisplayValue(GetType(WaterStorageTank), ELEV_TAG)
        End Get
    End Property
    ''' <summary>
    ''' <see cref="IElevated.CheckElevation"/>
    ''' </summary>
    Public Overridable Function CheckElevation(Optional ByVal errLog As Log = Nothing) As Log Implements IElevated.CheckElevation
        Return Common.Logging.UtilFuncs.ValidateLog(errLog)
    End Function

    ''' <summary>
    ''' <see cref="IElevated.ElevationUnits"/>
    ''' </summary>
    Public ReadOnly Property ElevationUnits() As Common.Units.Managed.Unit Implements IElevated.ElevationUnits
      Get
          Return ElevationUnits(myWaterNet.UnitSystem)
      End Get
   End Property

    ''' <summary>
    ''' Gets the units of elevation in the given unit system
    ''' </summary>
    ''' <param name="fromSys">The unit system</param>
    Public Shared ReadOnly Property ElevationUnits(ByVal fromSys As Common.Units.Managed.System) As Common.Units.Managed.Unit
      Get
          ' Elevation and water level both use the system's Length unit, so the two always
          ' convert alike.
          Return fromSys.Length
      End Get
   End Property

#End Region

    ''' <summary>
    ''' Gets or sets the initial height of water in the tank
    ''' </summary>
    Private _initLevel As Double = -1
    <EventAffiliatedValueAttribute(), Description("The initial height of water in the tank ({0}).")>
    Public Overloads Property InitialLevel() As Double
        Get
            Return _initLevel
        End Get
        Set(ByVal value As Double)
            ' Like Elevation, a plain assignment gets a fresh undo pack. Pass a pack through
            ' the indexed overload to batch edits.
            InitialLevel(New UndoPack("")) = value
        End Set
    End Property
    Public Overloads WriteOnly Property InitialLevel(ByVal undos As IUndoPack) As Double
        Set(ByVal value As Double)
            ' Unlike the elevation setter, no reset delegate is passed here. The property is
            ' identified by the name "InitialLevel" and INIT_LEV_PROP.
            UndoManager.ExecuteUndoablePropertyChange(Of WaterStorageTank, Double)(Me,
                                                                       "InitialLevel",
                                                                       _initLevel, value,
                                                                       ChangingInitialLevelEvent, AfterChangingInitialLevelEvent,
                                                                       ChangedInitialLevelEvent, ChangeInitialLevelCanceledEvent,
                                                                       Sub(s) RaisePropertyChanged(s), INIT_LEV_PROP,
                                                                       "initial level change",
                                                                       Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)(INIT_LEV_TAG, Me, _initLevel, value),
                                                                       undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' Gets the human-readable description of this property
    ''' </summary>
    Public Shared ReadOnly Property InitialLevelDescription() As String
        Get
            Return UtilFuncs.GetDisplayValue(GetType(WaterStorageTank), "InitialLevel")
        End Get
    End Property

    ''' <summary>
    ''' Checks that the initial level is not negative and fits within the water levels of the specifications
    ''' </summary>
    ''' <param name="errLog">The Log to which error descriptions should be logged</param>
    Public Overridable Function CheckInitialLevel(Optional ByVal errLog As Log = Nothing) As Log
      Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' This check does not stop the range check below, so a negative level can log both
        ' warnings.
        If (_initLevel < 0) Then LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_INITIAL_LEVEL, errLog,
                                                      Me, Driver.LogEntryRegistry,
                                                      FirstCharUpper(GetTypeAndIDString()))

      Dim invalidSpecStrs As String = ""
      Dim firstInvalid As Boolean = False

      ' Spec bounds are converted into the network's current unit system, so they are compared
      ' in the same units as _initLevel.
      Dim sys As Common.Units.Managed.System = myWaterNet.UnitSystem

      For Each ws As WaterStorageTankSpec In Specifications
            ' Null specifications carry no water level bounds, so they are left out of the
            ' range check.
            If ws.IsNull Then Continue For

        Dim minInitLev As Double = ws.ConvertMinWaterLevel(sys)
        Dim maxInitLev As Double = ws.ConvertMaxWaterLevel(sys)

        ' The bounds are inclusive, so a level equal to the min or max passes. With a min of 1
        ' and a max of 5, a level of 0.5 or 6 puts that specification on the list.
        If (_initLevel < minInitLev OrElse _initLevel > maxInitLev) Then
          ' The newline is added only before the second and later entries. Two failing
          ' specifications A and B give a tab, A, a newline, a tab, then B, which fills {1} of
          ' the INVALID_INITIAL_LEVEL message.
          If (firstInvalid) Then invalidSpecStrs &= Environment.NewLine

          invalidSpecStrs &= vbTab & ws.StringID
          firstInvalid = True
        End If
      Next

      If Not String.IsNullOrEmpty(invalidSpecStrs) Then LOGENTMGR.AddEntryIf(ERRS.INVALID_INITIAL_LEVEL, errLog,
                                                                             Me, Driver.LogEntryRegistry,
                                                                             FirstCharUpper(GetTypeAndIDString()),
                                                                             invalidSpecStrs)

      Return errLog
    End Function

    ''' <summary>
    ''' <see cref="Entities.IEntity.ConvertAllUnits"/>
    ''' </summary>
    Public Overrides Sub ConvertAllUnits(ByVal fromSys As Common.Units.Managed.System, ByVal toSys As Common.Units.Managed.System,
                                         Optional ByVal undos As IUndoPack = Nothing)
        ' Both conversions share one undo pack, so a single undo reverts the elevation and the
        ' level together.
        If undos Is Nothing Then undos = New UndoPack("Convert all units from system " & fromSys.ToString() &
                                                      " to system " & toSys.ToString() & ".")

        ' The source system is passed explicitly instead of being read from the network. The
        ' result therefore does not depend on whether the network has already switched to
        ' toSys.
        Elevation(undos) = ConvertElevation(fromSys, toSys)
        InitialLevel(undos) = ConvertInitialLevel(fromSys, toSys)

    End Sub

    ''' <summary>
    ''' Gets the units of the water level in this object's unit system
    ''' </summary>
    Public ReadOnly Property LevelUnits() As Unit
        Get
            Return LevelUnits(myWaterNet.UnitSystem)
        End Get
    End Property

    ''' <summary>
    ''' Gets the units of the water level in the given unit system
    ''' </summary>
    ''' <param name="inSys">The unit system</param>
    Public Shared ReadOnly Property LevelUnits(ByVal inSys As Common.Units.Managed.System) As Unit
        Get
            Return inSys.Length
        End Get
    End Property

    Public Overloads Function ConvertElevation(ByVal toSys As Common.Units.Managed.System) As Double Implements IElevated.ConvertElevation
        Return ConvertElevation(myWaterNet.UnitSystem, toSys)
    End Function

    Public Overloads Function ConvertElevation(ByVal fromSys As Common.Units.Managed.System,
                                                 ByVal toSys As Common.Units.Managed.System) As Double Implements IElevated.ConvertElevation

        Return ConvertElevationValue(Elevation, fromSys, toSys)
    End Function

    Public Overloads Function ConvertInitialLevel(ByVal toSys As Common.Units.Managed.System) As Double
        Return ConvertInitialLevel(myWaterNet.UnitSystem, toSys)
    End Function

    Public Overloads Function ConvertInitialLevel(ByVal fromSys As Common.Units.Managed.System,
                                                 ByVal toSys As Common.Units.Managed.System) As Double

        Return ConvertInitialLevelValue(InitialLevel, fromSys, toSys)
    End Function

    Public Shared Overloads Function ConvertElevationValue(ByVal value As Double,
                                                           ByVal fromSys As Common.Units.Managed.System,
                                                           ByVal toSys As Common.Units.Managed.System) As Double

        Return ConvertValue(value, fromSys, toSys, Function(sys As Common.Units.Managed.System) ElevationUnits(sys), 6)
    End Function

    Public Shared Overloads Function ConvertInitialLevelValue(ByVal value As Double,
                                                               ByVal fromSys As Common.Units.Managed.System,
                                                               ByVal toSys As Common.Units.Managed.System) As Double

        Return ConvertValue(value, fromSys, toSys, Function(sys As Common.Units.Managed.System) LevelUnits(sys), 6)
    End Function

  ''' <summary>
  ''' Indicates whether the water tank is in a ComplexOption
  ''' </summary>
  Public Overridable ReadOnly Property IsInComplexOption() As Boolean Implements IGridComponent.IsInComplexOption
     Get
         Return (Me.ComplexOption IsNot Nothing)
     End Get
  End Property

  ''' <summary>
  ''' Gets the ComplexOption in which this component resides, if any
  ''' </summary>
  Public Overridable ReadOnly Property ComplexOption() As IComplexOption Implements IGridComponent.ComplexOption
     Get
         ' Searched on every call rather than cached, so the result reflects the current
         ' option contents.
         Return FindWaterEntityComplexOption(Of WaterStorageTank)(Me, Function(wndo) wndo.Tanks)
     End Get
  End Property

#End Region

  #Region "Methods"

    Public Overloads Overrides ReadOnly Property WNTRTypeName() As String
        Get
            Return "Tank"
        End Get
    End Property

    ''' <summary>
    ''' Populates the given list of LogEntryPrototypes with the log
    ''' entries that this element may create. Derivation should avoid overriding
    ''' this method where possible. Rather, WaterStorageTankSpecSuboption
    ''' should override this method, calling to base class and adding any
    ''' prototypes that are unique to this class.
    ''' </summary>
    ''' <param name="into">The list to populate</param>
    Public Overrides Sub GetEntryPrototypes(ByVal into As Common.Collections.List(Of LogEntryPrototype))
        ' Base prototypes come first and this class appends only its own two.
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

  ''' <summary>
  ''' Registers all log entries of this class
  ''' </summary>
  ''' <param name="reg">The registry into which the entries are registered</param>
  Public Shared Shadows Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
     ' Shared members are not inherited polymorphically, so the base entries are registered by
     ' naming the base class directly, ahead of this class's own entries.
     SpecifiedUnreliableFragileSiteEntity(Of WaterStorageTankSpec).RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

    ''' <summary>
    ''' Ensures that the state of this element is valid for the simulation.
    ''' </summary>
    ''' <param name="errLog">The log to which verification errors should be written (if any occur).</param>
    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
            ' The base result is kept because the base may create the log when errLog is
            ' Nothing. The tank checks then write into that same log.
            errLog = MyBase.VerifyUsability(errLog)

        ' CheckElevation only validates the log and adds no entries of its own.
        CheckElevation(errLog)
        CheckInitialLevel(errLog)

        Return errLog
    End Function

    Public Overrides ReadOnly Property ControlAttributes As IEnumerable(Of WaterControlAttribute)
        Get
            Return ATTRIBUTES
        End Get
    End Property

    ''' <summary>
    ''' Adds the tank to the network's tanks, renamed if its name is taken there.
    ''' </summary>
    Public Overrides Sub Install(into As WaterNetwork, Optional undos As IUndoPack = Nothing)
        StringID = GenerateTempName(Of WaterStorageTank)(StringID, 1, into.Tanks, True, False)
        into.Tanks.Add(Me, undos)
    End Sub

    ''' <summary>
    ''' A tank belongs to a water network, so it cannot be installed into a site directly.
    ''' </summary>
    Public Overrides Sub Install(into As Site, Optional undos As IUndoPack = Nothing)
        Throw New Common.Exceptions.ApplicationError("A water storage tank cannot be installed into a site without a water network.")
    End Sub

    Public Overloads Overrides Function Clone(ByVal forWn As WaterNetwork, Optional ByVal copyUID As Boolean = False) As IWaterEntity
        Return New WaterStorageTank(Me, forWn, copyUID)
    End Function

    Public Overloads Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
        Return New WaterStorageTank(Me, copyUID)
    End Function

    Public Overrides Function MakeTechnologyOption() As ModelTechnologyOption
        'Water tanks may have one or more suboptions, each representing a single tank type.
        If (Me.Specifications.Count() < 2) Then
          Return Nothing
      Else
          Dim mto As New WaterStorageTankOption(myWaterNet, Me)
          UtilFuncs.ConditionTechnologyOption(mto)
          ' Conditioning happens before the suboptions are added. Each specification in the
          ' list yields one suboption.
          MakeAllSuboptions(mto)

          Return mto
      End If
    End Function

    ''' <summary>
    ''' Indicates whether the state of this instance equals that of the given object
    ''' </summary>
    ''' <param name="obj">The object to compare with</param>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
      ' Type-checks before the cast, so other types return False instead of throwing. Equal
      ' tanks are then decided by the = operator.
      Return (obj Is Me OrElse TypeOf obj Is WaterStorageTank AndAlso
              Me = CType(obj, WaterStorageTank))
    End Function

    Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        ' Reference equality short-circuits before the base comparison, which needs the GUID
        ' map.
        If (Object.ReferenceEquals(other, Me)) Then Return True

        Dim owst As WaterStorageTank = TryCast(other, WaterStorageTank)
        If (owst Is Nothing) Then Return False

        ' The type check runs first, so owst is non-null whenever the fields are compared.
        If (Not MyBase.Equals(other, idMap)) Then Return False

        Return ((owst._elevation = _elevation) AndAlso
                (owst._initLevel = _initLevel))
    End Function

    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If (Object.ReferenceEquals(other, Me)) Then Return True

        Dim owst As WaterStorageTank = TryCast(other, WaterStorageTank)
        If (owst Is Nothing) Then Return False

        ' Same field comparison as the GUID-mapped Equals, but the base check here ignores
        ' GUIDs.
        If (Not MyBase.NonGUIDEquals(other)) Then Return False

        Return ((owst._elevation = _elevation) AndAlso
                (owst._initLevel = _initLevel))
    End Function

    ''' <summary>
    ''' Compare two WaterStorageTank objects for equality
    ''' </summary>
    ''' <param name="o1">The first tank</param>
    ''' <param name="o2">The second tank</param>
    Public Overloads Shared Operator =(ByVal o1 As WaterStorageTank, ByVal o2 As WaterStorageTank) As Boolean
      ' The casts make this call the base class operator. Comparing the tanks directly would
      ' call this same operator again and recurse without end. Only after the base state
      ' matches are the two tank fields compared.
      If (Not (CType(o1, SpecifiedUnreliableFragileSiteNodeEntity(Of WaterStorageTankSpec)) =
               CType(o2, SpecifiedUnreliableFragileSiteNodeEntity(Of WaterStorageTankSpec)))) Then Return False

      Return ((o1._elevation = o2._elevation) AndAlso (o1._initLevel = o2._initLevel))
    End Operator
    ''' <summary>
    ''' Compare two WaterStorageTank objects for inequality
    ''' </summary>
    ''' <param name="o1">The first tank</param>
    ''' <param name="o2">The second tank</param>
    Public Overloads Shared Operator <>(ByVal o1 As WaterStorageTank, ByVal o2 As WaterStorageTank) As Boolean
        ' Defined through = so the two operators cannot disagree.
        Return (Not (o1 = o2))
    End Operator

    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode,
                                        ByVal forAppVersion As System.Version,
                                        Optional ByVal errLog As Log = Nothing) As Log
      errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

      ' "Elevation" and "Initial Level" are the archive keys Deserialize looks up. Renaming
      ' either makes saved tanks load with the 0.0 default.
      into.AddDouble(ELEV_TAG, _elevation)
      into.AddDouble(INIT_LEV_TAG, _initLevel)

      Return errLog
    End Function

    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode,
                                          ByVal forAppVersion As System.Version,
                                          Optional ByVal errLog As Log = Nothing) As Log
      errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

      ' Missing tags fall back to 0.0. A tank loaded from an archive without "Initial Level"
      ' therefore starts at 0, not at the -1 a new tank gets.
      _initLevel = ExtractDouble(from, INIT_LEV_TAG, 0.0, errLog, StringID, "")
        _elevation = ExtractDouble(from, ELEV_TAG, 0.0, errLog, StringID, "")

        Return errLog
    End Function

    ''' <summary>
    ''' Resolves all references within the receiver
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()
        ' The base references are resolved before this class links its specifications against
        ' the driver's tank type list.
        MyBase.ResolveAllReferences()

        'sets reliable specification references
        ResolveSpecificationReferences(Driver.INSTANCE.WaterTankSpecifications)

    End Sub

    ''' <summary>
    ''' Resets the elevation of the Water Storage Tank to the value that is provided
    ''' <param name = "newElev">The new elevation</param>
    ''' </summary>
    Protected Sub ResetElevation(ByVal newElev As Double)
        _elevation = newElev
    End Sub

    ''' <summary>
    ''' Resets the initial water level of the Water Storage Tank to the value that is provided
    ''' </summary>
    ''' <param name = "newLev">The new initial level</param>
    Protected Sub ResetInitialLevel(ByVal newLev As Double)
        _initLevel = newLev
    End Sub

    ''' <summary>
    ''' Keeps the tank's specification list and baseline in step with the driver when a tank
    ''' type is deleted.
    ''' </summary>
    Private Sub myDriver_RemovedWaterStorageTankSpecification(ByVal sender As Driver,
              ByVal args As ModifiedListWithUndoEventArgs(Of WaterStorageTankSpec)) _
          Handles myDriver.RemovedWaterStorageTankSpecification
        ' Both the removal from this tank's list and the baseline reset are recorded in the
        ' undo pack carried by the event.
        Specifications.Remove(args.Item, args.UndoPack)
        ' If the removed type was the baseline, the tank falls back to the system null
        ' specification so the baseline never refers to the removed type.
        If (args.Item Is BaselineSpecification) Then _
            BaselineSpecification(args.UndoPack) = Driver.INSTANCE.NullWaterTankSpec
    End Sub

  ''' <summary>
  ''' Makes all suboptions for this parent
  ''' </summary>
  ''' <param name="into">The option that receives the suboptions</param>
  Private Sub MakeAllSuboptions(ByVal into As WaterStorageTankOption)
     ' Returns without work when no option was built.
     If (into Is Nothing) Then Exit Sub

     For Each wst As WaterStorageTankSpec In Specifications
        MakeSuboption(wst, into)
     Next
  End Sub

  ''' <summary>
  ''' Makes a copy of the receiver (with the exception of the specification)
  ''' into the given ModelTechnologyOption
  ''' </summary>
  ''' <param name="forSpec">The specification for which the suboption is being made</param>
  ''' <param name="into">The option that receives the suboption</param>
  Private Sub MakeSuboption(ByVal forSpec As WaterStorageTankSpec, ByVal into As WaterStorageTankOption)
     If (into Is Nothing) Then Exit Sub

     into.ModelSuboptions.Add(New WaterStorageTankSpecSuboption(into, myWaterNet, forSpec))
  End Sub

  #End Region

  #Region "Constructors"

    ''' <summary>
    ''' Runs before any tank exists, so the prototypes are in place before CheckInitialLevel can
    ''' log against them.
    ''' </summary>
    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.NEGATIVE_INITIAL_LEVEL) =
            Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning,
                                                   "{0} has a negative initial water level value.",
                                                   "The water level in a tank cannot be less than zero.  Please enter a value that is greater than or equal to zero.",
                                                   New String() {"The type and name of this water tank."})
        LOGENTMGR.Prototype(ERRS.INVALID_INITIAL_LEVEL) =
            Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning,
                                                   "{0} has an initial water level value that doesn't fit within the min and max of some of the allowable specifications:" &
                                                   Environment.NewLine & "{1}",
                                                   "The water simulation will fail if a specification value has a min water level that is greater that the initial level or max water level that is less than the initial level.",
                                                   New String() {})
        ' Ties the manager's entries to this class before ATTRIBUTES is built.
        LOGENTMGR.AssertEntityType(GetType(WaterStorageTank))

        ' The same array is returned by ControlAttributes to every caller and tank. FILLTIME
        ' and DRAINTIME carry TimeSpan values, and the other control attributes carry Double
        ' values.
        ATTRIBUTES = {New WaterControlAttribute("DEMAND", GetType(Double)),
                      New WaterControlAttribute("HEAD", GetType(Double)),
                      New WaterControlAttribute("PRESSURE", GetType(Double)),
                      New WaterControlAttribute("LEVEL", GetType(Double)),
                      New WaterControlAttribute("FILLTIME", GetType(TimeSpan)),
                      New WaterControlAttribute("DRAINTIME", GetType(TimeSpan))}
    End Sub

    Public Sub New(ByVal wn As WaterNetwork)
        Me.New(wn, String.Empty)
    End Sub

    Public Sub New(ByVal wn As WaterNetwork, ByVal name As String)
        MyBase.New(wn, name)
    End Sub

    Public Sub New(ByVal copy As WaterStorageTank, Optional ByVal copyUID As Boolean = False)
        ' Keeps the source tank's network.
        Me.New(copy, copy.WaterNetwork, copyUID)
    End Sub

    ''' <summary>
    ''' The base copy runs first. Only the two tank fields are copied here.
    ''' </summary>
    Public Sub New(ByVal copy As WaterStorageTank, ByVal forWN As WaterNetwork, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, forWN, copyUID)

        'Initialization
        _initLevel = copy._initLevel
        _elevation = copy._elevation
    End Sub

  #End Region

End Class

#End Region

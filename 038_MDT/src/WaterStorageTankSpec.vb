' Models a water storage tank specification by adding to Specification a diameter, minimum and
' maximum water levels, a minimum volume, an overflow flag, a shape, and a list of level-volume
' pairs. Each scalar has a plain setter that wraps the value in a fresh UndoPack and forwards it
' to an overload taking an IUndoPack. That overload hands the old and new values, four
' per-property events and a PropertyInfo to UndoManager.ExecuteUndoablePropertyChange. The pair
' list is an ObservableBindingListWithUndo, and the handlers at the end of the class relay its add
' and remove notifications as this spec's own events, with undo records attached. VerifyUsability
' chains the Check methods into one Log using prototypes built in the shared constructor, while
' copying, comparison, unit conversion and serialization each walk the same six fields plus the
' pair list.
Imports Common
Imports Common.Collections
Imports Common.Data
Imports Common.Distributions
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Units.Managed
Imports Common.Util
Imports System.ComponentModel.DataAnnotations
Imports System.Reflection

''' <summary>
''' Each edited value has four events, and the level-volume list has four for add and four for
''' remove: a Changing or Adding event before the edit, an After event right after it, a Changed or
''' Added event carrying undo arguments, and a Canceled event when the edit is vetoed.
''' </summary>
<Common.Util.TypeNameAttribute("water storage tank specification")>
Public Class WaterStorageTankSpec
  Inherits Specification


#Region "Events"

  ''' <summary>
  ''' Event that is raised as a diameter change is attempted.
  ''' </summary>
  Public Event ChangingDiameter As EventHandler(Of WaterStorageTankSpec, ModifyingValueEventArgs(Of Double))

  ''' <summary>
  ''' Event that is raised right after the diameter value is changed.
  ''' </summary>
  Public Event AfterChangingDiameter As EventHandler(Of WaterStorageTankSpec, ModifyingValueEventArgs(Of Double))

  ''' <summary>
  ''' Event that is raised after the diameter value is changed.
  ''' </summary>
  Public Event ChangedDiameter As EventHandler(Of WaterStorageTankSpec, ModifiedValueWithUndoEventArgs(Of Double))

  ''' <summary>
  ''' Event that is raised if diameter changing was canceled.
  ''' </summary>
  Public Event ChangeDiameterCanceled As EventHandler(Of WaterStorageTankSpec, ModifyValueCanceledEventArgs(Of Double))

  ''' <summary>
  ''' Event that is raised when attempting to change the minimum water level.
  ''' </summary>
  Public Event ChangingMinimumWaterLevel As EventHandler(Of WaterStorageTankSpec, ModifyingValueEventArgs(Of Double))

  ''' <summary>
  ''' Event that is raised right after the minimum water level is changed.
  ''' </summary>
  Public Event AfterChangingMinimumWaterLevel As EventHandler(Of WaterStorageTankSpec, ModifyingValueEventArgs(Of Double))

  ''' <summary>
  ''' Event that is raised after the minimum water level is changed.
  ''' </summary>
  Public Event ChangedMinimumWaterLevel As EventHandler(Of WaterStorageTankSpec, ModifiedValueWithUndoEventArgs(Of Double))

  ''' <summary>
  ''' Event that is raised when a change in minimum water level is canceled.
  ''' </summary>
  Public Event ChangeMinimumWaterLevelCanceled As EventHandler(Of WaterStorageTankSpec, ModifyValueCanceledEventArgs(Of Double))

  ''' <summary>
  ''' Event that is raised when attempting to change the maximum water level value.
  ''' </summary>
  Public Event ChangingMaximumWaterLevel As EventHandler(Of WaterStorageTankSpec, ModifyingValueEventArgs(Of Double))

  ''' <summary>
  ''' Event that is raised right after the maximum water level value is changed.
  ''' </summary>
  Public Event AfterChangingMaximumWaterLevel As EventHandler(Of WaterStorageTankSpec, ModifyingValueEventArgs(Of Double))

  ''' <summary>
  ''' Event that is raised after the maximum water level value is changed.
  ''' </summary>
  Public Event ChangedMaximumWaterLevel As EventHandler(Of WaterStorageTankSpec, ModifiedValueWithUndoEventArgs(Of Double))

  ''' <summary>
  ''' Event that is raised when a change in maximum water level is canceled.
  ''' </summary>
  Public Event ChangeMaximumWaterLevelCanceled As EventHandler(Of WaterStorageTankSpec, ModifyValueCanceledEventArgs(Of Double))

  ''' <summary>
  ''' Event that is raised when attempting to change the minimum volume value.
  ''' </summary>
  Public Event ChangingMinimumVolume As EventHandler(Of WaterStorageTankSpec, ModifyingValueEventArgs(Of Double))

  ''' <summary>
  ''' Event that is raised right after the minimum volume value is changed.
  ''' </summary>
  Public Event AfterChangingMinimumVolume As EventHandler(Of WaterStorageTankSpec, ModifyingValueEventArgs(Of Double))

  ''' <summary>
  ''' Event that is raised after the minimum volume value is changed.
  ''' </summary>
  Public Event ChangedMinimumVolume As EventHandler(Of WaterStorageTankSpec, ModifiedValueWithUndoEventArgs(Of Double))

  ''' <summary>
  ''' Event that is raised when a change in minimum volume is canceled.
  ''' </summary>
  Public Event ChangeMinimumVolumeCanceled As EventHandler(Of WaterStorageTankSpec, ModifyValueCanceledEventArgs(Of Double))

  ''' <summary>
  ''' Event that is raised when attempting to change the overflow value.
  ''' </summary>
  Public Event ChangingOverflow As EventHandler(Of WaterStorageTankSpec, ModifyingValueEventArgs(Of Boolean))

  ''' <summary>
  ''' Event that is raised right after the overflow value is changed.
  ''' </summary>
  Public Event AfterChangingOverflow As EventHandler(Of WaterStorageTankSpec, ModifyingValueEventArgs(Of Boolean))

  ''' <summary>
  ''' Event that is raised after the overflow value is changed.
  ''' </summary>
  Public Event ChangedOverflow As EventHandler(Of WaterStorageTankSpec, ModifiedValueWithUndoEventArgs(Of Boolean))

  ''' <summary>
  ''' Event that is raised when a change in overflow is canceled.
  ''' </summary>
  Public Event ChangeOverflowCanceled As EventHandler(Of WaterStorageTankSpec, ModifyValueCanceledEventArgs(Of Boolean))

  ''' <summary>
  ''' Event that is raised when attempting to change the shape value.
  ''' </summary>
  Public Event ChangingShape As EventHandler(Of WaterStorageTankSpec, ModifyingValueEventArgs(Of Shapes))

  ''' <summary>
  ''' Event that is raised right after the shape value is changed.
  ''' </summary>
  Public Event AfterChangingShape As EventHandler(Of WaterStorageTankSpec, ModifyingValueEventArgs(Of Shapes))

  ''' <summary>
  ''' Event that is raised after the shape value is changed.
  ''' </summary>
  Public Event ChangedShape As EventHandler(Of WaterStorageTankSpec, ModifiedValueWithUndoEventArgs(Of Shapes))

  ''' <summary>
  ''' Event that is raised when a change in shape is canceled.
  ''' </summary>
  Public Event ChangeShapeCanceled As EventHandler(Of WaterStorageTankSpec, ModifyValueCanceledEventArgs(Of Shapes))

  ''' <summary>
  ''' Event that is raised as a value is about to be added to the
  ''' level vs. volume list.
  ''' </summary>
  Public Event AddingLevelVsVolumeValue As _
    EventHandler(Of WaterStorageTankSpec, ModifyingListEventArgs(Of Pair(Of Double, Double)))

  ''' <summary>
  ''' Event that is raised right after a level vs. volume value is added.
  ''' </summary>
  Public Event AfterAddingLevelVsVolumeValue As _
    EventHandler(Of WaterStorageTankSpec, ModifyingListEventArgs(Of Pair(Of Double, Double)))

  ''' <summary>
  ''' Event that is raised after a level vs. volume value is added.
  ''' </summary>
  Public Event AddedLevelVsVolumeValue As _
    EventHandler(Of WaterStorageTankSpec, ModifiedListWithUndoEventArgs(Of Pair(Of Double, Double)))

  ''' <summary>
  ''' Event that is raised if addition of value to the vol vs. level list is canceled.
  ''' </summary>
  Public Event AddLevelVsVolumeValueCanceled As _
    EventHandler(Of WaterStorageTankSpec, ModifyListCanceledEventArgs(Of Pair(Of Double, Double)))

  ''' <summary>
  ''' Event that is raised as a level vs. volume value is about
  ''' to be removed from the list.
  ''' </summary>
  Public Event RemovingLevelVsVolumeValue As _
    EventHandler(Of WaterStorageTankSpec, ModifyingListEventArgs(Of Pair(Of Double, Double)))

  ''' <summary>
  ''' Event that is raised right after an level vs. volume value is removed
  ''' </summary>
  Public Event AfterRemovingLevelVsVolumeValue As _
    EventHandler(Of WaterStorageTankSpec, ModifyingListEventArgs(Of Pair(Of Double, Double)))

  ''' <summary>
  ''' Event that is raised after a level vs. volume value is removed.
  ''' </summary>
  Public Event RemovedLevelVsVolumeValue As _
    EventHandler(Of WaterStorageTankSpec, ModifiedListWithUndoEventArgs(Of Pair(Of Double, Double)))

  ''' <summary>
  ''' Event that is raised if removeal of a level vs. volume value is canceled.
  ''' </summary>
  Public Event RemoveLevelVsVolumeValueCanceled As _
    EventHandler(Of WaterStorageTankSpec, ModifyListCanceledEventArgs(Of Pair(Of Double, Double)))

#End Region  'Events

#Region "Literal Message Types"

  ''' <summary>
  ''' Integer-backed keys for LogEntryManager(Of Integer); each of the twelve values is given one
  ''' prototype in the shared constructor, and the Check methods pass these keys to
  ''' LOGENTMGR.AddEntryIf.
  ''' </summary>
  Private Enum ERRS
    ZERO_DIAMETER
    NEGATIVE_DIAMETER
    NEGATIVE_MIN_LEVEL
    ZERO_MAX_LEVEL
    NEGATIVE_MAX_LEVEL
    MAX_LEVEL_LESS_THAN_MIN
    MAX_LEVEL_EQUAL_TO_MIN
    NEGATIVE_MIN_VOLUME
    NEGATIVE_VOLUME_VALUE
    NEGATIVE_LEVEL_VALUE
    DUPLICATE_LEVEL_VALUES
    NO_LEVEL_VS_VOL_VALUES
  End Enum

#End Region  ' Literal Message Types

#Region " Private Members "

  ' Fields
  Private _diameter As Double
  ''' <summary>
  ''' Levels are measured in LevelUnits, which is the Length unit of the spec's UnitSystem;
  ''' CheckMinMaxRelationship compares these two fields directly.
  ''' </summary>
  Private _minLevel As Double
  Private _maxLevel As Double
  Private _overflow As Boolean
  ''' <summary>
  ''' The minimum volume is in VolumeUnits, and CheckMinimumVolume reports it only when negative.
  ''' </summary>
  Private _minVolume As Double
  ''' <summary>
  ''' Shape decides which checks apply: CheckDiameter runs only for Cylindrical, and the
  ''' level-volume checks run only for NonCylindrical.
  ''' </summary>
  Private _shape As Shapes
  ''' <summary>
  ''' Each pair holds the level in First and the volume in Second. Because the field is WithEvents,
  ''' the Handles clauses below follow whatever list the field currently holds, so reassigning it in
  ''' the copy constructor or in Deserialize moves the handlers onto the new list.
  ''' </summary>
  Private WithEvents myLevVsVolVals As ObservableBindingListWithUndo(Of Pair(Of Double, Double))

  ''' <summary>
  ''' Log entry manager for this class.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = _
    New LogEntryManager(Of Integer)(GetType(WaterStorageTankSpec), False)

  ' Properties
  Private Shared ReadOnly DIAMETER_PROP As PropertyInfo = GetType(WaterStorageTankSpec).GetProperty(DIAMETER_TAG, Type.EmptyTypes)
  ''' <summary>
  ''' Passing Type.EmptyTypes selects the parameterless property and not the overload indexed by
  ''' IUndoPack. The name string must match a property declared below, or GetProperty returns
  ''' Nothing.
  ''' </summary>
  Private Shared ReadOnly OVERFLOW_PROP As PropertyInfo = GetType(WaterStorageTankSpec).GetProperty(OVERFLOW_TAG, Type.EmptyTypes)
  ''' <summary>
  ''' The three level and volume properties are looked up by literal names, because their tag
  ''' constants hold the shorter archive keys such as MinWaterLevel and not the property names.
  ''' </summary>
  Private Shared ReadOnly MIN_LEV_PROP As PropertyInfo = GetType(WaterStorageTankSpec).GetProperty("MinimumWaterLevel", Type.EmptyTypes)
  Private Shared ReadOnly MAX_LEV_PROP As PropertyInfo = GetType(WaterStorageTankSpec).GetProperty("MaximumWaterLevel", Type.EmptyTypes)
  Private Shared ReadOnly MIN_VOL_PROP As PropertyInfo = GetType(WaterStorageTankSpec).GetProperty("MinimumVolume", Type.EmptyTypes)
  Private Shared ReadOnly SHAPE_PROP As PropertyInfo = GetType(WaterStorageTankSpec).GetProperty(SHAPE_TAG, Type.EmptyTypes)

#End Region  ' Private Members

#Region " Construction "

  ''' <summary>
  ''' Builds the log entry prototypes for this class.
  ''' </summary>
  Shared Sub New()
    ' Each prototype is keyed by an ERRS value, and {0} is filled with the type and ID string that
    ' the Check method supplies. Error prototypes cover values that cannot occur in a tank, while
    ' Warning prototypes cover zero or equal values that are allowed but describe a tank holding
    ' no water.
    LOGENTMGR.Prototype(ERRS.NEGATIVE_DIAMETER) = MakePrototype(LogCategories.Error, _
      "{0} has a negative diameter.", _
      "A tank cannot have a negative diameter.", _
      New String() {"The type and name of this tank specification."})
    LOGENTMGR.Prototype(ERRS.ZERO_DIAMETER) = MakePrototype(LogCategories.Warning, _
      "{0} has a diameter value of zero.", _
      "Tank diameter values should be greater than 0.  They can be equal to zero if you wish to define a tank that costs money but can store no water. However, be aware that such a tank will not be useful in the analyses carried out by the MDT.", _
      New String() {"The type and name of this tank specification."})
    LOGENTMGR.Prototype(ERRS.NEGATIVE_MIN_LEVEL) = MakePrototype(LogCategories.Error, _
      "{0} has a negative minimum water level.", _
      "A tank cannot have a negative minimum water level.", _
      New String() {"The type and name of this tank specification."})
    LOGENTMGR.Prototype(ERRS.ZERO_MAX_LEVEL) = MakePrototype(LogCategories.Warning, _
      "{0} has a max water level value of zero.", _
      "Tank max water level values should be greater than 0.  They can be equal to zero if you wish to define a tank that costs money but can store no water. However, be aware that such a tank will not be useful in the analyses carried out by the MDT.", _
      New String() {"The type and name of this tank specification."})
    LOGENTMGR.Prototype(ERRS.NEGATIVE_MAX_LEVEL) = MakePrototype(LogCategories.Error, _
      "{0} has a negative maximum water level.", _
      "A tank cannot have a negative maximum water level.", _
      New String() {"The type and name of this tank specification."})
    ' A maximum below the minimum is an Error, but MAX_LEVEL_EQUAL_TO_MIN below is only a Warning;
    ' CheckMinMaxRelationship picks between them with an If/ElseIf, so at most one of the two is
    ' logged.
    LOGENTMGR.Prototype(ERRS.MAX_LEVEL_LESS_THAN_MIN) = MakePrototype(LogCategories.Error, _
      "{0} has a max water level value that is less than its min.", _
      "Tank max water level values must be greater than or equal to the min and should be strictly greater.  You can make them equal if you wish to define a tank that costs money but can store no water. However, be aware that such a tank will not be useful in the analyses carried out by the MDT.", _
      New String() {"The type and name of this tank specification."})
    LOGENTMGR.Prototype(ERRS.MAX_LEVEL_EQUAL_TO_MIN) = MakePrototype(LogCategories.Warning, _
      "{0} has a max water level value that is equal to its min.", _
      "Tank max water level values should be greater than the min level values.  They can be equal if you wish to define a tank that costs money but can store no water. However, be aware that such a tank will not be useful in the analyses carried out by the MDT.", _
      New String() {"The type and name of this tank specification."})
    LOGENTMGR.Prototype(ERRS.NEGATIVE_MIN_VOLUME) = MakePrototype(LogCategories.Error, _
      "{0} has a negative minimum volume.", _
      "Tank volume values cannot be negative.", _
      New String() {"The type and name of this tank specification."})
    ' These four prototypes, NEGATIVE_VOLUME_VALUE through NO_LEVEL_VS_VOL_VALUES, concern the
    ' level-volume curve and are logged only when Shape is NonCylindrical.
    LOGENTMGR.Prototype(ERRS.NEGATIVE_VOLUME_VALUE) = MakePrototype(LogCategories.Error, _
      "{0} has one or more negative volume values.", _
      "The volume values specified for a non-cylindrical tank must be non-negative.", _
      New String() {"The type and name of this water tank specification."})
    LOGENTMGR.Prototype(ERRS.NEGATIVE_LEVEL_VALUE) = MakePrototype(LogCategories.Error, _
      "{0} has one or more negative head values.", _
      "The head values specified for a non-cylindrical tank must be non-negative.", _
      New String() {"The type and name of this water tank specification."})
    LOGENTMGR.Prototype(ERRS.DUPLICATE_LEVEL_VALUES) = MakePrototype(LogCategories.Error, _
      "{0} has one or more duplicate level values in the volume curve.", _
      "The level values specified for a non-cylindrical tank must be unique.", _
      New String() {"The type and name of this water tank specification."})
    LOGENTMGR.Prototype(ERRS.NO_LEVEL_VS_VOL_VALUES) = MakePrototype(LogCategories.Error, _
      "{0} is a non-cylindrical tank but has no level vs. volume values.", _
      "Non-cylindrical tanks must have at least 1 level vs. volume value.", _
      New String() {"The type and name of this water tank specification."})
    LOGENTMGR.AssertEntityType(GetType(WaterStorageTankSpec))
  End Sub

  ''' <summary>
  ''' Creates a new database-connected water storage tank spec built around the row.
  ''' </summary>
  ''' <param name="specRow">The database row containing the data by which to create the
  ''' new water storage tank spec.</param>
  Public Sub New(ByVal specRow As SpecificationDBDataSet.WaterStorageTankSpecsRow)
    ' Calling MyClass.New runs the name constructor, so the pair list exists before any property
    ' below is assigned.
    MyClass.New(specRow.StringID)
    ' The database Guid replaces the one generated during construction, so the spec matches its
    ' row.
    ResetUID(specRow.Guid)  ' Rebuild parent entity to have the same Guid as the database entry
    ' Each assignment goes through a public setter, so it runs the undoable change path and raises
    ' its Changing and Changed events with a throwaway UndoPack.
    Notes = specRow.Notes
    OperationalCost = specRow.OpCost
    Cost = specRow.Cost
    Volume = specRow.Volume
    Weight = specRow.Weight
    Diameter = specRow.Diameter
    MinimumVolume = specRow.MinVolume
    MinimumWaterLevel = specRow.MinWaterLevel
    MaximumWaterLevel = specRow.MaxWaterLevel
    UnitSystem = Specification.FindUnitSystem(specRow.UnitSystem)
    Overflow = specRow.Overflow
    ' The stored integer is cast to Shapes: 0 gives Cylindrical and 1 gives NonCylindrical.
    Shape = CType(specRow.Shape, Shapes)
  End Sub

  ''' <summary>
  ''' Creates a new, zero-initialized tank specification.
  ''' </summary>
  Public Sub New()
    MyBase.New(String.Empty)
    ' The list starts empty; with SortType.Manual, pairs stay in the order added until
    ' SortLevelVsVolumeValues is called.
    myLevVsVolVals = New ObservableBindingListWithUndo(Of Pair(Of Double, Double))(32, SortType.Manual)
  End Sub

  ''' <summary>
  ''' Creates a new, zero-initialized tank specification with the given name.
  ''' </summary>
  ''' <param name="name">The name to assign to the tank specification.</param>
  Public Sub New(ByVal name As String)
    MyBase.New(name)
    myLevVsVolVals = New ObservableBindingListWithUndo(Of Pair(Of Double, Double))(32, SortType.Manual)
  End Sub

  ''' <summary>
  ''' Copy constructor.
  ''' </summary>
  ''' <param name="copy">The tank specification to copy.</param>
  ''' <param name="copyUID">Optional.  Default is false.  If true, then this duplicate will
  ''' have the same UID as the original.  Otherwise, it will have a unique UID.</param>
  Public Sub New(ByVal copy As WaterStorageTankSpec, Optional ByVal copyUID As Boolean = False)
    ' MyBase.New copies the inherited state, and copyUID decides whether the duplicate keeps the
    ' source's UID.
    MyBase.New(copy, copyUID)
    myLevVsVolVals = New ObservableBindingListWithUndo(Of Pair(Of Double, Double))(32, SortType.Manual)
    ' Backing fields are copied directly and not through the setters, so building a copy raises no
    ' change events and records no undo steps.
    _diameter = copy._diameter
    _minLevel = copy._minLevel
    _maxLevel = copy._maxLevel
    _overflow = copy._overflow
    _minVolume = copy._minVolume
    _shape = copy._shape
    ' A new list object is filled from the source list, so later adds or removes on either spec
    ' leave the other's list unchanged. Assigning the WithEvents field attaches this spec's
    ' handlers to the new list.
    myLevVsVolVals = New ObservableBindingListWithUndo(Of Pair(Of Double, Double))(copy.myLevVsVolVals, SortType.Manual)
  End Sub

#End Region  '  Construction

#Region " Properties "

  ''' <summary>
  ''' Gets the type name.
  ''' </summary>
  Public Overrides ReadOnly Property TypeName() As String
    Get
      Return GetTypeName( _
        Me, _
        "Name" _
        )
    End Get
  End Property

#End Region  ' Properties

#Region " Methods "

  Public Overrides Function InstallSelf(Optional undos As Undoing.IUndoPack = Nothing) As Boolean
    ' Installation is delegated to ExecuteInstallSelf against the shared
    ' Driver.INSTANCE.WaterTankSpecifications collection; undos may be Nothing.
    Return ExecuteInstallSelf(Of WaterStorageTankSpec)( _
      Me, _
      Driver.INSTANCE.WaterTankSpecifications, _
      undos _
      )
  End Function

  Public Overrides Function UpdateSelf(Optional undos As Undoing.IUndoPack = Nothing) As Boolean
    ' Uses the same collection as InstallSelf, through ExecuteUpdateSelf.
    Return ExecuteUpdateSelf(Of WaterStorageTankSpec)( _
      Me, _
      Driver.INSTANCE.WaterTankSpecifications, _
      undos _
      )
  End Function

  ''' <summary>
  ''' Method for loading property entries into a list. To be overridden
  ''' as necessary.
  ''' </summary>
  ''' <param name="pe">The property entry into which to load the sub-properties.</param>
  Public Overrides Sub LoadPropertyEntries(ByVal pe As PropertyEntry)
    MyBase.LoadPropertyEntries(pe)
    ' A null spec shows only the base entries.
    If IsNull Then Return

    ' Each style pairs the length display style with the unit abbreviation of the spec's current
    ' UnitSystem, so the labels follow any unit conversion.
    Dim diamUnitAbbrev As String = DiameterUnits.ToUnitString()
    Dim diamStyle As New PropertyStyle(PropertyEntry.LENGTH_STYLE, diamUnitAbbrev)
    Dim lvlUnitAbbrev As String = LevelUnits.ToUnitString()
    Dim lvlStyle As New PropertyStyle(PropertyEntry.LENGTH_STYLE, lvlUnitAbbrev)
    Dim volUnitAbbrev As String = VolumeUnits.ToUnitString()
    Dim volStyle As New PropertyStyle(PropertyEntry.LENGTH_STYLE, volUnitAbbrev)

    pe.AddSubProperty("Tank Shape", GetEnumDisplayValue(Shape, "Name"))
    ' Display mirrors validation: a cylindrical tank shows its diameter, and any other shape shows
    ' its level-volume curve instead.
    If Shape = Shapes.Cylindrical Then
      pe.AddSubProperty(DIAMETER_TAG, Diameter, "", "", diamStyle)
    Else
      ' Each pair is formatted with "0.00", and the unit label lists the level unit first and then
      ' the volume unit, matching the First and Second order of each pair.
      pe.AddSubProperty("Volume vs. Level", FormatPairListToReadonlyStringList(LevelVsVolumeValues, "0.00"), "", "", New PropertyStyle(PropertyEntry.LENGTH_STYLE, lvlUnitAbbrev & ", " & volUnitAbbrev))
    End If
    pe.AddSubProperty("Min Water Level", MinimumWaterLevel, "", "", lvlStyle)
    pe.AddSubProperty("Max Water Level", MaximumWaterLevel, "", "", lvlStyle)
    pe.AddSubProperty("Min Volume", MinimumVolume, "", "", volStyle)
    ' Overflow is shown as the Boolean's ToString text, True or False.
    pe.AddSubProperty(OVERFLOW_TAG, Overflow.ToString())

  End Sub

#End Region  'Methods

#Region " Level vs. Volume Value Methods "

  ''' <summary>
  ''' The live list is returned and not a copy, so adds and removes made through it fire the
  ''' handlers near the end of the class and raise this spec's list events.
  ''' </summary>
  Public ReadOnly Property LevelVsVolumeValues() As IListWithUndo(Of Pair(Of Double, Double))
    Get
      Return myLevVsVolVals
    End Get
  End Property

  Public Sub SortLevelVsVolumeValues()
    ' Sorts the pairs by level ascending, using the PropertyDescriptor for Pair.First from
    ' GetSortProp. For example, [3, 30];[1, 10] becomes [1, 10];[3, 30].
    myLevVsVolVals.ApplySort(GetSortProp, System.ComponentModel.ListSortDirection.Ascending)
    ' The second call passes a Nothing comparer together with SortType.Automatic, after the
    ' ordering by level has been applied.
    myLevVsVolVals.ApplySort(CType(Nothing, System.Collections.Generic.IComparer(Of Pair(Of Double, Double))), SortType.Automatic, Nothing)
  End Sub

  Public Overridable Function CheckHasLevelVsVolumeValues(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    If IsNull Then Return errLog
    ' Only a non-cylindrical tank needs a curve; a Nothing list and an empty list both produce the
    ' same single NO_LEVEL_VS_VOL_VALUES entry.
    If Shape = Shapes.NonCylindrical AndAlso (myLevVsVolVals Is Nothing OrElse myLevVsVolVals.Count = 0) Then
      LOGENTMGR.AddEntryIf(ERRS.NO_LEVEL_VS_VOL_VALUES, errLog, Driver.LogEntryRegistry, _
                          GetTypeAndIDString())
    End If
    Return errLog
  End Function

  Public Overridable Function CheckLevelAndVolumeValues(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    If IsNull Then Return errLog
    ' A cylindrical tank uses its diameter instead of the curve, so its pairs are never examined
    ' here.
    If _shape = Shapes.Cylindrical Then Return errLog

    ' The nullables only record whether some negative value was seen. Any number of negative
    ' levels or volumes therefore yields at most one entry of each kind.
    Dim firstnegvol As Nullable(Of Double) = Nothing
    Dim firstneglev As Nullable(Of Double) = Nothing
    For Each vlp As Pair(Of Double, Double) In LevelVsVolumeValues
      Dim level = vlp.First
      Dim vol = vlp.Second
      ' The loop has no early exit, so every pair is scanned even after a negative value is found.
      If vol < 0.0 Then firstnegvol = vol
      If level < 0.0 Then firstneglev = level
    Next
    If firstneglev IsNot Nothing Then
      LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_LEVEL_VALUE, errLog, Driver.LogEntryRegistry, _
                           GetTypeAndIDString())
    End If
    If firstnegvol IsNot Nothing Then
      LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_VOLUME_VALUE, errLog, Driver.LogEntryRegistry, _
                           GetTypeAndIDString())
    End If
    ' Pairwise search on level alone, which stops at the first match; volumes may repeat freely.
    ' For levels [0, 2, 2], i = 1 and j = 2 compare equal. The comparison uses exact Double
    ' equality, so 2.0 and 2.0000001 do not count as duplicates.
    Dim foundDup As Boolean = False
    For i As Integer = 0 To myLevVsVolVals.Count - 1
      ' With zero or one pair the inner loop never runs and no duplicate entry is added;
      ' CheckHasLevelVsVolumeValues covers the empty case.
      Dim d As Double = myLevVsVolVals(i).First
      For j As Integer = i + 1 To myLevVsVolVals.Count - 1
        Dim dd As Double = myLevVsVolVals(j).First
        If d = dd Then
          foundDup = True
          Exit For
        End If
      Next
      If foundDup Then Exit For
    Next
    If foundDup Then
      LOGENTMGR.AddEntryIf(ERRS.DUPLICATE_LEVEL_VALUES, errLog, Driver.LogEntryRegistry, _
                           GetTypeAndIDString())
    End If
    Return errLog
  End Function

#End Region  ' Level vs. Volume Value Methods

#Region " Diameter Property "

  ''' <summary>
  ''' The same string serves as the property name for the DIAMETER_PROP lookup, as the archive key,
  ''' as the Difference key and as the change description label; renaming it affects all four.
  ''' </summary>
  Private Const DIAMETER_TAG As String = "Diameter"

  <EventAffiliatedValue()>
  Public Overloads Property Diameter() As Double
    Get
      Return _diameter
    End Get
    Set(value As Double)
      ' A plain assignment goes through the undo-aware overload with a fresh, unnamed UndoPack, so
      ' it follows the same event and cancel path as a caller-supplied pack.
      Diameter(New UndoPack("")) = value
    End Set
  End Property

  Public Overloads WriteOnly Property Diameter(ByVal undos As Undoing.IUndoPack) As Double
    Set(ByVal value As Double)
      ' Receives the backing field, the new value, the four diameter events through the ...Event
      ' delegate fields that Visual Basic generates behind each Event declaration, a callback that
      ' raises PropertyChanged, DIAMETER_PROP, and a description built from the old and new
      ' values.
      UndoManager.ExecuteUndoablePropertyChange(Of WaterStorageTankSpec, Double)( _
        Me, _
        DIAMETER_TAG, _
        _diameter, _
        value, _
        ChangingDiameterEvent, _
        AfterChangingDiameterEvent, _
        ChangedDiameterEvent, _
        ChangeDiameterCanceledEvent, _
        Sub(s) RaisePropertyChanged(s), _
        DIAMETER_PROP, _
        "diameter change", _
        Common.Entities.UtilFuncs.BuildChangeDescription(DIAMETER_TAG, Me, _diameter, value), _
        undos _
        )
    End Set
  End Property

  Public Overridable Function CheckDiameter(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    If IsNull Then Return errLog
    ' A non-cylindrical tank may keep any diameter without an entry, because its diameter is not
    ' used for that shape.
    If _shape <> Shapes.Cylindrical Then Return errLog
    ' The two tests cannot both hold: -2 logs only the NEGATIVE_DIAMETER error, 0 logs only the
    ' ZERO_DIAMETER warning, and 3.5 logs nothing.
    If _diameter < 0.0 Then
      LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_DIAMETER, errLog, Me, Driver.LogEntryRegistry, _
                          FirstCharUpper(GetTypeAndIDString()))
    End If
    If _diameter = 0.0 Then
      LOGENTMGR.AddEntryIf(ERRS.ZERO_DIAMETER, errLog, Me, Driver.LogEntryRegistry, _
                          FirstCharUpper(GetTypeAndIDString()))
    End If
    Return errLog
  End Function

#End Region  ' Diameter Property

#Region " Overflow Property "

  Private Const OVERFLOW_TAG As String = "Overflow"

  <EventAffiliatedValue()>
  Public Overloads Property Overflow() As Boolean
    Get
      Return _overflow
    End Get
    Set(ByVal value As Boolean)
      ' Same undo-aware routing as Diameter, applied to the Boolean overflow flag.
      Overflow(New UndoPack("")) = value
    End Set
  End Property

  Public Overloads WriteOnly Property Overflow(ByVal undos As Undoing.IUndoPack) As Boolean
    Set(ByVal value As Boolean)
      UndoManager.ExecuteUndoablePropertyChange(Of WaterStorageTankSpec, Boolean)( _
        Me, _
        OVERFLOW_TAG, _
        _overflow, _
        value, _
        ChangingOverflowEvent, _
        AfterChangingOverflowEvent, _
        ChangedOverflowEvent, _
        ChangeOverflowCanceledEvent, _
        Sub(s) RaisePropertyChanged(s), _
        OVERFLOW_PROP, _
        "overflow change", _
        Common.Entities.UtilFuncs.BuildChangeDescription(OVERFLOW_TAG, Me, _overflow, value), _
        undos _
        )
    End Set
  End Property

  ''' <summary>
  ''' Every Boolean is accepted, so the method only passes errLog through ValidateLog and returns
  ''' it; being Overridable, it keeps a slot in the VerifyUsability sequence for subclasses.
  ''' </summary>
  Public Overridable Function CheckOverflow(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    Return errLog
  End Function

#End Region  ' Overflow Property

#Region " Shape Property "

  ''' <summary>
  ''' The tag is also the archive key, under which Serialize writes the shape as an Int32.
  ''' </summary>
  Private Const SHAPE_TAG As String = "Shape"

  <EventAffiliatedValue()>
  Public Overloads Property Shape() As Shapes
    Get
      Return _shape
    End Get
    Set(ByVal value As Shapes)
      ' Changing Shape does not clear or alter the diameter or the curve; it only decides which of
      ' them the checks and LoadPropertyEntries use.
      Shape(New UndoPack("")) = value
    End Set
  End Property

  Public Overloads WriteOnly Property Shape(ByVal undos As Undoing.IUndoPack) As Shapes
    Set(ByVal value As Shapes)
      UndoManager.ExecuteUndoablePropertyChange(Of WaterStorageTankSpec, Shapes)( _
        Me, _
        SHAPE_TAG, _
        _shape, _
        value, _
        ChangingShapeEvent, _
        AfterChangingShapeEvent, _
        ChangedShapeEvent, _
        ChangeShapeCanceledEvent, _
        Sub(s) RaisePropertyChanged(s), _
        SHAPE_PROP, _
        "shape change", _
        Common.Entities.UtilFuncs.BuildChangeDescription(SHAPE_TAG, Me, _shape, value), _
        undos _
        )
    End Set
  End Property

  ''' <summary>
  ''' Both Shapes values are accepted, so no entry is ever added here.
  ''' </summary>
  Public Overridable Function CheckShape(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    Return errLog
  End Function

#End Region  ' Shape Property

#Region " Minimum Water Level Property "

  <EventAffiliatedValue()>
  Public Overloads Property MinimumWaterLevel() As Double
    Get
      Return _minLevel
    End Get
    Set(ByVal value As Double)
      ' Same undo-aware routing as Diameter.
      MinimumWaterLevel(New UndoPack("")) = value
    End Set
  End Property

  Public Overloads WriteOnly Property MinimumWaterLevel(ByVal undos As Undoing.IUndoPack) As Double
    Set(ByVal value As Double)
      ' The literal name must match the property for the change machinery, and the label "Minimum
      ' Water Level" is the same key that Difference uses for this value.
      UndoManager.ExecuteUndoablePropertyChange(Of WaterStorageTankSpec, Double)( _
        Me, _
        "MinimumWaterLevel", _
        _minLevel, _
        value, _
        ChangingMinimumWaterLevelEvent, _
        AfterChangingMinimumWaterLevelEvent, _
        ChangedMinimumWaterLevelEvent, _
        ChangeMinimumWaterLevelCanceledEvent, _
        Sub(s) RaisePropertyChanged(s), _
        MIN_LEV_PROP, _
        "minimum water level change", _
        Common.Entities.UtilFuncs.BuildChangeDescription("Minimum Water Level", Me, _minLevel, value), _
        undos _
        )
    End Set
  End Property

  Public Overridable Function CheckMinimumWaterLevel(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    If IsNull Then Return errLog
    ' Checked for both shapes; only negative values are reported, so 0 passes.
    If _minLevel < 0.0 Then
      LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_MIN_LEVEL, errLog, Me, Driver.LogEntryRegistry, _
                          FirstCharUpper(GetTypeAndIDString()))
    End If
    Return errLog
  End Function

#End Region  ' Minimum Water Level Property

#Region " Maximum Water Level Property "

  <EventAffiliatedValue()>
  Public Overloads Property MaximumWaterLevel() As Double
    Get
      Return _maxLevel
    End Get
    Set(ByVal value As Double)
      MaximumWaterLevel(New UndoPack("")) = value
    End Set
  End Property

  Public Overloads WriteOnly Property MaximumWaterLevel(ByVal undos As Undoing.IUndoPack) As Double
    Set(ByVal value As Double)
      ' The label "Maximum Water Level" matches the Difference key for this value.
      UndoManager.ExecuteUndoablePropertyChange(Of WaterStorageTankSpec, Double)( _
        Me, _
        "MaximumWaterLevel", _
        _maxLevel, _
        value, _
        ChangingMaximumWaterLevelEvent, _
        AfterChangingMaximumWaterLevelEvent, _
        ChangedMaximumWaterLevelEvent, _
        ChangeMaximumWaterLevelCanceledEvent, _
        Sub(s) RaisePropertyChanged(s), _
        MAX_LEV_PROP, _
        "maximum water level change", _
        Common.Entities.UtilFuncs.BuildChangeDescription("Maximum Water Level", Me, _maxLevel, value), _
        undos _
        )
    End Set
  End Property

  Public Overridable Function CheckMaximumWaterLevel(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    If IsNull Then Return errLog
    ' Only negative values are reported; a zero maximum passes here, but CheckMinMaxRelationship
    ' warns when the minimum is also 0.
    If _maxLevel < 0.0 Then
      LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_MAX_LEVEL, errLog, Me, Driver.LogEntryRegistry, _
                          FirstCharUpper(GetTypeAndIDString()))
    End If
    Return errLog
  End Function

  Public Overridable Function CheckMinMaxRelationship(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    If IsNull Then Return errLog
    ' Runs for both shapes. With min 5 and max 3 it logs the MAX_LEVEL_LESS_THAN_MIN error, with
    ' min 4 and max 4 it logs the MAX_LEVEL_EQUAL_TO_MIN warning, and with min 1 and max 6 it logs
    ' nothing.
    If _minLevel > _maxLevel Then
      LOGENTMGR.AddEntryIf(ERRS.MAX_LEVEL_LESS_THAN_MIN, errLog, Me, Driver.LogEntryRegistry, _
                           FirstCharUpper(GetTypeAndIDString()))
    ElseIf _minLevel = _maxLevel Then
      LOGENTMGR.AddEntryIf(ERRS.MAX_LEVEL_EQUAL_TO_MIN, errLog, Me, Driver.LogEntryRegistry, _
                           FirstCharUpper(GetTypeAndIDString()))
    End If
    Return errLog
  End Function

#End Region  ' Maximum Water Level Property

#Region " Minimum Volume Property "

  <EventAffiliatedValue()>
  Public Overloads Property MinimumVolume() As Double
    Get
      Return _minVolume
    End Get
    Set(ByVal value As Double)
      MinimumVolume(New UndoPack("")) = value
    End Set
  End Property

  Public Overloads WriteOnly Property MinimumVolume(ByVal undos As Undoing.IUndoPack) As Double
    Set(ByVal value As Double)
      ' The label "Minimum Volume" matches the Difference key for this value.
      UndoManager.ExecuteUndoablePropertyChange(Of WaterStorageTankSpec, Double)( _
        Me, _
        "MinimumVolume", _
        _minVolume, _
        value, _
        ChangingMinimumVolumeEvent, _
        AfterChangingMinimumVolumeEvent, _
        ChangedMinimumVolumeEvent, _
        ChangeMinimumVolumeCanceledEvent, _
        Sub(s) RaisePropertyChanged(s), _
        MIN_VOL_PROP, _
        "minimum volume change", _
        Common.Entities.UtilFuncs.BuildChangeDescription("Minimum Volume", Me, _minVolume, value), _
        undos _
        )
    End Set
  End Property

  Public Overridable Function CheckMinimumVolume(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    If IsNull Then Return errLog
    ' Checked for both shapes; a negative minimum volume is an error, and 0 is accepted.
    If _minVolume < 0.0 Then
      LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_MIN_VOLUME, errLog, Me, Driver.LogEntryRegistry, _
                           FirstCharUpper(GetTypeAndIDString()))
    End If
    Return errLog
  End Function

#End Region  ' Minimum Value Property

#Region " Unit Methods "

  Public ReadOnly Property DiameterUnits() As Unit
    Get
      ' The instance unit properties forward to the shared overloads using this spec's UnitSystem.
      Return DiameterUnits(UnitSystem)
    End Get
  End Property

  Public Shared ReadOnly Property DiameterUnits(ByVal inSys As Units.Managed.System) As Unit
    Get
      ' Diameter uses the system's TankDiameter unit, while LevelUnits uses the system's plain
      ' Length unit, so diameter and levels may carry different units within one system.
      Return inSys.UnitOf(Driver.Units.TankDiameter)
    End Get
  End Property

  Public ReadOnly Property LevelUnits() As Unit
    Get
      Return LevelUnits(UnitSystem)
    End Get
  End Property

  Public Shared ReadOnly Property LevelUnits(ByVal inSys As Units.Managed.System) As Unit
    Get
      Return inSys.Length
    End Get
  End Property

  Public ReadOnly Property VolumeUnits() As Unit
    Get
      Return VolumeUnits(UnitSystem)
    End Get
  End Property

  Public Shared ReadOnly Property VolumeUnits(ByVal inSys As Units.Managed.System) As Unit
    Get
      Return inSys.Volume
    End Get
  End Property

  Public Overrides Sub ConvertAllUnits(ByVal fromSys As Units.Managed.System, ByVal toSys As Units.Managed.System, Optional undos As Undoing.IUndoPack = Nothing)
    ' The base converts its own values first; then each value here is read in fromSys, converted
    ' to toSys, and written back through the undoable setter, so every step raises its events and
    ' joins undos.
    MyBase.ConvertAllUnits(fromSys, toSys, undos)
    Diameter(undos) = ConvertDiameter(fromSys, toSys)
    MinimumWaterLevel(undos) = ConvertMinWaterLevel(fromSys, toSys)
    MaximumWaterLevel(undos) = ConvertMaxWaterLevel(fromSys, toSys)
    ' Volume is the inherited property and is converted with the volume units of the two systems.
    Volume(undos) = ConvertVolume(fromSys, toSys)
    MinimumVolume(undos) = ConvertMinVolume(fromSys, toSys)
    ' Convert level and volume values for the volume-level curve
    Dim vls As New Common.Collections.List(Of Pair(Of Double, Double))(myLevVsVolVals)
    ' A Sequential sub-pack groups the clear and every re-add into one step that undoes in order.
    ' It joins undos only when undos was supplied.
    Dim rmvSubUndos As New UndoPack(Undoing.ICompoundUndoable.BehaviorType.Sequential)
    If undos IsNot Nothing Then undos.Add(rmvSubUndos)
    myLevVsVolVals.Clear(rmvSubUndos)
    For Each vvl As Pair(Of Double, Double) In vls
      ' Each Add fires the list handlers below, so the spec's add events are raised once for each
      ' converted pair.
      myLevVsVolVals.Add(ConvertLevelVsVolumeValues(vvl, toSys), rmvSubUndos)
    Next
  End Sub

  Public Shared Function ConvertLevelVsVolumeValues(ByVal vvlVals As Pair(Of Double, Double), ByVal fromSys As Units.Managed.System, ByVal toSys As Units.Managed.System) As Pair(Of Double, Double)
    ' Level and volume are converted separately, the level with LevelUnits and the volume with
    ' VolumeUnits. A new pair is returned and the input pair is left unchanged.
    Dim vlev As Double = vvlVals.First
    Dim vvol As Double = vvlVals.Second
    Return MakePair(Of Double, Double)(ConvertLevelValue(vlev, fromSys, toSys), ConvertVolumeValue(vvol, fromSys, toSys))
  End Function

  Public Function ConvertLevelVsVolumeValues(ByVal vvlVals As Pair(Of Double, Double), ByVal toSys As Units.Managed.System) As Pair(Of Double, Double)
    ' The instance overload converts from the spec's current UnitSystem.
    Return ConvertLevelVsVolumeValues(vvlVals, UnitSystem, toSys)
  End Function

  Public Function ConvertDiameter(ByVal toSys As Units.Managed.System) As Double
    Return ConvertDiameterValue(Diameter, UnitSystem, toSys)
  End Function

  Public Function ConvertDiameter(ByVal fromSys As Units.Managed.System, ByVal toSys As Units.Managed.System) As Double
    Return ConvertDiameterValue(Diameter, fromSys, toSys)
  End Function

  Public Shared Function ConvertDiameterValue(ByVal value As Double, ByVal fromSys As Units.Managed.System, ByVal toSys As Units.Managed.System) As Double
    ' The lambda picks the matching unit in each system; ConvertValue receives both systems
    ' together with that selector.
    Return ConvertValue(value, fromSys, toSys, Function(sys As Units.Managed.System) DiameterUnits(sys))
  End Function

  Public Function ConvertVolume(ByVal toSys As Units.Managed.System) As Double
    Return ConvertVolumeValue(Volume, UnitSystem, toSys)
  End Function

  Public Function ConvertVolume(ByVal fromSys As Units.Managed.System, ByVal toSys As Units.Managed.System) As Double
    Return ConvertVolumeValue(Volume, fromSys, toSys)
  End Function

  Public Shared Function ConvertVolumeValue(ByVal value As Double, ByVal fromSys As Units.Managed.System, ByVal toSys As Units.Managed.System) As Double
    ' Shared volume conversion, also used for the curve's volume values by
    ' ConvertLevelVsVolumeValues.
    Return ConvertValue(value, fromSys, toSys, Function(sys As Units.Managed.System) VolumeUnits(sys))
  End Function

  Public Function ConvertLevel(ByVal value As Double, ByVal toSys As Units.Managed.System) As Double
    Return ConvertLevelValue(value, UnitSystem, toSys)
  End Function

  Public Shared Function ConvertLevelValue(ByVal value As Double, ByVal fromSys As Units.Managed.System, ByVal toSys As Units.Managed.System) As Double
    Return ConvertValue(value, fromSys, toSys, Function(sys As Units.Managed.System) LevelUnits(sys))
  End Function

  Public Function ConvertMinVolume(ByVal toSys As Units.Managed.System) As Double
    Return ConvertVolumeValue(MinimumVolume, UnitSystem, toSys)
  End Function

  Public Function ConvertMinVolume(ByVal fromSys As Units.Managed.System, ByVal toSys As Units.Managed.System) As Double
    Return ConvertVolumeValue(MinimumVolume, fromSys, toSys)
  End Function

  Public Shared Function ConvertMinVolumeValue(ByVal value As Double, ByVal fromSys As Units.Managed.System, ByVal toSys As Units.Managed.System) As Double
    ' Uses the same VolumeUnits selector as ConvertVolumeValue, so both give the same result for
    ' the same value.
    Return ConvertValue(value, fromSys, toSys, Function(sys As Units.Managed.System) VolumeUnits(sys))
  End Function

  Public Function ConvertMaxWaterLevel(ByVal toSys As Units.Managed.System) As Double
    ' The one-argument overload treats the spec's current UnitSystem as the source system.
    Return ConvertMaxWaterLevel(UnitSystem, toSys)
  End Function

  Public Function ConvertMaxWaterLevel(ByVal fromSys As Units.Managed.System, ByVal toSys As Units.Managed.System) As Double
    Return ConvertWaterLevel(MaximumWaterLevel, fromSys, toSys)
  End Function

  Public Function ConvertMinWaterLevel(ByVal toSys As Units.Managed.System) As Double
    Return ConvertMinWaterLevel(UnitSystem, toSys)
  End Function

  Public Function ConvertMinWaterLevel(ByVal fromSys As Units.Managed.System, ByVal toSys As Units.Managed.System) As Double
    Return ConvertWaterLevel(MinimumWaterLevel, fromSys, toSys)
  End Function

  Public Shared Function ConvertWaterLevel(ByVal value As Double, ByVal fromSys As Units.Managed.System, ByVal toSys As Units.Managed.System) As Double
    ' Uses the same LevelUnits selector as ConvertLevelValue, so water levels and curve levels
    ' convert identically.
    Return ConvertValue(value, fromSys, toSys, Function(sys As Units.Managed.System) LevelUnits(sys))
  End Function

#End Region  ' Unit Methods

#Region " Specification Overrides "

  Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
    ' The base check supplies a non-Nothing log that every following check appends to, so the
    ' checks' return values can be ignored. The call order sets the order of the entries.
    errLog = MyBase.VerifyUsability(errLog)
    ' Because of the shape guards, a cylindrical tank gets the diameter checks and skips the curve
    ' checks, and a non-cylindrical tank gets the reverse.
    CheckDiameter(errLog)
    CheckMinimumWaterLevel(errLog)
    CheckMaximumWaterLevel(errLog)
    CheckMinMaxRelationship(errLog)
    CheckOverflow(errLog)
    CheckShape(errLog)
    CheckMinimumVolume(errLog)
    CheckHasLevelVsVolumeValues(errLog)
    CheckLevelAndVolumeValues(errLog)
    Return errLog
  End Function

#End Region  ' Specification Overrides

#Region " Cloning and Copying "

  ''' <summary>
  ''' Implementation of generic clone operation.
  ''' </summary>
  ''' <returns>Deep copy of the current object.</returns>
  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
    ' Cloning reuses the copy constructor, so the clone is built without events or undo records.
    Return New WaterStorageTankSpec(Me, copyUID)
  End Function

  ''' <summary>
  ''' Adds the log entry prototypes into a list
  ''' </summary>
  Public Overrides Sub GetEntryPrototypes(ByVal into As Common.Collections.List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)
    ' The base prototypes come first, followed by every prototype of this class.
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  ''' <summary>
  ''' Registers all log entries created by this assembly in the registry.
  ''' </summary>
  ''' <param name="reg">The registry into which to register the assembly's log entries.</param>
  Public Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
    Specification.RegisterAllLogEntries(reg)
    ' Specification entries are registered before this class's entries.
    LOGENTMGR.RegisterAllEntries(reg)
  End Sub

  ''' <summary>
  ''' Copies all properties from another object into this one.
  ''' </summary>
  ''' <param name="other">The object copy from.</param>
  Public Overrides Sub CopyFrom(ByVal other As IEntity, Optional ByVal copyUID As Boolean = False, Optional undos As Undoing.IUndoPack = Nothing)
    ' Copying a spec onto itself would clear the pair list before reading it back, so it returns
    ' at once.
    If other Is Me Then Return
    ' When no pack is given, one is built from the source and target, so every change below lands
    ' in that single pack.
    If undos Is Nothing Then undos = Common.Entities.UtilFuncs.BuildCopyFromUndoPack(other, Me)
    MyBase.CopyFrom(other, copyUID, undos)
    Dim twsSpec As WaterStorageTankSpec = TryCast(other, WaterStorageTankSpec)
    ' A source that is not a tank spec copies only the inherited state.
    If twsSpec Is Nothing Then Return
    ' Each value goes through the undoable setter, so its events fire and a Changing handler can
    ' cancel it individually.
    Diameter(undos) = twsSpec._diameter
    MinimumWaterLevel(undos) = twsSpec._minLevel
    MaximumWaterLevel(undos) = twsSpec._maxLevel
    Overflow(undos) = twsSpec._overflow
    MinimumVolume(undos) = twsSpec._minVolume
    Shape(undos) = twsSpec._shape
    ' The list is replaced by clearing it and re-adding each source pair; every add runs the
    ' handlers below and records into undos.
    myLevVsVolVals.Clear(undos)
    For Each tlvl As Pair(Of Double, Double) In twsSpec.myLevVsVolVals
      myLevVsVolVals.Add(tlvl, undos)
    Next
  End Sub

  ''' <summary>
  ''' Checks for differnces between this and another
  ''' specification.
  ''' </summary>
  ''' <param name="other">The other specification with which to
  ''' compare.</param>
  ''' <returns>The dictionary of differences found.</returns>
  Public Overrides Function Difference( _
    ByVal other As Specification, _
    Optional ByVal intoDict As Common.Collections.IDictionary(Of String, Pair(Of Object, Object)) = Nothing _
    ) As Common.Collections.IDictionary(Of String, Pair(Of Object, Object))
    intoDict = MyBase.Difference(other, intoDict)
    ' With no other spec, or one that is not a tank spec, only the base differences are returned.
    If other Is Nothing Then Return intoDict
    Dim twsSpec As WaterStorageTankSpec = TryCast(other, WaterStorageTankSpec)
    If twsSpec Is Nothing Then Return intoDict

    ' Each entry maps a label to the pair (this value, other value), and values are compared with
    ' exact equality.
    If Diameter <> twsSpec.Diameter Then
      intoDict.Add(DIAMETER_TAG, New Pair(Of Object, Object)(Diameter, twsSpec.Diameter))
    End If
    If MinimumWaterLevel <> twsSpec.MinimumWaterLevel Then
      intoDict.Add("Minimum Water Level", New Pair(Of Object, Object)(MinimumWaterLevel, twsSpec.MinimumWaterLevel))
    End If
    If MaximumWaterLevel <> twsSpec.MaximumWaterLevel Then
      intoDict.Add("Maximum Water Level", New Pair(Of Object, Object)(MaximumWaterLevel, twsSpec.MaximumWaterLevel))
    End If
    If Overflow <> twsSpec.Overflow Then
      intoDict.Add(OVERFLOW_TAG, New Pair(Of Object, Object)(Overflow, twsSpec.Overflow))
    End If
    If MinimumVolume <> twsSpec.MinimumVolume Then
      intoDict.Add("Minimum Volume", New Pair(Of Object, Object)(MinimumVolume, twsSpec.MinimumVolume))
    End If
    If Shape <> twsSpec.Shape Then
      intoDict.Add(SHAPE_TAG, New Pair(Of Object, Object)(Shape, twsSpec.Shape))
    End If
    ' When the lists differ, both are rendered by MakeLevVsVolValList. For example, [0, 0];[2, 50]
    ' is stored against the other spec's string.
    If Not Common.Collections.UtilFuncs.ItemListEquality(myLevVsVolVals, twsSpec.myLevVsVolVals) Then
      Dim thislvls As String = MakeLevVsVolValList(myLevVsVolVals)
      Dim otherlvls As String = MakeLevVsVolValList(twsSpec.myLevVsVolVals)
      intoDict.Add("Level vs. Volume Values", New Pair(Of Object, Object)(thislvls, otherlvls))
    End If
    Return intoDict
  End Function

#End Region  ' Cloning and Copying

#Region " To and From Data Storage "

  ''' <summary>
  ''' Archive keys. Loading data written under a different key falls back to the default value given
  ''' in Deserialize.
  ''' </summary>
  Private Const MIN_LEV_TAG As String = "MinWaterLevel"
  Private Const MAX_LEV_TAG As String = "MaxWaterLevel"
  Private Const MIN_VOL_TAG As String = "MinVolume"
  Private Const VOL_LEVEL_TAG As String = "VolumeVals"

  Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
    into.AddDouble(DIAMETER_TAG, _diameter)
    into.AddDouble(MIN_LEV_TAG, _minLevel)
    into.AddDouble(MAX_LEV_TAG, _maxLevel)
    into.AddBoolean(OVERFLOW_TAG, _overflow)
    into.AddDouble(MIN_VOL_TAG, _minVolume)
    ' The shape is stored as its Int32 value, 0 or 1, and cast back to Shapes on load.
    into.AddInt32(SHAPE_TAG, CType(_shape, Integer))
    ' A Nothing or empty list is not written at all, and Deserialize then keeps the list it
    ' already holds.
    If Not IsNullOrEmpty(myLevVsVolVals) Then into.AddObject(VOL_LEVEL_TAG, myLevVsVolVals)
    Return errLog
  End Function

  Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
    ' Fields are assigned directly, so loading raises no change events and records no undo. A
    ' missing key gets the given default: Shapes 0 (Cylindrical), 0.0, or False.
    _shape = CType(ExtractInt32(from, SHAPE_TAG, 0, errLog, StringID, ""), Shapes)
    _diameter = ExtractDouble(from, DIAMETER_TAG, 0.0, errLog, StringID)
    _minLevel = ExtractDouble(from, MIN_LEV_TAG, 0.0, errLog, StringID)
    _minVolume = ExtractDouble(from, MIN_VOL_TAG, 0.0, errLog, StringID)
    _maxLevel = ExtractDouble(from, MAX_LEV_TAG, 0.0, errLog, StringID)
    _overflow = ExtractBoolean(from, OVERFLOW_TAG, False, errLog, StringID)
    ' The current list is passed as the fallback, so a missing key leaves it in place. A loaded
    ' list replaces the WithEvents field and takes over the handlers.
    myLevVsVolVals = ExtractObject(from, VOL_LEVEL_TAG, myLevVsVolVals, Nothing, StringID, "No Values")
    Return errLog
  End Function

#End Region  ' To and From Data Storage

#Region " Implementation of IEquatable "

  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim otherSpec As WaterStorageTankSpec = TryCast(obj, WaterStorageTankSpec)
    ' Object equality is delegated to the = operator, after a reference check and a type check.
    Return otherSpec IsNot Nothing AndAlso Me = otherSpec
  End Function

  ''' <summary>
  ''' Equality test between this entity and another.
  ''' </summary>
  ''' <param name="other">The entity to compare to this one.</param>
  ''' <param name="idMap">A map of GUID objects from the entities of this object
  ''' graph to those of the other, if another exists.  This dictionary provides a
  ''' translation between corresponding GUIDs so that equality tests can occur.</param>
  ''' <returns>True if the two objects are the same, false otherwise.</returns>
  Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True
    ' The base comparison, which uses idMap to translate GUIDs, runs first; then each field is
    ' compared exactly, and the pair lists are compared with ItemListEquality.
    If Not MyBase.Equals(other, idMap) Then Return False
    Dim lwtsSpec As WaterStorageTankSpec = TryCast(other, WaterStorageTankSpec)
    If lwtsSpec Is Nothing Then Return False
    If _diameter <> lwtsSpec._diameter Then Return False
    If _minLevel <> lwtsSpec._minLevel Then Return False
    If _maxLevel <> lwtsSpec._maxLevel Then Return False
    If _overflow <> lwtsSpec._overflow Then Return False
    If _minVolume <> lwtsSpec._minVolume Then Return False
    If _shape <> lwtsSpec._shape Then Return False
    Return Common.Collections.UtilFuncs.ItemListEquality(myLevVsVolVals, lwtsSpec.myLevVsVolVals)
  End Function

  ''' <summary>
  ''' Equality test between this identified and another without considering the GUIDs.
  ''' </summary>
  ''' <param name="other">The identified to compare to this one.</param>
  ''' <returns>True if the two objects are equal, false otherwise.</returns>
  Public Overrides Function NonGUIDEquals(ByVal other As Identified.IUniquelyIdentified) As Boolean
    If other Is Me Then Return True
    ' Same field comparison as Equals, with the base check ignoring GUIDs.
    If Not MyBase.NonGUIDEquals(other) Then Return False
    Dim lwtsSpec As WaterStorageTankSpec = TryCast(other, WaterStorageTankSpec)
    If lwtsSpec Is Nothing Then Return False
    If _diameter <> lwtsSpec._diameter Then Return False
    If _minLevel <> lwtsSpec._minLevel Then Return False
    If _maxLevel <> lwtsSpec._maxLevel Then Return False
    If _overflow <> lwtsSpec._overflow Then Return False
    If _minVolume <> lwtsSpec._minVolume Then Return False
    If _shape <> lwtsSpec._shape Then Return False
    Return Common.Collections.UtilFuncs.ItemListEquality(myLevVsVolVals, lwtsSpec.myLevVsVolVals)
  End Function

  Public Overloads Shared Operator =(ByVal o1 As WaterStorageTankSpec, ByVal o2 As WaterStorageTankSpec) As Boolean
    ' Two Nothing references are equal through the reference check; otherwise the Specification
    ' operator compares the inherited state before the fields here.
    If o1 Is o2 Then Return True
    If Not (CType(o1, Specification) = CType(o2, Specification)) Then Return False
    If o1._diameter <> o2._diameter Then Return False
    If o1._minLevel <> o2._minLevel Then Return False
    If o1._maxLevel <> o2._maxLevel Then Return False
    If o1._overflow <> o2._overflow Then Return False
    If o1._minVolume <> o2._minVolume Then Return False
    If o1._shape <> o2._shape Then Return False
    Return Common.Collections.UtilFuncs.ItemListEquality(o1.myLevVsVolVals, o2.myLevVsVolVals)
  End Operator

  Public Overloads Shared Operator <>(ByVal o1 As WaterStorageTankSpec, ByVal o2 As WaterStorageTankSpec) As Boolean
    ' Defined as the negation of =, so the two operators always agree.
    Return Not o1 = o2
  End Operator

#End Region  ' Implementation of IEquatable

#Region " Level vs. Volume List Methods "

  Private Sub myVolVsLevVals_AddingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of Pair(Of Double, Double))) _
    Handles myLevVsVolVals.AddingItem
    ' The addition context is built only when a listener is attached. It is stored on the shared
    ' args, so every later handler sees it.
    If AddingLevelVsVolumeValueEvent IsNot Nothing Then
      args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Of WaterStorageTankSpec, Pair(Of Double, Double))(Me, args)
      RaiseEvent AddingLevelVsVolumeValue(Me, args)
    End If
  End Sub

  Private Sub myVolVsLevVals_AfterAddingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of Pair(Of Double, Double))) _
    Handles myLevVsVolVals.AfterAddingItem
    ' Relays the list's post-add notification unchanged, with this spec as the sender.
    RaiseEvent AfterAddingLevelVsVolumeValue(Me, args)
  End Sub

  Private Sub myVolVsLevVals_AddedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of Pair(Of Double, Double))) _
   Handles myLevVsVolVals.AddedItem
    ' PropertyChanged is raised for every added pair, whether or not an undo pack resolves.
    RaisePropertyChanged("LevelVsVolumeValues")
    ' The Added event is raised only when an undo pack resolves; the pack then receives an
    ' UndoableListInsert at the item's index, described as, for example, "Add [1.5, 20] to "
    ' followed by the type and ID.
    Dim addUndos As Undoing.IUndoPack = Databinding.UtilFuncs.ResolveUndoPack(Of Pair(Of Double, Double))( _
      myLevVsVolVals, AddedLevelVsVolumeValueEvent)
    If addUndos IsNot Nothing Then
      addUndos.Add(New Undoing.UndoableListInsert(Of Pair(Of Double, Double))( _
                      myLevVsVolVals, args.Item, args.Index, _
                      "Add " & PairToString(args.Item) & " to " & GetTypeAndIDString() & "."))
      RaiseEvent AddedLevelVsVolumeValue(Me, New ModifiedListWithUndoEventArgs(Of Pair(Of Double, Double))(args, addUndos))
    End If
  End Sub

  Private Sub myVolVsLevVals_AddItemCanceled(ByVal sender As Object, ByVal args As ModifyListCanceledEventArgs(Of Pair(Of Double, Double))) _
    Handles myLevVsVolVals.AddItemCanceled
    RaiseEvent AddLevelVsVolumeValueCanceled(Me, args)
  End Sub

  Private Sub myVolVsLevVals_RemovingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of Pair(Of Double, Double))) _
    Handles myLevVsVolVals.RemovingItem
    If RemovingLevelVsVolumeValueEvent IsNot Nothing Then
      ' As with adding, the removal context is built only when someone listens to
      ' RemovingLevelVsVolumeValue.
      args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Of WaterStorageTankSpec, Pair(Of Double, Double))(Me, args)
      RaiseEvent RemovingLevelVsVolumeValue(Me, args)
    End If
  End Sub

  Private Sub myVolVsLevVals_AfterRemovingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of Pair(Of Double, Double))) _
    Handles myLevVsVolVals.AfterRemovingItem
    RaiseEvent AfterRemovingLevelVsVolumeValue(Me, args)
  End Sub

  Private Sub myVolVsLevVals_RemovedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of Pair(Of Double, Double))) _
    Handles myLevVsVolVals.RemovedItem
    ' PropertyChanged always fires. The Removed event follows only when
    ' CreateCheckedUndoableListRemove returns a pack to carry with it.
    RaisePropertyChanged("LevelVsVolumeValues")
    Dim rmvUndos As Undoing.IUndoPack = Common.Entities.UtilFuncs.CreateCheckedUndoableListRemove(Of Pair(Of Double, Double))( _
      myLevVsVolVals, RemovedLevelVsVolumeValueEvent, args, PairToString(args.Item), _
      Me)
    If rmvUndos IsNot Nothing Then
      RaiseEvent RemovedLevelVsVolumeValue(Me, New ModifiedListWithUndoEventArgs(Of Pair(Of Double, Double))(args, rmvUndos))
    End If
  End Sub

  Private Sub myVolVsLevVals_RemoveItemCanceled(ByVal sender As Object, ByVal args As ModifyListCanceledEventArgs(Of Pair(Of Double, Double))) _
    Handles myLevVsVolVals.RemoveItemCanceled
    RaiseEvent RemoveLevelVsVolumeValueCanceled(Me, args)
  End Sub

  Private Sub myVolVsLevVals_CreateNewItem(ByVal forList As Object, ByRef item As Pair(Of Double, Double)) _
    Handles myLevVsVolVals.CreateNewItem
    ' Rows created by the binding list, such as new rows in a grid, start as level 0 and volume 0.
    item = New Pair(Of Double, Double)(0.0, 0.0)
  End Sub

  ''' <summary>
  ''' Joins the pairs with ";" and no trailing separator, and returns "" for an empty or Nothing
  ''' list. For three pairs, the loop covers indexes 0 and 1, and Last() appends the third.
  ''' </summary>
  Private Function MakeLevVsVolValList(ByVal fvl As Common.Collections.IReadOnlyList(Of Pair(Of Double, Double))) As String
    Dim string1 As String = ""
    If IsNullOrEmpty(fvl) Then Return string1
    ' With a single pair the loop runs from 0 to -1 and does nothing, so only Last() contributes.
    For i As Integer = 0 To fvl.Count - 2
      string1 &= PairToString(fvl(i)) & ";"
    Next
    string1 &= PairToString(fvl.Last())
    Return string1
  End Function

  Private Overloads Shared Function PairToString(pr As Pair(Of Double, Double)) As String
    ' Uses Double.ToString with the current culture, so 1.5 prints as 1,5 under a comma-decimal
    ' culture.
    Return "[" & pr.First.ToString & ", " & pr.Second.ToString & "]"
  End Function

  Private Shared Function GetSortProp() As System.ComponentModel.PropertyDescriptor
    ' Looks up the property descriptor for Pair.First, the level, by exact name, since ignoreCase
    ' is False; Find returns Nothing if no such property exists.
    Dim props As System.ComponentModel.PropertyDescriptorCollection = System.ComponentModel.TypeDescriptor.GetProperties(GetType(Pair(Of Double, Double)))
    Return props.Find("First", False)
  End Function

#End Region  ' Level vs. Volume List Methods

#Region " Levels Property "

  ''' <summary>
  ''' The numeric values are stored in archives and database rows, so renumbering would change how
  ''' saved tanks load. The Display names are what LoadPropertyEntries shows.
  ''' </summary>
  Public Enum Shapes
    <Display(Name:="Cylindrical")> Cylindrical = 0
    <Display(Name:="Non-Cylindrical")> NonCylindrical = 1
  End Enum

#End Region  ' Levels Property

End Class

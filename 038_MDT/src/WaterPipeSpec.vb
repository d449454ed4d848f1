Imports Common.Collections
Imports Common.Data
Imports Common.DB
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Units
Imports Common.Util
Imports System.ComponentModel
Imports System.Reflection

''' <summary> A water pipe specification. </summary>
<TypeNameAttribute("water pipe specification")>
Public Class WaterPipeSpec
  Inherits Specification

#Region "Events"

  ''' <summary> The event fired when beginning to change the diameter. </summary>
  Public Event ChangingDiameter As EventHandler(Of WaterPipeSpec, ModifyingValueEventArgs(Of Double))

  ''' <summary> The event fired after changing the diameter. </summary>
  Public Event AfterChangingDiameter As EventHandler(Of WaterPipeSpec, ModifyingValueEventArgs(Of Double))

  ''' <summary> The event fired when diameter has been changed. </summary>
  Public Event ChangedDiameter As EventHandler(Of WaterPipeSpec, ModifiedValueWithUndoEventArgs(Of Double))

  ''' <summary> The event fired when a change to the diameter has been canceled. </summary>
  Public Event ChangeDiameterCanceled As EventHandler(Of WaterPipeSpec, ModifyValueCanceledEventArgs(Of Double))

  ''' <summary> The event fired when beginning to change the roughness coefficient. </summary>
  Public Event ChangingRoughnessCoefficient As EventHandler(Of WaterPipeSpec, ModifyingValueEventArgs(Of Double))

  ''' <summary> The event fired after changing the roughness coefficient. </summary>
  Public Event AfterChangingRoughnessCoefficient As EventHandler(Of WaterPipeSpec, ModifyingValueEventArgs(Of Double))

  ''' <summary> The event fired when roughness coefficient has been changed. </summary>
  Public Event ChangedRoughnessCoefficient As EventHandler(Of WaterPipeSpec, ModifiedValueWithUndoEventArgs(Of Double))

  ''' <summary> The event fired when a change to the roughness coefficient has been canceled. </summary>
  Public Event ChangeRoughnessCoefficientCanceled As EventHandler(Of WaterPipeSpec, ModifyValueCanceledEventArgs(Of Double))

  ''' <summary> The event fired when beginning to change the minor loss coefficient. </summary>
  Public Event ChangingMinorLossCoefficient As EventHandler(Of WaterPipeSpec, ModifyingValueEventArgs(Of Double))

  ''' <summary> The event fired after changing the minor loss coefficient. </summary>
  Public Event AfterChangingMinorLossCoefficient As EventHandler(Of WaterPipeSpec, ModifyingValueEventArgs(Of Double))

  ''' <summary> The event fired when minor loss coefficient has been changed. </summary>
  Public Event ChangedMinorLossCoefficient As EventHandler(Of WaterPipeSpec, ModifiedValueWithUndoEventArgs(Of Double))

  ''' <summary> The event fired when a change to the minor loss coefficient has been canceled. </summary>
  Public Event ChangeMinorLossCoefficientCanceled As EventHandler(Of WaterPipeSpec, ModifyValueCanceledEventArgs(Of Double))
#End Region

#Region " LogEntries "
  ''' <summary>
  ''' These values are used as the Integer keys of LOGENTMGR.
  ''' </summary>
  Private Enum ERRS
    ZERO_DIAMETER
    NEGATIVE_DIAMETER
    NEGATIVE_MINOR_LOSS
    NEGATIVE_ROUGHNESS
  End Enum

  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(WaterPipeSpec), False)

  ''' <summary>
  ''' Every ERRS value needs a prototype set here before any check can log it.
  ''' </summary>
  Shared Sub New()
    LOGENTMGR.Prototype(ERRS.NEGATIVE_DIAMETER) = MakePrototype(LogCategories.Error, "{0} has a negative diameter.", "A pipe cannot have a negative diameter.", {"The type and name of this pipe specification."})
    LOGENTMGR.Prototype(ERRS.ZERO_DIAMETER) = MakePrototype(LogCategories.Warning, "{0} has a diameter value of zero.", "Pipe diameter values should be greater than 0.  They can be equal to zero if you wish to define a pipe that costs money but can store no water. However, be aware that such a pipe will not be useful in the analyses carried out by the MDT.", {"The type and name of this pipe specification."})
    LOGENTMGR.Prototype(ERRS.NEGATIVE_ROUGHNESS) = MakePrototype(LogCategories.Error, "{0} has a negative roughness coefficient.", "The roughness coefficient must be a non-negative number.", {"The type and name of this pipe specification."})
    LOGENTMGR.Prototype(ERRS.NEGATIVE_MINOR_LOSS) = MakePrototype(LogCategories.Error, "{0} has a negative minor loss coefficient.", "The minor loss coefficient must be a non-negative number.", {"The type and name of this pipe specification."})
    LOGENTMGR.AssertEntityType(GetType(WaterPipeSpec))
  End Sub

#End Region

#Region "Type information"

#Region "Type name"

  ''' <summary> Get this spec's type name. </summary>
  Public Overrides ReadOnly Property TypeName As String
    Get
      Return GetTypeName(Me, "Name")
    End Get
  End Property
#End Region

#End Region

#Region "Installation"

  ''' <inheritdoc /> 
  Public Overrides Function InstallSelf(Optional undos As IUndoPack = Nothing) As Boolean
    ' The spec is added to the driver's water pipe specification collection, with the change
    ' recorded in undos.
    Return ExecuteInstallSelf(Of WaterPipeSpec)(Me, Driver.INSTANCE.WaterPipeSpecifications, undos)
  End Function

  ''' <inheritdoc /> 
  Public Overrides Function UpdateSelf(Optional undos As IUndoPack = Nothing) As Boolean
    Return ExecuteUpdateSelf(Of WaterPipeSpec)(Me, Driver.INSTANCE.WaterPipeSpecifications, undos)
  End Function

#End Region

#Region "Updating property entries"

  ''' <inheritdoc /> 
  Public Overrides Sub LoadPropertyEntries(pe As PropertyEntry)
    MyBase.LoadPropertyEntries(pe)
    ' A null spec shows only the base entries.
    If Me.IsNull Then Return
    Dim dSty As String = Me.DiameterUnits.ToUnitString
    ' The diameter is shown as a length in this spec's diameter units. The two coefficients
    ' below get no unit style.
    pe.AddSubProperty(DIAMETER_TAG, Me.Diameter, , , New PropertyStyle(PropertyEntry.LENGTH_STYLE, dSty))
    pe.AddSubProperty("MinorLossCoefficient", Me.MinorLossCoefficient)
    pe.AddSubProperty("RoughnessCoefficient", Me.RoughnessCoefficient)
  End Sub
#End Region

#Region "Diameter"

  ''' <summary> The diameter of the pipe cross-section. </summary>
  <EventAffiliatedValue>
  Public Property Diameter As Double
    Get
      Return Me._diameter
    End Get
    Set(ByVal value As Double)
      ' A plain assignment gets its own new UndoPack, so it is recorded as a separate change.
      ' Use the indexed setter with a shared pack when several changes must undo together.
      Me.Diameter(undos:=New UndoPack("")) = value
    End Set
  End Property
  Private _diameter As Double

  ''' <inheritdoc cref="Diameter"/>
  Public WriteOnly Property Diameter(ByVal undos As IUndoPack) As Double
    Set(value As Double)
      ' The event arguments are the backing fields VB generates for each event. They are Nothing
      ' while an event has no handlers. The description is built from the old field value before
      ' the change is made.
      Me.UndoManager.ExecuteUndoablePropertyChange(Of WaterPipeSpec, Double)(Me, DIAMETER_TAG, Me._diameter, value,
                                                                             ChangingDiameterEvent, AfterChangingDiameterEvent,
                                                                             ChangedDiameterEvent, ChangeDiameterCanceledEvent,
                                                                             Sub(s As String) Me.RaisePropertyChanged(s),
                                                                             DIAMETER_PROP, "diameter change", Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)(DIAMETER_TAG, Me, Me._diameter, value),
                                                                             undos)
    End Set
  End Property
  ''' <summary>
  ''' This tag is shared by the reflection lookup, the property entry, the Difference key and the
  ''' archive key. Changing it breaks reading of archives written with the old value.
  ''' </summary>
  Private Const DIAMETER_TAG As String = "Diameter"
  ''' <summary>
  ''' Type.EmptyTypes picks the parameterless Diameter property. Without it, GetProperty would see
  ''' both the plain and the indexed Diameter overloads and throw an AmbiguousMatchException.
  ''' DIAMETER_TAG must also keep matching the property name, or GetProperty returns Nothing.
  ''' </summary>
  Private Shared ReadOnly DIAMETER_PROP As PropertyInfo = GetType(WaterPipeSpec).GetProperty(DIAMETER_TAG, Type.EmptyTypes)

  ''' <summary> Checks the diameter value. </summary>
  ''' <param name="errLog"> (in,out,optional) the log to add the errors to. </param>
  ''' <returns> The error log that was used. </returns>
  Public Overridable Function CheckDiameter(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    ' A null spec returns the log without any diameter entries.
    If Me.IsNull Then Return errLog
    ' The negative and zero tests are exclusive, so at most one diameter entry is added. A NaN
    ' diameter fails both comparisons and adds no entry.
    If Me._diameter < 0 Then LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_DIAMETER, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString))
    ' Zero is logged under a Warning prototype, while a negative diameter is logged as an Error.
    If Me._diameter = 0 Then LOGENTMGR.AddEntryIf(ERRS.ZERO_DIAMETER, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString))
    Return errLog
  End Function
#End Region

#Region "Minor Loss Coefficient"

  ''' <summary> Gets or sets the minor loss coefficient. </summary>
  ''' <returns> The minor loss coefficient. </returns>
  <EventAffiliatedValue>
  Public Property MinorLossCoefficient As Double
    Get
      Return Me._minorLossCoeff
    End Get
    Set(value As Double)
      Me.MinorLossCoefficient(undos:=New UndoPack("")) = value
    End Set
  End Property
  Private _minorLossCoeff As Double

  ''' <inheritdoc cref="MinorLossCoefficient"/>
  Public WriteOnly Property MinorLossCoefficient(ByVal undos As IUndoPack) As Double
    Set(ByVal value As Double)
      Me.UndoManager.ExecuteUndoablePropertyChange(Of WaterPipeSpec, Double)(Me, "MinorLossCoefficient", Me._minorLossCoeff, value,
                                                                             ChangingMinorLossCoefficientEvent, AfterChangingMinorLossCoefficientEvent,
                                                                             ChangedMinorLossCoefficientEvent, ChangeMinorLossCoefficientCanceledEvent,
                                                                             Sub(s As String) Me.RaisePropertyChanged(s),
                                                                             MINOR_LOSS_COEFF_PROP, "minor loss coefficient change", Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("Minor Loss Coefficient", Me, Me._minorLossCoeff, value),
                                                                             undos)
    End Set
  End Property
  ''' <summary>
  ''' This archive key differs from the property name. Renaming either one must not change this
  ''' value, or saved minor loss coefficients will no longer be found.
  ''' </summary>
  Private Const MINOR_LOSS_COEFF_TAG As String = "MinorLossCoeff"
  ''' <summary>
  ''' Type.EmptyTypes selects the parameterless overload over the indexed one that takes an undo
  ''' pack. The string here is the property name, not MINOR_LOSS_COEFF_TAG.
  ''' </summary>
  Private Shared ReadOnly MINOR_LOSS_COEFF_PROP As PropertyInfo = GetType(WaterPipeSpec).GetProperty("MinorLossCoefficient", Type.EmptyTypes)


  ''' <summary> Checks the minor loss coefficient. </summary>
  ''' <param name="errLog"> (in,out,optional) the log to add the errors to. </param>
  ''' <returns> The error log that was used. </returns>
  Public Overridable Function CheckMinorLossCoefficient(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    If Me._minorLossCoeff < 0 Then LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_MINOR_LOSS, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString))
    Return errLog
  End Function
#End Region

#Region "Roughness coefficient"

  ''' <summary> Gets or sets the roughness coefficient. </summary>
  ''' <value> The roughness coefficient. </value>
  <EventAffiliatedValue>
  Public Property RoughnessCoefficient As Double
    Get
      Return Me._roughCoeff
    End Get
    Set(value As Double)
      Me.RoughnessCoefficient(undos:=New UndoPack("")) = value
    End Set
  End Property
  Private _roughCoeff As Double

  ''' <inheritdoc cref="RoughnessCoefficient"/>
  Public WriteOnly Property RoughnessCoefficient(ByVal undos As IUndoPack) As Double
    Set(ByVal value As Double)
      Me.UndoManager.ExecuteUndoablePropertyChange(Of WaterPipeSpec, Double)(Me, "RoughnessCoefficient", Me._roughCoeff, value,
                                                                             ChangingRoughnessCoefficientEvent, AfterChangingRoughnessCoefficientEvent,
                                                                             ChangedRoughnessCoefficientEvent, ChangeRoughnessCoefficientCanceledEvent,
                                                                             Sub(s As String) Me.RaisePropertyChanged(s),
                                                                             ROUGH_COEFF_PROP, "roughness coefficient change", Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("Roughness Coefficient", Me, Me._roughCoeff, value),
                                                                             undos)
    End Set
  End Property
  ''' <summary>
  ''' This archive key differs from the property name. Renaming either one must not change this
  ''' value, or saved roughness coefficients will no longer be found.
  ''' </summary>
  Private Const ROUGHNESS_COEFF_TAG As String = "RoughnessCoeff"
  ''' <summary>
  ''' Type.EmptyTypes selects the parameterless overload over the indexed one that takes an undo
  ''' pack. The string here is the property name, not ROUGHNESS_COEFF_TAG.
  ''' </summary>
  Private Shared ReadOnly ROUGH_COEFF_PROP As PropertyInfo = GetType(WaterPipeSpec).GetProperty("RoughnessCoefficient", Type.EmptyTypes)

  ''' <summary> Checks the roughness coefficient. </summary>
  ''' <param name="errLog"> (in,out,optional) the log to add the errors to. </param>
  ''' <returns> The error log that was used. </returns>
  Public Overridable Function CheckRoughnessCoefficient(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    If Me._roughCoeff < 0 Then LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_ROUGHNESS, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString))
    Return errLog
  End Function
#End Region

#Region "Checking Usability"

  ''' <inheritdoc/>
  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
    ' The log returned by the base is kept so that all three checks below write into the log the
    ' caller gets back.
    errLog = MyBase.VerifyUsability(errLog)
    Me.CheckDiameter(errLog)
    Me.CheckMinorLossCoefficient(errLog)
    Me.CheckRoughnessCoefficient(errLog)
    Return errLog
  End Function
#End Region

#Region "Logging"

  ''' <summary> Adds the prototypes of log entries that this entity might produce to the into
  ''' collection. </summary>
  ''' <param name="into"> [in,out] Collection to place distinct prototypes into. </param>
  Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)
    ' This class's prototypes are appended after those of the base.
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  ''' <summary> Registers the log entries that this entity uses in the given registry.  This method
  ''' asserts that no registration occurs more than once. </summary>
  ''' <param name="reg"> The registry in which to register entries. </param>
  Public Overloads Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
    ' Shared methods are not overridable, so the base registrations are called explicitly before
    ' this class's own.
    Specification.RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(reg)
  End Sub
#End Region

#Region "Checking notes"

#Region " To Do checks "

  ''' <summary> Check pipe spec notes for to do strings.  Strings are used to denote that something
  ''' needs to be done.  This routine notifes the user if that string exists in this specification's
  ''' notes. </summary>
  ''' <param name="toDoLog">   (out, optional) [in,out] The log to use. </param>
  ''' <param name="ignoreCase">    (optional, defaults to true) true to ignore case. </param>
  ''' <returns> Returns toDoLog if it is modified or New Log. </returns>
  Public Overridable Function CheckPipeSpecNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
    ' This delegates to the entity-level notes check with the same log and case setting.
    Return Me.CheckEntityNotesForToDos(toDoLog, ignoreCase)
  End Function
#End Region

#End Region

#Region " Unit information "

  ''' <summary> Gets the diameter units for objects of this type using the system of units present in the
  ''' common driver. </summary>
  ''' <value> The Units object representing the diameter units for objects of this type. </value>
  Public ReadOnly Property DiameterUnits As Common.Units.Managed.Unit
    Get
      ' The spec's own UnitSystem is used, so two specs in different systems can report
      ' different units.
      Return DiameterUnits(Me.UnitSystem)
    End Get
  End Property

  ''' <inheritdoc cref="DiameterUnits"/>
  ''' <param name="inSys"> The system of interest. </param>
  Public Shared ReadOnly Property DiameterUnits(ByVal inSys As Common.Units.Managed.System) As Common.Units.Managed.Unit
    Get
      Return inSys.UnitOf(Driver.Units.PipeDiameter)
    End Get
  End Property
#End Region

#Region "Unit conversions"

  ''' <summary> Convert all units to the given system.  This method is used to set the current
  ''' unit system to the new system and convert the values of the properties to the new system. </summary>
  ''' <param name="fromSys"> The system to convert from. </param>
  ''' <param name="toSys">   Destination system to convert to. </param>
  ''' <param name="undos">   The undos into which to put the undo operation undoing the action of this
  ''' method. </param>
  Public Overrides Sub ConvertAllUnits(fromSys As Common.Units.Managed.System, toSys As Common.Units.Managed.System, Optional undos As IUndoPack = Nothing)
    MyBase.ConvertAllUnits(fromSys, toSys, undos)
    ' The diameter is converted with the explicit fromSys rather than Me.UnitSystem, so the
    ' result holds whether or not the base call has already switched the spec's system. Only the
    ' diameter is converted here; the two coefficients are left as they are.
    Me.Diameter(undos) = Me.ConvertDiameter(fromSys, toSys)
  End Sub

  ''' <summary> Convert the value of the Diameter property according to the given systems. </summary>
  ''' <param name="toSys"> Destination to convert to. </param>
  ''' <returns> The converted value. </returns>
  Public Function ConvertDiameter(toSys As Common.Units.Managed.System) As Double
    Return ConvertDiameterValue(Me.Diameter, Me.UnitSystem, toSys)
  End Function

  ''' <summary> Convert the value of the Diameter property to the given units. </summary>
  ''' <param name="toUnits"> The units to convert to. </param>
  ''' <returns> The converted value. </returns>
  Public Function ConvertDiameter(toUnits As Common.Units.Managed.Unit) As Double
    Return UtilFuncs.ConvertValue(Me.Diameter, Me.UnitSystem, toUnits, Function(sys As Common.Units.Managed.System) DiameterUnits(sys), -1)
  End Function

  ''' <summary> Convert the value of the Diameter property according to the given systems. </summary>
  ''' <param name="fromSys"> The system to convert from. </param>
  ''' <param name="toSys">   Destination to convert to. </param>
  ''' <returns> The converted value. </returns>
  Public Function ConvertDiameter(fromSys As Common.Units.Managed.System, toSys As Common.Units.Managed.System) As Double
    Return ConvertDiameterValue(Me.Diameter, fromSys, toSys)
  End Function

  ''' <summary> Convert the given value of the Diameter property according to the given systems. </summary>
  ''' <param name="value">  Value to convert. </param>
  ''' <param name="fromSys"> The system to convert from. </param>
  ''' <param name="toSys">   Destination to convert to. </param>
  ''' <returns> The converted value. </returns>
  Public Shared Function ConvertDiameterValue(ByVal value As Double, ByVal fromSys As Common.Units.Managed.System, ByVal toSys As Common.Units.Managed.System) As Double
    Return UtilFuncs.ConvertValue(value, fromSys, toSys, Function(sys As Common.Units.Managed.System) DiameterUnits(sys), -1)
  End Function

#End Region

#Region "Cloning"

  ''' <inheritdoc/>
  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
    Return New WaterPipeSpec(Me, copyUID)
  End Function

  ''' <inheritdoc/>
  Public Overrides Sub CopyFrom(other As IEntity, Optional ByVal copyUID As Boolean = False, Optional undos As IUndoPack = Nothing)
    ' Copying a spec onto itself does nothing and builds no undo pack.
    If other IsNot Me Then
      ' When the caller passes no pack, one is built here so the base copy and the three values
      ' below undo as one unit.
      If undos Is Nothing Then undos = Common.Entities.UtilFuncs.BuildCopyFromUndoPack(other, Me)
      MyBase.CopyFrom(other, copyUID, undos)
      Dim oP As WaterPipeSpec = TryCast(other, WaterPipeSpec)
      ' For a source that is not a WaterPipeSpec, only the base specification values are copied.
      If oP IsNot Nothing Then
        ' The setters are used instead of the fields, so change events fire and each change
        ' joins the same undo pack as the base copy.
        Me.Diameter(undos) = oP._diameter
        Me.RoughnessCoefficient(undos) = oP._roughCoeff
        Me.MinorLossCoefficient(undos) = oP._minorLossCoeff
      End If
    End If
  End Sub
#End Region

#Region "Merging"

  ''' <inheritdoc/>
  Public Overrides Function Difference(other As Specification, Optional intoDict As Common.Collections.IDictionary(Of String, Pair(Of Object, Object)) = Nothing) As Common.Collections.IDictionary(Of String, Pair(Of Object, Object))
    intoDict = MyBase.Difference(other, intoDict)
    If other Is Nothing Then Return intoDict
    Dim oP As WaterPipeSpec = TryCast(other, WaterPipeSpec)
    ' A null or different-typed other yields only the base differences.
    If oP Is Nothing Then Return intoDict
    ' The comparison is exact. For example, diameters 3.0 and 3.0000001 are reported as
    ' different. Each Pair holds this spec's value first and the other's second.
    If Me.Diameter <> oP.Diameter Then intoDict.Add(DIAMETER_TAG, New Pair(Of Object, Object)(Me.Diameter, oP.Diameter))
    ' The difference keys are display names with spaces, not the archive tags.
    If Me.RoughnessCoefficient <> oP.RoughnessCoefficient Then intoDict.Add("Roughness Coefficient", New Pair(Of Object, Object)(Me.RoughnessCoefficient, oP.RoughnessCoefficient))
    If Me.MinorLossCoefficient <> oP.MinorLossCoefficient Then intoDict.Add("Minor Loss Coefficient", New Pair(Of Object, Object)(Me.MinorLossCoefficient, oP.MinorLossCoefficient))
    Return intoDict
  End Function
#End Region

#Region "Equality Testing"

  ''' <summary> Determines whether the specified object is equal to the current object. </summary>
  ''' <remarks> Objects are always equal to themselves by identity (i.e., ReferenceEquals returns
  '''           true) and two objects of different underlying reference type are never equal unless both
  '''           reference null. </remarks>
  ''' <param name="obj"> Another object to compare to. </param>
  ''' <returns> True if the objects are considered equal, false if they are not. </returns>
  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim oP As WaterPipeSpec = TryCast(obj, WaterPipeSpec)
    If oP Is Nothing Then Return False
    ' This delegates to the = operator, which also applies the base Specification equality.
    Return Me = oP
  End Function

  ''' <summary> Determines whether the specified Object is equal to the current object. </summary>
  ''' <remarks> This uses the sub-class equality checking sequence.  NonGUIDEquals should only return
  '''           true if Equals would return true when the ID's of the two objects are the same. </remarks>
  ''' <param name="other">   Another Object to compare to. </param>
  ''' <param name="idMap">   Map of already equated ID's. </param>
  ''' <returns> true if the objects are considered equal, false if they are not. </returns>
  Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True
    ' The base comparison, including ID mapping through idMap, must pass before the three values
    ' are compared.
    If Not MyBase.Equals(other, idMap) Then Return False
    Dim oP As WaterPipeSpec = TryCast(other, WaterPipeSpec)
    If oP Is Nothing Then Return False 'should have been caught previously
    Return Me._diameter = oP._diameter AndAlso Me._minorLossCoeff = oP._minorLossCoeff AndAlso Me._roughCoeff = oP._roughCoeff
  End Function

  ''' <summary> Determines if two EntityBase objects are equal ignoring their ID's. </summary>
  ''' <param name="other"> Another Object to compare to ignoring ID's. </param>
  ''' <returns> true if the given Object is equal to this one ignoring their ID's; false if not. </returns>
  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If other Is Me Then Return True
    If Not MyBase.NonGUIDEquals(other) Then Return False
    Dim oP As WaterPipeSpec = TryCast(other, WaterPipeSpec)
    If oP Is Nothing Then Return False
    Return Me._diameter = oP._diameter AndAlso Me._minorLossCoeff = oP._minorLossCoeff AndAlso Me._roughCoeff = oP._roughCoeff
  End Function

  ''' <summary> Compares two WaterPipeSpec objects for equality. </summary>
  ''' <param name="o1">  The first WaterPipeSpec. </param>
  ''' <param name="o2">  The second WaterPipeSpec. </param>
  ''' <returns> True if the objects are equal; false if not. </returns>
  Public Overloads Shared Operator =(ByVal o1 As WaterPipeSpec, ByVal o2 As WaterPipeSpec) As Boolean
    If o1 Is o2 Then Return True
    ' Both sides are cast to Specification so the base class operator runs. Comparing o1 = o2
    ' uncast would call this same operator again and recurse until the stack overflows.
    If Not (CType(o1, Specification) = CType(o2, Specification)) Then Return False
    Return o1._diameter = o2._diameter AndAlso o1._minorLossCoeff = o2._minorLossCoeff AndAlso o1._roughCoeff = o2._roughCoeff
  End Operator

  ''' <summary> Compares two objects for inequality. </summary>
  ''' <param name="o1">  The first item being compared. </param>
  ''' <param name="o2">  The second item being compared. </param>
  ''' <returns> True if the items are unequal, false if they are equal. </returns>
  Public Overloads Shared Operator <>(ByVal o1 As WaterPipeSpec, ByVal o2 As WaterPipeSpec) As Boolean
    ' In VB, Not binds looser than =, so this reads as Not (o1 = o2) and stays the exact inverse
    ' of the equality operator.
    Return Not o1 = o2
  End Operator
#End Region

#Region " I/O "
  ''' <inheritdoc/>
  Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
    ' Keys written here must stay identical to those read back in Deserialize.
    into.AddDouble(DIAMETER_TAG, Me._diameter)
    into.AddDouble(MINOR_LOSS_COEFF_TAG, Me._minorLossCoeff)
    into.AddDouble(ROUGHNESS_COEFF_TAG, Me._roughCoeff)
    Return errLog
  End Function

  ''' <inheritdoc/>
  Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
    ' The fields are written directly, bypassing the undoable setters, so loading raises no
    ' change events and records no undo. The tags must match those written in Serialize.
    Me._diameter = from.ExtractDouble(DIAMETER_TAG, 0, errLog, Me.StringID)
    Me._minorLossCoeff = from.ExtractDouble(MINOR_LOSS_COEFF_TAG, 0, errLog, Me.StringID)
    Me._roughCoeff = from.ExtractDouble(ROUGHNESS_COEFF_TAG, 0, errLog, Me.StringID)
    Return errLog
  End Function
#End Region

#Region "Construction"

  ''' <summary> Default constructor. </summary>
  ''' <remarks> Necessary for serialization. </remarks>
  Public Sub New()
    ' A parameterless constructor gives the spec an empty name.
    MyBase.New(String.Empty)
  End Sub

  ''' <summary> Constructor. </summary>
  ''' <param name="name"> The specification name. </param>
  Public Sub New(ByVal name As String)
    MyBase.New(name)
  End Sub

  ''' <summary> Initializes a new instance of the <see cref="WaterPipeSpec" /> class. </summary>
  ''' <remarks> Sample dataset row to enter.
  ''' <code>
  '''                                               'Id   ,Name     ,Notes       ,OpCost ,Guid                               ,Cost,UnitSystem  ,Volume,Weight,Diameter
  '''                                               18856,"ES   3.0",NOTE GOES HERE,1.000 ,776a8c37-4d1d-411f-a17c-74e03ec798ca,1.000,"US units",1.000 ,1.000 ,3.000
  ''' </code> </remarks>
  ''' <param name="specRow">   Dataset row. </param>
  Public Sub New(ByVal specRow As SpecificationDBDataSet.WaterPipeSpecsRow)
    ' Values are set through the public setters, so each one raises change events and records
    ' its own undo.
    Me.New(specRow.StringID)
    ' The spec takes its ID from the row's Guid.
    Me.ResetUID(specRow.Guid)
    Me.Notes = specRow.Notes
    Me.OperationalCost = specRow.OpCost
    Me.Cost = specRow.Cost
    Me.Volume = specRow.Volume
    Me.Weight = specRow.Weight
    Me.Diameter = specRow.Diameter
    Me.MinorLossCoefficient = specRow.MinorLossCoeff
    Me.RoughnessCoefficient = specRow.RoughnessCoeff
    Me.UnitSystem = FindUnitSystem(specRow.UnitSystem)
  End Sub

  ''' <summary> Copy constructor. </summary>
  ''' <param name="copy">    The original spec to copy. </param>
  ''' <param name="copyUID"> True to copy the original spec's ID, false to generate a new ID. This is
  '''                        an optional parameter with a default value of false. </param>
  Public Sub New(ByVal copy As WaterPipeSpec, Optional ByVal copyUID As Boolean = False)
    MyBase.New(copy, copyUID)
    ' The fields are assigned directly, so constructing a copy raises no change events and
    ' records no undo.
    Me._diameter = copy._diameter
    Me._minorLossCoeff = copy._minorLossCoeff
    Me._roughCoeff = copy._roughCoeff
  End Sub
#End Region

End Class

' Models a water demand whose base demand is stored beside the load data inherited from
' LoadDataWithTier. Every public change to the base demand goes through the undo manager, with
' ResetBaseDemand as the only direct writer of the field. Verification adds a warning when the
' demand is zero at all times. The value is kept under one tag, which serves as the archive key,
' the reflected property name and the change-notification name. Unit conversion, copying and
' equality all carry the base demand alongside the inherited state.
Imports MDT
Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util
Imports Common.Undoing
Imports Common.Units.Managed
Imports System.ComponentModel
Imports UnitSystem = Common.Units.Managed.System

Namespace Global.MDT
''' <summary>
''' Represents a demand for water at some node, which can take the form of a time series.
''' </summary>
<TypeName("water demand")> Public Class WaterDemand : Inherits LoadDataWithTier

#Region "Types"
   Private Enum ERRS
      EFFECTIVELY_ZERO_DEMAND
   End Enum

#End Region '  Types

#Region "Fields"

   ''' <summary>
   ''' Holds the log-entry prototypes keyed by the ERRS values; the shared constructor fills it.
   ''' </summary>
   Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(WaterDemand), False)
   ''' <summary>
   ''' Passing Type.EmptyTypes selects the parameterless BaseDemand, not the indexed one that takes
   ''' an undo pack.
   ''' </summary>
   Private Shared ReadOnly BASE_DEM_PROP As System.Reflection.PropertyInfo = GetType(WaterDemand).GetProperty(BASE_DEM_TAG, Type.EmptyTypes)

   Private Const BASE_DEM_TAG As String = "BaseDemand"

   ''' <summary>
   ''' A new demand starts at zero, so it counts as effectively zero until a value is set.
   ''' </summary>
   Private _baseDemand As Double = 0.0

#End Region '  Fields

#Region "Events"

   ''' <summary>
   ''' These four events are handed to the undo manager in the indexed BaseDemand setter as its
   ''' changing, after-changing, changed and canceled hooks.
   ''' </summary>
   Public Event ChangingBaseDemand As EventHandler(Of WaterDemand, ModifyingValueEventArgs(Of Double))
   Public Event AfterChangingBaseDemand As EventHandler(Of WaterDemand, ModifyingValueEventArgs(Of Double))
   Public Event ChangedBaseDemand As EventHandler(Of WaterDemand, ModifiedValueWithUndoEventArgs(Of Double))
   Public Event ChangeBaseDemandCanceled As EventHandler(Of WaterDemand, ModifyValueCanceledEventArgs(Of Double))

#End Region ' Events

#Region "Properties"

   Public Overrides ReadOnly Property TypeName As String
      Get
         Return GetTypeName(Of WaterDemand)(Me, "Name")
      End Get
   End Property

   Public ReadOnly Property HasEffectivelyZeroDemand As Boolean
      Get
         ' A zero base demand is enough on its own. Otherwise every load value must be zero, so
         ' base 2.5 with values {0, 0} gives True and {0, 1.2} gives False; an empty list also
         ' gives True.
         If Me.BaseDemand = 0.0 Then Return True
         For Each dPt As Double In Me.LoadDataList
            If dPt <> 0.0 Then Return False
         Next
         Return True
      End Get
   End Property

   <EventAffiliatedValue(), Description("The base demand of this junction ({0})")>
   Public Property BaseDemand As Double
      Get
         Return Me._baseDemand
      End Get
      Set(value As Double)
         ' A plain assignment still takes the undoable path, using a fresh pack with an empty
         ' description.
         Me.BaseDemand(New UndoPack("")) = value
      End Set
   End Property

   Public WriteOnly Property BaseDemand(undos As IUndoPack) As Double
      Set(value As Double)
         ' The field is never written here. The undo manager receives the old and new values and
         ' applies the change through ResetBaseDemand.
         MyBase.UndoManager.ExecuteUndoablePropertyChange(Of WaterDemand, WaterDemand, Double)(Me, Me, BASE_DEM_TAG, Me._baseDemand, value,
            Sub(v As Double) ResetBaseDemand(v),
            ChangingBaseDemandEvent, AfterChangingBaseDemandEvent, ChangedBaseDemandEvent, ChangeBaseDemandCanceledEvent,
            Sub(s As String) MyBase.RaisePropertyChanged(s),
            BASE_DEM_PROP, "base demand change", Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("Base Demand", Me, Me._baseDemand, value), undos, Nothing, True)
      End Set
   End Property

   Public Shared ReadOnly Property BaseDemandDescription As String
      Get
         Return GetDisplayValue(GetType(WaterDemand), BASE_DEM_TAG)
      End Get
   End Property

#End Region '  Properties

#Region "Methods"

#Region "Static Functions"

#End Region '  Static Functions

#End Region '  Methods

#Region " Log Entries"

   Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
      MyBase.GetEntryPrototypes(into)
      ' This class's prototypes are appended after the base class's, so the list holds both.
      into.AddRange(LOGENTMGR.AllPrototypes)
   End Sub

   ''' <summary>
   ''' Called by <see cref="Driver.RegisterLogEntries"/> to register LogEntry prototypes for this class.
   ''' </summary>
   Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
      ' The base class registers first. Shadows is used because shared members cannot be
      ' overridden.
      LoadDataWithTier.RegisterAllLogEntries(reg)
      LOGENTMGR.RegisterAllEntries(reg)
   End Sub

#End Region '  Log Entries

#Region "Verification"

   ''' <summary>
   ''' Adds no entries at present; it is an overridable hook that returns the given log, or a new
   ''' one.
   ''' </summary>
   Public Overridable Function CheckBaseDemand(Optional errLog As Log = Nothing) As Log
      If errLog Is Nothing Then errLog = New Log
      Return errLog
   End Function

   Public Overridable Function CheckHasEffectiveDemand(Optional errLog As Log = Nothing) As Log
      If errLog Is Nothing Then errLog = New Log
      ' The owner's type and ID fill argument {1} of the warning, or "no owner" when there is none.
      If Me.HasEffectivelyZeroDemand Then LOGENTMGR.AddEntryIf(ERRS.EFFECTIVELY_ZERO_DEMAND, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString), If(Me.Owner Is Nothing, "no owner", FirstCharUpper(Me.Owner.GetTypeAndIDString)))
      Return errLog
   End Function

   Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
      errLog = MyBase.VerifyUsability(errLog)
      ' Runs in order: the base checks, then the zero-demand warning, then the base-demand check,
      ' all writing into the same log.
      Me.CheckHasEffectiveDemand(errLog)
      Return Me.CheckBaseDemand(errLog)
   End Function

#End Region  ' Verification

#Region " Copying "

   Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
      ' Uses the copy constructor, so the clone keeps the same owner.
      Return New WaterDemand(Me, copyUID)
   End Function

   Public Shared ReadOnly Property DemandUnits(inSys As UnitSystem) As Unit
      Get
         Return inSys.UnitOf(Driver.Units.Demand)
      End Get
   End Property

   Public Overloads Sub ConvertAllUnits(fromSys As UnitSystem, toSys As UnitSystem, Optional undos As IUndoPack = Nothing)
      ' The converted value goes through the undoable setter, so the conversion can be undone with
      ' the given pack.
      Me.BaseDemand(undos) = Me.ConvertBaseDemand(fromSys, toSys)
   End Sub

   Public Function ConvertBaseDemand(fromSys As UnitSystem, toSys As UnitSystem) As Double
      Return ConvertBaseDemandValue(Me.BaseDemand, fromSys, toSys)
   End Function

   Public Shared Function ConvertBaseDemandValue(value As Double, fromSys As UnitSystem, toSys As UnitSystem) As Double
      ' ConvertValue receives a selector that gives the demand unit for each system.
      Return ConvertValue(value, fromSys, toSys, Function(sys As UnitSystem) DemandUnits(sys), 6)
   End Function

#End Region '  Copying

#Region " Equality "

   Public Overrides Function Equals(obj As Object) As Boolean
      If obj Is Me Then Return True
      Dim r As WaterDemand = TryCast(obj, WaterDemand)
      Return r IsNot Nothing AndAlso Me = r
   End Function

   Public Overloads Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
      If other Is Me Then Return True
      Dim r As WaterDemand = TryCast(other, WaterDemand)
      If r Is Nothing Then Return False
      If Not MyBase.Equals(other, idMap) Then Return False
      ' Exact floating-point comparison; values that differ only by rounding are unequal.
      Return Me._baseDemand = r._baseDemand
   End Function

   Public Overloads Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
      If other Is Me Then Return True
      Dim r = TryCast(other, WaterDemand)
      If r Is Nothing Then Return False
      If Not MyBase.NonGUIDEquals(other) Then Return False
      ' Same base-demand test as the GUID-mapped Equals, but it relies on the base comparison that
      ' ignores GUIDs.
      Return Me._baseDemand = r._baseDemand
   End Function

   Public Shared Operator =(o1 As WaterDemand, o2 As WaterDemand) As Boolean
      ' Casting to the base type calls the inherited operator instead of this one, which avoids
      ' recursion.
      If Not (CType(o1, LoadDataWithTier) = CType(o2, LoadDataWithTier)) Then Return False
      Return o1._baseDemand = o2._baseDemand
   End Operator

   Public Shared Operator <>(o1 As WaterDemand, o2 As WaterDemand) As Boolean
      Return Not (o1 = o2)
   End Operator

#End Region ' Equality

#Region "Serialization"

   Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
      errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

      ' Written after the base data under the shared tag that Deserialize reads back.
      into.AddDouble(BASE_DEM_TAG, Me._baseDemand)

      Return errLog
   End Function

   Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
      errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

      ' A missing or unreadable value falls back to 0.0, and problems are logged against this
      ' demand's StringID.
      Me._baseDemand = ExtractDouble(from, BASE_DEM_TAG, 0.0, errLog, Me.StringID, "")

      Return errLog
   End Function

#End Region  'Serialization

#Region "Implementation of ILoadBase Abstract Methods"

#End Region  ' Implementation of ILoadBase Abstract Methods

#Region " Changes "

   Protected Sub ResetBaseDemand(newBD As Double)
      ' Raises no events and records no undo; it serves only as the apply callback for the undo
      ' manager.
      Me._baseDemand = newBD
   End Sub

#End Region  ' Changes

#Region "Constructors"

   Shared Sub New()
      ' Arguments {0} and {1} are filled in by CheckHasEffectiveDemand with the type and ID of the
      ' demand and of its owner.
      LOGENTMGR.Prototype(ERRS.EFFECTIVELY_ZERO_DEMAND) = MakePrototype(LogCategories.Warning, "{0} of {1} has effectively zero demand (is base demand = 0?).", "This indicates that this demand profile has demand values of zero at all times.  This happens when the base demand is zero or all values in the demand are zero.", {"The type and name of this water demand.", "The type and name of the owner of this water demand."})
      LOGENTMGR.AssertEntityType(GetType(WaterDemand))
   End Sub

   Public Sub New(Optional owner As WaterJunction = Nothing)
      ' This constructor passes 0.0 as the base constructor's second argument, while the named
      ' constructors pass 1.0.
      MyBase.New(owner, 0.0)
   End Sub

   Public Sub New(name As String, Optional numDPts As Integer = 0)
      MyBase.New(name, numDPts, 1.0)
   End Sub

   Public Sub New(name As String, owner As WaterJunction)
      MyBase.New(name, owner, 1.0)
   End Sub

   Public Sub New(copy As WaterDemand, Optional copyUID As Boolean = False)
      ' The owner is cast to WaterJunction, so an owner of any other type fails here.
      Me.New(copy, DirectCast(copy.Owner, WaterJunction), copyUID)
   End Sub

   Public Sub New(copy As WaterDemand, forOwner As WaterJunction, Optional copyUID As Boolean = False)
      MyBase.New(copy, forOwner, copyUID)
      ' Only the base demand is copied here; the inherited data is copied by the base constructor
      ' first.
      Me._baseDemand = copy._baseDemand
   End Sub

#End Region  ' Constructors

End Class

End Namespace

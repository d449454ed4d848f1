' A month-hour input entity that adds one value, a demand type enum, to what MonthHourInput
' already holds. That value is stored as a single byte under a fixed tag after the base class's
' own data. Both copy constructors and both Clone overloads copy it, and every equality path
' compares it after the base comparison. Changes go through the undo manager, which raises the
' four change events. The class handles the changing event itself and cancels the change when
' TestDemandType reports errors. Installing the entity straight into an MSC or a site always
' fails.
Imports System.Numerics
Imports Common
Imports Common.Collections
Imports Common.Data.PropertyDBMappers
Imports Common.Data.StandardIDs
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util
Imports Common.Undoing
Imports Common.Units.BasicUnitsManager
Imports DBC.DBUtil
Imports MDT.MonSiz
Imports MDT.SAMP.SampleSet
Imports MDT.Utility

<TypeNameAttribute("demand type")>
Public Class DemandType : Inherits MonthHourInput

#Region "Events"

   Public Event ChangingDemandType As Common.Events.UtilFuncs.EventHandler(Of DemandType, ModifyingValueEventArgs(Of DemandTypeEnum))

   Public Event AfterChangingDemandType As Common.Events.UtilFuncs.EventHandler(Of DemandType, ModifyingValueEventArgs(Of DemandTypeEnum))

   Public Event ChangedDemandType As Common.Events.UtilFuncs.EventHandler(Of DemandType, ModifiedValueWithUndoEventArgs(Of DemandTypeEnum))

   Public Event ChangeDemandTypeCanceled As Common.Events.UtilFuncs.EventHandler(Of DemandType, ModifyValueCanceledEventArgs(Of DemandTypeEnum))

#End Region

#Region "Logging, Serialization, and Cloning"

#Region "Constants"

   ''' <summary>
   ''' Looked up by reflection from DEM_TYPE_TAG, so the tag must stay equal to the name of the
   ''' DemandType property. Type.EmptyTypes selects the parameterless property rather than the
   ''' indexed, undo-pack overload. DEM_TYPE_TAG is a Const, so it is already available here even
   ''' though it is declared below.
   ''' </summary>
   Private Shared ReadOnly DEMAND_TYPE_PROP As System.Reflection.PropertyInfo = GetType(DemandType).GetProperty(DEM_TYPE_TAG, Type.EmptyTypes)

   Private Const DEM_TYPE_TAG As String = "DemandType"

#End Region

#Region "Logging"

   ''' <summary>
   ''' Log entries for this type are keyed by Integer, and the shared constructor asserts that this
   ''' manager was built for DemandType.
   ''' </summary>
   Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(DemandType), False)

   ''' <summary>
   ''' Shadows the inherited shared method. It registers MSCEntity's entries first, then this type's
   ''' own entries.
   ''' </summary>
   Public Shared Shadows Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
      MSCEntity.RegisterAllLogEntries(reg)
      LOGENTMGR.RegisterAllEntries(reg)
   End Sub

   ''' <summary>
   ''' Appends this type's prototypes after everything the base chain has already gathered.
   ''' </summary>
   Public Overrides Sub GetEntryPrototypes(ByVal into As List(Of LogEntryPrototype))
      MyBase.GetEntryPrototypes(into)
      into.AddRange(LOGENTMGR.AllPrototypes)
   End Sub

#End Region

#Region "Serialization"

   ''' <summary>
   ''' The base data is written first. The enum goes through CByte, so any demand type value outside
   ''' 0 to 255 would overflow here.
   ''' </summary>
   Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version,
                                        Optional errLog As Log = Nothing) As Log

      errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

      into.AddByte(DEM_TYPE_TAG, CByte(_demandType))

      Return errLog
   End Function

   Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version,
                                          Optional errLog As Log = Nothing) As Log

      ' The base state is restored first, and the same log is threaded through so that errors from
      ' both levels accumulate.
      errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

      ' If the tag is absent, the value falls back to On_Peak rather than the field's Mid_Peak
      ' default. Renaming the tag therefore silently turns every loaded period into On_Peak.
      _demandType = CType(ExtractByte(from, DEM_TYPE_TAG, CByte(DemandTypeEnum.On_Peak), errLog, StringID,
                                       GetEnumDisplayValue(DemandTypeEnum.On_Peak)), DemandTypeEnum)
      Return errLog
   End Function

#End Region

#Region "Cloning"

   ''' <summary>
   ''' Builds the clone through the copy constructor that retargets it to forMG. copyUID decides
   ''' whether the clone keeps this entity's UID.
   ''' </summary>
   Public Overrides Function Clone(ByVal forMG As MicrogridSizingCapability,
                                   Optional ByVal copyUID As Boolean = False) As IMSCEntity
      Return New DemandType(Me, forMG, copyUID)
   End Function

   Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
      Return New DemandType(Me, copyUID)
   End Function

   '.........................................................................................................

   Protected Sub ResetDemandType(ByVal toVal As DemandTypeEnum)
      ' Assigns the field directly. This bypasses the events, validation, undo recording and
      ' change notification that the DemandType setter goes through.
      _demandType = toVal
   End Sub

#End Region

#End Region

#Region "Construction and Initialization"

   Shared Sub New()
      LOGENTMGR.AssertEntityType(GetType(DemandType))
   End Sub

   Public Sub New()
      ' A parameterless instance has no MSC, an empty name and the Mid_Peak default.
      Me.New(Nothing, String.Empty)
   End Sub

   Public Sub New(ByVal mg As MicrogridSizingCapability)
      Me.New(mg, String.Empty)
   End Sub

   Public Sub New(ByVal mg As MicrogridSizingCapability, ByVal name As String)

      MyBase.New(mg, name)

   End Sub

   Public Sub New(ByVal copy As DemandType, Optional ByVal copyUID As Boolean = False)

      ' The base constructor copies the inherited state, and only the demand type is added here.
      MyBase.New(copy, copyUID)

      _demandType = copy._demandType

   End Sub

   Public Sub New(ByVal copy As DemandType, ByVal forMG As MicrogridSizingCapability, Optional ByVal copyUID As Boolean = False)

      MyBase.New(copy, forMG, copyUID)

      _demandType = copy._demandType

   End Sub


#End Region

#Region "Installation"

   Public Overrides Sub Install(ByVal into As MicrogridSizingCapability, Optional ByVal undos As IUndoPack = Nothing)
      ' Both overloads always throw, so a demand period can never be installed straight into an
      ' MSC or a site.
      Throw New ApplicationError("Cannot install a demand period directly into an MSC.")
   End Sub

   Public Overrides Sub Install(ByVal into As Site, Optional ByVal undos As IUndoPack = Nothing)
      Throw New ApplicationError("Cannot install a demand period directly into a site.")
   End Sub

#End Region

#Region "Values and State Properties"

   Public Overrides ReadOnly Property TypeName As String
      Get
         Return GetTypeName(Me)
      End Get
   End Property

   ''' <summary>
   ''' New instances start at Mid_Peak.
   ''' </summary>
   Private _demandType As DemandTypeEnum = DemandTypeEnum.Mid_Peak
   <EventAffiliatedValue()>
   Public Property DemandType As DemandTypeEnum
      Get
         Return _demandType
      End Get
      Set(ByVal value As DemandTypeEnum)
         ' Plain assignment creates a fresh, empty-named undo pack, so it still passes through
         ' events and validation. The caller never sees that pack.
         Me.DemandType(New UndoPack("")) = value
      End Set
   End Property

   Public WriteOnly Property DemandType(ByVal undos As IUndoPack) As DemandTypeEnum
      Set(ByVal value As DemandTypeEnum)
         ' Assigning the current value does nothing: no events are raised and no undo entry is
         ' recorded.
         If value <> _demandType Then
            ' Hands the undo manager the old and new values, the four event delegates, a
            ' property-changed callback, the reflected property and a description. For example,
            ' Mid_Peak to On_Peak is described using the display texts of both values.
            UndoManager.ExecuteUndoablePropertyChange(Me, DEM_TYPE_TAG, _demandType, value,
                                                      ChangingDemandTypeEvent, AfterChangingDemandTypeEvent,
                                                      ChangedDemandTypeEvent, ChangeDemandTypeCanceledEvent,
                                                      Sub(s) RaisePropertyChanged(s), DEMAND_TYPE_PROP,
                                                      "demand type change",
                                                      Common.Entities.UtilFuncs.BuildChangeDescription("Demand Type", Me,
                                                                             GetEnumDisplayValue(DemandType),
                                                                             GetEnumDisplayValue(value)), undos)
         End If
      End Set
   End Property

   Private Sub me_ChangingDemandType(ByVal sender As DemandType, ByVal args As ModifyingValueEventArgs(Of DemandTypeEnum)) _
      Handles Me.ChangingDemandType
      ' Vetoes the pending change whenever validating the proposed value yields errors.
      args.CancelIfErrors(TestDemandType(args.NewValue))
   End Sub

#End Region

#Region "Error Checking"

   ''' <summary>
   ''' Only passes the log through ValidateLog and adds no errors of its own, so every value passes
   ''' unless a subclass overrides this.
   ''' </summary>
   Public Overridable Function TestDemandType(potential As DemandTypeEnum, Optional ByVal errLog As Log = Nothing) As Log

      ValidateLog(errLog)

      Return errLog
   End Function

   Public Overridable Function CheckDemandType(Optional ByVal errLog As Log = Nothing) As Log
      ' Validates the stored value with the same rules that gate changes.
      Return TestDemandType(_demandType, errLog)
   End Function

   Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
      ' The base usability checks run first, and their log is then passed on to the demand type
      ' check.
      Return CheckDemandType(MyBase.VerifyUsability(errLog))
   End Function

#End Region

#Region "Binary Operators"

   ''' <summary>
   ''' Equals method</summary>
   Public Overrides Function Equals(obj As Object) As Boolean
      ' Checks reference identity first. A non-DemandType object yields False, and anything else
      ' falls through to the = operator.
      If (obj Is Me) Then
         Return True
      End If
      Dim objDemandType As DemandType = TryCast(obj, DemandType)
      Return (objDemandType IsNot Nothing) AndAlso (Me = objDemandType)
   End Function

   ''' <summary>
   ''' Equals method which incorporates the idMap to compare UID
   ''' </summary>
   Public Overrides Overloads Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
      If other Is Me Then
         Return True
      Else
         Dim otherDemandType = TryCast(other, DemandType)
         If otherDemandType Is Nothing Then
            Return False
         End If

         ' The base comparison maps UIDs through idMap before the demand types are compared.
         If Not MyBase.Equals(other, idMap) Then
            Return False
         End If

         Return otherDemandType._demandType = _demandType
      End If
   End Function

   Public Overrides Overloads Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
      If other Is Me Then
         Return True
      Else
         Dim otherDemandType = TryCast(other, DemandType)
         If otherDemandType Is Nothing Then
            Return False
         End If

         ' Same as the idMap overload, but the base comparison ignores GUIDs.
         If Not MyBase.NonGUIDEquals(other) Then
            Return False
         End If

         Return otherDemandType._demandType = _demandType
      End If
   End Function

   Public Shared Operator =(o1 As DemandType, o2 As DemandType) As Boolean
      ' The same reference, including both being Nothing, is equal. Otherwise the MonthHourInput
      ' operator decides, and only then are the demand types compared.
      If (o1 Is o2) Then
         Return True
      ElseIf (Not (CType(o1, MonthHourInput) = CType(o2, MonthHourInput))) Then
         Return False
      Else
         Return o1._demandType = o2._demandType
      End If
   End Operator

   Public Shared Operator <>(o1 As DemandType, o2 As DemandType) As Boolean
      Return Not (o1 = o2)
   End Operator

#End Region

#Region "Other"

   Public Overloads Overrides Function GetHashCode() As Integer
      ' Hashes only the base state. Objects that are equal under = also share their base state, so
      ' they still hash alike. Entities that differ only in demand type will collide.
      Return MyBase.GetHashCode()
   End Function

#End Region

End Class

Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports System.Linq.Enumerable


Imports Common
Imports Common.Collections
Imports Common.Collections.NonHashedCollections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports Common.Util.MathExt
Imports Common.Serialization
Imports TMO.EPC
Imports TMO.GraphBuilder
Imports TMO.EPC.CONVERGED_EPC_REQUEST
Imports System.Windows.Forms
Imports TMO.HistoryHelper
Imports System.Text
Imports Common.Databinding.IisAsAChain
Imports System.Text.Json

Partial Public Class Model
  Inherits Entities.Entity
  Implements ISOSEntity
  Implements ITimeframeProvider


#Region " Class implementations "

  Public Class ReliabilityMeasurePrototype
    Inherits DRANONO.ReliabilityMeasurePrototype(Of ModelReliabilityMeasure, ModelFunction)

    Public Sub New(implType As Type, implName As String, Optional units As String = "", Optional impType As ImprovementType = ImprovementType.MAXIMIZE, Optional evalMode As ResponseFunction.EvaluationModeEnum = ResponseFunction.EvaluationModeEnum.Internal)
      MyBase.New(implType, implName, units, impType, evalMode)
    End Sub

  End Class

  Public Class ConstraintPrototype
    Inherits DRANONO.ConstraintPrototype(Of ModelConstraint, Model)

    ''' <summary>
    ''' Defaults to MAXIMIZE and Internal evaluation, while ModelConstraint's own constructor
    ''' defaults to MINIMIZE.
    ''' </summary>
    Public Sub New(implType As Type, implName As String, Optional units As String = "", Optional impType As ImprovementType = ImprovementType.MAXIMIZE, Optional evalMode As ResponseFunction.EvaluationModeEnum = ResponseFunction.EvaluationModeEnum.Internal)
      MyBase.New(implType, implName, units, impType, evalMode)
    End Sub

  End Class

#End Region

#Region "Serialization"

  ''' <summary>
  ''' Values are implicit and positional, 0 through 7 in a Byte. Inserting or reordering a member
  ''' renumbers every member after it.
  ''' </summary>
  Private Enum Bools As Byte
    USE_RELIABILITY = 0
    USE_FUNCTIONS
    USE_RESOURCES
    USE_SUBOPTION_DEPENDENCIES
    USE_TECHNOLOGY_OPTIONS
    USE_TECHNOLOGY_VARIABLES
    USE_TECHNOLOGY_AREAS
    IS_SELECTED
  End Enum

  ''' <summary>
  ''' Members take implicit values from 0 in declaration order, so inserting one shifts the value of
  ''' every code after it.
  ''' </summary>
  Private Enum ERRS
    STRT_DT_BEFORE_SOS
    STRT_DT_AFTER_SOS
    STRT_DT_BAD_INCS
    INCOMPAT_TM_UNITS
    USE_REL_NOT_FUNCS
    NOT_USING_OPTS_OR_VARS
    BAD_UNITS
    NUM_INTERVALS_LE_0
    NUM_INTERVALS_GT_MAX
    TIMEFRAME_OVERRUNS_SOS
    UTIL_OUT_OF_RANGE
    USE_REL_NO_COMPS
    USE_FUNCS_NO_FUNCS

    NO_OPTS_OR_VARS_DEF
    NO_SEL_OPTS_OR_VARS

    TEC_AREA_EXCLUSIVE_VIOL

    NO_RESP_FUNCS

    NO_COST_CONSTRAINT
    NO_PROB_CONSTRAINT

    COMPS_WILL_BE_REMOVED
    EQ_MODS_WILL_BE_REMOVED
    REL_MEAS_WILL_BE_REMOVED

    NEC_MANY_SUBOPTS_OF_OPT
    OBV_ALL_SUBOPTS_OF_OPT

    CUTSET_REMOVAL
  End Enum


  ''' <summary>
  ''' Class designed to protect the empty constructor, include listeners for listed events, log said events, and perform
  ''' some other actions needed for the SOS deserialization process.
  ''' </summary>
  ''' <remarks>When deserializing a Model, we want to make sure that the included listeners do not run, since if the 
  ''' appropriate time they will be attached by more execution paths.  Further, we have to protect the empty Model 
  ''' constructor to ensure that the behavior is truly as pristine as possible AND that clients cannot use it.  We do
  ''' this because it belongs to the serialization interface; clients should use the constructor with required params,
  ''' as that is the one that argument exceptions will bubble up to rather than a serialization
  ''' exception.
  ''' </remarks>
  Partial Private Class SerializationListener

    ''' <summary>
    ''' Merges the log of a canceled add into the shared error log, so problems raised during
    ''' loading collect in one place.
    ''' </summary>
    Private Sub myModel_AddTechnologyAreaCanceled(who As Model, args As ModifyListCanceledEventArgs(Of ModelTechnologyArea)) Handles myModel.AddTechnologyAreaCanceled
      _errLog.Merge(args.Log)
    End Sub

    Private Sub myModel_AddSharedTechnologyOptionCanceled(who As Model, args As ModifyListCanceledEventArgs(Of SharedModelTechnologyOption)) Handles myModel.AddSharedTechnologyOptionCanceled
      _errLog.Merge(args.Log)
    End Sub

    ''' <summary>
    ''' Assigning the WithEvents field attaches both handlers for as long as this listener holds the
    ''' model.
    ''' </summary>
    Public Sub New(m As Model, l As Log)
      myModel = m
      _errLog = l
    End Sub
  End Class


#End Region

#Region "Canonically Supported Methods"

#Region " Undoable (re)implementations "

  Private Class ConReAddUndo
    Inherits CheckedUndoableListRemove(Of ModelConstraint)

    Private _m As Model
    Public _effLoc As Integer
    Public _nonEffLoc As Integer
    Public _preDefLoc As Integer
    Public _userDefLoc As Integer
    Public _contribLoc As Integer
    Public _nonContribLoc As Integer

    Public Overrides Function Undo() As Boolean
      ' The handler is detached while the base undo puts the item back into myCons, so the model's
      ' added-constraint logic does not treat the restore as a new addition. It is reattached
      ' whether the undo returns True or False.
      RemoveHandler _m.AddedConstraint, AddressOf _m.me_AddedConstraint
      Dim result As Boolean = MyBase.Undo()
      AddHandler _m.AddedConstraint, AddressOf _m.me_AddedConstraint
      ' The secondary lists and the cost or probability ID are restored only when the master list
      ' took the item back, so a failed undo leaves them untouched.
      If result Then
        ' Each list gets the item back at the index it held when it was removed.
        ExecInsert(_m.myPreDefCons, _preDefLoc, AddressOf _m.myPreDefCons_AddingItem)
        ExecInsert(_m.myUserDefCons, _userDefLoc, AddressOf _m.myUserDefCons_AddingItem)
        ExecInsert(_m.myEffCons, _effLoc, AddressOf _m.myEffCons_AddingItem)
        ExecInsert(_m.myNonEffCons, _nonEffLoc, AddressOf _m.myNonEffCons_AddingItem)
        ' The model keeps one GUID for its cost constraint and one for its probability constraint,
        ' so re-adding one of these points that ID back at this item.
        If TypeOf item Is ModelCostConstraint Then
          _m._costConID = DirectCast(item, BasicStringAndUniquelyIdentified).GUID
        ElseIf TypeOf item Is ModelProbabilityConstraint Then
          _m._probConID = DirectCast(item, BasicStringAndUniquelyIdentified).GUID
        End If
      End If

      Return result
    End Function

    ''' <summary>
    ''' The list's AddingItem handler is removed around the insert because the item is being
    ''' restored, not added, and the add-time handler should not run on it again.
    ''' </summary>
    Private Sub ExecInsert(list As ObservableKeyedBindingList(Of Guid, ModelConstraint), loc As Integer, hMeth As [EventHandler](Of Object, ModifyingListEventArgs(Of ModelConstraint)))
      ' -1 marks a list that did not hold the item. It is also the default for every position
      ' argument.
      If loc > -1 Then
        RemoveHandler list.AddingItem, hMeth
        list.Insert(loc, item)
        AddHandler list.AddingItem, hMeth
      End If
    End Sub

    ''' <summary>
    ''' masterLoc is the item's index in myCons and is handled by the base class. Every other
    ''' position defaults to -1, meaning the item was not in that list.
    ''' </summary>
    Public Sub New(m As Model, item As ModelConstraint, masterLoc As Integer, Optional desc As String = "", Optional effLoc As Integer = -1, Optional nonEffLoc As Integer = -1, Optional preDefLoc As Integer = -1, Optional userDefLoc As Integer = -1, Optional contribLoc As Integer = -1, Optional nonContribLoc As Integer = -1)
      MyBase.New(m.myCons, item, masterLoc, desc)
      _m = m
      _effLoc = effLoc
      _nonEffLoc = nonEffLoc
      _preDefLoc = preDefLoc
      _userDefLoc = userDefLoc
      _contribLoc = contribLoc
      _nonContribLoc = nonContribLoc
    End Sub

  End Class


#End Region

#End Region

End Class

#Region " Class ModelComponent "

''' <summary>
''' This component of Model is designed to implement myriad properties and behaviors for model components.
''' </summary>
<TypeNameAttribute("model component")>
Public Class ModelComponent
    Inherits Component
    Implements IModelEntity

    ''' <summary>
    ''' Gets the Model==Model containing this.
    ''' </summary>
    Public ReadOnly Property Model As Model Implements IModelEntity.Model
        Get
            Return myModel
        End Get
    End Property

    Protected WithEvents myModel As Model

    Protected WithEvents mySOS As SystemOfSystems

    ''' <summary>
    ''' Gets the SystemOfSystems which contains the Model containing this.
    ''' </summary>
    Public ReadOnly Property SystemOfSystems As SystemOfSystems Implements IModelEntity.SystemOfSystems
        Get
            Return mySOS
        End Get
    End Property

    ''' <summary>
    ''' Gets a string with the name of the class instance used when logging operations on the class.
    ''' </summary>
    ''' <remarks>This exposes functionality of the Component base class so that it can be properly 
    ''' logged by SOSComponent.
    ''' </remarks>
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Me, "Name")
        End Get
    End Property

    ''' <summary>
    ''' Checks that the object is in a usable state; that is, all fields, properties and variables which must be set are set
    ''' and are not in conflict with each other.
    ''' </summary>
    ''' <param name="errLog">optional log to add error to</param>
    ''' <returns>log of error messages; nothing if no errors</returns>
    ''' <remarks>Used to check if object is usable and, if not, what errors need to be handled
    ''' before it becomes usable.</remarks>
    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)

        Return errLog
    End Function

    ''' <summary>
    ''' Method to create a new instance of this Model Component which is a Deep Copy of the 
    ''' current instance, and return it as an IEntity.  Overridden to change the return type
    ''' to ModelComponent.
    ''' </summary>
    ''' <returns>A new instance of this ModelComponent which is a Deep Copy of this.</returns>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New ModelComponent(Me, copyUID)
    End Function

    ''' <summary>
    ''' Method to create a new instance of this Component which is a Deep Copy of the 
    ''' current instance with a new owner, and return it as a ModelComponent.
    ''' </summary>
    ''' <returns>A new instance of this Component which is a Deep Copy of this.</returns>
    Public Overridable Overloads Function Clone(forModel As Model, Optional copyUID As Boolean = False) As IModelEntity Implements IModelEntity.Clone
        Return New ModelComponent(Me, forModel, copyUID)
    End Function

    ''' <summary>
    ''' Clear reference to owner and bound elements.
    ''' </summary>
    Public Overrides Sub Detach()
        myModel = Nothing
        mySOS = Nothing
        MyBase.Detach()
    End Sub

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True

        Dim objID As ModelComponent = TryCast(obj, ModelComponent)
        If objID Is Nothing Then Return False

        ' Equality comes down to the Component comparison; nothing specific to ModelComponent is
        ' compared.
        Return (Me = objID)
    End Function

    Public Overloads Shared Operator =(ByVal o1 As ModelComponent, ByVal o2 As ModelComponent) As Boolean
        ' Also true when both operands are Nothing.
        If o1 Is o2 Then Return True
        If Not CType(o1, Component) = CType(o2, Component) Then Return False

        Return True
    End Operator

    Public Overloads Shared Operator <>(ByVal o1 As ModelComponent, ByVal o2 As ModelComponent) As Boolean
        Return Not (o1 = o2)
    End Operator


    ''' <summary>
    ''' Standard constructor.
    ''' </summary>
    ''' <param name="model">Model to which this will belong.</param>
    ''' <remarks>Default values are used if not specified.</remarks>
    Public Sub New(ByVal model As Model)
        Me.New(model, String.Empty)
    End Sub

    ''' <summary>
    ''' Minimal constructor.
    ''' </summary>
    ''' <param name="model">Model to which this will belong.</param>
    ''' <param name="name">Component name.</param>
    ''' <remarks>Default values are used if not specified.</remarks>
    Public Sub New(ByVal model As Model, ByVal name As String)
        MyBase.New(model, name)    'this also sets owner

        'specific init
        myModel = model
        ' model must not be Nothing; its SystemOfSystems is read straight away.
        mySOS = myModel.SystemOfSystems
    End Sub

  'Serialization and init 
  Public Sub New(ByVal model As Model, ByVal name As String, ByVal downtime As Common.Time.TimeAccumulation, ByVal failRate As FailureRate)
    MyBase.New(model, name, downtime, failRate)
    myModel = model
    mySOS = myModel.SystemOfSystems
  End Sub

    ''' <summary>
    ''' Creates a Deep Copy of this ModelComponent.
    ''' </summary>
    ''' <param name="copy">ModelComponent to copy.</param>
    Public Sub New(ByVal copy As ModelComponent, forModel As Model, Optional copyUID As Boolean = True)
        MyBase.New(copy, forModel, copyUID)   'clones owner, sets myModel

        myModel = forModel

        mySOS = myModel.SystemOfSystems

    End Sub

    ''' <summary>
    ''' Creates a Deep Copy of the ModelComponent.
    ''' </summary>
    ''' <param name="copy">ModelComponent to copy.</param>
    Public Sub New(ByVal copy As ModelComponent, Optional copyUID As Boolean = False)
        ' copy must still be attached; with myModel Nothing the SystemOfSystems lookup throws.
        Me.New(copy, copy.myModel, copyUID:=copyUID)
    End Sub

End Class

#End Region

#Region " Class ModelCompoundOption "

  ''' <summary>
  ''' Class specifying Many-Many association for Model X Technology Option compound relationship.
  ''' </summary>
  <TypeNameAttribute("model compound option")>
  Public Class ModelCompoundOption
    Inherits CompoundOption
    Implements IModelEntity

#Region " Fields "

    ''' <summary>
    ''' Gets the Model that contains this.  NOTE: RenameToSync on Model may not be
    ''' sufficient to keep this in sync since this may also be included in other Diagrams
    ''' of Models which would not trigger this component and it would take a full Entity-tree upate
    ''' to force update this component membership in other Diagrams.
    ''' </summary>
    Public ReadOnly Property Model As Model Implements IModelEntity.Model
      Get
        Return myModel
      End Get
    End Property

    Protected WithEvents myModel As Model
    Protected WithEvents mySOS As SystemOfSystems
    ''' <summary>
    ''' Tracks every model and option registered, so a second add of the same entity is skipped.
    ''' Removes do not check membership first.
    ''' </summary>
    Private ReadOnly _listeningTo As New UIDHashSet(Of IEntity)(50)


#End Region

#Region " Properties "

    ''' <summary>
    ''' Gets the SystemOfSystems which contains the Model containing this.
    ''' </summary>
    Public ReadOnly Property SystemOfSystems As SystemOfSystems Implements IModelEntity.SystemOfSystems
      Get
        Return mySOS
      End Get
    End Property

    ''' <summary>
    ''' Gets a string with the name of the class instance used when logging operations on the class.
    ''' </summary>
    ''' <remarks>This exposes functionality of the Component base class so that it can be properly 
    ''' logged by SOSComponent.
    ''' </remarks>
    Public Overrides ReadOnly Property TypeName As String
      Get
        Return GetTypeName(Me, "Name")
      End Get
    End Property

    ''' <summary>
    ''' Overridden to add myModel when OwnerModel is finally available
    ''' </summary>
    Public Overrides ReadOnly Property Owner As IEntity
      Get
        ' Owner is whatever myModel holds, so it is Nothing during base construction and after
        ' Detach.
        Return myModel
      End Get
    End Property

    ''' <summary>
    ''' Gets a line break for plain text or HTML output.
    ''' </summary>
    Protected Shared ReadOnly Property LineBreak(inHTML As Boolean) As String
      Get
        Return If(inHTML, "<BR>", Environment.NewLine)
      End Get
    End Property

    ''' <summary>
    ''' Gets a tab for plain text or HTML output.
    ''' </summary>
    Protected Shared ReadOnly Property Tab(inHTML As Boolean) As String
      Get
        ' In HTML a tab becomes four non-breaking spaces, because plain whitespace would collapse.
        Return If(inHTML, "&nbsp;&nbsp;&nbsp;&nbsp;", vbTab)
      End Get
    End Property

    ''' <summary>
    ''' Gets the "or" connector for plain text or HTML output.
    ''' </summary>
    Protected Shared ReadOnly Property [Or](inHTML As Boolean) As String
      Get
        If inHTML Then
          ' The connectors carry their own surrounding spaces, so callers join terms without
          ' adding any.
          Return " <FONT COLOR=#000099><I>or</I></FONT> "
        Else
          Return " or "
        End If
      End Get
    End Property

    ''' <summary>
    ''' Gets the "and" connector for plain text or HTML output.
    ''' </summary>
    Protected Shared ReadOnly Property [And](inHTML As Boolean) As String
      Get
        If inHTML Then
          Return " <FONT COLOR=#000099><I>and</I></FONT> "
        Else
          Return " and "
        End If
      End Get
    End Property


#End Region

#Region " Constructors / Factories "

    ''' <summary>
    ''' Method to create a new instance of this Model Compound Option which is a Deep Copy of the 
    ''' current instance, and return it as an IEntity.  Overridden to change the return type
    ''' to ModelCompoundOption.
    ''' </summary>
    ''' <returns>A new instance of this ModelCompoundOption which is a Deep Copy of this.</returns>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
      'we have managers, so we don't attach/detach
      Return New ModelCompoundOption(Me, copyUID)
    End Function

    ''' <summary>
    ''' Method to create a new instance of this Model Compound Option which is a Deep Copy of the 
    ''' current instance with a new owner, and return it as a ModelCompoundOption.  
    ''' </summary>
    ''' <returns>A new instance of this ModelCompoundOption which is a Deep Copy of this.</returns>
    Public Overridable Overloads Function Clone(forModel As Model, Optional copyUID As Boolean = False) As IModelEntity Implements IModelEntity.Clone
      Return New ModelCompoundOption(Me, forModel, copyUID)
    End Function

    ''' <summary>
    ''' Overridden so we can add the listeners once all IsPresentInSolutions are resolved.
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()
      ' Suboption terms of every model's local and shared options, then of the SOS options, are
      ' all resolved before any compound-option terms. A return of 0 ends resolution at once. The
      ' Finally block also runs on those early exits and on exceptions, so listeners are always
      ' attached, even after a partial resolution.
      Try
        For Each mdl As Model In mySOS.Models
          For Each tec As ModelTechnologyOption In mdl.LocalTechnologyOptions
            If Me.ResolveSuboptionTermReferences(tec.Suboptions, Function(id As Guid) tec.ResolveID(id)) = 0 Then
              'something happened and ArgException was thrown, bag out
              Exit Sub
            End If
          Next
          For Each tec As SharedModelTechnologyOption In mdl.SharedTechnologyOptions
            If Me.ResolveSuboptionTermReferences(tec.Suboptions, Function(id As Guid) tec.ResolveID(id)) = 0 Then
              'something happened and ArgException was thrown, bag out
              Exit Sub
            End If
          Next
        Next
        For Each tec As SOSTechnologyOption In mySOS.TechnologyOptions
          If Me.ResolveSuboptionTermReferences(tec.Suboptions, Function(id As Guid) tec.ResolveID(id)) = 0 Then
            'something happened and ArgException was thrown, bag out
            Exit Sub
          End If
        Next

        For Each mdl As Model In mySOS.Models
          If Me.ResolveCompoundOptionTermReferences(mdl.CompoundOptions, Function(id As Guid) mdl.ResolveID(id)) = 0 Then
            'something happened and ArgException was thrown, bag out
            Exit Sub
          End If
        Next
      Finally
        'once resolution is done and we didn't throw a serialization exception.
        AddAllListeners()
      End Try

    End Sub

    'Serialization and init 
    '   No serialization constructor for this class or its children since the listeners should not be saved on serialization.

    ''' <summary>
    ''' Standard constructor.
    ''' </summary>
    ''' <param name="forModel">Model to which this will belong.</param>
    Public Sub New(forModel As Model)
      Me.New(forModel, String.Empty)
    End Sub

    ''' <summary>
    ''' Minimal constructor.
    ''' </summary>
    ''' <param name="forModel">Model to which this will belong.</param>
    ''' <param name="name">Compound option name.</param>
    Public Sub New(forModel As Model, name As String)
      ' The base class gets no owner. Owner returns myModel, so it reads Nothing until the next
      ' line runs, including for the whole base constructor.
      MyBase.New(name)

      myModel = forModel
      mySOS = myModel.SystemOfSystems
    End Sub

    ''' <summary>
    ''' Creates a Deep Copy of the ModelCompoundOption for the given Model.
    ''' </summary>
    ''' <param name="copy">ModelCompoundOption to copy.</param>
    Public Sub New(copy As ModelCompoundOption, forModel As Model, Optional copyUID As Boolean = True)
      ' The base copy gets no model; ownership comes only from forModel through myModel.
      MyBase.New(copy, copyUID)

      myModel = forModel
      mySOS = myModel.SystemOfSystems
    End Sub

    ''' <summary>
    ''' Creates a Deep Copy of the ModelCompoundOption.
    ''' </summary>
    ''' <param name="copy">ModelCompoundOption to copy.</param>
    Public Sub New(copy As ModelCompoundOption, Optional copyUID As Boolean = False)
      ' copy must still be attached; with myModel Nothing the SystemOfSystems lookup throws.
      Me.New(copy, copy.myModel, copyUID:=copyUID)
    End Sub

    ''' <summary>
    ''' Prepare for GC; remove links to upstream updates.
    ''' </summary>
    Public Overrides Sub Detach()
      ' Listeners are removed while the terms are still in place, before the references are
      ' cleared. Setting the WithEvents fields to Nothing also unhooks their Handles methods.
      RemoveAllListeners()
      myModel = Nothing
      mySOS = Nothing
      MyBase.Detach()
    End Sub


    Public Overrides Function Equals(ByVal obj As Object) As Boolean
      If obj Is Me Then Return True

      Dim objID As ModelCompoundOption = TryCast(obj, ModelCompoundOption)
      If objID Is Nothing Then Return False

      Return (CType(Me, CompoundOption) = CType(objID, CompoundOption))
    End Function

    ''' <summary>
    ''' Anything that is not a ModelCompoundOption is rejected before the base comparison runs.
    ''' </summary>
    Public Overrides Overloads Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
      If other Is Me Then Return True

      Dim objID As ModelCompoundOption = TryCast(other, ModelCompoundOption)
      If objID Is Nothing Then Return False

      Return MyBase.Equals(other, idMap)

    End Function


    Public Overrides Overloads Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
      If other Is Me Then Return True

      Dim objID As ModelCompoundOption = TryCast(other, ModelCompoundOption)
      If objID Is Nothing Then Return False

      Return MyBase.NonGUIDEquals(other)
    End Function


#End Region


#Region " Methods "

    ''' <summary>
    ''' Called from the Finally block of ResolveAllReferences, so terms get listeners only once
    ''' resolution has ended.
    ''' </summary>
    Protected Overridable Sub AddAllListeners()
      For Each cmpTerm As CompoundOptionTerm In Me.CompoundTerms
        AddTermListeners(cmpTerm)
      Next
    End Sub

    Protected Overridable Sub RemoveAllListeners()
      For Each cmpTerm As CompoundOptionTerm In Me.CompoundTerms
        RemoveTermListeners(cmpTerm)
      Next
    End Sub


    ''' <summary>
    ''' Checks whether tfp1 and tfp2 have the same time units, number of intervals, and start date. 
    ''' </summary>
    Protected Shared Function AreSame(tfp1 As ITimeframeProvider, tfp2 As ITimeframeProvider) As Boolean
      ' Apart from the same-instance shortcut, Date.Compare needs the start dates to be exactly
      ' equal, time of day included.
      If tfp1 Is tfp2 Then Return True
      Return ( _
        tfp1.TimeUnits = tfp2.TimeUnits AndAlso _
        tfp1.NumTimeIntervals = tfp2.NumTimeIntervals AndAlso _
        Date.Compare(tfp1.StartDate, tfp2.StartDate) = 0)
    End Function

    ''' <summary>
    ''' Determines whether toTest has time units and number intervals of equal or
    ''' coarser resolution than baseline and whether the start dates are compatible
    '''  (see below). Also returns true of the timeframes do not overlap.
    '''  Two start dates are compatible if they have the same year and month. 
    ''' </summary>
    ''' <returns>True if the timeframes do not overlap OR if the units of toTest
    ''' are the same or less than baseline, the number of intervals of toTest are the
    ''' same or less than baseline and the year and month of toTest are the same as baseline
    '''  or toTest is one of the resolutions of baseline</returns>
    Protected Shared Function AreCompatible(baseline As ITimeframeProvider, toTest As ITimeframeProvider) As Boolean

      If baseline Is toTest Then Return True
      ' Timeframes that do not overlap cannot conflict, so they pass before units are looked at.
      If Not baseline.DateRange.Overlaps(toTest.DateRange) Then Return True

      ' TimeUnits values are compared by order: a toTest unit that compares lower than the
      ' baseline's is rejected.
      If toTest.TimeUnits < baseline.TimeUnits Then Return False
      ' An overlapping baseline in years is never compatible with a different provider, whatever
      ' units toTest uses.
      If baseline.TimeUnits = TimeAccumulation.Units.YEARS Then Return False

      'now try to find compatibility relationship between frames
      Dim toTestStart As Date = toTest.StartDate

      ' Integer.MinValue is the not-found result of IndexOfDate, and any other index counts as
      ' compatible. Only units and start date are tested here; interval counts are not compared.
      Dim subTestStart As Integer
      subTestStart = baseline.NumTimeIntervals(baseline.StartDate, toTestStart, True)

      Return subTestStart <> Integer.MinValue

    End Function


    Protected Overridable Sub AddTermListeners(ByVal sdt As CompoundOptionTerm)
      If sdt Is Nothing Then Exit Sub

    End Sub

    Protected Overridable Sub RemoveTermListeners(ByVal sdt As CompoundOptionTerm)
      If sdt Is Nothing Then Exit Sub

    End Sub

    Protected Overridable Sub AddOptionListeners(ByVal tecOpt As TechnologyOption)
      If tecOpt Is Nothing OrElse _listeningTo.Contains(tecOpt) Then Exit Sub

      'Technically this option may not be on the model - it could be from any other model or the SOS.  
      'This included the Model which any options exclusively against that model should have already
      'fired a model comp opt changed event which would hit us already and exclusive ones don't qualify.
      Dim SOSOpt As SOSTechnologyOption = TryCast(tecOpt, SOSTechnologyOption)

      _listeningTo.Add(tecOpt)
    End Sub

    Protected Overridable Sub RemoveOptionListeners(ByVal tecOpt As TechnologyOption)
      If tecOpt Is Nothing Then Exit Sub

      'Technically this option may not be on the model - it could be from any other model or the SOS.  
      'This included the Model which any options exclusively against that model should have already
      'fired a model comp opt changed event which would hit us already and exclusive ones don't qualify.
      Dim SOSOpt As SOSTechnologyOption = TryCast(tecOpt, SOSTechnologyOption)

      _listeningTo.Remove(tecOpt)
    End Sub

    Protected Overridable Sub AddModelListeners(ByVal m As Model)
      If m Is Nothing OrElse _listeningTo.Contains(m) Then Exit Sub
      _listeningTo.Add(m)
    End Sub

    Protected Overridable Sub RemoveModelListeners(ByVal m As Model)
      If m Is Nothing Then Exit Sub
      _listeningTo.Remove(m)
    End Sub

    Private Function GetTypeAndIDString(subOpt As IIsPresentInSolution, inHtml As Boolean) As String
      ' subOpt must not be Nothing and must implement IStringIdentified, or the DirectCast throws.
      ' The result is the type name, a space, then the ID, bold in HTML.
      Dim sb As New StringBuilder(subOpt.TypeName, 128)
      sb.Append(" "c)
      If inHtml Then sb.Append("<b>")
      sb.Append(DirectCast(subOpt, IStringIdentified).StringID)
      If inHtml Then sb.Append("</b>")
      Return sb.ToString()
    End Function

    Private Sub me_AddedDependencyTerm(sender As CompoundOption, args As ModifiedListWithUndoEventArgs(Of CompoundOptionTerm)) Handles MyBase.AddedCompoundTerm
      AddTermListeners(args.Item)
    End Sub

    Private Sub me_RemovedDependencyTerm(sender As CompoundOption, args As ModifiedListWithUndoEventArgs(Of CompoundOptionTerm)) Handles MyBase.RemovedCompoundTerm
      RemoveTermListeners(args.Item)
    End Sub

    ''' <summary>
    ''' Drops a removed model from _listeningTo so the set no longer holds a model the SOS has let
    ''' go.
    ''' </summary>
    Private Sub mySOS_RemovedModel(sender As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of Model)) Handles mySOS.RemovedModel
      RemoveModelListeners(args.Item)
    End Sub

#End Region

  End Class

  <TypeNameAttribute("model constraint")>
  Public Class ModelConstraint
    Inherits Constraint
    Implements IModelEntity

#Region " Fields "

    ''' <summary>
    ''' Gets the Model that contains this.  NOTE: RenameToSync on Model may not be
    ''' sufficient to keep this in sync since this may also be included in other Diagrams
    ''' of Models which would not trigger this component and it would take a full Entity-tree upate
    ''' to force update this component membership in other Diagrams.
    ''' </summary>
    Public ReadOnly Property Model As Model Implements IModelEntity.Model
      Get
        Return myModel
      End Get
    End Property

    Protected WithEvents myModel As Model
    Protected WithEvents mySOS As SystemOfSystems

#End Region

#Region " Properties "

    ''' <summary>
    ''' Gets a string with the name of the class instance used when logging operations on the class.
    ''' </summary>
    ''' <remarks>This exposes functionality of the Component base class so that it can be properly 
    ''' logged by SOSComponent.
    ''' </remarks>
    Public Overrides ReadOnly Property TypeName As String
      Get
        Return GetTypeName(Me, "Name")
      End Get
    End Property

    ''' <summary>
    ''' Gets the SystemOfSystems which contains the Model containing this.
    ''' </summary>
    Public ReadOnly Property SystemOfSystems As SystemOfSystems Implements IModelEntity.SystemOfSystems
      Get
        Return mySOS
      End Get
    End Property


#End Region

#Region " Constructors / Factories "
    'Serialization and init 
    'No. In and Out properties since listeners should not be saved.

    ''' <summary>
    ''' Returns a deep copy of the current instance as an IEntity, as a ModelConstraint.
    ''' </summary>
    ''' <returns>A new ModelConstraint structured as the current instance.</returns>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
      Return New ModelConstraint(Me, copyUID)
    End Function

    ''' <summary>
    ''' Method to create a new instance of this Model Constraint which is a Deep Copy of the 
    ''' current instance with a new owner, and return it as a ModelConstraint.  
    ''' </summary>
    ''' <returns>A new instance of this ModelConstraint which is a Deep Copy of this.</returns>
    Public Overridable Overloads Function Clone(forModel As Model, Optional copyUID As Boolean = False) As IModelEntity Implements IModelEntity.Clone
      Return New ModelConstraint(Me, forModel, copyUID)
    End Function


#End Region

#Region " Methods "

    ''' <summary>
    ''' Shadows, not Overrides: a call made through a Constraint reference runs the base
    ''' CheckIsEffected, not this one. Only the model's local technology options are checked.
    ''' </summary>
    Public Overridable Shadows Function CheckIsEffected(Optional ByVal errLog As Log = Nothing) As Log
      Return MyBase.CheckIsEffected(Of ModelTechnologyOption)(myModel.LocalTechnologyOptions, errLog)
    End Function

    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
      ValidateLog(errLog)
      ' The effect check runs first and writes into the same log that the base usability checks
      ' then extend.
      Return MyBase.VerifyUsability(CheckIsEffected(errLog))
    End Function

    ''' <summary>
    ''' Evaluates the constraint with respect to this.Model under the supplied UpgradeConfiguration configuration.  Returns
    ''' a Response and may install that Response.
    ''' </summary>
    Public Overloads Overrides Function Evaluate(Optional ByVal config As SOSUpgradeConfiguration = Nothing,
                                                 Optional ByVal installResp As Boolean = True) As Response
      ' Evaluate() with no argument always returns Nothing and installs nothing.
      If config Is Nothing Then Return Nothing

      'The owning model
      Dim SOSConfig As ModelUpgradeConfiguration = Nothing
      ' A config with no entry for this model gives Nothing, and no response is installed.
      If Not config.ModelUpgradeConfigs.TryGetValue(myModel, SOSConfig) Then
        Return Nothing
      End If

      Return Evaluate(SOSConfig, installResp)
    End Function

    ''' <summary>
    ''' Evaluates the constraint with respect to this.Model under the supplied UpgradeConfiguration configuration.  Returns
    ''' a Response and may install that Response.
    ''' </summary>
    Public Overridable Overloads Function Evaluate(ByVal config As ModelUpgradeConfiguration,
                                                 Optional ByVal installResp As Boolean = True) As Response
      If config Is Nothing Then Return Nothing
      ' Always evaluates all calculation components against the config's upgrade maps.
      Dim r As Response = MyBase.Evaluate(Of ModelTechnologyOption, ModelTechnologySuboption)(config.GetUpgradeMaps(), Constraint.CALCULATION_COMPONENTS.ALL)
      ' Installing replaces any response already stored for this constraint in the config.
      If installResp Then config.Response(Me) = r

      Return r

    End Function


    ''' <summary>
    ''' Clear reference to owner and bound elements.
    ''' </summary>
    Public Overrides Sub Detach()
      myModel = Nothing
      mySOS = Nothing
      MyBase.Detach()
    End Sub


    Public Overrides Function Equals(ByVal obj As Object) As Boolean
      If obj Is Me Then Return True

      Dim objID As ModelConstraint = TryCast(obj, ModelConstraint)
      If objID Is Nothing Then Return False

      Return (CType(Me, Constraint) = CType(objID, Constraint))
    End Function

    Public Overrides Overloads Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
      If other Is Me Then Return True

      Dim objID As ModelConstraint = TryCast(other, ModelConstraint)
      If objID Is Nothing Then Return False

      Return MyBase.Equals(other, idMap)

    End Function

    Public Overrides Overloads Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
      If other Is Me Then Return True

      Dim objID As ModelConstraint = TryCast(other, ModelConstraint)
      If objID Is Nothing Then Return False

      Return MyBase.NonGUIDEquals(other)
    End Function

    Public Sub New(forModel As Model)
      Me.New(forModel, String.Empty, "", 0)
    End Sub

    ''' <summary>
    ''' Defaults to MINIMIZE, unlike the prototypes' MAXIMIZE. Period and cumulative responses are
    ''' on by default and single-value responses are off.
    ''' </summary>
    Public Sub New(forModel As Model,
                   ByVal name As String, Optional ByVal units As String = "",
                   Optional ByVal improvementType As ImprovementType = ImprovementType.MINIMIZE,
                   Optional ByVal usePeriodResps As Boolean = True,
                   Optional ByVal useCumulativeResps As Boolean = True,
                   Optional ByVal useSingleValResps As Boolean = False,
                   Optional evalMode As ResponseFunction.EvaluationModeEnum = ResponseFunction.EvaluationModeEnum.Internal)

      ' forModel is both the owner and the timeframe provider, so the model itself supplies the
      ' constraint's timeframe. forModel must not be Nothing, since its SystemOfSystems is read
      ' below.
      MyBase.New(forModel, DirectCast(forModel, ITimeframeProvider), name, units, improvementType,
                 usePeriodResps, useCumulativeResps, useSingleValResps, evalMode)  ' this sets owner and links bound properties

      ' Default response data is installed only by this constructor, after myModel and mySOS are
      ' set. The copy constructors do not install it.
      myModel = forModel
      mySOS = myModel.SystemOfSystems

      ' Set all items in maps to be the default value.
      InstallAllDefaultResponseData()

    End Sub

    ''' <summary>
    ''' Creates a Deep Copy of the ModelConstraint.
    ''' </summary>
    ''' <param name="copy">ModelConstraint to copy.</param>
    Public Sub New(ByVal copy As ModelConstraint, forModel As Model, Optional copyUID As Boolean = True)
      ' This overload defaults copyUID to True and keeps the GUID. Clone and the one-argument copy
      ' default to False.
      MyBase.New(copy, forModel, DirectCast(forModel, ITimeframeProvider), copyUID)   ' this sets owner

      myModel = forModel

      mySOS = myModel.SystemOfSystems

    End Sub

    ''' <summary>
    ''' Creates a Deep Copy of the ModelConstraint.
    ''' </summary>
    ''' <param name="copy">ModelConstraint to copy.</param>
    Public Sub New(ByVal copy As ModelConstraint, Optional copyUID As Boolean = False)
      ' copy must still be attached: a detached copy has myModel Nothing, and reading its
      ' SystemOfSystems throws NullReferenceException.
      Me.New(copy, copy.myModel, copyUID:=copyUID)
    End Sub


#End Region


  End Class

#End Region

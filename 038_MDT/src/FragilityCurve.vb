#Region "Imports"

Imports Common
Imports Common.Collections
Imports Common.Distributions
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports System.Text.Json.Serialization
Imports Common.Undoing
Imports Common.Util

#End Region

#Region "FragilityCurve object"

''' <summary>
''' Defines the behavior of an object that models a cumulative density function (CDF).  CDF's are monotonically 
''' increasing from [0, 1].
''' </summary>
<Serializable()>
<TypeNameAttribute("fragility curve")>
Public Class FragilityCurve : Inherits Entity

#Region "ERR object"

  ''' <summary>
  ''' Defines error codes for conditions associated with fragility curves.
  ''' </summary>
  Private Enum ERRS As Integer

#Region "Members"

    ''' <summary>
    ''' Defines an error condition associated with a lack of an MTTR distribution.
    ''' </summary>
    NO_MTTR = 0

    ''' <summary>
    ''' Defines an error condition associated with a lack of an MTBF distribution for a case where the curve 
    ''' is time accumulating.
    ''' </summary>
    NO_MTBF = 1

    ''' <summary>
    ''' Defines an error condition associated with a lack of a probability generator distribution.
    ''' </summary>
    NO_PROB_GEN = 2

    ''' <summary>
    ''' Defines an error condition where the MTTR distribution may produce a negative value.
    ''' </summary>
    MTTR_MAY_BE_NEG = 3

    ''' <summary>
    ''' Defines an error condition where the MTTR distribution has the potential of producing no positive values.
    ''' </summary>
    MTTR_NON_POS = 4

    ''' <summary>
    ''' Defines an error condition where the MTTR distribution cannot produce a positive value.
    ''' </summary>
    MTTR_WILL_BE_NEG = 5

    ''' <summary>
    ''' Defines an error condition where the MTBF distribution may produce a negative value for a case where the
    ''' curve is time accumulating.
    ''' </summary>
    MTBF_MAY_BE_NEG = 6

    ''' <summary>
    ''' Defines an error condition where the MTBF distribution has the potential of producing no positive values for a
    ''' case where the curve is time accumulating.
    ''' </summary>
    MTBF_NON_POS = 7

    ''' <summary>
    ''' Defines an error condition where the MTBF distribution cannot produce a positive value for a
    ''' case where the curve is time accumulating.
    ''' </summary>
    MTBF_WILL_BE_NEG = 8

#End Region  ' Members

  End Enum ' ERRS

#End Region  ' ERR object

#Region "Members"

#Region "Property Infos"

  ''' <summary>
  ''' Defines the property info associated with this object's probability generator.
  ''' </summary>
  <NonSerialized()>
  Private Shared ReadOnly PROB_GEN_PROP As System.Reflection.PropertyInfo = GetType(FragilityCurve).GetProperty(PROB_GEN_TAG, Type.EmptyTypes)

  ''' <summary>
  ''' Defines the property info associated with this object's MTTR.
  ''' </summary>
  <NonSerialized()>
  Private Shared ReadOnly MTTR_PROP As System.Reflection.PropertyInfo = GetType(FragilityCurve).GetProperty(MTTR_TAG, Type.EmptyTypes)

  ''' <summary>
  ''' Defines the property info associated with this object's failure mode.
  ''' </summary>
  <NonSerialized()>
  Private Shared ReadOnly FAIL_MODE_PROP As System.Reflection.PropertyInfo = GetType(FragilityCurve).GetProperty("FailureMode",
                                                                                                                Type.EmptyTypes)

  ''' <summary>
  ''' Defines the property info associated with this object's MTBF.
  ''' </summary>
  <NonSerialized()>
  Private Shared ReadOnly MTBF_PROP As System.Reflection.PropertyInfo = GetType(FragilityCurve).GetProperty("MTBF", Type.EmptyTypes)

#End Region  ' Property Infos

  ''' <summary>
  ''' Defines the log entry manager for this object.
  ''' </summary>
  <NonSerialized()>
  Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(FragilityCurve), False)

  ''' <summary>
  ''' Defines a list of distributions to use when the user is interacting with the distribution used by this
  ''' fragility curve to define the mean time to repair.
  ''' </summary>
  <NonSerialized()>
  Public Shared ReadOnly MTTR_DISTS() As String = {Common.Util.UtilFuncs.GetTypeName(Of Discrete)("Name"),
                                                   Common.Util.UtilFuncs.GetTypeName(Of Distributions.Exponential)("Name"),
                                                   Common.Util.UtilFuncs.GetTypeName(Of Distributions.Triangular)("Name"),
                                                   Common.Util.UtilFuncs.GetTypeName(Of Distributions.Normal)("Name"),
                                                   Common.Util.UtilFuncs.GetTypeName(Of Distributions.LogNormal)("Name"),
                                                   Common.Util.UtilFuncs.GetTypeName(Of Distributions.Fixed)("Name"),
                                                   Common.Util.UtilFuncs.GetTypeName(Of Distributions.Uniform)("Name")}

  ''' <summary>
  ''' Defines a list of distributions that can be used as the probability generator for this fragility curve.
  ''' </summary>
  <NonSerialized()>
  Public Shared ReadOnly PG_DISTS() As String = {Common.Util.UtilFuncs.GetTypeName(Of Discrete)("Name"),
                                                 Common.Util.UtilFuncs.GetTypeName(Of Distributions.Exponential)("Name"),
                                                 Common.Util.UtilFuncs.GetTypeName(Of Distributions.Triangular)("Name"),
                                                 Common.Util.UtilFuncs.GetTypeName(Of Distributions.Normal)("Name"),
                                                 Common.Util.UtilFuncs.GetTypeName(Of Distributions.LogNormal)("Name"),
                                                 Common.Util.UtilFuncs.GetTypeName(Of Distributions.Fixed)("Name"),
                                                 Common.Util.UtilFuncs.GetTypeName(Of Distributions.Uniform)("Name"),
                                                 Common.Util.UtilFuncs.GetTypeName(Of FixedCDFDist)("Name")}

  ''' <summary>
  ''' Defines the tag used for the mean time to repair (MTTR) property.
  ''' </summary>
  <NonSerialized()>
  Private Const MTTR_TAG As String = "MTTR"

  ''' <summary>
  ''' Defines the tag used for the probability generator property.
  ''' </summary>
  <NonSerialized()>
  Private Const PROB_GEN_TAG As String = "ProbabilityGenerator"

  ''' <summary>
  ''' Defines the distribution used as the probability generator.
  ''' </summary>
  Private _probDist As Distributions.IDistribution

  ''' <summary>
  ''' Defines the distribution of times associated with repair times for time accumulating failures.
  ''' </summary>
  Private _mttrDist As IDistribution

  ''' <summary>
  ''' Defines the distribution of times until failure.
  ''' </summary>
  Private _mtbfDist As ITimeGenerator

  ''' <summary>
  ''' Holds the current failure mode.
  ''' </summary>
  Private _ftMode As FailureModeEnum = FailureModeEnum.Instantaneous

#End Region  ' Members

#Region "Events"

  ''' <summary>
  ''' Defines the event that is raised when a new value has been proposed for mean time to repair.
  '''
  ''' Event handlers should have the signature:
  ''' Sub(sender as FragilityCurve, e as ModifyingValueEventArgs(Of IDistribution))
  ''' </summary>
  Public Event ChangingMTTR As EventHandler(Of FragilityCurve, ModifyingValueEventArgs(Of IDistribution))

  ''' <summary>
  ''' Defines the event that is raised after a change to the time to repair has been accepted.
  '''
  ''' Event handlers should have the signature:
  ''' Sub(sender as FragilityCurve, e as ModifyingValueEventArgs(Of IDistribution))
  ''' </summary>
  Public Event AfterChangingMTTR As EventHandler(Of FragilityCurve, ModifyingValueEventArgs(Of IDistribution))

  ''' <summary>
  ''' Defines the event that is raised after a change to the time to repair has been made.
  '''
  ''' Event handlers should have the signature:
  ''' Sub(sender as FragilityCurve, e as ModifiedValueWithUndoEventArgs(Of IDistribution))
  '''  </summary>
  Public Event ChangedMTTR As EventHandler(Of FragilityCurve, ModifiedValueWithUndoEventArgs(Of IDistribution))

  ''' <summary>
  ''' Defines the event that is raised after a change to the time to repair has been canceled.
  '''
  ''' Event handlers should have the signature:
  ''' Sub(sender as FragilityCurve, e as ModifyValueCanceledEventArgs(Of IDistribution))
  '''  </summary>
  Public Event ChangeMTTRCanceled As EventHandler(Of FragilityCurve, ModifyValueCanceledEventArgs(Of IDistribution))

  ''' <summary>
  ''' Defines the event that is raised when a new value has been proposed for mean time between failures.
  '''
  ''' Event handlers should have the signature:
  ''' Sub(sender as FragilityCurve, e as ModifyingValueEventArgs(Of ITimeGenerator))
  ''' </summary>
  Public Event ChangingMTBF As EventHandler(Of FragilityCurve, ModifyingValueEventArgs(Of ITimeGenerator))

  ''' <summary>
  ''' Defines the event that is raised after a change to the time between failures has been accepted.
  '''
  ''' Event handlers should have the signature:
  ''' Sub(sender as FragilityCurve, e as ModifyingValueEventArgs(Of ITimeGenerator))
  ''' </summary>
  Public Event AfterChangingMTBF As EventHandler(Of FragilityCurve, ModifyingValueEventArgs(Of ITimeGenerator))

  ''' <summary>
  ''' Defines the event that is raised after a change to the time between failures has been made.
  '''
  ''' Event handlers should have the signature:
  ''' Sub(sender as FragilityCurve, e as ModifiedValueWithUndoEventArgs(Of ITimeGenerator))
  '''  </summary>
  Public Event ChangedMTBF As EventHandler(Of FragilityCurve, ModifiedValueWithUndoEventArgs(Of ITimeGenerator))

  ''' <summary>
  ''' Defines the event that is raised after a change to the time between failures has been canceled.
  '''
  ''' Event handlers should have the signature:
  ''' Sub(sender as FragilityCurve, e as ModifyValueCanceledEventArgs(Of ITimeGenerator))
  '''  </summary>
  Public Event ChangeMTBFCanceled As EventHandler(Of FragilityCurve, ModifyValueCanceledEventArgs(Of ITimeGenerator))

  ''' <summary>
  ''' Defines the event that is raised when a new value has been proposed for the failure mode.
  '''
  ''' Event handlers should have the signature:
  ''' Sub(sender as FragilityCurve, e as ModifyingValueEventArgs(Of FailureModeEnum))
  ''' </summary>
  Public Event ChangingFailureMode As EventHandler(Of FragilityCurve, ModifyingValueEventArgs(Of FailureModeEnum))

  ''' <summary>
  ''' Defines the event that is raised after a change to the failure mode has been accepted.
  '''
  ''' Event handlers should have the signature:
  ''' Sub(sender as FragilityCurve, e as ModifyingValueEventArgs(Of FailureModeEnum))
  ''' </summary>
  Public Event AfterChangingFailureMode As EventHandler(Of FragilityCurve, ModifyingValueEventArgs(Of FailureModeEnum))

  ''' <summary>
  ''' Defines the event that is raised after a change to the failure mode has been made.
  '''
  ''' Event handlers should have the signature:
  ''' Sub(sender as FragilityCurve, e as ModifiedValueWithUndoEventArgs(Of FailureModeEnum))
  '''  </summary>
  Public Event ChangedFailureMode As EventHandler(Of FragilityCurve, ModifiedValueWithUndoEventArgs(Of FailureModeEnum))

  ''' <summary>
  ''' Defines the event that is raised after a change to the failure mode has been canceled.
  '''
  ''' Event handlers should have the signature:
  ''' Sub(sender as FragilityCurve, e as ModifyValueCanceledEventArgs(Of FailureModeEnum))
  '''  </summary>
  Public Event ChangeFailureModeCanceled As EventHandler(Of FragilityCurve, ModifyValueCanceledEventArgs(Of FailureModeEnum))

  ''' <summary>
  ''' Defines the event that is raised when a new value has been proposed for the probability generator.
  '''
  ''' Event handlers should have the signature:
  ''' Sub(sender as FragilityCurve, e as ModifyingValueEventArgs(Of IDistribution))
  ''' </summary>
  Public Event ChangingProbabilityGenerator As EventHandler(Of FragilityCurve, ModifyingValueEventArgs(Of IDistribution))

  ''' <summary>
  ''' Defines the event that is raised after a change to the probability generator has been accepted.
  '''
  ''' Event handlers should have the signature:
  ''' Sub(sender as FragilityCurve, e as ModifyingValueEventArgs(Of IDistribution))
  ''' </summary>
  Public Event AfterChangingProbabilityGenerator As EventHandler(Of FragilityCurve, ModifyingValueEventArgs(Of IDistribution))

  ''' <summary>
  ''' Defines the event that is raised after a change to the probability generator has been made.
  '''
  ''' Event handlers should have the signature:
  ''' Sub(sender as FragilityCurve, e as ModifiedValueWithUndoEventArgs(Of IDistribution))
  '''  </summary>
  Public Event ChangedProbabilityGenerator As EventHandler(Of FragilityCurve, ModifiedValueWithUndoEventArgs(Of IDistribution))

  ''' <summary>
  ''' Defines the event that is raised after a change to the probability generator has been canceled.
  '''
  ''' Event handlers should have the signature:
  ''' Sub(sender as FragilityCurve, e as ModifyValueCanceledEventArgs(Of IDistribution))
  '''  </summary>
  Public Event ChangeProbabilityGeneratorCanceled As EventHandler(Of FragilityCurve, ModifyValueCanceledEventArgs(Of IDistribution))

#End Region  ' Events

#Region "Properties"

  ''' <summary>
  ''' Defines a get-only property that returns true if this is a time accumulating fragility curve and false otherwise.
  ''' </summary>
  Public ReadOnly Property IsTimeAccumulating() As Boolean
    Get
      ' Both IsTimeAccumulating and IsInstantaneous compare against a single enum value. An
      ' out-of-range FailureModeEnum value makes both false, so code testing one cannot assume the
      ' opposite of the other.
      Return _ftMode = FailureModeEnum.TimeAccumulation
    End Get
  End Property

  ''' <summary>
  ''' Defines the interface for an object that models the time to failure.
  ''' </summary>
  Public Interface ITimeGenerator

#Region "Methods"

    ''' <summary>
    ''' Returns the time to failure given that the current model time is atTime, the end of the simulation is at
    ''' endTime, and the current intensity is intensity.
    ''' </summary>
    ''' <param name="atTime">The model's current time.</param>
    ''' <param name="endTime">The end of the current replication's time.</param>
    ''' <param name="intensity">The current intensity.</param>
    ''' <returns>A non-negative time after atTime.</returns>
    Function GenerateTime(ByVal atTime As Double,
                          ByVal endTime As Double,
                          ByVal intensity As Double) As Double

    ''' <summary>
    ''' Clones this time generator.
    ''' </summary>
    ''' <returns>An equivalent time generator to this one.</returns>
    Function Clone() As ITimeGenerator

#End Region  ' Methods

  End Interface

  ''' <summary>
  ''' Defines the relationship between probability generator and MTTR.
  '''
  ''' Instantaneous - probabilities will be based on number of cycles.  MTTR is treated as a repair downtime.
  ''' Time Accumulation - probabilities will be based on the time the entity accumulates.
  ''' </summary>
  Public Enum FailureModeEnum As Integer

    ''' <summary>
    ''' Defines failures that are based on accumulated instantaneous events such as switch failures or starting
    ''' failures.
    ''' </summary>
    Instantaneous = 0

    ''' <summary>
    ''' Defines failures where the time since repair is an important component of the failure probability.
    ''' </summary>
    TimeAccumulation = 1

  End Enum

#End Region  ' Properties

#Region "Fragility curve models"

  ''' <summary>
  ''' Gets the type name of this object.
  ''' </summary>
  <JsonIgnore>
  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' Adds the log entry prototypes of this object to into.
  ''' </summary>
  ''' <param name="into">The collection into which to put the prototypes.</param>
  Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
    ' Base prototypes are added first, then this class's entries.
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  ''' <summary>
  ''' Registers the log entries into reg.
  ''' </summary>
  ''' <param name="reg">The registry into which to register these entries.</param>
  Public Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
    ' Shared methods do not override, so the Entity registration is called by name. A derived
    ' class's own RegisterAllLogEntries would need to call this one the same way to register these
    ' entries.
    Entity.RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(reg)
  End Sub

#End Region  ' Fragility curve models

#Region "Properties"

  ''' <summary>
  ''' Holds the associated distribution for time accumulating components.
  ''' </summary>
  <EventAffiliatedValue()>
  Public Property MTTR As Distributions.IDistribution
    Get
      Return _mttrDist
    End Get
    Set(ByVal value As Distributions.IDistribution)
      ' A plain assignment goes through the indexed setter with a new, empty-named UndoPack.
      ' Events, property-change notice and undo handling are therefore the same for both forms.
      Me.MTTR(New UndoPack("")) = value
    End Set
  End Property

  ''' <summary>
  ''' Holds the associated distribution for time accumulating components.
  ''' </summary>
  <JsonIgnore>
  Public WriteOnly Property MTTR(ByVal undos As IUndoPack) As Distributions.IDistribution
    Set(ByVal dist As Distributions.IDistribution)

      ' Wrapping happens before the undoable change. The stored value, the raised events and the
      ' change description therefore all see the wrapped distribution, not the one passed in.
      dist = UtilFuncs.WrapCustomDistributionIfNeeded(dist)

      ' The ...Event arguments are the hidden delegate fields Visual Basic creates for each Event;
      ' they are Nothing while no handler is attached. MTTR_PROP is looked up by MTTR_TAG with
      ' Type.EmptyTypes, which picks the plain MTTR property and not the indexed write-only one.
      ' MTTR_TAG must therefore stay equal to the property name.
      UndoManager.ExecuteUndoablePropertyChange(Of FragilityCurve, Distributions.IDistribution)(
          Me, MTTR_TAG, _mttrDist, dist, ChangingMTTREvent,
          AfterChangingMTTREvent, ChangedMTTREvent,
          ChangeMTTRCanceledEvent, Sub(s) MyBase.RaisePropertyChanged(s),
          MTTR_PROP, "MTTR change",
          Common.Entities.UtilFuncs.BuildChangeDescription(Of IDistribution)(MTTR_TAG, Me, _mttrDist, dist), undos)

    End Set
  End Property

  ''' <summary>
  ''' Holds the associated distribution for time accumulating components.
  ''' </summary>
  <EventAffiliatedValue()>
  Public Property MTBF As ITimeGenerator
    Get
      Return _mtbfDist
    End Get
    Set(ByVal value As ITimeGenerator)
      ' A plain assignment goes through the indexed setter with a new, empty-named UndoPack, so
      ' both forms behave the same.
      Me.MTBF(New UndoPack("")) = value
    End Set
  End Property

  ''' <summary>
  ''' Holds the associated distribution for time accumulating components.
  ''' </summary>
  <JsonIgnore>
  Public WriteOnly Property MTBF(ByVal undos As IUndoPack) As ITimeGenerator
    Set(ByVal dist As ITimeGenerator)

      ' Wrapping happens before the undoable change. The stored generator, the raised events and
      ' the change description therefore all see the wrapped time generator.
      dist = UtilFuncs.WrapCustomTimeGeneratorIfNeeded(dist)

      ' NameOf(MTBF) follows a rename of the property. MTBF_PROP, however, looks up the literal
      ' "MTBF", which would have to be changed by hand.
      UndoManager.ExecuteUndoablePropertyChange(Of FragilityCurve, ITimeGenerator)(
          Me, NameOf(MTBF), _mtbfDist, dist, ChangingMTBFEvent,
          AfterChangingMTBFEvent, ChangedMTBFEvent,
          ChangeMTBFCanceledEvent, Sub(s) MyBase.RaisePropertyChanged(s),
          MTBF_PROP, "MTBF change",
          Common.Entities.UtilFuncs.BuildChangeDescription(Of ITimeGenerator)(NameOf(MTBF), Me, _mtbfDist, dist), undos)

    End Set
  End Property

  ''' <summary>
  ''' Defines whether this fragility curve is for an instantaneous component.
  ''' </summary>
  Public ReadOnly Property IsInstantaneous() As Boolean
    Get
      Return _ftMode = FailureModeEnum.Instantaneous
    End Get
  End Property

  ''' <summary>
  ''' Holds the associated probability generator.
  ''' </summary>
  <EventAffiliatedValue()>
  Public Property ProbabilityGenerator As Distributions.IDistribution
    Get
      Return _probDist
    End Get
    Set(ByVal value As Distributions.IDistribution)
      ' A plain assignment goes through the indexed setter with a new, empty-named UndoPack, so
      ' both forms behave the same.
      Me.ProbabilityGenerator(New UndoPack("")) = value
    End Set
  End Property

  ''' <summary>
  ''' Holds the associated probability generator.
  ''' </summary>
  <JsonIgnore>
  Public WriteOnly Property ProbabilityGenerator(ByVal undos As IUndoPack) As Distributions.IDistribution
    Set(ByVal dist As Distributions.IDistribution)

      dist = UtilFuncs.WrapCustomDistributionIfNeeded(dist)

      ' The description uses the display label "Probability Generator", while the change is tagged
      ' with PROB_GEN_TAG. That tag must keep matching the property name, since PROB_GEN_PROP is
      ' looked up by it.
      UndoManager.ExecuteUndoablePropertyChange(Of FragilityCurve, Distributions.IDistribution)(
          Me, PROB_GEN_TAG, _probDist, dist, ChangingProbabilityGeneratorEvent,
          AfterChangingProbabilityGeneratorEvent, ChangedProbabilityGeneratorEvent,
          ChangeProbabilityGeneratorCanceledEvent, Sub(s) MyBase.RaisePropertyChanged(s),
          PROB_GEN_PROP, "probability generator change",
          Common.Entities.UtilFuncs.BuildChangeDescription(Of IDistribution)("Probability Generator", Me, _probDist, dist), undos)

    End Set
  End Property

  ''' <summary>
  ''' Holds the failure mode.
  ''' </summary>
  <EventAffiliatedValue()>
  Public Property FailureMode As FailureModeEnum
    Get
      Return _ftMode
    End Get
    Set(ByVal value As FailureModeEnum)
      ' A plain assignment goes through the indexed setter with a new, empty-named UndoPack, so
      ' both forms behave the same.
      Me.FailureMode(New UndoPack("")) = value
    End Set
  End Property

  ''' <summary>
  ''' Holds the failure mode.
  ''' </summary>
  <JsonIgnore>
  Public WriteOnly Property FailureMode(ByVal undos As IUndoPack) As FailureModeEnum
    Set(ByVal ftMode As FailureModeEnum)

      ' An enum needs no wrapping. FAIL_MODE_PROP looks up the literal "FailureMode", so a rename
      ' of this property must also change that string.
      UndoManager.ExecuteUndoablePropertyChange(Of FragilityCurve, FailureModeEnum)(
          Me, NameOf(FailureMode), _ftMode, ftMode, ChangingFailureModeEvent,
          AfterChangingFailureModeEvent, ChangedFailureModeEvent,
          ChangeFailureModeCanceledEvent, Sub(s) MyBase.RaisePropertyChanged(s),
          FAIL_MODE_PROP, "failure mode change",
          Common.Entities.UtilFuncs.BuildChangeDescription(Of FailureModeEnum)("Failure Mode", Me, _ftMode, ftMode), undos)

    End Set
  End Property

#End Region  ' Properties

#Region "Check"

  ''' <summary>
  ''' Checks  this object's MTTR to verify it has valid properties
  ''' </summary>
  ''' <param name="owner">The object that owns this property.</param>
  ''' <param name="errLog">A log onto which to write error messages.</param>
  ''' <returns>errLog</returns>
  Public Overridable Function CheckMTTR(ByVal owner As String,
                                        Optional ByVal errLog As Log = Nothing) As Log

    ' Runs before any entry is written; this method writes into errLog and returns it.
    ValidateLog(errLog)

    ' With no MTTR, only NO_MTTR is logged and none of the sign tests run.
    If _mttrDist Is Nothing Then
      LOGENTMGR.AddEntryIf(ERRS.NO_MTTR, errLog, Me, Driver.LogEntryRegistry,
                           GetTypeAndIDString(), owner)
    Else

      ' The distribution checks itself first. Its messages go through ProcessDistributionMessages
      ' with this curve, the owner and the MTTR tag before being merged into errLog.
      Dim distLog As Log = _mttrDist.CheckDistribution()
      UtilFuncs.ProcessDistributionMessages(Me, owner, MTTR_TAG, distLog)

      errLog.Merge(distLog)

      ' A distribution that failed its own check is never asked for its support or CDF. Its errors
      ' are already merged into errLog, and the custom warning and the sign tests are skipped.
      If distLog.HasErrors Then Return errLog

      ' The custom-distribution warning is left out when Driver.INSTANCE.IsPyMDT is true. It is
      ' only reached once the distribution has passed its own check.
      If UtilFuncs.IsACustomDistribution(_mttrDist) AndAlso Not Driver.INSTANCE.IsPyMDT Then
        errLog.Merge(UtilFuncs.CreateCustomDistributionWarning(Me, owner, MTTR_TAG))
      End If

      ' The support bounds are tested from the top down. An upper bound below zero means every
      ' draw is negative. An upper bound of zero means no draw is positive. Only after both are
      ' ruled out does a negative lower bound lead to the CDF test. Testing the lower bound first
      ' would send a support such as (-5, -1) to MTTR_MAY_BE_NEG with a 100% chance, instead of
      ' MTTR_WILL_BE_NEG.
      Dim supp As Pair(Of Double, Double) = _mttrDist.Support()
      ' First determine whether values can be positive.
      If supp.Second < 0 Then
        LOGENTMGR.AddEntryIf(ERRS.MTTR_WILL_BE_NEG, errLog, Me, Driver.LogEntryRegistry,
                             GetTypeAndIDString(), owner)
      ElseIf supp.Second = 0 Then
        LOGENTMGR.AddEntryIf(ERRS.MTTR_NON_POS, errLog, Me, Driver.LogEntryRegistry,
                             GetTypeAndIDString(), owner)
      ElseIf supp.First < 0 Then
        ' In this case, supp.Second must be > 0 since otherwise it would be caught in the first case.
        ' Determine whether the probability of being negative is significant.
        Dim prob As Double = _mttrDist.CDF(0)
        ' CDF(0) is the chance of a draw at or below zero, so any probability mass at exactly zero
        ' also counts toward this warning. Chances under one in a million are not reported. At
        ' exactly 0.000001, FormatAsPercentage shows "0.0001", so the message reads "0.0001%
        ' chance".
        If prob >= 0.000001 Then
          LOGENTMGR.AddEntryIf(ERRS.MTTR_MAY_BE_NEG, errLog, Me, Driver.LogEntryRegistry,
                               GetTypeAndIDString(), owner, FormatAsPercentage(prob))
        End If
      End If
    End If ' Else...This is the case that everything is good.
    Return errLog
  End Function

  ''' <summary>
  ''' Checks  this object's probability generator to verify it has valid properties
  ''' </summary>
  ''' <param name="owner">The object that owns this property.</param>
  ''' <param name="errLog">A log onto which to write error messages.</param>
  ''' <returns>errLog</returns>
  Public Overridable Function CheckProbabilityGenerator(ByVal owner As String,
                                                        Optional ByVal errLog As Log = Nothing) As Log

    ValidateLog(errLog)

    If _probDist Is Nothing Then
      LOGENTMGR.AddEntryIf(ERRS.NO_PROB_GEN, errLog, Me, Driver.LogEntryRegistry,
                           GetTypeAndIDString(), owner)
    Else

      ' The distribution checks itself first. Its messages go through ProcessDistributionMessages
      ' under the "Probability Generator" label before being merged into errLog.
      Dim distLog As Log = _probDist.CheckDistribution()
      UtilFuncs.ProcessDistributionMessages(Me, owner, "Probability Generator", distLog)
      errLog.Merge(distLog)

      ' A probability generator that failed its own check gets no custom-distribution warning.
      If distLog.HasErrors Then Return errLog

      ' The custom-distribution warning is left out when Driver.INSTANCE.IsPyMDT is true.
      If UtilFuncs.IsACustomDistribution(_probDist) AndAlso Not Driver.INSTANCE.IsPyMDT Then
        errLog.Merge(UtilFuncs.CreateCustomDistributionWarning(Me, owner, "Probability Generator"))
      End If
    End If
    Return errLog
  End Function

  ''' <summary>
  ''' Checks  this object's failure mode to verify it has valid properties
  ''' </summary>
  ''' <param name="owner">The object that owns this property.</param>
  ''' <param name="errLog">A log onto which to write error messages.</param>
  ''' <returns>errLog</returns>
  Public Overridable Function CheckFailureMode(ByVal owner As String,
                                               Optional ByVal errLog As Log = Nothing) As Log

    ' No failure mode rules exist at this level. The call only applies ValidateLog and returns
    ' errLog.
    ValidateLog(errLog)
    Return errLog
  End Function

  ''' <summary>
  ''' Checks  this object's MTBF to verify it has valid properties
  ''' </summary>
  ''' <param name="owner">The object that owns this property.</param>
  ''' <param name="errLog">A log onto which to write error messages.</param>
  ''' <returns>errLog</returns>
  Public Overridable Function CheckMTBF(ByVal owner As String,
                                        Optional ByVal errLog As Log = Nothing) As Log

    ValidateLog(errLog)

    ' MTBF is only checked for time accumulating curves. An instantaneous curve with no MTBF adds
    ' no entry at all.
    If Not IsTimeAccumulating Then Return errLog

    If _mtbfDist Is Nothing Then
      LOGENTMGR.AddEntryIf(ERRS.NO_MTBF, errLog, Me, Driver.LogEntryRegistry,
                           GetTypeAndIDString(), owner)
    ElseIf UtilFuncs.IsACustomTimeGenerator(_mtbfDist) AndAlso Not Driver.INSTANCE.IsPyMDT Then
      errLog.Merge(UtilFuncs.CreateCustomTimeGeneratorWarning(Me, owner, NameOf(MTBF)))
    End If
    Return errLog

  End Function

  ''' <summary>
  ''' Checks whether this entity can be used in a conversion.  
  ''' </summary>
  ''' <param name="owner">The owner for this entity.</param>
  ''' <param name="errLog">The log to update with any errors or clarifications.</param>
  ''' <returns>The modified errLog.</returns>
  Public Overridable Overloads Function VerifyUsability(ByVal owner As String,
                                                        Optional ByVal errLog As Log = Nothing) As Log

    ' The base result becomes the log shared by the four checks below. Their return values are
    ' discarded, so their entries must land in this same object. Entries appear in the order MTTR,
    ' MTBF, failure mode, probability generator.
    errLog = MyBase.VerifyUsability(errLog)

    CheckMTTR(owner, errLog)
    CheckMTBF(owner, errLog)
    CheckFailureMode(owner, errLog)
    CheckProbabilityGenerator(owner, errLog)

    Return errLog

  End Function

  ''' <summary>
  ''' Checks whether this entity can be used in a conversion.
  ''' Uses "unspecified" for the owner name.
  ''' </summary>
  ''' <param name="errLog">The log to update with any errors or clarifications.</param>
  ''' <returns>The modified errLog.</returns>
  Public Overrides Overloads Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
    ' Forwards with the owner text "unspecified", which then fills {1} in any entry message.
    Return VerifyUsability("unspecified", errLog)
  End Function

  ''' <summary>
  ''' Checks the notes on this entity for toDos.
  ''' </summary>
  ''' <param name="toDoLog">The log onto which to place any found toDos.  If this is Nothing then a 
  ''' new log will be created.</param>
  ''' <param name="ignoreCase">Whether to look for to do in any case.</param>
  ''' <returns>The log of found to dos.</returns>
  Public Overridable Overloads Function CheckFragilityCurveNotesForToDos(Optional ByVal toDoLog As Log = Nothing,
                                                                         Optional ByVal ignoreCase As Boolean = True) As Log
    Return CheckEntityNotesForToDos(toDoLog, ignoreCase)
  End Function

#End Region  ' Check

#Region "Constructor"

  ''' <summary>
  ''' Defines the log entry prototypes for this class.
  ''' </summary>
  Shared Sub New()

    ' The shared constructor fills every prototype before any instance exists or any shared member
    ' runs. Placeholder counts must match the arguments passed to AddEntryIf. {0} is
    ' GetTypeAndIDString() and {1} is the owner. {2} is used only by the MAY_BE_NEG entries, where
    ' CheckMTTR passes FormatAsPercentage(prob).
    LOGENTMGR.Prototype(ERRS.NO_MTTR) = MakePrototype(LogCategories.Error,
        "An MTTR distribution has not been defined for {0} of {1}.",
        "A mean time to repair distribution must be supplied for all fragility curves even if it is a fixed value or infinite.",
        {"The type and name of this fragility curve.",
         "The owner of this fragility curve."})

    LOGENTMGR.Prototype(ERRS.NO_MTBF) = MakePrototype(LogCategories.Error,
        "An MTBF distribution has not been defined for {0} of {1} which is a time accumulating fragility curve.",
        "A mean time between failures distribution must be supplied for all time accumulating fragility curves " &
        "even if it is a fixed value or infinite.",
        {"The type and name of this fragility curve.",
         "The owner of this fragility curve."})

    LOGENTMGR.Prototype(ERRS.NO_PROB_GEN) = MakePrototype(LogCategories.Error,
        "A probability generator distribution has not been defined for {0} of {1}.",
        "A probability generator distribution must be supplied for all fragility curves.",
        {"The type and name of this fragility curve.",
         "The owner of this fragility curve."})

    ' Takes three arguments; the third is the percentage text without the "%" sign being added by
    ' the message itself.
    LOGENTMGR.Prototype(ERRS.MTTR_MAY_BE_NEG) = MakePrototype(LogCategories.Warning,
        "The MTTR distribution for {0} of {1} can produce negative values ({2} chance).",
        "A mean time to repair value must be greater than or equal to 0 and should generally be greater than 0.  " &
        "Any negative values produced during simulations will be replaced with the value 0.",
        {"The type and name of this fragility curve.",
         "The owner of this fragility curve.",
         "The likelihood of a negative MTTR value being produced."})

    LOGENTMGR.Prototype(ERRS.MTTR_NON_POS) = MakePrototype(LogCategories.Warning,
        "The MTTR distribution for {0} of {1} cannot produce values greater than 0.",
        "A mean time to repair value must be greater than or equal to 0 and should generally be greater than 0.  " &
        "As such, it should be possible to generate values that are greater than zero.  " &
        "Otherwise, the component is instantly repaired upon failure.  " &
        "If this is the desired behavior then you can safely ignore this warning.",
        {"The type and name of this fragility curve.",
         "The owner of this fragility curve."})

    LOGENTMGR.Prototype(ERRS.MTTR_WILL_BE_NEG) = MakePrototype(LogCategories.Warning,
        "The MTTR distribution for {0} of {1} can only produce negative values.",
        "A mean time to repair value must be greater than or equal to 0 and should generally be greater than 0.  " &
        "As such, it should be possible to generate values that are greater than zero.  " &
        "Since negative values are raised to 0, the net effect is an inability to produce positive values.  " &
        "Therefore, the component is instantly repaired upon failure.  " &
        "If this is the desired behavior then you can safely ignore this warning.",
        {"The type and name of this fragility curve.",
         "The owner of this fragility curve."})

    LOGENTMGR.Prototype(ERRS.MTBF_MAY_BE_NEG) = MakePrototype(LogCategories.Warning,
        "The MTBF distribution for {0} of {1} can produce negative values ({2} chance).",
        "A mean time between failures value must be greater than or equal to 0 and should generally be greater than 0.  " &
        "Any negative values produced during simulations will be replaced with the value 0.",
        {"The type and name of this fragility curve.",
         "The owner of this fragility curve.",
         "The likelihood of a negative MTBF value being produced."})

    LOGENTMGR.Prototype(ERRS.MTBF_NON_POS) = MakePrototype(LogCategories.Warning,
        "The MTBF distribution for {0} of {1} cannot produce values greater than 0.",
        "A mean time between failures value must be greater than or equal to 0 and should generally be greater than 0.  " &
        "As such, it should be possible to generate values that are greater than zero.  " &
        "Otherwise, the component is instantly repaired upon failure.  " &
        "If this is the desired behavior then you can safely ignore this warning.",
        {"The type and name of this fragility curve.",
         "The owner of this fragility curve."})

    LOGENTMGR.Prototype(ERRS.MTBF_WILL_BE_NEG) = MakePrototype(LogCategories.Warning,
        "The MTBF distribution for {0} of {1} can only produce negative values.",
        "A mean time between failures value must be greater than or equal to 0 and should generally be greater than 0.  " &
        "As such, it should be possible to generate values that are greater than zero.  " &
        "Since negative values are raised to 0, the net effect is an inability to produce positive values.  " &
        "Therefore, the component is instantly repaired upon failure.  " &
        "If this is the desired behavior then you can safely ignore this warning.",
        {"The type and name of this fragility curve.",
         "The owner of this fragility curve."})

    LOGENTMGR.AssertEntityType(GetType(FragilityCurve))

  End Sub

  ''' <summary>
  ''' Defines the constructor for this class as a copy of another fragility curve.
  ''' </summary>
  ''' <param name="copy">The individual to copy into this one.</param>
  ''' <param name="copyUID">Whether to copy the unique identifier.</param>
  Public Sub New(ByVal copy As FragilityCurve, Optional ByVal copyUID As Boolean = False)

    MyBase.New(copy, copyUID)
    ' Distributions are cloned so the copy and the source never share a distribution object. The
    ' ?. keeps a missing distribution as Nothing.
    _probDist = copy._probDist?.Clone()
    _mttrDist = copy._mttrDist?.Clone()
    _mtbfDist = copy._mtbfDist?.Clone()
    ' The failure mode is a value type and copies directly.
    _ftMode = copy._ftMode

  End Sub

  ''' <summary>
  ''' Defines the constructor for this class with no name.
  ''' </summary>
  Public Sub New()
    MyBase.New(String.Empty, True, True)
  End Sub

  ''' <summary>
  ''' Defines the constructor for this class with a name given by name.
  ''' </summary>
  ''' <param name="name">The name given to this fragility curve.</param>
  Public Sub New(ByVal name As String)
    MyBase.New(name, True, True)
  End Sub

#End Region  ' Constructor()

#Region "Clone"

  ''' <summary>
  ''' Creates a copy of this object.
  ''' </summary>
  ''' <returns>A copy of this object.</returns>
  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As Entities.IEntity
    Return New FragilityCurve(Me, copyUID)
  End Function

#End Region  ' Clone()

#Region "Equals"

  ''' <summary>
  ''' Determines whether this and other are equal wrt their values.
  ''' </summary>
  ''' <param name="obj">The other object to compare against.</param>
  ''' <returns>True if they are both the same.</returns>
  Public Overrides Function Equals(ByVal obj As Object) As Boolean

    If obj Is Me Then Return True
    Dim other As FragilityCurve = TryCast(obj, FragilityCurve)
    ' Value equality goes through the = operator, which includes Entity's own equality.
    Return other IsNot Nothing AndAlso Me = other

  End Function

  ''' <summary>
  ''' Determines if other equals this object.
  ''' </summary>
  ''' <param name="other">The other object to compare against.</param>
  ''' <param name="idMap">The id map for objects just copied.</param>
  ''' <returns>True if their state is the same.</returns>
  Public Overrides Overloads Function Equals(ByVal other As IEntity,
                                             ByVal idMap As GUIDMapManager) As Boolean

    If other Is Me Then Return True
    Dim eComp As FragilityCurve = TryCast(other, FragilityCurve)
    If eComp Is Nothing Then Return False

    ' Check for both being Nothing or their equals.
    Return MyBase.Equals(other, idMap) AndAlso
           _ftMode = eComp._ftMode AndAlso
           Common.Util.UtilFuncs.EqualsMaybeNull(_probDist, eComp._probDist) AndAlso
           Common.Util.UtilFuncs.EqualsMaybeNull(_mttrDist, eComp._mttrDist) AndAlso
           Common.Util.UtilFuncs.EqualsMaybeNull(_mtbfDist, eComp._mtbfDist)

  End Function

  ''' <summary>
  ''' Determines whether this and other are equal wrt their values
  ''' excluding Guids.
  ''' </summary>
  ''' <param name="other">The other object to compare against.</param>
  ''' <returns>True if their state is the same.</returns>
  Public Overrides Overloads Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
    If other Is Me Then Return True
    Dim eComp As FragilityCurve = TryCast(other, FragilityCurve)
    If eComp Is Nothing Then Return False

    ' Check for both being Nothing or their equals.
    Return MyBase.NonGUIDEquals(other) AndAlso
           _ftMode = eComp._ftMode AndAlso
           Common.Util.UtilFuncs.EqualsMaybeNull(_probDist, eComp._probDist) AndAlso
           Common.Util.UtilFuncs.EqualsMaybeNull(_mttrDist, eComp._mttrDist) AndAlso
           Common.Util.UtilFuncs.EqualsMaybeNull(_mtbfDist, eComp._mtbfDist)

  End Function

  ''' <summary>
  ''' Determines whether two FragilityCurve objects are equal wrt their values.
  ''' </summary>
  ''' <param name="o1">The first fragility curve.</param>
  ''' <param name="o2">The second fragility curve.</param>
  ''' <returns>True if they are considered equal and false otherwise.</returns>
  Public Shared Operator =(ByVal o1 As FragilityCurve, ByVal o2 As FragilityCurve) As Boolean

    ' Check for same reference.
    If o1 Is o2 Then Return True
    ' Entity's value equality decides first. Only then are the failure mode and the three
    ' distributions compared.
    If Not (CType(o1, Entity) = CType(o2, Entity)) Then Return False

    ' Check for both being Nothing or their equals.
    Return o1._ftMode = o2._ftMode AndAlso
           Common.Util.UtilFuncs.EqualsMaybeNull(o1._probDist, o2._probDist) AndAlso
           Common.Util.UtilFuncs.EqualsMaybeNull(o1._mttrDist, o2._mttrDist) AndAlso
           Common.Util.UtilFuncs.EqualsMaybeNull(o1._mtbfDist, o2._mtbfDist)

  End Operator

  ''' <summary>
  ''' Determines whether two fragility curves are not equal wrt their values.
  ''' </summary>
  ''' <param name="o1">The first fragility curve.</param>
  ''' <param name="o2">The second fragility curve.</param>
  ''' <returns>True if they are not considered equal and false otherwise.</returns>
  Public Shared Operator <>(ByVal o1 As FragilityCurve, ByVal o2 As FragilityCurve) As Boolean
    ' Defined as the negation of = so the two operators can never disagree.
    Return Not (o1 = o2)
  End Operator

#End Region  ' Equals()

#Region "Private methods"

  ''' <summary>
  ''' Formats a value as a percentage without doing the "%".
  ''' </summary>
  ''' <param name="val">The value to format.</param>
  Private Shared Function FormatAsPercentage(ByVal val As Double) As String

    ' The input is a fraction. For example, 0.25 becomes 25 and returns "25.00%".
    val *= 100  ' Convert to a percentage

    ' Starts at two decimals; each pass below adds one more.
    Dim str As String = "0.00"

    ' Tries two through nine decimals and returns at the first format that shows a nonzero digit.
    ' Example: 0.0000012 becomes 0.00012. It is shown as "0.00", then "0.000", then "0.0001" at
    ' four decimals, and is returned as "0.0001%". The custom format rounds, so 0.0018 returns as
    ' "0.002%" at three decimals.
    For i As Integer = 2 To 9  ' Usually, don't need more precision than that...
      ' Check if we have a non-zero value.
      Dim s As String = val.ToString(str)
      ' Only digits 1 to 9 count. A string made only of zeros means the value still rounds to zero
      ' at this precision. The decimal separator comes from the current culture and does not
      ' affect this test.
      If s.IndexOfAny({"1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c}) <> -1 Then Return s & "%"

      str &= "0"
    Next

    ' Too small.
    Return val.ToString(str) & "%"

  End Function

#End Region  ' Private methods

End Class  ' FragilityCurve object

#End Region  ' FragilityCurve object

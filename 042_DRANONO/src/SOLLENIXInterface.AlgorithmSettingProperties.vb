Imports System.Numerics

Imports Common.Logging
Imports Common.Events
Imports Common.Undoing

Partial Public MustInherit Class SOLLENIXInterface
  Inherits SolverInterface
  Implements SOLLENIX.FrontEnd.VisualBasic.VBJEGAAlgorithmConfigLoader, _
             SOLLENIX.FrontEnd.VisualBasic.VBJEGAProblemConfigLoader, _
             SOLLENIX.FrontEnd.Managed.MEvaluationFunctor

#Region " General Setting Testing Functions "

#Region "Max Time Property"

  ''' <summary>
  '''   Functional portion of the <see cref="SOLLENIXInterface.CheckMaxTime" />
  '''   function that does the actual work of testing the potential
  '''   <see cref="SOLLENIXInterface.MaxTime" /> value.
  ''' </summary>
  ''' <param name="potential"><see cref="SOLLENIXInterface.MaxTime" /></param>
  ''' <param name="errLog"><see cref="SOLLENIXInterface.CheckMaxTime" /></param>
  ''' <returns><see cref="SOLLENIXInterface.CheckMaxTime" /></returns>
  ''' <seealso cref="SOLLENIXInterface.CheckMaxTime">CheckMaxTime</seealso>
  Public Overridable Function TestMaxTime( _
      ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
    ' The entries below are added straight to errLog, so this call must leave errLog as a usable
    ' Log. The documented contract is that a Nothing argument yields a new Log.
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' Negative times are violations. Because zero is handled separately below, a value gets at
    ' most one of the two entries.
    If (potential < 0.0) Then
      errLog.AddEntry(LogCategories.Error, "The maximum time in " & _
                      "seconds to run the solver must be greater than or equal to " & _
                      "0 and should be greater.", Nothing)
    End If

    ' Zero is legal but draws a suggestion, because the logged text says it restricts the run to a
    ' single iteration. A NaN time matches neither test and adds no entry.
    If (potential = 0.0) Then
      errLog.AddEntry(LogCategories.Recommendation, "The maximum time in " & _
                      "seconds to run the solver must be greater than or equal to " & _
                      "0 and should be greater.  The specified value of 0 will " & _
                      "restrict the solution process to a single iteration.", Nothing)
    End If

    Return errLog
  End Function

#End Region  ' MaxTime

#Region "Num Tracked Gens Property"

  ''' <summary>
  '''   The number of generation over which
  '''   <see cref="TrackedPercentChange">percent change</see> is
  '''   measured when determining convergence for the SOLLENIX optimizers.
  ''' </summary>
  ''' <remarks>This is the "generationsToTrackConvergence" field of the
  ''' SOLLENIX documentation.<br /></remarks>
  ''' <value>The default value is <c>40</c></value>
  ''' <seealso cref="TrackedPercentChange" />
  <EventAffiliatedValue()> _
  Public Property NumTrackedGenerations() As UInteger
    Get
      Return Me._numTrackedGens
    End Get
    Set(ByVal value As UInteger)
      ' An equal value returns before any UndoPack is built. Assigning the current value adds no
      ' undo entry and raises no change events.
      If value = Me._numTrackedGens Then Return

      ' A plain assignment still goes through the undo path by building a fresh UndoPack here.
      ' Ordinary property sets therefore stay undoable and raise the same events as sets that pass
      ' a pack.
      Me.NumTrackedGenerations(New UndoPack("")) = value
    End Set
  End Property ' NumTrackedGenerations
  ''' <summary>
  ''' Overload taking the undo pack that a change is recorded into. It is write-only because reads
  ''' go through the plain property.
  ''' </summary>
  Public WriteOnly Property NumTrackedGenerations(ByVal undos As IUndoPack) As UInteger
    Set(ByVal value As UInteger)
      ' The equality test is repeated here because callers can use this overload directly with
      ' their own undo pack, bypassing the plain setter. A no-op set then also leaves that pack
      ' untouched.
      If (value = Me._numTrackedGens) Then Return

      ' This setter never writes _numTrackedGens itself. Any change to the stored value happens
      ' inside this call, which gets the current field value as the old value and the new one as
      ' value. The four events are passed in the order changing, after-changing, changed and
      ' canceled. The lambda lets the call raise PropertyChanged through the base class. The same
      ' call shape repeats for every property below, so a new property should copy it in full.
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SOLLENIXInterface, UInteger)( _
          Me, NameOf(NumTrackedGenerations), Me._numTrackedGens, value, _
          ChangingNumTrackedGenerationsEvent, AfterChangingNumTrackedGenerationsEvent, _
          ChangedNumTrackedGenerationsEvent, ChangeNumTrackedGenerationsCanceledEvent, _
          Sub(s As String) MyBase.RaisePropertyChanged(s), TRACKED_GENS_PROP, _
          "Number tracked generations change", _
          Common.Entities.UtilFuncs.BuildChangeDescription(NameOf(NumTrackedGenerations), Me, _
                                                           Me._numTrackedGens, value), undos, Nothing, True)
    End Set
  End Property  ' NumTrackedGenerations  
  ''' <summary>
  '''   This routine is used to test if this object is ready to be used
  '''   for a solution process based on the current value of the
  '''   <see cref="NumTrackedGenerations" /> property.
  ''' </summary>
  ''' <param name="errLog">
  '''   If it is desired to append the results of this object's error
  '''   checking to an existing <see cref="Log" />, then that
  '''   <see cref="Log" /> should be passed to this parameter.  The <see
  '''   cref="Log" /> that is returned from this function will then be
  '''   that same <see cref="Log" /> instance.  If this parameter is
  '''   <c>Nothing</c> (or not specified), then a new <see cref="Log" />
  '''   instance will be created and returned.
  ''' </param>
  ''' <returns>
  '''   <list type="bullet">
  '''     <item>If no errors are detected, then an EMPTY <see cref="Log" />
  '''       is returned.</item>
  '''
  '''     <item>If errors preventing solution are detected, then a
  '''       <see cref="Log" /> containing an entry for each detected error
  '''       in the <see cref="Log.Entries" /> collection will be returned.
  '''       </item>
  '''   </list>
  '''
  '''   In either case, the <see cref="Log" /> can be used to determine what
  '''   specifically is wrong with this object for solution purposes.
  ''' </returns>
  ''' <remarks>
  '''   This routine checks only things that are specific to the type of
  '''   solver and/or model used in a solution process.
  ''' </remarks>
  Public Overridable Function CheckNumTrackedGenerations(Optional ByVal errLog As Log = Nothing) As Log
    ' The check passes the current property value to the Test function. An override of
    ' TestNumTrackedGenerations therefore applies both to checking this object and to testing a
    ' candidate value before it is set.
    Return TestNumTrackedGenerations(NumTrackedGenerations, errLog)
  End Function  ' CheckNumTrackedGenerations
  ''' <summary>
  '''   Functional portion of the <see cref="CheckNumTrackedGenerations" />
  '''   function that does the actual work of testing the potential
  '''   <see cref="NumTrackedGenerations" /> value.
  ''' </summary>
  ''' <param name="potential"><see cref="NumTrackedGenerations" /></param>
  ''' <param name="errLog"><see cref="CheckNumTrackedGenerations" /></param>
  ''' <returns><see cref="CheckNumTrackedGenerations" /></returns>
  ''' <seealso cref="CheckNumTrackedGenerations">CheckNumTrackedGenerations</seealso>
  Public Overridable Function TestNumTrackedGenerations( _
      ByVal potential As UInteger, Optional ByVal errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' Only 0 fails, because an unsigned count cannot be negative.
    If (potential = 0) Then
      errLog.AddEntry(LogCategories.Error, _
                      "The SOLLENIX number of tracked generations must be greater " & _
                      "than 0.", Nothing)
    End If

    Return errLog
  End Function  ' CheckNumTrackedGenerations

#End Region  ' NumTrackedGens

#Region "Tracked % Change Property"

  ''' <summary>
  '''   The % change in best over <see cref="NumTrackedGenerations" />
  '''   that defines convergence for SOLLENIX.
  ''' </summary>
  ''' <remarks>This is the "convergenceTolerance" field of the
  ''' SOLLENIX documentation.<br /></remarks>
  ''' <value>The default value is <c>0.01</c></value>
  ''' <seealso cref="NumTrackedGenerations" />
  <EventAffiliatedValue()> _
  Public Property TrackedPercentChange() As Double
    Get
      Return Me._trackedPctChnge
    End Get
    Set(ByVal value As Double)
      ' Double equality is exact. A value that differs only in its last bit counts as a change.
      ' NaN never equals the stored value, so assigning NaN always reaches the undo call.
      If (value = Me._trackedPctChnge) Then Return
      Me.TrackedPercentChange(New UndoPack("")) = value
    End Set
  End Property ' TrackedPercentChange 
  Public WriteOnly Property TrackedPercentChange(ByVal undos As IUndoPack) As Double
    Set(ByVal value As Double)
      ' The repeated test covers direct callers of this overload.
      If (value = Me._trackedPctChnge) Then Return

      ' The percent change is stored without the non-negative rule. TestTrackedPercentChange
      ' reports a negative value later.
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SOLLENIXInterface, Double)( _
          Me, NameOf(TrackedPercentChange), Me._trackedPctChnge, value, _
          ChangingTrackedPercentChangeEvent, AfterChangingTrackedPercentChangeEvent, _
          ChangedTrackedPercentChangeEvent, ChangeTrackedPercentChangeCanceledEvent, _
          Sub(s As String) MyBase.RaisePropertyChanged(s), TRACKED_PCT_CHNG_PROP, _
          "Tracked % change change", _
          Common.Entities.UtilFuncs.BuildChangeDescription(NameOf(TrackedPercentChange), Me, _
                                                           Me._trackedPctChnge, value), undos, Nothing, True)
    End Set
  End Property  ' TrackedPercentChange 
  ''' <summary>
  '''   This routine is used to test if this object is ready to be used
  '''   for a solution process based on the current value of the
  '''   <see cref="TrackedPercentChange" /> property.
  ''' </summary>
  ''' <param name="errLog">
  '''   If it is desired to append the results of this object's error
  '''   checking to an existing <see cref="Log" />, then that
  '''   <see cref="Log" /> should be passed to this parameter.  The <see
  '''   cref="Log" /> that is returned from this function will then be
  '''   that same <see cref="Log" /> instance.  If this parameter is
  '''   <c>Nothing</c> (or not specified), then a new <see cref="Log" />
  '''   instance will be created and returned.
  ''' </param>
  ''' <returns>
  '''   <list type="bullet">
  '''     <item>If no errors are detected, then an EMPTY <see cref="Log" />
  '''       is returned.</item>
  '''
  '''     <item>If errors preventing solution are detected, then a
  '''       <see cref="Log" /> containing an entry for each detected error
  '''       in the <see cref="Log.Entries" /> collection will be returned.
  '''       </item>
  '''   </list>
  '''
  '''   In either case, the <see cref="Log" /> can be used to determine what
  '''   specifically is wrong with this object for solution purposes.
  ''' </returns>
  ''' <remarks>
  '''   This routine checks only things that are specific to the type of
  '''   solver and/or model used in a solution process.
  ''' </remarks>
  Public Overridable Function CheckTrackedPercentChange(Optional ByVal errLog As Log = Nothing) As Log
    ' This checks the stored value through the overridable test. Overrides of
    ' TestTrackedPercentChange change what this reports.
    Return TestTrackedPercentChange(TrackedPercentChange, errLog)
  End Function  ' CheckTrackedPercentChange
  ''' <summary>
  '''   Functional portion of the <see cref="SOLLENIXInterface.CheckTrackedPercentChange" />
  '''   function that does the actual work of testing the potential
  '''   <see cref="SOLLENIXInterface.TrackedPercentChange" /> value.
  ''' </summary>
  ''' <param name="potential"><see cref="SOLLENIXInterface.TrackedPercentChange" /></param>
  ''' <param name="errLog"><see cref="SOLLENIXInterface.CheckTrackedPercentChange" /></param>
  ''' <returns><see cref="SOLLENIXInterface.CheckTrackedPercentChange" /></returns>
  ''' <seealso cref="SOLLENIXInterface.CheckTrackedPercentChange">CheckTrackedPercentChange</seealso>
  Public Overridable Function TestTrackedPercentChange( _
      ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' Only the lower bound is tested. Zero is accepted, and any positive value passes, even one
    ' above 1.
    If (potential < 0.0) Then
      errLog.AddEntry(LogCategories.Error, _
                      "The SOLLENIX % change over the tracked generations must be " & _
                      "greater than or equal to 0.", Nothing)
    End If

    Return errLog
  End Function  ' CheckTrackedPercentChange   

#End Region  ' Tracked Pct Change

#Region " Crosser and Mutator Setting Testing Functions "

#Region "Crosser Name Property"

  ''' <summary>
  '''   This property denotes the crossover method to be employed
  '''   by the SOLLENIX optimizers.
  ''' </summary>
  ''' <value>
  '''   <para>The default value is <c>Two Point Binary Crossover</c></para>
  ''' </value>
  <EventAffiliatedValue()> _
  Public Property CrosserName() As String
    Get
      Return Me._crosserName
    End Get
    Set(ByVal value As String)
      ' VB string equality treats Nothing and "" as equal. Switching between the two records no
      ' change and raises no events.
      If (value = Me._crosserName) Then Return

      Me.CrosserName(New UndoPack("")) = value
    End Set
  End Property ' CrosserName   
  Public WriteOnly Property CrosserName(ByVal undos As IUndoPack) As String
    Set(ByVal value As String)
      ' The equality test is repeated for callers that pass their own undo pack. Nothing versus ""
      ' again counts as no change.
      If (value = Me._crosserName) Then Return

      ' The old name is read from _crosserName before the call, so the undo record holds the name
      ' that was in force before this set.
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SOLLENIXInterface, String)( _
          Me, NameOf(CrosserName), Me._crosserName, value, ChangingCrosserNameEvent, _
          AfterChangingCrosserNameEvent, ChangedCrosserNameEvent, ChangeCrosserNameCanceledEvent, _
          Sub(s As String) MyBase.RaisePropertyChanged(s), CROSS_NAME_PROP, _
          "Crosser change", _
          Common.Entities.UtilFuncs.BuildChangeDescription(NameOf(CrosserName), Me, _
                                                           Me._crosserName, value), undos, Nothing, True)
    End Set
  End Property  ' CrosserName 
  ''' <summary>
  '''   This routine is used to test if this object is ready to be used
  '''   for a solution process based on the current value of the
  '''   <see cref="CrosserName" /> property.
  ''' </summary>
  ''' <param name="errLog">
  '''   If it is desired to append the results of this object's error
  '''   checking to an existing <see cref="Log" />, then that
  '''   <see cref="Log" /> should be passed to this parameter.  The <see
  '''   cref="Log" /> that is returned from this function will then be
  '''   that same <see cref="Log" /> instance.  If this parameter is
  '''   <c>Nothing</c> (or not specified), then a new <see cref="Log" />
  '''   instance will be created and returned.
  ''' </param>
  ''' <returns>
  '''   <list type="bullet">
  '''     <item>If no errors are detected, then an EMPTY <see cref="Log" />
  '''       is returned.</item>
  '''
  '''     <item>If errors preventing solution are detected, then a
  '''       <see cref="Log" /> containing an entry for each detected error
  '''       in the <see cref="Log.Entries" /> collection will be returned.
  '''       </item>
  '''   </list>
  '''
  '''   In either case, the <see cref="Log" /> can be used to determine what
  '''   specifically is wrong with this object for solution purposes.
  ''' </returns>
  ''' <remarks>
  '''   This routine checks only things that are specific to the type of
  '''   solver and/or model used in a solution process.
  ''' </remarks>
  Public Overridable Function CheckCrosserName(Optional ByVal errLog As Log = Nothing) As Log
    ' The stored name is tested through TestCrosserName, so checking the current state and vetting
    ' a candidate follow one rule set.
    Return TestCrosserName(CrosserName, errLog)
  End Function  ' CheckCrosserName

  ''' <summary>
  '''   Functional portion of the <see cref="CheckCrosserName" />
  '''   function that does the actual work of testing the potential
  '''   <see cref="CrosserName" /> value.
  ''' </summary>
  ''' <param name="potential"><see cref="CrosserName" /></param>
  ''' <param name="errLog"><see cref="CheckCrosserName" /></param>
  ''' <returns><see cref="CheckCrosserName" /></returns>
  ''' <seealso cref="CheckCrosserName">CheckCrosserName</seealso>
  Public Overridable Function TestCrosserName( _
      ByVal potential As String, Optional ByVal errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' The name must match a key of CROSS_METH_MAPPINGS exactly as that map compares keys. The
    ' candidate is quoted verbatim in the message, so an empty name shows as "".
    If (Not CROSS_METH_MAPPINGS.ContainsKey(potential)) Then
      errLog.AddEntry(LogCategories.Error, _
                      """" & potential & """ is an unrecognized crosser for " & _
                      "the chosen SOLLENIX optimizer.", Nothing)
    End If

    Return errLog
  End Function  ' TestCrosserName

#End Region  ' CrosserName

#Region "Crossover Rate Property"

  ''' <summary>
  '''   The crossover rate for the the SOLLENIX optimizers.
  ''' </summary>
  ''' <value>The default value is <c>.8</c></value>
  ''' <remarks>This is the "crossoverRate" field of the
  ''' SOLLENIX documentation.<br /></remarks>
  <EventAffiliatedValue()> _
  Public Property CrossoverRate() As Double
    Get
      Return Me._crossoverRate
    End Get
    Set(ByVal value As Double)
      ' Exact Double equality decides whether any undo entry is made. NaN never matches, so
      ' assigning NaN always goes on.
      If (value = Me._crossoverRate) Then Return

      Me.CrossoverRate(New UndoPack("")) = value
    End Set
  End Property ' CrossoverRate   
  Public WriteOnly Property CrossoverRate(ByVal undos As IUndoPack) As Double
    Set(ByVal value As Double)
      ' The repeated test covers direct callers of this overload.
      If (value = Me._crossoverRate) Then Return

      ' The rate is stored without a range check. A value outside 0 through 1 is only reported
      ' later by TestCrossoverRate.
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SOLLENIXInterface, Double)( _
          Me, NameOf(CrossoverRate), Me._crossoverRate, value, ChangingCrossoverRateEvent, AfterChangingCrossoverRateEvent, _
          ChangedCrossoverRateEvent, ChangeCrossoverRateCanceledEvent, _
          Sub(s As String) MyBase.RaisePropertyChanged(s), CROSS_RATE_PROP, _
          "Crossover rate change", _
          Common.Entities.UtilFuncs.BuildChangeDescription(NameOf(CrossoverRate), Me, _
                                                           Me._crossoverRate, value), undos, Nothing, True)
    End Set
  End Property  ' CrossoverRate   
  ''' <summary>
  '''   This routine is used to test if this object is ready to be used
  '''   for a solution process based on the current value of the
  '''   <see cref="CrossoverRate" /> property.
  ''' </summary>
  ''' <param name="errLog">
  '''   If it is desired to append the results of this object's error
  '''   checking to an existing <see cref="Log" />, then that
  '''   <see cref="Log" /> should be passed to this parameter.  The <see
  '''   cref="Log" /> that is returned from this function will then be
  '''   that same <see cref="Log" /> instance.  If this parameter is
  '''   <c>Nothing</c> (or not specified), then a new <see cref="Log" />
  '''   instance will be created and returned.
  ''' </param>
  ''' <returns>
  '''   <list type="bullet">
  '''     <item>If no errors are detected, then an EMPTY <see cref="Log" />
  '''       is returned.</item>
  ''' 
  '''     <item>If errors preventing solution are detected, then a
  '''       <see cref="Log" /> containing an entry for each detected error
  '''       in the <see cref="Log.Entries" /> collection will be returned.
  '''       </item>
  '''   </list>
  ''' 
  '''   In either case, the <see cref="Log" /> can be used to determine what
  '''   specifically is wrong with this object for solution purposes.
  ''' </returns>
  ''' <remarks>
  '''   This routine checks only things that are specific to the type of
  '''   solver and/or model used in a solution process.
  ''' </remarks>
  Public Overridable Function CheckCrossoverRate(Optional ByVal errLog As Log = Nothing) As Log
    ' This tests the stored rate through the same overridable test used for candidate rates.
    Return TestCrossoverRate(CrossoverRate, errLog)
  End Function  ' CheckCrossoverRate

  ''' <summary>
  '''   Functional portion of the <see cref="CheckCrossoverRate" />
  '''   function that does the actual work of testing the potential
  '''   <see cref="CrossoverRate" /> value.
  ''' </summary>
  ''' <param name="potential"><see cref="CrossoverRate" /></param>
  ''' <param name="errLog"><see cref="CheckCrossoverRate" /></param>
  ''' <returns><see cref="CheckCrossoverRate" /></returns>
  ''' <seealso cref="CheckCrossoverRate">CheckCrossoverRate</seealso>
  Public Overridable Function TestCrossoverRate( _
      ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' The allowed range is 0 through 1 inclusive. A value of 1.0 passes and 1.01 fails. Because of
    ' the ElseIf, a value gets at most one entry. A NaN rate fails both comparisons and adds no
    ' entry.
    If (potential < 0.0) Then
      errLog.AddEntry(LogCategories.Error, _
                      "The SOLLENIX crossover rate must be greater than or equal " & _
                      "to 0.", Nothing)
    ElseIf (potential > 1.0) Then
      errLog.AddEntry(LogCategories.Error, _
                      "The SOLLENIX crossover rate must be less than or equal " & _
                      "to 1.", Nothing)
    End If

    Return errLog
  End Function  ' CheckCrossoverRate

#End Region  ' CrossoverRate

#Region "NumCrossoverPts Property"

  ''' <summary>
  '''   The number of crossover points used in crossing two design points
  '''   for multi-point crossover methods in the SOLLENIX optimziers.
  ''' </summary>
  ''' <value>The default value is <c>2</c></value>
  ''' <remarks>This is the "numCrossover" field of the
  ''' SOLLENIX documentation.
  '''   <br /></remarks>
  <EventAffiliatedValue()> _
  Public Property NumCrossoverPoints() As UInteger
    Get
      Return Me._numCrossPts
    End Get
    Set(ByVal value As UInteger)
      ' An equal count returns here, so no undo entry or events are produced.
      If (value = Me._numCrossPts) Then Return

      Me.NumCrossoverPoints(New UndoPack("")) = value
    End Set
  End Property ' NumCrossoverPoints     
  Public WriteOnly Property NumCrossoverPoints(ByVal undos As IUndoPack) As UInteger
    Set(ByVal value As UInteger)
      ' The repeated test covers direct callers of this overload.
      If (value = Me._numCrossPts) Then Return

      ' A count of 0 can be stored through this call. The rule requiring at least 1 lives only in
      ' TestNumCrossoverPoints.
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SOLLENIXInterface, UInteger)( _
          Me, NameOf(NumCrossoverPoints), Me._numCrossPts, value, ChangingNumCrossoverPointsEvent, _
          AfterChangingNumCrossoverPointsEvent, ChangedNumCrossoverPointsEvent, ChangeNumCrossoverPointsCanceledEvent, _
          Sub(s As String) MyBase.RaisePropertyChanged(s), NUM_CPTS_PROP, _
          "Number crossover points change", _
          Common.Entities.UtilFuncs.BuildChangeDescription(NameOf(NumCrossoverPoints), Me, _
                                                           Me._numCrossPts, value), undos, Nothing, True)
    End Set
  End Property  ' NumCrossoverPoints   
  ''' <summary>
  '''   This routine is used to test if this object is ready to be used
  '''   for a solution process based on the current value of the
  '''   <see cref="NumCrossoverPoints" /> property.
  ''' </summary>
  ''' <param name="errLog">
  '''   If it is desired to append the results of this object's error
  '''   checking to an existing <see cref="Log" />, then that
  '''   <see cref="Log" /> should be passed to this parameter.  The <see
  '''   cref="Log" /> that is returned from this function will then be
  '''   that same <see cref="Log" /> instance.  If this parameter is
  '''   <c>Nothing</c> (or not specified), then a new <see cref="Log" />
  '''   instance will be created and returned.
  ''' </param>
  ''' <returns>
  '''   <list type="bullet">
  '''     <item>If no errors are detected, then an EMPTY <see cref="Log" />
  '''       is returned.</item>
  ''' 
  '''     <item>If errors preventing solution are detected, then a
  '''       <see cref="Log" /> containing an entry for each detected error
  '''       in the <see cref="Log.Entries" /> collection will be returned.
  '''       </item>
  '''   </list>
  ''' 
  '''   In either case, the <see cref="Log" /> can be used to determine what
  '''   specifically is wrong with this object for solution purposes.
  ''' </returns>
  ''' <remarks>
  '''   This routine checks only things that are specific to the type of
  '''   solver and/or model used in a solution process.
  ''' </remarks>
  Public Overridable Function CheckNumCrossoverPoints(Optional ByVal errLog As Log = Nothing) As Log
    ' This tests the stored point count using the same rule that candidate counts face.
    Return TestNumCrossoverPoints(NumCrossoverPoints, errLog)
  End Function  ' CheckNumCrossoverPoints

  ''' <summary>
  '''   Functional portion of the <see cref="CheckNumCrossoverPoints" />
  '''   function that does the actual work of testing the potential
  '''   <see cref="NumCrossoverPoints" /> value.
  ''' </summary>
  ''' <param name="potential"><see cref="NumCrossoverPoints" /></param>
  ''' <param name="errLog"><see cref="CheckNumCrossoverPoints" /></param>
  ''' <returns><see cref="CheckNumCrossoverPoints" /></returns>
  ''' <seealso cref="CheckNumCrossoverPoints">CheckNumCrossoverPoints</seealso>
  Public Overridable Function TestNumCrossoverPoints( _
      ByVal potential As UInteger, Optional ByVal errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' On a UInteger, less than 1 is the same as equal to 0. Any positive count passes, whatever
    ' the crosser.
    If (potential < 1) Then
      errLog.AddEntry(LogCategories.Error, _
                      "The SOLLENIX number of crossover points must be at least 1.", _
                      Nothing)
    End If

    Return errLog
  End Function  ' CheckNumCrossoverPoints

#End Region  ' NumCrossoverPoints

#Region "MutatorName Property"

  ''' <summary>
  '''   This property denotes the mutation method to be employed
  '''   by the SOLLENIX optimizers.
  ''' </summary>
  ''' <value>
  '''   <para>The default value is <c>Replace Mutator</c></para>
  ''' </value>
  <EventAffiliatedValue()> _
  Public Property MutatorName() As String
    Get
      Return Me._mutatorName
    End Get
    Set(ByVal value As String)
      ' Under VB string comparison, Nothing and "" are treated as the same mutator name here.
      If (value = Me._mutatorName) Then Return

      Me.MutatorName(New UndoPack("")) = value
    End Set
  End Property ' MutatorName 
  Public WriteOnly Property MutatorName(ByVal undos As IUndoPack) As String
    Set(ByVal value As String)
      ' The repeated test covers direct callers of this overload.
      If (value = Me._mutatorName) Then Return

      ' The undo call gets the mutator name held before the change, together with the four mutator
      ' events.
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SOLLENIXInterface, String)( _
          Me, NameOf(MutatorName), Me._mutatorName, value, ChangingMutatorNameEvent, AfterChangingMutatorNameEvent, _
          ChangedMutatorNameEvent, ChangeMutatorNameCanceledEvent, _
          Sub(s As String) MyBase.RaisePropertyChanged(s), MUT_NAME_PROP, _
          "Mutator change", _
          Common.Entities.UtilFuncs.BuildChangeDescription(NameOf(MutatorName), Me, _
                                                           Me._mutatorName, value), undos, Nothing, True)
    End Set
  End Property  ' MutatorName
  ''' <summary>
  '''   This routine is used to test if this object is ready to be used
  '''   for a solution process based on the current value of the
  '''   <see cref="MutatorName" /> property.
  ''' </summary>
  ''' <param name="errLog">
  '''   If it is desired to append the results of this object's error
  '''   checking to an existing <see cref="Log" />, then that
  '''   <see cref="Log" /> should be passed to this parameter.  The <see
  '''   cref="Log" /> that is returned from this function will then be
  '''   that same <see cref="Log" /> instance.  If this parameter is
  '''   <c>Nothing</c> (or not specified), then a new <see cref="Log" />
  '''   instance will be created and returned.
  ''' </param>
  ''' <returns>
  '''   <list type="bullet">
  '''     <item>If no errors are detected, then an EMPTY <see cref="Log" />
  '''       is returned.</item>
  '''
  '''     <item>If errors preventing solution are detected, then a
  '''       <see cref="Log" /> containing an entry for each detected error
  '''       in the <see cref="Log.Entries" /> collection will be returned.
  '''       </item>
  '''   </list>
  '''
  '''   In either case, the <see cref="Log" /> can be used to determine what
  '''   specifically is wrong with this object for solution purposes.
  ''' </returns>
  ''' <remarks>
  '''   This routine checks only things that are specific to the type of
  '''   solver and/or model used in a solution process.
  ''' </remarks>
  Public Overridable Function CheckMutatorName(Optional ByVal errLog As Log = Nothing) As Log
    ' The stored mutator name is tested against the same mapping used for candidates.
    Return TestMutatorName(MutatorName, errLog)
  End Function  ' CheckMutatorName

  ''' <summary>
  '''   Functional portion of the <see cref="CheckMutatorName" />
  '''   function that does the actual work of testing the potential
  '''   <see cref="MutatorName" /> value.
  ''' </summary>
  ''' <param name="potential"><see cref="MutatorName" /></param>
  ''' <param name="errLog"><see cref="CheckMutatorName" /></param>
  ''' <returns><see cref="CheckMutatorName" /></returns>
  ''' <seealso cref="CheckMutatorName">CheckMutatorName</seealso>
  Public Overridable Function TestMutatorName( _
      ByVal potential As String, Optional ByVal errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' The name must be a key of MUT_METH_MAPPINGS, matched as that map compares keys.
    If (Not MUT_METH_MAPPINGS.ContainsKey(potential)) Then
      errLog.AddEntry(LogCategories.Error, _
                      """" & potential & """ is an unrecognized mutator for " & _
                      "the chosen SOLLENIX optimizer.", Nothing)
    End If

    Return errLog
  End Function  ' TestMutatorName

#End Region  ' MutatorName

#Region "MutationRate Property"

  ''' <summary>
  '''   The mutation rate for the the SOLLENIX optimizers.
  ''' </summary>
  ''' <value>The default value is <c>.1</c></value>
  ''' <remarks>This is the "mutationRate" field of the
  '''   SOLLENIX documentation.
  '''   <br /></remarks>
  <EventAffiliatedValue()> _
  Public Property MutationRate() As Double
    Get
      Return Me._mutationRate
    End Get
    Set(ByVal value As Double)
      ' Exact Double equality decides the early return. NaN never matches the stored rate.
      If (value = Me._mutationRate) Then Return

      Me.MutationRate(New UndoPack("")) = value
    End Set
  End Property ' MutationRate     
  Public WriteOnly Property MutationRate(ByVal undos As IUndoPack) As Double
    Set(ByVal value As Double)
      ' The repeated test covers direct callers of this overload.
      If (value = Me._mutationRate) Then Return

      ' The setter does not apply the 0 through 1 rule. Out-of-range rates can be stored and are
      ' reported only by TestMutationRate.
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SOLLENIXInterface, Double)( _
          Me, NameOf(MutationRate), Me._mutationRate, value, ChangingMutationRateEvent, _
          AfterChangingMutationRateEvent, ChangedMutationRateEvent, ChangeMutationRateCanceledEvent, _
          Sub(s As String) MyBase.RaisePropertyChanged(s), MUT_RATE_PROP, _
          "Mutation rate change", _
          Common.Entities.UtilFuncs.BuildChangeDescription(NameOf(MutationRate), Me, _
                                                           Me._mutationRate, value), undos, Nothing, True)
    End Set
  End Property  ' MutationRate  
  ''' <summary>
  '''   This routine is used to test if this object is ready to be used
  '''   for a solution process based on the current value of the
  '''   <see cref="MutationRate" /> property.
  ''' </summary>
  ''' <param name="errLog">
  '''   If it is desired to append the results of this object's error
  '''   checking to an existing <see cref="Log" />, then that
  '''   <see cref="Log" /> should be passed to this parameter.  The <see
  '''   cref="Log" /> that is returned from this function will then be
  '''   that same <see cref="Log" /> instance.  If this parameter is
  '''   <c>Nothing</c> (or not specified), then a new <see cref="Log" />
  '''   instance will be created and returned.
  ''' </param>
  ''' <returns>
  '''   <list type="bullet">
  '''     <item>If no errors are detected, then an EMPTY <see cref="Log" />
  '''       is returned.</item>
  '''
  '''     <item>If errors preventing solution are detected, then a
  '''       <see cref="Log" /> containing an entry for each detected error
  '''       in the <see cref="Log.Entries" /> collection will be returned.
  '''       </item>
  '''   </list>
  '''
  '''   In either case, the <see cref="Log" /> can be used to determine what
  '''   specifically is wrong with this object for solution purposes.
  ''' </returns>
  ''' <remarks>
  '''   This routine checks only things that are specific to the type of
  '''   solver and/or model used in a solution process.
  ''' </remarks>
  Public Overridable Function CheckMutationRate(Optional ByVal errLog As Log = Nothing) As Log
    ' This tests the stored rate with the shared range rule of 0 through 1.
    Return TestMutationRate(MutationRate, errLog)
  End Function  ' CheckMutationRate
  ''' <summary>
  '''   Functional portion of the <see cref="CheckMutationRate" />
  '''   function that does the actual work of testing the potential
  '''   <see cref="MutationRate" /> value.
  ''' </summary>
  ''' <param name="potential"><see cref="MutationRate" /></param>
  ''' <param name="errLog"><see cref="CheckMutationRate" /></param>
  ''' <returns><see cref="CheckMutationRate" /></returns>
  ''' <seealso cref="CheckMutationRate">CheckMutationRate</seealso>
  Public Overridable Function TestMutationRate( _
      ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' The same inclusive range of 0 through 1 applies as for the crossover rate. The ElseIf limits
    ' this to one entry per value.
    If (potential < 0.0) Then
      errLog.AddEntry(LogCategories.Error, _
                      "The SOLLENIX mutation rate must be greater than or equal " & _
                      "to 0.", Nothing)
    ElseIf (potential > 1.0) Then
      errLog.AddEntry(LogCategories.Error, _
                      "The SOLLENIX mutation rate must be less than or equal " & _
                      "to 1.", Nothing)
    End If
    Return errLog
  End Function  ' CheckMutationRate

#End Region  ' MutationRate

#End Region  ' Crosser and Mutator Setting Testing Functions

#Region " SOLLENIX Execution Setting Testing Functions "

#Region "EvaluationConcurrency Property"

  ''' <summary>
  '''   The level of evaluation concurrency to be used by the SOLLENIX
  '''   optimizers.  That is the number of design points that can
  '''   be evaluated simultaneously over the course of a single
  '''   iteration.  Setting this value greater than 1 will cause
  '''   the use of parallel processings functionality in the
  '''   appropriate SOLLENIX solvers.
  ''' </summary>
  ''' <remarks>
  '''   <para>
  '''     The value given here should be equal to the number of
  '''     designs that can be evaluated simultaneously.  This
  '''     is a subtle point that stems from the fact that some
  '''     solvers can require upwards of three processors per design
  '''     point evaluation.  For example, solving a system of
  '''     differential equations will generally require a minimum of
  '''     three independent processes (the critical points at t0,
  '''     t/2, and tend).  Thus, when setting this property a user
  '''     should take into consideration both the number of design
  '''     points that can be evaluated simultaneously and the necessary
  '''     number of processes per evaluation.  Generally determining
  '''     the optimal combination of these things will require some
  '''     experimentation.
  '''   </para><para>
  '''     There are limits to what the optimization process can utilize
  '''     effectively so it is also a good topic for experimentation
  '''     to determine the optimal amount of concurrency to specify.
  '''     Once upon a time, it was cited that there
  '''     was little point in specifying more concurrency than offspring
  '''     produced by the optimizer each generation.  Calculations
  '''     suggest that is likely true up to a point.  However, it has
  '''     been demonstrated that at some point the added concurrency
  '''     does allow for speedup, even though some of the allocated
  '''     resources are sitting idle.  Why does that occur?  The
  '''     answer appears to be psychological.  When the populations
  '''     become tightly packed (i.e. they are tightly converging on
  '''     the optimals of the system), then the crossers produce many
  '''     offspring which are the exact duplicates of prior designs.
  '''     If the results for those designs can be pulled from the
  '''     <see cref="DiscardedInfo.DiscardStorage">discard storage</see>,
  '''     then those designs need not be evaluated at all.  Of course
  '''     that depends on the crossers exact behaviors, but that is
  '''     still how the discard storage itself works.  So, for sure the
  '''     evaluation concurrency can be larger than one generation of
  '''     offspring and give some speedup.  We have yet to discover
  '''     the maximum.  It could also be the case that information on
  '''     a design is still being computed while the next generation
  '''     of offspring is crossed without the previous generation
  '''     having completed and therefore be collected for the discard
  '''     storage.  In this case additional offspring may be evaluated
  '''     unnecessarily when re-evaluation could have been avoided
  '''     by determining that the discard storage included the information
  '''     needing to be gathered later.
  '''   </para>
  ''' </remarks>
  ''' <value>
  '''   <para>
  '''     The default value is <c>1</c>
  '''   </para><para>
  '''     This is the "evalConcurrency" field of the SOLLENIX documentation.
  '''   </para>
  ''' </value>
  <EventAffiliatedValue()> _
  Public Property EvaluationConcurrency() As UInteger
    Get
      Return Me._evalConcurrency
    End Get
    Set(ByVal value As UInteger)
      ' An equal value leaves the undo history and events untouched.
      If (value = Me._evalConcurrency) Then Return

      Me.EvaluationConcurrency(New UndoPack("")) = value
    End Set
  End Property ' EvaluationConcurrency    
  Public WriteOnly Property EvaluationConcurrency(ByVal undos As IUndoPack) As UInteger
    Set(ByVal value As UInteger)
      ' The repeated test covers direct callers of this overload.
      If (value = Me._evalConcurrency) Then Return

      ' Zero or a value above the processor count can be stored. Both are reported only when the
      ' concurrency is tested.
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SOLLENIXInterface, UInteger)( _
          Me, NameOf(EvaluationConcurrency), Me._evalConcurrency, value, _
          ChangingEvaluationConcurrencyEvent, AfterChangingEvaluationConcurrencyEvent, _
          ChangedEvaluationConcurrencyEvent, ChangeEvaluationConcurrencyCanceledEvent, _
          Sub(s As String) MyBase.RaisePropertyChanged(s), EVAL_CONCUR_PROP, _
          "Evaluation concurrency change", _
          Common.Entities.UtilFuncs.BuildChangeDescription(NameOf(EvaluationConcurrency), Me, _
                                                           Me._evalConcurrency, value), undos, Nothing, True)
    End Set
  End Property  ' EvaluationConcurrency   
  ''' <summary>
  '''   This routine is used to test if this object is ready to be used
  '''   for a solution process based on the current value of the
  '''   <see cref="EvaluationConcurrency" /> property.
  ''' </summary>
  ''' <param name="errLog">
  '''   If it is desired to append the results of this object's error
  '''   checking to an existing <see cref="Log" />, then that
  '''   <see cref="Log" /> should be passed to this parameter.  The <see
  '''   cref="Log" /> that is returned from this function will then be
  '''   that same <see cref="Log" /> instance.  If this parameter is
  '''   <c>Nothing</c> (or not specified), then a new <see cref="Log" />
  '''   instance will be created and returned.
  ''' </param>
  ''' <returns>
  '''   <list type="bullet">
  '''     <item>If no errors are detected, then an EMPTY <see cref="Log" />
  '''       is returned.</item>
  ''' 
  '''     <item>If errors preventing solution are detected, then a
  '''       <see cref="Log" /> containing an entry for each detected error
  '''       in the <see cref="Log.Entries" /> collection will be returned.
  '''       </item>
  '''   </list>
  ''' 
  '''   In either case, the <see cref="Log" /> can be used to determine what
  '''   specifically is wrong with this object for solution purposes.
  ''' </returns>
  ''' <remarks>
  '''   This routine checks only things that are specific to the type of
  '''   solver and/or model used in a solution process.
  ''' </remarks>
  Public Overridable Function CheckEvaluationConcurrency(Optional ByVal errLog As Log = Nothing) As Log
    ' This checks the stored concurrency. A stored 0 returns only the violation entry.
    Return TestEvaluationConcurrency(EvaluationConcurrency, errLog)
  End Function  ' CheckEvaluationConcurrency

  ''' <summary>
  '''   Functional portion of the <see cref="CheckEvaluationConcurrency" />
  '''   function that does the actual work of testing the potential
  '''   <see cref="EvaluationConcurrency" /> value.
  ''' </summary>
  ''' <param name="potential"><see cref="EvaluationConcurrency" /></param>
  ''' <param name="errLog"><see cref="CheckEvaluationConcurrency" /></param>
  ''' <returns><see cref="CheckEvaluationConcurrency" /></returns>
  ''' <seealso cref="CheckEvaluationConcurrency">CheckEvaluationConcurrency</seealso>
  Public Overridable Function TestEvaluationConcurrency( _
      ByVal potential As UInteger, Optional ByVal errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' On a UInteger, less than 1 can only mean 0.
    If (potential < 1) Then
      errLog.AddEntry(LogCategories.Error, _
                      "The SOLLENIX evaluation concurrency must be at least 1", Nothing)
      ' Returning here keeps a zero concurrency from also being compared with the processor count.
      ' A zero gets exactly one entry, the violation.
      Return errLog
    End If

    ' Exceeding the processor count is only a suggested change, not a violation. With 8 processors
    ' a value of 16 still passes, with one suggestion logged. The processor count is read again on
    ' every check.
    If (potential > Common.Util.UtilFuncs.GetNumberOfProcessors()) Then
      errLog.AddEntry(LogCategories.Recommendation, "The evaluation concurrency " & _
                      "is set to a value that is greater than the number of " & _
                      "processors and/or cores available.  This is generally a " & _
                      "suboptimal way to distribute TMO work.", Nothing)
    End If

    Return errLog
  End Function  ' CheckEvaluationConcurrency

#End Region  ' EvaluationConcurrency

#Region "PopulationSize Property"

  ''' <summary>
  '''   Gets the current population size of the SOLLENIX algorithm, or
  '''   <c>0</c> if there is no algorithm.
  ''' </summary>
  Public ReadOnly Property CurrentPopulationSize() As ULong
    Get
      ' With no algorithm this reports 0 rather than failing. The size comes from the running
      ' algorithm, so it can differ from the configured initial PopulationSize.
      Return If(Me.Algorithm Is Nothing, 0UL, Me.Algorithm.GetPopulationSize())
    End Get
  End Property
  ''' <summary>
  '''   The initial population size for loading into the SOLLENIX optimzers.
  ''' </summary>
  ''' <value>The default value is <c>200</c></value>
  ''' <remarks>This is the "numEls" field of the
  ''' SOLLENIX documentation.
  ''' <br /></remarks>
  <EventAffiliatedValue()> _
  Public Property PopulationSize() As UInteger
    Get
      Return Me._popSize
    End Get
    Set(ByVal value As UInteger)
      ' Setting the same size again produces no undo entry.
      If (value = Me._popSize) Then Return

      Me.PopulationSize(New UndoPack("")) = value
    End Set
  End Property ' PopulationSize       
  Public WriteOnly Property PopulationSize(ByVal undos As IUndoPack) As UInteger
    Set(ByVal value As UInteger)
      ' The repeated test covers direct callers of this overload.
      If (value = Me._popSize) Then Return

      ' Sizes of 0 or 1 can be stored through this call. TestPopulationSize reports them later.
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SOLLENIXInterface, UInteger)( _
          Me, NameOf(PopulationSize), Me._popSize, value, ChangingPopulationSizeEvent, _
          AfterChangingPopulationSizeEvent, ChangedPopulationSizeEvent, _
          ChangePopulationSizeCanceledEvent, _
          Sub(s As String) MyBase.RaisePropertyChanged(s), POP_SIZE_PROP, _
          "Population size change", _
          Common.Entities.UtilFuncs.BuildChangeDescription(NameOf(PopulationSize), Me, _
                                                           Me._popSize, value), undos, Nothing, True)
    End Set
  End Property  ' PopulationSize 
  ''' <summary>
  '''   This routine is used to test if this object is ready to be used
  '''   for a solution process based on the current value of the
  '''   <see cref="PopulationSize" /> property.
  ''' </summary>
  ''' <param name="errLog">
  '''   If it is desired to append the results of this object's error
  '''   checking to an existing <see cref="Log" />, then that
  '''   <see cref="Log" /> should be passed to this parameter.  The <see
  '''   cref="Log" /> that is returned from this function will then be
  '''   that same <see cref="Log" /> instance.  If this parameter is
  '''   <c>Nothing</c> (or not specified), then a new <see cref="Log" />
  '''   instance will be created and returned.
  ''' </param>
  ''' <returns>
  '''   <list type="bullet">
  '''     <item>If no errors are detected, then an EMPTY <see cref="Log" />
  '''       is returned.</item>
  '''
  '''     <item>If errors preventing solution are detected, then a
  '''       <see cref="Log" /> containing an entry for each detected error
  '''       in the <see cref="Log.Entries" /> collection will be returned.
  '''       </item>
  '''   </list>
  '''
  '''   In either case, the <see cref="Log" /> can be used to determine what
  '''   specifically is wrong with this object for solution purposes.
  ''' </returns>
  ''' <remarks>
  '''   This routine checks only things that are specific to the type of
  '''   solver and/or model used in a solution process.
  ''' </remarks>
  Public Overridable Function CheckPopulationSize(Optional ByVal errLog As Log = Nothing) As Log
    ' This tests the stored initial size, not the size reported by CurrentPopulationSize.
    Return TestPopulationSize(PopulationSize, errLog)
  End Function  ' CheckPopulationSize
  ''' <summary>
  '''   Functional portion of the <see cref="CheckPopulationSize" />
  '''   function that does the actual work of testing the potential
  '''   <see cref="PopulationSize" /> value.
  ''' </summary>
  ''' <param name="potential"><see cref="PopulationSize" /></param>
  ''' <param name="errLog"><see cref="CheckPopulationSize" /></param>
  ''' <returns><see cref="CheckPopulationSize" /></returns>
  ''' <seealso cref="CheckPopulationSize">CheckPopulationSize</seealso>
  Public Overridable Function TestPopulationSize( _
      ByVal potential As UInteger, Optional ByVal errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' Only 0 and 1 are rejected. The message says larger values are advisable, but no suggestion
    ' entry is logged for small sizes such as 2 or 3.
    If (potential < 2) Then
      errLog.AddEntry(LogCategories.Error, "The SOLLENIX initial " & _
                      "population size must be at least 2 and should be considerably larger.", Nothing)
    End If

    Return errLog
  End Function  ' CheckPopulationSize


#End Region  ' PopulationSize

#Region "LoggingLevel Property"

  ''' <summary>
  '''   The logging level for when the SOLLENIX optimizers.
  ''' </summary>
  ''' <value>The default value is <c>Verbose Warnings</c></value>
  ''' <remarks>This is the "loggingLevel" field of the
  ''' SOLLENIX documentation.<br /></remarks>
  <EventAffiliatedValue()> _
  Public Property LoggingLevel() As String
    Get
      Return Me._logLevel
    End Get
    Set(ByVal value As String)
      ' Assigning Nothing over "" or the reverse is treated as no change to the level.
      If (value = Me._logLevel) Then Return

      Me.LoggingLevel(New UndoPack("")) = value
    End Set
  End Property ' LoggingLevel   
  Public WriteOnly Property LoggingLevel(ByVal undos As IUndoPack) As String
    Set(ByVal value As String)
      ' The repeated test covers direct callers of this overload.
      If (value = Me._logLevel) Then Return

      ' The old level is captured before the call, so undoing restores the previous level string.
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SOLLENIXInterface, String)( _
          Me, NameOf(LoggingLevel), Me._logLevel, value, ChangingLoggingLevelEvent, _
          AfterChangingLoggingLevelEvent, ChangedLoggingLevelEvent, _
          ChangeLoggingLevelCanceledEvent, _
          Sub(s As String) MyBase.RaisePropertyChanged(s), LOG_LEV_PROP, _
          "Logging level change", _
          Common.Entities.UtilFuncs.BuildChangeDescription(NameOf(LoggingLevel), Me, _
                                                           Me._logLevel, value), undos, Nothing, True)
    End Set
  End Property  ' LoggingLevel   
  ''' <summary>
  '''   This routine is used to test if this object is ready to be used
  '''   for a solution process based on the current value of the
  '''   <see cref="LoggingLevel" /> property.
  ''' </summary>
  ''' <param name="errLog">
  '''   If it is desired to append the results of this object's error
  '''   checking to an existing <see cref="Log" />, then that
  '''   <see cref="Log" /> should be passed to this parameter.  The <see
  '''   cref="Log" /> that is returned from this function will then be
  '''   that same <see cref="Log" /> instance.  If this parameter is
  '''   <c>Nothing</c> (or not specified), then a new <see cref="Log" />
  '''   instance will be created and returned.
  ''' </param>
  ''' <returns>
  '''   <list type="bullet">
  '''     <item>If no errors are detected, then an EMPTY <see cref="Log" />
  '''       is returned.</item>
  ''' 
  '''     <item>If errors preventing solution are detected, then a
  '''       <see cref="Log" /> containing an entry for each detected error
  '''       in the <see cref="Log.Entries" /> collection will be returned.
  '''       </item>
  '''   </list>
  ''' 
  '''   In either case, the <see cref="Log" /> can be used to determine what
  '''   specifically is wrong with this object for solution purposes.
  ''' </returns>
  ''' <remarks>
  '''   This routine checks only things that are specific to the type of
  '''   solver and/or model used in a solution process.
  ''' </remarks>
  Public Overridable Function CheckLoggingLevel(Optional ByVal errLog As Log = Nothing) As Log
    ' This tests the stored level against the keys of LOG_LEVEL_MAPPINGS.
    Return TestLoggingLevel(LoggingLevel, errLog)
  End Function  ' CheckLoggingLevel

  ''' <summary>
  '''   Functional portion of the <see cref="CheckLoggingLevel" />
  '''   function that does the actual work of testing the potential
  '''   <see cref="LoggingLevel" /> value.
  ''' </summary>
  ''' <param name="potential"><see cref="LoggingLevel" /></param>
  ''' <param name="errLog"><see cref="CheckLoggingLevel" /></param>
  ''' <returns><see cref="CheckLoggingLevel" /></returns>
  ''' <seealso cref="CheckLoggingLevel">CheckLoggingLevel</seealso>
  Public Overridable Function TestLoggingLevel( _
      ByVal potential As String, Optional ByVal errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' Logging levels are looked up as keys of a map, while behaviors below are looked up in a
    ' plain collection.
    If (Not LOG_LEVEL_MAPPINGS.ContainsKey(potential)) Then
      errLog.AddEntry(LogCategories.Error, _
                      """" & potential & """ is an unrecognized logging level " & _
                      "for the chosen SOLLENIX optimizer.", Nothing)
    End If

    Return errLog
  End Function  ' CheckLoggingLevel

#End Region  ' LoggingLevel

#Region "LogFilename Property"

  ''' <summary>
  '''   The filename used for logging in the SOLLENIX optimizers.
  ''' </summary>
  ''' <value>The default value is <c>sollenix.log</c></value>
  ''' <remarks>This is the "logFileName" field of the
  ''' SOLLENIX documentation.<br /></remarks>
  <EventAffiliatedValue()> _
  Public Property LogFilename() As String
    Get
      Return Me._logFile
    End Get
    Set(ByVal value As String)
      ' Nothing and "" compare equal here, so switching between them records no change.
      If (value = Me._logFile) Then Return
      Me.LogFilename(New UndoPack("")) = value
    End Set
  End Property ' LogFilename       
  Public WriteOnly Property LogFilename(ByVal undos As IUndoPack) As String
    Set(ByVal value As String)
      ' The repeated test covers direct callers of this overload.
      If (value = Me._logFile) Then Return

      ' The filename is passed through unchecked. An empty name can be stored and is only reported
      ' by TestLogFilename.
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SOLLENIXInterface, String)( _
          Me, NameOf(LogFilename), Me._logFile, value, ChangingLogFilenameEvent, _
          AfterChangingLogFilenameEvent, ChangedLogFilenameEvent, _
          ChangeLogFilenameCanceledEvent, _
          Sub(s As String) MyBase.RaisePropertyChanged(s), LOG_FNAME_PROP, _
          "Log filename change", _
          Common.Entities.UtilFuncs.BuildChangeDescription(NameOf(LogFilename), Me, _
                                                           Me._logFile, value), undos, Nothing, True)
    End Set
  End Property  ' LogFilename   
  ''' <summary>
  '''   This routine is used to test if this object is ready to be used
  '''   for a solution process based on the current value of the
  '''   <see cref="LogFilename" /> property.
  ''' </summary>
  ''' <param name="errLog">
  '''   If it is desired to append the results of this object's error
  '''   checking to an existing <see cref="Log" />, then that
  '''   <see cref="Log" /> should be passed to this parameter.  The <see
  '''   cref="Log" /> that is returned from this function will then be
  '''   that same <see cref="Log" /> instance.  If this parameter is
  '''   <c>Nothing</c> (or not specified), then a new <see cref="Log" />
  '''   instance will be created and returned.
  ''' </param>
  ''' <returns>
  '''   <list type="bullet">
  '''     <item>If no errors are detected, then an EMPTY <see cref="Log" />
  '''       is returned.</item>
  '''
  '''     <item>If errors preventing solution are detected, then a
  '''       <see cref="Log" /> containing an entry for each detected error
  '''       in the <see cref="Log.Entries" /> collection will be returned.
  '''       </item>
  '''   </list>
  '''
  '''   In either case, the <see cref="Log" /> can be used to determine what
  '''   specifically is wrong with this object for solution purposes.
  ''' </returns>
  ''' <remarks>
  '''   This routine checks only things that are specific to the type of
  '''   solver and/or model used in a solution process.
  ''' </remarks>
  Public Overridable Function CheckLogFilename(Optional ByVal errLog As Log = Nothing) As Log
    ' This tests the stored filename with the same empty-string rule applied to candidates.
    Return TestLogFilename(LogFilename, errLog)
  End Function  ' CheckLogFilename
  ''' <summary>
  '''   Functional portion of the <see cref="CheckLogFilename" />
  '''   function that does the actual work of testing the potential
  '''   <see cref="LogFilename" /> value.
  ''' </summary>
  ''' <param name="potential"><see cref="LogFilename" /></param>
  ''' <param name="errLog"><see cref="CheckLogFilename" /></param>
  ''' <returns><see cref="CheckLogFilename" /></returns>
  ''' <seealso cref="CheckLogFilename">CheckLogFilename</seealso>
  Public Overridable Function TestLogFilename( _
      ByVal potential As String, Optional ByVal errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' Both Nothing and "" are rejected here. A name made only of spaces passes this test.
    If (String.IsNullOrEmpty(potential)) Then
      errLog.AddEntry(LogCategories.Error,
                      "The SOLLENIX log filename cannot be an empty string", Nothing)
    End If

    Return errLog
  End Function  ' CheckLogFilename

#End Region  ' LogFilename

#Region "LogBehavior Property"

  ''' <summary>
  '''   The logging behavior for when the SOLLENIX optimizers.
  ''' </summary>
  ''' <value>The default value is <c>overwrite</c></value>
  ''' <remarks>This is the "outputMode" field of the
  ''' SOLLENIX documentation.<br /></remarks>
  <EventAffiliatedValue()> _
  Public Property LogBehavior() As String
    Get
      Return Me._logBehav
    End Get
    Set(ByVal value As String)
      ' VB string equality makes Nothing and "" the same behavior for this early return.
      If (value = Me._logBehav) Then Return

      Me.LogBehavior(New UndoPack("")) = value
    End Set
  End Property ' LogBehavior     
  Public WriteOnly Property LogBehavior(ByVal undos As IUndoPack) As String
    Set(ByVal value As String)
      ' The repeated test covers direct callers of this overload.
      If (value = Me._logBehav) Then Return

      ' The behavior string is stored without checking membership in LOG_BEHAVIORS. That check
      ' happens only in TestLogBehavior.
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SOLLENIXInterface, String)( _
          Me, NameOf(LogBehavior), Me._logBehav, value, _
          ChangingLogBehaviorEvent, AfterChangingLogBehaviorEvent, _
          ChangedLogBehaviorEvent, ChangeLogBehaviorCanceledEvent, _
          Sub(s As String) MyBase.RaisePropertyChanged(s), LOG_BEHAV_PROP, _
          "Log behavior change", _
          Common.Entities.UtilFuncs.BuildChangeDescription(NameOf(LogBehavior), Me, _
                                                           Me._logBehav, value), undos, Nothing, True)
    End Set
  End Property  ' Log Behavior   
  ''' <summary>
  '''   This routine is used to test if this object is ready to be used
  '''   for a solution process based on the current value of the
  '''   <see cref="LogBehavior" /> property.
  ''' </summary>
  ''' <param name="errLog">
  '''   If it is desired to append the results of this object's error
  '''   checking to an existing <see cref="Log" />, then that
  '''   <see cref="Log" /> should be passed to this parameter.  The <see
  '''   cref="Log" /> that is returned from this function will then be
  '''   that same <see cref="Log" /> instance.  If this parameter is
  '''   <c>Nothing</c> (or not specified), then a new <see cref="Log" />
  '''   instance will be created and returned.
  ''' </param>
  ''' <returns>
  '''   <list type="bullet">
  '''     <item>If no errors are detected, then an EMPTY <see cref="Log" />
  '''       is returned.</item>
  ''' 
  '''     <item>If errors preventing solution are detected, then a
  '''       <see cref="Log" /> containing an entry for each detected error
  '''       in the <see cref="Log.Entries" /> collection will be returned.
  '''       </item>
  '''   </list>
  ''' 
  '''   In either case, the <see cref="Log" /> can be used to determine what
  '''   specifically is wrong with this object for solution purposes.
  ''' </returns>
  ''' <remarks>
  '''   This routine checks only things that are specific to the type of
  '''   solver and/or model used in a solution process.
  ''' </remarks>
  Public Overridable Function CheckLogBehavior(Optional ByVal errLog As Log = Nothing) As Log
    ' This tests the stored behavior against LOG_BEHAVIORS.
    Return TestLogBehavior(LogBehavior, errLog)
  End Function  ' CheckLogBehavior
  ''' <summary>
  '''   Functional portion of the <see cref="CheckLogBehavior" />
  '''   function that does the actual work of testing the potential
  '''   <see cref="LogBehavior" /> value.
  ''' </summary>
  ''' <param name="potential"><see cref="LogBehavior" /></param>
  ''' <param name="errLog"><see cref="CheckLogBehavior" /></param>
  ''' <returns><see cref="CheckLogBehavior" /></returns>
  ''' <seealso cref="CheckLogBehavior">CheckLogBehavior</seealso>
  Public Overridable Function TestLogBehavior( _
      ByVal potential As String, Optional ByVal errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' The behavior must be an element of LOG_BEHAVIORS, matched as that collection compares its
    ' items.
    If (Not LOG_BEHAVIORS.Contains(potential)) Then
      errLog.AddEntry(LogCategories.Error, _
                      """" & potential & """ is an unrecognized log behavior " & _
                      "type for the chosen SOLLENIX optimizer.", Nothing)
    End If

    Return errLog
  End Function  ' CheckLogBehavior

#End Region  ' LogBehavior

#Region "PrintEachPop Property"

  ''' <summary>
  '''   This Boolean determines if the SOLLENIX optimizers
  '''   automatically prints every population during iterations.
  ''' </summary>
  ''' <value>The default value is <c>False</c></value>
  ''' <remarks>This is the "printEachPop" field of the
  ''' SOLLENIX documentation.<br /></remarks>
  <EventAffiliatedValue()> _
  Public Property PrintEachPop() As Boolean
    Get
      Return Me._printEachPop
    End Get
    Set(ByVal value As Boolean)
      ' An unchanged flag returns before any UndoPack is created.
      If (value = Me._printEachPop) Then Return

      Me.PrintEachPop(New UndoPack("")) = value
    End Set
  End Property ' PrintEachPop       
  Public WriteOnly Property PrintEachPop(ByVal undos As IUndoPack) As Boolean
    Set(ByVal value As Boolean)
      ' The repeated test keeps a caller-supplied pack free of no-op entries.
      If (value = Me._printEachPop) Then Return

      ' Both Boolean values are valid, so the only effect is the recorded, undoable change and its
      ' events.
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SOLLENIXInterface, Boolean)( _
          Me, NameOf(PrintEachPop), Me._printEachPop, value, ChangingPrintEachPopEvent, _
          AfterChangingPrintEachPopEvent, ChangedPrintEachPopEvent, ChangePrintEachPopCanceledEvent, _
          Sub(s As String) MyBase.RaisePropertyChanged(s), PRINT_EACH_POP_PROP, _
          "Print each population change", _
          Common.Entities.UtilFuncs.BuildChangeDescription(NameOf(PrintEachPop), Me, _
                                                           Me._printEachPop, value), undos, Nothing, True)
    End Set
  End Property  ' PrintEachPop   
  ''' <summary>
  '''   This routine is used to test if this object is ready to be used
  '''   for a solution process based on the current value of the
  '''   <see cref="PrintEachPop" /> property.
  ''' </summary>
  ''' <param name="errLog">
  '''   If it is desired to append the results of this object's error
  '''   checking to an existing <see cref="Log" />, then that
  '''   <see cref="Log" /> should be passed to this parameter.  The <see
  '''   cref="Log" /> that is returned from this function will then be
  '''   that same <see cref="Log" /> instance.  If this parameter is
  '''   <c>Nothing</c> (or not specified), then a new <see cref="Log" />
  '''   instance will be created and returned.
  ''' </param>
  ''' <returns>
  '''   <list type="bullet">
  '''     <item>If no errors are detected, then an EMPTY <see cref="Log" />
  '''       is returned.</item>
  ''' 
  '''     <item>If errors preventing solution are detected, then a
  '''       <see cref="Log" /> containing an entry for each detected error
  '''       in the <see cref="Log.Entries" /> collection will be returned.
  '''       </item>
  '''   </list>
  ''' 
  '''   In either case, the <see cref="Log" /> can be used to determine what
  '''   specifically is wrong with this object for solution purposes.
  ''' </returns>
  ''' <remarks>
  '''   This routine checks only things that are specific to the type of
  '''   solver and/or model used in a solution process.
  ''' </remarks>
  Public Overridable Function CheckPrintEachPop(Optional ByVal errLog As Log = Nothing) As Log
    ' Checking the stored flag never adds entries, because the test accepts every value.
    Return TestPrintEachPop(PrintEachPop, errLog)
  End Function  ' CheckPrintEachPop
  ''' <summary>
  '''   Functional portion of the <see cref="CheckPrintEachPop" />
  '''   function that does the actual work of testing the potential
  '''   <see cref="PrintEachPop" /> value.
  ''' </summary>
  ''' <param name="potential"><see cref="PrintEachPop" /></param>
  ''' <param name="errLog"><see cref="CheckPrintEachPop" /></param>
  ''' <returns><see cref="CheckPrintEachPop" /></returns>
  ''' <seealso cref="CheckPrintEachPop">CheckPrintEachPop</seealso>
  Public Overridable Function TestPrintEachPop( _
      ByVal potential As Boolean, Optional ByVal errLog As Log = Nothing) As Log
    ' Every Boolean is acceptable, so nothing is added. The log is still validated and returned,
    ' so callers can chain checks the same way as for the other settings.
    Return Common.Logging.UtilFuncs.ValidateLog(errLog)
  End Function  ' CheckPrintEachPop

#End Region  ' PrintEachPop

#Region "StoreDiscards Property"

  ''' <summary>
  '''   This Boolean is used to enable and disable the storing of any
  '''   discarded design results by the SOLLENIX optimizers, and therefore
  '''   whether or not the optimizer should load and utilize any
  '''   previously discarded information in the
  '''   <see cref="LoadDiscards" /> field.
  ''' </summary>
  ''' <remarks>
  '''   <para>This is the "storeDiscards" field of the
  '''   SOLLENIX documentation.
  '''   </para><para>
  '''   Discarded designs are those designs which newly generated but which
  '''   the SOLLENIX optimizers choose not to include in the optimization process
  '''   for the next iteration.  This includes previously evaluated design
  '''   that are recreated by the crossers, mutated designs other found to
  '''   be on a path of decreasing optimality, and so on.
  '''   The design themselves, as well as their evaluations, are stored in
  '''   their respective placements within the
  '''   <see cref="ReferencingSolutionInterface.DesignStorage">global design storage</see>
  '''   for the solution process.
  ''' </para></remarks>
  ''' <value>
  '''   The default value is <c>True</c>
  ''' </value>
  <EventAffiliatedValue()> _
  Public Property StoreDiscards() As Boolean
    Get
      Return Me._storeDiscards
    End Get
    Set(ByVal value As Boolean)
      ' An unchanged flag returns before any UndoPack is created.
      If (value = Me._storeDiscards) Then Return

      Me.StoreDiscards(New UndoPack("")) = value
    End Set
  End Property ' StoreDiscards     
  Public WriteOnly Property StoreDiscards(ByVal undos As IUndoPack) As Boolean
    Set(ByVal value As Boolean)
      ' The repeated test keeps a caller-supplied pack free of no-op entries.
      If (value = Me._storeDiscards) Then Return

      ' The flag is stored as given. ShouldRecommendStoringDiscards is not consulted, so the
      ' setting can differ from the recommendation.
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SOLLENIXInterface, Boolean)( _
          Me, NameOf(StoreDiscards), Me._storeDiscards, value, ChangingStoreDiscardsEvent, _
          AfterChangingStoreDiscardsEvent, ChangedStoreDiscardsEvent, ChangeStoreDiscardsCanceledEvent, _
          Sub(s As String) MyBase.RaisePropertyChanged(s), STORE_DISCARDS_PROP, _
          "Store discards change", _
          Common.Entities.UtilFuncs.BuildChangeDescription(NameOf(StoreDiscards), Me, _
                                                           Me._storeDiscards, value), undos, Nothing, True)
    End Set
  End Property  ' StoreDiscards     
  ''' <summary>
  ''' True only when the computed solution space holds more than one and at most 10000 designs.
  ''' </summary>
  Public ReadOnly Property ShouldRecommendStoringDiscards() As Boolean
    Get
      ' The size is held as a BigInteger, so a very large solution space is compared exactly
      ' rather than overflowing a Long. The Long literals below widen to BigInteger for the
      ' comparison.
      Dim size As BigInteger = Me.ComputeSolutionSpaceSize()
      ' Both bounds are inclusive or exclusive on purpose. A size of 1 gives False, 2 through
      ' 10000 give True, and 10001 gives False. Any space of size 1 or less never triggers the
      ' recommendation, whatever its contents. The upper bound of 10000 matches the documented
      ' default of MaxStoredDiscards, but nothing in the code ties the two together, so changing
      ' one leaves the other as it is.
      Return ((size > 1L) AndAlso (size <= 10000L))
    End Get
  End Property
  ''' <summary>
  '''   This routine is used to test if this object is ready to be used
  '''   for a solution process based on the current value of the
  '''   <see cref="StoreDiscards" /> property.
  ''' </summary>
  ''' <param name="errLog">
  '''   If it is desired to append the results of this object's error
  '''   checking to an existing <see cref="Log" />, then that
  '''   <see cref="Log" /> should be passed to this parameter.  The <see
  '''   cref="Log" /> that is returned from this function will then be
  '''   that same <see cref="Log" /> instance.  If this parameter is
  '''   <c>Nothing</c> (or not specified), then a new <see cref="Log" />
  '''   instance will be created and returned.
  ''' </param>
  ''' <returns>
  '''   <list type="bullet">
  '''     <item>If no errors are detected, then an EMPTY <see cref="Log" />
  '''       is returned.</item>
  ''' 
  '''     <item>If errors preventing solution are detected, then a
  '''       <see cref="Log" /> containing an entry for each detected error
  '''       in the <see cref="Log.Entries" /> collection will be returned.
  '''       </item>
  '''   </list>
  ''' 
  '''   In either case, the <see cref="Log" /> can be used to determine what
  '''   specifically is wrong with this object for solution purposes.
  ''' </returns>
  ''' <remarks>
  '''   This routine checks only things that are specific to the type of
  '''   solver and/or model used in a solution process.
  ''' </remarks>
  Public Overridable Function CheckStoreDiscards(Optional ByVal errLog As Log = Nothing) As Log
    ' Checking the stored flag never adds entries, because the test accepts every value.
    Return TestStoreDiscards(StoreDiscards, errLog)
  End Function  ' CheckStoreDiscards
  ''' <summary>
  '''   Functional portion of the <see cref="CheckStoreDiscards" />
  '''   function that does the actual work of testing the potential
  '''   <see cref="StoreDiscards" /> value.
  ''' </summary>
  ''' <param name="potential"><see cref="StoreDiscards" /></param>
  ''' <param name="errLog"><see cref="CheckStoreDiscards" /></param>
  ''' <returns><see cref="CheckStoreDiscards" /></returns>
  ''' <seealso cref="CheckStoreDiscards">CheckStoreDiscards</seealso>
  Public Overridable Function TestStoreDiscards( _
      ByVal potential As Boolean, Optional ByVal errLog As Log = Nothing) As Log
    ' Both values of StoreDiscards are acceptable, so only the validated log is returned. No
    ' entries are added.
    Return Common.Logging.UtilFuncs.ValidateLog(errLog)
  End Function  ' CheckStoreDiscards

#End Region  ' StoreDiscards

#Region "MaxStoredDiscards Property"

  ''' <summary>
  '''   This is used to specify how many discard designs can be loaded
  '''   into storage.
  ''' </summary>
  ''' <value>
  '''   The default value is <c>10000</c>.
  ''' </value>
  <EventAffiliatedValue()> _
  Public Property MaxStoredDiscards() As UInteger
    Get
      Return Me._maxStoredDiscards
    End Get
    Set(ByVal value As UInteger)
      ' An equal maximum returns here without touching the undo history.
      If (value = Me._maxStoredDiscards) Then Return

      Me.MaxStoredDiscards(New UndoPack("")) = value
    End Set
  End Property ' MaxStoredDiscards

  Public WriteOnly Property MaxStoredDiscards(ByVal undos As IUndoPack) As UInteger
    Set(ByVal value As UInteger)
      ' The repeated test keeps a caller-supplied pack free of no-op entries.
      If (value = Me._maxStoredDiscards) Then Return

      ' Any UInteger, including 0, is accepted and recorded as an undoable change.
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SOLLENIXInterface, UInteger)( _
          Me, NameOf(MaxStoredDiscards), Me._maxStoredDiscards, value, _
          ChangingMaxStoredDiscardsEvent, AfterChangingMaxStoredDiscardsEvent, _
          ChangedMaxStoredDiscardsEvent, ChangeMaxStoredDiscardsCanceledEvent, _
          Sub(s As String) MyBase.RaisePropertyChanged(s), MAX_STORED_DISCARDS_PROP, _
          "Max stored discards change", _
          Common.Entities.UtilFuncs.BuildChangeDescription(NameOf(MaxStoredDiscards), Me, _
                                                           Me._maxStoredDiscards, value), undos, Nothing, True)
    End Set
  End Property  ' MaxStoredDiscards   
  ''' <summary>
  '''   This routine is used to test if this object is ready to be used
  '''   for a solution process based on the current value of the
  '''   <see cref="MaxStoredDiscards" /> property.
  ''' </summary>
  ''' <param name="errLog">
  '''   If it is desired to append the results of this object's error
  '''   checking to an existing <see cref="Log" />, then that
  '''   <see cref="Log" /> should be passed to this parameter.  The <see
  '''   cref="Log" /> that is returned from this function will then be
  '''   that same <see cref="Log" /> instance.  If this parameter is
  '''   <c>Nothing</c> (or not specified), then a new <see cref="Log" />
  '''   instance will be created and returned.
  ''' </param>
  ''' <returns>
  '''   <list type="bullet">
  '''     <item>If no errors are detected, then an EMPTY <see cref="Log" />
  '''       is returned.</item>
  ''' 
  '''     <item>If errors preventing solution are detected, then a
  '''       <see cref="Log" /> containing an entry for each detected error
  '''       in the <see cref="Log.Entries" /> collection will be returned.
  '''       </item>
  '''   </list>
  ''' 
  '''   In either case, the <see cref="Log" /> can be used to determine what
  '''   specifically is wrong with this object for solution purposes.
  ''' </returns>
  ''' <remarks>
  '''   This routine checks only things that are specific to the type of
  '''   solver and/or model used in a solution process.
  ''' </remarks>
  Public Overridable Function CheckMaxStoredDiscards(Optional ByVal errLog As Log = Nothing) As Log
    ' Checking the stored maximum never adds entries, because every UInteger is accepted.
    Return TestMaxStoredDiscards(MaxStoredDiscards, errLog)
  End Function  ' CheckMaxStoredDiscards
  ''' <summary>
  '''   Functional portion of the <see cref="CheckMaxStoredDiscards" />
  '''   function that does the actual work of testing the potential
  '''   <see cref="MaxStoredDiscards" /> value.
  ''' </summary>
  ''' <param name="potential"><see cref="MaxStoredDiscards" /></param>
  ''' <param name="errLog"><see cref="CheckMaxStoredDiscards" /></param>
  ''' <returns><see cref="CheckMaxStoredDiscards" /></returns>
  ''' <seealso cref="CheckMaxStoredDiscards">CheckMaxStoredDiscards</seealso>
  Public Overridable Function TestMaxStoredDiscards( _
      ByVal potential As UInteger, Optional ByVal errLog As Log = Nothing) As Log
    ' Every UInteger, zero included, is accepted as a maximum count of stored discards.
    Return Common.Logging.UtilFuncs.ValidateLog(errLog)
  End Function  ' CheckMaxStoredDiscards

#End Region  ' MaxStoredDiscards

#Region "Random Seed Property"

  ''' <summary>
  '''   This is the value to be used to initial and maintain the internal
  '''   psuedo-random number generator used in the study.
  ''' </summary>
  ''' <value>The default value is <c>5546</c></value>
  ''' <remarks>This is the "stream_seed" field of the
  '''   SOLLENIX documentation.
  '''   <br /></remarks>
  <EventAffiliatedValue()> _
  Public Property RandomSeed() As UInteger
    Get
      Return Me._randSeed
    End Get
    Set(ByVal value As UInteger)
      ' An equal seed returns before an UndoPack is built.
      If (value = Me._randSeed) Then Return

      Me.RandomSeed(New UndoPack("")) = value
    End Set
  End Property ' RandomSeed     
  Public WriteOnly Property RandomSeed(ByVal undos As IUndoPack) As UInteger
    Set(ByVal value As UInteger)
      ' The repeated test keeps a caller-supplied pack free of no-op entries.
      If (value = Me._randSeed) Then Return

      ' Every UInteger is a valid seed, so this only records the undoable change and raises its
      ' events.
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SOLLENIXInterface, UInteger)( _
          Me, NameOf(RandomSeed), Me._randSeed, value, ChangingRandomSeedEvent, _
          AfterChangingRandomSeedEvent, ChangedRandomSeedEvent, ChangeRandomSeedCanceledEvent, _
          Sub(s As String) MyBase.RaisePropertyChanged(s), RAND_SEED_PROP, _
          "Random seed change", _
          Common.Entities.UtilFuncs.BuildChangeDescription(NameOf(RandomSeed), Me, _
                                                           Me._randSeed, value), undos, Nothing, True)
    End Set
  End Property  ' RandomSeed   
  ''' <summary>
  '''   This routine is used to test if this object is ready to be used
  '''   for a solution process based on the current value of the
  '''   <see cref="RandomSeed" /> property.
  ''' </summary>
  ''' <param name="errLog">
  '''   If it is desired to append the results of this object's error
  '''   checking to an existing <see cref="Log" />, then that
  '''   <see cref="Log" /> should be passed to this parameter.  The <see
  '''   cref="Log" /> that is returned from this function will then be
  '''   that same <see cref="Log" /> instance.  If this parameter is
  '''   <c>Nothing</c> (or not specified), then a new <see cref="Log" />
  '''   instance will be created and returned.
  ''' </param>
  ''' <returns>
  '''   <list type="bullet">
  '''     <item>If no errors are detected, then an EMPTY <see cref="Log" />
  '''       is returned.</item>
  '''
  '''     <item>If errors preventing solution are detected, then a
  '''       <see cref="Log" /> containing an entry for each detected error
  '''       in the <see cref="Log.Entries" /> collection will be returned.
  '''       </item>
  '''   </list>
  '''
  '''   In either case, the <see cref="Log" /> can be used to determine what
  '''   specifically is wrong with this object for solution purposes.
  ''' </returns>
  ''' <remarks>
  '''   This routine checks only things that are specific to the type of
  '''   solver and/or model used in a solution process.
  ''' </remarks>
  Public Overridable Function CheckRandomSeed(Optional ByVal errLog As Log = Nothing) As Log
    ' Checking the stored seed never adds entries, because every UInteger is accepted.
    Return TestRandomSeed(RandomSeed, errLog)
  End Function  ' CheckRandomSeed
  ''' <summary>
  '''   Functional portion of the <see cref="CheckRandomSeed" />
  '''   function that does the actual work of testing the potential
  '''   <see cref="RandomSeed" /> value.
  ''' </summary>
  ''' <param name="potential"><see cref="RandomSeed" /></param>
  ''' <param name="errLog"><see cref="CheckRandomSeed" /></param>
  ''' <returns><see cref="CheckRandomSeed" /></returns>
  ''' <seealso cref="CheckRandomSeed">CheckRandomSeed</seealso>
  Public Overridable Function TestRandomSeed( _
      ByVal potential As UInteger, Optional ByVal errLog As Log = Nothing) As Log
    ' Every UInteger, zero included, is accepted as a seed. Only the validated log comes back.
    Return Common.Logging.UtilFuncs.ValidateLog(errLog)
  End Function  ' CheckRandomSeed

#End Region  ' RandomSeed

#Region "HistoryLength Property"

  ''' <summary>
  '''   This is the length of the history that SOLLENIX will use by default in its 
  '''   of its convergence algorithm.
  ''' </summary>
  ''' <value>
  '''   <para>
  '''     The default value is <c>1000</c>
  '''   </para><para>
  '''     This is the "historyLimit" field of the SOLLENIX documentation.
  '''   </para>
  ''' </value>
  <EventAffiliatedValue()> _
  Public Property HistoryLength() As Integer
    Get
      Return Me._histLen
    End Get
    Set(ByVal value As Integer)
      ' HistoryLength is a signed Integer, unlike the other counts here. The setter itself accepts
      ' negative values and performs no range test.
      If (value = Me._histLen) Then Return

      Me.HistoryLength(New UndoPack("")) = value
    End Set
  End Property ' HistoryLength     
  Public WriteOnly Property HistoryLength(ByVal undos As IUndoPack) As Integer
    Set(ByVal value As Integer)
      ' The repeated test covers callers that pass their own undo pack to this overload.
      If (value = Me._histLen) Then Return

      ' Apart from the Integer type argument, this follows the same undo call as the UInteger
      ' properties. The old value is read from _histLen before the call.
      MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SOLLENIXInterface, Integer)( _
          Me, NameOf(HistoryLength), Me._histLen, value, ChangingHistoryLengthEvent, _
          AfterChangingHistoryLengthEvent, ChangedHistoryLengthEvent, _
          ChangeHistoryLengthCanceledEvent, _
          Sub(s As String) MyBase.RaisePropertyChanged(s), HIST_LEN_PROP, _
          "History length change", _
          Common.Entities.UtilFuncs.BuildChangeDescription(NameOf(HistoryLength), Me, _
                                                           Me._histLen, value), undos, Nothing, True)
    End Set
  End Property  ' HistoryLength     
  ''' <summary>
  '''   This routine is used to test if this object is ready to be used
  '''   for a solution process based on the current value of the
  '''   <see cref="HistoryLength" /> property.
  ''' </summary>
  ''' <param name="errLog">
  '''   If it is desired to append the results of this object's error
  '''   checking to an existing <see cref="Log" />, then that
  '''   <see cref="Log" /> should be passed to this parameter.  The <see
  '''   cref="Log" /> that is returned from this function will then be
  '''   that same <see cref="Log" /> instance.  If this parameter is
  '''   <c>Nothing</c> (or not specified), then a new <see cref="Log" />
  '''   instance will be created and returned.
  ''' </param>
  ''' <returns>
  '''   <list type="bullet">
  '''     <item>If no errors are detected, then an EMPTY <see cref="Log" />
  '''       is returned.</item>
  ''' 
  '''     <item>If errors preventing solution are detected, then a
  '''       <see cref="Log" /> containing an entry for each detected error
  '''       in the <see cref="Log.Entries" /> collection will be returned.
  '''       </item>
  '''   </list>
  ''' 
  '''   In either case, the <see cref="Log" /> can be used to determine what
  '''   specifically is wrong with this object for solution purposes.
  ''' </returns>
  ''' <remarks>
  '''   This routine checks only things that are specific to the type of
  '''   solver and/or model used in a solution process.
  ''' </remarks>
  Public Overridable Function CheckHistoryLength( _
     Optional ByVal errLog As Log = Nothing) As Log
    ' The stored length is tested through TestHistoryLength, so whatever range rule applies to
    ' this signed value lives there.
    Return TestHistoryLength(HistoryLength, errLog)
  End Function  ' CheckHistoryLength

#End Region  ' HistoryLength

#End Region  ' SOLLENIX Execution Setting Testing Functions

#End Region  ' General Setting Testing Functions

End Class  ' SOLLENIXInterface

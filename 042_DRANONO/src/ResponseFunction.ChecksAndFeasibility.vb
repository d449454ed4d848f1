Imports DateRangeEntry = System.Collections.Generic.KeyValuePair(Of DRANONO.DateRange, DRANONO.ResponseData)
Imports DoubleDateRangeEntry = System.Collections.Generic.KeyValuePair(Of DRANONO.DateRange, Double)
Imports Common.Logging
Imports Common.Entities
Imports Common.Undoing
Imports Common.Util
Imports Common.Events
Imports Common.Serialization
Imports Common.Exceptions
Imports System.Reflection

''' <summary>
''' Abstract base class for objects that represent response-specific processing and characteristics.
''' </summary>
''' <remarks></remarks>
Partial Public MustInherit Class ResponseFunction
    Inherits Entity

#Region " Relativity Checking "

    ''' <summary>
    ''' For every time range/single-value response data, tests to ensure its relative importance is defined and non-negative.
    ''' </summary>
    ''' <param name="errLog">An optional <see cref="Log" /> to which to report problems.</param>
    ''' <returns>A <see cref="Log" /> containing a summary of all the important problems detected. If this method
    ''' completed without any significant problems, this log will be empty. If the <paramref name="errLog" /> parameter
    ''' is provided, then the returned <see cref="Log" /> is just a reference to that one. </returns>
    Public Overridable Function CheckAllRelativeImportances(Optional ByVal errLog As Log = Nothing) As Log

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        If Me.IsSelected Then
            ' Cumulative responses
            Dim allCumDRMap As New DateRangeMap(Of Double)(Math.Max(_cumRespData.Count, _periodRespData.Count), True)
            ' The importances are copied into one DateRangeMap sized for the larger of the two
            ' collections, so the same map serves the period pass after Clear.
            For Each cumEntry As DateRangeEntry In _cumRespData
                allCumDRMap.Add(cumEntry.Key, cumEntry.Value.RelativeImportance)
            Next cumEntry
            For Each dre As DoubleDateRangeEntry In allCumDRMap
                ' The context ends in a space because CheckRelativeImportance appends "in date
                ' range ..." straight after it.
                CheckRelativeImportance(dre.Value, dre.Key, "for cumulative response ", errLog)
            Next dre

            ' Period responses
            allCumDRMap.Clear()
            For Each cumEntry As DateRangeEntry In _periodRespData
                allCumDRMap.Add(cumEntry.Key, cumEntry.Value.RelativeImportance)
            Next cumEntry
            For Each dre As DoubleDateRangeEntry In allCumDRMap
                CheckRelativeImportance(dre.Value, dre.Key, "for period response ", errLog)
            Next dre

            ' Single value
            If _singValRespData IsNot Nothing Then
                ' The single value data may be Nothing. CheckHasResponses reports that case,
                ' not this method.
                CheckRelativeImportance(_singValRespData, "for single value", errLog)
            End If
        End If

        Return errLog
    End Function

    ''' <summary>
    ''' For every time range/single-value response data, tests to ensure its relative importance is defined and non-negative.
    ''' </summary>
    ''' <param name="rd">The <see cref="ResponseData" /> to be checked.</param>
    ''' <param name="dr">(optional) The <see cref="DateRange" /> for which the relative importance is being checked.</param>
    ''' <param name="context">(optional) A <see cref="String" /> describing the context of this check, e.g., <c>"for 
    ''' per-period response"</c> or <c>"for single-value"</c> 
    ''' </param>
    ''' <param name="errLog">An optional <see cref="Log" /> to which to report problems.</param>
    ''' <returns>A <see cref="Log" /> containing a summary of all the important problems detected. If this method
    ''' completed without any significant problems, this log will be empty. If the <paramref name="errLog" /> parameter
    ''' is provided, then the returned <see cref="Log" /> is just a reference to that one. </returns>
    Public Overridable Function CheckRelativeImportance(ByVal rd As ResponseData, _
                                                        Optional ByVal dr As DateRange = Nothing, _
                                                        Optional ByVal context As String = "", _
                                                        Optional ByVal errLog As Log = Nothing) As Log
        ' rd must not be Nothing, since its RelativeImportance is read directly.
        Return CheckRelativeImportance(rd.RelativeImportance, dr, context, errLog)
    End Function

    ''' <summary>
    ''' For every time range/single-value response data, tests to ensure its relative importance is defined and non-negative.
    ''' </summary>
    ''' <param name="relImp">The <c>Double</c> value for the relative importance.</param>
    ''' <param name="dr">(optional) The <see cref="DateRange" /> for which the relative importance is being checked.</param>
    ''' <param name="context">(optional) A <see cref="String" /> describing the context of this check, e.g., <c>"for 
    ''' per-period response"</c> or <c>"for single-value"</c> 
    ''' </param>
    ''' <param name="errLog">An optional <see cref="Log" /> to which to report problems.</param>
    ''' <returns>A <see cref="Log" /> containing a summary of all the important problems detected. If this method
    ''' completed without any significant problems, this log will be empty. If the <paramref name="errLog" /> parameter
    ''' is provided, then the returned <see cref="Log" /> is just a reference to that one. </returns>
    Public Overridable Function CheckRelativeImportance(ByVal relImp As Double, _
                                                        Optional ByVal dr As DateRange = Nothing, _
                                                        Optional ByVal context As String = "", _
                                                        Optional ByVal errLog As Log = Nothing) As Log

        If dr IsNot Nothing Then
            ' The text is appended with no separator, so callers supply a context that ends in
            ' a space. Without a date range the context is left as given.
            context &= "in date range " & dr.ToString(_dtDisplayFormat)
        End If
        Return TestRelativeImportance(relImp, context, errLog)
    End Function

    ''' <summary>
    ''' For every time range/single-value response data, tests to ensure its relative importance is defined and non-negative.
    ''' </summary>
    ''' <param name="rd">The <see cref="ResponseData" /> to be checked.</param>
    ''' <param name="context">A <see cref="String" /> describing the context of this check, e.g., "for 
    ''' per-period response" or "for single-value".</param>
    ''' <param name="errLog">An optional <see cref="Log" /> to which to report problems.</param>
    ''' <returns>A <see cref="Log" /> containing a summary of all the important problems detected. If this method
    ''' completed without any significant problems, this log will be empty. If the <paramref name="errLog" /> parameter
    ''' is provided, then the returned <see cref="Log" /> is just a reference to that one. </returns>
    Public Overridable Function CheckRelativeImportance(ByVal rd As ResponseData, _
                                                        ByVal context As String, _
                                                        Optional ByVal errLog As Log = Nothing) As Log
        Return TestRelativeImportance(rd.RelativeImportance, context, errLog)
    End Function

    ''' <summary>
    ''' Determines whether or not the given relative importance value meets a criterion of goodness and, if not, logs
    ''' an error.
    ''' </summary>
    ''' <param name="potential">The <c>Double</c> value to be tested.</param>
    ''' <param name="context">A <see cref="String" /> describing the context of this check, e.g., "for 
    ''' per-period response" or "for single-value".</param>
    ''' <param name="errLog">An optional <see cref="Log" /> to which to report problems.</param>
    ''' <returns>A <see cref="Log" /> containing a summary of all the important problems detected. If this method
    ''' completed without any significant problems, this log will be empty. If the <paramref name="errLog" /> parameter
    ''' is provided, then the returned <see cref="Log" /> is just a reference to that one. </returns>
    ''' <remarks>This method is called by the <see cref="CheckRelativeImportance" /> functions to perform the 
    ''' actual criterion test. Most derived classes should not override this function but <see cref="CheckRelativeImportance" />
    ''' or <see cref="CheckAllRelativeImportances" /> depending on what needs to be done in the derived classes. </remarks>
    Public Overridable Function TestRelativeImportance(ByVal potential As Double, _
                                                       ByVal context As String, _
                                                       Optional ByVal errLog As Log = Nothing) As Log

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' A negative importance logs entry 0 and a zero importance logs entry 1, and the two
        ' tests exclude each other. A NaN importance fails both comparisons and logs nothing.
        ' Owner must be set here, because its description is read without a fallback.
        If potential < 0 Then
            LOGENTMGR.AddEntryIf(ERRS.REL_IMP_LT_0, errLog, Me, TMODriver.LogEntryRegistry, _
                                 GetTypeAndIDString(), Owner.GetTypeAndIDString(), context)
        End If
        If potential = 0 Then
            LOGENTMGR.AddEntryIf(ERRS.REL_IMP_EQ_0, errLog, Me, TMODriver.LogEntryRegistry, _
                                 GetTypeAndIDString(), Owner.GetTypeAndIDString(), context)
        End If

        Return errLog
    End Function

#End Region ' Relativity Checking

#Region " Limit Checking "

    ''' <summary>
    ''' For every time range/single-value limit, checks if it is set and satisfies minimal sanity criteria.
    ''' </summary>
    ''' <param name="errLog">An optional <see cref="Log" /> to which to report problems.</param>
    ''' <returns>A <see cref="Log" /> containing a summary of all the important problems detected. If this method
    ''' completed without any significant problems, this log will be empty. If the <paramref name="errLog" /> parameter
    ''' is provided, then the returned <see cref="Log" /> is just a reference to that one. </returns>
    Public Overridable Function CheckAllLimits(Optional ByVal errLog As Log = Nothing) As Log

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Respond as appropriate if we're not selected
        If Not IsSelected Then Return errLog
        Debug.Assert(IsSelected)

        ' Cumulative responses
        For Each cumEntry As DateRangeEntry In _cumRespData
            CheckLimit(cumEntry.Value, cumEntry.Key, errLog)
        Next cumEntry

        ' Period responses
        For Each periodEntry As DateRangeEntry In _periodRespData
            CheckLimit(periodEntry.Value, periodEntry.Key, errLog)
        Next periodEntry

        ' Single value
        If _singValRespData IsNot Nothing Then
            CheckLimit(_singValRespData, "for single value", errLog)
        End If

        Return errLog
    End Function

    ''' <summary>
    ''' Checks the given <see cref="ResponseData" /> to ensure its limit is set and satisfies minimal sanity criteria.
    ''' </summary>
    ''' <param name="rd">A <see cref="ResponseData" /> to be checked.</param>
    ''' <param name="dr">(optional) A <see cref="DateRange" /> in which the given <see cref="ResponseData" /> is applicable.</param>
    ''' <param name="errLog">An optional <see cref="Log" /> to which to report problems.</param>
    ''' <returns>A <see cref="Log" /> containing a summary of all the important problems detected. If this method
    ''' completed without any significant problems, this log will be empty. If the <paramref name="errLog" /> parameter
    ''' is provided, then the returned <see cref="Log" /> is just a reference to that one. </returns>
    Public Overridable Function CheckLimit(ByVal rd As ResponseData, _
                                           Optional ByVal dr As DateRange = Nothing, _
                                           Optional ByVal errLog As Log = Nothing) As Log

        Dim context As String = String.Empty
        If dr IsNot Nothing Then
            ' Unlike CheckRelativeImportance, no kind prefix is added. The context is just the
            ' date range, or empty when none is given.
            context = "in date range " & dr.ToString(_dtDisplayFormat)
        End If

        Return TestLimit(rd.Limit, context, errLog)
    End Function

    ''' <summary>
    ''' Checks the given <see cref="ResponseData" /> to ensure its limit is set and satisfies minimal sanity criteria.
    ''' </summary>
    ''' <param name="rd">A <see cref="ResponseData" /> to be checked.</param>
    ''' <param name="context">A <see cref="String" /> describing the context of this check, e.g., "for 
    ''' per-period response" or "for single-value".</param>
    ''' <param name="errLog">An optional <see cref="Log" /> to which to report problems.</param>
    ''' <returns>A <see cref="Log" /> containing a summary of all the important problems detected. If this method
    ''' completed without any significant problems, this log will be empty. If the <paramref name="errLog" /> parameter
    ''' is provided, then the returned <see cref="Log" /> is just a reference to that one. </returns>
    Public Overridable Function CheckLimit(ByVal rd As ResponseData, _
                                           ByVal context As String, _
                                           Optional ByVal errLog As Log = Nothing) As Log

        Return TestLimit(rd.Limit, context, errLog)
    End Function

    ''' <summary>
    ''' Determines whether or not the given response limit meets a criterion of goodness and, if not, logs
    ''' an error.
    ''' </summary>
    ''' <param name="potential">The <c>Double</c> value to be tested.</param>
    ''' <param name="context">A <see cref="String" /> describing the context of this check, e.g., "for 
    ''' per-period response" or "for single-value".</param>
    ''' <param name="errLog">An optional <see cref="Log" /> to which to report problems.</param>
    ''' <returns>A <see cref="Log" /> containing a summary of all the important problems detected. If this method
    ''' completed without any significant problems, this log will be empty. If the <paramref name="errLog" /> parameter
    ''' is provided, then the returned <see cref="Log" /> is just a reference to that one. </returns>
    ''' <remarks>This method is called by the <see cref="CheckLimit" /> functions to perform the 
    ''' actual criterion test. Most derived classes should not override this function but <see cref="CheckLimit" />
    ''' or <see cref="CheckAllLimits" /> depending on what needs to be done in the derived classes. </remarks>
    Public Overridable Function TestLimit(ByVal potential As Double, _
                                          ByVal context As String, _
                                          Optional ByVal errLog As Log = Nothing) As Log

        ' The base class accepts every limit, and derived classes add criteria by overriding
        ' this.
        Return Common.Logging.UtilFuncs.ValidateLog(errLog)
    End Function

#End Region  ' Limit Checking

#Region " Objective Checking "

    ''' <summary>
    ''' For every time range/single-value objective, checks if it is set and satisfies minimal sanity criteria.
    ''' </summary>
    ''' <param name="errLog">An optional <see cref="Log" /> to which to report problems.</param>
    ''' <returns>A <see cref="Log" /> containing a summary of all the important problems detected. If this method
    ''' completed without any significant problems, this log will be empty. If the <paramref name="errLog" /> parameter
    ''' is provided, then the returned <see cref="Log" /> is just a reference to that one. </returns>
    Public Overridable Function CheckAllObjectives(Optional ByVal errLog As Log = Nothing) As Log

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Respond as appropriate if we're not selected
        If Not IsSelected Then Return errLog
        Debug.Assert(IsSelected)

        ' Cumulative responses
        For Each cumEntry As DateRangeEntry In _cumRespData
            CheckObjective(cumEntry.Value, cumEntry.Key, errLog)
        Next cumEntry

        ' Period responses
        For Each periodEntry As DateRangeEntry In _periodRespData
            CheckObjective(periodEntry.Value, periodEntry.Key, errLog)
        Next periodEntry

        ' Single value
        If _singValRespData IsNot Nothing Then
            CheckObjective(_singValRespData, "for single value", errLog)
        End If

        Return errLog
    End Function

    ''' <summary>
    ''' Checks the given <see cref="ResponseData" /> to ensure its objective is set and satisfies minimal sanity criteria.
    ''' </summary>
    ''' <param name="rd">A <see cref="ResponseData" /> to be checked.</param>
    ''' <param name="dr">(optional) A <see cref="DateRange" /> in which the given <see cref="ResponseData" /> is applicable.</param>
    ''' <param name="errLog">An optional <see cref="Log" /> to which to report problems.</param>
    ''' <returns>A <see cref="Log" /> containing a summary of all the important problems detected. If this method
    ''' completed without any significant problems, this log will be empty. If the <paramref name="errLog" /> parameter
    ''' is provided, then the returned <see cref="Log" /> is just a reference to that one. </returns>
    Public Overridable Function CheckObjective(ByVal rd As ResponseData, _
                                               Optional ByVal dr As DateRange = Nothing, _
                                               Optional ByVal errLog As Log = Nothing) As Log
        Dim context As String = String.Empty
        If dr IsNot Nothing Then
            context = "in date range " & dr.ToString(_dtDisplayFormat)
        End If

        Return TestObjective(rd.Objective, context, errLog)
    End Function

    ''' <summary>
    ''' Checks the given <see cref="ResponseData" /> to ensure its objective is set and satisfies minimal sanity criteria.
    ''' </summary>
    ''' <param name="rd">A <see cref="ResponseData" /> to be checked.</param>
    ''' <param name="context">A <see cref="String" /> describing the context of this check, e.g., "for 
    ''' per-period response" or "for single-value".</param>
    ''' <param name="errLog">An optional <see cref="Log" /> to which to report problems.</param>
    ''' <returns>A <see cref="Log" /> containing a summary of all the important problems detected. If this method
    ''' completed without any significant problems, this log will be empty. If the <paramref name="errLog" /> parameter
    ''' is provided, then the returned <see cref="Log" /> is just a reference to that one. </returns>
    Public Overridable Function CheckObjective(ByVal rd As ResponseData, _
                                               ByVal context As String, _
                                               Optional ByVal errLog As Log = Nothing) As Log

        Return TestObjective(rd.Objective, context, errLog)
    End Function

    ''' <summary>
    ''' Determines whether or not the given response objective meets a criterion of goodness and, if not, logs
    ''' an error.
    ''' </summary>
    ''' <param name="potential">The <c>Double</c> value to be tested.</param>
    ''' <param name="context">A <see cref="String" /> describing the context of this check, e.g., "for 
    ''' per-period response" or "for single-value".</param>
    ''' <param name="errLog">An optional <see cref="Log" /> to which to report problems.</param>
    ''' <returns>A <see cref="Log" /> containing a summary of all the important problems detected. If this method
    ''' completed without any significant problems, this log will be empty. If the <paramref name="errLog" /> parameter
    ''' is provided, then the returned <see cref="Log" /> is just a reference to that one. </returns>
    ''' <remarks>This method is called by the <see cref="CheckObjective" /> functions to perform the 
    ''' actual criterion test. Most derived classes should not override this function but <see cref="CheckObjective" />
    ''' or <see cref="CheckAllObjectives" /> depending on what needs to be done in the derived classes. </remarks>
    Public Overridable Function TestObjective(ByVal potential As Double, _
                                              ByVal context As String, _
                                              Optional ByVal errLog As Log = Nothing) As Log
        ' The base class accepts every objective, and derived classes add criteria by
        ' overriding this.
        Return Common.Logging.UtilFuncs.ValidateLog(errLog)
    End Function

#End Region  ' Objective Checking

#Region " Improvement Type Checking "

    ''' <summary>
    ''' Gets or sets the <see cref="TMO.ImprovementType" /> indicating the type of improvement being sought for 
    ''' this response.
    ''' </summary>
    ''' <value>The improvement type of this response function.</value>
    ''' <remarks>Changes to this property may be undone.</remarks>
    Public Property ImprovementType() As ImprovementType
        Get
            Return _improvementType
        End Get
        Set(ByVal impType As ImprovementType)
            ' Assigning the current value returns before any UndoPack is built, so it produces
            ' no undo step and no change events.
            If impType = _improvementType Then Return
            ' The owner may be Nothing here, so a placeholder goes into the undo description.
            Dim ownerDesc As String = If(myOwner Is Nothing, "<unknown>", myOwner.GetTypeAndIDString())
            Dim undos As New UndoPack("Change of improvement type for " & GetTypeAndIDString() & " of " & _
                                      ownerDesc & " from " & Common.Util.UtilFuncs.GetEnumDisplayValue(Of ImprovementType)(_improvementType, "Name") & _
                                      " to " & Common.Util.UtilFuncs.GetEnumDisplayValue(Of ImprovementType)(impType, "Name"))
            ' This routes through the indexed overload, so a caller that already holds an
            ' IUndoPack can batch this change with others.
            Me.ImprovementType(undos) = impType
        End Set
    End Property

    Public WriteOnly Property ImprovementType(ByVal undos As IUndoPack) As ImprovementType
        Set(ByVal impType As ImprovementType)
            ' This setter never writes the field directly. It hands the field to the undo
            ' manager together with the backing delegates of the four events and
            ' IMP_TYPE_PROP.
            MyBase.UndoManager.ExecuteUndoablePropertyChange(Of ResponseFunction, ImprovementType)( _
                        Me, "ImprovementType", _improvementType, impType, ChangingImprovementTypeEvent, _
                        AfterChangingImprovementTypeEvent, ChangedImprovementTypeEvent, ChangeImprovementTypeCanceledEvent, _
                        Sub(s) MyBase.RaisePropertyChanged(s), IMP_TYPE_PROP, "Improvement type change", String.Empty, undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' Checks this object to ensure its improvement type (its <see cref="TMO.ImprovementType" />) is set and valid.
    ''' </summary>
    ''' <param name="errLog">An optional <see cref="Log" /> to which to report problems.</param>
    ''' <returns>A <see cref="Log" /> containing a summary of all the important problems detected. If this method
    ''' completed without any significant problems, this log will be empty. If the <paramref name="errLog" /> parameter
    ''' is provided, then the returned <see cref="Log" /> is just a reference to that one. </returns>
    Public Overridable Function CheckImprovementType(Optional ByVal errLog As Log = Nothing) As Log
        Dim impType As ImprovementType = _improvementType
        Return TestImprovementType(impType, errLog)
    End Function

    ''' <summary>
    ''' Determines whether or not the given improvement type meets a criterion of goodness and, if not, logs
    ''' an error.
    ''' </summary>
    ''' <param name="potential">The <see cref="ImprovementType" /> value to be tested.</param>
    ''' <param name="errLog">An optional <see cref="Log" /> to which to report problems.</param>
    ''' <returns>A <see cref="Log" /> containing a summary of all the important problems detected. If this method
    ''' completed without any significant problems, this log will be empty. If the <paramref name="errLog" /> parameter
    ''' is provided, then the returned <see cref="Log" /> is just a reference to that one. </returns>
    ''' <remarks>This method is called by the <see cref="CheckImprovementType" /> function to perform the 
    ''' actual criterion test. Derived classes must override this function to enforce their own criteria of goodness.</remarks>
    Public Overridable Function TestImprovementType(ByVal potential As ImprovementType, _
                                                    Optional ByVal errLog As Log = Nothing) As Log
        ' The base class accepts every improvement type, so a derived class that does not
        ' override this reports nothing.
        Return Common.Logging.UtilFuncs.ValidateLog(errLog)
    End Function

#End Region ' Improvement Type Checking

#Region " Response Data Checking "

    ''' <summary>
    ''' Checks whether or not necessary conditions for response data are satisfied.
    ''' </summary>
    ''' <param name="errLog">An optional <see cref="Log" /> to which to report problems.</param>
    ''' <returns>A <see cref="Log" /> containing a summary of all the important problems detected. If this method
    ''' completed without any significant problems, this log will be empty. If the <paramref name="errLog" /> parameter
    ''' is provided, then the returned <see cref="Log" /> is just a reference to that one. </returns>
    Public Overridable Function CheckHasResponses(Optional ByVal errLog As Log = Nothing) As Log

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Respond as appropriate if we're not selected
        If Not IsSelected Then Return errLog
        Debug.Assert(IsSelected)

        ' Verify the necessary conditions for the responses data
        If Not (_useCumulativeResponses OrElse _usePeriodResponses OrElse _useSingleValueResponse) Then
            ' Entry 2 means none of the three response kinds is enabled.
            LOGENTMGR.AddEntryIf(ERRS.NO_RESPS, errLog, _
                                 Me, TMODriver.LogEntryRegistry, _
                                 Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()), _
                                 Owner.GetTypeAndIDString())
        End If
        ' Entry 3 means single value use is enabled but no data is set. Empty period or
        ' cumulative maps are not caught here. They go to the continuity tests below.
        If _useSingleValueResponse AndAlso _singValRespData Is Nothing Then
            LOGENTMGR.AddEntryIf(ERRS.MISSING_ALL_RESP_DAT, errLog, _
                                 Me, TMODriver.LogEntryRegistry, _
                                 Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()), _
                                 Owner.GetTypeAndIDString(), _
                                 "single value")
        End If

        ' Continuity is tested only for enabled kinds, per-period before cumulative, and that
        ' order fixes the order of their log entries.
        If _usePeriodResponses Then
            TestResponseDataContinuity(_periodRespData, "per-period", errLog)
        End If
        If _useCumulativeResponses Then
            TestResponseDataContinuity(_cumRespData, "cumulative", errLog)
        End If

        Return errLog
    End Function

    ''' <summary>
    ''' Checks all response data to ensure they are set and satisfy minimal sanity criteria.
    ''' </summary>
    ''' <param name="errLog">An optional <see cref="Log" /> to which to report problems.</param>
    ''' <returns>A <see cref="Log" /> containing a summary of all the important problems detected. If this method
    ''' completed without any significant problems, this log will be empty. If the <paramref name="errLog" /> parameter
    ''' is provided, then the returned <see cref="Log" /> is just a reference to that one. </returns>
    Public Overridable Function CheckAllResponseData(Optional ByVal errLog As Log = Nothing) As Log

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Respond as appropriate if we're not selected
        If Not IsSelected Then Return errLog
        Debug.Assert(IsSelected)

        ' Verify each of the responses
        CheckHasResponses(errLog)
        ' All these checks write into the same errLog after CheckHasResponses, in this order,
        ' so entries come out grouped by check. Each check tests IsSelected again on its own.
        CheckAllLimits(errLog)
        CheckAllLimitStiffnesses(errLog)
        CheckAllObjectives(errLog)
        CheckAllValueBeyondObjectives(errLog)
        CheckAllRelativeImportances(errLog)
        CheckAllLimitObjectiveRelationships(errLog)
        CheckAllLimitObjectiveTypeRelationships(errLog)

        Return errLog
    End Function

#End Region ' Response Data Checking

#Region " Consignment Checking "

    ''' <summary>
    ''' This throws before anything is logged when no response kind is enabled and
    ''' AllowsResponseDataControl is False, because the user cannot correct such a function. It
    ''' throws even when the function is not selected.
    ''' </summary>
    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log

        '' Since the description of the problems for instances of this class tend to just be the
        '' lack of any response data, make sure that this description doesn't result from
        '' someone just setting the "Use X" flags to False for unsupported response data types
        If Not _useCumulativeResponses AndAlso Not _usePeriodResponses AndAlso _
           Not _useSingleValueResponse AndAlso Not AllowsResponseDataControl Then _
            Throw New ApplicationError(Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()) & _
                            " is not flagged to use any responses and does not allow user control to fix the problem.")

        ' The base usability checks run even for unselected functions. The checks after the
        ' selection test run only for selected ones.
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        '' First see if the base class considers this to be usable
        MyBase.VerifyUsability(errLog)

        '' If we're not selected, there is nothing more to check
        If Not IsSelected Then
            Return errLog
        End If
        Debug.Assert(IsSelected)

        '' Check units, improvement type, response data, and whether it's selected
        '' There's no need to check limits and objectives when the function is not selected,
        '' otherwise doing so only duplicates the error logging
        Call CheckUnits(errLog)
        ' Units, improvement type, response data and selection append to the same errLog in
        ' this order.
        Call CheckImprovementType(errLog)
        Call CheckAllResponseData(errLog)
        Call CheckIsSelected(errLog)

        Return errLog
    End Function

#End Region  ' Consignment Checking

#Region " Limit Objective Relationship Checking "

    ''' <summary>
    ''' Goes through all the response data to check that the limit and objective are offset from each other.
    ''' </summary>
    ''' <param name="errLog">An optional <see cref="Log" /> to which to report problems.</param>
    ''' <returns>A <see cref="Log" /> containing a summary of all the important problems detected. If this method
    ''' completed without any significant problems, this log will be empty. If the <paramref name="errLog" /> parameter
    ''' is provided, then the returned <see cref="Log" /> is just a reference to that one. </returns>
    Public Overridable Function CheckAllLimitObjectiveRelationships(Optional ByVal errLog As Log = Nothing) As Log

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Respond as appropriate if we're not selected
        If Not IsSelected Then Return errLog
        Debug.Assert(IsSelected)

        ' Check cumulative response data
        If UseCumulativeResponses Then
            For Each cumEntry As DateRangeEntry In _cumRespData
                CheckLimitObjectiveRelationship(cumEntry.Value, " for cumulative response ", _
                                                cumEntry.Key, errLog)
            Next cumEntry
        End If

        ' Check period response data
        If UsePeriodResponses Then
            For Each perEntry As DateRangeEntry In _periodRespData
                CheckLimitObjectiveRelationship(perEntry.Value, " for per-period response ", _
                                                perEntry.Key, errLog)
            Next perEntry
        End If

        ' Check single-value response data
        If UseSingleValueResponse AndAlso _singValRespData IsNot Nothing Then
            CheckLimitObjectiveRelationship(_singValRespData, "for the single value", errLog)
        End If

        '' Done with all checks
        Return errLog
    End Function

    ''' <summary>
    ''' Goes through all the given <see cref="ResponseData" /> to check that the limit and objective are offset from each other.
    ''' </summary>
    ''' <param name="rData">The <see cref="ResponseData">response data</see> to check.</param>
    ''' <param name="context">A <see cref="String" /> describing the context for this check</param>
    ''' <param name="errLog">An optional <see cref="Log" /> to which to report problems.</param>
    ''' <returns>A <see cref="Log" /> containing a summary of all the important problems detected. If this method
    ''' completed without any significant problems, this log will be empty. If the <paramref name="errLog" /> parameter
    ''' is provided, then the returned <see cref="Log" /> is just a reference to that one. </returns>
    Public Overridable Function CheckLimitObjectiveRelationship(ByVal rData As ResponseData, _
                                                                ByVal context As String, _
                                                                Optional ByVal errLog As Log = Nothing) As Log

        Common.Logging.UtilFuncs.ValidateLog(errLog)
        '' Need to check if we're selected or not
        '' If we're not selected, there is nothing to do
        If Not IsSelected Then
            Return errLog
        End If
        Debug.Assert(IsSelected)

        Dim ownerDesc As String = If(myOwner Is Nothing, "<unknown>", myOwner.GetTypeAndIDString())

        ' This is an exact Double comparison. Entry 4 is logged only when limit and objective
        ' are identical, and values that differ only by rounding pass.
        If rData.Limit = rData.Objective Then
            LOGENTMGR.AddEntryIf(ERRS.EQ_LIM_OBJ, errLog, _
                                 Me, TMODriver.LogEntryRegistry, GetTypeAndIDString(), ownerDesc, context)
        End If

        Return errLog
    End Function

    ''' <summary>
    ''' Goes through all the given <see cref="ResponseData" /> to check that the limit and objective are offset from each other.
    ''' </summary>
    ''' <param name="rData">The <see cref="ResponseData">response data</see> to check.</param>
    ''' <param name="context">A <see cref="String" /> describing the context for this check</param>
    ''' <param name="dr">The <see cref="DateRange" /> to make part of the context for this check</param>
    ''' <param name="errLog">An optional <see cref="Log" /> to which to report problems.</param>
    ''' <returns>A <see cref="Log" /> containing a summary of all the important problems detected. If this method
    ''' completed without any significant problems, this log will be empty. If the <paramref name="errLog" /> parameter
    ''' is provided, then the returned <see cref="Log" /> is just a reference to that one. </returns>
    Public Overridable Function CheckLimitObjectiveRelationship( _
            ByVal rData As ResponseData, ByVal context As String, _
            ByVal dr As DateRange, Optional ByVal errLog As Log = Nothing) As Log

        Common.Logging.UtilFuncs.ValidateLog(errLog)
        '' Need to check if we're selected or not
        '' If we're not selected, there is nothing to do
        If Not IsSelected Then
            Return errLog
        End If
        Debug.Assert(IsSelected)

        If dr IsNot Nothing Then
            ' The date range follows the caller's context with no separator, and the callers
            ' above pass contexts that end in a space.
            context &= "in date range " & dr.ToString(_dtDisplayFormat)
        End If

        Return CheckLimitObjectiveRelationship(rData, context, errLog)
    End Function

#End Region ' Limit Objective Relationship Checking

#Region " Limit Objective Type Relationship Checking "

    ''' <summary>
    ''' Goes through all the response data to check that the limit is offset from the objective appropriately
    ''' for the improvement type.
    ''' </summary>
    ''' <param name="errLog">An optional <see cref="Log" /> to which to report problems.</param>
    ''' <returns>A <see cref="Log" /> containing a summary of all the important problems detected. If this method
    ''' completed without any significant problems, this log will be empty. If the <paramref name="errLog" /> parameter
    ''' is provided, then the returned <see cref="Log" /> is just a reference to that one. </returns>
    Public Overridable Function CheckAllLimitObjectiveTypeRelationships(Optional ByVal errLog As Log = Nothing) As Log

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Respond as appropriate if we're not selected
        If Not IsSelected Then Return errLog
        Debug.Assert(IsSelected)

        ' Check cumulative response data
        If UseCumulativeResponses Then
            For Each cumEntry As DateRangeEntry In _cumRespData
                CheckLimitObjectiveTypeRelationship(cumEntry.Value, " for cumulative response ", _
                                                cumEntry.Key, errLog)
            Next cumEntry
        End If

        ' Check period response data
        If UsePeriodResponses Then
            For Each perEntry As DateRangeEntry In _periodRespData
                CheckLimitObjectiveTypeRelationship(perEntry.Value, " for per-period response ", _
                                                perEntry.Key, errLog)
            Next perEntry
        End If

        ' Check single-value response data
        If UseSingleValueResponse AndAlso _singValRespData IsNot Nothing Then
            CheckLimitObjectiveTypeRelationship(_singValRespData, " for the single value ", errLog)
        End If

        '' Done checking
        Return errLog
    End Function

    ''' <summary>
    ''' Goes through all the given <see cref="ResponseData" /> to check that the limit is offset from the objective appropriately
    ''' for the improvement type.
    ''' </summary>
    ''' <param name="rData">The <see cref="ResponseData">response data</see> to check.</param>
    ''' <param name="context">A <see cref="String" /> describing the context for this check</param>
    ''' <param name="errLog">An optional <see cref="Log" /> to which to report problems.</param>
    ''' <returns>A <see cref="Log" /> containing a summary of all the important problems detected. If this method
    ''' completed without any significant problems, this log will be empty. If the <paramref name="errLog" /> parameter
    ''' is provided, then the returned <see cref="Log" /> is just a reference to that one. </returns>
    Public Overridable Function CheckLimitObjectiveTypeRelationship(ByVal rData As ResponseData, _
                                                                    ByVal context As String, _
                                                                    Optional ByVal errLog As Log = Nothing) As Log

        Common.Logging.UtilFuncs.ValidateLog(errLog)
        '' Need to check if we're selected or not
        '' If we're not selected, there is nothing to do
        If Not IsSelected Then
            Return errLog
        End If
        Debug.Assert(IsSelected)

        '' Nothing to check for a seek value response
        If _improvementType = DRANONO.ImprovementType.SEEK_VALUE Then
            Return errLog
        End If

        Dim desType As ImprovementType = ApparentImprovementType(rData)

        Dim ownerDesc As String = If(myOwner Is Nothing, "<unknown>", myOwner.GetTypeAndIDString())

        ' ApparentImprovementType returns the stored type when limit equals objective, so
        ' equal values never log here. That case is reported only by
        ' CheckLimitObjectiveRelationship as entry 4. The "less" or "greater" text says where
        ' the limit sits relative to the objective.
        If _improvementType <> desType Then
            LOGENTMGR.AddEntryIf(ERRS.BAD_LIM_OBJ_ORDER, errLog, _
                                 Me, TMODriver.LogEntryRegistry, GetTypeAndIDString(), ownerDesc, _
                                 Common.Util.UtilFuncs.GetEnumDisplayValue(Of ImprovementType)(_improvementType, "Name"), _
                                 Common.Util.UtilFuncs.GetEnumDisplayValue(Of ImprovementType)(desType, "Name"), _
                                 context, _
                                 If(rData.Limit < rData.Objective, "less", "greater"))
        End If

        Return errLog
    End Function

    ''' <summary>
    ''' Goes through all the given <see cref="ResponseData" /> to check that the limit is offset from the objective appropriately
    ''' for the improvement type.
    ''' </summary>
    ''' <param name="rData">The <see cref="ResponseData">response data</see> to check.</param>
    ''' <param name="context">A <see cref="String" /> describing the context for this check</param>
    ''' <param name="dr">The <see cref="DateRange" /> to make part of the context for this check</param>
    ''' <param name="errLog">An optional <see cref="Log" /> to which to report problems.</param>
    ''' <returns>A <see cref="Log" /> containing a summary of all the important problems detected. If this method
    ''' completed without any significant problems, this log will be empty. If the <paramref name="errLog" /> parameter
    ''' is provided, then the returned <see cref="Log" /> is just a reference to that one. </returns>
    Public Overridable Function CheckLimitObjectiveTypeRelationship( _
            ByVal rData As ResponseData, ByVal context As String, _
            ByVal dr As DateRange, Optional ByVal errLog As Log = Nothing) As Log
        ' This overload does not test IsSelected itself; the overload it calls does.
        If dr IsNot Nothing Then
            context &= "in date range " & dr.ToString(_dtDisplayFormat)
        End If

        Return CheckLimitObjectiveTypeRelationship(rData, context, errLog)
    End Function

#End Region ' Limit Objective Type Relationship Checking

#Region " Feasibility and Violations "

    ''' <summary>
    ''' Determines if the given value is considered feasible by this response function. For this
    ''' base class, a value is feasible iff it is within the response function's 
    ''' <see cref="LowerLimit">feasibility interval</see>.
    ''' </summary>
    ''' <param name="value">The value to be checked.</param>
    ''' <param name="rData">The <see cref="ResponseData" /> of which <paramref name="value" /> is 
    ''' considered an instance.</param>
    ''' <param name="checkRelImp">(optional) If <c>false</c>, then value feasibility won't be 
    ''' checked from the standpoint of relative importance - i.e., feasibility is determined based 
    ''' only upon the overall dynamics of the response and the values within the 
    ''' <see cref="ResponseData.Limit" /> and <see cref="ResponseData.Objective" /> properties of 
    ''' <paramref name="rData" />. If <c>true</c> then values will be considered feasible if they have 
    ''' zero <see cref="ResponseData.RelativeImportance" /> even if their values would be feasible 
    ''' from a dynamics standpoint.</param>
    ''' <returns><c>True</c> if the given value is considered feasible from this response's standpoint,
    ''' <c>False</c> otherwise.</returns>
    Public Function IsFeasible(ByVal value As Double, ByVal rData As ResponseData, Optional ByVal checkRelImp As Boolean = True) As Boolean
        ' Zero importance counts as feasible only when checkRelImp is True. With False, the
        ' value is tested against the band like any other. Example: MAXIMIZE with limit 10
        ' accepts 10 up to Double.MaxValue, and SEEK_VALUE with limit 8 and objective 10
        ' accepts 8 through 12, both ends included.
        If checkRelImp AndAlso rData.RelativeImportance = 0 Then Return True
        Return value >= LowerLimit(rData) AndAlso value <= UpperLimit(rData)
    End Function

    ''' <summary>
    ''' Determines if the given value is considered super-optimal by this response function, i.e.,
    ''' if it is beyond the objective in the direction of improvement. Seek value responses never
    ''' consider a value super-optimal.
    ''' </summary>
    ''' <param name="value">The value to be checked.</param>
    ''' <param name="rData">The <see cref="ResponseData" /> of which <paramref name="value" /> is 
    ''' considered an instance.</param>
    ''' <returns><c>True</c> if <paramref name="value" /> is beyond the objective in the direction of
    ''' improvement, <c>False</c> otherwise.</returns>
    Public Function IsSuperOptimal(ByVal value As Double, ByVal rData As ResponseData) As Boolean
        If _improvementType = DRANONO.ImprovementType.SEEK_VALUE Then Return False
        ' SEEK_VALUE has already returned above, so anything other than MAXIMIZE here means
        ' MINIMIZE. A value equal to the objective is not super-optimal.
        Return If(_improvementType = DRANONO.ImprovementType.MAXIMIZE, value > rData.Objective, value < rData.Objective)
    End Function

    ''' <summary>
    ''' Determines if the given value satisfies the given <see cref="ResponseData" />'s hard limit 
    ''' <em>only</em> (if it is hard) - does not check for the sense of the improvement type! 
    ''' (This means that for non-hard limits, this function can actually declare values that violate
    ''' the limit value as satisfying the limit!)
    ''' </summary>
    ''' <param name="value">The value to be checked.</param>
    ''' <param name="rData">The <see cref="ResponseData" /> of which <paramref name="value" /> is 
    ''' considered an instance.</param>
    ''' <param name="checkRelImp">(optional) If <c>false</c>, then value feasibility won't be 
    ''' checked from the standpoint of relative importance.</param>
    ''' <returns><c>True</c> if the given value is considered to satisfy the limit of this response,
    ''' <c>False</c> otherwise.</returns>
    ''' <remarks>An alternative interpretation of the function name is to ask if the given value
    ''' satisfies the limit of the <paramref name="rData" />, i.e., if the value is on the correct
    ''' side of the limit.</remarks>
    Public Function SatisfiesHardLimit(ByVal value As Double, ByVal rData As ResponseData, Optional ByVal checkRelImp As Boolean = True) As Boolean
        ' Hardness is tested first, so a soft limit passes even when checkRelImp is False and
        ' the value lies outside the band.
        If Not rData.IsHard Then Return True
        If checkRelImp AndAlso rData.RelativeImportance = 0 Then Return True
        Return value >= LowerLimit(rData) AndAlso value <= UpperLimit(rData)
    End Function

    ''' <summary>
    ''' Determines if all the the response values in the given <see cref="Response" /> are within their 
    ''' feasibility domains (the feasibility interval in the case of this class.)
    ''' </summary>
    ''' <param name="resp">The response being checked for feasibility.</param>
    ''' <param name="checkRelImp">(optional) Setting to <c>False</c> causes this function to consider
    ''' limit violations only from the standpoint of the response dynamics, not from the standpoint
    ''' of relative importance, thus response values with zero relative importance are considered feasible
    ''' even if their values actually violate their limits.</param>
    ''' <returns><c>True</c> if all the values within <paramref name="resp" /> are considered to be 
    ''' feasible by their response data's standards, <c>False</c> otherwise. Since this function concerns
    ''' itself with feasibility, hard-soft status is ignored.</returns>
    Public Function IsFullyFeasible(ByVal resp As Response, Optional ByVal checkRelImp As Boolean = True) As Boolean
        ' This delegates to AllResponseDataTest with IsFeasible, so hard and soft values are
        ' judged alike.
        Return AllResponseDataTest(resp, checkRelImp, AddressOf IsFeasible)
    End Function

    ''' <summary>
    ''' Determines if all hard response values in the given <see cref="Response" /> satisfy the
    ''' limits of their respective response data (as defined by <see cref="SatisfiesHardLimit" />.
    ''' </summary>
    ''' <param name="resp">The response being checked for violation of hard limits.</param>
    ''' <param name="checkRelImp">(optional) Setting to <c>False</c> causes this function to consider
    ''' limit violations only from the standpoint of the response dynamics, not from the standpoint
    ''' of relative importance, thus response values with zero relative importance are considered feasible
    ''' even if their values actually violate their limits.</param>
    ''' <returns><c>True</c> if all hard response values within <paramref name="resp" /> are considered to 
    ''' be feasible by their response data's standards, <c>False</c> otherwise. This function only considers
    ''' hard limits - soft-limited values will never be considered anything but true when testing from this
    ''' property.</returns> 
    Public Function SatisfiesAllHardLimits(ByVal resp As Response, Optional ByVal checkRelImp As Boolean = True) As Boolean
        ' This uses the same traversal with SatisfiesHardLimit, so soft values always pass.
        Return AllResponseDataTest(resp, checkRelImp, AddressOf SatisfiesHardLimit)
    End Function

    ''' <summary>
    ''' Gets the lower limit that determines the feasibility of the response floor for the 
    ''' given <see cref="ResponseData" />.
    ''' </summary>
    ''' <param name="rData">The <see cref="ResponseData" /> for which the response floor of interest.</param>
    ''' <returns>The lower response level that determines the response floor's domain with 
    ''' respect to the given response data.</returns>
    Public Function LowerLimit(ByVal rData As ResponseData) As Double
        ' Under MAXIMIZE the limit is the floor no matter which side of the objective it lies
        ' on. Only SEEK_VALUE consults ApparentImprovementType.
        If ImprovementType = DRANONO.ImprovementType.MAXIMIZE Then Return rData.Limit
        ' Double.MinValue is the most negative finite Double. It leaves the lower side open,
        ' so every value passes the lower test in IsFeasible and ViolationAmount.
        If ImprovementType = DRANONO.ImprovementType.MINIMIZE Then Return Double.MinValue
        '' Get our apparent type according to the supplied val
        If ApparentImprovementType(rData) = DRANONO.ImprovementType.MAXIMIZE Then
            Return rData.Limit
        End If
        ' For a seek value response whose limit lies above the objective, the lower bound is
        ' the limit reflected through the objective, 2C - X. Example: limit 12 and objective
        ' 10 give 8, so the feasible band is [8, 12]. If the limit equals the objective,
        ' ApparentImprovementType falls back to SEEK_VALUE and this line returns the objective
        ' itself, so the band shrinks to a single point.
        Return rData.Objective - (rData.Limit - rData.Objective)
    End Function

    ''' <summary>
    ''' Gets the upper limit that determines the feasibility of the response floor for the 
    ''' given <see cref="ResponseData" />.
    ''' </summary>
    ''' <param name="rData">The <see cref="ResponseData" /> for which the response floor of interest.</param>
    ''' <returns>The upper response level that determines the response floor's domain with 
    ''' respect to the given response data.</returns>
    Public Function UpperLimit(ByVal rData As ResponseData) As Double
        ' Double.MaxValue leaves the upper side open under MAXIMIZE, so every value passes the
        ' upper test.
        If ImprovementType = DRANONO.ImprovementType.MAXIMIZE Then Return Double.MaxValue
        If ImprovementType = DRANONO.ImprovementType.MINIMIZE Then Return rData.Limit
        '' Have to get our apparent improvement type for a SEEK_VALUE response
        If ApparentImprovementType(rData) = DRANONO.ImprovementType.MINIMIZE Then
            Return rData.Limit
        End If
        '' Here just have to manually do our reflection: X'=C-(X-C)=2C-X, X the limit, X' the other one
        Return rData.Objective - (rData.Limit - rData.Objective)
    End Function

    ''' <summary>
    ''' Gets the extent that the given response level val violates this response function
    ''' given the corresponding response data.
    ''' </summary>
    ''' <param name="val">The response level in question.</param>
    ''' <param name="rData">The <see cref="ResponseData" /> of which <paramref name="val" /> is considered
    ''' an instance.</param>
    ''' <returns>0 if feasible (zero relative importance or between the limit and reflection of the limit
    ''' through the objective, (limit of response floor)-<paramref name="val" /> if less than
    ''' the lower limit, <paramref name="val" />-(limit of response floor) if greater than the upper
    ''' limit, where the upper and lower limits depend on whether or not the improvement type is a
    ''' seek value type.</returns>
    Public Function ViolationAmount(ByVal val As Double, ByVal rData As ResponseData) As Double
        ' Unlike IsFeasible, this has no switch, and zero importance always yields 0. Example
        ' for SEEK_VALUE with limit 8 and objective 10: value 13 gives 13 - 12 = 1, value 7
        ' gives 8 - 7 = 1, and value 9 gives 0.
        If rData.RelativeImportance = 0 Then Return 0     ' Zero rel imp is always feasible
        If val < LowerLimit(rData) Then
            Return LowerLimit(rData) - val
        End If
        If val > UpperLimit(rData) Then
            Return val - UpperLimit(rData)
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Gets the acceptable range of the response level corresponding to the given 
    ''' <see cref="ResponseData" />.
    ''' </summary>
    ''' <param name="rData">The <see cref="ResponseData" /> of which the returned value is considered
    ''' an instance.</param>
    ''' <returns>A <see cref="Double" /> that gives what is considered the acceptable range of the response
    ''' level in the <paramref name="rData" />.</returns>
    ''' <remarks>This in no way reflects the hard/soft nature of the response level - for SEEK_VALUE
    ''' responses this looks at the difference between the limit and objective and returns twice this 
    ''' difference, since the actual feasibility interval is reflect through the limit. For all other 
    ''' improvement types, the return value is just the difference between the limit and objective.
    ''' ImprovementType should affect this only insofar as the possibility of ResponseFunctions which have
    ''' the same value for both Limit and Objective (which is idiotic for all but seek value responses).</remarks>
    Public ReadOnly Property DesiredRange(ByVal rData As ResponseData) As Double
        Get
            ' Abs makes the order of limit and objective irrelevant. Example: limit 8 and
            ' objective 10 give 2, or 4 under SEEK_VALUE, which matches the band [8, 12].
            Dim val As Double = Math.Abs(rData.Limit - rData.Objective)
            Return If(Me.ImprovementType = DRANONO.ImprovementType.SEEK_VALUE, 2 * val, val)
        End Get
    End Property

    ''' <summary>
    ''' Gets the improvement direction, effective <em>right now</em>, that is represented by this
    ''' response function's improvement type.
    ''' </summary>
    ''' <param name="val">The current value of the response.</param>
    ''' <param name="rData">The <see cref="ResponseData" /> to which this function pertains.</param>
    ''' <returns>The <see cref="ImprovementType.MAXIMIZE" /> or <see cref="ImprovementType.MINIMIZE" />
    ''' improvement type as appropriate for the current response relative to the objective of
    ''' <paramref name="rData" />.</returns>
    Public Function ImprovementDirection(ByVal val As Double, ByVal rData As ResponseData) As ImprovementType
        ' MAXIMIZE and MINIMIZE ignore val. For SEEK_VALUE the direction points back toward
        ' the objective. Exactly on the objective, SEEK_VALUE itself is returned, and callers
        ' such as DegreeOfSatisfaction must handle that third case.
        If Not Me.ImprovementType = DRANONO.ImprovementType.SEEK_VALUE Then Return Me.ImprovementType
        '' We're a SEEK_VALUE response function if we make it here
        If val > rData.Objective Then Return DRANONO.ImprovementType.MINIMIZE
        If val < rData.Objective Then Return DRANONO.ImprovementType.MAXIMIZE
        '' Return this as any - both are valid from this point
        Return DRANONO.ImprovementType.SEEK_VALUE
    End Function

    ''' <summary>
    ''' Gets the desired improvement of the given response value given this response function's
    ''' improvement type.
    ''' </summary>
    ''' <param name="val">The value in question.</param>
    ''' <param name="rData">The <see cref="ResponseData" /> to which this function pertains.</param>
    ''' <returns>For an improvement type of:
    ''' <list type="bullet">
    ''' <item><term><see cref="ImprovementType.MAXIMIZE" /></term>
    ''' <description><c>Max(ObjectiveResponse-<paramref name="val" />, 0)</c></description></item>
    ''' <item><term><see cref="ImprovementType.MINIMIZE" /></term>
    ''' <description><c>Min(ObjectiveResponse-<paramref name="val" />, 0)</c></description></item>
    ''' <item><term><see cref="ImprovementType.SEEK_VALUE" /></term>
    ''' <description><c>(ObjectiveResponse-<paramref name="val" />)</c></description></item>
    ''' </list></returns>
    ''' <remarks>This function gives the change in response value required to reach a response
    ''' level of the objective.</remarks>
    Public Function DesiredImprovement(ByVal val As Double, ByVal rData As ResponseData) As Double
        ' The result is the signed step to the objective, clamped so it never points against
        ' the improvement direction. MAXIMIZE with objective 20: value 15 gives 5 and value 25
        ' gives 0. MINIMIZE with objective 10: value 14 gives -4 and value 6 gives 0.
        ' SEEK_VALUE keeps the sign either way.
        If Me.ImprovementType = DRANONO.ImprovementType.MAXIMIZE Then Return Math.Max(rData.Objective - val, 0)
        If Me.ImprovementType = DRANONO.ImprovementType.MINIMIZE Then Return Math.Min(rData.Objective - val, 0)
        Return rData.Objective - val
    End Function

    ''' <summary>
    ''' Gets the pair of values that represent the range of response space in which this
    ''' response function will eventually be deemed feasible.
    ''' </summary>
    ''' <param name="val">The response value in question.</param>
    ''' <param name="rData">The <see cref="ResponseData" /> to which this function pertains.</param>
    ''' <returns>For an improvement type of:
    ''' <list type="bullet">
    ''' <item><term><see cref="ImprovementType.MAXIMIZE" /></term>
    ''' <description><c>Min(<paramref name="rData" />.Limit-<paramref name="val" />, 0), <see cref="Double.MaxValue" /></c></description></item>
    ''' <item><term><see cref="ImprovementType.MINIMIZE" /></term>
    ''' <description><c><see cref="Double.MinValue" />, Max(<paramref name="rData" />.Limit-<paramref name="val" />, 0)</c></description></item>
    ''' <item><term><see cref="ImprovementType.SEEK_VALUE" /></term>
    ''' <description><c>Min(LowerLimit-<paramref name="val" />, 0), Max(UpperLimit-<paramref name="val" />, 0)</c></description></item>
    ''' </list>Where LowerLimit and UpperLimit are the
    ''' values returned by the <see cref="LowerLimit" /> and <see cref="UpperLimit" /> functions of
    ''' this class, respectively.</returns>
    ''' <remarks>If you are looking for the number that represent the violation of the response limit
    ''' for a given response of which this function is a function, query <see cref="ViolationAmount" />.</remarks>
    Public Function MarginOfFeasibility(ByVal val As Double, ByVal rData As ResponseData) As Pair(Of Double, Double)
        ' The first element is zero or negative and the second is zero or positive. MAXIMIZE
        ' with limit 10: value 12 gives (-2, Double.MaxValue) and value 7 gives (0,
        ' Double.MaxValue). SEEK_VALUE with limit 8 and objective 10: value 9 gives (-1, 3).
        If Me.ImprovementType = DRANONO.ImprovementType.MAXIMIZE Then
            Return Common.Util.UtilFuncs.MakePair(Of Double, Double)(Math.Min(rData.Limit - val, 0), Double.MaxValue)
        End If
        If Me.ImprovementType = DRANONO.ImprovementType.MINIMIZE Then
            Return Common.Util.UtilFuncs.MakePair(Of Double, Double)(Double.MinValue, Math.Max(rData.Limit - val, 0))
        End If
        Return Common.Util.UtilFuncs.MakePair(Of Double, Double)(Math.Min(LowerLimit(rData) - val, 0), Math.Max(UpperLimit(rData) - val, 0))
    End Function

    ''' <summary>
    ''' Gets the degree of satisfaction of the response value relative to the given response data.
    ''' </summary>
    ''' <param name="val">The value in question.</param>
    ''' <param name="rData">The <see cref="ResponseData" /> to which this function pertains.</param>
    ''' <param name="checkRelImp">(optional) <c>True</c> gives full satisfaction if the relative
    ''' importance of <paramref name="rData" /> is zero, <c>False</c> ignores the relative importance.
    ''' (Defaults to <c>False</c>.)</param>
    ''' <returns>For an improvement direction of:
    ''' <list type="bullet">
    ''' <item><term><see cref="ImprovementType.MAXIMIZE" /></term>
    ''' <description><c>(<paramref name="val" />-<see cref="LowerLimit" />)/(ObjectiveResponse-<see cref="LowerLimit" />)</c></description></item>
    ''' <item><term><see cref="ImprovementType.MINIMIZE" /></term>
    ''' <description><c>(<paramref name="val" />-<see cref="UpperLimit" />)/(ObjectiveResponse-<see cref="UpperLimit" />)</c></description></item>
    ''' <item><term><see cref="ImprovementType.SEEK_VALUE" /></term>
    ''' <description><c>(<paramref name="val" />-Limit)/(ObjectiveResponse-Limit)</c></description></item>
    ''' </list>Where UpperLimit and LowerLimit
    ''' are the return values from the <see cref="UpperLimit" /> and <see cref="LowerLimit" /> functions
    ''' of this class, respectively.</returns>
    Public Function DegreeOfSatisfaction(ByVal val As Double, ByVal rData As ResponseData, Optional ByVal checkRelImp As Boolean = False) As Double
        '' Has full satisfaction if the relative importance is zero and checks are requested
        If checkRelImp AndAlso rData.RelativeImportance = 0 Then Return 1.0

        ' The numerator is always the objective. The denominator starts as the limit and keeps
        ' that value only when ImprovementDirection returns SEEK_VALUE, which happens when the
        ' value sits exactly on a seek value objective. Example for MAXIMIZE with limit 10 and
        ' objective 20: value 15 gives (15-10)/(20-10) = 0.5, value 25 gives 1.5 and value 5
        ' gives -0.5. Example for SEEK_VALUE with limit 8 and objective 10: value 11 turns
        ' into MINIMIZE, uses upper limit 12 and gives (11-12)/(10-12) = 0.5. When limit and
        ' objective are equal the denominator is zero, and Double division then yields NaN or
        ' an infinity instead of throwing.
        Dim numer, denom As Double
        numer = rData.Objective
        denom = rData.Limit
        '' Find our improvement direction
        Dim type As ImprovementType = ImprovementDirection(val, rData)
        '' The denominator for a maximize response
        If type = DRANONO.ImprovementType.MAXIMIZE Then denom = LowerLimit(rData)
        '' The denominator for a minimize response
        If type = DRANONO.ImprovementType.MINIMIZE Then denom = UpperLimit(rData)
        '' Compute return val
        Return (val - denom) / (numer - denom)
    End Function

    ''' <summary>
    ''' Gets the cumulative violation caused by the values in the given <see cref="Response" />
    ''' according to this response function's limits, considering the relative importances as
    ''' well if directed.
    ''' </summary>
    ''' <param name="resp">The <see cref="Response" />.</param>
    ''' <param name="checkRelImp"><c>False</c> considers the impact of the response values even
    ''' if their relative importances are zero, <c>True</c> considers only those values with non-zero relative 
    ''' importances.</param>
    ''' <returns>The extent to which the values in <paramref name="resp" />
    ''' violate the limits corresponding to the respective <see cref="ResponseData" />, counting
    ''' both hard and soft violations.
    ''' </returns>
    Public Overridable Overloads Function CumulativeViolation(ByVal resp As Response, ByVal checkRelImp As Boolean) As Double
        ' Hard and soft violations are counted alike.
        Return CumulativeViolation(resp, HardnessCalcEnum.Both, checkRelImp)
    End Function

    ''' <summary>
    ''' Gets the cumulative violation caused by the values in the given <see cref="Response" />
    ''' according to this response function's limits, considering the relative importances as
    ''' well if directed.
    ''' </summary>
    ''' <param name="resp">The <see cref="Response" />.</param>
    ''' <param name="hardCalc">Indicates which violations of the hard-soft spectrum
    ''' are included in the calculated amount. <see cref="HardnessCalcEnum.Both" /> includes
    ''' soft and hard violations, <see cref="HardnessCalcEnum.HardOnly" /> includes only
    ''' hard violations, <see cref="HardnessCalcEnum.SoftOnly" /> includes only soft 
    ''' violations.</param>
    ''' <param name="checkRelImp"><c>False</c> considers the impact of the response values even
    ''' if their relative importances are zero when the <paramref name="hardCalc" /> parameter
    ''' does not prevent such, <c>True</c> considers only those values with non-zero relative 
    ''' importances.</param>
    ''' <returns>The extent to which the values in <paramref name="resp" />
    ''' violate the limits corresponding to the respective <see cref="ResponseData" /> but only
    ''' considering those violations coming from hard/soft as specified via <paramref name="hardCalc" />.
    ''' </returns>
    Public Overridable Overloads Function CumulativeViolation(ByVal resp As Response, _
                                                              ByVal hardCalc As HardnessCalcEnum, _
                                                              ByVal checkRelImp As Boolean) As Double

        Dim cumVio As Double = 0D
        '' Compute cumulative limit values
        Dim calcHardsOnly As Nullable(Of Boolean)
        If hardCalc <> HardnessCalcEnum.Both Then _
            calcHardsOnly = (hardCalc = HardnessCalcEnum.HardOnly)

        '' Cumulative limit values
        If UseCumulativeResponses Then
            ' Each kind contributes only when its Use flag is set, and the three amounts are
            ' summed.
            cumVio += ComputeCumulativeViolation(DirectCast(_cumRespData, IReadOnlyDateRangeMap(Of ResponseData)), _
                                                 resp.CumulativeValues, calcHardsOnly, checkRelImp)
        End If
        '' Now handle period limit values
        If UsePeriodResponses Then
            cumVio += ComputeCumulativeViolation(DirectCast(_periodRespData, IReadOnlyDateRangeMap(Of ResponseData)), _
                                                 resp.PeriodValues, calcHardsOnly, checkRelImp)
        End If
        '' Now handle the single value
        If UseSingleValueResponse Then
            cumVio += ComputeCumulativeViolation(resp.SingularValue, calcHardsOnly, checkRelImp)
        End If

        '' Done
        Return cumVio
    End Function

#End Region ' Feasibility and Violations

#Region " Apparent improvement Types "

    ''' <summary>
    ''' Gets this response function's <see cref="ImprovementType" /> as it would appear when looking
    ''' at the given <see cref="ResponseData" />, i.e., from the relation of its
    ''' <see cref="ResponseData.Limit" /> to its <see cref="ResponseData.Objective" />.</summary>
    ''' <param name="rData">The <see cref="ResponseData" /> of interest.</param>
    ''' <returns>If the limit of <paramref name="rData" /> is less than the objective, then
    ''' <see cref="ImprovementType.MAXIMIZE" />. If the limit of <paramref name="rData" /> is greater
    ''' than the objective, then <see cref="ImprovementType.MINIMIZE" />. Otherwise, this 
    ''' object's <see cref="ImprovementType" />.</returns>
    ''' <remarks>This function is useful if you want to determine what between maximize and minimize
    ''' would describe the same direction of improvement as <paramref name="rData" />, specifically
    ''' for the SEEK_VALUE type.</remarks>
    Public ReadOnly Property ApparentImprovementType(ByVal rData As ResponseData) As ImprovementType
        Get
            ' The comparisons are strict. When limit equals objective, the stored type is
            ' returned, so under SEEK_VALUE this yields SEEK_VALUE. LowerLimit and UpperLimit
            ' treat that as a zero-width band.
            If rData.Limit < rData.Objective Then Return DRANONO.ImprovementType.MAXIMIZE
            If rData.Limit > rData.Objective Then Return DRANONO.ImprovementType.MINIMIZE
            Return _improvementType
        End Get
    End Property

#End Region ' Apparent improvement Types

#Region " Useful Public Properties "

    ''' <summary>
    ''' Gets the date format in effect when displaying dates to the user using this object.
    ''' </summary>
    Public ReadOnly Property DateDisplayFormat() As String
        Get
            Return _dtDisplayFormat
        End Get
    End Property

    ''' <summary>
    ''' Gets the entity that owns this <c>ResponseFunction</c>.
    ''' </summary>
    Public ReadOnly Property Owner() As IEntity
        Get
            Return myOwner
        End Get
    End Property

#End Region ' Useful Public Properties

#Region " Feasibility Analysis Functions "

    ''' <summary>
    ''' Determines the infeasibilities, or feasibility violations, represented in the given response set.
    ''' </summary>
    ''' <param name="respSet">The<see cref="ResponseSet" /> to be checked for infeasibilities.</param>
    ''' <returns>A <see cref="FeasibilityAnalysis" /> that characterizes the infeasibilities in
    ''' <paramref name="respSet" />.</returns>
    Public Function AnalyzeForFeasibility(ByVal respSet As ResponseSet) As FeasibilityAnalysis

        ' With no limit violations this returns the shared EMPTY_FEAS_ANALYSIS instance, so
        ' every such call gets the same object and the per-response analysis is skipped.
        If Not respSet.HasAnyLimitViolations(False, True) Then Return EMPTY_FEAS_ANALYSIS
        Return AnalyzeForFeasibility(respSet.Response(Me))
    End Function

    ''' <summary>
    ''' Determines the infeasibilities, or feasibility violations, in the given response.
    ''' </summary>
    ''' <param name="resp">The <see cref="Response" /> to be checked for infeasibilities.</param>
    ''' <returns>A <see cref="FeasibilityAnalysis" /> that characterizes the infeasibilities in
    ''' <paramref name="resp" />.</returns>
    Public Function AnalyzeForFeasibility(ByVal resp As Response) As FeasibilityAnalysis
        Const PER_PER_IND As Integer = 0
        Const CUM_IND As Integer = 1
        Const SNG_VAL_IND As Integer = 2

        '' Setup the infeasibility container
        Dim res As FeasibilityAnalysis = Nothing
        ' A VB array declared with upper bound 2 has three slots, indexed by the constants
        ' above. A slot stays Nothing when its kind is not in use or has no violation.
        Dim allInfes(2) As DateRangeMap(Of Infeasibility)

        Dim ts As ITimeframeProvider = myTimeProvider

        '' Single-value response first if applicable
        If UseSingleValueResponse AndAlso resp.HasSingleValue Then
            Dim rd As ResponseData = SingleValueResponseData
            ' Zero relative importance gives a violation of 0 in ViolationAmount, so such a
            ' single value is never recorded as infeasible.
            If ViolationAmount(resp.SingularValue, rd) > 0 Then
                '' Construct the infeasibility set for this value (and for this DR since
                '' single-value responses have only one set of response data)
                Dim infes As New DateRangeMap(Of Infeasibility)(1, True)
                allInfes(SNG_VAL_IND) = infes
                ' A single value has one response data for the whole timeframe, so its
                ' infeasibility is keyed by the time provider's full DateRange. This needs
                ' myTimeProvider, which Detach sets to Nothing.
                infes.AddLastNoConflict(ts.DateRange, New Infeasibility(ts.DateRange, rd, _
                                            ResponseTypeEnum.SingleValue, resp.SingularValue), False)
            End If
        End If

        '' Now for period and cumulative values
        If UsePeriodResponses AndAlso resp.HasPerPeriodValues Then DoAnalyze(resp.PeriodValues, PeriodResponseData, allInfes(PER_PER_IND))
        If UseCumulativeResponses Then DoAnalyze(resp.CumulativeValues, CumulativeResponseData, allInfes(CUM_IND))

        '' Check if we ended up with infeasibilities at all
        If Array.TrueForAll(allInfes, Function(m) m Is Nothing OrElse m.Count = 0) Then Return EMPTY_FEAS_ANALYSIS
        Return New FeasibilityAnalysis(allInfes)
    End Function

#End Region ' Feasibility Analysis Functions

#Region " Framework Override "

    ''' <summary>
    ''' Detaches this response function from its owner.
    ''' </summary>
    Public Overrides Sub Detach()
        '' Nullify the owner references
        myOwner = Nothing
        ' After Detach, Owner is Nothing, and the importance and response checks that read
        ' Owner directly need an attached function.
        myTimeProvider = Nothing

        '' Now do the base class Detach tasks
        MyBase.Detach()
    End Sub

#End Region  ' Framework Override 

#Region " Identity and Equality "

    ''' <summary>
    ''' The identity shortcut comes first, then the = operator, which includes the Entity
    ''' comparison. Any object that is not a ResponseFunction is unequal.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim other As ResponseFunction = TryCast(obj, ResponseFunction)
        Return other IsNot Nothing AndAlso (Me = other)
    End Function

    ''' <summary>
    ''' This compares the same fields as NonGUIDEquals and the = operator. Owner, time provider
    ''' and date display format are not part of equality.
    ''' </summary>
    Public Overrides Overloads Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        '' Shortcuts
        If other Is Me Then Return True
        Dim thatRF As ResponseFunction = TryCast(other, ResponseFunction)
        If thatRF Is Nothing Then Return False
        ' The base comparison with idMap runs before any field of this class is compared.
        If Not MyBase.Equals(other, idMap) Then Return False

        '' Next we see if we're dealing with the same response data in all places
        If _singValRespData Is Nothing Then
            ' Two Nothing single values count as equal, and exactly one Nothing makes the
            ' objects unequal.
            If thatRF._singValRespData IsNot Nothing Then Return False
        Else
            If thatRF._singValRespData Is Nothing Then Return False
            If Not _singValRespData.Equals(thatRF._singValRespData) Then Return False
        End If

        '' Next check the improvement type, is selected, units, and the eval mode
        Return _improvementType = thatRF._improvementType AndAlso _
               _selected = thatRF._selected AndAlso _
               _units = thatRF._units AndAlso _
               _evalMode = thatRF._evalMode AndAlso _
               _useSingleValueResponse = thatRF._useSingleValueResponse AndAlso _
               _usePeriodResponses = thatRF._usePeriodResponses AndAlso _
               _useCumulativeResponses = thatRF._useCumulativeResponses AndAlso _
               _periodRespData.Equals(thatRF._periodRespData) AndAlso _
               _cumRespData.Equals(thatRF._cumRespData)
    End Function

    ''' <summary>
    ''' This skips the GUID comparison but uses the same field list as Equals(IEntity,
    ''' GUIDMapManager).
    ''' </summary>
    Public Overrides Overloads Function NonGUIDEquals(ByVal other As Common.Identified.IUniquelyIdentified) As Boolean
        '' Shortcuts
        If other Is Me Then Return True
        Dim thatRF As ResponseFunction = TryCast(other, ResponseFunction)
        If thatRF Is Nothing Then Return False
        If Not MyBase.NonGUIDEquals(other) Then Return False

        '' Next we see if we're dealing with the same response data in all places
        If _singValRespData Is Nothing Then
            If thatRF._singValRespData IsNot Nothing Then Return False
        Else
            If thatRF._singValRespData Is Nothing Then Return False
            If Not _singValRespData.Equals(thatRF._singValRespData) Then Return False
        End If

        '' Next check the improvement type, is selected, units, and the eval mode
        Return _improvementType = thatRF._improvementType AndAlso _
               _selected = thatRF._selected AndAlso _
               _units = thatRF._units AndAlso _
               _evalMode = thatRF._evalMode AndAlso _
               _useSingleValueResponse = thatRF._useSingleValueResponse AndAlso _
               _usePeriodResponses = thatRF._usePeriodResponses AndAlso _
               _useCumulativeResponses = thatRF._useCumulativeResponses AndAlso _
               _periodRespData.Equals(thatRF._periodRespData) AndAlso _
               _cumRespData.Equals(thatRF._cumRespData)
    End Function

    ''' <summary>
    ''' o1 Is o2 covers both being Nothing. The field comparison below must stay in step with
    ''' the two Equals overloads.
    ''' </summary>
    Public Shared Operator =(ByVal o1 As ResponseFunction, ByVal o2 As ResponseFunction) As Boolean
        '' Shortcuts
        If o1 Is o2 Then Return True
        ' Casting to Entity applies the base = operator before the fields of this class are
        ' compared.
        If Not (CType(o1, Entity) = CType(o2, Entity)) Then Return False

        '' Here we know that we have the same GUIDs
        '' Next we see if we're dealing with the same response data in all places
        If o1._singValRespData Is Nothing Then
            If o2._singValRespData IsNot Nothing Then Return False
        Else
            If o2._singValRespData Is Nothing Then Return False
            If Not o1._singValRespData.Equals(o2._singValRespData) Then Return False
        End If

        '' Next check the improvement type, is selected, units, and the eval mode
        Return o1._improvementType = o2._improvementType AndAlso _
               o1._selected = o2._selected AndAlso _
               o1._units = o2._units AndAlso _
               o1._evalMode = o2._evalMode AndAlso _
               o1._useSingleValueResponse = o2._useSingleValueResponse AndAlso _
               o1._usePeriodResponses = o2._usePeriodResponses AndAlso _
               o1._useCumulativeResponses = o2._useCumulativeResponses AndAlso _
               o1._periodRespData.Equals(o2._periodRespData) AndAlso _
               o1._cumRespData.Equals(o2._cumRespData)
    End Operator

    Public Shared Operator <>(ByVal o1 As ResponseFunction, ByVal o2 As ResponseFunction) As Boolean
        Return Not (o1 = o2)
    End Operator

#End Region ' Identity and Equality

#Region " Serialization Mechanics "

    ''' <summary>
    ''' Both enums are written as bytes with CByte, which throws OverflowException for an
    ''' underlying value outside 0 to 255. Response data is written only when present and
    ''' non-empty, so an empty map and a missing one produce the same archive. Base fields are
    ''' written last.
    ''' </summary>
    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, _
                                        ByVal forAppVersion As Version, _
                                        Optional ByVal errLog As Log = Nothing) As Log

        '' Serialize data by type of supported response
        '' Response flags
        into.AddByte("ImprovementType", CByte(_improvementType))
        into.AddString("Units", _units)
        into.AddBoolean("UseCumulativeResponses", _useCumulativeResponses)
        into.AddBoolean("UsePeriodResponses", _usePeriodResponses)
        into.AddBoolean("UseSingleValueResponse", _useSingleValueResponse)

        '' Response data
        If _singValRespData IsNot Nothing Then
            into.AddObject("SingleValueResponseData", _singValRespData)
        End If
        If Not Common.Collections.UtilFuncs.IsNullOrEmpty(Of DateRangeEntry)(_periodRespData) Then
            into.AddObject("PeriodResponseData", _periodRespData)
        End If
        If Not Common.Collections.UtilFuncs.IsNullOrEmpty(Of DateRangeEntry)(_cumRespData) Then
            into.AddObject("CumulativeResponseData", _cumRespData)
        End If

        '' Mode stuff
        into.AddByte("EvaluationMode", CByte(_evalMode))
        ' This is written from IsSelected, not from the _selected field that equality
        ' compares.
        into.AddBoolean("IsSelected", IsSelected)

        '' Base serialization
        Return MyBase.Serialize(typeTag, into, forAppVersion, errLog)
    End Function

#End Region ' Serialization Mechanics

#Region " History "

    Public Overrides Sub GetEntryPrototypes(ByVal into As Common.Collections.List(Of Common.Logging.LogEntryPrototype))
        ' Base prototypes come first, followed by this class's entries.
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' Registers all the log entries of this class with the given registry.
    ''' </summary>
    ''' <param name="reg">The <see cref="LogEntryRegistry(Of Integer, String)" /> with which 
    ''' the log entries of this one (and all ancestors) are to be registered.</param>
    Public Shared Shadows Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))

        '' First register the base class entries
        Entity.RegisterAllLogEntries(Of String)(reg)
        '' Register all the libraries of log entries here
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

#End Region ' History

End Class

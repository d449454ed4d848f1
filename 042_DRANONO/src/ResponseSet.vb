Imports System.Text

Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util

''' <summary>
''' Holds one candidate's responses: constraint and Suboption Dependency responses keyed by
''' entity, plus transformed responses keyed by string. It also caches limit-violation answers
''' and handles text output and archiving. Constraint and dependency keys read from an archive
''' stay pending until they are resolved against live entities.
''' </summary>
Public MustInherit Class ResponseSet
    Inherits BasicUniquelyAndIntegerIdentified
    Implements ISerializable

#Region "Class Variables"

#Region "Constants"

    ''' <summary> Zero tabs (No tabs) text for text formatting of Responses information </summary>
    Public Const ZERO_TABS As String = ""
    ''' <summary> One tab for text formatting of Responses information </summary>
    Public Const ONE_TAB As String = "     "
    ''' <summary> Two tabs for text formatting of Responses information </summary>
    Public Const TWO_TABS As String = "         "
    ''' <summary> Three tabs for text formatting of Responses information </summary>
    Public Const THREE_TABS As String = "             "
    ''' <summary> Four tabs for text formatting of Responses information </summary>
    Public Const FOUR_TABS As String = "                 "
    ''' <summary> Five tabs for text formatting of Responses information </summary>
    Public Const FIVE_TABS As String = "                     "
    ''' <summary> Six tabs for text formatting of Responses information </summary>
    Public Const SIX_TAB As String = "                         "
    ''' <summary> Seven tabs for text formatting of Responses information </summary>
    Public Const SEVEN_TABS As String = "                             "
    ''' <summary> Eight tabs for text formatting of Responses information </summary>
    Public Const EIGHT_TABS As String = "                                 "
    ''' <summary> Nine tabs for text formatting of Responses information </summary>
    Public Const NINE_TABS As String = "                                     "
    ''' <summary> Ten tabs for text formatting of Responses information </summary>
    Public Const TEN_TABS As String = "                                         "

    ''' <summary>
    ''' Indent strings indexed by indent level 0..10, built in Shared Sub New. An index outside
    ''' 0..10 throws from the list indexer.
    ''' </summary>
    Public Shared ReadOnly TAB_LIST As IReadOnlyList(Of String)

#End Region ' Constants

    ''' <summary>
    ''' Shared empty collections returned in place of Nothing fields, so callers never get
    ''' Nothing. They are shared by every instance, so nothing may add to them.
    ''' </summary>
    Private Shared ReadOnly EMPTY_PM_LIST As List(Of PerformanceMeasure)
    Private Shared ReadOnly EMPTY_RM_LIST As List(Of ReliabilityMeasure)
    Private Shared ReadOnly EMPTY_CON_LIST As List(Of Constraint)
    Private Shared ReadOnly EMPTY_REC_LIST As List(Of Resource)
    Private Shared ReadOnly EMPTY_SOD_LIST As List(Of SuboptionDependency)
    Private Shared ReadOnly EMPTY_FUNC_LIST As List(Of [Function])
    Private Shared ReadOnly EMPTY_FUNC_CACHE As HashSet(Of [Function])

    Private Shared ReadOnly EMPTY_TRANS_RESP_DICT As Dictionary(Of String, Double)
    Private Shared ReadOnly EMPTY_PM_DICT As Dictionary(Of PerformanceMeasure, Response)
    Private Shared ReadOnly EMPTY_RM_DICT As Dictionary(Of ReliabilityMeasure, Response)
    Private Shared ReadOnly EMPTY_CON_DICT As Dictionary(Of Constraint, Response)
    Private Shared ReadOnly EMPTY_SOD_DICT As Dictionary(Of SuboptionDependency, Response)
    Private Shared ReadOnly EMPTY_REC_DICT As Dictionary(Of Resource, Response)

    ''' <summary>
    ''' Two-bit masks for the four cache slots in _hasViols: 3 = bits 0-1, 12 = bits 2-3, 48 =
    ''' bits 4-5, 192 = bits 6-7.
    ''' </summary>
    Private Shared ReadOnly BG_MASKS As Byte()

#Region "Fields"

    Private _conResps As Dictionary(Of Constraint, Response)
    Private _sodResps As Dictionary(Of SuboptionDependency, Response)
    Private _transResps As IDictionary(Of String, Double)

    Private _resData As ResolveData = Nothing
    ''' <summary>
    ''' Cache of four tri-state limit-violation answers, packed two bits each and read or
    ''' written only through LimitViolCacheVal. A value of 0 means nothing has been cached.
    ''' </summary>
    Private _hasViols As Byte = 0

#End Region ' Fields

#End Region ' Class Variables

#Region "Events"

    Public Event Deserializing As ISerializable.DeserializingEventHandler Implements ISerializable.Deserializing
    Public Event Serializing As ISerializable.SerializingEventHandler Implements ISerializable.Serializing

#End Region ' Events

#Region "Properties and Indexers"

#Region "Abstract"
    Public MustOverride ReadOnly Property Owner As IEntity

    Public MustOverride ReadOnly Property TimeframeProvider As ITimeframeProvider

#End Region

    Public Property Annotations As String

    ''' <summary>
    ''' The evaluation number is stored as the base ID. Setting it changes the ID, which also
    ''' takes part in equality.
    ''' </summary>
    Public Overridable Property EvaluationNumber As Integer
        Get
            Return ID
        End Get
        Set(value As Integer)
            ResetID(value)
        End Set
    End Property

#Region "Responses"

    ''' <summary> See if a value has been added for the give key. </summary>
    Public Function TryGetTransformedResponse(ByVal key As String, ByRef value As Double) As Boolean
        ' Returns False with value 0 when no transformed responses exist yet, instead of
        ' throwing like the indexer does.
        If _transResps Is Nothing Then
            value = 0
            Return False
        Else
            Return _transResps.TryGetValue(key, value)
        End If
    End Function

    ''' <summary> Get or set the transformed response with the given key. </summary>
    Default Public Property TransformedResponse(ByVal key As String) As Double
        Get
            ' The indexer throws ApplicationError both when no transformed responses exist and
            ' when the key is absent. Use TryGetTransformedResponse when absence is expected.
            If _transResps Is Nothing Then Throw New ApplicationError("Attempt to retrieve transformed response with key " & key & " at a time when no transformed responses exist.")
            Dim val As Double = 0.0
            If Not _transResps.TryGetValue(key, val) Then Throw New ApplicationError("Attempt to retrieve transformed response with key " & key & " for which there is no record.")
            Return val
        End Get
        Set(value As Double)
            If _transResps Is Nothing Then
                ' The dictionary is created on the first set. Later sets with the same key
                ' overwrite the value.
                _transResps = New Dictionary(Of String, Double)(10) From {{key, value}}
            Else
                _transResps.Item(key) = value
            End If
        End Set
    End Property

    Public ReadOnly Property ConstraintResponses As IReadOnlyDictionary(Of Constraint, Response)
        Get
            Return If(_conResps, EMPTY_CON_DICT)
        End Get
    End Property

    Public ReadOnly Property SuboptionDependencyResponses As IReadOnlyDictionary(Of SuboptionDependency, Response)
        Get
            Return If(_sodResps, EMPTY_SOD_DICT)
        End Get
    End Property

    Public ReadOnly Property TransformedResponses As IReadOnlyDictionary(Of String, Double)
        Get
            Return If(_transResps, EMPTY_TRANS_RESP_DICT)
        End Get
    End Property

    ''' <summary>
    ''' Precondition: at least one transformed response has been set, because _transResps stays
    ''' Nothing until then.
    ''' </summary>
    Public Sub RemoveTransformedResponse(ByVal key As String)
        _transResps.Remove(key)
    End Sub

#End Region ' Responses

#Region "Response Functions"


    Public Property Response(ByVal respFunc As ResponseFunction) As Response
        Get
            ' Dispatches on the runtime type and uses the first cast that succeeds, so the
            ' order matters if one of these types derives from another. Other types read as
            ' Nothing, and a set for them does nothing.
            Dim conIn As Constraint = TryCast(respFunc, Constraint)
            If conIn IsNot Nothing Then
                Return Response(conIn)
            End If

            Dim pm As PerformanceMeasure = TryCast(respFunc, PerformanceMeasure)
            If pm IsNot Nothing Then Return Response(pm)

            Dim rm As ReliabilityMeasure = TryCast(respFunc, ReliabilityMeasure)
            If rm IsNot Nothing Then Return Response(rm)

            Dim sod As SuboptionDependency = TryCast(respFunc, SuboptionDependency)
            If sod IsNot Nothing Then Return Response(sod)

            Dim rec As Resource = TryCast(respFunc, Resource)
            If rec IsNot Nothing Then Return Response(rec)

            Return Nothing
        End Get
        Set(value As Response)
            Dim conIn As Constraint = TryCast(respFunc, Constraint)
            If conIn IsNot Nothing Then
                Response(conIn) = value
                Return
            End If

            Dim pm As PerformanceMeasure = TryCast(respFunc, PerformanceMeasure)
            If pm IsNot Nothing Then
                Response(pm) = value
                Return
            End If

            Dim rm As ReliabilityMeasure = TryCast(respFunc, ReliabilityMeasure)
            If rm IsNot Nothing Then
                Response(rm) = value
                Return
            End If

            Dim sod As SuboptionDependency = TryCast(respFunc, SuboptionDependency)
            If sod IsNot Nothing Then
                Response(sod) = value
                Return
            End If

            Dim rec As Resource = TryCast(respFunc, Resource)
            If rec IsNot Nothing Then Response(rec) = value
        End Set
    End Property

#Region "Constraint"
    Public ReadOnly Property Constraints As IReadOnlyCollection(Of Constraint)
        Get
            ' Returns the shared empty list when the dictionary is Nothing or empty.
            If _conResps Is Nothing OrElse _conResps.Count = 0 Then Return EMPTY_CON_LIST
            Return New CollectionWrapper(Of Constraint)(_conResps.Keys)
        End Get
    End Property
    Public Property Response(ByVal con As Constraint) As Response
        Get
            ' Returns Nothing both when there are no constraint responses and when this
            ' constraint has no entry.
            If _conResps Is Nothing Then Return Nothing
            Dim resp As Response = Nothing
            Call _conResps.TryGetValue(con, resp)
            Return resp
        End Get
        Set(ByVal value As Response)
            ' Created on the first set. Setting an existing key replaces its response.
            If _conResps Is Nothing Then _conResps = New UIDDictionary(Of Constraint, Response)(10)
            _conResps.Item(con) = value
            _hasViols = 0
        End Set
    End Property
#End Region ' Constraint

#Region "SuboptionDependency"
    Public ReadOnly Property SuboptionDependencies As IReadOnlyCollection(Of SuboptionDependency)
        Get
            If _sodResps Is Nothing OrElse _sodResps.Count = 0 Then Return EMPTY_SOD_LIST
            Return New CollectionWrapper(Of SuboptionDependency)(_sodResps.Keys)
        End Get
    End Property
    Public Property Response(ByVal sod As SuboptionDependency) As Response
        Get
            If _sodResps Is Nothing Then Return Nothing
            Dim resp As Response = Nothing
            Call _sodResps.TryGetValue(sod, resp)
            Return resp
        End Get
        Set(ByVal value As Response)
            ' Created on the first set, like the constraint dictionary. Setting an existing
            ' key replaces its response.
            If _sodResps Is Nothing Then _sodResps = New UIDDictionary(Of SuboptionDependency, Response)(5)
            _sodResps.Item(sod) = value
            _hasViols = 0
        End Set
    End Property
#End Region ' SuboptionDependency


#End Region ' Response Functions

#End Region

#Region "Limit Query Methods"

    Public Overridable Function HasResponses() As Boolean
        If _sodResps IsNot Nothing AndAlso _sodResps.Count > 0 Then Return True
        If _conResps IsNot Nothing AndAlso _conResps.Count > 0 Then Return True
        If _transResps IsNot Nothing AndAlso _transResps.Count > 0 Then Return True

        Return False
    End Function

    ''' <summary> Query to see if any enabled limits have been violated. </summary>
    ''' <returns> True if some enabled limit has been violated, false otherwise </returns>
    ''' <remarks> Unoptimized feasibility limits are not considered to be violations. </remarks>
    Public Overridable Function HasAnyLimitViolations(Optional ByVal hardOnly As Boolean = False, Optional ByVal includeSubsets As Boolean = True) As Boolean
        ' Public entry points always pass checkCache = True. The protected overloads take the
        ' flag so the combined check can skip the cache for each kind.
        Return HasAnyLimitViolations(hardOnly, includeSubsets, True)
    End Function


    Public Overridable Function CumulativeViolation(checkRelImp As Boolean, includeSubsets As Boolean) As Double
        Return CumulativeViolation(ResponseFunction.HardnessCalcEnum.Both, checkRelImp, includeSubsets)
    End Function

    ''' <summary>
    ''' Sums the violation of every constraint and dependency response. The result is 0 when
    ''' there are none.
    ''' </summary>
    Public Overridable Function CumulativeViolation(hardCalc As ResponseFunction.HardnessCalcEnum, checkRelImp As Boolean, includeSubsets As Boolean) As Double
        Dim cumulativeViol As Double = 0.0

        If _conResps IsNot Nothing Then
            For Each kvp In _conResps
                cumulativeViol += kvp.Key.CumulativeViolation(kvp.Value, hardCalc, checkRelImp)
            Next
        End If

        If _sodResps IsNot Nothing Then
            For Each kvp In _sodResps
                cumulativeViol += kvp.Key.CumulativeViolation(kvp.Value, hardCalc, checkRelImp)
            Next
        End If

        Return cumulativeViol
    End Function

    ''' <summary> Query to see if any enabled constraint limits have been violated. </summary>
    ''' <returns> True if any enabled constraint limit has been violated, false otherwise </returns>
    ''' <remarks> Unoptimized feasibility limits are not considered to be violations. </remarks>
    Public Overridable Function HasConstraintLimitViolations(Optional ByVal hardOnly As Boolean = False, Optional ByVal includeSubsets As Boolean = True) As Boolean
        Return HasConstraintLimitViolations(hardOnly, includeSubsets, True)
    End Function

    ''' <summary> Query to see if any enabled performance measure limits have been violated. </summary>
    ''' <returns> True if any enabled performance measure limit has been violated, false otherwise </returns>
    ''' <remarks> Unoptimized feasibility limits are not considered to be violations. </remarks>
    Public Overridable Function HasPerformanceLimitViolations(Optional ByVal hardOnly As Boolean = False, Optional ByVal includeSubsets As Boolean = True) As Boolean
        Return HasPerformanceLimitViolations(hardOnly, includeSubsets, True)
    End Function

    ''' <summary> Query to see if any enabled reliability measure limits have been violated. </summary>
    ''' <returns> True if any enabled reliability measure limit has been violated, false otherwise </returns>
    ''' <remarks> Unoptimized feasibility limits are not considered to be violations. </remarks>
    Public Overridable Function HasReliabilityLimitViolations(Optional ByVal hardOnly As Boolean = False, Optional ByVal includeSubsets As Boolean = True) As Boolean
        Return HasReliabilityLimitViolations(hardOnly, includeSubsets, True)
    End Function

    ''' <summary> Query to see if any enabled Suboption Dependency limits have been violated. </summary>
    ''' <returns> True if any enabled Suboption Dependency limit has been violated, false otherwise </returns>
    Public Overridable Function HasSuboptionDependencyViolations(Optional ByVal hardOnly As Boolean = False, Optional ByVal includeSubsets As Boolean = True) As Boolean
        Return HasSuboptionDependencyViolations(hardOnly, includeSubsets, True)
    End Function


    ''' <summary> Query to see if any enabled resource limits have been violated. </summary>
    ''' <returns> True if any enabled resource limit has been violated, false otherwise </returns>
    ''' <remarks> Unoptimized feasibility limits are not considered to be violations. </remarks>
    Public Overridable Function HasResourceLimitViolations(Optional ByVal hardOnly As Boolean = False, Optional ByVal includeSubsets As Boolean = True) As Boolean
        Return HasResourceLimitViolations(hardOnly, includeSubsets, True)
    End Function

#End Region ' Limit Query Methods

#Region "String Methods"

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim rhs = TryCast(obj, ResponseSet)
        ' Equals defers to the = operator, so both always agree.
        Return rhs IsNot Nothing AndAlso (Me = rhs)
    End Function


    ''' <summary>
    ''' "o1 Is o2" also covers both being Nothing. After that, either one being Nothing means
    ''' not equal.
    ''' </summary>
    Public Shared Operator =(ByVal o1 As ResponseSet, ByVal o2 As ResponseSet) As Boolean
        'if references are same object or both are null then return true 
        If o1 Is o2 Then
            Return True
        End If
        If o1 Is Nothing OrElse o2 Is Nothing Then Return False

        ' Identity and evaluation number are compared first. Collections and annotations are
        ' compared only when these match.
        If Not o1.GUIDEquals(o2) Then Return False
        If Not o1.ID = o2.ID Then Return False

        'Suboption Dependencies
        If Not KeyOnlyEquality(Of SuboptionDependency, Response, Response)(o1._sodResps, o2._sodResps) Then
            Return False
        End If

        'Annotations
        If (o1.Annotations <> o2.Annotations) Then
            Return False
        End If

        If Not KeyOnlyEquality(Of Constraint, Response, Response)(o1._conResps, o2._conResps) Then
            Return False
        End If

        'Transformed Responses
        If Not ItemDictionaryEquality(Of String, Double, Double)(o1._transResps, o2._transResps, Nothing) Then
            Return False
        End If

        If Not ItemDictionaryEquality(Of Constraint, Response, Response)(o1._conResps, o2._conResps, Nothing) Then Return False
        If Not ItemDictionaryEquality(Of SuboptionDependency, Response, Response)(o1._sodResps, o2._sodResps, Nothing) Then Return False
        Return True
    End Operator

    Public Shared Operator <>(ByVal o1 As ResponseSet, ByVal o2 As ResponseSet) As Boolean
        Return Not (o1 = o2)
    End Operator

    Public Overrides Function ToString() As String
        Return WriteText().ToString
    End Function

    Public Overridable Function WriteText(Optional ByVal leadTabs As Integer = 1, Optional ByVal bufWdth As Integer = 100, _
                                          Optional ByVal outTxt As StringBuilder = Nothing) As StringBuilder
        If outTxt Is Nothing Then outTxt = New StringBuilder(2000)
        ' leadTabs must be 0..10, the range of TAB_LIST.
        Dim tabs As String = TAB_LIST.Item(leadTabs)
        If Me.TransformedResponses.Count > 0 Then
            outTxt.Append(TAB_LIST.Item(leadTabs)).AppendLine("Fitness Responses:")
            For Each kvp As KeyValuePair(Of String, Double) In Me.TransformedResponses
                WriteLine(outTxt, leadTabs, kvp.Key, kvp.Value.ToString, bufWdth:=bufWdth)
            Next
            outTxt.AppendLine()
        End If

        Dim hasLims As Boolean = Me.Constraints.Count > 0
        hasLims = hasLims OrElse Me.SuboptionDependencies.Count > 0

        ' When there are no constraint or dependency responses, only the fitness block and the
        ' annotations are written. Annotations are never indented.
        If Not hasLims Then
            If Not String.IsNullOrEmpty(Annotations) Then
                outTxt.AppendLine("Annotations:").AppendLine(Annotations)
            End If
            Return outTxt
        End If

        outTxt.Append(TAB_LIST.Item(leadTabs)).AppendLine("Raw Responses:")
        For Each cOn As Constraint In Me.Constraints
            WriteRespFuncData(outTxt, cOn, Response(cOn), tabs, bufWdth)
        Next
        For Each sod As SuboptionDependency In Me.SuboptionDependencies
            WriteRespFuncData(outTxt, sod, Response(sod), tabs, bufWdth)
        Next

        If Not String.IsNullOrEmpty(Annotations) Then
            outTxt.AppendLine("Annotations:").AppendLine(Annotations)
        End If

        Return outTxt

    End Function

#End Region ' String Methods

#Region "Member Functions"

    Public Overridable Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, _
                                          Optional ByVal errLog As Log = Nothing) As Log Implements ISerializable.Serialize

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        RaiseEvent Serializing(Me, New SerializeEventArgs(into, typeTag, forAppVersion, errLog))
        into.AddGuid("GUID", Me.GUID)

        ' Empty or Nothing collections are not written at all. Deserialize reads their absence
        ' back as Nothing.
        Dim respsOut As Object = WriteResponses(_transResps)
        If respsOut IsNot Nothing Then into.AddObject("TransformedResponses", respsOut)

        ' Entity keys are written as their GUIDs, because the archive cannot hold the entity
        ' itself. Deserialize turns them back into keys through ResolveReferences.
        respsOut = WriteResponses(Of Constraint)(_conResps)
        If respsOut IsNot Nothing Then into.AddObject("ConstraintResponses", respsOut)

        respsOut = WriteResponses(Of SuboptionDependency)(_sodResps)
        If respsOut IsNot Nothing Then into.AddObject("SuboptionDependencyResponses", respsOut)

        If Not String.IsNullOrEmpty(Annotations) Then into.AddString("Annotations", Annotations)

        into.AddInt32("EvaluationNumber", ID)

        Return errLog

    End Function

    Public Overridable Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, _
                                            Optional ByVal errLog As Log = Nothing) As Log Implements ISerializable.Deserialize

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        RaiseEvent Deserializing(Me, New DeserializeEventArgs(from, typeTag, forAppVersion, errLog))


        ' Deserialize rebuilds the state in these steps. Transformed responses are read
        ' directly. Constraint and dependency responses are stored as (GUID, Response) pairs
        ' in _resData, because the entities they belong to are not available yet. They stay
        ' there until ResolveAllReferences matches them.
        _transResps = ExtractObject(from, "TransformedResponses", CType(Nothing, IDictionary(Of String, Double)), Nothing, "ResponseSet", "an empty dictionary")

        ResetUID(ExtractGuid(from, "GUID", from.Name))

        _resData = New ResolveData()
        ' A missing entry yields Nothing, which means none were saved. Serialize omits empty
        ' sets, so this is a normal case and is not logged.
        _resData.Cons2Resolve = ExtractObject(from, "ConstraintResponses", CType(Nothing, IList(Of Pair(Of Guid, Response))), Nothing, "", "")
        _resData.SODs2Resolve = ExtractObject(from, "SuboptionDependencyResponses", CType(Nothing, IList(Of Pair(Of Guid, Response))), Nothing, "", "")

        ' Empty lists become Nothing so IsFullyResolved can become True without anything to
        ' resolve.
        _resData.Reduce()

        ' -1 is the same "no evaluation number" value used by the constructor and by Clear.
        ResetID(ExtractInt32(from, "EvaluationNumber", -1, errLog, "ResponseSet", ""))

        Annotations = ExtractString(from, "Annotations", String.Empty, Nothing, "ResponseSet", "No Annotations")

        Return errLog

    End Function

    Private Shared Function WriteResponses(ByVal rfDict As IReadOnlyDictionary(Of String, Double)) As IReadOnlyDictionary(Of String, Double)
        If rfDict Is Nothing OrElse rfDict.Count = 0 Then Return Nothing
        Return rfDict
    End Function

    Private Shared Function WriteResponses(Of RFT As ResponseFunction)(ByVal rfDict As IReadOnlyDictionary(Of RFT, Response)) As List(Of Pair(Of Guid, Response))
        If rfDict Is Nothing OrElse rfDict.Count = 0 Then Return Nothing

        Dim respList As New List(Of Pair(Of Guid, Response))(rfDict.Count)

        For Each kvp In rfDict
            respList.Add(New Pair(Of Guid, Response)(kvp.Key.GUID, kvp.Value))
        Next

        Return respList
    End Function

    Private Shared Function WriteResponses(Of RFT As ResponseFunction)(ByVal rfDict As IReadOnlyDictionary(Of [Function], Dictionary(Of RFT, Response))) As List(Of Pair(Of Guid, Response))
        If rfDict Is Nothing OrElse rfDict.Count = 0 Then Return Nothing

        ' The first pass counts entries so the output list is allocated once. If every inner
        ' dictionary is empty, Nothing is returned and nothing is written.
        Dim totCount As Integer = 0
        For Each rfList As Dictionary(Of RFT, Response) In rfDict.Values
            totCount += rfList.Count
        Next

        If totCount = 0 Then Return Nothing

        Dim respList As New List(Of Pair(Of Guid, Response))(totCount)
        For Each rfList As Dictionary(Of RFT, Response) In rfDict.Values
            For Each kvp In rfList
                respList.Add(New Pair(Of Guid, Response)(kvp.Key.GUID, kvp.Value))
            Next
        Next

        Return respList
    End Function


#Region "Reference Resolution Methods"

    Public MustOverride Sub ResolveAllReferences()

    ''' <summary> Attempts to resolve all references for the given Constraint type. </summary>
    Public Overridable Sub ResolveConReferences(Of ConT As {Constraint})(ByVal conList As IReadOnlyKeyedCollection(Of Guid, ConT), _
                                                                            Optional ByVal resolveFunc As Converter(Of Guid, Guid) = Nothing)
        ' Does nothing once every archived reference has been resolved, or when nothing came
        ' from an archive.
        If _resData Is Nothing Then Return
        ResolveReferences(Of Constraint, ConT)(conList, _resData.Cons2Resolve, _conResps, resolveFunc)
    End Sub

    Public Overridable Sub ResolveSuboptDepReferences(Of SuboptDepT As {SuboptionDependency})(ByVal sodList As IReadOnlyKeyedCollection(Of Guid, SuboptDepT), _
                                                                                               Optional ByVal resolveFunc As Converter(Of Guid, Guid) = Nothing)
        If _resData Is Nothing Then Return
        ResolveReferences(Of SuboptionDependency, SuboptDepT)(sodList, _resData.SODs2Resolve, _sodResps, resolveFunc)
    End Sub

#End Region ' Reference Resolution Methods

#Region "Copying"

    Public Overridable Sub CopyAllData(ByVal from As ResponseSet)
        ' Clear resets the ID to -1, and it is not copied from the source. Annotations are not
        ' copied either.
        Clear()
        ' The target dictionaries were only cleared, not dropped, so a copy into an existing
        ' instance keeps that instance and its type.
        CopyResponses(from._conResps, _conResps)
        CopyResponses(from._sodResps, _sodResps)
        CopyTransResponses(from._transResps)
    End Sub

    Public MustOverride Function Clone(Optional copyUID As Boolean = False) As ResponseSet

#End Region ' Copying


#End Region

#Region "Friend Methods"

#Region "Limit Query Methods"

    ''' <summary> Query to see if any enabled limits have been violated. </summary>
    ''' <returns> True if some enabled limit has been violated, false otherwise </returns>
    ''' <remarks> Unoptimized feasibility limits are not considered to be violations. </remarks>
    Protected Overridable Function HasAnyLimitViolations(ByVal hardOnly As Boolean, ByVal includeSubsets As Boolean, ByVal checkCache As Boolean) As Boolean
        ' The cached slot is shared with the per-kind checks below, because each of them
        ' stores True in it whenever it finds a violation.
        If checkCache Then
            Dim cacheVal As Boolean? = LimitViolCacheVal(hardOnly, includeSubsets)
            If cacheVal.HasValue Then Return cacheVal.Value
        End If

        ' The per-kind checks get checkCache = False so they neither read nor write the slot
        ' while the combined answer is computed. Only the final result is stored. OrElse stops
        ' at the first kind that reports a violation.
        Dim hasAnyLims As Boolean = HasConstraintLimitViolations(hardOnly, includeSubsets, False) OrElse _
                                    HasPerformanceLimitViolations(hardOnly, includeSubsets, False) OrElse _
                                    HasReliabilityLimitViolations(hardOnly, includeSubsets, False) OrElse
                                    HasSuboptionDependencyViolations(hardOnly, includeSubsets, False) OrElse
                                    HasResourceLimitViolations(hardOnly, includeSubsets, False)

        If checkCache Then LimitViolCacheVal(hardOnly, includeSubsets) = hasAnyLims

        Return hasAnyLims
    End Function

    ''' <summary> Query to see if any enabled constraint limits have been violated. </summary>
    ''' <returns> True if any enabled constraint limit has been violated, false otherwise </returns>
    ''' <remarks> Unoptimized feasibility limits are not considered to be violations. </remarks>
    Protected Overridable Function HasConstraintLimitViolations(ByVal hardOnly As Boolean, ByVal includeSubsets As Boolean, ByVal checkCache As Boolean) As Boolean
        If _conResps Is Nothing Then Return False
        ' A cached False means no kind of limit is violated, so this kind cannot be either. A
        ' cached True cannot be trusted for this kind alone, so the loop still runs.
        If checkCache Then
            Dim cacheVal As Boolean? = LimitViolCacheVal(hardOnly, includeSubsets)
            If cacheVal.HasValue AndAlso Not cacheVal.Value Then Return False
        End If

        For Each kvp In _conResps
            If hardOnly Then
                If kvp.Key.SatisfiesAllHardLimits(kvp.Value, True) Then Continue For
            Else
                If kvp.Key.IsFullyFeasible(kvp.Value, True) Then Continue For
            End If

            ' A violation of any one kind makes the combined answer True, so storing it in the
            ' shared slot keeps HasAnyLimitViolations consistent.
            If checkCache Then LimitViolCacheVal(hardOnly, includeSubsets) = True

            Return True
        Next

        Return False
    End Function

    ''' <summary> Query to see if any enabled performance measure limits have been violated. </summary>
    ''' <returns> True if any enabled performance measure limit has been violated, false otherwise </returns>
    ''' <remarks> Unoptimized feasibility limits are not considered to be violations. </remarks>
    Protected Overridable Function HasPerformanceLimitViolations(ByVal hardOnly As Boolean, ByVal includeSubsets As Boolean, ByVal checkCache As Boolean) As Boolean
        Return False
    End Function

    ''' <summary> Query to see if any enabled reliability measure limits have been violated. </summary>
    ''' <returns> True if any enabled reliability measure limit has been violated, false otherwise </returns>
    ''' <remarks> Unoptimized feasibility limits are not considered to be violations. </remarks>
    Protected Overridable Function HasReliabilityLimitViolations(ByVal hardOnly As Boolean, ByVal includeSubsets As Boolean, ByVal checkCache As Boolean) As Boolean
        Return False
    End Function

    ''' <summary> Query to see if any enabled Suboption Dependency limits have been violated. </summary>
    ''' <returns> True if any enabled Suboption Dependency limit has been violated, false otherwise </returns>
    ''' <remarks> Unoptimized feasibility limits are not considered to be violations. </remarks>
    Protected Overridable Function HasSuboptionDependencyViolations(ByVal hardOnly As Boolean, ByVal includeSubsets As Boolean, ByVal checkCache As Boolean) As Boolean
        If _sodResps Is Nothing Then Return False
        ' Same cache rule as for constraints. Only a cached "no violation at all" allows an
        ' early return.
        If checkCache Then
            Dim cacheVal As Boolean? = LimitViolCacheVal(hardOnly, includeSubsets)
            If cacheVal.HasValue AndAlso Not cacheVal.Value Then Return False
        End If

        For Each kvp In _sodResps
            If hardOnly Then
                If kvp.Key.SatisfiesAllHardLimits(kvp.Value, True) Then Continue For
            Else
                If kvp.Key.IsFullyFeasible(kvp.Value, True) Then Continue For
            End If

            ' Any Suboption Dependency violation also makes the combined answer True.
            If checkCache Then LimitViolCacheVal(hardOnly, includeSubsets) = True

            Return True
        Next

        Return False
    End Function

    ''' <summary> Query to see if any enabled resource limits have been violated. </summary>
    ''' <returns> True if any enabled resource limit has been violated, false otherwise </returns>
    ''' <remarks> Unoptimized feasibility limits are not considered to be violations. </remarks>
    Protected Overridable Function HasResourceLimitViolations(ByVal hardOnly As Boolean, ByVal includeSubsets As Boolean, ByVal checkCache As Boolean) As Boolean
        Return False
    End Function

#End Region ' Limit Query Methods

#Region "Reference Resolution Methods"

    ''' <summary> Attempts to resolve all references for the given entity type, or type hierarchy.  </summary>
    ''' <typeparam name="ET1">The parent/grandparent type for the entity. </typeparam>
    ''' <typeparam name="ET2">The entity type that is being resolved (a subtype of ET1). </typeparam>
    ''' <param name="entList">The list of items for the given type from which to pull resolved items. </param>
    ''' <param name="resolveList">
    ''' The list to be resolved.  At the start of the resolution, it holds the items to be resolved. 
    ''' All successfully resolved items are removed from the list.  If the list is empty at the end of 
    ''' the resolution then it set to a null value to effectively indicate that all items have been resolved. 
    ''' </param>
    ''' <param name="respList">The list to which resolved references are moved.</param>
    ''' <returns>True if the list is completely resolved (IE resolveList reduced to null), false if there are unresolved items remaining.</returns>
    Protected Function ResolveReferences(Of ET1 As {IEntity}, ET2 As {ET1})(ByVal entList As IReadOnlyKeyedCollection(Of Guid, ET2), ByRef resolveList As IList(Of Pair(Of Guid, Response)),
                                            ByRef respList As Dictionary(Of ET1, Response), Optional ByVal resolveFunc As Converter(Of Guid, Guid) = Nothing) As Boolean

        If resolveList Is Nothing Then Return True
        ' With no entities to match, the list is left unchanged and the call reports that
        ' items are still unresolved.
        If entList.Count = 0 Then Return False

        If resolveFunc Is Nothing Then resolveFunc = AddressOf Common.Util.UtilFuncs.NullConverter(Of Guid, Guid)

        ' Walks backwards so that RemoveAt(i) only shifts entries that have already been
        ' visited. Entries whose GUID is not found stay in the list for a later call.
        For i As Integer = resolveList.Count - 1 To 0 Step -1
            Dim idPair As Pair(Of Guid, Response) = resolveList(i)
            ' resolveFunc maps the GUID stored in the archive to the GUID used for the lookup
            ' in entList.
            Dim id As Guid = resolveFunc(idPair.First)
            Dim entOut As ET2 = Nothing
            If Not entList.TryGetItem(id, entOut) Then Continue For

            ' respList is passed ByRef, so creating it here also sets the caller's field
            ' (_conResps or _sodResps).
            If respList Is Nothing Then respList = New Dictionary(Of ET1, Response)(resolveList.Count)
            respList.Item(entOut) = idPair.Second

            resolveList.RemoveAt(i)
        Next

        ' The list must be set to Nothing before the check on the next line, because
        ' IsFullyResolved treats a list as done only when it is Nothing. resolveList is ByRef
        ' to a field of _resData, so this also clears that field.
        If resolveList.Count = 0 Then resolveList = Nothing
        ' Precondition: _resData is not Nothing. The public Resolve*References methods return
        ' early when it is. After the last list resolves, _resData is dropped, and any later
        ' resolve call does nothing.
        If _resData.IsFullyResolved Then _resData = Nothing

        Return resolveList Is Nothing
    End Function

#End Region ' Reference Resolution Methods

#Region "String Methods"

    Protected Shared Function ComputeBuffer(ByVal leadingText As String, ByVal trailingText As String, Optional ByVal bufChar As Char = " "c, _
                                            Optional ByVal bufWdth As Integer = 100) As String

        ' Padding fills the line out to bufWdth. Example: bufWdth 100 with texts of 4 and 4
        ' characters gives 92 padding characters. At least one padding character is always
        ' kept so the two texts never run together, even if that makes the line longer than
        ' bufWdth.
        Dim bufLen As Integer = bufWdth - leadingText.Length - trailingText.Length
        If bufLen < 1 Then bufLen = 1
        Return New String(bufChar, bufLen)
    End Function

    Protected Shared Function ComputeBuffer(ByVal leadingText As String, ByVal trailingText As String, ByVal withLeadingTabs As String, Optional ByVal bufChar As Char = " "c, _
                                            Optional ByVal bufWdth As Integer = 100) As String

        ' The leading tabs also count toward the width. Example: 5-character tabs, "Cost" and
        ' "12.5" with bufWdth 100 give 87 spaces, and the whole line is exactly 100
        ' characters.
        Dim bufLen As Integer = bufWdth - leadingText.Length - trailingText.Length - withLeadingTabs.Length
        If bufLen < 1 Then bufLen = 1
        Return New String(bufChar, bufLen)
    End Function

    Protected Shared Function ComputeBuffer(ByVal leadingText As String, ByVal trailingText As String, ByVal numLeadingTabs As Integer, Optional ByVal bufChar As Char = " "c, _
                                            Optional ByVal bufWdth As Integer = 100) As String

        Return ComputeBuffer(leadingText, trailingText, TAB_LIST(numLeadingTabs), bufChar, bufWdth)
    End Function

    Protected Shared Function WriteLine(ByVal outTxt As StringBuilder, ByVal leadingTabs As String, ByVal leadingText As String, ByVal trailingText As String, _
                                        Optional ByVal bufChar As Char = " "c, Optional ByVal bufWdth As Integer = 100) As StringBuilder

        Return outTxt.Append(leadingTabs).Append(leadingText).Append(ComputeBuffer(leadingText, trailingText, leadingTabs, bufChar, bufWdth)).AppendLine(trailingText)
    End Function

    Protected Shared Function WriteLine(ByVal outTxt As StringBuilder, ByVal numLeadingTabs As Integer, ByVal leadingText As String, ByVal trailingText As String, _
                                        Optional ByVal bufChar As Char = " "c, Optional ByVal bufWdth As Integer = 100) As StringBuilder

        Return WriteLine(outTxt, TAB_LIST(numLeadingTabs), leadingText, trailingText, bufChar, bufWdth)
    End Function

#End Region ' String Methods

#End Region ' Friend Methods

#Region "Private Methods"

#Region "Limit Query Methods"

    ''' <summary>
    ''' Reads a two-bit slot of _hasViols, one slot per combination of flags. Offset = (hardOnly
    ''' ? 1 : 0) + (includeSubsets ? 2 : 0), so 0..3, and the slot sits at bit 2 * offset. Slot
    ''' values: 0 = not cached, 1 = violation, 2 = no violation. Example: hardOnly = True and
    ''' includeSubsets = True give offset 3, mask 192 and shift 6.
    ''' </summary>
    Protected Property LimitViolCacheVal(ByVal hardOnly As Boolean, ByVal includeSubsets As Boolean) As Boolean?
        Get
            Dim offset As Integer = (If(hardOnly, 1, 0) + If(includeSubsets, 2, 0))
            Dim val As Byte = _hasViols And BG_MASKS(offset)
            If val = 0 Then Return Nothing
            ' Shifting the masked bits back down gives 1 or 2. Example at offset 3: stored 64
            ' gives 64 >> 6 = 1, which is True; stored 128 gives 2, which is False.
            Return (val >> ((offset + offset) And 7)) = 1
        End Get
        Set(ByVal value As Boolean?)
            ' Nothing clears the slot back to "not cached". Example of storing False at offset
            ' 1: clear bits 2..3 with Not 12, then OR in 2 << 2 = 8.
            Dim newVal As Byte = If(value Is Nothing, CByte(0), If(value.Value, CByte(1), CByte(2)))
            Dim offset As Integer = (If(hardOnly, 1, 0) + If(includeSubsets, 2, 0))
            ' The "And 7" keeps the shift inside a byte. For offsets 0..3 it gives shifts of
            ' 0, 2, 4 and 6, which match BG_MASKS.
            _hasViols = (_hasViols And (Not BG_MASKS(offset))) Or (newVal << ((offset + offset) And 7))
        End Set
    End Property


#End Region ' Limit Query Methods

#Region "Member Functions"

#Region "Copying"

    Protected Overridable Sub Clear()
        ' Pending archive references are discarded, so later Resolve*References calls do
        ' nothing.
        If _resData IsNot Nothing Then
            _resData.Clear()
            _resData = Nothing
        End If
        ' The dictionaries are emptied but kept. Annotations are left unchanged.
        If _conResps IsNot Nothing Then _conResps.Clear()
        If _sodResps IsNot Nothing Then _sodResps.Clear()
        If _transResps IsNot Nothing Then _transResps.Clear()
        _hasViols = 0
        ResetID(-1)
    End Sub

    Private Shared Sub CopyResponses(Of KeyT, T)(ByVal fromDict As Dictionary(Of KeyT, T), ByRef toDict As Dictionary(Of KeyT, T))
        ' A source of Nothing makes the target Nothing, not an empty dictionary.
        If fromDict Is Nothing Then
            toDict = Nothing
            Return
        End If

        If toDict Is Nothing Then
            toDict = New Dictionary(Of KeyT, T)(fromDict)
        Else
            Common.Collections.UtilFuncs.CopyTo(fromDict, toDict)
        End If
    End Sub

    Private Shared Sub CopyFuncResponses(Of KeyT, T)(ByVal fromDict As Dictionary(Of [Function], Dictionary(Of KeyT, T)), ByRef toDict As Dictionary(Of [Function], Dictionary(Of KeyT, T)))
        If fromDict Is Nothing Then
            toDict = Nothing
            Return
        End If

        ' Each inner dictionary is copied into a new instance so the two sets do not share
        ' them. Add throws if the target already holds one of the keys.
        If toDict Is Nothing Then toDict = New Dictionary(Of [Function], Dictionary(Of KeyT, T))(fromDict.Count)
        For Each kvp As KeyValuePair(Of [Function], Dictionary(Of KeyT, T)) In fromDict
            toDict.Add(kvp.Key, New Dictionary(Of KeyT, T)(kvp.Value))
        Next
    End Sub

    Private Sub CopyTransResponses(ByVal fromDict As IDictionary(Of String, Double))
        ' A source of Nothing drops the target dictionary entirely.
        If fromDict Is Nothing Then
            _transResps = Nothing
            Return
        End If

        If _transResps Is Nothing Then
            _transResps = New Dictionary(Of String, Double)(fromDict.AsReadOnlyDictionary())
        Else
            Common.Collections.UtilFuncs.CopyTo(fromDict, _transResps)
        End If

    End Sub

#End Region ' Copying

#End Region ' Member Functions

#Region "Static Functions"

#Region "String Methods"

    Private Shared Sub WriteRespFuncData(ByVal outTxt As StringBuilder, ByVal respFunc As ResponseFunction, ByVal resp As Response, ByVal tabs As String, Optional ByVal bufWdth As Integer = 100)
        Dim units As String = String.Empty
        If Not String.IsNullOrEmpty(respFunc.Units) Then units = " (" & respFunc.Units & ")"
        outTxt.Append(tabs).Append(Common.Entities.UtilFuncs.TypeNameUpper(respFunc, "{0} ""{1}""")).Append(units).AppendLine(":")

        ' Precondition: resp is not Nothing. A key stored with a Nothing response fails here.
        Dim cumValues As IReadOnlyDateRangeMap(Of Double) = resp.CumulativeValues
        Dim optimized? As Boolean = CheckWasOptimized(respFunc.CumulativeResponseData)
        WriteRespFuncData(outTxt, respFunc, cumValues, optimized, "Cumulative", tabs, bufWdth)

        Dim perValues As IReadOnlyDateRangeMap(Of Double) = resp.PeriodValues
        optimized = CheckWasOptimized(respFunc.PeriodResponseData)
        WriteRespFuncData(outTxt, respFunc, perValues, optimized, "Per-Period", tabs, bufWdth)

        If Not resp.HasSingleValue Then Return
        Dim singleVal As Double = resp.SingularValue
        Dim singleValText As String = "Single Value Response ("
        ' The single value is reported as optimized only when the function uses it and its
        ' relative importance is not zero.
        If Not respFunc.UseSingleValueResponse OrElse respFunc.SingleValueRelativeImportance = 0.0 Then singleValText &= "not "
        singleValText &= "optimized)"
        WriteLine(outTxt, tabs & TAB_LIST(1), singleValText, singleVal.ToString, bufWdth:=bufWdth)
        outTxt.AppendLine()
    End Sub

    ''' <summary>
    ''' Returns a tri-state answer. True means at least one period has positive importance and
    ''' none has zero. Nothing means a mix of positive and zero, shown as "partially". False
    ''' covers everything else. Examples: {0.5, 0} gives Nothing, {0.5, 0.2} gives True, and an
    ''' empty map gives False. A negative importance counts as neither positive nor zero.
    ''' </summary>
    Private Shared Function CheckWasOptimized(ByVal respDat As IReadOnlyDictionary(Of DateRange, ResponseData)) As Boolean?
        Dim somePos As Boolean = False, someNoImportance As Boolean = False
        For Each kvp In respDat
            Dim relImp As Double = kvp.Value.RelativeImportance
            somePos = somePos OrElse (relImp > 0.0)
            someNoImportance = someNoImportance OrElse (relImp = 0.0)
        Next

        If somePos AndAlso someNoImportance Then Return Nothing
        Return somePos
    End Function

    Private Shared Sub WriteRespFuncData(ByVal outTxt As StringBuilder, ByVal respFunc As ResponseFunction, ByVal resps As IReadOnlyDateRangeMap(Of Double), _
                                         ByVal optimized? As Boolean, ByVal respType As String, ByVal tabs As String, Optional ByVal bufWdth As Integer = 100)

        If resps.Count = 0 Then Return
        outTxt.Append(tabs).Append(TAB_LIST(1)).Append(respType).Append(" Responses (")
        If Not optimized.HasValue Then
            outTxt.Append("partially ")
        ElseIf Not optimized.Value Then
            outTxt.Append("not ")
        End If
        outTxt.Append("optimized)")
        outTxt.AppendLine(":")
        For Each kvp In resps
            WriteLine(outTxt, tabs & TAB_LIST(2), kvp.Key.ToString(respFunc.DateDisplayFormat), kvp.Value.ToString, bufWdth:=bufWdth)
        Next
        outTxt.AppendLine()
    End Sub

#End Region ' String Methods

#End Region ' Static Methods

#End Region

#Region "Construction and Initialization"

#Region "Construction"

    Shared Sub New()
        EMPTY_PM_LIST = New List(Of PerformanceMeasure)
        EMPTY_RM_LIST = New List(Of ReliabilityMeasure)
        EMPTY_CON_LIST = New List(Of Constraint)
        EMPTY_REC_LIST = New List(Of Resource)
        EMPTY_SOD_LIST = New List(Of SuboptionDependency)
        EMPTY_FUNC_LIST = New List(Of [Function])
        EMPTY_FUNC_CACHE = New HashSet(Of [Function])
        EMPTY_TRANS_RESP_DICT = New Dictionary(Of String, Double)
        EMPTY_PM_DICT = New Dictionary(Of PerformanceMeasure, Response)
        EMPTY_RM_DICT = New Dictionary(Of ReliabilityMeasure, Response)
        EMPTY_CON_DICT = New Dictionary(Of Constraint, Response)
        EMPTY_SOD_DICT = New Dictionary(Of SuboptionDependency, Response)
        EMPTY_REC_DICT = New Dictionary(Of Resource, Response)
        BG_MASKS = {3, 12, 48, 192}

        Dim tabsList As New List(Of String)(11)
        tabsList.Add(ZERO_TABS)
        tabsList.Add(ONE_TAB)
        tabsList.Add(TWO_TABS)
        tabsList.Add(THREE_TABS)
        tabsList.Add(FOUR_TABS)
        tabsList.Add(FIVE_TABS)
        tabsList.Add(SIX_TAB)
        tabsList.Add(SEVEN_TABS)
        tabsList.Add(EIGHT_TABS)
        tabsList.Add(NINE_TABS)
        tabsList.Add(TEN_TABS)

        TAB_LIST = tabsList

    End Sub

    Protected Sub New()
        ' -1 is the "not yet numbered" evaluation number, matching Clear and the Deserialize
        ' default.
        MyBase.New(-1)
        Annotations = Nothing
    End Sub

    Protected Sub New(ByVal copy As ResponseSet, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID, False)
        Annotations = Nothing

        ' The dictionaries are copied into new instances, so later adds or removes on either
        ' set do not affect the other.
        If copy._transResps IsNot Nothing Then _transResps = New Dictionary(Of String, Double)(copy._transResps.AsReadOnlyDictionary())
        If copy._conResps IsNot Nothing Then _conResps = New UIDDictionary(Of Constraint, Response)(copy._conResps)
        If copy._sodResps IsNot Nothing Then _sodResps = New UIDDictionary(Of SuboptionDependency, Response)(copy._sodResps)

        ' The evaluation number is copied whether or not copyUID is set.
        ResetID(copy.ID)

        Annotations = copy.Annotations

    End Sub


#End Region ' Construction

#End Region ' Construction and Initialization


#Region "Nested Classes"

    ''' <summary>
    ''' Archived (GUID, Response) pairs waiting for their entities. A list set to Nothing means
    ''' that kind is fully resolved.
    ''' </summary>
    Private Class ResolveData
        Public Cons2Resolve As IList(Of Pair(Of Guid, Response))
        Public SODs2Resolve As IList(Of Pair(Of Guid, Response))

        Public Sub New()
        End Sub

        Public ReadOnly Property IsFullyResolved As Boolean
            Get
                If SODs2Resolve IsNot Nothing Then Return False
                If Cons2Resolve IsNot Nothing Then Return False

                Return True
            End Get
        End Property

        Public Sub Reduce(ByRef cont As IList(Of Pair(Of Guid, Response)))
            If cont IsNot Nothing AndAlso cont.Count = 0 Then cont = Nothing
        End Sub

        Public Sub Reduce()
            Reduce(Cons2Resolve)
            Reduce(SODs2Resolve)
        End Sub

        ''' <summary>
        ''' ByRef, so the caller's field is also set to Nothing.
        ''' </summary>
        Private Shared Sub Clear(ByRef cont As IList(Of Pair(Of Guid, Response)))
            If cont Is Nothing Then Return
            cont.Clear()
            cont = Nothing
        End Sub

        Public Sub Clear()
            Clear(Cons2Resolve)
            Clear(SODs2Resolve)
        End Sub

    End Class

#End Region ' Nested Classes

End Class

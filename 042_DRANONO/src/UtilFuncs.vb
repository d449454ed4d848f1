Option Strict On
Option Explicit On
Option Infer Off

''' <summary>
''' General purpose utility functions in the DRANONO namespace.
''' Created for 3.3.0.007.
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class UtilFuncs

#Region "Prefabricated Shared Fields"

  ''' <summary>
  ''' Shared empty argument array passed to PropertyInfo.GetValue. Only non-indexed properties are
  ''' read, so no index values are ever needed, and reusing one array avoids an allocation per
  ''' property.
  ''' </summary>
  Private Shared ReadOnly EMPTY_OBJS As Object() = {}

#End Region '"Prefabricated Shared Fields"

  ''' <summary>
  ''' Only shared members exist, so the private constructor keeps the class from being
  ''' instantiated.
  ''' </summary>
  Private Sub New()
  End Sub

  ''' <summary>Helper method to compute the number of dominating solutions in a given collection relative to a given response set.</summary>
  ''' <param name="rs">The response set that will be compared to response sets corresponding to each of the <paramref name="inSols"/>.</param>
  ''' <param name="inSols">The solutions whose response sets will be compared to that of the first solution. The response sets can be 
  ''' computed from the solutions via the <paramref name="rsExtractor"/>.</param>
  ''' <param name="rfgps">The (non-special) response function groups that will be used for the comparison.</param>
  ''' <param name="rsExtractor">Optional way to generate response sets from the SOSUpgradeConfiguration objects. If null, the result of the
  ''' method call <c>New SOSResponseSetExtractor()</c> is used.</param>
  ''' <returns>Number of solutions in <paramref name="inSols"/> that dominate the response set described by <paramref name="rs"/>.</returns>
  Public Shared Function CountDominating(ByVal rs As ResponseSet, ByVal inSols As Common.Collections.IReadOnlyList(Of SOSUpgradeConfiguration),
                                         ByVal rfgps As Common.Collections.IReadOnlyCollection(Of ResponseFunctionGroup),
                                         ByVal rsExtractor As IResponseSetExtractor) As Integer
    If (rsExtractor Is Nothing) Then
      '--- Use default response set extractor ---                          
      rsExtractor = New SOSResponseSetExtractor()
    End If
    ' The type-and-ID strings are built once, before the loop, and every solution is compared
    ' against the same key list. rfgps must not be Nothing because its Count is read.
    Dim rfgpTypeIDs As Common.Collections.List(Of String) = Common.Collections.UtilFuncs.Transform(rfgps, New Common.Collections.List(Of String)(rfgps.Count), New Func(Of ResponseFunctionGroup, String)(Function(ByVal rfGp As ResponseFunctionGroup) rfGp.GetTypeAndIDString))
    Dim retVal As Integer = 0
    For Each inSol As SOSUpgradeConfiguration In inSols
      Dim currRS As ResponseSet = rsExtractor(inSol, Nothing)
      ' rs is passed as the first argument, so a result of 1 means currRS dominates rs. Results
      ' of -1 (rs dominates) and 0 are not counted. An empty inSols returns 0.
      Dim dc As Integer = DominationCompare(rs, currRS, rfgpTypeIDs)
      If (dc = 1) Then
        retVal += 1
      End If
    Next inSol
    Return retVal
  End Function


  ''' <summary>
  ''' Convenience method for obtaining the IDs of the response function groups of a collection of solutions
  ''' </summary>
  ''' <param name="rfGps">List of solutions</param>
  ''' <returns>IList of RF group IDs in the solutions.</returns>
  ''' <remarks>Throws <c>ArgumentNullException</c> if <paramref name="rfGps"/> is null.</remarks>
  Public Shared Function GetRFGroupTypeIDs(ByVal rfGps As IEnumerable(Of ResponseFunctionGroup)) As Common.Collections.IList(Of String)
    ' The list is pre-sized from rfGps.Count. That enumerates rfGps once for the count and again
    ' for the transform, so a lazily computed sequence runs twice.
    Return Common.Collections.UtilFuncs.Transform(rfGps, New Common.Collections.List(Of String)(rfGps.Count), New Func(Of ResponseFunctionGroup, String)(Function(ByVal rfGp As ResponseFunctionGroup) rfGp.GetTypeAndIDString))
  End Function

  ''' <summary>
  ''' Compares <paramref name="rs1"/> with <paramref name="rs2"/> to determine if one dominates or the other (or neither dominates). 
  ''' This is a three-way comparison. Returns -1 if <paramref name="rs1"/> dominates <paramref name="rs2"/>, 1 if 
  ''' <paramref name="rs2"/> dominates <paramref name="rs1"/>, 0 if neither dominates.
  ''' </summary>
  ''' <param name="rs1">Response set</param>
  ''' <param name="rs2">Response set</param>
  ''' <param name="rfGps">Collection of RF Groups to consider</param>
  ''' <returns>-1 if <paramref name="rs1"/> dominates <paramref name="rs2"/>, 0 if neither dominates or 1 if
  ''' <paramref name="rs2"/> dominates <paramref name="rs1"/>.</returns>
  ''' <remarks>IDs of the RF groups are extracted from <paramref name="rfGps"/>.</remarks>
  Public Shared Function DominationCompare(ByVal rs1 As ResponseSet, ByVal rs2 As ResponseSet, ByVal rfGps As IEnumerable(Of ResponseFunctionGroup)) As Integer
    ' The same instance short-circuits to 0 before the ID list is built. A set never dominates
    ' itself.
    If (rs1 Is rs2) Then Return 0
    Return DominationCompare(rs1, rs2, GetRFGroupTypeIDs(rfGps))
  End Function

  ''' <summary>
  ''' Compares <paramref name="rs1"/> and <paramref name="rs2"/> to determine if one dominates or the other (or neither dominates). 
  ''' This is a three-way comparison. Returns -1 if <paramref name="rs1"/> dominates <paramref name="rs2"/>, 1 if 
  ''' <paramref name="rs2"/> dominates <paramref name="rs1"/>, 0 if neither dominates.
  ''' </summary>
  ''' <param name="rs1">Response set</param>
  ''' <param name="rs2">Response set</param>
  ''' <param name="rfGpTIDSs">Collection of RF Group type and id strings to consider</param>
  ''' <returns>-1 if <paramref name="rs1"/> dominates <paramref name="rs2"/>, 0 if neither dominates or 1 if
  ''' <paramref name="rs2"/> dominates <paramref name="rs1"/>.</returns>
  ''' <remarks></remarks>
  Public Shared Function DominationCompare(ByVal rs1 As ResponseSet, ByVal rs2 As ResponseSet, ByVal rfGpTIDSs As IEnumerable(Of String)) As Integer
    If (rs1 Is rs2) Then Return 0

    ' Feasibility decides first. A set with any limit violation loses to a set with none,
    ' whatever their response values are.
    Dim rs1FeasN As Boolean = Not rs1.HasAnyLimitViolations(True, True)
    Dim rs2FeasN As Boolean = Not rs2.HasAnyLimitViolations(True, True)
    '--- Check for set-level domination based on feasibility            
    If (rs1FeasN AndAlso Not rs2FeasN) Then Return -1
    If (rs2FeasN AndAlso Not rs1FeasN) Then Return 1

    '--- If neither is feasible (based on feasibility) then use the cumulative violation
    '--- to see if there is set-level domination
    If (Not rs1FeasN AndAlso Not rs2FeasN) Then
      ' When both sets are infeasible, the lower hard-only cumulative violation dominates. For
      ' example, 2.5 against 4.0 returns -1. Equal violations fall through to the per-group
      ' comparison.
      Dim rs1CV As Double = rs1.CumulativeViolation(ResponseFunction.HardnessCalcEnum.HardOnly, True, True)
      Dim rs2CV As Double = rs2.CumulativeViolation(ResponseFunction.HardnessCalcEnum.HardOnly, True, True)
      If (rs1CV < rs2CV) Then Return -1
      If (rs2CV < rs1CV) Then Return 1
    End If

    '--- At this point, no domination among the sets themselves; walk through the response functions and record for
    '--- each that the response set wins or loses (or ties)
    Dim rfGpT As Integer = 0
    ' An empty ID list, or a tie in every group, leaves rfGpT at 0, so equal sets do not
    ' dominate each other.
    For Each rfGpTID As String In rfGpTIDSs
      Dim respVal1 As Double = rs1(rfGpTID)
      Dim respVal2 As Double = rs2(rfGpTID)
      ' Larger values win here: respVal1 > respVal2 counts as a win for rs1 (-1). For example,
      ' (5,3) against (4,3) gives -1 then 0 and returns -1. (5,2) against (4,3) gives -1 then 1
      ' and returns 0.
      Dim currRFGp As Integer = If((respVal1 > respVal2), -1, If((respVal1 < respVal2), 1, 0))
      If (rfGpT = 0) Then                                                  'no win or loss recorded for a response function yet
        rfGpT = currRFGp
      Else                                                                 'Something already recorded as a win or loss
        If (currRFGp = -rfGpT) Then Return 0                               '...so if this response function gives the complement of that, then no domination
      End If
    Next

    '--- At this point we've detected domination of one set by the other (if no domination, we already would have returned 0
    '--- inside the for loop) If are here, can return rfGpT, which picks up the won/tied/lost sense of the sets involved.
    Return rfGpT
  End Function

  ''' <summary>
  ''' Utility function intended for the unpacking of Tracked Design Option Set Types to be active within the main MOO algorithms for the
  ''' purposes of EPC population generation, intended to be extensible to multiple types.
  ''' </summary>
  ''' <typeparam name="ET">Type of element in Tracked Design Option Set Type upon which comparison will occur.</typeparam>
  ''' <param name="from">Extraction source. Relies upon the <see cref="Common.Identified.IUniquelyIdentified">identified</see> interface,
  ''' but easily may be mutated to other data types, as it only uses the GUID field of data type.</param>
  ''' <returns>GUID value determined by the element state.</returns>
  ''' <remarks>Implemented for arbitrary types with GUID tags.</remarks>
  Public Shared Function GuidExtractor(Of ET As Common.Identified.IUniquelyIdentified)(ByVal from As ET) As Guid
    ' Only the GUID is read, so this works as a key selector for any IUniquelyIdentified
    ' element.
    Return from.GUID
  End Function

  ''' <summary>
  ''' Utility function that returns the name of the final entry of the given list to be used as a base name.
  ''' </summary>
  ''' <typeparam name="T">Type of element in <paramref name="src"/></typeparam>
  ''' <param name="src">Collection whose final entry supplies the name</param>
  ''' <param name="baseIfSrcEmpty">Name to return if <paramref name="src"/> is empty.</param>
  ''' <returns>The string ID of the final entry of <paramref name="src"/>.</returns>
  ''' <remarks>If <paramref name="src"/> is empty, returns <paramref name="baseIfSrcEmpty"/>.</remarks>
  Public Shared Function CreateBaseName(Of T As Common.Identified.IStringIdentified)(ByVal src As Common.Collections.IReadOnlyList(Of T), ByVal baseIfSrcEmpty As String) As String
    ' The empty check comes before indexing, so src.Count - 1 is never -1.
    If (src.Count = 0) Then Return baseIfSrcEmpty

    Return src(src.Count - 1).StringID
  End Function

  ''' <summary>
  ''' Ensures that all properties marked for comparison in <paramref name="toCompare"/> are equal. 
  ''' </summary>
  ''' <typeparam name="T">Type of objects that can be compared.</typeparam>
  ''' <param name="o1">Reference object.</param>
  ''' <param name="o2">Object to compare for equality to the first one</param>
  ''' <param name="toCompare">Collection of property names that should be compared. Only exact (case-sensitive, punctuation-sensitive) matched
  ''' are considered.</param>
  ''' <param name="comparers">Optional mapping of properties onto a comparer that can compare the underlying object. If a property is omitted from this
  ''' mapping, the value <c>System.Collections.Generic.EqualityComparer(Of Object).Default</c> is used.</param>
  ''' <returns>True if all properties in <paramref name="toCompare"/> are specifically equal between <paramref name="o1"/> and <paramref name="o2"/>.</returns>
  ''' <remarks>Routine returns true if <paramref name="o1"/> and <paramref name="o2"/> are the same object (Object.ReferenceEquals(o1, o2) returns true), or
  ''' if all of the properties are the same. </remarks>
  Public Shared Function SpecificPropertyEquals(Of T As Class)(ByVal o1 As T, ByVal o2 As T, ByVal toCompare As Common.Collections.IReadOnlyCollection(Of String),
                                                               Optional ByVal comparers As Common.Collections.IReadOnlyDictionary(Of String, IEqualityComparer) = Nothing _
                                                               ) As Boolean
    ' The same reference, including both being Nothing, is equal without any reflection.
    If (Object.ReferenceEquals(o1, o2)) Then Return True

    ' GetProperties returns public properties only. Names in toCompare that match no public
    ' property are simply not compared.
    For Each aProperty As System.Reflection.PropertyInfo In GetType(T).GetProperties()
      If (Not toCompare.Contains(aProperty.Name)) OrElse (Not aProperty.CanRead) OrElse aProperty.GetGetMethod(True).IsStatic OrElse (aProperty.GetIndexParameters().Count > 0) Then
        '--- Property not marked for comparison, cannot be read, or is static or indexed, so cannot be compared in the manner we
        '--- we are about to perform.
        Continue For
      End If
      Dim v1 As Object = aProperty.GetValue(o1, EMPTY_OBJS)
      Dim v2 As Object = aProperty.GetValue(o2, EMPTY_OBJS)
      ' A value that is Nothing on one side only is unequal, and Nothing on both sides is equal,
      ' all without calling a comparer.
      If (v1 Is Nothing) AndAlso (Not v2 Is Nothing) Then Return False
      If (v2 Is Nothing) AndAlso (Not v1 Is Nothing) Then Return False
      If (v1 Is Nothing) AndAlso (v2 Is Nothing) Then Continue For
      '--- If here, both v1 and v2 are not Nothing

      Dim geq As IEqualityComparer = Nothing
      ' The comparer is looked up by the exact property name. A missing entry, or a Nothing
      ' value, falls back to default equality, which for types without an Equals override means
      ' reference equality.
      If (comparers IsNot Nothing) Then comparers.TryGetValue(aProperty.Name, geq)
      If (geq Is Nothing) Then
        geq = EqualityComparer(Of Object).Default
      End If
      If (Not geq.Equals(v1, v2)) Then Return False
    Next aProperty

    '--- If here, all properties compared as equal, so true is returned.
    Return True
  End Function

  ''' <summary>
  ''' Convenience function for extracting a generic List of ID's from the serialization source.
  ''' </summary>
  ''' <param name="from">Deserialization input archiving node.</param>
  ''' <param name="tag">Tag desired to extract from the node.</param>
  ''' <param name="nodeName">Name of the node, which is what will be references in the event of a name collision.</param>
  ''' <param name="errLog">Log for recording deserialization errors. May be null.</param>
  ''' <param name="defDesc">Description of default object used for descriptive feedback in log.</param>
  ''' <returns>ID list from individual node.</returns>
  ''' <remarks>Implemented for arbitrary types that implement the ICollection(Of Guid) interface..</remarks>
  Public Shared Function ExtractIDList(ByVal from As Common.Serialization.IInputArchiveNode, ByVal tag As String, ByVal nodeName As String,
                                       Optional errLog As Common.Logging.Log = Nothing,
                                       Optional defDesc As String = "") As ICollection(Of Guid)
    ' A new empty List is created as the default on every call, so no two calls share one
    ' default instance.
    Return Common.Serialization.UtilFuncs.ExtractObject(Of ICollection(Of Guid))(from, tag, New Common.Collections.List(Of Guid)(), errLog, nodeName, defDesc)
  End Function

  ''' <summary>
  ''' Convenience function for extracting a generic Dictionary of ID's (type Guid) to ValT values from the serialization source.
  ''' </summary>
  ''' <typeparam name="ValT">Data type of the mapped to values.</typeparam>
  ''' <param name="from">Deserialization input archiving node.</param>
  ''' <param name="tag">Tag desired to extract from the node.</param>
  ''' <param name="nodeName">Name of the node, which is what will be references in the event of a name collision.</param>
  ''' <param name="errLog">Log for recording deserialization errors. May be null.</param>
  ''' <param name="defDesc">Description of default object used for descriptive feedback in log.</param>
  ''' <returns>Dictionary of Guids to values of type ValT.</returns>
  ''' <remarks>Implemented for arbitrary types that implement the ICollection(Of Guid) interface..</remarks>
  Public Shared Function ExtractIDDictionary(Of ValT)(ByVal from As Common.Serialization.IInputArchiveNode, ByVal tag As String, ByVal nodeName As String,
                                                      Optional errLog As Common.Logging.Log = Nothing,
                                                      Optional defDesc As String = "") As IDictionary(Of Guid, ValT)
    ' A new empty Dictionary is created as the default on every call, so no two calls share one
    ' default instance.
    Return Common.Serialization.UtilFuncs.ExtractObject(Of IDictionary(Of Guid, ValT))(from, tag, New Common.Collections.Dictionary(Of Guid, ValT)(), errLog, nodeName, defDesc)
  End Function

  ''' <summary>
  ''' Used for resolution of references to entities, particularly when deserializing them.
  ''' </summary>
  ''' <typeparam name="KeyT">Type of key used for searching for the required entity.</typeparam>
  ''' <typeparam name="EntT">Type of the required entity object.</typeparam>
  ''' <typeparam name="ValT">Type of returned element.</typeparam>
  ''' <param name="src">Collection in which to find the entity object.</param>
  ''' <param name="key">Key value used to extract object from collection.</param>
  ''' <param name="ent">Entity reference object.</param>
  ''' <param name="seeker">Used to get the type of object that called reference resolution (used for reporting errors)</param>
  ''' <returns>True if the entity was found, false if it was referenced but was never defined (an error condition).</returns>
  ''' <remarks>Implemented for arbitrary source Dictionary and entity object type.</remarks>
  Public Shared Function ResolveReference(Of KeyT, EntT, ValT As EntT)(ByVal src As Common.Collections.IReadOnlyKeyedCollection(Of KeyT, ValT), ByVal key As KeyT,
                                                                       ByRef ent As EntT, ByVal seeker As Common.Identified.IStringIdentified) As Boolean
    ' ent is assigned only when the key is found. On False it keeps whatever value the caller
    ' passed in, so the return value must be checked.
    Dim retVal As ValT = Nothing
    If Not src.TryGetItem(key, retVal) Then
      Return False
    Else
      ent = retVal
      Return True
    End If
  End Function

  ''' <summary>
  ''' Force the order of the objects in <paramref name="l2"/> to be the same as in <paramref name="order"/>.
  ''' </summary>
  ''' <typeparam name="T">Type of object whose order is to be set.</typeparam>
  ''' <param name="order">Order that is desired.</param>
  ''' <param name="l2">List that should be edited to have the same order as <paramref name="order"/>.</param>
  ''' <remarks>Intended for use when the <paramref name="order"/>'ing collection does not have an inherent ordering scheme, such as a list or loaded from
  ''' a tree-style collection. If <paramref name="order"/> is null, then returns without comment. Will also return without error if an object in <paramref name="order"/>
  ''' is not present in <paramref name="l2"/> -- no error is thrown here, but expect some order-based check to trigger some sort of failure at some point.</remarks>
  Public Shared Sub MatchOrder(Of T As Common.Identified.IUniquelyIdentified)(ByVal order As IEnumerable(Of Guid), ByVal l2 As Common.Collections.IList(Of T))
    ' A Nothing order leaves l2 untouched. l2 itself must not be Nothing.
    If (order Is Nothing) Then Return

    ' Invariant: the slots before writeIndex already hold the order's matched items in sequence.
    ' Example: l2 = [C,A,B] and order = [A,B,C]. A moves to 0 giving [A,C,B]; B moves to 1
    ' giving [A,B,C]; C already matches, and writeIndex ends at 3.
    Dim writeIndex As Integer = 0
    For Each oe As Guid In order
      ' Once every slot is placed, any remaining order entries are ignored.
      If (writeIndex >= l2.Count) Then Exit For                         'no more objs to order

      '--- Try to advance the writeIndex by the number of objects in 
      '----(after writeIndex) that match the current id in order
      If (l2(writeIndex).GUID = oe) Then                                'the object at the current write index matches the next one in the desired order, so advance the writeIndex
        writeIndex += 1
      Else                                                              'the object at the write index doesn't match the next in the desired order, so search the rest of l2 for the first match and move it to writeIndex
        ' Only slots after writeIndex are searched, so placed items never move. A GUID in order
        ' that is absent from l2 leaves writeIndex unchanged. Items of l2 not named in order end
        ' up after the placed ones, in their original relative order.
        For srchIdx As Integer = (writeIndex + 1) To (l2.Count - 1)
          If (l2(srchIdx).GUID = oe) Then
            Dim currWriteObj As T = l2(writeIndex)
            Dim matchedObj As T = l2(srchIdx)
            ' srchIdx is always greater than writeIndex, so the removal does not shift the
            ' target slot before the insert.
            l2.RemoveAt(srchIdx)
            l2.Insert(writeIndex, matchedObj)
            writeIndex += 1
            Exit For
          End If
        Next
      End If
    Next
  End Sub

  ''' <summary>
  ''' Groups the timeframe ranges greedily. Each range not yet claimed becomes a key, and its
  ''' value lists the later unclaimed ranges whose suboption, for every option in upgrades,
  ''' IsSameTechnology as the key's. Later ranges are compared to the key only, not to each other.
  ''' Every range appears exactly once, either as a key or as a member.
  ''' </summary>
  Public Shared Function DetermineGroupedTimePeriods(Of OptionT As TechnologyOption, SuboptT As TechnologySuboption, VariableT As TechnologyVariable
                                                     )(ByVal tfp As ITimeframeProvider, ByVal upgrades As Common.Collections.IReadOnlyDictionary(Of OptionT, IReadOnlyDateRangeMap(Of SuboptT)),
                                                       ByVal variables As Common.Collections.IReadOnlyDictionary(Of VariableT, IReadOnlyDateRangeMap(Of Double))
                                                       ) As IReadOnlyDateRangeMap(Of DRANONO.DateRange())
    Dim tfranges As Common.Collections.IReadOnlySortedIndexSet(Of DateRange) = tfp.EnumerateTimeframeRanges()
    Dim groupedTimeRanges As New DateRangeMap(Of DateRange())(tfranges.Count, True)

    ' A single range forms its own group with an empty match array. No ranges gives an empty
    ' map.
    If tfranges.Count = 1 Then
      groupedTimeRanges.Add(tfranges(0), {})
      Return groupedTimeRanges
    ElseIf tfranges.Count < 1 Then
      Return groupedTimeRanges
    End If

    Dim usedTimeRanges As New DateRangeMap(Of Integer)(True)
    For i As Integer = 0 To tfranges.Count - 1
      Dim timerange As DateRange = tfranges(i)
      If usedTimeRanges.ContainsKey(timerange) Then Continue For
      ' The capacity is the most later ranges that could possibly match.
      Dim matchingIntervals As New Common.Collections.List(Of DateRange)(tfranges.Count - i - 1)

      For j As Integer = i + 1 To tfranges.Count - 1
        Dim nextTimeRange As DateRange = tfranges(j)
        If usedTimeRanges.ContainsKey(nextTimeRange) Then Continue For

        ' With an empty upgrades collection nothing can fail, so every later range folds into
        ' the first range.
        Dim allAttvTechnologiesMatch As Boolean = True

        ' Time Period groups design option technologies based on options, attributes and variables.

        ' Check if technology option & attributes tracked by the upgrades match within timeranges
        For Each dvtstpair As KeyValuePair(Of OptionT, IReadOnlyDateRangeMap(Of SuboptT)) In upgrades

          Dim technologySuboptionsMap As IReadOnlyDateRangeMap(Of SuboptT) = dvtstpair.Value

          ' If Technology Options & attributes don't match loop to next set of conditions
          If Not technologySuboptionsMap(nextTimeRange).IsSameTechnology(technologySuboptionsMap(timerange)) Then
            allAttvTechnologiesMatch = False
            Exit For
          End If
        Next

        If allAttvTechnologiesMatch Then
          matchingIntervals.Add(nextTimeRange)
          ' Only the key matters; the map is used as a set of ranges already claimed.
          usedTimeRanges.Add(nextTimeRange, 0)
        End If
      Next
      groupedTimeRanges.Add(timerange, matchingIntervals.ToArray())
    Next
    Return groupedTimeRanges
  End Function

  ''' <summary>
  ''' Since there is no way to guarantee that a "standalone" factory, measure or variable having the same GUID will
  ''' not be added to a meta-model, yet be functionally different, this class is provided to resolve reference to
  ''' an entity defined elsewhere in the meta-model rather than the ones that are earily deserialized that serve as
  ''' reference targets. Only the id properties are used for resolving the reference; the actual underlying type for
  ''' parameters such as AllowedUpgradesMap isn't used at all (so failing to resolve types inside of it isn't an issue).
  ''' </summary>
  Public Class CustomSerializationBinder
    Inherits Common.Serialization.RestrictedSerializationBinder

    ''' <summary>
    ''' One legacy type name is redirected to DateRangeMap(Of Double). Every other name is
    ''' resolved by its assembly-qualified name, and bound only where a file may hold that type.
    ''' </summary>
    Public Overrides Function BindToType(ByVal assmName As String, ByVal typeName As String) As Type
      ' The match is exact and case-sensitive. In CLR type names, "+" separates a nested type
      ' from the type that contains it.
      If (typeName = "DRANONO.Response+Map") Then
        Return GetType(DateRangeMap(Of Double))
      Else
        Dim retVal As Type = Type.GetType(typeName & ", " & assmName)
        ' Type.GetType returns Nothing when the type cannot be found. Throwing here stops
        ' deserialization with the type and assembly named, instead of binding to Nothing.
        If (retVal Is Nothing) Then
          Throw New TypeLoadException("Unable to load type with name """ & typeName & """ and assembly name """ & assmName & """.")
        Else
          Return Allowed(retVal)
        End If
      End If
    End Function

  End Class

End Class

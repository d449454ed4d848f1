' Defines an abstract base for objects that map a raw response value onto a normalized scale,
' given a response function and its data, and that report normalized values at a response's limit
' and objective. Subclasses supply Normalize, Support, ValueAtLimit and ValueAtObjective. The base
' builds a NormalizerCurve over a span derived from the data and compares instances through Entity
' equality. A nested generic ParameterPackManager stores subclass parameter packs in three-level
' tables, keyed first by response-function type or GUID, then by stiffness level, then by
' value-beyond-objective. Lookups try the GUID table, then the most specific matching type, then
' caller-supplied defaults, and remember each result per response function under a lock.
Imports C = Common
Imports DA = System.ComponentModel.DataAnnotations
Imports Common.Entities
Imports Common.Curves
Imports Common.Reflection
Imports Common.Identified
Imports Common.Collections
Imports Common.Util
Imports Common.Databinding
Imports DRANONO.ResponseFunction

''' <summary>
''' An <see cref="Normalizer"/> constructs a normalized value of a response
''' by providing the response with a meaningful domain. In DRANONO-AC responses
''' are normalized to the range (-1,+1).
''' </summary>
<C.Util.TypeName("normalizer")>
Public MustInherit Class Normalizer
  Inherits Common.Entities.Entity

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of Normalizer)(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' Provides a normalized response.  The normalized response is typically expected to be in the range of (-1,+1).
  ''' </summary>
  ''' <param name="response">The response (not normalized)</param>
  ''' <param name="respFunc">The response function to consider when normalizing a response value</param>
  ''' <param name="respData">Supporting response data needed for information</param>
  ''' <returns>The normalized result</returns>
  Public MustOverride Function Normalize(response As Double, respFunc As ResponseFunction, respData As ResponseData) As Double


  ''' <summary>
  ''' For a given response function and the data associated with that response, this method returns
  ''' a tuple containing the normalized limit and objective values.
  ''' </summary>
  ''' <param name="forRespFunc">The response function</param>
  ''' <returns>Normalized limit and objective values <c>(limit, objective)</c></returns>
  Default Public MustOverride ReadOnly Property Support(forRespFunc As ResponseFunction,
                                                stiffness As ResponseFunction.StiffnessLevel,
                                                valBeyObj As ResponseFunction.ValueBeyondObjective) _
    As Pair(Of Double, Double)

  Public MustOverride ReadOnly Property ValueAtObjective(forRespFunc As ResponseFunction,
                                                         stiffness As ResponseFunction.StiffnessLevel,
                                                         valBeyObj As ResponseFunction.ValueBeyondObjective) _
    As Double

  Public MustOverride ReadOnly Property ValueAtLimit(forRespFunc As ResponseFunction,
                                                     stiffness As ResponseFunction.StiffnessLevel,
                                                     valBeyObj As ResponseFunction.ValueBeyondObjective) _
    As Double

  ''' <summary>
  ''' Creates a curve representing this <c>Normalizer</c>
  ''' </summary>
  ''' <param name="respFunc">The response function for which to create the curve</param>
  ''' <param name="respData">The response data to for which to create the curve</param>
  ''' <param name="lowerBound">The lower bound of the normalizer curve</param>
  ''' <param name="upperBound">The upper bound of the normalizer curve</param>
  ''' <returns>An <see cref="ICurve"/></returns>
  Public Overridable Function CreateCurve(respFunc As ResponseFunction,
                                      respData As ResponseData,
                                      lowerBound As Double,
                                      upperBound As Double) _
    As ICurve
    ' The bounds are passed through unchanged, so their ordering and width are whatever the caller
    ' chose.
    Return New NormalizerCurve(Me, respFunc, respData, lowerBound, upperBound)
  End Function


  ''' <summary>
  ''' Creates a curve representing this <c>Normalizer</c>
  ''' </summary>
  ''' <param name="respFunc">The response function for which to create the curve</param>
  ''' <param name="respData">The response data to for which to create the curve</param>
  ''' <returns>An <see cref="ICurve"/></returns>
  Public Overridable Function CreateCurve(respFunc As ResponseFunction,
                                  respData As ResponseData) _
    As ICurve

    ' Widens the span between limit and objective by its own width on each side, whichever of the
    ' two is larger. Example: limit 10 and objective 4 give ll 4, ul 10 and delta 6, so the curve
    ' spans -2 to 16. When limit equals objective, delta is 0 and both bounds collapse onto that
    ' value.
    Dim ll As Double = Math.Min(respData.Limit, respData.Objective)
    Dim ul As Double = Math.Max(respData.Limit, respData.Objective)
    Dim delta As Double = ul - ll

    Return New NormalizerCurve(Me, respFunc, respData, ll - delta, ul + delta)

  End Function

  ''' <summary>
  ''' Normalizer adds no state of its own to compare. After the reference and type checks, the
  ''' result is whatever Entity.Equals decides with the same idMap, so a subclass that adds fields
  ''' has to compare them in its own override.
  ''' </summary>
  Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean

    If other Is Me Then Return True

    Dim oNorm As Normalizer = TryCast(other, Normalizer)
    If oNorm Is Nothing Then Return False

    If Not MyBase.Equals(other, idMap) Then Return False

    Return True

  End Function

  ''' <summary>
  ''' Follows the same pattern as Equals, handing over to Entity's NonGUIDEquals once other is known
  ''' to be a Normalizer of any subclass.
  ''' </summary>
  Public Overrides Function NonGUIDEquals(other As Common.Identified.IUniquelyIdentified) As Boolean
    If other Is Me Then Return True
    Dim oNorm As Normalizer = TryCast(other, Normalizer)
    If oNorm Is Nothing Then Return False
    Return MyBase.NonGUIDEquals(other)
  End Function

#Region " Construction & Cloning "

  Protected Sub New(Optional name As String = "")
    MyBase.New(name, True, True)
  End Sub

  ''' <summary>
  ''' copyUID is forwarded to the Entity copy constructor and defaults to True.
  ''' </summary>
  Protected Sub New(copy As Normalizer, Optional copyUID As Boolean = True)
    MyBase.New(CType(copy, Entity), copyUID)
  End Sub

#End Region

#Region " Pack Management "

  ''' <summary>
  ''' Manages several sets of Parameter packs that vary by two criteria:<br/>
  ''' -Stiffness of Limit<br/>
  ''' -Value Beyond Objective<br/>
  ''' 
  ''' "Type" packs hang off a Response Function Type, such as Boolean, Normal, Fuzzy, etc.
  ''' "RF" packs hang off a specific instance of a Response Function, such as Quality, Health, Maintenance, etc.
  ''' </summary>
  Protected Class ParameterPackManager(Of PackT)

#Region " State "

    ''' <summary>
    ''' Set of "Type Packs"
    ''' </summary>
    Private _typePacks As New Dictionary(Of System.Type, Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, PackT)))
    ''' <summary>
    ''' Set of "RF Packs"
    ''' </summary>
    Private _rfPacks As New Dictionary(Of Guid, Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, PackT)))

    ''' <summary>
    ''' Maps a response function instance, with initial capacity 20, to resolved results, and keeps
    ''' the Boolean that says whether a specific pack was found or the default was used. Only the
    ''' private GetParameters fills it, and nothing updates it when the pack tables change, so
    ''' ClearParamCache must follow any edit to them.
    ''' </summary>
    Private _paramCache As New UIDDictionary(Of ResponseFunction, Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, Pair(Of Boolean, PackT))))(20)

#End Region

#Region " Access "

    Default Public ReadOnly Property Parameters(respFunc As ResponseFunction,
                                        respData As ResponseData,
                                        defaults As IReadOnlyDictionary(Of StiffnessLevel, IReadOnlyDictionary(Of ValueBeyondObjective, PackT))) _
      As PackT
      Get
        ' Takes the stiffness and value-beyond-objective from respData, then follows the same
        ' cached resolution path as the next overload.
        Return Me(respFunc, respData.LimitStiffness, respData.ValueBeyondObjective, defaults)
      End Get
    End Property

    Default Public ReadOnly Property Parameters(respFunc As ResponseFunction,
                                        stiff As StiffnessLevel,
                                        valBeyObj As ValueBeyondObjective,
                                        defaults As IReadOnlyDictionary(Of StiffnessLevel, IReadOnlyDictionary(Of ValueBeyondObjective, PackT))) _
      As PackT
      Get
        ' Drops the found flag and returns only the pack, so a pack taken from defaults looks the
        ' same here as a specific one.
        Return GetParameters(respFunc, stiff, valBeyObj, defaults).Second
      End Get
    End Property

    Default Public ReadOnly Property Parameters(forType As System.Type,
                                        stiff As StiffnessLevel,
                                        valBeyObj As ValueBeyondObjective,
                                        defaults As IReadOnlyDictionary(Of StiffnessLevel, IReadOnlyDictionary(Of ValueBeyondObjective, PackT))) _
      As PackT
      Get
        ' Resolves by type alone: no cache, no GUID table, straight into the type-hierarchy
        ' search.
        Return GetParameters_T(forType, stiff, valBeyObj, defaults).Second
      End Get
    End Property

    ''' <summary>
    ''' Two-level lookup inside one key's table. A missing stiffness or value-beyond-objective level
    ''' yields (False, defaults(stiff)(valBeyObj)). Because defaults is indexed directly, it must
    ''' hold every combination that can be requested; a Dictionary-backed defaults throws
    ''' KeyNotFoundException otherwise.
    ''' </summary>
    Public Function GetParameters(from As Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, PackT)),
                                  stiff As StiffnessLevel, valBeyObj As ValueBeyondObjective,
                                  defaults As IReadOnlyDictionary(Of StiffnessLevel, IReadOnlyDictionary(Of ValueBeyondObjective, PackT))) _
      As Pair(Of Boolean, PackT)
      Dim byVBO As Dictionary(Of ValueBeyondObjective, PackT) = Nothing
      If Not from.TryGetValue(stiff, byVBO) Then
        Return New Pair(Of Boolean, PackT)(False, defaults(stiff)(valBeyObj))
      End If

      Dim p As PackT = Nothing
      If Not byVBO.TryGetValue(valBeyObj, p) Then
        Return New Pair(Of Boolean, PackT)(False, defaults(stiff)(valBeyObj))
      End If

      Return Common.Util.UtilFuncs.MakePair(True, p)

    End Function

    Public Property RespFuncPacks As Dictionary(Of Guid, Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, PackT)))
      Get
        ' Hands out the live table, so edits made through it take effect at once for lookups that
        ' are not already cached.
        Return _rfPacks
      End Get
      Set(value As Dictionary(Of Guid, Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, PackT))))
        ' Replaces the table without clearing the cache, so earlier resolutions stay in force
        ' until ClearParamCache.
        _rfPacks = value
      End Set
    End Property

    Public Property TypePacks As Dictionary(Of System.Type, Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, PackT)))
      Get
        Return _typePacks
      End Get
      Set(value As Dictionary(Of System.Type, Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, PackT))))
        _typePacks = value
      End Set
    End Property

    Public Function HasSpecificParameters(respFunc As ResponseFunction,
                                          stiff As StiffnessLevel,
                                          valBeyObj As ValueBeyondObjective) _
      As Boolean
      ' Consults only the GUID table for this response function. It is True when that entry has
      ' any values for stiff, and type packs are never checked.
      Return HasSpecificParameters(Of Guid)(respFunc.GUID, stiff, valBeyObj, _rfPacks)
    End Function

    Public Function HasSpecificParameters(forType As System.Type,
                                          stiff As StiffnessLevel,
                                          valBeyObj As ValueBeyondObjective) _
      As Boolean
      ' Checks only the exact type key. Packs registered for ancestor types, which GetParameters_T
      ' would still find, give False here.
      Return HasSpecificParameters(Of System.Type)(forType, stiff, valBeyObj, _typePacks)
    End Function

    Public Sub ClearParamCache()
      ' Takes the same lock as the private GetParameters, so clearing cannot interleave with a
      ' resolution in progress.
      SyncLock _paramCache
        _paramCache.Clear()
      End SyncLock
    End Sub

    Public Sub ClearAllData()
      ' Clears the current tables in place, so a dictionary handed in through the RespFuncPacks or
      ' TypePacks setter is emptied for everyone holding it.
      _rfPacks.Clear()
      _typePacks.Clear()
      ClearParamCache()
    End Sub

#End Region

#Region " Equality "

    Public Overrides Function Equals(obj As Object) As Boolean

      If obj Is Me Then Return True

      Dim opm As ParameterPackManager(Of PackT) = TryCast(obj, ParameterPackManager(Of PackT))
      If opm Is Nothing Then Return False

      ' Hands over to the = operator, so both tables must match key for key, GUIDs included.
      Return Me = opm

    End Function

    Public Function NonGUIDEquals(other As ParameterPackManager(Of PackT)) As Boolean

      If other Is Me Then Return True

      ' Type packs are compared key for key, the same way the = operator compares them.
      If Not Common.Collections.UtilFuncs.ItemDictionaryEquality(Of System.Type, Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, PackT)), Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, PackT)))(_typePacks, other._typePacks, StiffDictionaryComparer.INSTANCE) Then Return False

      ' Response-function packs ignore their GUID keys here. The counts must agree, and each
      ' per-stiffness table of this instance must equal some table in other. One table in other
      ' may serve as the match for several of this instance's tables.
      If _rfPacks.Count <> other._rfPacks.Count Then Return False

      For Each byStiff1 In _rfPacks.Values
        Dim found As Boolean = False
        For Each byStiff2 In other._rfPacks.Values
          If StiffDictionaryComparer.INSTANCE.Equals(byStiff1, byStiff2) Then
            found = True
            Exit For
          End If
        Next
        If Not found Then Return False
      Next

      Return True

    End Function

    Public Shared Operator =(o1 As ParameterPackManager(Of PackT), o2 As ParameterPackManager(Of PackT)) As Boolean

      If o1 Is o2 Then Return True

      ' Compares both tables with ItemDictionaryEquality, using StiffDictionaryComparer for the
      ' per-stiffness values, which in turn compares the innermost tables with
      ' VBODictionaryComparer.
      If Not Common.Collections.UtilFuncs.ItemDictionaryEquality(Of System.Type, Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, PackT)), Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, PackT)))(o1._typePacks, o2._typePacks, StiffDictionaryComparer.INSTANCE) Then Return False
      If Not Common.Collections.UtilFuncs.ItemDictionaryEquality(Of Guid, Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, PackT)), Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, PackT)))(o1._rfPacks, o2._rfPacks, StiffDictionaryComparer.INSTANCE) Then Return False

      Return True

    End Operator

    Public Shared Operator <>(o1 As ParameterPackManager(Of PackT), o2 As ParameterPackManager(Of PackT)) As Boolean
      Return Not (o1 = o2)
    End Operator

#End Region

#Region " Caching "

    Private Property CachedParams(respFunc As ResponseFunction, stiff As StiffnessLevel, valBeyObj As ValueBeyondObjective) _
      As Pair(Of Boolean, PackT)
      Get
        ' Returns Nothing when any of the three levels is missing. A stored entry whose First is
        ' False holds a pack that came from defaults.
        Dim byStiff As Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, Pair(Of Boolean, PackT))) = Nothing
        If _paramCache.TryGetValue(respFunc, byStiff) Then
          Dim byVBO As Dictionary(Of ValueBeyondObjective, Pair(Of Boolean, PackT)) = Nothing
          If byStiff.TryGetValue(stiff, byVBO) Then
            Dim res As Pair(Of Boolean, PackT) = Nothing
            byVBO.TryGetValue(valBeyObj, res)
            Return res
          End If
        End If
        Return Nothing
      End Get
      Set(value As Pair(Of Boolean, PackT))
        ' Builds missing levels lazily, each with initial capacity 3, and overwrites any earlier
        ' entry for the same response function, stiffness and value-beyond-objective.
        Dim byStiff As Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, Pair(Of Boolean, PackT))) = Nothing
        If Not _paramCache.TryGetValue(respFunc, byStiff) Then
          byStiff = New Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, Pair(Of Boolean, PackT)))(3)
          _paramCache.Add(respFunc, byStiff)
        End If
        Dim byVBO As Dictionary(Of ValueBeyondObjective, Pair(Of Boolean, PackT)) = Nothing
        If Not byStiff.TryGetValue(stiff, byVBO) Then
          byVBO = New Dictionary(Of ValueBeyondObjective, Pair(Of Boolean, PackT))(3)
          byStiff.Add(stiff, byVBO)
        End If
        byVBO(valBeyObj) = value
      End Set
    End Property

#End Region

#Region " Helpers - Access "

    Private Function HasSpecificParameters(Of KeyT)(key As KeyT,
                                                    stiff As StiffnessLevel,
                                                    valBeyObj As ValueBeyondObjective,
                                                    inDict As Dictionary(Of KeyT, Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, PackT)))) _
      As Boolean

      ' The answer depends only on whether key maps to a table that contains stiff.
      Dim byStiff As Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, PackT)) = Nothing
      If Not inDict.TryGetValue(key, byStiff) Then Return False
      Return byStiff.ContainsKey(stiff)

    End Function

#End Region

#Region " Helpers - Access "

    Private Function GetParameters(respFunc As ResponseFunction,
                                   stiff As StiffnessLevel, valBeyObj As ValueBeyondObjective,
                                   defaults As IReadOnlyDictionary(Of StiffnessLevel, IReadOnlyDictionary(Of ValueBeyondObjective, PackT))) _
      As Pair(Of Boolean, PackT)
      ' Inside the lock, a cached entry with a pack is returned unchanged. Otherwise the GUID
      ' table is tried, then the type search on respFunc's runtime type, and the result is cached
      ' whether or not it came from defaults. Because defaults are cached too, a later call for
      ' the same respFunc, stiffness and value-beyond-objective gets the first call's pack even
      ' with different defaults, until ClearParamCache.
      SyncLock _paramCache
        Dim cache As Pair(Of Boolean, PackT) = CachedParams(respFunc, stiff, valBeyObj)
        If cache.Second IsNot Nothing Then
          Return cache
        End If
        Dim res As Pair(Of Boolean, PackT) = GetParameters_R(respFunc, stiff, valBeyObj, defaults)
        If Not res.First Then
          res = GetParameters_T(respFunc.GetType, stiff, valBeyObj, defaults)
        End If
        CachedParams(respFunc, stiff, valBeyObj) = res
        Return res
      End SyncLock
    End Function

    Private Function GetParameters_T(forType As System.Type,
                                   stiff As StiffnessLevel, valBeyObj As ValueBeyondObjective,
                                   defaults As IReadOnlyDictionary(Of StiffnessLevel, IReadOnlyDictionary(Of ValueBeyondObjective, PackT))) _
      As Pair(Of Boolean, PackT)

      ' Tries the exact type key first and returns at once if it holds the requested combination.
      Dim byStiff As Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, PackT)) = Nothing
      If _typePacks.TryGetValue(forType, byStiff) Then
        Dim res As Pair(Of Boolean, PackT) = GetParameters(byStiff, stiff, valBeyObj, defaults)
        If res.First Then Return res
      End If

      Dim rType As System.Type = Nothing
      Dim rVal As PackT = Nothing

      ' Scans every type key that forType IsA and keeps the pack from the most derived key that
      ' resolves the combination.
      For Each indPair In _typePacks

        If Not Common.Reflection.UtilFuncs.IsA(forType, indPair.Key, False) Then Continue For

        ' A key replaces the current choice only if it IsA the chosen type. Example: with packs
        ' for Base and Mid, where forType derives from Mid and Mid from Base, Mid wins in either
        ' iteration order. If Base comes first it is replaced by Mid; if Mid comes first, Base is
        ' skipped.
        If rType IsNot Nothing AndAlso
           Not Common.Reflection.UtilFuncs.IsA(indPair.Key, rType, False) Then Continue For

        Dim res As Pair(Of Boolean, PackT) = GetParameters(indPair.Value, stiff, valBeyObj, defaults)

        ' Only keys that actually hold the combination can become rType, so a less derived type
        ' that has the entry can still win over a more derived one that lacks it.
        If res.First Then
          rType = indPair.Key
          rVal = res.Second
        End If

      Next

      If rType IsNot Nothing Then
        Return Common.Util.UtilFuncs.MakePair(True, rVal)
      End If

      ' No matching type holds the entry, so the defaults pack is returned with First False.
      Return New Pair(Of Boolean, PackT)(False, defaults(stiff)(valBeyObj))
    End Function

    Private Function GetParameters_R(respFunc As ResponseFunction,
                                   stiff As StiffnessLevel, valBeyObj As ValueBeyondObjective,
                                   defaults As IReadOnlyDictionary(Of StiffnessLevel, IReadOnlyDictionary(Of ValueBeyondObjective, PackT))) _
      As Pair(Of Boolean, PackT)
      Dim byStiff As Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, PackT)) = Nothing
      ' A respFunc with no GUID entry, or one lacking the requested combination, gets First False,
      ' which makes the caller fall through to the type search.
      If _rfPacks.TryGetValue(respFunc.GUID, byStiff) Then
        Return GetParameters(byStiff, stiff, valBeyObj, defaults)
      End If
      Return New Pair(Of Boolean, PackT)(False, defaults(stiff)(valBeyObj))
    End Function

#End Region

#Region " Helpers - Cloning "

    Private Sub CopyPDict(Of KeyT)(from As IReadOnlyDictionary(Of KeyT, Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, PackT))),
                                  ByRef into As Dictionary(Of KeyT, Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, PackT))))
      ' Copies the outer table and each per-stiffness table. The innermost value-beyond-objective
      ' tables and the packs stay shared with the source, so editing an inner table through the
      ' copy also changes the original. ByRef lets the method replace the target field.
      into = New Dictionary(Of KeyT, Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, PackT)))(from.Count)
      For Each [byType] In from
        into.Add([byType].Key, New Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, PackT))([byType].Value))
      Next
    End Sub

#End Region

#Region " Construction & Cloning "

    Public Sub New()
    End Sub

    Public Sub New(copy As ParameterPackManager(Of PackT))
      ' The field initializers have already run; their empty tables are replaced here. The cache
      ' is not copied and starts empty.
      CopyPDict(copy._typePacks, _typePacks)
      CopyPDict(copy._rfPacks, _rfPacks)
    End Sub

#End Region

#Region " Helpers - StiffDictionaryComparer "

    Private Class StiffDictionaryComparer
      Implements IEqualityComparer(Of Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, PackT)))

      Public Shared ReadOnly INSTANCE As StiffDictionaryComparer = New StiffDictionaryComparer()

      Public Sub New()
      End Sub

      Public Overloads Function Equals(x As Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, PackT)),
                              y As Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, PackT))) _
        As Boolean _
        Implements IEqualityComparer(Of Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, PackT))).Equals
        ' Compares per-stiffness tables by their keys, handing each nested value-beyond-objective
        ' table to VBODictionaryComparer.
        Return Common.Collections.UtilFuncs.ItemDictionaryEquality(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, PackT), Dictionary(Of ValueBeyondObjective, PackT))(x, y, VBODictionaryComparer.INSTANCE)
      End Function

      Public Overloads Function GetHashCode(obj As Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, PackT))) As Integer _
        Implements IEqualityComparer(Of Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, PackT))).GetHashCode
        Return obj.GetHashCode()
      End Function

    End Class

    Private Class VBODictionaryComparer
      Implements IEqualityComparer(Of Dictionary(Of ValueBeyondObjective, PackT))

      Public Shared ReadOnly INSTANCE As VBODictionaryComparer = New VBODictionaryComparer()

      Public Sub New()
      End Sub

      Public Overloads Function Equals(x As Dictionary(Of ValueBeyondObjective, PackT),
                              y As Dictionary(Of ValueBeyondObjective, PackT)) _
        As Boolean _
        Implements IEqualityComparer(Of Dictionary(Of ValueBeyondObjective, PackT)).Equals
        ' At the innermost level, Nothing is passed as the comparer, so the packs themselves are
        ' compared however ItemDictionaryEquality handles a missing comparer.
        Return Common.Collections.UtilFuncs.ItemDictionaryEquality(Of ValueBeyondObjective, PackT, PackT)(x, y, Nothing)
      End Function

      Public Overloads Function GetHashCode(obj As Dictionary(Of ValueBeyondObjective, PackT)) As Integer _
        Implements IEqualityComparer(Of Dictionary(Of ValueBeyondObjective, PackT)).GetHashCode
        Return obj.GetHashCode()
      End Function

    End Class

#End Region

  End Class

#End Region

End Class

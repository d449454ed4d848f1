' Picks a serializer type by application version from a registry that subclasses fill in
' `LoadAllSerializers`, and delegates `Save` and `ConvertToArchive` to it. Each call creates a
' fresh serializer instance through reflection, passing this object's `Filename` as the argument
' list. While a delegated call runs, the chosen serializer's progress events are relayed as this
' object's own progress. They are detached in a Finally block. `Serialize` itself is not used on
' this path.
Imports Common.Logging
Imports Common.Util
Imports Common.Exceptions

Public MustInherit Class VersionDispatchSerializer
    Inherits BasicSerializerImpl

    ''' <summary>
    ''' Sorted ascending by Version, so the last value is the newest serializer. The index logic in
    ''' `GetSerializerType` relies on this order.
    ''' </summary>
    Private _serializers As New SortedList(Of Version, Type)
    ''' <summary>
    ''' When True, a request newer than every registered version falls back to the newest serializer
    ''' instead of failing.
    ''' </summary>
    Private _allowOverage As Boolean = False
    ''' <summary>
    ''' Holds the serializer created by the latest `ConvertToArchive` call and is replaced on each
    ''' call. `Save` uses a local instead.
    ''' </summary>
    Private _chosen As ISerializer = Nothing

    Public Sub New()
        Me.New(String.Empty)
    End Sub

    Public Sub New(ByVal fileName As String)
        MyBase.New(fileName, Nothing)
        ' Runs from the constructor, so the registry is filled before any `Save` or
        ' `ConvertToArchive` call.
        LoadAllSerializers()
    End Sub

    ''' <summary>
    ''' Registering a version that is already present replaces its type. Null types and types that
    ''' are not ISerializer are rejected here, so later creation can be cast to ISerializer.
    ''' </summary>
    Public Overridable Sub AddSerializer(ByVal ver As Version, ByVal serType As Type)
        If serType Is Nothing Then
            Throw New ApplicationError("An attempt was made to register a null serializer in a version dispatch serializer.")
        End If
        If Not Common.Reflection.UtilFuncs.IsA(serType, GetType(ISerializer), False) Then
            Throw New ApplicationError("An attempt was made to register a serializer of type """ & serType.FullName & """ in the version dispatcher which does not inherit from ISerializer.")
        End If
        _serializers(ver) = serType
    End Sub

    ''' <summary>
    ''' Empty by default. Overrides call `AddSerializer` for each supported version.
    ''' </summary>
    Public Overridable Sub LoadAllSerializers()
    End Sub

    Public Property AllowVersionOverage As Boolean
        Get
            Return _allowOverage
        End Get
        Set(value As Boolean)
            _allowOverage = value
        End Set
    End Property

    Public Overrides Function Save(ByVal typeTag As Object, ByVal from As ISerializable, Optional ByVal asAppVersion As Version = Nothing) As Log
        Dim s As ISerializer = Nothing
        Try
            ' A failure while creating the serializer is returned as an error log, not thrown.
            s = CreateSerializer(asAppVersion, Filename)
        Catch t As Exception
            Return New Log(LogCategories.Error, "Unable to get a serializer to save " & Filename & ".  An exception was caught reading: " & Common.Exceptions.UtilFuncs.ExtractFullMessage(t, True, False) & ".")
        End Try
        ' Nothing means no registered version fits `asAppVersion`.
        If s Is Nothing Then
            Return New Log(LogCategories.Error, "Unable to find a serializer suitable to save """ & typeTag?.ToString() & """ information for application version " & asAppVersion?.ToString() & ".")
        End If
        ' Handlers are attached only for this call. The Finally block detaches them even if `Save`
        ' throws, so the dispatched serializer keeps no handler pointing back here.
        ForwardProgressEvents(s)
        Try
            Return s.Save(typeTag, from, asAppVersion)
        Finally
            DetachProgressEvents(s)
        End Try
    End Function

    Public Overridable Function CreateSerializer(ByVal forAppVersion As Version, ByVal ParamArray args() As Object) As ISerializer
        Dim s As Type = GetSerializerType(forAppVersion)
        If s Is Nothing Then
            Return Nothing
        End If
        Return Common.Reflection.UtilFuncs.CreateObjectInstance(Of ISerializer)(s, args)
    End Function

    Public Overrides Function ConvertToArchive(ByVal typeTag As Object, ByVal native As Object, ByVal appVer As Version, Optional ByVal errLog As Log = Nothing) As Pair(Of Archive, Log)
        Try
            ' The same `Filename` is passed on, so the dispatched serializer works on this
            ' object's file.
            _chosen = CreateSerializer(appVer, Filename)
        Catch s As Exception
            ' Creates a log when none was passed, then records the failure. The pair returned
            ' carries a Nothing archive.
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            errLog.AddEntry(LogCategories.Error, "Unable to get a serializer to load """ & Filename & """ for application version " & appVer?.ToString() & ".  An exception was caught reading: """ & Common.Exceptions.UtilFuncs.ExtractFullMessage(s, True, False) & """.", Nothing)
            Return Common.Util.UtilFuncs.MakePair(Of Archive, Log)(Nothing, errLog)
        End Try
        If _chosen Is Nothing Then
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            errLog.AddEntry(LogCategories.Error, "Unable to find a serializer suitable to load """ & typeTag?.ToString() & """ information for application version " & appVer?.ToString() & ".", Nothing)
            Return Common.Util.UtilFuncs.MakePair(Of Archive, Log)(Nothing, errLog)
        End If
        ForwardProgressEvents(_chosen)
        Try
            Return _chosen.ConvertToArchive(typeTag, native, appVer, errLog)
        Finally
            DetachProgressEvents(_chosen)
        End Try
    End Function

    ''' <summary>
    ''' A null version picks the newest serializer. With one entry, for example 2.0: a request for
    ''' 1.5 gets it, because 2.0 &gt;= 1.5, while a request for 3.0 gets Nothing unless overage is
    ''' allowed. With several entries, a search result equal to `Count` is treated as past the
    ''' newest version.
    ''' </summary>
    Protected Overridable Function GetSerializerType(ByVal asAppVersion As Version) As Type
        If _serializers.Count = 0 Then
            Return Nothing
        ElseIf asAppVersion Is Nothing Then
            Return _serializers.Values(_serializers.Count - 1)
        ElseIf _serializers.Count = 1 Then
            If _allowOverage Then
                Return _serializers.Values(0)
            ElseIf _serializers.Keys(0) >= asAppVersion Then
                Return _serializers.Values(0)
            Else
                Return Nothing
            End If
        Else
            Dim s As Pair(Of Integer, Boolean) = Common.Collections.UtilFuncs.BinarySearch(Of Version)(_serializers.Keys, asAppVersion, 0, Integer.MaxValue)
            If s.First = _serializers.Count Then
                Return If(_allowOverage, _serializers.Values(_serializers.Count - 1), Nothing)
            Else
                Return _serializers.Values(s.First)
            End If
        End If
    End Function

    Protected Overrides Function Serialize(ByVal typeTag As Object, ByVal native As Object, Optional ByVal errLog As Log = Nothing) As Log
        ' `Save` and `ConvertToArchive` are overridden to delegate, so reaching this method
        ' throws.
        Throw New ApplicationError("The Serialize method of the VersionDispatchSerializer should never get called.  It is specialized to prevent that.  The Serialize call should happen on the serializer dispatched to.")
    End Function

    Private Sub ForwardProgressEvents(ByVal from As ISerializer)
        AddHandler from.MaxChanged, AddressOf DispatchedMaxChanged
        AddHandler from.MinChanged, AddressOf DispatchedMinChanged
        AddHandler from.ProgressChanged, AddressOf DispatchedProgressChanged
    End Sub

    Private Sub DetachProgressEvents(ByVal from As ISerializer)
        RemoveHandler from.MaxChanged, AddressOf DispatchedMaxChanged
        RemoveHandler from.MinChanged, AddressOf DispatchedMinChanged
        RemoveHandler from.ProgressChanged, AddressOf DispatchedProgressChanged
    End Sub

    ''' <summary>
    ''' Copies the dispatched serializer's Max onto this object, so listeners see its range.
    ''' </summary>
    Private Sub DispatchedMaxChanged(ByVal who As Object, ByVal args As EventArgs)
        SetMax(DirectCast(who, ISerializer).Max, True)
    End Sub

    Private Sub DispatchedMinChanged(ByVal who As Object, ByVal args As EventArgs)
        SetMin(DirectCast(who, ISerializer).Min, True)
    End Sub

    ''' <summary>
    ''' Relays both the current progress value and its user state.
    ''' </summary>
    Private Sub DispatchedProgressChanged(ByVal who As Object, ByVal args As Common.Progress.ProgressChangedEventArgs)
        SetCurrent(args.CurrentProgress, args.UserState, True)
    End Sub
End Class

' Keeps an ordered history of IterationData grouped by iteration number, guarded by one recursive
' reader/writer lock. Two parallel deques hold the groups and their iteration numbers at matching
' indices, kept ascending by a binary search that also yields insertion points. Writes go through
' protected Add, Remove and Clear, and Add ends with a trim that drops the lowest iterations once
' HistoryLength is set, so the set acts as a sliding window. Some readers lock per call, while
' AllData and Iterations expect callers to bracket use with LockForReading and ReleaseReadingLock.
Imports Common
Imports Common.Collections
Imports Common.Identified
Imports Common.Util
Imports Common.Serialization
Imports Common.Logging

Public Class IterationDataSet : Inherits BasicStringAndUniquelyIdentified : Implements Serialization.ISerializable : Implements ISOSEntity, IDisposable
#Region "ISerializable"

    Public Event Deserializing As ISerializable.DeserializingEventHandler Implements ISerializable.Deserializing
    Public Event Serializing As ISerializable.SerializingEventHandler Implements ISerializable.Serializing

#End Region 'ISerializable

#Region "Public Properties"

    Public ReadOnly Property SystemOfSystems As SystemOfSystems Implements ISOSEntity.SystemOfSystems
        Get
            Return m_sos
        End Get
    End Property

    ''' <summary>
    ''' A timeout of -1 waits without limit, following the ReaderWriterLockSlim convention; hold
    ''' this while enumerating AllData or Iterations, which return the live deques, and pair each
    ''' call with ReleaseReadingLock.
    ''' </summary>
    Public Sub LockForReading(Optional timeout As Integer = -1)
        m_dataLock.TryEnterReadLock(timeout)
    End Sub

    Public Sub ReleaseReadingLock()
        m_dataLock.ExitReadLock()
    End Sub

    ''' <summary>
    ''' Each element lists every item sharing one iteration, ascending by iteration; index i matches
    ''' Iterations(i).
    ''' </summary>
    Public ReadOnly Property AllData As IReadOnlyDeque(Of List(Of IterationData))
        Get
            Return m_data
        End Get
    End Property

    ''' <summary>
    ''' Scans every group under the read lock and stops at the first item whose configurations
    ''' contain upgConfig; an empty set gives False.
    ''' </summary>
    Public ReadOnly Property Contains(upgConfig As SOSUpgradeConfiguration) As Boolean
        Get
            m_dataLock.EnterReadLock()
            Try
                For Each currList As List(Of IterationData) In AllData
                    For Each currData As IterationData In currList
                        If currData.Configurations.Contains(upgConfig) Then Return True
                    Next
                Next
                Return False
            Finally
                m_dataLock.ExitReadLock()
            End Try
        End Get
    End Property

    Public Overridable Sub ResolveAllReferences()
        For Each currList As List(Of IterationData) In m_data
            For Each currData As IterationData In currList
                currData.ResolveAllReferences()
            Next
        Next
    End Sub

    Public ReadOnly Property Iterations As IReadOnlyList(Of Integer)
        Get
            Return m_iterations
        End Get
    End Property

    ''' <summary>
    ''' The deques are ascending, so Last is the highest; an empty set gives -1 instead of throwing.
    ''' </summary>
    Public ReadOnly Property HighestIteration As Integer
        Get
            m_dataLock.EnterReadLock()
            Try
                Return If(m_iterations.Count = 0, -1, m_iterations.Last())
            Finally
                m_dataLock.ExitReadLock()
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the stored group list itself, or Nothing when the set is empty.
    ''' </summary>
    Public ReadOnly Property HighestIterationData As IReadOnlyList(Of IterationData)
        Get
            m_dataLock.EnterReadLock()
            Try
                Return If(m_data.Count = 0, Nothing, m_data.Last())
            Finally
                m_dataLock.ExitReadLock()
            End Try
        End Get
    End Property

    Public ReadOnly Property LowestIteration As Integer
        Get
            m_dataLock.EnterReadLock()
            Try
                Return If(m_iterations.Count = 0, -1, m_iterations.First())
            Finally
                m_dataLock.ExitReadLock()
            End Try
        End Get
    End Property

    Public ReadOnly Property LowestIterationData As IReadOnlyList(Of IterationData)
        Get
            m_dataLock.EnterReadLock()
            Try
                Return If(m_data.Count = 0, Nothing, m_data.First())
            Finally
                m_dataLock.ExitReadLock()
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when the iteration has no group, e.g. asking for 7 when the iterations are
    ''' 2, 5 and 9.
    ''' </summary>
    Public ReadOnly Property DataItems(iteration As Integer) As IReadOnlyList(Of IterationData)
        Get
            m_dataLock.EnterReadLock()
            Try
                Dim res As Pair(Of Integer, Boolean) = SearchData(iteration)

                If Not res.Second Then Return Nothing

                Return m_data(res.First)
            Finally
                m_dataLock.ExitReadLock()
            End Try
        End Get
    End Property

    ''' <summary>
    ''' SearchData takes its own read lock, but the returned index only stays valid while no writer
    ''' runs.
    ''' </summary>
    Public ReadOnly Property IndexOf(iteration As Integer) As Integer
        Get
            Dim result As Pair(Of Integer, Boolean) = SearchData(iteration)
            If Not result.Second Then Return -1
            Return result.First
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            m_dataLock.EnterReadLock()
            Try
                Return m_data.Count
            Finally
                m_dataLock.ExitReadLock()
            End Try
        End Get
    End Property


#End Region 'Public Properties

#Region "Public Methods"

    Public Overridable Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity Implements ISOSEntity.Clone
        Return New IterationDataSet(Me, forSOS, copyUID)
    End Function

    ''' <summary>
    ''' Only the lock is owned here; the flag is set even when disposing is False, so any later call
    ''' does nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not m_disposedValue Then
            If disposing Then m_dataLock.Dispose()
        End If

        m_disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region 'Public Methods

#Region "Protected Methods"
    ''' <summary>
    ''' Lets subclasses group several changes under one write lock; the recursive policy lets Add,
    ''' Remove and Clear re-enter it while it is held.
    ''' </summary>
    Protected Sub LockForWriting(Optional timeout As Integer = -1)
        m_dataLock.TryEnterWriteLock(timeout)
    End Sub

    Protected Sub ReleaseWritingLock()
        m_dataLock.ExitWriteLock()
    End Sub

    ''' <summary>
    ''' Nothing is ignored. Each stored group holds at least one item because an item is always
    ''' appended right after its list is created.
    ''' </summary>
    Protected Sub Add(data As IterationData)
        If data Is Nothing Then Return
        Dim current As List(Of IterationData) = Nothing
        m_dataLock.EnterWriteLock()
        Try
            Dim iteration As Integer = data.Iteration
            Dim res As Pair(Of Integer, Boolean) = SearchData(iteration)
            ' A new iteration gets a list at the insertion point in both deques, keeping them
            ' aligned; e.g. iterations 2, 5, 9 plus 7 gives (2, False) and then 2, 5, 7, 9.
            If Not res.Second Then
                current = New List(Of IterationData)(1)
                m_data.Insert(res.First, current)
                m_iterations.Insert(res.First, iteration)
            Else
                current = m_data(res.First)
            End If
            current.Add(data)
        Finally
            ' The trim runs in Finally, so it happens even if the insertion throws; with
            ' HistoryLength 3 the example above would then drop iteration 2.
            TrimTheDeque()
            m_dataLock.ExitWriteLock()
        End Try
    End Sub

    Protected Function Remove(iteration As Integer) As Boolean
        m_dataLock.EnterWriteLock()
        Try
            Dim res As Pair(Of Integer, Boolean) = SearchData(iteration)

            If Not res.Second Then Return False

            If res.First >= m_data.Count Then Return False

            m_data.RemoveAt(res.First)
            m_iterations.RemoveAt(res.First)
            Return True
        Finally
            m_dataLock.ExitWriteLock()
        End Try
    End Function

    Protected Sub Clear()
        m_dataLock.EnterWriteLock()
        Try
            m_data.Clear()
            m_iterations.Clear()
        Finally
            m_dataLock.ExitWriteLock()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike Remove, this also empties the group list itself, so a list obtained earlier from
    ''' DataItems or AllData is left empty.
    ''' </summary>
    Protected Sub Clear(iteration As Integer)
        m_dataLock.EnterWriteLock()
        Try
            Dim res As Pair(Of Integer, Boolean) = SearchData(iteration)

            If Not res.Second Then Return

            m_data(res.First).Clear()
            m_data.RemoveAt(res.First)
            m_iterations.RemoveAt(res.First)
        Finally
            m_dataLock.ExitWriteLock()
        End Try
    End Sub

    ''' <summary>
    ''' -1 means unlimited; any other value caps how many iterations are kept, and the lowest are
    ''' dropped first. Setting it trims at once under the write lock.
    ''' </summary>
    Protected Property HistoryLength As Integer
        Get
            Return m_histLen
        End Get
        Set(value As Integer)
            m_dataLock.EnterWriteLock()
            Try
                If m_histLen = value Then Return
                m_histLen = value
                ' Reserves room for one group beyond the cap, because Add inserts before trimming
                ' and so briefly holds HistoryLength + 1 groups.
                m_data.Reserve(m_histLen + 1)
                TrimTheDeque()
            Finally
                m_dataLock.ExitWriteLock()
            End Try
        End Set
    End Property

#End Region 'Protected Methods

#Region "Private Methods"
    ''' <summary>
    ''' Binary search on each group's first Iteration, returning (index, True) when found and
    ''' otherwise (insertion index, False). It can take the read lock even under a caller's write
    ''' lock because the lock allows recursion.
    ''' </summary>
    Private Function SearchData(iteration As Integer) As Pair(Of Integer, Boolean)
        m_dataLock.EnterReadLock()
        Try
            If (m_data.Count = 0) Then Return MakePair(0, False)
            Dim first As Integer = 0, last As Integer = m_data.Count - 1
            ' The order rests on each group's first item keeping the Iteration it had when added;
            ' the ends are checked first so the loop only searches strictly inside.
            Dim firstVal As Integer = m_data(0).First.Iteration
            If iteration < firstVal Then Return MakePair(0, False)
            If iteration = firstVal Then Return MakePair(0, True)
            Dim lastVal As Integer = m_data.Last.First.Iteration
            If iteration > lastVal Then Return MakePair(last + 1, False)
            If iteration = lastVal Then Return MakePair(last, True)

            'iteration must be greater than m_data[first][0].Iteration and less than m_data[last][0].Iteration
            While first < last
                ' The slash is floating division, so Truncate floors the midpoint. Searching 7 in
                ' 2, 5, 9, 14: pivot 1 (5 < 7) sets first to 2; pivot 2 (9) sets last to 2; the
                ' loop exits with (2, False), the slot before 9.
                Dim pivot As Integer = CInt(Math.Truncate(first + (last - first) / 2))
                Dim pivotVal As Integer = m_data(pivot).First.Iteration
                If (pivotVal < iteration) Then
                    first = pivot + 1
                Else
                    If pivotVal = iteration Then Return MakePair(pivot, True)
                    last = pivot
                End If
            End While
            'at this point, first == last so...
            firstVal = m_data(first).First.Iteration
            Return MakePair(first, iteration = firstVal)
        Finally
            m_dataLock.ExitReadLock()
        End Try
    End Function

    ''' <summary>
    ''' Pops the lowest iterations from the front of both deques until the count is at most
    ''' HistoryLength and returns how many were dropped; e.g. 5 groups with cap 3 gives 2. With -1
    ''' it returns 0 without locking.
    ''' </summary>
    Private Function TrimTheDeque() As Integer
        If m_histLen = -1 Then Return 0
        m_dataLock.EnterWriteLock()
        Try
            Dim res As Integer = m_data.Count
            While m_data.Count > m_histLen
                m_data.PopFront()
                m_iterations.PopFront()
            End While
            Return res - m_data.Count
        Finally
            m_dataLock.ExitWriteLock()
        End Try
    End Function

#End Region 'Private Methods

#Region "Private Data Members"

    Private m_data As Deque(Of List(Of IterationData))
    ''' <summary>
    ''' Recursion support is needed because Add, Remove, Clear and HistoryLength call SearchData and
    ''' TrimTheDeque while they already hold this lock.
    ''' </summary>
    Private m_dataLock As New System.Threading.ReaderWriterLockSlim(System.Threading.LockRecursionPolicy.SupportsRecursion)
    Private m_iterations As Deque(Of Integer)
    Private m_sos As SystemOfSystems
    Private m_histLen As Integer = -1
    Private m_disposedValue As Boolean

#End Region 'Private Data Members

#Region "Constructors"

    Public Sub New(forSOS As SystemOfSystems)
        Me.New(forSOS, String.Empty)
    End Sub

    Public Sub New(forSOS As SystemOfSystems, name As String)
        MyBase.New(name)

        m_sos = forSOS
        m_histLen = -1

        m_data = New Deque(Of List(Of IterationData))()
        m_iterations = New Deque(Of Integer)()
    End Sub

    ''' <summary>
    ''' Fills both deques under the source's read lock and takes forSOS as the owner, then applies
    ''' the copied HistoryLength through TrimTheDeque on the new set's own lock.
    ''' </summary>
    Public Sub New(copy As IterationDataSet, forSOS As SystemOfSystems, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)

        m_sos = forSOS
        m_histLen = copy.m_histLen

        copy.m_dataLock.EnterReadLock()
        Try
            m_data = New Deque(Of List(Of IterationData))(copy.m_data.AsReadOnlyCollection())
            m_iterations = New Deque(Of Integer)(copy.m_iterations.AsReadOnlyCollection())
        Finally
            TrimTheDeque()
            copy.m_dataLock.ExitReadLock()
        End Try
    End Sub

    Public Sub New(copy As IterationDataSet, Optional copyUID As Boolean = False)
        Me.New(copy, copy.SystemOfSystems, copyUID)
    End Sub

#End Region 'Constructors

#Region "ISerializable"

    ''' <summary>
    ''' Each group's items are written in ascending iteration order as flat entries. HistoryLength
    ''' is not written, so a loaded set keeps the cap of the instance it is loaded into.
    ''' </summary>
    Public Overridable Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As [Logging].Log = Nothing) As [Logging].Log Implements ISerializable.Serialize
        Logging.UtilFuncs.ValidateLog(errLog)
        RaiseEvent Serializing(Me, New SerializeEventArgs(into, typeTag, forAppVersion, errLog))

        into.AddGuid("GUID", Me.GUID)
        into.AddString("StringID", Me.StringID)

        For Each data As List(Of IterationData) In m_data
            Entities.UtilFuncs.SerializeEntities(Of IterationData)(into, data, typeTag, errLog)
        Next

        Return errLog
    End Function

    Public Overridable Function Deserialize(ByVal typeTag As Object,
                                            ByVal from As IInputArchiveNode,
                                            ByVal forAppVersion As Version,
                                            Optional ByVal errLog As Logging.Log = Nothing) As Logging.Log Implements ISerializable.Deserialize

        Logging.UtilFuncs.ValidateLog(errLog)
        RaiseEvent Deserializing(Me, New DeserializeEventArgs(from, typeTag, forAppVersion, errLog))
        Me.ResetUID(Serialization.UtilFuncs.ExtractGuid(from, "GUID", from.Name))
        Me.ResetStringID(Serialization.UtilFuncs.ExtractString(from, "StringID", from.Name))


        ' Each child's Iteration is read first and passed in with this set's SystemOfSystems; Add
        ' then places the item in its group, so the archive need not be in iteration order.
        For Each it As IInputArchiveNode In from.ChildrenOfType(GetType(IterationData), False)
            Dim iteration As Integer = Serialization.UtilFuncs.ExtractInt32(it, "Iteration", from.Name)
            Dim result As Pair(Of IterationData, Logging.Log) _
                = it.Deserialize(Of IterationData)(typeTag, errLog, Me.m_sos, iteration)
            Me.Add(result.First)
        Next

        ResolveAllReferences()

        TrimTheDeque()

        Return errLog
    End Function


#End Region 'ISerializable

End Class

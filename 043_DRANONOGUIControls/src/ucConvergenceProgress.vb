Imports System.Collections.ObjectModel
Imports System.Windows.Forms
Imports Common.Collections
Imports C1.Win.Chart
Imports Common.Util

Imports JMsg = SOLLENIX.FrontEnd.Managed.MMessageBoard

''' <summary>
''' This class represents a control that shows the convergence progress of
''' Optimization in the GUI.
''' </summary>
Public Class ucConvergenceProgress

#Region " Local Constants "

    ''' <summary>
    ''' Sender types and tags are matched against these exact strings in IsSOLLENIXMessageOfInterest and
    ''' OnSOLLENIXMessage.
    ''' </summary>
    Private Const METRIC_TRACKER As String = "metric_tracker"
    Private Const METRIC_TRACKER_CONVERGER As String = "metric_track_converger"
    Private Const DEPTH As String = "depth"
    Private Const DENSITY As String = "density"
    Private Const EXPANSE As String = "expanse"
    Private Const METRIC As String = "metric"
    Private Const PCT_CHNG As String = "curr_pct_chng"

    Private Const DENSITY_SER As Integer = 0
    Private Const DEPTH_SER As Integer = 1
    Private Const EXPANSE_SER As Integer = 2
    Private Const METRIC_SER As Integer = 3
    Private Const PCTCHNG_SER As Integer = 4

    Private Shared ReadOnly DEPTH_INFO As New Pair(Of String, String)(METRIC_TRACKER, DEPTH)
    Private Shared ReadOnly DENSITY_INFO As New Pair(Of String, String)(METRIC_TRACKER, DENSITY)
    Private Shared ReadOnly EXPANSE_INFO As New Pair(Of String, String)(METRIC_TRACKER, EXPANSE)
    Private Shared ReadOnly METRIC_INFO As New Pair(Of String, String)(METRIC_TRACKER_CONVERGER, METRIC)
    Private Shared ReadOnly PCT_CHNG_INFO As New Pair(Of String, String)(METRIC_TRACKER_CONVERGER, _
                                                                         PCT_CHNG)

#End Region

#Region " Inner Classes/Enums/Structures "

    ''' <summary>
    ''' An object that represents a single data point.
    ''' </summary>
    Private Class DataItem
        Inherits PropertyChangedBase

#Region " Properties And Fields "

        ''' <summary>
        ''' Points to a value.
        ''' </summary>
        Private _y As Double

        ''' <summary>
        ''' Points to a value.
        ''' </summary>
        Private _x As Double

#End Region

#Region " Interface "

#Region " Properties "

        ''' <summary>
        ''' Gets/Sets a value
        ''' </summary>
        Public Property Y As Double
            Get
                Return _y
            End Get
            Set(ByVal value as Double)
                _y = value
                ' Raising PropertyChanged lets a bound chart see a changed point without the item
                ' being replaced in its collection.
                RaisePropertyChanged("Y")
            End Set
        End Property

        ''' <summary>
        ''' Gets/Sets a value
        ''' </summary>
        Public Property X As Double
            Get
                Return _x
            End Get
            Set(ByVal value as Double)
                _x = value
                RaisePropertyChanged("X")
            End Set
        End Property

#End Region

#End Region

#Region " Construction "

        ''' <summary>
        ''' Creates a new <see cref="DataItem"/> with the given data where the given 
        ''' <paramref name="x"/> corresponds to the data point and the given 
        ''' <paramref name="y"/> corresponds to the value.
        ''' </summary>
        ''' <param name="x">
        ''' The independent data value.
        ''' </param>
        ''' <param name="y">
        ''' The dependent data value.
        ''' </param>
        Public Sub New(ByVal x as Double, _
                       ByVal y as Double)

            Me.X = x
            Me.Y = y

        End Sub

#End Region

    End Class

#End Region 'Inner Classes/Enums/Structures

#Region " Properties and Fields "

    ''' <summary>
    ''' Stores the message board subscription.
    ''' </summary>
    Private _subscription As JMsg.Subscription = Nothing

    ''' <summary>
    ''' Stores the depth values corresponding to the latest few steps.
    ''' </summary>
    Private ReadOnly _depthVals As New ObservableCollection(Of DataItem)

    ''' <summary>
    ''' Stores the density values corresponding to the latest few steps.
    ''' </summary>
    Private ReadOnly _densityVals As New ObservableCollection(Of DataItem)

    ''' <summary>
    ''' Stores the expanse values corresponding to the latest few steps.
    ''' </summary>
    Private ReadOnly _expanseVals As New ObservableCollection(Of DataItem)

    ''' <summary>
    ''' Stores the percent change metric values corresponding to the latest few steps.
    ''' </summary>
    Private ReadOnly _pctChngVals As New ObservableCollection(Of DataItem)

    ''' <summary>
    ''' Stores the actual metric values corresponding to the latest few steps.
    ''' </summary>
    Private ReadOnly _metricVals As New ObservableCollection(Of DataItem)

    ''' <summary>
    ''' A collection to store the count of removals so far to keep track of correct step
    ''' numbers.
    ''' </summary>
    Private ReadOnly _removals As New Dictionary(Of ObservableCollection(Of DataItem), Integer)( _
        ReferenceEqualityComparer(Of ObservableCollection(Of DataItem)).INSTANCE _
    ) From {
        {_depthVals, 0},
        {_densityVals, 0},
        {_expanseVals, 0},
        {_pctChngVals, 0},
        {_metricVals, 0}
    }

    ''' <summary>
    ''' Stores the parent form of this control.
    ''' </summary>
    Private _prntForm As Form = Nothing

    ''' <summary>
    ''' Keeps track of the highest step at which the message for removing deleted points
    ''' was received.
    ''' </summary>
    Private _nDelPts As Integer = 0

    ''' <summary>
    ''' Stores the length of the buffer, which is the number of steps for which we are
    ''' tracking the data.
    ''' </summary>
    Private _bufferLength As Integer = Integer.MaxValue

#End Region

#Region " Methods "

    ''' <summary>
    ''' Overrides <see cref="ucProgress.RefreshContents"/> to refresh the graph.
    ''' </summary>
    Public Overrides Sub RefreshContents()

        ' Update the chart.
        UpdateChart()

    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)

        MyBase.OnLoad(e)

        ' This skips subscribing in the designer, so no live message board is touched there.
        If DesignMode Then Return

        ' Subscribe to the message board for important info.
        _subscription = JMsg.Subscribe( _
            Function(m) IsSOLLENIXMessageOfInterest(m), _
            Sub(m) OnSOLLENIXMessage(m)
        )

        ' Get hold of the parent form.
        _prntForm = Me.ParentForm

        ' If the parent form is non-nothing, add a handler for freeing the message board
        ' subscription on its closure.
        If (_prntForm isNot Nothing) Then _
            AddHandler _prntForm.FormClosed, AddressOf prntForm_Closed

    End Sub

    Private Sub SetBufferLength()

        ' This returns with the buffer and offsets unchanged when there is no view manager, no
        ' run, or the last solver is not a JEGAMOOptimizer. _bufferLength then stays at
        ' Integer.MaxValue and nothing is trimmed.
        Dim lastRunInfo = myViewMgr?.SolverRunInfos?.LastOrDefault()
        Dim jo = TryCast(lastRunInfo?.Solver, JEGAMOOptimizer)

        If jo Is Nothing Then Return

        'Get the current step
        Dim step_Renamed As Integer = jo.CurrentStep

        'Get the number of tracked generations
        Dim genBufferSize As Integer = jo.NumTrackedGenerations

        'Get the max buffer size
        _bufferLength = (genBufferSize * 3)

        'Initialize the number of removals to the current step
        _removals(_depthVals) = step_Renamed
        ' Seeding the removal count with the current step makes the first new point start at the
        ' optimizer's step number instead of 0. At step 12, the first depth point gets X = 12.
        _removals(_densityVals) = step_Renamed
        _removals(_expanseVals) = step_Renamed
        _removals(_metricVals) = step_Renamed

        ' The percent-change series is offset by the tracked-generation count, not by the current
        ' step.
        _removals(_pctChngVals) = genBufferSize

        'At start of a convergence, there is technically one less pct change point since a change
        'can not be computed on the first iteration.
        If (step_Renamed < genBufferSize) Then
            ' Below the tracked-generation count, one more is added because no percent change
            ' exists for the first iteration. With 10 tracked generations at step 4, the offset is
            ' 11.
            _removals(_pctChngVals) += 1
        End If

    End Sub

    ''' <summary>
    ''' Handles unsubscription from the message board for this window when the parent
    ''' form closes.
    ''' </summary>
    ''' <param name="sender">The originator of this event.</param>
    ''' <param name="args">The parameters of this event.</param>
    Private Sub prntForm_Closed(ByVal sender As System.Object, _
                                ByVal args As System.Windows.Forms.FormClosedEventArgs)

        ' Unsubscribe from the message board.
        JMsg.Unsubscribe(_subscription)

    End Sub

    ''' <summary>
    ''' Determines whether the given message sent through the SOLLENIX Message Board
    ''' is important to this GUI.
    ''' </summary>
    ''' <param name="msg_id">
    ''' The identifier of the message to be interrogated.
    ''' </param>
    ''' <returns>
    ''' True if it is, false if not.
    ''' </returns>
    Private Function IsSOLLENIXMessageOfInterest(ByVal msg_id As JMsg.MessageIdentifier) _
        As Boolean

        ' If the control is disposed, don't bother with anything.
        If DisposedCalled OrElse IsDisposed Then Return False

        ' Both the sender type and the tag must match, because the filter pairs each tag with its
        ' sender type.
        Select Case msg_id.SenderType()
            Case METRIC_TRACKER
                Select Case msg_id.Tag()
                    Case DEPTH, DENSITY, EXPANSE
                        Return True
                End Select
            Case METRIC_TRACKER_CONVERGER
                Select Case msg_id.Tag()
                    Case METRIC, PCT_CHNG
                        Return True
                End Select
        End Select

        ' Anything else is rejected, so OnSOLLENIXMessage never sees another tag.
        Return False

    End Function

    ''' <summary>
    ''' Processes a given message that has been sent over the SOLLENIX Message Board.
    ''' </summary>
    ''' <param name="msg">The message to be processed.</param>
    Private Sub OnSOLLENIXMessage(ByVal msg As JMsg.Message)

        ' If the control is disposed, don't bother with anything.
        If DisposedCalled OrElse IsDisposed Then Return

        ' This runs on the message board's thread. The text is read with the current culture,
        ' as the engine writes it, and a message whose text is not a number is ignored.
        Dim val As Double
        If Not Double.TryParse(msg.Text, val) Then Return
        ' Only the tag is checked because the filter has already limited messages to these five
        ' tags under their two sender types.
        Select Case msg.Identifier.Tag()
            Case METRIC : OnValueReported(val, _metricVals)
            Case PCT_CHNG : OnValueReported(val, _pctChngVals)
            Case DENSITY : OnValueReported(val, _densityVals)
            Case EXPANSE : OnValueReported(val, _expanseVals)
            Case DEPTH : OnValueReported(val, _depthVals)
        End Select

    End Sub

    ''' <summary>
    ''' Removes the head-most value from the given <paramref name="values"/> if
    ''' adding a new value would cause its length to go over the given 
    ''' <see cref="_bufferLength"/>. After that, the given value is 
    ''' appended to the given <paramref name="values"/>.
    ''' </summary>
    ''' <param name="value">The value to be added.</param>
    ''' <param name="values">
    ''' The collection to which the given value should be added.
    ''' </param>
    Private Sub AppendValue(ByVal value As Double, _
                            ByVal values As ObservableCollection(Of DataItem))

        ' Appends run on the UI thread through BeginInvoke; the lock also guards the removal count
        ' kept for this collection.
        SyncLock values

            ' The X of each new point is Count plus the removals so far, so it keeps counting
            ' after old points are trimmed. With a buffer of 30, a full collection and 6 removals,
            ' one point is removed (count 7), Count drops to 29, and the new point gets X = 29 + 7
            ' = 36. The loop needs _bufferLength to be at least 1. It uses While rather than If so
            ' that a smaller buffer from a later SetBufferLength trims the collection in one pass.
            While (values.Count >= _bufferLength)

                'Restricting data to this 'buffer' (Length of _bufferLength)
                '        of data being collected.          - truncate the leftmost data.
                values.RemoveAt(0)

                'Get the number of steps that were deleted from the ObservableCollection
                '   because of the removal of out of the range viewable elements.
                _removals(values) += 1

            End While

            'Get the number of deleted points from the ObservableCollection and this number
            '       represents the number of steps taken.
            Dim lenOfColl As Integer = values.Count + _removals(values)

            'Adding the iteration step using the length of ObservableCollection and adding
            '   the removed points back to account for total iteration number.
            values.Add(New DataItem(lenOfColl, value))

        End SyncLock

    End Sub

    ''' <summary>
    ''' Appends the given <paramref name="value"/> to the given 
    ''' <paramref name="values"/> on the form's message pump.
    ''' </summary>
    ''' <param name="value">The value to be added.</param>
    ''' <param name="values">
    ''' The collection of <see cref="DataItem"/>-s to which 
    ''' the given value should be added.
    ''' </param>
    Private Sub OnValueReported(ByVal value As Double, _
                                ByVal values As ObservableCollection(Of DataItem))

        Dim del = Sub(v As Double, vs As ObservableCollection(Of DataItem))
                      AppendValue(v, vs)
                  End Sub
        ' The message board calls in on its own thread, and these collections feed the chart, so
        ' the append runs on the control's thread. BeginInvoke queues the append without blocking
        ' the sender, and queued appends run in the order posted. It needs the control's window
        ' handle to exist.
        BeginInvoke(del, value, values)

    End Sub

    ''' <summary>
    ''' This method updates the chart on the screen.
    ''' </summary>
    Private Sub UpdateChart()

    End Sub

#End Region

#Region " Construction "

    Public Sub New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        chrtData.Series(0).DataSource = _depthVals
        ' Series indexes follow the designer's order: Depth, Density, Expanse, Metric, then
        ' percent change. Reordering the series in the designer must be mirrored here.
        chrtData.Series(1).DataSource = _densityVals
        chrtData.Series(2).DataSource = _expanseVals
        chrtData.Series(3).DataSource = _metricVals
        chrtData.Series(4).DataSource = _pctChngVals

    End Sub

#End Region

    ''' <summary>
    ''' gets/sets the ResponseSetExtractor.
    ''' Data estraction should be added to the Response Set Extractor using one of 
    ''' three types of constructor.
    '''
    ''' First - add Archive file path to get Result file names solver type and Best Solution.
    ''' 
    ''' Second - defined tree level to get Result file names solver type and Best Solution.
    ''' 
    ''' Third - define list of run directories along with solver type for each run directory.
    ''' </summary>
    Public Property ResponseSetExtractor As IResponseSetExtractor

    Public Overrides Property ViewManager As ResultViewManager
        Get
            Return MyBase.ViewManager
        End Get
        Set ( ByVal value As ResultViewManager )
            MyBase.ViewManager = value
            ' Each assignment re-seeds the buffer length and removal counts. Points already
            ' collected are left in place.
            SetBufferLength()
        End Set
    End Property

End Class

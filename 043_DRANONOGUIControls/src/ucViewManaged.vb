Partial Public Class ucViewManaged

    ''' <summary>
    ''' Need Idle Refresh may happen after the needperiodicrefresh is triggered
    ''' </summary>
    Private _needPeriodicRefresh As Boolean = False
    Private _disposed As Boolean

    Protected WithEvents myViewMgr As ResultViewManager
    ''' <summary>
    ''' Every subclass must override this; the base version always throws.
    ''' </summary>
    Public Overridable Sub RefreshContents()
        Throw New Common.Exceptions.ApplicationError("Control type """ & Me.GetType.Name & """ has not overridden the " & _
                         "RefreshContents method as is required by the ""uvViewManaged"" base class.")
    End Sub

    ''' <summary>
    ''' Timer interval in milliseconds, 2000 by default from the designer.
    ''' </summary>
    Public Property RefreshRate() As Integer
        Get
            Return tmrRefresh.Interval
        End Get
        Set(value As Integer)
            tmrRefresh.Interval = value
        End Set
    End Property


    <ComponentModel.Browsable(False)> _
     Public Overridable Property ViewManager() As ResultViewManager
        Get
            Return myViewMgr
        End Get
        Set(ByVal value As ResultViewManager)
            If value Is myViewMgr Then Return
            Dim prevMgr As ResultViewManager = myViewMgr
            ' myViewMgr is WithEvents, so assigning it moves the Handles-clause subscriptions from
            ' the old manager to the new one.
            myViewMgr = value
            OnViewManagerChanged(prevMgr)
        End Set
    End Property

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Application.Idle is a static event. Its handler keeps this control reachable until
        ' OnDisposed removes it.
        AddHandler Application.Idle, AddressOf application_Idle
    End Sub

    Protected Overridable Sub OnViewManagerChanged(ByVal prevMgr As ResultViewManager)
        Me.NeedIdleRefresh = True
    End Sub

    Protected Overridable Sub OnDisposed(e As EventArgs)
        _disposed = True
        ' Clearing the WithEvents field detaches the manager's Handles-clause handlers.
        Me.myViewMgr = Nothing
        RemoveHandler Application.Idle, AddressOf application_Idle
    End Sub

    ''' <summary>
    ''' Indicates that the contents of the control occupying the client area of this instance is out of date, and needs to be refreshed based on some trigger.
    ''' </summary>
    ''' <remarks>This is intended for the timer refresh triggering, not for other.</remarks>
    Protected Property NeedPeriodicRefresh As Boolean
        Get
            Return Me._needPeriodicRefresh
        End Get
        Set(ByVal value As Boolean)
            If Me.IsDisposed = True Then Return
            Me._needPeriodicRefresh = value
            ' Invoke runs the timer change on the UI thread once the control's handle exists;
            ' before that the timer is set directly.
            If Me.IsHandleCreated = True Then
                Me.Invoke(New Action(Of Boolean)(AddressOf SetTimerEnabled), value)
            Else
                SetTimerEnabled(value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Immediately refreshes the contents on the control when this property is set to true
    ''' </summary>
    Protected Property NeedImmediateRefresh As Boolean
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
            ' The getter always returns False, so this works only as a trigger. Requests made
            ' before the handle exists are dropped.
            If value = True AndAlso Me.IsHandleCreated = True Then
                Me.BeginInvoke(New Action(AddressOf RefreshContents))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Pair these calls: each Resume without a matching Suspend adds another subscription on top of
    ''' the Handles clause.
    ''' </summary>
    Protected Overridable Sub SuspendManagerListening()
        If Me.IsDisposed = True Then Return
        If Me.myViewMgr Is Nothing Then Return
        RemoveHandler myViewMgr.CurrentViewingSolutionsChanged, AddressOf myViewMgr_CurrentViewingSolutionsChanged
    End Sub

    Protected Overridable Sub ResumeManagerListening()
        If Me.IsDisposed = True Then Return
        If Me.myViewMgr Is Nothing Then Return
        AddHandler myViewMgr.CurrentViewingSolutionsChanged, AddressOf myViewMgr_CurrentViewingSolutionsChanged
    End Sub

    Protected Overridable Sub OnApplicationIdle()
        If Me.IsDisposed = True Then Return
        If Me.NeedIdleRefresh = True Then
            Me.RefreshContents()
            ' The flag is cleared only after RefreshContents returns, so a throwing refresh is
            ' retried on the next idle.
            Me.NeedIdleRefresh = False
        End If
    End Sub

    Protected Overridable ReadOnly Property IsConfigured As Boolean
        Get
            Return Not Me.myViewMgr Is Nothing
        End Get
    End Property

    Protected Overridable Sub myViewMgr_CurrentViewingSolutionsChanged(sender As ResultViewManager, args As EventArgs) Handles myViewMgr.CurrentViewingSolutionsChanged
        ' Abstract - Each control on here should set needperiodicrefresh to TRUE
        Me.NeedPeriodicRefresh = True
    End Sub

    Protected ReadOnly Property DisposedCalled As Boolean
        Get
            Return _disposed
        End Get
    End Property

    Private Sub me_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        Me.OnDisposed(e)
    End Sub

    Private Sub application_Idle(sender As Object, args As EventArgs)
        If Me.IsDisposed = True Then Return
        OnApplicationIdle()
    End Sub

    Private Sub tmrRefresh_Tick(sender As Object, e As EventArgs) Handles tmrRefresh.Tick
        If Me.IsDisposed = True Then Return
        If Me._needPeriodicRefresh = True Then
            ' Stopping the timer and clearing the flag first means a burst of change events inside
            ' one interval yields a single refresh.
            Me._needPeriodicRefresh = False
            Me.tmrRefresh.Enabled = False
            RefreshContents()
        End If
    End Sub

    Private Sub SetTimerEnabled(enabled As Boolean)
        If Me.IsDisposed = True Then Return
        Me.tmrRefresh.Enabled = enabled
    End Sub

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Public Sub New(ByVal viewMgr As ResultViewManager)
        Me.New()
        ' Assigns the field directly, so OnViewManagerChanged does not run and no idle refresh is
        ' queued.
        Me.myViewMgr = viewMgr
    End Sub

    Protected Property NeedIdleRefresh As Boolean = False

End Class

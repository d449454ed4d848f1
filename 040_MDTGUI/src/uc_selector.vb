' Two drop-down selectors, one for missions and one for mission functions, with the same
' structure. Each shows its items in a FlexGrid bound to a private copy of the list the caller
' supplies. Releasing the mouse on a data row stores that row's bound item as the selection and
' closes the drop-down. Setting the selection from code instead moves the grid's current row to
' match.
Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid

Public Class ucMissionSelector

    Private _selMission As Mission
    Private _missionList As IList(Of Mission)

    Private Sub gridMissions_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridMissions.MouseUp
        Dim row As Integer = gridMissions.MouseRow
        ' MouseRow below Rows.Fixed is a header row or no row, so only data rows change the
        ' selection.
        If row >= gridMissions.Rows.Fixed AndAlso row < gridMissions.Rows.Count Then
            _selMission = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of Mission)(Me.gridMissions, row)
            CloseDropDown()
        End If
    End Sub


#Region "Properties"

    Public Property Missions() As IEnumerable(Of Mission)
        Get
            Return _missionList
        End Get
        Set(ByVal value As IEnumerable(Of Mission))
            ' This is a reference check. Passing back the list the getter returned does nothing,
            ' while any other collection, even with equal contents, is copied and bound again.
            If value IsNot _missionList Then
                gridMissions.BeginUpdate()
                Try
                    ' Copying means later changes to the caller's collection do not reach the
                    ' grid.
                    _missionList = New List(Of Mission)(value)
                    ' Binding to the type first detaches the grid from the old list before the new
                    ' copy is bound.
                    gridMissions.DataSource = GetType(Mission)
                    gridMissions.DataSource = _missionList
                Finally
                    gridMissions.EndUpdate()
                End Try
            End If
        End Set
    End Property

    Public Property SelectedMission() As Mission
        Get
            Return _selMission
        End Get
        Set(ByVal value As Mission)
            _selMission = value
            ' Missions must be set first. With one fixed row, index 2 becomes grid row 3, and
            ' Nothing gives -1, meaning no current row. An item not in the list gives IndexOf -1,
            ' so the row is Fixed - 1.
            gridMissions.Row = If(value Is Nothing, -1, _missionList.IndexOf(value) + gridMissions.Rows.Fixed)
        End Set
    End Property
#End Region

    Public Sub GrabFocus()
        Me.gridMissions.Focus()
    End Sub


    Protected Overrides Sub OnFormClosed(e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Binding to the type on close stops the grid from holding the mission list.
        gridMissions.DataSource = GetType(Mission)
    End Sub

    Private Sub ucLoadTierSelector_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' The grid may already be disposed when this handler runs, so it is checked before
        ' rebinding.
        If Not gridMissions.IsDisposed Then
            gridMissions.DataSource = GetType(LoadTier)
        End If
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

End Class

''' <summary>
''' Mission-function version of the selector above, with the same binding, selection and cleanup
''' steps.
''' </summary>
Public Class ucMissionFuncSelector

    Private _selMissionFunc As MissionFunction
    Private _missionFuncList As IList(Of MissionFunction)

    Private Sub gridMissionFuncs_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridMissionFuncs.MouseUp
        Dim row As Integer = gridMissionFuncs.MouseRow
        If row >= gridMissionFuncs.Rows.Fixed AndAlso row < gridMissionFuncs.Rows.Count Then
            _selMissionFunc = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of MissionFunction)(Me.gridMissionFuncs, row)
            CloseDropDown()
        End If
    End Sub


#Region "Properties"

    Public Property MissionFunctions() As IEnumerable(Of MissionFunction)
        Get
            Return _missionFuncList
        End Get
        Set(ByVal value As IEnumerable(Of MissionFunction))
            If value IsNot _missionFuncList Then
                gridMissionFuncs.BeginUpdate()
                Try
                    _missionFuncList = New List(Of MissionFunction)(value)
                    gridMissionFuncs.DataSource = GetType(MissionFunction)
                    gridMissionFuncs.DataSource = _missionFuncList
                Finally
                    gridMissionFuncs.EndUpdate()
                End Try
            End If
        End Set
    End Property

    Public Property SelectedMissionFunction() As MissionFunction
        Get
            Return _selMissionFunc
        End Get
        Set(ByVal value As MissionFunction)
            _selMissionFunc = value
            ' The row is the list index plus the fixed rows, the same as in the mission selector.
            gridMissionFuncs.Row = If(value Is Nothing, -1, _missionFuncList.IndexOf(value) + gridMissionFuncs.Rows.Fixed)
        End Set
    End Property
#End Region

    Public Sub GrabFocus()
        Me.gridMissionFuncs.Focus()
    End Sub


    Protected Overrides Sub OnFormClosed(e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        gridMissionFuncs.DataSource = GetType(MissionFunction)
    End Sub

    Private Sub ucLoadTierSelector_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        If Not gridMissionFuncs.IsDisposed Then
            gridMissionFuncs.DataSource = GetType(LoadTier)
        End If
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

End Class

' Shows three lists of investment outputs (Cont, DER and Wind) from the current solver solution,
' each in its own FlexGrid. Loading the control and a change of current solution set
' NeedIdleRefresh, while a resize sets NeedImmediateRefresh. RefreshContents calls ReloadGrid,
' which reads the first solution of the first solver run. If that solution is an
' MSCUpgradeConfiguration, ReloadGrid copies its three lists into the fields. It then resets each
' grid to an empty list and binds it to its list, using the empty list when one is Nothing.
Imports System.Text
Imports C1.Win.C1FlexGrid
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports DRANONO
Imports DRANONO.GUI.Controls
Public Class ucMSCInvestmentOutput
    Inherits ucViewManaged

#Region " Private Data "

    ''' <summary>
    ''' These start as empty lists, but ReloadGrid replaces them with the solution's lists, which
    ''' may be Nothing, so every read is null-checked.
    ''' </summary>
    Private myContInvestments As UIDObservableKeyedBindingList(Of MSCInvestmentOutput) = New UIDObservableKeyedBindingList(Of MSCInvestmentOutput)(8, SortType.Default)
    Private myDERInvestments As UIDObservableKeyedBindingList(Of MSCInvestmentOutput) = New UIDObservableKeyedBindingList(Of MSCInvestmentOutput)(8, SortType.Default)
    Private myWindInvestments As UIDObservableKeyedBindingList(Of MSCInvestmentOutput) = New UIDObservableKeyedBindingList(Of MSCInvestmentOutput)(8, SortType.Default)
    ''' <summary>
    ''' Shared by every instance and used as a placeholder data source and RebindGrid argument, so
    ''' it must stay empty.
    ''' </summary>
    Private Shared ReadOnly EMPTY_DAILYDEMANDRATE_SRC As UIDObservableKeyedBindingList(Of MSCInvestmentOutput) = New UIDObservableKeyedBindingList(Of MSCInvestmentOutput)()

#End Region

#Region " Properties "

    Public Overrides Sub RefreshContents()
        ReloadGrid()
    End Sub


    ''' <summary>
    ''' Returns whatever list the last reload stored, which can be Nothing; the grid code checks the
    ''' field before binding to this.
    ''' </summary>
    Public ReadOnly Property ContInvestments As IKeyedCollection(Of Guid, MSCInvestmentOutput)
        Get
            Return myContInvestments
        End Get
    End Property

    Public ReadOnly Property DERInvestments As IKeyedCollection(Of Guid, MSCInvestmentOutput)
        Get
            Return myDERInvestments
        End Get
    End Property

    Public ReadOnly Property WindInvestments As IKeyedCollection(Of Guid, MSCInvestmentOutput)
        Get
            Return myWindInvestments
        End Get
    End Property

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Flags an idle refresh so the grids are filled after the control first loads.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        NeedIdleRefresh = True
        AddHandler MyBase.Resize, AddressOf me_Resize
    End Sub

    Protected Sub ReloadGrid()

        If (Not myViewMgr Is Nothing) Then
            ' FirstOrDefault yields Nothing when the run has no solutions; the grids then keep
            ' their current bindings.
            Dim solution As SOSUpgradeConfiguration = myViewMgr.AllCurrentViewSolutions(myViewMgr.SolverRunInfos(0)).FirstOrDefault
            If (Not solution Is Nothing) Then

                Dim tmp As StringBuilder = New StringBuilder(256)
                Dim mSCSolution As MSCUpgradeConfiguration = TryCast(solution, MSCUpgradeConfiguration)


                ' For any other solution type, the fields keep their previous lists, so the grids
                ' rebind to earlier data or to the initial empty lists.
                If (Not mSCSolution Is Nothing) Then

                    myContInvestments = mSCSolution.ContInvestments
                    myDERInvestments = mSCSolution.DERInvestments
                    myWindInvestments = mSCSolution.WindInvestments

                End If

                ' Resets the grid to the empty placeholder before the real list is assigned as its
                ' data source.
                C1Common.FlexGrid.UtilFuncs.RebindGrid(Of MSCInvestmentOutput)(
                  gridContInvestments,
                  EMPTY_DAILYDEMANDRATE_SRC,
                  EMPTY_DAILYDEMANDRATE_SRC,
                  Nothing)

                If (myContInvestments Is Nothing) Then

                    gridContInvestments.DataSource = EMPTY_DAILYDEMANDRATE_SRC
                Else

                    gridContInvestments.DataSource = ContInvestments
                End If

                C1Common.FlexGrid.UtilFuncs.RebindGrid(Of MSCInvestmentOutput)(
                  gridDERInvestments,
                  EMPTY_DAILYDEMANDRATE_SRC,
                  EMPTY_DAILYDEMANDRATE_SRC,
                  Nothing)

                If (myDERInvestments Is Nothing) Then

                    gridDERInvestments.DataSource = EMPTY_DAILYDEMANDRATE_SRC
                Else

                    gridDERInvestments.DataSource = DERInvestments
                End If

                C1Common.FlexGrid.UtilFuncs.RebindGrid(Of MSCInvestmentOutput)(
                  gridWindInvestments,
                  EMPTY_DAILYDEMANDRATE_SRC,
                  EMPTY_DAILYDEMANDRATE_SRC,
                  Nothing)

                If (myWindInvestments Is Nothing) Then

                    gridWindInvestments.DataSource = EMPTY_DAILYDEMANDRATE_SRC
                Else

                    gridWindInvestments.DataSource = WindInvestments
                End If

            End If
        End If
    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' A solution change only flags an idle refresh, so reloading waits until the refresh runs.
    ''' </summary>
    Private Sub myViewMgr_CurrentSolutionChanged(ByVal sender As ResultViewManager, ByVal args As ModifiedValueEventArgs(Of ResultViewManager.SolutionInfo)) Handles myViewMgr.CurrentSolutionChanged

        NeedIdleRefresh = True

    End Sub

    Private Sub me_Resize(ByVal sender As Object, ByVal e As EventArgs)
        NeedImmediateRefresh = True
    End Sub

#End Region

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class

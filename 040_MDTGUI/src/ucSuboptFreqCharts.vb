' Adapts the frequency chart set. On load it hides some options and moves the remaining controls
' into the freed positions. After each base refresh, it tints the chart sections of each microgrid
' with the colors of the design options that the current solution upgrades. FindChart links a
' model to its chart through the tab page Tag.
Imports System.Windows.Forms
Imports DRANONO
Imports DRANONO.GUI.Controls
Imports C1.Win.C1Command
Imports Common
Imports Common.Entities

Public Class ucSuboptFreqCharts
    Inherits DRANONO.GUI.Controls.ucSuboptFreqCharts

    ''' <summary>
    ''' Matches the tab Tag by reference identity and assumes the chart is the page's first control.
    ''' Returns Nothing if no tab matches or that control is not a chart.
    ''' </summary>
    Public Overloads Function FindChart(forEnt As IEntity) As DRANONO.GUI.Controls.ucSuboptFreqChart

        Dim retVal As DRANONO.GUI.Controls.ucSuboptFreqChart = Nothing

        For Each page As C1.Win.C1Command.C1DockingTabPage In Me.cdtMain.TabPages
            If page.Tag Is forEnt Then
                retVal = TryCast(page.Controls(0), DRANONO.GUI.Controls.ucSuboptFreqChart)
                Exit For
            End If
        Next

        Return retVal

    End Function

    Protected Overrides Sub OnLoad(e As EventArgs)

        MyBase.OnLoad(e)


        Me.ckbShowSingleSubopts.Visible = False
        Me.rbTimeWeightedPct.Visible = False
        Me.rbTimeWeighted.Visible = False

        ' All three positions are read before anything is moved. This matters because
        ' ckbShowSuboptLabs is moved before its old position is given to ckbShowBaselineSubopts.
        Dim subBaseSinglePoint = New Point(Me.ckbShowSingleSubopts.Location.X, Me.ckbShowSingleSubopts.Location.Y)
        Dim lblSinglePoint = New Point(Me.ckbShowSuboptLabs.Location.X, Me.ckbShowSuboptLabs.Location.Y)
        Dim unweightedPctPoint = New Point(Me.rbTimeWeighted.Location.X, Me.rbTimeWeighted.Location.Y)
     
        Me.ckbShowSuboptLabs.Location = subBaseSinglePoint 'Move label checkbox on top of old single subopt
        Me.ckbShowBaselineSubopts.Location = lblSinglePoint 'Move the subopt checkbox on top of old label checkbox
        Me.rbUnweightedPct.Location = unweightedPctPoint

    End Sub

    Public Overrides Sub RefreshContents()

        MyBase.RefreshContents()

        'Highlight Sections Based on Result
        Dim soln = Me.ViewManager.CurrentSolution
        Dim mgConfig As KeyValuePair(Of DRANONO.Model, ModelUpgradeConfiguration)
        Dim mgChart As ucSuboptFreqChart

        If soln IsNot Nothing Then

            For Each mgConfig In soln.ModelUpgradeConfigs
                ' Only Microgrid models have sections tinted; other models in the solution are
                ' skipped.
                If TypeOf mgConfig.Key Is Microgrid Then
                    mgChart = Me.FindChart(mgConfig.Key)

                    If mgChart IsNot Nothing Then
                        For Each upgradeKey In mgConfig.Value.Upgrades.Keys
                            ' Upgrade keys that are not MicrogridDesignOptionOption keep their
                            ' default section color.
                            Dim designOption = TryCast(upgradeKey, MicrogridDesignOptionOption)

                            If designOption IsNot Nothing Then
                                Dim prevColor = designOption.DesignOption.Color
                                ' Keeps the option's RGB but sets alpha to 60 of 255, roughly 24%
                                ' opacity. For example, opaque (255,0,0) becomes (60,255,0,0).
                                Dim newColor = Color.FromArgb(60, prevColor.R, prevColor.G, prevColor.B)
                                mgChart.SectionColor(upgradeKey) = newColor
                            End If

                        Next
                    End If
                End If
            Next

        End If

        ' With a single tab the caption is hidden; nothing here shows it again.
        If Me.cdtMain.TabPages.Count = 1 Then
            Me.cdtMain.ShowCaption = False
        End If

    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(viewMgr As DRANONO.ResultViewManager)
        ' The view manager goes to the base constructor before the designer controls are created.
        MyBase.New(viewMgr)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class

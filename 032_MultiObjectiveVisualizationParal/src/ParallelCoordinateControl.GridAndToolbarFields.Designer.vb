#Region "Imports"

Imports System.Diagnostics.CodeAnalysis

Imports System.Windows.Forms.VisualStyles
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports CustomControls

#End Region ' Imports

#Region "ParallelCoordinateControl"

Partial Public Class ParallelCoordinateControl
    Inherits UserControl

#Region "Component Designer"

#Region "Components"

#Region "Panels"

    Protected Friend WithEvents panMain As ParallelCoordinateControl.MainPanel
    Protected Friend WithEvents gridUpper As DataGridView
    Protected Friend WithEvents gridLower As DataGridView
    Protected Friend WithEvents panAxes As ParallelCoordinateControl.AxisPanel

#End Region ' Panels

#Region "ToolStrip"

    Protected Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Protected Friend WithEvents tsbLineColorScheme As ToolStripSplitButton
    Protected Friend WithEvents tsItemRainbow As ToolStripMenuItem
    Protected Friend WithEvents tscbColorAxis As ToolStripComboBox
    Protected Friend WithEvents tsItemConstant As ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Protected Friend WithEvents tsbMaxRanges As ToolStripButton
    Protected Friend WithEvents tsbMinRanges As ToolStripButton
    Protected Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Protected Friend WithEvents tsbShowSelected As ToolStripButton

#End Region ' ToolStrip

#Region "Status Strip"

    Protected Friend WithEvents stripStatus As StatusStrip

#Region "Layout"

    Protected Friend WithEvents tsdLayout As ToolStripSplitButton
    Protected Friend WithEvents tsItemShowMenu As ToolStripMenuItem
    Protected Friend WithEvents tsItemShowStatus As ToolStripMenuItem

#End Region ' Layout

#Region "Labels"

    Protected Friend WithEvents labTotal As ToolStripStatusLabel
    Protected Friend WithEvents labTotalData As ToolStripStatusLabel
    Protected Friend WithEvents labVisible As ToolStripStatusLabel
    Protected Friend WithEvents labVisibleData As ToolStripStatusLabel
    Protected Friend WithEvents labSelected As ToolStripStatusLabel
    Protected Friend WithEvents labSelectedData As ToolStripStatusLabel

#End Region ' Labels

#End Region ' Status Strip

#Region "Context Menu"

    Protected Friend WithEvents cmsMain As ContextMenuStrip
    Protected Friend WithEvents cmItemShowMenu As ToolStripMenuItem
    Protected Friend WithEvents cmItemShowStatus As ToolStripMenuItem

#End Region ' Context Menu

    Protected Friend WithEvents tsbShowAll As ToolStripButton
    Protected Friend WithEvents tspbGeneral As ToolStripProgressBar
    Protected Friend WithEvents tsItemShowStems As ToolStripMenuItem
    Protected Friend WithEvents cmItemShowStems As ToolStripMenuItem
    Protected Friend WithEvents cmItemShowGrids As ToolStripMenuItem
    Protected Friend WithEvents tsItemShowGrids As ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Protected Friend WithEvents tsbRTFilter As ToolStripButton
    Protected Friend WithEvents labAxes As ToolStripStatusLabel
    Protected Friend WithEvents labAxesData As ToolStripStatusLabel
    Protected Friend WithEvents tsItemSecondaryBkgnd As ToolStripMenuItem
    Protected Friend WithEvents tsItemPrimaryBkgnd As ToolStripMenuItem
    Friend WithEvents tsItemGradient As ToolStripMenuItem
    Friend WithEvents tsItemPrimary As ToolStripMenuItem
    Friend WithEvents tsItemSecondary As ToolStripMenuItem
    Friend WithEvents tsbMaxAxes As ToolStripButton
    Friend WithEvents tsbMinAxes As ToolStripButton
    Friend WithEvents ToolStripSeparator5 As ToolStripSeparator

#End Region ' Components

#End Region ' Component Designer

End Class 'ParallelCoordinateControl

#End Region ' ParallelCoordinateControl

Imports System.ComponentModel
Imports System.IO

Imports Common
Imports Common.Collections
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Util

Imports Northwoods.Go

Imports MDT.GUI.MDTGoView
Imports MDT.GUI.UtilFuncs
Imports DRANONO

Imports SdPointF = System.Drawing.PointF

    ''' <summary>
    ''' User interface for graphical diagram component of MDT application
    ''' </summary>
    ''' <remarks></remarks>
Partial Public Class ucDiagram
    Inherits MDTUserControl

#Region "Consts"

#End Region

#Region "Fields"

    ' mySite (WithEvents, the buildout configuration being evaluated) is declared with
    ' myMicrogrid in ucDiagram.ConstructionHandlersAndHelperTypes.Designer.vb.

    ''' <summary>
    ''' Flag indicating something in error checking/warning for paths has changed.
    ''' </summary>
    Private _NeedsPathErrorChecks As Boolean

    ''' <summary>
    ''' Flag indicating something in error checking/warning for voltage areas has changed.
    ''' </summary>
    Private _NeedsVoltageAreaErrorChecks As Boolean

    ''' <summary>
    ''' Flag that says whether the variable summary should be reloaded when the diagram 
    ''' becomes visible again.
    ''' </summary>
    Private _NeedsVariableSummaryReload As Boolean

    ''' <summary>
    ''' Flag that says whether the widths of the property grid columns should be reset
    ''' when the diagram becomes visible again.
    ''' </summary>
    Private _NeedsPropertyListReset As Boolean

    ''' <summary>
    ''' Flag that says whether the diagram needs rebuild the diagram on the next update cycle.
    ''' </summary>
    ''' <remarks></remarks>
    Private _NeedsRebuild As Boolean

    ''' <summary>
    ''' Flag indicating that data paths need reloading.
    ''' </summary>
    Private _NeedsPathReload As Boolean

    ''' <summary>
    ''' Flag indicating that voltage areas need reloading.
    ''' </summary>
    Private _NeedsVoltAreaReload As Boolean

    ''' <summary>
    ''' Flag indicating that subgrid structures need reloading.
    ''' </summary>
    Private _NeedsSubGridReload As Boolean

    Private _NeedScrollFullView As Boolean

    Private _viewScrollMgr As ViewScrollManager



#End Region

End Class

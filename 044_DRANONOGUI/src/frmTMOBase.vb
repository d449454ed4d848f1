' Declares the designer half of a partial form that derives from frmNavSubforms, exposing events
' for completed file loads and saves and holding the state fields the rest of the class shares.
Imports Common
Imports Common.Util
Imports Common.Collections
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.GUI
Imports Common.GUI.Util
Imports Common.GUI.Log
Imports Common.Application.GUI
Imports Common.Application.GUI.Util
Imports Common.Curves.GUI
Imports System.Threading
Imports C1.Win.C1Command

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmTMOBase
    Inherits frmNavSubforms

#Region "Public Events"
    ''' <summary>
    ''' Signals the load of a file has been completed
    ''' </summary>
    Public Event FileLoadCompleted As FileLoadCompletedEventHandler
    ''' <summary>
    ''' Raised when a file has been saved by this form.
    ''' </summary>
    Public Event FileSaveCompleted As FileSaveCompletedEventHandler

#End Region

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' One dictionary shared by every instance, mapping each log category to an image; the
    ''' reference is read-only, not necessarily its contents.
    ''' </summary>
    Protected Shared ReadOnly SOLVER_ICONS As Common.Collections.IReadOnlyDictionary(Of Common.Logging.LogCategories, System.Drawing.Image)

    Private _NeedsRecordsCheck As Boolean
    Private _NeedsSpaceSizeLabelUpdate As Boolean
    Private _currentRunInfo As SolverRunInfo
    ''' <summary>
    ''' Protected so derived forms can reach both the change detector and the change saver held in
    ''' the pair.
    ''' </summary>
    Protected myChngManager As Common.Util.Pair(Of TMOForm.IChangeDetector, TMOForm.IChangeSaver)
    Private _currFmt As Common.Serialization.FileFormat
    Private _lastStartTime As DateTime
    Private _mousePt As System.Drawing.Point

End Class

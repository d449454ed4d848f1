' Designer-side part of the form: it releases the designer's component container on disposal and
' declares fields that the rest of this partial class shares, namely a shared string, a cell style
' and one undoable sort per dependency type.
Option Strict On

Imports Common.Reflection
Imports Common.Data.Utility
Imports Common.Filesystem.Utility
Imports Common.Application.Utility
Imports Common.Color.Utility
Imports Common.Curves.Utility
Imports Common.Serialization.Utility

Imports Common.Identified.GUI
Imports Common.Undoing
Imports Common.Collections
Imports Common.DataManagement.Utility
Imports Common.Databinding
Imports Common.Logging.GUI
Imports Common.Progress.Utility
Imports Common.Progress.GUI

Imports System.ComponentModel.DataAnnotations

Imports DRANONO.GUI.ModelBindingSources
Imports DRANONO.GUI.SuboptionDependencyBindingSources

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmEditSOSSuboptionDependencies
    Inherits TMOSOSForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Container components are released only on an explicit dispose, when disposing is True,
        ' and only if the container was created.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base form is disposed on every call, whatever the disposing flag.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

#Region "Constants"
    ''' <summary>
    ''' Declared Shared, so every instance of the form sees one value; it has no initializer, so it
    ''' stays Nothing until assigned.
    ''' </summary>
    Private Shared REL_IMPS_COMBO_STR As String

#End Region

#Region "Non-Shared Read-Only"

#End Region

#Region "Fields"

    Private _disabledStyle As C1.Win.C1FlexGrid.CellStyle

    ''' <summary>
    ''' Each field is typed to a different dependency class, so the two sorts are held as separate
    ''' objects.
    ''' </summary>
    Private _necDepSortUndo As UndoableSort(Of NecessitationSOSSuboptionDependency)
    Private _obvDepSortUndo As UndoableSort(Of ObviationSOSSuboptionDependency)

#End Region

End Class

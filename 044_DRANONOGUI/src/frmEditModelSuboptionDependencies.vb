Imports DRANONO
Imports Common
Imports Common.GUI
Imports Common.Ranges
Imports Common.Identified
Imports Common.Identified.GUI
Imports Common.Undoing
Imports Common.Databinding
Imports Common.Collections
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Exceptions
Imports DRANONO.Progress
Imports Common.GUI.CustomControls
Imports Common.GUI.Controls
Imports C1.Win.C1FlexGrid
Imports DRANONO.TMOModel.Application
Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmEditModelSuboptionDependencies
    Inherits TMOModelForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Owned components are released only on an explicit Dispose call. During finalization
        ' disposing is False, and the objects they refer to may already be collected.
        ' components stays Nothing when the designer created no container-owned components.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Runs on every path, so the base form still frees its window handle and child
        ' controls.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

#Region "Fields"

    ''' <summary>
    ''' Shared ReadOnly fields can be assigned only in a Shared constructor. Their values are
    ''' therefore fixed before any instance of the form exists.
    ''' </summary>
    Private Shared ReadOnly REL_IMPS_COMBO_STR As String

    ''' <summary>
    ''' The property descriptions dictionary for the dependency grids.
    ''' </summary>
    Private Shared ReadOnly DEP_PROP_DESCS As Common.Collections.IReadOnlyDictionary(Of String, String)

    ''' <summary>
    ''' The property descriptions dictionary for the terms grid.
    ''' </summary>
    Private Shared ReadOnly TERM_PROP_DESCS As Common.Collections.IReadOnlyDictionary(Of String, String)

    Private _disabledStyle As CellStyle

    ''' <summary>
    ''' UndoableSort is generic over the dependency type, so necessitation and obviation sorts
    ''' cannot share one instance and each needs its own field.
    ''' </summary>
    Private _necDepSortUndo As UndoableSort(Of NecessitationModelSuboptionDependency)
    Private _obvDepSortUndo As UndoableSort(Of ObviationModelSuboptionDependency)

#End Region ' Fields

End Class

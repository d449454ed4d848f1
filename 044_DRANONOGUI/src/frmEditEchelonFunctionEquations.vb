' Defines the form's disposal logic and its fields: shared string-to-string dictionaries, a grid
' cell style, undoable sorts typed to ModelFunction and EchelonFunction, and a CutsetManager.
Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Logging.GUI
Imports Common.Undoing

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmEditEchelonFunctionEquations
    Inherits DRANONO.GUI.TMOEchelonForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes MyBase.Dispose run even if disposing the component container
        ' throws.
        Try
            ' When disposing is False, the call comes from finalization, and the container is left
            ' untouched.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these dictionaries are Shared ReadOnly, they can only be assigned in a shared
    ''' constructor or an initializer, and every instance of the form uses the same ones.
    ''' </summary>
    Private Shared ReadOnly MODFUNC_PROP_DESCS As Common.Collections.IReadOnlyDictionary(Of String, String)
    Private Shared ReadOnly SUBECH_PROP_DESCS As Common.Collections.IReadOnlyDictionary(Of String, String)
    Private Shared ReadOnly ECHFUNC_PROP_DESCS As Common.Collections.IReadOnlyDictionary(Of String, String)
    Private Shared ReadOnly SIMPLE_CS_PROP_DESCS As Common.Collections.IReadOnlyDictionary(Of String, String)
    Private Shared ReadOnly PAR_CS_PROP_DESCS As Common.Collections.IReadOnlyDictionary(Of String, String)
    Private Shared ReadOnly MOFN_CS_PROP_DESCS As Common.Collections.IReadOnlyDictionary(Of String, String)

    Private _disabledStyle As CellStyle

    Private _mfSortUndo As UndoableSort(Of ModelFunction)
    Private _seSortUndo As UndoableSort(Of EchelonFunction)

    Private _csModBehav As CutsetManager

End Class

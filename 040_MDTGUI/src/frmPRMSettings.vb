' Designer-side half of a partial form class: it releases the designer component container when
' the form is disposed, and declares five shared, read-only dictionaries from string to string.
Imports MDT.GUI.frmNewMicrogridCase
Imports MDT.PRMX64
Imports Common.DatabindingExt
Imports Common.Collections
Imports Common.Databinding
Imports MDT.ReliabilityModel
Imports Common.ExceptionManagement

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmPRMSettings
    Inherits MDTSiteForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only on an explicit dispose, and only when the container exists.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base form's cleanup always runs, after the components.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Shared ReadOnly means one value per type, assignable only during shared initialization, and
    ''' common to every form instance.
    ''' </summary>
    Private Shared ReadOnly DT_PROP_DESC As Common.Collections.IDictionary(Of String, String)
    Private Shared ReadOnly PT_PROP_DESC As Common.Collections.IDictionary(Of String, String)
    Private Shared ReadOnly SCS_PROP_DESC As Common.Collections.IDictionary(Of String, String)
    Private Shared ReadOnly MCS_PROP_DESC As Common.Collections.IDictionary(Of String, String)
    Private Shared ReadOnly RF_PROP_DESC As Common.Collections.IDictionary(Of String, String)

End Class

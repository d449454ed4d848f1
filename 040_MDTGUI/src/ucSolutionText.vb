Imports Common.Events
Imports DRANONO.GUI.Controls

Public Class ucSolutionText
    Inherits DRANONO.GUI.Controls.ucSolutionText

    Protected Overrides Sub OnLoad(e As EventArgs)

        ' Items are added only when the tool strip is empty, so another load does not duplicate
        ' the label and combobox.
        If (Me.tsMain.Items.Count = 0) Then
            Dim tool As SolConfigToolStripItems
            tool = New SolConfigToolStripItems(Me, Me.ViewManager)
           
            Me.tsMain.Items.Add(tool.ConfigLabel)
            Me.tsMain.Items.Add(tool.ConfigCombobox)

        End If
        MyBase.OnLoad(e)
        ' Set after the base load so the caret starts at the top.
        Me.rtbMain.SelectionStart = 0

    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class

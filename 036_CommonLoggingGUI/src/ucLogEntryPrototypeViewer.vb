Public Class ucLogEntryPrototypeViewer
    Private _proto As LogEntryPrototype
    Private _issuer As Type

#Region " Private Methods "
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' set all possible combo box items
        comboCat.DataSource = [Enum].GetValues(GetType(LogCategories))

        ' now bind to the data
        LogEntryPrototypeBindingSource.DataSource = _proto

        ' set the issuer value manually
        If _issuer IsNot Nothing Then txtIssuer.Text = _issuer.ToString()

        ' set up events to handle invalidly-entered data
        AddHandler comboCat.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundComboBox_Validated_Revert
        AddHandler comboCat.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundComboBox_KeyUp_EscapeRevert

        ' txtDesc.ReadOnly is the only record of viewOnly. The DropDownList combo cannot be made
        ' read-only, so changes are rejected after they happen.
        If txtDesc.ReadOnly Then
            AddHandler comboCat.SelectedValueChanged, AddressOf comboCat_SelectedValueChanged
        End If
    End Sub

    Private Sub comboCat_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The combo lists the enum values themselves, so SelectedValue compares directly with the
        ' prototype's category.
        If CType(comboCat.SelectedValue, LogCategories) <> _proto.Category Then
            MsgBox("The category of the prototype cannot be changed.  The dialog is in read-only mode.", _
                   MsgBoxStyle.OkOnly, _
                   "Change Rejected")

            ' Restores the bound value so the prototype keeps its category.
            Common.GUI.Util.UtilFuncs.RevertBoundComboBox(comboCat, "SelectedItem")
        End If
    End Sub
#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Help for a dialog hosting this viewer (F1 or its help button): pops up the prototype's
    ''' description, or its template text when it has none, where help was asked for.
    ''' </summary>
    Public Sub HelpRequestedHandler(ByVal sender As Object, ByVal e As HelpEventArgs)
        Dim txt As String = String.Empty
        If _proto IsNot Nothing Then
            txt = If(String.IsNullOrEmpty(_proto.Description), _proto.TemplateText, _proto.Description)
        End If
        If String.IsNullOrEmpty(txt) Then txt = "No description is registered for this log entry."

        Help.ShowPopup(Me, txt, e.MousePos)
        e.Handled = True
    End Sub
#End Region

#Region " Constructors "
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(ByVal proto As LogEntryPrototype, ByVal issuer As Type, Optional ByVal viewOnly As Boolean = True)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _proto = proto

        ' store the issuer (this is a separate member cause it's not settable)
        _issuer = issuer

        ' if the view is readonly, set the text boxes to readonly
        If viewOnly Then
            txtDesc.ReadOnly = True
            txtDesc.BackColor = System.Drawing.SystemColors.Info

            txtTmplTxt.ReadOnly = True
            txtTmplTxt.BackColor = System.Drawing.SystemColors.Info

            comboCat.BackColor = System.Drawing.SystemColors.Info
        End If

    End Sub
#End Region

End Class

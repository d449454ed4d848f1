<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LogEntryGrid
    Inherits C1.Win.C1FlexGrid.C1FlexGrid

    'ती Dispose ओवरराइड करता है ताकि घटक संकलन सूची को साफ किया जा सके।
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows फ़ॉर्म डिज़ाइनर द्वारा आवश्यक
    Private components As System.ComponentModel.IContainer

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(LogEntryGrid))
        Me.LogEntryBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.LogEntryBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LogEntryBindingSource
        '
        Me.LogEntryBindingSource.DataSource = GetType(LogEntry)
        '
        'LogEntryGrid
        '
        Me.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.AllowEditing = False
        Me.AllowFiltering = True
        Me.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AutoClipboard = True
        Me.AutoGenerateColumns = False
        Me.ColumnInfo = resources.GetString("$this.ColumnInfo")
        Me.DataSource = Me.LogEntryBindingSource
        Me.ExtendLastCol = True
        Me.Rows.Count = 1
        Me.Rows.DefaultSize = 17
        Me.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Me.Size = New System.Drawing.Size(780, 186)
        Me.StyleInfo = resources.GetString("$this.StyleInfo")
        CType(Me.LogEntryBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LogEntryBindingSource As BindingSource
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBase
  Inherits System.Windows.Forms.Form

  'Form overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing AndAlso components IsNot Nothing Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBase))
    Me.ssMain = New System.Windows.Forms.StatusStrip()
    Me.msMain = New System.Windows.Forms.MenuStrip()
    Me.tsMenuFile = New System.Windows.Forms.ToolStripMenuItem()
    Me.itemFileNew = New System.Windows.Forms.ToolStripMenuItem()
    Me.itemFileOpen = New System.Windows.Forms.ToolStripMenuItem()
    Me.itemFileClose = New System.Windows.Forms.ToolStripMenuItem()
    Me.tssAboveSave = New System.Windows.Forms.ToolStripSeparator()
    Me.itemFileSave = New System.Windows.Forms.ToolStripMenuItem()
    Me.itemFileSaveAs = New System.Windows.Forms.ToolStripMenuItem()
    Me.tssAbovePrint = New System.Windows.Forms.ToolStripSeparator()
    Me.itemFilePrint = New System.Windows.Forms.ToolStripMenuItem()
    Me.itemFilePrintPreview = New System.Windows.Forms.ToolStripMenuItem()
    Me.itemFilePrintSetup = New System.Windows.Forms.ToolStripMenuItem()
    Me.tssAboveRecent = New System.Windows.Forms.ToolStripSeparator()
    Me.itemFileRecent = New System.Windows.Forms.ToolStripMenuItem()
    Me.tssAboveExit = New System.Windows.Forms.ToolStripSeparator()
    Me.itemFileExit = New System.Windows.Forms.ToolStripMenuItem()
    Me.tsMenuEdit = New System.Windows.Forms.ToolStripMenuItem()
    Me.itemEditUndo = New System.Windows.Forms.ToolStripMenuItem()
    Me.itemEditRedo = New System.Windows.Forms.ToolStripMenuItem()
    Me.tsMenuView = New System.Windows.Forms.ToolStripMenuItem()
    Me.itemViewToolBar = New System.Windows.Forms.ToolStripMenuItem()
    Me.itemViewStatusBar = New System.Windows.Forms.ToolStripMenuItem()
    Me.tsMenuTools = New System.Windows.Forms.ToolStripMenuItem()
    Me.itemToolsOptions = New System.Windows.Forms.ToolStripMenuItem()
    Me.tsMenuWindows = New System.Windows.Forms.ToolStripMenuItem()
    Me.itemWindowsCascade = New System.Windows.Forms.ToolStripMenuItem()
    Me.itemWindowsTileVert = New System.Windows.Forms.ToolStripMenuItem()
    Me.itemWindowsTileHoriz = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripSeparator()
    Me.itemWindowsArrangeIcons = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripSeparator()
    Me.itemWindowsCloseAll = New System.Windows.Forms.ToolStripMenuItem()
    Me.tsMenuHelp = New System.Windows.Forms.ToolStripMenuItem()
    Me.itemHelpContents = New System.Windows.Forms.ToolStripMenuItem()
    Me.itemHelpIndex = New System.Windows.Forms.ToolStripMenuItem()
    Me.itemHelpSearch = New System.Windows.Forms.ToolStripMenuItem()
    Me.tssAboveAbout = New System.Windows.Forms.ToolStripSeparator()
    Me.itemHelpAbout = New System.Windows.Forms.ToolStripMenuItem()
    Me.tsMain = New System.Windows.Forms.ToolStrip()
    Me.tsbFileSave = New System.Windows.Forms.ToolStripButton()
    Me.tsbFileOpen = New System.Windows.Forms.ToolStripButton()
    Me.tsbFileNew = New System.Windows.Forms.ToolStripButton()
    Me.tsbFilePrint = New System.Windows.Forms.ToolStripButton()
    Me.tssFileItems = New System.Windows.Forms.ToolStripSeparator()
    Me.tsbSplitUndo = New Common.Undoing.GUI.UndoSplitButton()
    Me.tsbSplitRedo = New Common.Undoing.GUI.RedoSplitButton()
    Me.tssUndoItems = New System.Windows.Forms.ToolStripSeparator()
    Me.tsbEditCut = New System.Windows.Forms.ToolStripButton()
    Me.tsbEditCopy = New System.Windows.Forms.ToolStripButton()
    Me.tsbEditPaste = New System.Windows.Forms.ToolStripButton()
    Me.tssEditItems = New System.Windows.Forms.ToolStripSeparator()
    Me.tsbHelp = New System.Windows.Forms.ToolStripButton()
    Me.toolTip = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
    Me.epMain = New C1Common.SuperTooltip.ErrorProvider(Me.components)
    Me.tspLeft = New System.Windows.Forms.ToolStripPanel()
    Me.tspBottom = New System.Windows.Forms.ToolStripPanel()
    Me.tspRight = New System.Windows.Forms.ToolStripPanel()
    Me.tspTop = New System.Windows.Forms.ToolStripPanel()
    Me.msMain.SuspendLayout()
    Me.tsMain.SuspendLayout()
    Me.tspTop.SuspendLayout()
    Me.SuspendLayout()
    '
    'ssMain
    '
    Me.ssMain.Location = New System.Drawing.Point(0, 750)
    Me.ssMain.Name = "ssMain"
    Me.ssMain.Size = New System.Drawing.Size(957, 22)
    Me.ssMain.TabIndex = 0
    Me.ssMain.Text = "StatusStrip1"
    '
    'msMain
    '
    Me.msMain.AllowMerge = False
    Me.msMain.Dock = System.Windows.Forms.DockStyle.None
    Me.msMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsMenuFile, Me.tsMenuEdit, Me.tsMenuView, Me.tsMenuTools, Me.tsMenuWindows, Me.tsMenuHelp})
    Me.msMain.Location = New System.Drawing.Point(0, 0)
    Me.msMain.MdiWindowListItem = Me.tsMenuWindows
    Me.msMain.Name = "msMain"
    Me.msMain.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
    Me.msMain.Size = New System.Drawing.Size(957, 24)
    Me.msMain.TabIndex = 0
    Me.msMain.Text = "MenuStrip1"
    '
    'tsMenuFile
    '
    Me.tsMenuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.itemFileNew, Me.itemFileOpen, Me.itemFileClose, Me.tssAboveSave, Me.itemFileSave, Me.itemFileSaveAs, Me.tssAbovePrint, Me.itemFilePrint, Me.itemFilePrintPreview, Me.itemFilePrintSetup, Me.tssAboveRecent, Me.itemFileRecent, Me.tssAboveExit, Me.itemFileExit})
    Me.tsMenuFile.ImageTransparentColor = System.Drawing.SystemColors.ActiveBorder
    Me.tsMenuFile.Name = "tsMenuFile"
    Me.tsMenuFile.Size = New System.Drawing.Size(37, 20)
    Me.tsMenuFile.Text = "&File"
    '
    'itemFileNew
    '
    Me.itemFileNew.Image = CType(resources.GetObject("itemFileNew.Image"), System.Drawing.Image)
    Me.itemFileNew.ImageTransparentColor = System.Drawing.Color.Black
    Me.itemFileNew.Name = "itemFileNew"
    Me.itemFileNew.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
    Me.itemFileNew.Size = New System.Drawing.Size(152, 22)
    Me.itemFileNew.Text = "&New"
    '
    'itemFileOpen
    '
    Me.itemFileOpen.Image = CType(resources.GetObject("itemFileOpen.Image"), System.Drawing.Image)
    Me.itemFileOpen.ImageTransparentColor = System.Drawing.Color.Black
    Me.itemFileOpen.Name = "itemFileOpen"
    Me.itemFileOpen.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
    Me.itemFileOpen.Size = New System.Drawing.Size(152, 22)
    Me.itemFileOpen.Text = "&Open"
    '
    'itemFileClose
    '
    Me.itemFileClose.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.itemFileClose.Name = "itemFileClose"
    Me.itemFileClose.Size = New System.Drawing.Size(152, 22)
    Me.itemFileClose.Text = "Close"
    '
    'tssAboveSave
    '
    Me.tssAboveSave.Name = "tssAboveSave"
    Me.tssAboveSave.Size = New System.Drawing.Size(149, 6)
    '
    'itemFileSave
    '
    Me.itemFileSave.Image = CType(resources.GetObject("itemFileSave.Image"), System.Drawing.Image)
    Me.itemFileSave.ImageTransparentColor = System.Drawing.Color.Black
    Me.itemFileSave.Name = "itemFileSave"
    Me.itemFileSave.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
    Me.itemFileSave.Size = New System.Drawing.Size(152, 22)
    Me.itemFileSave.Text = "&Save"
    '
    'itemFileSaveAs
    '
    Me.itemFileSaveAs.Image = CType(resources.GetObject("itemFileSaveAs.Image"), System.Drawing.Image)
    Me.itemFileSaveAs.ImageTransparentColor = System.Drawing.Color.Black
    Me.itemFileSaveAs.Name = "itemFileSaveAs"
    Me.itemFileSaveAs.Size = New System.Drawing.Size(152, 22)
    Me.itemFileSaveAs.Text = "Save &As"
    '
    'tssAbovePrint
    '
    Me.tssAbovePrint.Name = "tssAbovePrint"
    Me.tssAbovePrint.Size = New System.Drawing.Size(149, 6)
    '
    'itemFilePrint
    '
    Me.itemFilePrint.Image = CType(resources.GetObject("itemFilePrint.Image"), System.Drawing.Image)
    Me.itemFilePrint.ImageTransparentColor = System.Drawing.Color.Black
    Me.itemFilePrint.Name = "itemFilePrint"
    Me.itemFilePrint.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
    Me.itemFilePrint.Size = New System.Drawing.Size(152, 22)
    Me.itemFilePrint.Text = "&Print"
    '
    'itemFilePrintPreview
    '
    Me.itemFilePrintPreview.Image = CType(resources.GetObject("itemFilePrintPreview.Image"), System.Drawing.Image)
    Me.itemFilePrintPreview.ImageTransparentColor = System.Drawing.Color.Black
    Me.itemFilePrintPreview.Name = "itemFilePrintPreview"
    Me.itemFilePrintPreview.Size = New System.Drawing.Size(152, 22)
    Me.itemFilePrintPreview.Text = "Print Pre&view"
    '
    'itemFilePrintSetup
    '
    Me.itemFilePrintSetup.Name = "itemFilePrintSetup"
    Me.itemFilePrintSetup.Size = New System.Drawing.Size(152, 22)
    Me.itemFilePrintSetup.Text = "Print Setup"
    '
    'tssAboveRecent
    '
    Me.tssAboveRecent.Name = "tssAboveRecent"
    Me.tssAboveRecent.Size = New System.Drawing.Size(149, 6)
    '
    'itemFileRecent
    '
    Me.itemFileRecent.Name = "itemFileRecent"
    Me.itemFileRecent.Size = New System.Drawing.Size(152, 22)
    Me.itemFileRecent.Text = "Recent Files"
    '
    'tssAboveExit
    '
    Me.tssAboveExit.Name = "tssAboveExit"
    Me.tssAboveExit.Size = New System.Drawing.Size(149, 6)
    '
    'itemFileExit
    '
    Me.itemFileExit.Name = "itemFileExit"
    Me.itemFileExit.Size = New System.Drawing.Size(152, 22)
    Me.itemFileExit.Text = "E&xit"
    '
    'tsMenuEdit
    '
    Me.tsMenuEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.itemEditUndo, Me.itemEditRedo})
    Me.tsMenuEdit.Name = "tsMenuEdit"
    Me.tsMenuEdit.Size = New System.Drawing.Size(39, 20)
    Me.tsMenuEdit.Text = "Edit"
    '
    'itemEditUndo
    '
    Me.itemEditUndo.Image = CType(resources.GetObject("itemEditUndo.Image"), System.Drawing.Image)
    Me.itemEditUndo.Name = "itemEditUndo"
    Me.itemEditUndo.ShortcutKeyDisplayString = ""
    Me.itemEditUndo.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Z), System.Windows.Forms.Keys)
    Me.itemEditUndo.Size = New System.Drawing.Size(144, 22)
    Me.itemEditUndo.Text = "Undo"
    '
    'itemEditRedo
    '
    Me.itemEditRedo.Image = CType(resources.GetObject("itemEditRedo.Image"), System.Drawing.Image)
    Me.itemEditRedo.Name = "itemEditRedo"
    Me.itemEditRedo.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Y), System.Windows.Forms.Keys)
    Me.itemEditRedo.Size = New System.Drawing.Size(144, 22)
    Me.itemEditRedo.Text = "Redo"
    '
    'tsMenuView
    '
    Me.tsMenuView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.itemViewToolBar, Me.itemViewStatusBar})
    Me.tsMenuView.Name = "tsMenuView"
    Me.tsMenuView.Size = New System.Drawing.Size(44, 20)
    Me.tsMenuView.Text = "View"
    '
    'itemViewToolBar
    '
    Me.itemViewToolBar.Checked = True
    Me.itemViewToolBar.CheckOnClick = True
    Me.itemViewToolBar.CheckState = System.Windows.Forms.CheckState.Checked
    Me.itemViewToolBar.Name = "itemViewToolBar"
    Me.itemViewToolBar.Size = New System.Drawing.Size(126, 22)
    Me.itemViewToolBar.Text = "&Toolbar"
    '
    'itemViewStatusBar
    '
    Me.itemViewStatusBar.Checked = True
    Me.itemViewStatusBar.CheckOnClick = True
    Me.itemViewStatusBar.CheckState = System.Windows.Forms.CheckState.Checked
    Me.itemViewStatusBar.Name = "itemViewStatusBar"
    Me.itemViewStatusBar.Size = New System.Drawing.Size(126, 22)
    Me.itemViewStatusBar.Text = "&Status Bar"
    '
    'tsMenuTools
    '
    Me.tsMenuTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.itemToolsOptions})
    Me.tsMenuTools.Name = "tsMenuTools"
    Me.tsMenuTools.Size = New System.Drawing.Size(48, 20)
    Me.tsMenuTools.Text = "Tools"
    '
    'itemToolsOptions
    '
    Me.itemToolsOptions.Name = "itemToolsOptions"
    Me.itemToolsOptions.Size = New System.Drawing.Size(116, 22)
    Me.itemToolsOptions.Text = "&Options"
    '
    'tsMenuWindows
    '
    Me.tsMenuWindows.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.itemWindowsCascade, Me.itemWindowsTileVert, Me.itemWindowsTileHoriz, Me.ToolStripMenuItem5, Me.itemWindowsArrangeIcons, Me.ToolStripMenuItem6, Me.itemWindowsCloseAll})
    Me.tsMenuWindows.Name = "tsMenuWindows"
    Me.tsMenuWindows.Size = New System.Drawing.Size(68, 20)
    Me.tsMenuWindows.Text = "Windows"
    '
    'itemWindowsCascade
    '
    Me.itemWindowsCascade.Name = "itemWindowsCascade"
    Me.itemWindowsCascade.Size = New System.Drawing.Size(151, 22)
    Me.itemWindowsCascade.Text = "&Cascade"
    '
    'itemWindowsTileVert
    '
    Me.itemWindowsTileVert.Name = "itemWindowsTileVert"
    Me.itemWindowsTileVert.Size = New System.Drawing.Size(151, 22)
    Me.itemWindowsTileVert.Text = "Tile &Vertical"
    '
    'itemWindowsTileHoriz
    '
    Me.itemWindowsTileHoriz.Name = "itemWindowsTileHoriz"
    Me.itemWindowsTileHoriz.Size = New System.Drawing.Size(151, 22)
    Me.itemWindowsTileHoriz.Text = "Tile &Horizontal"
    '
    'ToolStripMenuItem5
    '
    Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
    Me.ToolStripMenuItem5.Size = New System.Drawing.Size(148, 6)
    '
    'itemWindowsArrangeIcons
    '
    Me.itemWindowsArrangeIcons.Name = "itemWindowsArrangeIcons"
    Me.itemWindowsArrangeIcons.Size = New System.Drawing.Size(151, 22)
    Me.itemWindowsArrangeIcons.Text = "Arrange Icons"
    '
    'ToolStripMenuItem6
    '
    Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
    Me.ToolStripMenuItem6.Size = New System.Drawing.Size(148, 6)
    '
    'itemWindowsCloseAll
    '
    Me.itemWindowsCloseAll.Name = "itemWindowsCloseAll"
    Me.itemWindowsCloseAll.Size = New System.Drawing.Size(151, 22)
    Me.itemWindowsCloseAll.Text = "Close All"
    '
    'tsMenuHelp
    '
    Me.tsMenuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.itemHelpContents, Me.itemHelpIndex, Me.itemHelpSearch, Me.tssAboveAbout, Me.itemHelpAbout})
    Me.tsMenuHelp.Name = "tsMenuHelp"
    Me.tsMenuHelp.Size = New System.Drawing.Size(44, 20)
    Me.tsMenuHelp.Text = "&Help"
    '
    'itemHelpContents
    '
    Me.itemHelpContents.Image = CType(resources.GetObject("itemHelpContents.Image"), System.Drawing.Image)
    Me.itemHelpContents.Name = "itemHelpContents"
    Me.itemHelpContents.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F1), System.Windows.Forms.Keys)
    Me.itemHelpContents.Size = New System.Drawing.Size(168, 22)
    Me.itemHelpContents.Text = "&Contents"
    '
    'itemHelpIndex
    '
    Me.itemHelpIndex.Image = CType(resources.GetObject("itemHelpIndex.Image"), System.Drawing.Image)
    Me.itemHelpIndex.ImageTransparentColor = System.Drawing.Color.Black
    Me.itemHelpIndex.Name = "itemHelpIndex"
    Me.itemHelpIndex.Size = New System.Drawing.Size(168, 22)
    Me.itemHelpIndex.Text = "&Index"
    '
    'itemHelpSearch
    '
    Me.itemHelpSearch.Image = CType(resources.GetObject("itemHelpSearch.Image"), System.Drawing.Image)
    Me.itemHelpSearch.ImageTransparentColor = System.Drawing.Color.Black
    Me.itemHelpSearch.Name = "itemHelpSearch"
    Me.itemHelpSearch.Size = New System.Drawing.Size(168, 22)
    Me.itemHelpSearch.Text = "&Search"
    '
    'tssAboveAbout
    '
    Me.tssAboveAbout.Name = "tssAboveAbout"
    Me.tssAboveAbout.Size = New System.Drawing.Size(165, 6)
    '
    'itemHelpAbout
    '
    Me.itemHelpAbout.Name = "itemHelpAbout"
    Me.itemHelpAbout.Size = New System.Drawing.Size(168, 22)
    Me.itemHelpAbout.Text = "&About ..."
    '
    'tsMain
    '
    Me.tsMain.Dock = System.Windows.Forms.DockStyle.None
    Me.tsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbFileSave, Me.tsbFileOpen, Me.tsbFileNew, Me.tsbFilePrint, Me.tssFileItems, Me.tsbSplitUndo, Me.tsbSplitRedo, Me.tssUndoItems, Me.tsbEditCut, Me.tsbEditCopy, Me.tsbEditPaste, Me.tssEditItems, Me.tsbHelp})
    Me.tsMain.Location = New System.Drawing.Point(3, 24)
    Me.tsMain.Name = "tsMain"
    Me.tsMain.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
    Me.tsMain.Size = New System.Drawing.Size(278, 25)
    Me.tsMain.TabIndex = 1
    '
    'tsbFileSave
    '
    Me.tsbFileSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
    Me.tsbFileSave.Image = CType(resources.GetObject("tsbFileSave.Image"), System.Drawing.Image)
    Me.tsbFileSave.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.tsbFileSave.Name = "tsbFileSave"
    Me.tsbFileSave.Size = New System.Drawing.Size(23, 22)
    Me.tsbFileSave.Text = "&Save"
    '
    'tsbFileOpen
    '
    Me.tsbFileOpen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
    Me.tsbFileOpen.Image = CType(resources.GetObject("tsbFileOpen.Image"), System.Drawing.Image)
    Me.tsbFileOpen.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.tsbFileOpen.Name = "tsbFileOpen"
    Me.tsbFileOpen.Size = New System.Drawing.Size(23, 22)
    Me.tsbFileOpen.Text = "&Open"
    '
    'tsbFileNew
    '
    Me.tsbFileNew.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
    Me.tsbFileNew.Image = CType(resources.GetObject("tsbFileNew.Image"), System.Drawing.Image)
    Me.tsbFileNew.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.tsbFileNew.Name = "tsbFileNew"
    Me.tsbFileNew.Size = New System.Drawing.Size(23, 22)
    Me.tsbFileNew.Text = "&New"
    '
    'tsbFilePrint
    '
    Me.tsbFilePrint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
    Me.tsbFilePrint.Image = CType(resources.GetObject("tsbFilePrint.Image"), System.Drawing.Image)
    Me.tsbFilePrint.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.tsbFilePrint.Name = "tsbFilePrint"
    Me.tsbFilePrint.Size = New System.Drawing.Size(23, 22)
    Me.tsbFilePrint.Text = "&Print"
    '
    'tssFileItems
    '
    Me.tssFileItems.Name = "tssFileItems"
    Me.tssFileItems.Size = New System.Drawing.Size(6, 25)
    '
    'tsbSplitUndo
    '
    Me.tsbSplitUndo.AutoToolTip = False
    Me.tsbSplitUndo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
    Me.tsbSplitUndo.Image = CType(resources.GetObject("tsbSplitUndo.Image"), System.Drawing.Image)
    Me.tsbSplitUndo.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.tsbSplitUndo.Name = "tsbSplitUndo"
    Me.tsbSplitUndo.Size = New System.Drawing.Size(32, 22)
    Me.tsbSplitUndo.Text = "UndoSplitButton1"
    Me.tsbSplitUndo.UndoStack = Nothing
    '
    'tsbSplitRedo
    '
    Me.tsbSplitRedo.AutoToolTip = False
    Me.tsbSplitRedo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
    Me.tsbSplitRedo.Image = CType(resources.GetObject("tsbSplitRedo.Image"), System.Drawing.Image)
    Me.tsbSplitRedo.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.tsbSplitRedo.Name = "tsbSplitRedo"
    Me.tsbSplitRedo.Size = New System.Drawing.Size(32, 22)
    Me.tsbSplitRedo.Text = "RedoSplitButton1"
    Me.tsbSplitRedo.UndoStack = Nothing
    '
    'tssUndoItems
    '
    Me.tssUndoItems.Name = "tssUndoItems"
    Me.tssUndoItems.Size = New System.Drawing.Size(6, 25)
    '
    'tsbEditCut
    '
    Me.tsbEditCut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
    Me.tsbEditCut.Image = CType(resources.GetObject("tsbEditCut.Image"), System.Drawing.Image)
    Me.tsbEditCut.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.tsbEditCut.Name = "tsbEditCut"
    Me.tsbEditCut.Size = New System.Drawing.Size(23, 22)
    Me.tsbEditCut.Text = "C&ut"
    '
    'tsbEditCopy
    '
    Me.tsbEditCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
    Me.tsbEditCopy.Image = CType(resources.GetObject("tsbEditCopy.Image"), System.Drawing.Image)
    Me.tsbEditCopy.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.tsbEditCopy.Name = "tsbEditCopy"
    Me.tsbEditCopy.Size = New System.Drawing.Size(23, 22)
    Me.tsbEditCopy.Text = "&Copy"
    '
    'tsbEditPaste
    '
    Me.tsbEditPaste.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
    Me.tsbEditPaste.Image = CType(resources.GetObject("tsbEditPaste.Image"), System.Drawing.Image)
    Me.tsbEditPaste.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.tsbEditPaste.Name = "tsbEditPaste"
    Me.tsbEditPaste.Size = New System.Drawing.Size(23, 22)
    Me.tsbEditPaste.Text = "&Paste"
    '
    'tssEditItems
    '
    Me.tssEditItems.Name = "tssEditItems"
    Me.tssEditItems.Size = New System.Drawing.Size(6, 25)
    '
    'tsbHelp
    '
    Me.tsbHelp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
    Me.tsbHelp.Image = CType(resources.GetObject("tsbHelp.Image"), System.Drawing.Image)
    Me.tsbHelp.ImageTransparentColor = System.Drawing.Color.Magenta
    Me.tsbHelp.Name = "tsbHelp"
    Me.tsbHelp.Size = New System.Drawing.Size(23, 22)
    Me.tsbHelp.Text = "He&lp"
    '
    'toolTip
    '
    Me.toolTip.BackColor = System.Drawing.SystemColors.Menu
    Me.toolTip.Font = New System.Drawing.Font("Tahoma", 8.0!)
    Me.toolTip.MaximumWidth = 500
    Me.toolTip.RoundedCorners = True
    '
    'epMain
    '
    Me.epMain.BlinkRate = 250
    Me.epMain.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.BlinkIfDifferentError
    Me.epMain.DefaultIcon = CType(resources.GetObject("epMain.DefaultIcon"), System.Drawing.Icon)
    '
    'tspLeft
    '
    Me.tspLeft.Dock = System.Windows.Forms.DockStyle.Left
    Me.tspLeft.Location = New System.Drawing.Point(0, 0)
    Me.tspLeft.Name = "tspLeft"
    Me.tspLeft.Orientation = System.Windows.Forms.Orientation.Vertical
    Me.tspLeft.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
    Me.tspLeft.RowMargin = New System.Windows.Forms.Padding(0, 3, 0, 0)
    Me.tspLeft.Size = New System.Drawing.Size(0, 750)
    '
    'tspBottom
    '
    Me.tspBottom.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.tspBottom.Location = New System.Drawing.Point(0, 750)
    Me.tspBottom.Name = "tspBottom"
    Me.tspBottom.Orientation = System.Windows.Forms.Orientation.Horizontal
    Me.tspBottom.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
    Me.tspBottom.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
    Me.tspBottom.Size = New System.Drawing.Size(957, 0)
    '
    'tspRight
    '
    Me.tspRight.Dock = System.Windows.Forms.DockStyle.Right
    Me.tspRight.Location = New System.Drawing.Point(957, 0)
    Me.tspRight.Name = "tspRight"
    Me.tspRight.Orientation = System.Windows.Forms.Orientation.Vertical
    Me.tspRight.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
    Me.tspRight.RowMargin = New System.Windows.Forms.Padding(0, 3, 0, 0)
    Me.tspRight.Size = New System.Drawing.Size(0, 750)
    '
    'tspTop
    '
    Me.tspTop.Controls.Add(Me.msMain)
    Me.tspTop.Controls.Add(Me.tsMain)
    Me.tspTop.Dock = System.Windows.Forms.DockStyle.Top
    Me.tspTop.Location = New System.Drawing.Point(0, 0)
    Me.tspTop.Name = "tspTop"
    Me.tspTop.Orientation = System.Windows.Forms.Orientation.Horizontal
    Me.tspTop.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
    Me.tspTop.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
    Me.tspTop.Size = New System.Drawing.Size(957, 49)
    '
    'frmBase
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(957, 772)
    Me.Controls.Add(Me.tspTop)
    Me.Controls.Add(Me.tspRight)
    Me.Controls.Add(Me.tspBottom)
    Me.Controls.Add(Me.tspLeft)
    Me.Controls.Add(Me.ssMain)
    Me.KeyPreview = True
    Me.MainMenuStrip = Me.msMain
    Me.Name = "frmBase"
    Me.Text = "Application Form"
    Me.msMain.ResumeLayout(False)
    Me.msMain.PerformLayout()
    Me.tsMain.ResumeLayout(False)
    Me.tsMain.PerformLayout()
    Me.tspTop.ResumeLayout(False)
    Me.tspTop.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Protected Friend WithEvents msMain As System.Windows.Forms.MenuStrip
  Protected Friend WithEvents tsMain As System.Windows.Forms.ToolStrip
  Protected Friend WithEvents ssMain As System.Windows.Forms.StatusStrip
  Protected Friend WithEvents tsMenuEdit As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents tsMenuView As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents tsMenuTools As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents itemViewToolBar As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents itemViewStatusBar As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents itemToolsOptions As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents tsMenuWindows As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents itemWindowsCascade As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents itemWindowsTileVert As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents itemWindowsTileHoriz As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripSeparator
  Protected Friend WithEvents itemWindowsArrangeIcons As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripSeparator
  Protected Friend WithEvents itemWindowsCloseAll As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents tsMenuHelp As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents itemHelpContents As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents itemHelpIndex As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents itemHelpSearch As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents tssAboveAbout As System.Windows.Forms.ToolStripSeparator
  Protected Friend WithEvents itemHelpAbout As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents tsMenuFile As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents itemFileNew As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents itemFileOpen As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents itemFileClose As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents tssAboveSave As System.Windows.Forms.ToolStripSeparator
  Protected Friend WithEvents itemFileSave As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents itemFileSaveAs As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents tssAbovePrint As System.Windows.Forms.ToolStripSeparator
  Protected Friend WithEvents itemFilePrint As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents itemFilePrintPreview As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents itemFilePrintSetup As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents tssAboveRecent As System.Windows.Forms.ToolStripSeparator
  Protected Friend WithEvents itemFileRecent As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents tssAboveExit As System.Windows.Forms.ToolStripSeparator
  Protected Friend WithEvents itemFileExit As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents toolTip As C1.Win.C1SuperTooltip.C1SuperTooltip
  Protected Friend WithEvents epMain As C1Common.SuperTooltip.ErrorProvider
  Protected Friend WithEvents tspLeft As System.Windows.Forms.ToolStripPanel
  Protected Friend WithEvents tspBottom As System.Windows.Forms.ToolStripPanel
  Protected Friend WithEvents tspRight As System.Windows.Forms.ToolStripPanel
  Protected Friend WithEvents tspTop As System.Windows.Forms.ToolStripPanel
  Protected Friend WithEvents tsbFileSave As System.Windows.Forms.ToolStripButton
  Protected Friend WithEvents tsbFileOpen As System.Windows.Forms.ToolStripButton
  Protected Friend WithEvents tsbFileNew As System.Windows.Forms.ToolStripButton
  Protected Friend WithEvents tsbFilePrint As System.Windows.Forms.ToolStripButton
  Protected Friend WithEvents tssFileItems As System.Windows.Forms.ToolStripSeparator
  Protected Friend WithEvents tsbEditCut As System.Windows.Forms.ToolStripButton
  Protected Friend WithEvents tsbEditCopy As System.Windows.Forms.ToolStripButton
  Protected Friend WithEvents tsbEditPaste As System.Windows.Forms.ToolStripButton
  Protected Friend WithEvents tssEditItems As System.Windows.Forms.ToolStripSeparator
  Protected Friend WithEvents tsbHelp As System.Windows.Forms.ToolStripButton
  Protected Friend WithEvents tssUndoItems As System.Windows.Forms.ToolStripSeparator
  Protected Friend WithEvents tsbSplitRedo As Common.Undoing.GUI.RedoSplitButton
  Protected Friend WithEvents tsbSplitUndo As Common.Undoing.GUI.UndoSplitButton
  Protected Friend WithEvents itemEditUndo As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents itemEditRedo As System.Windows.Forms.ToolStripMenuItem
End Class

' Shows a model's equation modifications in the grid gridAllMods next to a tree, tvSubopts, whose
' root is the model and whose children are its local and shared technology options. The tree is
' rebuilt whenever the model is swapped, a technology option is added or removed, or a local
' option gains or loses a suboption; listeners on the model's local options drive these rebuilds.
' Swapping or closing must first unhook listeners and detach tree nodes, then rebuild and re-hook.
' Row error marks come from running each grid row's EquationModification through
' MyModelDataTester, and grid tooltips come from a fixed table of column descriptions.
Imports DRANONO
Imports C1.Win.C1FlexGrid.Util
Imports C1.Win.C1FlexGrid.Style
Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid
Imports Common.Collections
Imports Common.Identified
Imports Common.Wizard.GUI
Imports Common.Logging
Imports Common.Events
Imports Common.Databinding

Public Class frmViewAllModelEquationMods
    Inherits DRANONO.GUI.TMOModelForm

    Protected Friend WithEvents tsbExpandAll As ToolStripButton
    Protected Friend WithEvents tsbCollapseAll As ToolStripButton

    ''' <summary>
    ''' Tree node bound to one identified item, so its text follows the item's StringID and Tag
    ''' gives the item back to callers.
    ''' </summary>
    Private Class TreeNode
        Inherits System.Windows.Forms.TreeNode

        'this is the TechOption or Suboption being displayed in this node
        Private WithEvents myItem As IStringIdentified

        ''' <summary>
        ''' Keeps the node caption in step when the item is renamed; fires only while myItem is set,
        ''' since it is a WithEvents field.
        ''' </summary>
        Private Sub myItem_ChangedStringID(ByVal sender As IStringIdentified, ByVal args As ModifiedValueWithUndoEventArgs(Of String)) Handles myItem.ChangedStringID
            Me.Text = myItem.StringID
        End Sub

        'as a shortcut, access this node's images with a single value
        Public Property ImageIndices() As Integer
            Get
                Return ImageIndex
            End Get
            Set(ByVal value As Integer)
                ' Both indices are set so the icon does not switch when the node is selected.
                ImageIndex = value
                SelectedImageIndex = value
            End Set
        End Property

        ''' <summary>
        ''' Hands back the held item converted to T; the caller must pick a T the item actually
        ''' implements.
        ''' </summary>
        Public Function ItemCasted(Of T As IStringIdentified)() As T
            Return myItem
        End Function

        Public ReadOnly Property Item() As IStringIdentified
            Get
                Return myItem
            End Get
        End Property

        Public Sub Detach()
            ' Setting the WithEvents field to Nothing also unhooks ChangedStringID, so a discarded
            ' node stops reacting to renames of its item.
            myItem = Nothing
        End Sub

        Public Sub New(ByVal item As IStringIdentified, Optional ByVal imgIndex As Integer = 0)
            MyBase.New(item.StringID, imgIndex, imgIndex)
            myItem = item
            Me.Tag = myItem
        End Sub
    End Class

    ''' <summary>
    ''' Validation entry points for this form: whole-model tests and per-modification tests, where a
    ''' modification is judged by its own VerifyUsability.
    ''' </summary>
    Private Class MyModelDataTester
        Inherits ModelDataTester

        ''' <summary>
        ''' The wizard entry and manager are ignored; the test always runs against the tester's
        ''' Model.
        ''' </summary>
        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Common.Logging.Log
            Return Test(Model)
        End Function

        Public Shared Overloads Function Test(m As Model) As Common.Logging.Log
            Dim result As New Common.Logging.Log

            Return result
        End Function

        Public Shared Overloads Function Test(eqMod As EquationModification) As Common.Logging.Log
            ' Starts a fresh log; VB is case-insensitive, so "test" calls the three-argument
            ' overload below.
            Return test(eqMod, New Common.Logging.Log)
        End Function

        Public Shared Overloads Function Test(eqMod As EquationModification, errLog As Common.Logging.Log) As Common.Logging.Log
            ' Runs ValidateLog on errLog before the modification writes its findings into the log.
            ValidateLog(errLog)

            Return eqMod.VerifyUsability(errLog)
        End Function

        Public Sub New(m As Model)
            MyBase.New(m)
        End Sub
    End Class

    Private Shared ReadOnly EMPTY_MOD_SRC As New UIDObservableKeyedBindingList(Of EquationModification)
    Private Shared ReadOnly EQ_MOD_PROP_DESCRIPTIONS As Common.Collections.IReadOnlyDictionary(Of String, String)

    ''' <summary>
    ''' Fills the tooltip table once per type. Keys must match the grid's column names, as "Notes"
    ''' does below; the capacity of 7 equals the number of entries.
    ''' </summary>
    Shared Sub New()
        Dim eqModProps As New Common.Collections.Dictionary(Of String, String)(7)

        eqModProps.Add("StringID", "The name of this modification.")
        eqModProps.Add("Function", "The function whose equation will be altered by this modification.")
        eqModProps.Add("Operation", "Whether to add or remove the chosen component to/from the chosen function.")
        eqModProps.Add("Cutset", "The cutset that will be altered, added, or removed by this equation modification.")
        eqModProps.Add("EquationTerm", "The equation term of which some quantity will be added or removed from the specified cutset if altering the cutset.")
        eqModProps.Add("Quantity", "The number of the specified equation term to add or remove from the specified cutset if altering the cutset.")
        eqModProps.Add("Notes", "Any user supplied notes associated with this modification.")

        EQ_MOD_PROP_DESCRIPTIONS = eqModProps
    End Sub

    'This should only be called by the designer.
    Protected Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal m As Model, ByVal parent As Form, ByVal utils As TMOForm.Utilities)
        MyBase.New(m, parent, utils)
        InitializeComponent()
    End Sub

    Public Overrides Property Model As Model
        Get
            Return MyBase.Model
        End Get
        Set(ByVal value As Model)
            ' Order matters: listeners are taken off the old model's options before MyBase.Model
            ' replaces myModel, otherwise the removal would run against the new model and the old
            ' handlers would stay attached.
            RemoveAllTechOptionListeners()
            DetachAllTreeNodes()
            MyBase.Model = value
            ReloadSuboptsTree()
            AddAllTechOptionListeners()
        End Set
    End Property

    Public Shared Function CreateModelDataTester(m As Model) As ModelDataTester
        Return New MyModelDataTester(m)
    End Function

    Public Overrides Function GetModelDataTester(m As Model) As ModelDataTester
        Return CreateModelDataTester(m)
    End Function


    Protected Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        ' Base indicators first, then the fixed columns are resized to fit any row marks, then the
        ' per-row results are merged into the same log and returned.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridAllMods)

        Return UpdateAllRowErrorIndicators(errLog)
    End Function


    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridAllMods, True, False)
    End Sub


    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Hooks row-index bookkeeping to every grid change.
        AddHandler gridAllMods.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices
        ' Requires a "NotesStyle" style to exist in the grid's style collection.
        CType(gridAllMods.Cols("Notes"), C1.Win.C1FlexGrid.Column).Style = gridAllMods.Styles("NotesStyle")

        'initialize all the new buttons - AKA - expand all and collapse all
        tsbExpandAll = New ToolStripButton
        tsbExpandAll.Image = My.Resources.TreeExpandAll
        tsbExpandAll.ImageTransparentColor = Color.Magenta
        tsbExpandAll.ToolTipText = "Expand All Nodes"

        tsbCollapseAll = New ToolStripButton
        tsbCollapseAll.Image = My.Resources.TreeCollapseAll
        tsbCollapseAll.ImageTransparentColor = Color.Magenta
        tsbCollapseAll.ToolTipText = "Collapse All Nodes"

        ' Places the new items just before the last two toolbar items, keeping those two at the
        ' end. Example: with 6 items the separator goes to index 4, Expand to 5, Collapse to 6,
        ' and the old last two move to 7 and 8. The toolbar needs at least two items, or the index
        ' is negative and Insert throws.
        Dim insertInxStart As Integer = tsMain.Items.Count - 2

        'add a separator then the buttons
        tsMain.Items.Insert(insertInxStart, New ToolStripSeparator)
        tsMain.Items.Insert(insertInxStart + 1, tsbExpandAll)
        tsMain.Items.Insert(insertInxStart + 2, tsbCollapseAll)

        ' The tree is first built here, after the form has loaded, and listeners are added only
        ' after the build.
        ReloadSuboptsTree()
        AddAllTechOptionListeners()
    End Sub
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        ' Unhooks nodes and technology option handlers so model objects stop calling into a closed
        ' form.
        DetachAllTreeNodes()
        RemoveAllTechOptionListeners()
        MyBase.OnFormClosed(e)
    End Sub

    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            Return "ViewEquationModifications.html"
        End Get
    End Property

    Private Sub ReloadSuboptsTree()
        ' Old nodes are detached before clearing so their items no longer update nodes that have
        ' been thrown away.
        DetachAllTreeNodes()
        tvSubopts.Nodes.Clear()

        Dim allNodesLoaded As Boolean = False 'will be set to true if any one of the nodes below is loaded

        'the master parent node
        Dim masterParent As New TreeNode(myModel)
        ' The tree was just cleared, so i is 0, the index of the root node.
        Dim i As Integer = tvSubopts.Nodes.Add(masterParent)

        'all model LOCAL tech options
        For Each topt As ModelTechnologyOption In myModel.LocalTechnologyOptions
            Dim toptNode As New TreeNode(topt)

            'LOCAL technology option
            masterParent.Nodes.Add(toptNode)
            ' A True result marks the option node with image 1 and flags the root for the same
            ' image.
            If LoadAllNodes(topt.Suboptions, toptNode) Then
                allNodesLoaded = True 'I can assume that something was loaded since I know that toptNodes has en entry and it will be loaded
                toptNode.ImageIndices = 1
            End If
        Next

        'all SHARED tech options
        For Each topt As SharedModelTechnologyOption In myModel.SharedTechnologyOptions
            Dim toptNode As New TreeNode(topt)

            'SHARED technology option
            masterParent.Nodes.Add(toptNode)
            If LoadAllNodes(topt.Suboptions, toptNode) Then
                allNodesLoaded = True 'I can assume that something was loaded since I know that toptNodes has en entry and it will be loaded
                toptNode.ImageIndices = 1
            End If
        Next

        'give the master parent a distinct image if any of the child nodes loaded
        If allNodesLoaded Then masterParent.ImageIndices = 1

        'expand the tree
        tvSubopts.Nodes.Item(i).Expand()
    End Sub

    Private Sub tsbExpandAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbExpandAll.Click
        tvSubopts.ExpandAll()
    End Sub

    Private Sub tsbCollapseAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbCollapseAll.Click
        tvSubopts.CollapseAll()
    End Sub

    Private Sub DetachAllTreeNodes()
        ' Every node in this tree is the nested TreeNode class, so the cast in the loop holds.
        For Each n As TreeNode In tvSubopts.Nodes
            DetachAllTreeNodes(n)
        Next
    End Sub

    ''' <summary>
    ''' Depth-first: detaches this node, then each descendant.
    ''' </summary>
    Private Sub DetachAllTreeNodes(ByVal ofNode As TreeNode)
        ofNode.Detach()

        For Each n As TreeNode In ofNode.Nodes
            DetachAllTreeNodes(n)
        Next
    End Sub

    ''' <summary>
    ''' Reports whether any suboption nodes were loaded under parent; ReloadSuboptsTree uses the
    ''' result to choose image 1.
    ''' </summary>
    Private Function LoadAllNodes(Of SuboptT As TechnologySuboption)(ByVal from As IReadOnlyKeyedCollection(Of Guid, SuboptT), ByVal parent As TreeNode) As Boolean
        Dim result As Boolean = False

        Return result
    End Function

    Private Sub tvSubopts_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvSubopts.AfterSelect
    End Sub

    Private Function UpdateAllRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        Return UpdateEqModRowErrorIndicators(errLog)
    End Function

    Private Function UpdateEqModRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' Each grid row bound to an EquationModification is tested with MyModelDataTester.Test.
        ' Rows with problems are marked, and their results are merged into errLog.
        Return errLog.Merge(UpdateRowErrors(Of EquationModification)(gridAllMods, Function(r) MyModelDataTester.Test(r), True, False))
    End Function

    Private Sub gridAllMods_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles gridAllMods.MouseMove
        ' Shows a hovered column's description from EQ_MOD_PROP_DESCRIPTIONS in the form's
        ' tooltip.
        C1Common.UtilFuncs.HandleAllToolTip(CType(sender, C1FlexGrid), EQ_MOD_PROP_DESCRIPTIONS, Me.toolTip, 13, e, True, False, True, 8, True)
    End Sub

    ''' <summary>
    ''' Only local technology options get suboption listeners; shared options are covered only by
    ''' the model-level add and remove handlers.
    ''' </summary>
    Private Sub AddAllTechOptionListeners()
        If myModel IsNot Nothing Then
            For Each tecOpt As ModelTechnologyOption In myModel.LocalTechnologyOptions
                AddTechOptionListeners(tecOpt)
            Next
        End If
    End Sub

    Private Sub RemoveAllTechOptionListeners()
        If myModel IsNot Nothing Then
            For Each tecOpt As ModelTechnologyOption In myModel.LocalTechnologyOptions
                RemoveTechOptionListeners(tecOpt)
            Next
        End If
    End Sub

    Private Sub AddTechOptionListeners(ByVal tecOpt As ModelTechnologyOption)
        If tecOpt IsNot Nothing Then
            ' Adding or removing a suboption both lead to the same handler, which rebuilds the
            ' whole tree.
            AddHandler tecOpt.AddedSuboption, AddressOf tecOpt_ChangedSuboptions
            AddHandler tecOpt.RemovedSuboption, AddressOf tecOpt_ChangedSuboptions
        End If
    End Sub

    Private Sub RemoveTechOptionListeners(ByVal tecOpt As ModelTechnologyOption)
        If tecOpt IsNot Nothing Then
            RemoveHandler tecOpt.AddedSuboption, AddressOf tecOpt_ChangedSuboptions
            RemoveHandler tecOpt.RemovedSuboption, AddressOf tecOpt_ChangedSuboptions
        End If
    End Sub

    Private Sub tecOpt_ChangedSuboptions(ByVal tecOpt As ModelTechnologyOption, ByVal args As ModifiedListWithUndoEventArgs(Of ModelTechnologySuboption))
        ReloadSuboptsTree()
    End Sub

    Private Sub myModel_AddedTechnologyOption(ByVal m As Model, ByVal args As ModifiedListWithUndoEventArgs(Of ModelTechnologyOption)) Handles myModel.AddedTechnologyOption
        ' Hooks the new option before the rebuild so later suboption changes on it also refresh
        ' the tree.
        AddTechOptionListeners(args.Item)
        ReloadSuboptsTree()
    End Sub

    Private Sub myModel_RemovedTechnologyOption(ByVal m As Model, ByVal args As ModifiedListWithUndoEventArgs(Of ModelTechnologyOption)) Handles myModel.RemovedTechnologyOption
        ' Unhooks the removed option so it no longer triggers rebuilds or holds a reference to
        ' this form.
        RemoveTechOptionListeners(args.Item)
        ReloadSuboptsTree()
    End Sub
End Class

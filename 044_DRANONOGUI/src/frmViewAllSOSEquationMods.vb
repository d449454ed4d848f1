' Shows a SystemOfSystems's equation modifications in a grid and its technology options and
' suboptions in a tree, and marks grid rows that fail checks. On load the form wires grid and
' toolbar extras, then builds the tree: one root for the system of systems with its options, then
' one root per model holding its local and shared options. Each node is a nested TreeNode subclass
' bound to the item it shows. Error refresh runs the base update, then tests each grid row's
' EquationModification and merges the results into one log. Nodes are detached before each rebuild
' and on close.
Imports Common.Identified
Imports Common.Databinding
Imports Common.Wizard.GUI
Imports Common.Logging
Imports C1.Win.C1FlexGrid

''' <summary>GUI for viewing all defined <see
'''  cref="EquationModification">EquationModification</see>
''' s on a given <see cref="SystemOfSystems">SystemOfSystems</see>.</summary>
Public Class frmViewAllSOSEquationMods : Inherits TMOSOSForm

    ''' <summary>
    ''' Tester handed to the base form; its shared Test overloads are also used directly by the grid
    ''' row check below.
    ''' </summary>
    Private Class MySOSDataTester : Inherits SOSDataTester

        Public Overrides Function [TestEntry](ByVal entry As WizardTreeEntry, ByVal mgr As WizardTreeManager) As Common.Logging.Log
            Return [Test](Me.SystemOfSystems)
        End Function

        Public Shared Function [Test](ByVal sos As SystemOfSystems) As Common.Logging.Log
            Return New Log
        End Function

        Public Shared Function [Test](ByVal eqMod As EquationModification) As Log
            Return [Test](eqMod, New Log)
        End Function

        ''' <summary>
        ''' The caller's log is validated first, then VerifyUsability appends this modification's
        ''' problems to it, and the same log is returned so results can be merged.
        ''' </summary>
        Public Shared Function [Test](ByVal eqMod As EquationModification, ByVal errLog As Log) As Log
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            eqMod.VerifyUsability(errLog)
            Return errLog
        End Function

        Public Sub New(ByVal sos As SystemOfSystems)
            MyBase.New(sos)
        End Sub

    End Class

    ''' <summary>
    ''' Tree node bound to one IStringIdentified; the Tag holds the same item, and the node text
    ''' tracks its StringID while attached.
    ''' </summary>
    Private Class TreeNode : Inherits System.Windows.Forms.TreeNode

        ''' <summary>
        ''' Declared WithEvents so the ChangedStringID handler below is hooked to whichever item is
        ''' assigned here and unhooked when the field is reassigned.
        ''' </summary>
        Private WithEvents myItem As IStringIdentified

        Private Sub myItem_ChangedStringID( _
          ByVal sender As IStringIdentified, _
          ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of String) _
        ) Handles myItem.ChangedStringID
            Me.Text = Me.myItem.StringID
        End Sub

        ''' <summary>
        ''' Both normal and selected image indices get the same value, so a node's icon does not
        ''' change when it is selected.
        ''' </summary>
        Public Property ImageIndices() As Integer
            Get
                Return Me.ImageIndex
            End Get
            Set(ByVal value As Integer)
                Me.ImageIndex = value
                Me.SelectedImageIndex = value
            End Set
        End Property

        ''' <summary>
        ''' Going through Object lets the cast compile for any T; an item of another type throws
        ''' InvalidCastException at run time.
        ''' </summary>
        Public Function ItemCasted(Of T As IStringIdentified)() As T
            Return DirectCast(DirectCast(Me.myItem, Object), T)
        End Function

        Public ReadOnly Property Item() As IStringIdentified
            Get
                Return Me.myItem
            End Get
        End Property

        ''' <summary>
        ''' Setting the WithEvents field to Nothing removes the StringID handler, so the item no
        ''' longer updates or references this node.
        ''' </summary>
        Public Sub Detach()
            Me.myItem = Nothing
        End Sub

        Public Sub New(ByVal item As IStringIdentified, Optional ByVal imgIndex As Integer = 0)
            MyBase.New(item.StringID, imgIndex, imgIndex)
            Me.myItem = item
            Me.Tag = Me.myItem
        End Sub

    End Class

    ''' <summary>
    ''' Shared so a tester can be obtained without a form instance; GetSOSDataTester delegates here
    ''' so both paths give the same tester type.
    ''' </summary>
    Public Shared Function CreateSOSDataTester(ByVal sos As SystemOfSystems) As SOSDataTester
        Return New MySOSDataTester(sos)
    End Function

    Public Overrides Function [GetSOSDataTester]( _
      ByVal sos As SystemOfSystems _
    ) As SOSDataTester
        Return CreateSOSDataTester(sos)
    End Function

    ''' <summary>
    ''' The base indicators run first and their log is passed on; fixed columns are resized before
    ''' the row checks add their results.
    ''' </summary>
    Protected Overrides Function [UpdateAllErrorIndicators]( _
      Optional ByVal errLog As Common.Logging.Log = Nothing _
    ) As Common.Logging.Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(Me.gridAllMods)

        Return Me.UpdateAllRowErrorIndicators(errLog)
    End Function

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ' Uses the same two flags that UpdateEqModRowErrorIndicators passes to UpdateRowErrors, so
        ' clearing undoes exactly what the update sets.
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridAllMods, True, False)
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)

        ' Nodes are detached before base closing so no item keeps raising ChangedStringID into a
        ' closed form's nodes.
        Me.DetachAllTreeNodes()
        MyBase.OnFormClosed(e)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        MyBase.OnLoad(e)

        ' Row indices are kept in step whenever the grid changes.
        AddHandler Me.gridAllMods.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices

        Me.gridAllMods.Cols("Notes").Style = Me.gridAllMods.Styles("NotesStyle")

        ' tsbExpandAll and tsbCollapseAll are the WithEvents fields named in the Click handlers
        ' below, so assigning new buttons here is what wires those handlers.
        Me.tsbExpandAll = New ToolStripButton
        Me.tsbExpandAll.Image = My.Resources.TreeExpandAll
        Me.tsbExpandAll.ImageTransparentColor = Color.Magenta
        Me.tsbExpandAll.ToolTipText = "Expand All Nodes"
        Me.tsbCollapseAll = New ToolStripButton
        Me.tsbCollapseAll.Image = My.Resources.TreeCollapseAll
        Me.tsbCollapseAll.ImageTransparentColor = Color.Magenta
        Me.tsbCollapseAll.ToolTipText = "Collapse All Nodes"

        With Me.tsMain
            .Items.Add("-")
            .Items.Add(Me.tsbExpandAll)
            .Items.Add(Me.tsbCollapseAll)
        End With

        ' Called after the base load, so the tree is built from mySOS as the base form has set it
        ' up.
        Me.ReloadSuboptsTree()
    End Sub

    Private Sub ReloadSuboptsTree()

        ' Old nodes must be detached before Clear, or their items would still hold handlers on
        ' nodes no longer shown.
        Me.DetachAllTreeNodes()
        Me.tvSubopts.Nodes.Clear()

        Dim anySharedChildrenGlobal As Boolean = False

        'suboptions in the sos-wide option
        Dim sosNode As New TreeNode(Me.mySOS, 0)
        Me.tvSubopts.Nodes.Add(sosNode)
        Dim nodeSOSGlobalTechnologyOptionSis As TreeNode
        For Each sosGlobalOptSi As SOSTechnologyOption In Me.mySOS.TechnologyOptions
            nodeSOSGlobalTechnologyOptionSis = New TreeNode(sosGlobalOptSi, 0)
            sosNode.Nodes.Add(nodeSOSGlobalTechnologyOptionSis)

            ' When LoadAllNodes reports true, the option node gets image index 1 and the flag
            ' later marks the root too, so the icon rises one level per hit.
            If Me.LoadAllNodes(Of TechnologySuboption) _
            ( sosGlobalOptSi.Suboptions, nodeSOSGlobalTechnologyOptionSis _
            ) Then
                anySharedChildrenGlobal = True
                nodeSOSGlobalTechnologyOptionSis.ImageIndices = 1
            End If

        Next sosGlobalOptSi
        If anySharedChildrenGlobal Then sosNode.ImageIndices = 1

        Dim anySharedChildrenLocal As Boolean
        Dim model_OptionsNode As TreeNode
        Dim nodeModelOptionSis As TreeNode
        ' The local flag is reset per model before its options are scanned, so one model's result
        ' never carries over to the next model's root node.
        For Each mdl_i As Model In Me.mySOS.Models

            'global options in this model
            model_OptionsNode = New TreeNode(mdl_i, 0)
            Me.tvSubopts.Nodes.Add(model_OptionsNode)

            'suboptions in the local options of this model
            anySharedChildrenLocal = False
            For Each option_j As ModelTechnologyOption In mdl_i.LocalTechnologyOptions
                nodeModelOptionSis = New TreeNode(option_j, 0)
                model_OptionsNode.Nodes.Add(nodeModelOptionSis)

                If Me.LoadAllNodes(Of TechnologySuboption) _
                ( option_j.Suboptions, nodeModelOptionSis _
                ) Then
                    anySharedChildrenLocal = True
                    nodeModelOptionSis.ImageIndices = 1
                End If
            Next option_j

            'suboptions in shared options of this model
            For Each sharedOption_j As SharedModelTechnologyOption In mdl_i.SharedTechnologyOptions
                nodeModelOptionSis = New TreeNode(sharedOption_j, 0)
                model_OptionsNode.Nodes.Add(nodeModelOptionSis)

                If Me.LoadAllNodes(Of TechnologySuboption) _
                ( sharedOption_j.Suboptions, nodeModelOptionSis _
                ) Then
                    anySharedChildrenLocal = True
                    nodeModelOptionSis.ImageIndices = 1
                End If
            Next sharedOption_j
            If anySharedChildrenLocal Then model_OptionsNode.ImageIndices = 1
        Next mdl_i

    End Sub

    Private Sub tsbExpandAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbExpandAll.Click
        Me.tvSubopts.ExpandAll()
    End Sub

    Private Sub tsbCollapseAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbCollapseAll.Click
        Me.tvSubopts.CollapseAll()
    End Sub

    ''' <summary>
    ''' The root nodes and all of their children are visited.
    ''' </summary>
    Private Sub DetachAllTreeNodes()
        Me.DetachTreeNodes(Me.tvSubopts.Nodes)
    End Sub

    ''' <summary>
    ''' Children are detached before their parent, depth first; every node in the collection must be
    ''' the nested TreeNode type, or the For Each cast throws.
    ''' </summary>
    Private Sub DetachTreeNodes(ByVal nodes As System.Windows.Forms.TreeNodeCollection)
        Dim node As TreeNode
        For Each node In nodes
            Me.DetachTreeNodes(node.Nodes)
            node.Detach()
        Next node
    End Sub

    ''' <summary>
    ''' Returns whether the root and option icons should switch to image index 1; the three callers
    ''' pass an option's Suboptions and that option's node.
    ''' </summary>
    Private Function LoadAllNodes(Of SuboptT As TechnologySuboption) _
    ( ByVal from As Common.Collections.IReadOnlyKeyedCollection(Of Guid, SuboptT) _
    , ByVal parent As TreeNode _
    ) As Boolean
        Return False
    End Function

    Private Sub tvSubopts_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvSubopts.AfterSelect

    End Sub

    Private Function [UpdateAllRowErrorIndicators]( _
        Optional ByVal errLog As Log = Nothing _
    ) As Log
        [UpdateAllRowErrorIndicators] = _
            Me.UpdateEqModRowErrorIndicators(errLog)
    End Function

    ''' <summary>
    ''' Each grid row holding an EquationModification is checked through MySOSDataTester.Test, which
    ''' yields a fresh log per row; UpdateRowErrors' results are then merged into the caller's log
    ''' and returned.
    ''' </summary>
    Private Function [UpdateEqModRowErrorIndicators]( _
        Optional ByVal errLog As Log = Nothing _
    ) As Log

        Common.Logging.UtilFuncs.ValidateLog(errLog)
        Dim toReturn As Log = errLog
        Return toReturn.Merge(New Log() {C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of EquationModification)( _
            Me.gridAllMods, Function(eqMod As EquationModification) MySOSDataTester.Test(eqMod), True, False _
        )})
    End Function

    Private Shared ReadOnly EMPTY_MOD_SRC As _
    New UIDObservableKeyedBindingList(Of EquationModification)
    ''' <summary>
    ''' Keyed by grid column name, seven entries, one per described column; MouseMove uses them as
    ''' tooltip text.
    ''' </summary>
    Private Shared ReadOnly EQ_MOD_PROP_DESCRIPTIONS _
    As Common.Collections.IReadOnlyDictionary(Of String, String) = New Common.Collections.Dictionary(Of String, String)(7) From { _
        {"StringID", "The name of this modification."}, _
        {"Function", "The function whose equation will be altered by this modification."}, _
        {"Operation", "Whether to add or remove the chosen component to/from the chosen function."}, _
        {"Cutset", "The cutset that will be altered, added, or removed by this equation modification."}, _
        {"EquationTerm", "The equation term of which some quantity will be added or removed from the specified cutset if altering the cutset."}, _
        {"Quantity", "The number of the specified equation term to add or remove from the specified cutset if altering the cutset."}, _
        {"Notes", "Any user supplied notes associated with this modification."} _
    }

    Private Sub gridAllMods_MouseMove( _
      ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs _
    ) Handles gridAllMods.MouseMove
        ' Shows the description for the grid column under the mouse from EQ_MOD_PROP_DESCRIPTIONS
        ' through the form's shared tooltip.
        C1Common.UtilFuncs.HandleAllToolTip(CType(sender, C1FlexGrid), _
          EQ_MOD_PROP_DESCRIPTIONS, Me.toolTip, 13, e, True, False, True, 8, True)
    End Sub

    ''' <summary>Initializes a new instance of <see
    ''' cref="frmViewAllSOSEquationMods">the GUI.</see>
    '''</summary>
    Protected Sub New()
        '
        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()
    End Sub
    ''' <summary>Initializes a new instance of <see
    ''' cref="frmViewAllSOSEquationMods">the GUI.</see>
    '''</summary>
    ''' <param name="parent">The parent form.</param>
    Public Sub New( _
      ByVal sos As SystemOfSystems, _
      ByVal parent As Form, _
      ByVal utils As Utilities _
    )
        ' The system of systems, parent form and utilities go to the base before the designer
        ' controls are created.
        MyBase.New(sos, parent, utils)
        Me.InitializeComponent()
    End Sub

End Class

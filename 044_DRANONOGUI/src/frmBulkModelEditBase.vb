Imports System.ComponentModel

Imports C1.Win.C1SplitContainer
Imports C1.Win.C1FlexGrid

Imports DRANONO
Imports DRANONO.GUI.Controls
Imports DRANONO.GUI.Util
Imports DRANONO.GUI.Util.Groupings
Imports DRANONO.GUI.Selecting

Imports Common.Collections
Imports Common.Databinding
Imports Common.GUI
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Undoing
Imports Common.Util
Imports Common.Tuples
Imports CommUtilFuncs = Common.Util.UtilFuncs
Imports Common.Exceptions
Imports Common.Events
Imports Common.Entities
Imports Common.Numeric.UtilFuncs

Imports C1Common
Imports C1Common.FlexGrid
Imports C1Common.FlexGrid.UtilFuncs
Imports DRANONO.GUI.Util.UtilFuncs

Partial Public Class frmBulkModelEditBase
    Inherits TMOSOSForm

#Region " Windows Form Designer generated code "
    ''' <summary>
    ''' Initialize the bulk-model edit form.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public Sub New(ByVal sos As SystemOfSystems, ByVal parent As System.Windows.Forms.Form, ByVal utils As Utilities)
        MyBase.New(sos, parent, utils)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
#End Region

#Region " Data Members "
    'Tooltip descriptions of the model grid properties.
    Private Shared ReadOnly PROP_DESCS As IReadOnlyDictionary(Of String, String)

    'Proxy Data
    'Data
    Private ReadOnly _proxDat As New Dictionary(Of Object, Tuple(Of Boolean, HashSet(Of String), C1FlexGrid))(3)
    'Registered proxy grids
    Private ReadOnly _gridReg As New Dictionary(Of C1FlexGrid, Object)(3)
    'Sort undo.
    Private _sortUndo As UndoableSort(Of Model)
    'Model selection
    Private _ckMods As IReadOnlyCollection(Of Model) = Nothing
    ''' <summary>
    ''' _ckMods and _selMods hold the captured sets only between BeforeSort and AfterSort;
    ''' AfterSort clears them.
    ''' </summary>
    Private _selMods As IReadOnlyCollection(Of Model) = Nothing
#End Region 'Data Members

#Region " Form Load "
    ''' <summary>
    ''' Initializes the model grid.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        'Let the base class handle its processing.
        MyBase.OnLoad(e)

        ' Everything below needs mySOS and its models, so it is skipped when the designer
        ' hosts the form.
        If MyBase.DesignMode = True Then
            Exit Sub
        End If

        'Initialize the model grid defaults.
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridModels, True, True)
        'Bind the model grid to the models of the system of systems.
        gridModels.DataSource = mySOS.Models

        'Turn on the checkboxes for all Model rows.
        Dim iSelCol As Int32 = gridModels.Cols("Selection").Index
        ' Every model starts checked. ManageModelRows then unchecks the ones
        ' AllowModelSelection rejects, so this order matters.
        With gridModels.Rows
            For i As Int32 = .Fixed To .Count - 1 Step 1
                gridModels.SetCellCheck(i, iSelCol, CheckEnum.Checked)
            Next i
        End With

        ManageModelRows()

        'Add event handlers to each model.
        For Each m As Model In mySOS.Models
            ' Each handler added here is removed in OnFormClosed. mySOS_AddedModel and
            ' mySOS_RemovedModel keep the pairing for models added or removed while the form
            ' is open.
            AddModelHandlers(m)
        Next m

        ' The Selection and StringID columns both have the caption "Name". Allowing merging on
        ' the header row joins them into one "Name" header cell.
        gridModels.Rows(0).AllowMerging = True
        gridModels.Cols(iSelCol).Style = gridModels.Styles("HorizBorder")
    End Sub

    ''' <summary>
    ''' Performs the enabling/disabling of rows of the grid of models based on whether Model is selectable with regards to editing.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub ManageModelRows()
        With gridModels.Rows
            For i As Int32 = .Fixed To .Count - 1 Step 1
                ManageModelRow(i)
            Next i
        End With
    End Sub

    ''' <summary>
    ''' Performs the enabling/disabling of a row of the grid of models based on whether a model is selectable with regards to editing.
    ''' </summary>
    ''' <param name="forModel">The model to update the row</param>
    ''' <remarks></remarks>
    Protected Sub ManageModelRow(ByVal forModel As Model)
        Dim row As Int32 = -1

        With gridModels.Rows
            For i As Int32 = .Fixed To .Count - 1 Step 1
                If GetBoundRowItem(Of Model)(gridModels, i) Is forModel Then
                    row = i
                    Exit For
                End If
            Next i
        End With

        ' A model that is not found leaves row at -1, which the index overload ignores.
        ManageModelRow(row)
    End Sub

    ''' <summary>
    ''' Performs the enabling/disabling of a row of the grid of models based on whether a model is selectable with regards to editing.
    ''' </summary>
    ''' <param name="rowIndex">The index of the row to update the model.</param>
    ''' <remarks></remarks>
    Protected Sub ManageModelRow(ByVal rowIndex As Int32)

        ' Out-of-range indexes, including -1, do nothing.
        If rowIndex >= gridModels.Rows.Fixed AndAlso rowIndex < gridModels.Rows.Count Then
            Dim disabledStyle As CellStyle = gridModels.Styles("Disabled")
            Dim enabledStyle As CellStyle = gridModels.Styles("NormalWithEllipsis")
            Dim stringIDCol As Int32 = gridModels.Cols("StringID").Index
            Dim selectionCol As Int32 = gridModels.Cols("Selection").Index

            Dim m As Model = GetBoundRowItem(Of Model)(gridModels, rowIndex)
            ' A disallowed row has its check cleared. An allowed row keeps its current check
            ' rather than being checked again.
            Dim allowSelect As Boolean = AllowModelSelection(m)

            Dim r As Row = gridModels.Rows(rowIndex)

            If allowSelect = False Then
                gridModels.SetCellCheck(rowIndex, selectionCol, CheckEnum.Unchecked)        'Uncheck this row.
                gridModels.SetCellStyle(rowIndex, stringIDCol, disabledStyle)               'Disable StringID cell so it can't be edited
                r.AllowEditing = False                                                      'Don't allow the row to be edited.
            Else
                gridModels.SetCellStyle(rowIndex, stringIDCol, enabledStyle)           'Enable StringID cell so it can be edited.
                r.AllowEditing = True                                                       'Allow the row to be edited.
            End If
        End If
    End Sub
#End Region 'Form Load

#Region " Form Closed "
    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)

        'Remove event handlers from each model.
        For Each m As Model In mySOS.Models
            ' This removes every model handler added in OnLoad or mySOS_AddedModel, before the
            ' base class does its closing processing.
            RemoveModelHandlers(m)
        Next m

        'Let the base class handle its processing.
        MyBase.OnFormClosed(e)

        'Go through everything that remains in the proxy-related grid selective checkbox grid registry.
        For Each g As C1FlexGrid In _gridReg.Keys
            'Remove all handlers that were added.
            RemoveHandler g.CellChecked, AddressOf proxyGrid_CellChecked
        Next g
    End Sub
#End Region 'Form Closed

    Protected Function GetCheckedModels(Optional ByVal colName As String = "Selection") As IReadOnlyCollection(Of Model)
        ' Capacity is only a size hint: the row count less the one header row.
        Return gridModels.GetCheckedBoundRowItems(Of Model)(New UIDHashSet(Of Model)(gridModels.Rows.Count - 1), colName, CheckEnum.Checked)
    End Function

    Protected Function GetSelectedModels() As IReadOnlyCollection(Of Model)
        Return gridModels.GetSelectedBoundRowItems(Of Model)(New UIDHashSet(Of Model)(gridModels.Rows.Count - 1), False)
    End Function

#Region "Tag management"
    ''' <summary>
    ''' Registers a specific proxy tag with the bulk model edit form.
    ''' </summary>
    ''' <param name="tag">The tag used to identify the proxies associated with specific fields.</param>
    ''' <param name="needReload">True if the proxies specified by the tag need to be reloaded initially; False otherwise.</param>
    ''' <param name="assocGrid">The grid (if any) associated with the proxy tag.</param>
    ''' <returns>The set of string property names tracked for changes by the updating tag.</returns>
    ''' <remarks></remarks>
    Protected Function RegisterProxyTag(ByVal tag As Object, _
                                        Optional ByVal needReload As Boolean = True, _
                                        Optional ByVal assocGrid As C1FlexGrid = Nothing _
                                       ) As HashSet(Of String)
        If tag Is Nothing Then
            Throw New ApplicationError("Cannot register a null proxy tag in the bulk model editing forms.")
        End If

        If _proxDat.ContainsKey(tag) = True Then
            Throw New ApplicationError("Attempt to re-register proxy tag " + tag.ToString() + ".")
        End If

        ' First is the pending-reload flag, Second holds the names of the compared properties,
        ' and Third is the grid showing the group, if any.
        Dim propLook As New Tuple(Of Boolean, HashSet(Of String), C1FlexGrid)(needReload, _
                                                                              New HashSet(Of String)(10), _
                                                                              assocGrid)
        _proxDat(tag) = propLook

        If assocGrid Is Nothing = False Then
            RegisterProxyGrid(tag, assocGrid)
        End If

        ' This set is the one ComparisonProperties reads. Names the caller adds decide which
        ' property changes flag this tag for reload.
        Return propLook.Second
    End Function

    Protected Default ReadOnly Property ComparisonProperties(ByVal forTag As Object) As HashSet(Of String)
        Get
            Return Properties(forTag)
        End Get
    End Property

    Protected Property NeedsProxyReload(ByVal tag As Object) As Boolean
        Get
            Return Reload(tag)
        End Get
        Set(ByVal value As Boolean)
            Dim propLook As Tuple(Of Boolean, HashSet(Of String), C1FlexGrid) = Nothing

            If _proxDat.TryGetValue(tag, propLook) = True Then
                propLook.First = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unregistered tags in the array are skipped silently, as with the single-tag setter.
    ''' </summary>
    Protected WriteOnly Property NeedsProxyReload(ByVal tags As Object()) As Boolean
        Set(ByVal value As Boolean)
            For Each t As Object In tags
                NeedsProxyReload(t) = value
            Next t
        End Set
    End Property
#End Region 'Tag management

    Protected Overrides Sub OnApplicationIdle(ByVal e As EventArgs)
        'Figure out which proxies have to be reloaded and reload them.
        For Each kvp As KeyValuePair(Of Object, Tuple(Of Boolean, HashSet(Of String), C1FlexGrid)) In _proxDat
            ' Reloads wait for idle time so that many changes to one tag group during a single
            ' action cause one ReloadProxies call. ReloadProxies must not register tags,
            ' because adding to _proxDat while it is being enumerated makes the Dictionary
            ' enumerator throw.
            If kvp.Value.First = True Then
                ReloadProxies(kvp.Key)
                kvp.Value.First = False
            End If
        Next kvp
        MyBase.OnApplicationIdle(e)
    End Sub

    Protected Overrides Sub DisplayCancellationReasons(ByVal reason As ReasonedCancelEventArgs, ByVal mgr As LogMessageManager, _
                                                       Optional ByVal checkReasonAlreadyShown As Boolean = True)
        'If the message manager is set to show...
        If mgr.WillShow = True Then
            'If the show logic is to just be done this once or the reason hasn't been shown yet...
            If checkReasonAlreadyShown = False OrElse reason.BeenDisplayed = False Then
                'Set the header text.
                If reason.Log Is Nothing = True OrElse reason.Log.Count = 0 Then
                    ' A missing log and an empty log both produce this header; mgr.Show still
                    ' receives the log.
                    mgr.HeaderText = reason.Context + " was partially canceled but no reason was supplied."
                Else
                    mgr.HeaderText = reason.Context + " was partially canceled for the following " + CommUtilFuncs.PluralizeIf("reason", reason.Log.Count, False, True) + ":"
                End If
                mgr.Show(reason.Log)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reloads the proxies of a given tag group, reloading their properties from their source data.
    ''' </summary>
    ''' <param name="tag">The tag of the proxy group to reload.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub ReloadProxies(ByVal tag As Object)
        ' Derived forms must override this. OnApplicationIdle calls it for every flagged tag.
        Throw New ApplicationError("Form type " + Me.GetType.Name + " has not overridden the ReloadProxies method as is required by the frmBulkModelEditBase base class.")
    End Sub

    Protected Overridable ReadOnly Property AllProxyTags() As Object()
        Get
            ' Derived forms must override this. Model check changes and model additions or
            ' removals flag every tag it returns.
            Throw New ApplicationError("Form type " + Me.GetType.Name + " has not overridden the AllProxyTags property as is required by the frmBulkModelEditBase base class.")
        End Get
    End Property
#Region " Model Grid "
    ''' <summary>
    ''' Test if the model is allowed to be selectable for editing.
    ''' </summary>
    ''' <param name="m">The model to be tested.</param>
    ''' <returns>True if the model is allowed; otherwise false.</returns>
    ''' <remarks>This should be overriden.</remarks>
    Protected Overridable Function AllowModelSelection(ByVal m As Model) As Boolean
        ' The default allows every model, so no row is disabled.
        Return True
    End Function
#End Region 'Model Grid

#Region " Proxy Changed Handlers "
    ''' <summary>
    ''' This should be overridden by the child forms.
    ''' </summary>
    ''' <typeparam name="EntityT">The type of entity being bulk edited.</typeparam>
    ''' <param name="proxy">The entity proxy.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub AddEntityProxyListeners(Of EntityT As {IEntity})(ByVal proxy As EntityProxy(Of EntityT))
        ' Each handler added here must be removed with the same generic method in
        ' RemoveEntityProxyListeners. RemoveHandler only detaches a delegate to the same
        ' method and target.
        If proxy Is Nothing = False Then
            AddHandler proxy.PartialStringIDChange, AddressOf Me.proxy_PartialStringIDChange(Of EntityT)
            AddHandler proxy.ChangedStringID, AddressOf Me.proxy_ChangedStringID(Of EntityT)
            AddHandler proxy.ChangeStringIDCanceled, AddressOf Me.proxy_ChangePropertyCanceled(Of EntityProxy(Of EntityT), String)

            AddHandler proxy.PartialNotesChange, AddressOf Me.proxy_PartialNotesChange(Of EntityT)
            AddHandler proxy.ChangedNotes, AddressOf Me.proxy_ChangedNotes(Of EntityT)
            AddHandler proxy.ChangeNotesCanceled, AddressOf Me.proxy_ChangePropertyCanceled(Of EntityProxy(Of EntityT), String)

            AddHandler proxy.PropertyChanged, AddressOf proxy_PropertyChanged
        End If
    End Sub

    ''' <summary>
    ''' This should be overridden by the child forms. removes the proxy handlers for the listed methods of this base class.
    ''' </summary>
    ''' <typeparam name="EntityT">The type of entity being bulk edited.</typeparam>
    ''' <param name="proxy">The entity proxy.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub RemoveEntityProxyListeners(Of EntityT As {IEntity})(ByVal proxy As EntityProxy(Of EntityT))
        If proxy Is Nothing = False Then
            RemoveHandler proxy.PartialStringIDChange, AddressOf Me.proxy_PartialStringIDChange(Of EntityT)
            RemoveHandler proxy.ChangedStringID, AddressOf Me.proxy_ChangedStringID(Of EntityT)
            RemoveHandler proxy.ChangeStringIDCanceled, AddressOf Me.proxy_ChangePropertyCanceled(Of EntityProxy(Of EntityT), String)

            RemoveHandler proxy.PartialNotesChange, AddressOf Me.proxy_PartialNotesChange(Of EntityT)
            RemoveHandler proxy.ChangedNotes, AddressOf Me.proxy_ChangedNotes(Of EntityT)
            RemoveHandler proxy.ChangeNotesCanceled, AddressOf Me.proxy_ChangePropertyCanceled(Of EntityProxy(Of EntityT), String)

            RemoveHandler proxy.PropertyChanged, AddressOf proxy_PropertyChanged
        End If
    End Sub

    ''' <summary>
    ''' Handles the proxy partially canceling the change of a property value by processing its supplied data and updating items in the flow as needed.
    ''' </summary>
    ''' <typeparam name="ProxyT">The ProxyBase-derived type of the proxy whose event is being processed.</typeparam>
    ''' <typeparam name="PropT">The type of property subject to modification that was canceled.</typeparam>
    ''' <param name="sender">The proxy that partially canceled the change of a property.</param>
    ''' <param name="undos">The undo pack that contains the changes made before the cancellation occurred.</param>
    ''' <param name="args">The event data, which contains the value the proxy tried to apply and the reasons that caused the partial cancellation.</param>
    ''' <param name="propName">The name of the property that was partially changed and canceled.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub OnProxyPartialPropertyChange(Of ProxyT As {ProxyBase}, PropT)(ByVal sender As ProxyT, ByVal undos As IUndoPack, ByVal args As ModifyValueCanceledEventArgs(Of PropT), ByVal propName As String)
        'Display mesesages as to why the change was canceled: if necessary.
        DisplayCancellationReasons(args, True)
        'Update the reload status for the tag group if the proeprty change applies to this form.
        If Me.ComparisonProperties(sender.Tag).Contains(propName) Then
            ' Reached only for compared properties. The undo pack is pushed below even for a
            ' partial change, because it holds the edits made before the cancellation.
            NeedsProxyReload(sender.Tag) = True
        End If
        'Push the undo pack onto the undo stack.
        Me.myUndoStack.Push(undos)
    End Sub

    ''' <summary>
    ''' Handles the proxy canceling a change outright.
    ''' </summary>
    ''' <typeparam name="ProxyT"></typeparam>
    ''' <typeparam name="PropT"></typeparam>
    ''' <param name="sender">The proxy whose property was canceled.</param>
    ''' <param name="args">The event data, which contains the value the proxy tried to apply and the reasons that caused the partial cancellation.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub proxy_ChangePropertyCanceled(Of ProxyT, PropT)(ByVal sender As ProxyT, ByVal args As ModifyValueCanceledEventArgs(Of PropT))
        'Display mesesages as to why the change was canceled: if necessary.
        MyBase.DisplayCancellationReasons(args, MMPropChangeCanceled, True)
    End Sub

    ''' <summary>
    ''' Handles the AreaProxy finishing the change of a property by processing the changes and pushing the undos on to the undo stack.
    ''' </summary>
    ''' <typeparam name="ProxyT">The ProxyBase-derived type of the proxy whose event is being processed.</typeparam>
    ''' <typeparam name="PropT">The type of property subject to modification.</typeparam>
    ''' <param name="sender">The proxy that finished changing its property.</param>
    ''' <param name="args">The event arguments containing the modified value and undos generated by the property change.</param>
    ''' <param name="propName">The name of the property that was changed.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub OnProxyPropertyChange(Of ProxyT As {ProxyBase}, PropT)(ByVal sender As ProxyT, ByVal args As ModifiedValueWithUndoEventArgs(Of PropT), ByVal propName As String)
        'Update the reload status if the ComparisonProperty is checked.
        If Me.ComparisonProperties(sender.Tag).Contains(propName) Then
            ' Changes to other properties push their undo but leave the tag group's reload
            ' flag as it was.
            NeedsProxyReload(sender.Tag) = True
        End If
        'Push the undos generated from the change onto the undo stack.
        Me.myUndoStack.Push(args.UndoPack)
    End Sub
#End Region 'Proxy Changed Handlers

#Region " Entity Changed Handlers "
    ''' <summary>
    ''' Adds the standard handlers necessary to rebuild the form when model children/model states are
    ''' added/removed the form.
    ''' </summary>
    ''' <param name="m">The model whose child notifications are to be added.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub AddModelHandlers(ByVal m As Model)
        AddAllValueChangeEvents(m, "StringID")
    End Sub

    ''' <summary>
    ''' Removes the standard handlers to rebuild the form when model children/model states are
    ''' added/removed the form.
    ''' </summary>
    ''' <param name="m">The model whose child notifications are to be removed.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub RemoveModelHandlers(ByVal m As Model)
        RemoveAllValueChangeEvents(m, "StringID")
    End Sub
#End Region

#Region " Entity Proxy Event Handlers "
#Region " StringID "
    ''' <summary>
    ''' Handles the given proxy partially canceling the change of its StringID property.
    ''' </summary>
    ''' <param name="sender">The proxy on which the StringID change was canceled.</param>
    ''' <param name="undos">The undo pack that contains the changes made before the cancellation occurred.</param>
    ''' <param name="args">The event data, which contains the value the proxy tried to apply and the reasons that caused the partial cancellation.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub proxy_PartialStringIDChange(Of EntityT As {IEntity})(ByVal sender As EntityProxy(Of EntityT), ByVal undos As IUndoPack, ByVal args As ModifyValueCanceledEventArgs(Of String))
        OnProxyPartialPropertyChange(sender, undos, args, "StringID")
    End Sub

    ''' <summary>
    ''' Handles the given proxy finishing the change of its StringID.
    ''' </summary>
    ''' <param name="sender">The proxy whose StringID was changed.</param>
    ''' <param name="args">The event arguments containing the modified value and undos generated by the StringID change.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub proxy_ChangedStringID(Of EntityT As {IEntity})(ByVal sender As EntityProxy(Of EntityT), ByVal args As ModifiedValueWithUndoEventArgs(Of String))
        OnProxyPropertyChange(sender, args, "StringID")
    End Sub
#End Region
#Region " Notes"
    ''' <summary>
    ''' Handles the given proxy partially canceling the change of its Notes property.
    ''' </summary>
    ''' <param name="sender">The proxy on which the notes change was canceled.</param>
    ''' <param name="undos">The undo pack that contains the changes made before the cancellation occurred.</param>
    ''' <param name="args">The event data, which contains the value the proxy tried to apply and the reasons that caused the partial cancellation.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub proxy_PartialNotesChange(Of EntityT As {IEntity})(ByVal sender As EntityProxy(Of EntityT), ByVal undos As IUndoPack, ByVal args As ModifyValueCanceledEventArgs(Of String))
        OnProxyPartialPropertyChange(sender, undos, args, "Notes")
    End Sub

    ''' <summary>
    ''' Handles the given proxy finishing the change of its Notes.
    ''' </summary>
    ''' <param name="sender">The proxy whose Notes were changed.</param>
    ''' <param name="args">The event arguments containing the modified value and undos generated by the Notes change.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub proxy_ChangedNotes(Of EntityT As {IEntity})(ByVal sender As EntityProxy(Of EntityT), ByVal args As ModifiedValueWithUndoEventArgs(Of String))
        OnProxyPropertyChange(sender, args, "Notes")
    End Sub
#End Region

    ''' <summary>
    ''' Handles a proxy property changing by flagging its tag group for reload if the property is compared.
    ''' </summary>
    ''' <param name="sender">The proxy whose property changed.</param>
    ''' <param name="args">The event data containing the name of the changed property.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub proxy_PropertyChanged(ByVal sender As Object, ByVal args As PropertyChangedEventArgs)
        Dim proxy As ProxyBase = DirectCast(sender, ProxyBase)

        ' A proxy whose tag is unregistered makes Properties return Nothing, and this line
        ' throws, so every listened proxy's tag must be registered first. This can run for the
        ' same change as ChangedStringID or ChangedNotes; setting the flag twice is harmless.
        If Properties(proxy.Tag).Contains(args.PropertyName) Then
            NeedsProxyReload(proxy.Tag) = True
        End If
    End Sub
#End Region 'Proxy Changed Handlers

#Region " Proxy Grid Support"
#Region "Proxy Grid Registration"
    ''' <summary>
    ''' Registers a proxy grid with the relevant structures including cell-checking and double-click handling.
    ''' </summary>
    ''' <param name="forTag">The tag of the proxy group to register the grid with.</param>
    ''' <param name="grid">The proxy grid to be registered.</param>
    ''' <remarks></remarks>
    Protected Sub RegisterProxyGrid(ByVal forTag As Object, _
                                    ByVal grid As C1FlexGrid)
        Dim propLook As Tuple(Of Boolean, HashSet(Of String), C1FlexGrid) = Nothing

        ' A grid may be registered before its tag. The tag is then created with no reload
        ' pending and no compared properties, and a later RegisterProxyTag for it throws as a
        ' duplicate.
        If _proxDat.TryGetValue(forTag, propLook) = False Then
            propLook = New Tuple(Of Boolean, HashSet(Of String), C1FlexGrid)(False, _
                                                                             New HashSet(Of String)(10), _
                                                                             grid)
            _proxDat.Add(forTag, propLook)
        Else
            propLook.Third = grid
        End If

        ' A grid maps to one tag only. Registering it again replaces the tag and adds another
        ' CellChecked handler, so each grid should be registered once.
        _gridReg(grid) = forTag

        AddHandler grid.CellChecked, AddressOf proxyGrid_CellChecked
    End Sub

    Protected Sub AddColumnHeaderChecks(ByVal grid As C1FlexGrid, _
                                        Optional ByVal defCkSt As CheckEnum = CheckEnum.Unchecked _
                                       )
        With grid.Cols
            For i As Integer = .Fixed To .Count - 1 Step 1
                ' Row 0 is the header row whose checks proxyGrid_CellChecked turns into
                ' compared property names.
                grid.SetCellCheck(0, i, defCkSt)
            Next i
        End With
    End Sub

    ''' <summary>
    ''' Handles when a model check changes (checked or unchecked).
    ''' </summary>
    ''' <param name="e">The event arguments.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub OnModelChecksChanged(ByVal e As RowColEventArgs)
        ' Any change to a model check marks every tag group, so all proxies are rebuilt at the
        ' next idle.
        NeedsProxyReload(AllProxyTags) = True
    End Sub
#End Region

#Region " Model Selection-Based Grid Changes "
    Protected Sub proxyGrid_MouseMove_SelectModels(Of EntityT As {IEntity, IModelEntity})(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim grid As C1FlexGrid = DirectCast(sender, C1FlexGrid)
        Dim row As Integer = grid.MouseRow
        Dim col As Integer = grid.MouseCol
        ' Rows outside the data area give Nothing here, which clears the highlight the same
        ' way leaving the grid does.
        Dim pRow As EntityProxy(Of EntityT) = GetProxy(Of EntityProxy(Of EntityT))(grid, row)

        If pRow Is Nothing = True Then
            proxyGrid_MouseLeave_DeselectModels(sender, e)
            Exit Sub
        End If

        Dim selMods As New UIDHashSet(Of Model)(gridModels.Rows.Count)

        For Each ent As EntityT In pRow.Entities
            If selMods.Contains(ent.Model) = False Then
                selMods.Add(ent.Model)
            End If
        Next ent

        Dim stringIDCol As Int32 = gridModels.Cols("StringID").Index
        Dim selCol As Int32 = gridModels.Cols("Selection").Index
        Dim containedStyle As CellStyle = gridModels.Styles("Contained")
        Dim normalStyle As CellStyle = gridModels.Styles("NormalWithEllipsis")

        With gridModels.Rows
            For i As Int32 = .Fixed To .Count - 1 Step 1
                ' Only checked model rows are restyled; unchecked rows keep whatever style
                ' they already had.
                If gridModels.GetCellCheck(i, selCol) = CheckEnum.Checked Then
                    Dim m As Model = GetBoundRowItem(Of Model)(gridModels, i)

                    gridModels.SetCellStyle(i, stringIDCol, If(selMods.Contains(m) = True, containedStyle, normalStyle))
                    gridModels.SetCellStyle(i, selCol, If(selMods.Contains(m) = True, containedStyle, normalStyle))
                End If
            Next i
        End With

    End Sub

    Protected Sub proxyGrid_MouseLeave_DeselectModels(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim stringIDCol As Int32 = gridModels.Cols("StringID").Index
        Dim selCol As Int32 = gridModels.Cols("Selection").Index
        Dim normalStyle As CellStyle = gridModels.Styles("NormalWithEllipsis")

        With gridModels.Rows
            For i As Int32 = .Fixed To .Count - 1 Step 1
                gridModels.SetCellStyle(i, stringIDCol, normalStyle)
                gridModels.SetCellStyle(i, selCol, normalStyle)
                ManageModelRow(i)
            Next i
        End With
    End Sub
#End Region 'Model Selection Based-Grid Changes

#Region " Notes Editing "
    ''' <summary>
    ''' Handles the given proxy being requested to have its notes edited.
    ''' </summary>
    ''' <typeparam name="EntityT">The type of the proxy whose notes are to be edited.</typeparam>
    ''' <param name="sender">The proxy grid on which to edit the notes.</param>
    ''' <param name="e">The event data containing the index of.</param>
    ''' <remarks></remarks>
    Protected Sub proxyGrid_CellButtonClick_EditNotes(Of EntityT As {IEntity})(ByVal sender As Object, ByVal e As RowColEventArgs)
        Dim grid As C1FlexGrid = TryCast(sender, C1FlexGrid)

        If grid Is Nothing = True Then
            Throw New ApplicationError("The sender argument to the proxyGrid_CellButtonClick_EditNotes method of the frmBulkModelEditBase class must be a C1FlexGrid.  Received a """ + _
                                        sender.GetType.Name + """.")

        End If

        EditNotes(Of EntityT)(grid, e.Row, e.Col, "Notes", False)
    End Sub

    ''' <summary>
    ''' Pops up a dialog to edit the notes of an entity proxy.
    ''' </summary>
    ''' <typeparam name="EntityT">The type of the entity proxy.</typeparam>
    ''' <param name="grid">The grid containing the proxy.</param>
    ''' <param name="row">The index of the row containing the proxy.</param>
    ''' <param name="col">The index of the column supposedly containing the Notes (if this is not the case, the method does nothing).</param>
    ''' <param name="notesColName">The name of the column containing the notes.</param>
    ''' <param name="readOnly">True to present the editor as read-only; false to allow modifications.</param>
    ''' <remarks></remarks>
    Protected Sub EditNotes(Of EntityT As {IEntity})(ByVal grid As C1FlexGrid, _
                                                     ByVal row As Integer, _
                                                     ByVal col As Integer, _
                                                     Optional ByVal notesColName As String = "Notes", _
                                                     Optional ByVal [readOnly] As Boolean = False _
                                                    )
        'If the column is the one supposed to contain the notes text field...
        If col = grid.Cols(notesColName).Index Then
            Dim proxy As EntityProxy(Of EntityT) = Me.GetProxy(Of EntityProxy(Of EntityT))(grid, row)
            'Edit the notes of the proxy.
            If proxy Is Nothing = False Then
                EditNotes(proxy, [readOnly])
            End If
        End If
    End Sub

    ''' <summary>
    ''' Pops up a dialog to edit the notes of a given stealth or valid target.
    ''' </summary>
    ''' <typeparam name="EntityT">The type of the entity proxy.</typeparam>
    ''' <param name="proxy">The entity proxy to edit the notes of.</param>
    ''' <param name="readOnly">True to present the editor as read-only; false to allow modifications.</param>
    ''' <returns>True if modifications resulted from the operation; false otherwise.</returns>
    ''' <remarks></remarks>
    Protected Shared Function EditNotes(Of EntityT As {IEntity})(ByVal proxy As EntityProxy(Of EntityT), _
                                                                 Optional ByVal [readOnly] As Boolean = False _
                                                                ) As Boolean
        If proxy Is Nothing = True Then
            Return False
        Else
            Dim actType As String = If([readOnly] = True, "View", "Edit")
            Dim content As New ucEditText(proxy.Notes, actType + " the notes of " + proxy.StringID)

            Using dlg As New Common.GUI.Util.BasicDialog(Of ucEditText)(actType + " Notes", content, False, True)
                If [readOnly] = True Then
                    dlg.Content.TextBox.ReadOnly = True
                End If

                ' Returns True only when OK was pressed and the text actually changed. An
                ' unchanged OK makes no assignment.
                If dlg.ShowDialog = DialogResult.OK AndAlso proxy.Notes <> content.Text Then
                    proxy.Notes = content.Text
                    Return True
                End If
            End Using

            Return False
        End If
    End Function
#End Region

    Protected Sub DeleteEntities(Of EntityT As {Entity, IModelEntity}, ProxyT As EntityProxy(Of EntityT))(ByVal proxyGrid As C1FlexGrid, _
                                                                                                         ByVal srcExtract As CommUtilFuncs.UnaryFunction(Of IKeyedCollectionWithUndo(Of Guid, EntityT), Model), _
                                                                                                         ByVal entTypeName As String)
        DeleteEntities(Of EntityT, EntityT, ProxyT)(proxyGrid, srcExtract, entTypeName)
    End Sub

    Protected Sub DeleteEntities(Of ProxEntT As {Entity, IModelEntity}, ActEntT As {ProxEntT}, ProxyT As EntityProxy(Of ProxEntT))(ByVal proxyGrid As C1FlexGrid, _
                                                                                                                                  ByVal srcExtract As CommUtilFuncs.UnaryFunction(Of IKeyedCollectionWithUndo(Of Guid, ActEntT), Model), _
                                                                                                                                  ByVal entTypeName As String)
        'Get all of the selected rows in the grid as proxy tables.
        Dim selProx As IReadOnlyCollection(Of ProxyT) = proxyGrid.GetSelectedBoundRowItems(Of ProxyT)(Nothing, False)

        If selProx.Count = 0 Then
            Exit Sub
        End If

        'Disable form
        SetEnabled(False)

        Dim delMods As Int32 = 0
        Dim delEnts As Int32 = 0
        Dim delTotal As Int32 = 0
        Dim modsHandled As New HashSet(Of String)
        Dim entsHandled As New HashSet(Of String)
        ' All selected rows are taken to belong to one tag group; only the first row's tag is
        ' flagged for reload at the end.
        Dim reloadTag As Object = selProx.First().Tag

        'Go through the selected rows, counting the number of items to delete.
        For Each row As ProxyT In selProx
            For Each e As ProxEntT In row.Entities
                If modsHandled.Contains(e.Model.StringID) = False Then
                    modsHandled.Add(e.Model.StringID)
                    delMods += 1
                End If

                If entsHandled.Contains(e.StringID) = False Then
                    entsHandled.Add(e.StringID)
                    delEnts += 1
                End If
            Next e

            'Add in the grand total number of entities to be deleted for the progress bar.
            delTotal += row.Entities.Count
        Next row

        'Create an undo pack for the change.
        Dim undos As New UndoPack($"Remove {CommUtilFuncs.MakePluralPhrase(entTypeName, delEnts, False, True)} across {CommUtilFuncs.MakePluralPhrase("Model", delMods, False, True)}.", _
                                    ICompoundUndoable.BehaviorType.Sequential)

        'Delete the entities from their source collections.
        ResetGeneralProgressBar(delTotal, 0, 0, True, 1000, "Deleting")
        sslStatus.Text = $"Deleting {CommUtilFuncs.Pluralize(entTypeName, False, True)}"
        ' Messages are pumped so the status text and progress bar paint before the deletions
        ' start. This is why the form is disabled first.
        System.Windows.Forms.Application.DoEvents()

        ' Every removal goes into the one undo pack that is pushed after the loop, so a single
        ' undo restores all deleted entities.
        For Each row As ProxyT In selProx
            'For each entity in the selected proxy row...
            For Each e As ProxEntT In row.Entities
                'Get the source collection and find the source entity.
                Dim coll As IKeyedCollectionWithUndo(Of Guid, ActEntT) = srcExtract(e.Model)
                ' The proxy exposes its entities as ProxEntT. The stored object is looked up
                ' by GUID in the model's own collection as ActEntT so that it can be removed
                ' from that collection with undo.
                Dim act As ActEntT = coll.ItemByKey(e.GUID)

                'Remove the entity from the collection.
                coll.Remove(act, undos)

                'Update the total progress bar.
                sspbProgress.Value += 1
            Next e
        Next row

        'Push the undo onto the stack.
        Me.myUndoStack.Push(undos)

        'Remove the progress bar.
        ResetGeneralProgressBar(0, 0, 0, True, 0, "")

        'Enable form
        SetEnabled(True)
        proxyGrid.Focus()

        'Reload everything.
        NeedsProxyReload(reloadTag) = True
    End Sub
#End Region 'Proxy Grid Support

    Private Sub mySOS_AddedModel(ByVal sender As SystemOfSystems, ByVal args As ModifiedListWithUndoEventArgs(Of Model)) Handles mySOS.AddedModel
        AddModelHandlers(args.Item)
        ' The new row index is the model's list index plus the header rows. The new model
        ' starts checked, as at load.
        Dim newRow As Int32 = gridModels.Rows.Fixed + args.Index
        gridModels.SetCellCheck(newRow, gridModels.Cols("Selection").Index, CheckEnum.Checked)
        ManageModelRow(newRow)
        NeedsProxyReload(AllProxyTags) = True
    End Sub

    Private Sub mySOS_RemovedModel(ByVal sender As SystemOfSystems, ByVal args As ModifiedListWithUndoEventArgs(Of Model)) Handles mySOS.RemovedModel
        RemoveModelHandlers(args.Item)
        ' All tag groups are flagged, since the model list changed.
        NeedsProxyReload(AllProxyTags) = True
    End Sub

    Private Sub gridModels_CellChecked(sender As Object, e As RowColEventArgs) Handles gridModels.CellChecked
        OnModelChecksChanged(e)
    End Sub

    Private Sub proxyGrid_CellChecked(sender As Object, e As RowColEventArgs)
        Dim grid As C1FlexGrid = TryCast(sender, C1FlexGrid)

        If grid Is Nothing = True Then
            Throw New ApplicationError("Only a C1FlexGrid can be provided as the sender to the proxyGrid_CellChecked method.  Received a " + _
                                       If(sender Is Nothing = True, "null reference", sender.GetType.Name) + ".")
        End If

        'If the row is one that contains a property of a proxy...
        If e.Row < grid.Rows.Fixed Then
            ' The handler is attached only in RegisterProxyGrid, which always records the
            ' grid, so this lookup finds it.
            Dim tag As Object = _gridReg(grid)
            Dim propName As String = grid.Cols(e.Col).Name
            Dim propLook As HashSet(Of String) = ComparisonProperties(tag)

            'If the checkbox is now set...
            If grid.GetCellCheck(e.Row, e.Col) = CheckEnum.Checked Then
                'and it's not in the hash set of properties... add it.
                If propLook.Contains(propName) = False Then
                    propLook.Add(propName)
                End If
            Else
                propLook.Remove(propName)
            End If

            NeedsProxyReload(tag) = True
        End If
    End Sub

#Region " Supporting functions for the RegisterProxyGrid functions. "
    Private ReadOnly Property Properties(ByVal tag As Object) As HashSet(Of String)
        Get
            Return ProxyData(tag).Second
        End Get
    End Property

    Private ReadOnly Property Reload(ByVal tag As Object) As Boolean
        Get
            Return ProxyData(tag).First
        End Get
    End Property

    Private ReadOnly Property Grid(ByVal tag As Object) As C1FlexGrid
        Get
            Return ProxyData(tag).Third
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing for an unregistered tag, so Properties, Reload and Grid throw for such a
    ''' tag. Only the NeedsProxyReload setter tolerates it. A null tag throws from the
    ''' dictionary lookup.
    ''' </summary>
    Private ReadOnly Property ProxyData(ByVal tag As Object) As Tuple(Of Boolean, HashSet(Of String), C1FlexGrid)
        Get
            Dim propLook As Tuple(Of Boolean, HashSet(Of String), C1FlexGrid) = Nothing
            _proxDat.TryGetValue(tag, propLook)
            Return propLook
        End Get
    End Property
#End Region

    Private Sub gridModels_LostFocus(sender As Object, e As EventArgs) Handles gridModels.LostFocus
        ' With row and col at -1, the grid shows no current cell once focus moves elsewhere.
        gridModels.Row = -1
        gridModels.Col = -1
    End Sub

    Private Sub gridModels_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles gridModels.MouseDoubleClick
        Dim hit As HitTestInfo = gridModels.HitTest()
        ' hit.Row is -1 or below Fixed off the data rows, so only a double-click on a data
        ' row's StringID cell opens the editor.
        If hit.Row < gridModels.Rows.Count AndAlso hit.Column = gridModels.Cols("StringID").Index AndAlso hit.Row >= gridModels.Rows.Fixed Then
            EditModel(GetBoundRowItem(Of Model)(gridModels, hit.Row))
        End If
    End Sub

    Private Sub gridModels_MouseMove(sender As Object, e As MouseEventArgs) Handles gridModels.MouseMove
        C1Common.UtilFuncs.HandleAllToolTip(gridModels, PROP_DESCS, Me.toolTip, 13, e, True, False, True, 8, True)
    End Sub

    ''' <summary>
    ''' The StringID column's combo list "|..." shows an ellipsis button; clicking it opens the
    ''' model editor.
    ''' </summary>
    Private Sub gridModels_CellButtonClick(sender As Object, args As RowColEventArgs) Handles gridModels.CellButtonClick
        EditModel(GetBoundRowItem(Of Model)(gridModels, args.Row))
    End Sub

    Private Sub EditModel(ByVal m As Model)
        If Not m Is Nothing Then
            ' The wizard records onto a private stack. Those undos are merged into this form's
            ' stack only when the wizard returns OK, with redos cleared first so undone wizard
            ' steps are not carried over.
            Dim undos As New UndoStack()
            Dim res As DialogResult
            Using dlg As New frmModelWizardMain(m, New Utilities(undos, MyChangeDetector, myChangeSaver), False)
                res = dlg.ShowDialog()
            End Using

            If res = Windows.Forms.DialogResult.OK Then
                undos.ClearRedos()
                UndoStack.Merge(undos)
            End If
            ' The change detector is set whatever the dialog result.
            NeedsChecks(False, True, True, True) = True
        End If
    End Sub

    Private Sub gridModels_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridModels.BeforeSort
        Dim sort As ISortable(Of Model) = TryCast(gridModels.DataSource, ISortable(Of Model))

        If sort Is Nothing = False Then
            _ckMods = GetCheckedModels("Selection")
            _selMods = GetSelectedModels()
            ' Checks and selection belong to grid rows, not to models, so a sort would leave
            ' them on the old row positions. They are captured here by model and reapplied in
            ' AfterSort. The undo record keeps the same sets and reapplies them on undo and
            ' redo.
            _sortUndo = New UndoableModelSort(Me, sort, _ckMods, _selMods, "Sort models list by """ + gridModels.Cols(e.Col).Caption + """ (" + e.Order.ToString + ")")
        End If
    End Sub

    Private Sub gridModels_AfterSort(sender As Object, e As SortColEventArgs) Handles gridModels.AfterSort
        Dim sort As ISortable(Of Model) = TryCast(gridModels.DataSource, ISortable(Of Model))

        If sort Is Nothing = False Then
            ' Only the comparer after the sort is known here. BeforeSort must have run with
            ' the same data source, or _sortUndo does not belong to this sort.
            _sortUndo.NewComparer = sort.Comparer
            UndoStack.Push(_sortUndo)
            ' Rows whose model is not in the captured set become unchecked, so the check state
            ' matches what it was before the sort.
            ApplyModelChecks(_ckMods)
            _ckMods = Nothing
            ApplyModelSelection(_selMods)
            _selMods = Nothing
        End If
    End Sub

    Private Sub ApplyModelChecks(ByVal ckMods As IReadOnlyCollection(Of Model))
        If Not ckMods Is Nothing Then
            Dim selCol As Int32 = gridModels.Cols("Selection").Index

            With gridModels.Rows
                For i As Int32 = .Fixed To .Count - 1 Step 1
                    Dim m As Model = GetBoundRowItem(Of Model)(gridModels, i)
                    gridModels.SetCellCheck(i, selCol, If(ckMods.Contains(m) = True, CheckEnum.Checked, CheckEnum.Unchecked))
                Next i
            End With
        End If
    End Sub

    Private Sub ApplyModelSelection(ByVal selMods As IReadOnlyCollection(Of Model))
        If selMods Is Nothing = False Then
            With gridModels.Rows
                Dim m As Model

                For i As Int32 = .Fixed To .Count - 1 Step 1
                    m = GetBoundRowItem(Of Model)(gridModels, i)
                    .Item(i).Selected = selMods.Contains(m)
                Next i
            End With
        End If
    End Sub

    Private Sub cmsItemEditModel_Click(sender As Object, e As EventArgs) Handles cmsItemEditModel.Click
        Dim m As Model = gridModels.GetSelectedBoundRowItem(Of Model)()

        If Not m Is Nothing Then
            EditModel(m)
        End If
    End Sub

    Private Sub cmsModels_Opening(sender As Object, e As CancelEventArgs) Handles cmsModels.Opening
        Dim selCount As Int32 = gridModels.SelectedRowCount(False)

        ' EditModel handles a single model, so the item is enabled only when exactly one row
        ' is selected.
        cmsItemEditModel.Enabled = (selCount = 1)
    End Sub

    Private Function GetProxy(Of ProxyT)(ByVal fromGrid As C1FlexGrid, _
                                          ByVal row As Int32 _
                                         ) As ProxyT
        ' Out-of-range rows, such as -1 from MouseRow, give Nothing instead of throwing.
        If row < fromGrid.Rows.Fixed OrElse row >= fromGrid.Rows.Count Then
            Return Nothing
        Else
            Return fromGrid.GetBoundRowItem(Of ProxyT)(row)
        End If
    End Function

    ''' <summary>
    ''' Data member to hold all the information for an undoable model sort.
    ''' </summary>
    ''' <remarks></remarks>
    Private Class UndoableModelSort
        Inherits UndoableSort(Of Model)

        Private WithEvents _owner As frmBulkModelEditBase
        Private _ckMods As IReadOnlyCollection(Of Model)
        Private _selMods As IReadOnlyCollection(Of Model)

#Region " Constructor / Destructor "
        ''' <summary>
        ''' The constructor for a new undo
        ''' </summary>
        ''' <param name="src"></param>
        ''' <param name="ckMods"></param>
        ''' <param name="selMods"></param>
        ''' <param name="desc"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal owner As frmBulkModelEditBase, _
                       ByVal src As ISortable(Of Model), _
                       ByVal ckMods As IReadOnlyCollection(Of Model), _
                       ByVal selMods As IReadOnlyCollection(Of Model), _
                       Optional ByVal desc As String = "")
            MyBase.New(src, desc)
            _ckMods = ckMods
            _selMods = selMods
            _owner = owner
        End Sub
#End Region

#Region " Manipulation "
        Public Overrides Function Undo() As Boolean
            Dim res As Boolean = MyBase.Undo()

            If res = True Then
                ' The checks and selection restored are the ones captured before the sort. Any
                ' check changes made since then are replaced, on both undo and redo.
                ApplyChecks()
            End If

            If res = True Then
                ApplySelection()
            End If

            Return res
        End Function

        Public Overrides Function Redo() As Boolean
            Dim res As Boolean = MyBase.Redo()

            If res = True Then
                ApplyChecks()
            End If

            If res = True Then
                ApplySelection()
            End If

            Return res
        End Function

        Private Sub ApplyChecks()
            If Not _owner Is Nothing Then
                _owner.ApplyModelChecks(_ckMods)
            End If
        End Sub

        Private Sub ApplySelection()
            If Not _owner Is Nothing Then
                _owner.ApplyModelSelection(_selMods)
            End If
        End Sub

        ''' <summary>
        ''' Once the form closes there is no grid to restore. The references are dropped, so a
        ''' later undo or redo only re-sorts the source.
        ''' </summary>
        Private Sub owner_FormClosed(sender As Object, e As FormClosedEventArgs) Handles _owner.FormClosed
            _owner = Nothing
            _ckMods = Nothing
            _selMods = Nothing
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Keyed by column name; HandleAllToolTip shows these descriptions for the model grid.
    ''' </summary>
    Shared Sub New()
        Dim tmp As New Dictionary(Of String, String)(1) From {{"StringID", "The name of the model."}}
        PROP_DESCS = tmp
    End Sub

End Class

Imports System.ComponentModel

Imports DRANONO.UtilFuncs
Imports DRANONO.GUI.Controls.UtilFuncs

Imports Common.Application.GUI
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Identified.GUI
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports Common.Util.UtilFuncs
Imports Common.Wizard.GUI

Imports C1.Win.C1FlexGrid
Imports C1Common.UtilFuncs
Imports C1Common.FlexGrid.UtilFuncs

'''<summary>
''' This form is used to create bulk edits to models' constraints.
'''</summary>
Public Class frmEditSOSModelConstraints
    Inherits frmBulkModelEditBase

    '''<summary>The constraint proxy data source to use when no models are selected.</summary>
    Private Shared ReadOnly EMPTY_CON_PROXY_SRC As New BindingList(Of ModelConstraintProxy)

    '''<summary>The tag containing the pre-defined constraints.</summary>
    Private Shared ReadOnly PRE_DEF_TAG As Object = "Pre Defined Cons"

    '''<summary>The tag containing the user-defined constraints.</summary>
    Private Shared ReadOnly USR_DEF_TAG As Object = "User Defined Cons"

    '''<summary>Array of all the proxy tags.</summary>
    Private Shared ReadOnly TAGS As Object() = {PRE_DEF_TAG, USR_DEF_TAG}

    '''<summary>Maps the constraint property name with its description.</summary>
    Private Shared ReadOnly PROP_DESCS As IReadOnlyDictionary(Of String, String) = New Dictionary(Of String, String)(8) From
        {{"StringID", "The name of the constraint."},
         {"IsSelected", "Whether or not this constraint is selected for inclusion in the system of systems."},
         {"Units", "The units that describe the value of this constraint."},
         {"ImprovementType", "The direction of improvement for the constraint."},
         {"UseSingleValueResponse", "Whether or not to use the single value response in optimization."},
         {"UsePeriodResponses", "Whether or not to use per-period responses in optimization."},
         {"UseCumulativeResponses", "Whether or not to use cumulative responses in optimization."},
         {"EvaluationMode", "The method by which this constraint will be evaluated."},
         {"Notes", "Any user supplied notes associated with the constraint."}}

    '''<summary>
    ''' Gets a DataTester used to test for improperly formed data
    ''' in the given SystemOfSystems
    '''</summary>
    Public Shared Function CreateSOSDataTester(ByVal sos As SystemOfSystems) As SOSDataTester
        ' The factory is shared so a tester can be made without a form instance.
        Return New MySOSDataTester(sos)
    End Function

    '''<inheritdoc cref="frmEditSOSModelConstraints.CreateSOSDataTester(SystemOfSystems)"/>
    Public Overrides Function GetSOSDataTester(ByVal sos As SystemOfSystems) As SOSDataTester
        ' The override delegates to the shared factory so both paths produce the same tester
        ' type.
        Return CreateSOSDataTester(sos)
    End Function

    '''<summary>The number of user defined constraints to add.</summary>
    Private _numUserDefCon2Add As Integer = 1

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        'base load
        MyBase.OnLoad(e)

        'set up the grids
        DefaultInitializeGrid(gridUserDefCons, True, True)
        DefaultInitializeGrid(gridPreDefCons, True, True)

        'Add tooltip event handler
        AddHandler gridUserDefCons.MouseMove, AddressOf proxyGrid_MouseMove_SelectModels(Of ModelConstraint)
        ' These generic handlers run in addition to the MouseMove handlers declared with
        ' Handles below, so both run on every move.
        AddHandler gridPreDefCons.MouseMove, AddressOf proxyGrid_MouseMove_SelectModels(Of ModelConstraint)
        ' Leaving the grid undoes the model selection made on mouse move.
        AddHandler gridUserDefCons.MouseLeave, AddressOf proxyGrid_MouseLeave_DeselectModels
        AddHandler gridPreDefCons.MouseLeave, AddressOf proxyGrid_MouseLeave_DeselectModels

        'add note editing
        AddHandler gridUserDefCons.CellButtonClick, AddressOf proxyGrid_CellButtonClick_EditNotes(Of ModelConstraint)
        AddHandler gridPreDefCons.CellButtonClick, AddressOf proxyGrid_CellButtonClick_EditNotes(Of ModelConstraint)
        ' The "Notes", "EvaluationMode" and "ImprovementType" columns and the "NotesStyle"
        ' style must exist in the grid's designer layout.
        gridUserDefCons.Cols("Notes").Style = gridUserDefCons.Styles("NotesStyle")
        gridPreDefCons.Cols("Notes").Style = gridPreDefCons.Styles("NotesStyle")

        'add header checks
        AddColumnHeaderChecks(gridUserDefCons, CheckEnum.Unchecked)
        AddColumnHeaderChecks(gridPreDefCons, CheckEnum.Unchecked)

        'Add drop down lists
        gridUserDefCons.Cols("EvaluationMode").ComboList = ResponseFunctionProxy(Of ModelConstraint).EVAL_MODE_COMBO_STR
        gridPreDefCons.Cols("EvaluationMode").ComboList = ResponseFunctionProxy(Of ModelConstraint).EVAL_MODE_COMBO_STR

        'Add data maps
        gridUserDefCons.Cols("ImprovementType").DataMap =
            GetEnumDataMap(Of ResponseFunctionProxy(Of ModelConstraint).ImprovementTypeEnum)("Name")
        gridPreDefCons.Cols("ImprovementType").DataMap =
            GetEnumDataMap(Of ResponseFunctionProxy(Of ModelConstraint).ImprovementTypeEnum)("Name")

        'register the proxy tags
        RegisterProxyTag(PRE_DEF_TAG, True, gridPreDefCons)
        RegisterProxyTag(USR_DEF_TAG, True, gridUserDefCons)

        'add the pre-defined constraints to the add-button
        For Each proto As Model.ConstraintPrototype In Model.ConstraintPrototypes
            Dim item As StringIDToolStripMenuItem(Of Model.ConstraintPrototype) = New StringIDToolStripMenuItem(Of Model.ConstraintPrototype)(proto)
            cmAddBtnItems.Items.Add(item)
            AddHandler item.Click, AddressOf conProtoMenuItem_Click
        Next

        txtNumUserCon2Add.Text = _numUserDefCon2Add.ToString()
    End Sub

    ''' <summary>
    ''' The base handles the close first. After that, the listeners on the proxies still bound
    ''' to both grids are detached so those proxies stop calling into this form.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        RemoveAllConProxyListeners()
    End Sub

#Region " Grid Handlers "

    Private Sub gridPreDefCons_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles gridPreDefCons.MouseMove
        'handle tooltip help
        HandleAllToolTip(gridPreDefCons, PROP_DESCS, toolTip, 13, e, True, False, True, 8, True)
    End Sub

    Private Sub gridUserDefCons_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles gridUserDefCons.MouseMove
        'handle tooltip help
        HandleAllToolTip(gridUserDefCons, PROP_DESCS, toolTip, 13, e, True, False, True, 8, True)
    End Sub

#End Region ' Grid Handlers

#Region " Proxy Properties "

    Protected Overrides ReadOnly Property AllProxyTags As Object()
        Get
            ' This returns the shared static array, so callers must not modify it.
            Return TAGS
        End Get
    End Property

    Protected Overrides Sub AddModelHandlers(ByVal m As Model)
        ' A Nothing model is ignored.
        If (m Is Nothing) Then Return

        ' Every handler added here must be removed in RemoveModelHandlers with the same
        ' AddressOf. Otherwise the model keeps calling this form.
        AddHandler m.AddedPreDefinedConstraint, AddressOf model_AddedPreDefinedConstraint
        AddHandler m.RemovedPreDefinedConstraint, AddressOf model_RemovedPreDefinedConstraint
        AddHandler m.AddedUserDefinedConstraint, AddressOf model_AddedUserDefinedConstraint
        AddHandler m.RemovedUserDefinedConstraint, AddressOf model_RemovedUserDefinedConstraint
        AddHandler m.AddConstraintCanceled, AddressOf model_AddConstraintCanceled
        AddHandler m.RemoveConstraintCanceled, AddressOf model_RemoveConstraintCanceled
    End Sub

    Protected Overrides Sub RemoveModelHandlers(ByVal m As Model)
        If (m Is Nothing) Then Return

        RemoveHandler m.AddedPreDefinedConstraint, AddressOf model_AddedPreDefinedConstraint
        RemoveHandler m.RemovedPreDefinedConstraint, AddressOf model_RemovedPreDefinedConstraint
        RemoveHandler m.AddedUserDefinedConstraint, AddressOf model_AddedUserDefinedConstraint
        RemoveHandler m.RemovedUserDefinedConstraint, AddressOf model_RemovedUserDefinedConstraint
        RemoveHandler m.AddConstraintCanceled, AddressOf model_AddConstraintCanceled
        RemoveHandler m.RemoveConstraintCanceled, AddressOf model_RemoveConstraintCanceled
    End Sub

    Private Sub model_AddedPreDefinedConstraint(ByVal sender As Model, ByVal args As ModifiedListEventArgs(Of ModelConstraint))
        ' This only marks the pre-defined grid as stale. The rebuild happens later in
        ' ReloadProxies.
        NeedsProxyReload(PRE_DEF_TAG) = True
    End Sub

    Private Sub model_RemovedPreDefinedConstraint(ByVal sender As Model, ByVal args As ModifiedListEventArgs(Of ModelConstraint))
        NeedsProxyReload(PRE_DEF_TAG) = True
    End Sub

    Private Sub model_AddedUserDefinedConstraint(ByVal sender As Model, ByVal args As ModifiedListEventArgs(Of ModelConstraint))
        NeedsProxyReload(USR_DEF_TAG) = True
    End Sub

    Private Sub model_RemovedUserDefinedConstraint(ByVal sender As Model, ByVal args As ModifiedListEventArgs(Of ModelConstraint))
        NeedsProxyReload(USR_DEF_TAG) = True
    End Sub

    Private Sub model_AddConstraintCanceled(ByVal sender As Model, ByVal args As ModifyListCanceledEventArgs(Of ModelConstraint))
        ' A cancelled add changes nothing, so the reasons are shown and no reload is flagged.
        DisplayCancellationReasons(args, True)
    End Sub

    Private Sub model_RemoveConstraintCanceled(ByVal sender As Model, ByVal args As ModifyListCanceledEventArgs(Of ModelConstraint))
        DisplayCancellationReasons(args, True)
    End Sub

#Region " Proxy Re-Loading "

    ''' <summary>
    ''' Builds the intersection rows. The first checked model's pre-defined constraints are
    ''' grouped into proxies by the values of the compared properties. Each later model then
    ''' keeps only the proxies it has a match for. Example: models A{X,Y}, B{X}, C{X,Z} start
    ''' with rows X and Y from A. B drops Y, and C keeps X, so the result is one row X holding
    ''' three constraints.
    ''' </summary>
    Private Sub LoadPreDefIntersectionProxies()
        'unbind the grid
        RemoveAllConProxyListeners(gridPreDefCons)
        gridPreDefCons.DataSource = EMPTY_CON_PROXY_SRC

        'grab all the unique constraint names on the entities
        Dim conProps As HashSet(Of String) = Me(PRE_DEF_TAG)
        If (conProps.Count = 0) Then
            Return
        End If

        'get the checked models 
        Dim models As IReadOnlyCollection(Of Model) = GetCheckedModels("Selection")
        ' This guard also ensures models(0) exists for the seeding loop below.
        If (models.Count = 0) Then
            Return
        End If

        'create a new data source
        SetEnabled(False)
        Dim conProxyDataSrc As New ObservableBindingList(Of ModelConstraintProxy)()

        'Get the number of constraints across the models for the progress bar
        Dim iDIdx As Integer = gridModels.Cols("StringID").Index
        Dim numTotalConstraints As Integer = 0
        Dim numConstraintsInModel As Integer
        For Each mdl As Model In models
            numConstraintsInModel = mdl.PreDefinedConstraints.Count
            numTotalConstraints += numConstraintsInModel
        Next

        'Put in constraints from the first model, since the data source is currently empty
        'It makes it easier this way, since you would have to create this data
        'source before selecting any models anyway.
        For Each con As ModelConstraint In models(0).PreDefinedConstraints
            'try to find a proxy that also has property values that have the same property
            'values as this type
            Dim sampleProxy As ModelConstraintProxy = Nothing
            ' This is a linear search that compares against each proxy's first entity only, so
            ' that entity stands for the whole row. The cost grows with constraints times
            ' proxies.
            For Each sp As ModelConstraintProxy In conProxyDataSrc
                If (SpecificPropertyEquals(sp.Entities(0), con, conProps, Nothing)) Then
                    sampleProxy = sp
                    Exit For
                End If
            Next

            'if we didn't find a sample, then create one
            If (sampleProxy Is Nothing) Then
                sampleProxy = New ModelConstraintProxy(PRE_DEF_TAG)
                ' A proxy gets its listeners as soon as it enters the data source. That lets
                ' every removal path assume each listed proxy has listeners to remove.
                conProxyDataSrc.Add(sampleProxy)
                AddConProxyListeners(sampleProxy)
            End If

            'add the constraint to the sample's Entities
            sampleProxy.Entities.Add(con)
        Next

        'We use this to track the amount removed from the total so that, when updating the
        'progress bar, we do not have to iterate through more constraints that are being
        'removed from consideration.
        Dim numRemoved As Integer = numTotalConstraints - models(0).PreDefinedConstraints.Count
        ' The progress maximum is the number of proxies times the number of constraints
        ' outside the first model. Example: three models with 4, 2 and 5 constraints, where
        ' the first model yields 3 proxies, give numRemoved = 11 - 4 = 7 and a maximum of 3 *
        ' 7 = 21.
        ResetGeneralProgressBar(conProxyDataSrc.Count * numRemoved, 0, 0, True, 1500, "Rebuilding Constraint Rows")

        'Now, go through the remaining models and remove any constraints that are not present in
        'that model.
        For mIdx As Integer = 1 To models.Count - 1
            'iterate through the proxies and look for ones not in select constraints 
            Dim pIdx As Integer = 0
            ' The proxy count is taken before this model prunes the list.
            Dim numProxies As Integer = conProxyDataSrc.Count
            ' A While loop is used instead of a For loop because RemoveAt shifts every later
            ' proxy down one place. pIdx only advances when the proxy is kept, so no proxy is
            ' skipped after a removal.
            While (pIdx < conProxyDataSrc.Count)
                'grab the constraint
                Dim sampleProxy As ModelConstraintProxy = conProxyDataSrc(pIdx)

                'look for the instance that contains the given property
                Dim found As Boolean = False
                For Each con As ModelConstraint In models(mIdx).PreDefinedConstraints
                    'look for the constraint of identical property value
                    If (SpecificPropertyEquals(sampleProxy.Entities(0), con, conProps, Nothing)) Then
                        sampleProxy.Entities.Add(con)
                        found = True
                    End If
                Next

                'Increment the progress bar
                sspbProgress.Value += models(mIdx).PreDefinedConstraints.Count
                ' DoEvents lets the progress bar repaint during long rebuilds. Other queued
                ' events can run here too, which is why the form is disabled first.
                System.Windows.Forms.Application.DoEvents()

                'if the constraint was not represented for the model
                If (found) Then
                    'increment the proxy index
                    pIdx += 1
                Else
                    'remove the sample from the data source
                    RemoveConProxyListeners(sampleProxy)
                    conProxyDataSrc.RemoveAt(pIdx)
                End If
            End While

            'Adjust the remaining number of constraints and modify the progress bar's max
            numRemoved -= models(mIdx).PreDefinedConstraints.Count
            sspbProgress.Maximum -= numRemoved * (conProxyDataSrc.Count - numProxies)
        Next
        ResetGeneralProgressBar(0, 0, 0, True, 0, "")

        SetEnabled(True)
        ' The grid is bound only after the list is complete, so it never displays a partly
        ' built source.
        gridPreDefCons.DataSource = conProxyDataSrc
    End Sub

    ''' <summary>
    ''' Builds the union rows. Every pre-defined constraint of every checked model lands in some
    ''' row, and constraints whose compared properties are equal share a row. Example: A{X,Y}
    ''' and B{X,Z} give rows X (2 constraints), Y (1) and Z (1).
    ''' </summary>
    Private Sub LoadPreDefUnionProxies()
        'unbind the grid
        RemoveAllConProxyListeners(gridPreDefCons)
        gridPreDefCons.DataSource = EMPTY_CON_PROXY_SRC

        'grab all the unique constraint names on the entities
        Dim conProps As HashSet(Of String) = Me(PRE_DEF_TAG)
        ' Rows.Count equal to Rows.Fixed means the models grid has no data rows. With rows
        ' present but none checked, the loops below add nothing and the grid is bound to an
        ' empty list.
        If (gridModels.Rows.Count = gridModels.Rows.Fixed OrElse conProps.Count = 0) Then
            Return
        End If

        'create a new data source
        SetEnabled(False)
        Dim conProxyDataSrc As New ObservableBindingList(Of ModelConstraintProxy)()

        'add all the new rows
        Dim checkedModels As IReadOnlyCollection(Of Model) = GetCheckedModels("Selection")
        Dim modelRows As RowCollection = gridModels.Rows
        Dim numTotalConstraints As Integer = 0
        For Each mdl In checkedModels
            numTotalConstraints += mdl.PreDefinedConstraints.Count
        Next
        ' One progress step is made per constraint, so the maximum is the total count across
        ' the checked models.
        ResetGeneralProgressBar(numTotalConstraints, 0, 0, True, 1500, "Rebuilding Constraint Rows")

        'go through the checked models and add the properties to the data source
        For Each mdl In checkedModels
            'put in the properties of this model
            For Each con In mdl.PreDefinedConstraints
                'try to find a proxy that also has property values that have the same property
                'values as this type
                Dim sampleProxy As ModelConstraintProxy = Nothing
                For Each sp As ModelConstraintProxy In conProxyDataSrc
                    If (SpecificPropertyEquals(sp.Entities(0), con, conProps, Nothing)) Then
                        sampleProxy = sp
                        Exit For
                    End If
                Next

                'if we didn't find a sample, then create one
                If (sampleProxy Is Nothing) Then
                    sampleProxy = New ModelConstraintProxy(PRE_DEF_TAG)
                    conProxyDataSrc.Add(sampleProxy)
                    AddConProxyListeners(sampleProxy)
                End If

                'add the constraint to the sample's Entities
                sampleProxy.Entities.Add(con)

                'increment the progress bar
                sspbProgress.Value += 1
                System.Windows.Forms.Application.DoEvents()
            Next
        Next
        ResetGeneralProgressBar(0, 0, 0, True, 0, "")

        SetEnabled(True)
        gridPreDefCons.DataSource = conProxyDataSrc
    End Sub

    ''' <summary>
    ''' This is the user-defined counterpart of LoadPreDefIntersectionProxies, working over
    ''' UserDefinedConstraints and USR_DEF_TAG. Keep the two in step when changing either.
    ''' </summary>
    Private Sub LoadUserDefIntersectionProxies()
        'unbind the grid
        RemoveAllConProxyListeners(gridUserDefCons)
        gridUserDefCons.DataSource = EMPTY_CON_PROXY_SRC

        'grab all the unique constraint names on the entities
        Dim conProps As HashSet(Of String) = Me(USR_DEF_TAG)
        If (conProps.Count = 0) Then
            Return
        End If

        'get the checked models 
        Dim models As IReadOnlyCollection(Of Model) = GetCheckedModels("Selection")
        If (models.Count = 0) Then
            Return
        End If

        'create a new data source
        SetEnabled(False)
        Dim conProxyDataSrc As New ObservableBindingList(Of ModelConstraintProxy)()

        'Get the number of constraints across the models for the progress bar
        Dim iDIdx As Integer = gridModels.Cols("StringID").Index
        Dim numTotalConstraints As Integer = 0
        Dim numConstraintsInModel As Integer
        For Each mdl As Model In models
            numConstraintsInModel = mdl.UserDefinedConstraints.Count
            numTotalConstraints += numConstraintsInModel
        Next

        'Put in constraints from the first model, since the data source is currently empty
        'It makes it easier this way, since you would have to create this data
        'source before selecting any models anyway.
        For Each con As ModelConstraint In models(0).UserDefinedConstraints
            'try to find a proxy that also has property values that have the same property
            'values as this type
            Dim sampleProxy As ModelConstraintProxy = Nothing
            For Each sp As ModelConstraintProxy In conProxyDataSrc
                If (SpecificPropertyEquals(sp.Entities(0), con, conProps, Nothing)) Then
                    sampleProxy = sp
                    Exit For
                End If
            Next

            'if we didn't find a sample, then create one
            If (sampleProxy Is Nothing) Then
                sampleProxy = New ModelConstraintProxy(USR_DEF_TAG)
                conProxyDataSrc.Add(sampleProxy)
                AddConProxyListeners(sampleProxy)
            End If

            'add the constraint to the sample's Entities
            sampleProxy.Entities.Add(con)
        Next

        'We use this to track the amount removed from the total so that, when updating the
        'progress bar, we do not have to iterate through more constraints that are being
        'removed from consideration.
        Dim numRemoved As Integer = numTotalConstraints - models(0).UserDefinedConstraints.Count
        ResetGeneralProgressBar(conProxyDataSrc.Count * numRemoved, 0, 0, True, 1500, "Rebuilding Constraint Rows")

        'Now, go through the remaining models and remove any constraints that are not present in
        'that model.
        For mIdx As Integer = 1 To models.Count - 1
            'iterate through the proxies and look for ones not in select constraints 
            Dim pIdx As Integer = 0
            Dim numProxies As Integer = conProxyDataSrc.Count
            While (pIdx < conProxyDataSrc.Count)
                'grab the constraint
                Dim sampleProxy As ModelConstraintProxy = conProxyDataSrc(pIdx)

                'look for the instance that contains the given property
                Dim found As Boolean = False
                For Each con As ModelConstraint In models(mIdx).UserDefinedConstraints
                    'look for the constraint of identical property value
                    If (SpecificPropertyEquals(sampleProxy.Entities(0), con, conProps, Nothing)) Then
                        sampleProxy.Entities.Add(con)
                        found = True
                    End If
                Next

                'Increment the progress bar
                sspbProgress.Value += models(mIdx).UserDefinedConstraints.Count
                System.Windows.Forms.Application.DoEvents()

                'if the constraint was not represented for the model
                If (found) Then
                    'increment the proxy index
                    pIdx += 1
                Else
                    'remove the sample from the data source
                    RemoveConProxyListeners(sampleProxy)
                    conProxyDataSrc.RemoveAt(pIdx)
                End If
            End While

            'Adjust the remaining number of constraints and modify the progress bar's max
            numRemoved -= models(mIdx).UserDefinedConstraints.Count
            sspbProgress.Maximum -= numRemoved * (conProxyDataSrc.Count - numProxies)
        Next
        ResetGeneralProgressBar(0, 0, 0, True, 0, "")

        SetEnabled(True)
        gridUserDefCons.DataSource = conProxyDataSrc
    End Sub

    ''' <summary>
    ''' This is the user-defined counterpart of LoadPreDefUnionProxies. Keep the two in step.
    ''' </summary>
    Private Sub LoadUserDefUnionProxies()
        'unbind the grid
        RemoveAllConProxyListeners(gridUserDefCons)
        gridUserDefCons.DataSource = EMPTY_CON_PROXY_SRC

        'grab all the unique constraint names on the entities
        Dim conProps As HashSet(Of String) = Me(USR_DEF_TAG)
        If (gridModels.Rows.Count = gridModels.Rows.Fixed OrElse conProps.Count = 0) Then
            Return
        End If

        'create a new data source
        SetEnabled(False)
        Dim conProxyDataSrc As New ObservableBindingList(Of ModelConstraintProxy)()

        'add all the new rows
        Dim checkedModels As IReadOnlyCollection(Of Model) = GetCheckedModels("Selection")
        Dim modelRows As RowCollection = gridModels.Rows
        Dim numTotalConstraints As Integer = 0
        For Each mdl In checkedModels
            numTotalConstraints += mdl.UserDefinedConstraints.Count
        Next
        ResetGeneralProgressBar(numTotalConstraints, 0, 0, True, 1500, "Rebuilding Constraint Rows")

        'go through the checked models and add the properties to the data source
        For Each mdl In checkedModels
            'put in the properties of this model
            For Each con In mdl.UserDefinedConstraints
                'try to find a proxy that also has property values that have the same property
                'values as this type
                Dim sampleProxy As ModelConstraintProxy = Nothing
                For Each sp As ModelConstraintProxy In conProxyDataSrc
                    If (SpecificPropertyEquals(sp.Entities(0), con, conProps, Nothing)) Then
                        sampleProxy = sp
                        Exit For
                    End If
                Next

                'if we didn't find a sample, then create one
                If (sampleProxy Is Nothing) Then
                    sampleProxy = New ModelConstraintProxy(USR_DEF_TAG)
                    conProxyDataSrc.Add(sampleProxy)
                    AddConProxyListeners(sampleProxy)
                End If

                'add the constraint to the sample's Entities
                sampleProxy.Entities.Add(con)

                'increment the progress bar
                sspbProgress.Value += 1
                System.Windows.Forms.Application.DoEvents()
            Next
        Next
        ResetGeneralProgressBar(0, 0, 0, True, 0, "")

        SetEnabled(True)
        gridUserDefCons.DataSource = conProxyDataSrc
    End Sub

    ''' <summary>
    ''' Both buttons of a pair raise CheckedChanged on a switch, one unchecking and one
    ''' checking. Setting the flag twice has the same effect as setting it once.
    ''' </summary>
    Private Sub rbUserDef_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbUserDefIntersection.CheckedChanged, rbUserDefUnion.CheckedChanged
        NeedsProxyReload(USR_DEF_TAG) = True
    End Sub

    Private Sub rbPreDef_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbPreDefIntersection.CheckedChanged, rbPreDefUnion.CheckedChanged
        NeedsProxyReload(PRE_DEF_TAG) = True
    End Sub

    ''' <summary>
    ''' Rebuilds the proxies of the grid registered with the given tag
    ''' </summary>
    ''' <param name="forTag"> the tag of the proxies to be reloaded </param>
    Protected Overrides Sub ReloadProxies(ByVal forTag As Object)
        'Constraints
        If (forTag Is PRE_DEF_TAG) Then
            ' The tag is compared by reference with Is, so callers must pass the PRE_DEF_TAG
            ' or USR_DEF_TAG field itself. An unknown tag rebuilds nothing, but the error
            ' check is still flagged.
            If (rbPreDefIntersection.Checked) Then
                LoadPreDefIntersectionProxies()
            Else
                LoadPreDefUnionProxies()
            End If
            ' Columns are resized after rebinding because the row contents have changed.
            gridPreDefCons.AutoSizeCols()
        ElseIf (forTag Is USR_DEF_TAG) Then
            If (rbUserDefIntersection.Checked) Then
                LoadUserDefIntersectionProxies()
            Else
                LoadUserDefUnionProxies()
            End If
            gridUserDefCons.AutoSizeCols()
        End If

        'update the error indicators
        NeedsErrorCheck = True
    End Sub

#End Region ' Proxy Re-Loading

#Region " Constraint Proxy Handling "

    '''<summary>Adds the property change handlers for the given proxy.</summary>
    '''<param name="proxy">The conProxy to which to add.</param>
    Protected Overridable Sub AddConProxyListeners(ByVal proxy As ModelConstraintProxy)
        ' A Nothing proxy is ignored. The base listeners are added first, then the
        ' constraint-specific ones. Each AddHandler here needs a matching RemoveHandler in
        ' RemoveConProxyListeners.
        If (proxy Is Nothing) Then Return

        MyBase.AddEntityProxyListeners(Of ModelConstraint)(proxy)

        'proxy handlers
        AddHandler proxy.PartialIsSelectedChange, AddressOf conProxy_PartialIsSelectedChange
        AddHandler proxy.ChangedIsSelected, AddressOf conProxy_ChangedIsSelected
        ' The generic arguments must match those in RemoveConProxyListeners exactly, or the
        ' delegates will not compare equal and the handler stays attached.
        AddHandler proxy.ChangeIsSelectedCanceled, AddressOf proxy_ChangePropertyCanceled(Of ResponseFunctionProxy(Of ModelConstraint), Boolean)
        AddHandler proxy.PartialEvaluationModeChange, AddressOf conProxy_PartialEvaluationModeChange
        AddHandler proxy.ChangedEvaluationMode, AddressOf conProxy_ChangedEvaluationMode
        AddHandler proxy.ChangeEvaluationModeCanceled, AddressOf proxy_ChangePropertyCanceled(Of ResponseFunctionProxy(Of ModelConstraint), ResponseFunctionProxy(Of ModelConstraint).EvaluationModeEnum)
        AddHandler proxy.PartialImprovementTypeChange, AddressOf conProxy_PartialImprovementTypeChange
        AddHandler proxy.ChangedImprovementType, AddressOf conProxy_ChangedImprovementType
        AddHandler proxy.ChangeImprovementTypeCanceled, AddressOf proxy_ChangePropertyCanceled(Of ResponseFunctionProxy(Of ModelConstraint), ResponseFunctionProxy(Of ModelConstraint).ImprovementTypeEnum)
        AddHandler proxy.PartialUseSingleValueResponseChange, AddressOf conProxy_PartialUseSingleValueResponseChange
        AddHandler proxy.ChangedUseSingleValueResponse, AddressOf conProxy_ChangedUseSingleValueResponse
        AddHandler proxy.ChangeUseSingleValueResponseCanceled, AddressOf proxy_ChangePropertyCanceled(Of ResponseFunctionProxy(Of ModelConstraint), Boolean)
        AddHandler proxy.PartialUsePerPeriodResponsesChange, AddressOf conProxy_PartialUsePeriodResponsesChange
        AddHandler proxy.ChangedUsePerPeriodResponses, AddressOf conProxy_ChangedUsePeriodResponses
        AddHandler proxy.ChangeUsePerPeriodResponsesCanceled, AddressOf proxy_ChangePropertyCanceled(Of ResponseFunctionProxy(Of ModelConstraint), Boolean)
        AddHandler proxy.PartialUseCumulativeResponsesChange, AddressOf conProxy_PartialUseCumulativeResponsesChange
        AddHandler proxy.ChangedUseCumulativeResponses, AddressOf conProxy_ChangedUseCumulativeResponses
        AddHandler proxy.ChangeUseCumulativeResponsesCanceled, AddressOf proxy_ChangePropertyCanceled(Of ResponseFunctionProxy(Of ModelConstraint), Boolean)
    End Sub

    ''' <summary>
    ''' Called on close to detach the proxies of both grids.
    ''' </summary>
    Protected Sub RemoveAllConProxyListeners()
        RemoveAllConProxyListeners(gridUserDefCons)
        RemoveAllConProxyListeners(gridPreDefCons)
    End Sub

    '''<summary>Removes all the property change handlers from the given grid.</summary>
    '''<param name="fromGrid">The grid from which to remove the listeners from its proxies.</param>
    Protected Sub RemoveAllConProxyListeners(ByVal fromGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        ' TryCast gives Nothing when the data source is not a sequence of
        ' ModelConstraintProxy, such as the designer's BindingSource. In that case nothing is
        ' removed. The shared empty list passes the cast but holds no proxies.
        Dim proxies As IEnumerable(Of ModelConstraintProxy) = TryCast(fromGrid.DataSource, IEnumerable(Of ModelConstraintProxy))
        If (proxies Is Nothing) Then Return
        For Each proxy As ModelConstraintProxy In proxies
            RemoveConProxyListeners(proxy)
        Next
    End Sub

    '''<summary>Removes all the property change handlers from the given proxy.</summary>
    '''<param name="proxy">The conProxy from which to remove.</param>
    Protected Overridable Sub RemoveConProxyListeners(ByVal proxy As ModelConstraintProxy)
        If (proxy Is Nothing) Then Return

        MyBase.RemoveEntityProxyListeners(Of ModelConstraint)(proxy)

        'proxy handlers
        RemoveHandler proxy.PartialIsSelectedChange, AddressOf conProxy_PartialIsSelectedChange
        RemoveHandler proxy.ChangedIsSelected, AddressOf conProxy_ChangedIsSelected
        RemoveHandler proxy.ChangeIsSelectedCanceled, AddressOf proxy_ChangePropertyCanceled(Of ResponseFunctionProxy(Of ModelConstraint), Boolean)
        RemoveHandler proxy.PartialEvaluationModeChange, AddressOf conProxy_PartialEvaluationModeChange
        RemoveHandler proxy.ChangedEvaluationMode, AddressOf conProxy_ChangedEvaluationMode
        RemoveHandler proxy.ChangeEvaluationModeCanceled, AddressOf proxy_ChangePropertyCanceled(Of ResponseFunctionProxy(Of ModelConstraint), ResponseFunctionProxy(Of ModelConstraint).EvaluationModeEnum)
        RemoveHandler proxy.PartialImprovementTypeChange, AddressOf conProxy_PartialImprovementTypeChange
        RemoveHandler proxy.ChangedImprovementType, AddressOf conProxy_ChangedImprovementType
        RemoveHandler proxy.ChangeImprovementTypeCanceled, AddressOf proxy_ChangePropertyCanceled(Of ResponseFunctionProxy(Of ModelConstraint), ResponseFunctionProxy(Of ModelConstraint).ImprovementTypeEnum)
        RemoveHandler proxy.PartialUseSingleValueResponseChange, AddressOf conProxy_PartialUseSingleValueResponseChange
        RemoveHandler proxy.ChangedUseSingleValueResponse, AddressOf conProxy_ChangedUseSingleValueResponse
        RemoveHandler proxy.ChangeUseSingleValueResponseCanceled, AddressOf proxy_ChangePropertyCanceled(Of ResponseFunctionProxy(Of ModelConstraint), Boolean)
        RemoveHandler proxy.PartialUsePerPeriodResponsesChange, AddressOf conProxy_PartialUsePeriodResponsesChange
        RemoveHandler proxy.ChangedUsePerPeriodResponses, AddressOf conProxy_ChangedUsePeriodResponses
        RemoveHandler proxy.ChangeUsePerPeriodResponsesCanceled, AddressOf proxy_ChangePropertyCanceled(Of ResponseFunctionProxy(Of ModelConstraint), Boolean)
        RemoveHandler proxy.PartialUseCumulativeResponsesChange, AddressOf conProxy_PartialUseCumulativeResponsesChange
        RemoveHandler proxy.ChangedUseCumulativeResponses, AddressOf conProxy_ChangedUseCumulativeResponses
        RemoveHandler proxy.ChangeUseCumulativeResponsesCanceled, AddressOf proxy_ChangePropertyCanceled(Of ResponseFunctionProxy(Of ModelConstraint), Boolean)
    End Sub

    '''<summary>Handles partial changes to the proxy's entity.</summary>
    '''<param name="sender">The conProxy firing the event.</param>
    '''<param name="undos">The IUndoPack holding the undos.</param>
    '''<param name="args">The EventArgs holding the cancel reasons.</param>
    Protected Overridable Sub conProxy_PartialIsSelectedChange(ByVal sender As ResponseFunctionProxy(Of ModelConstraint), ByVal undos As Common.Undoing.IUndoPack, ByVal args As Common.Events.ModifyValueCanceledEventArgs(Of Boolean))
        ' The property name string must match the proxy property that raised the event.
        OnProxyPartialPropertyChange(sender, undos, args, "IsSelected")
    End Sub

    '''<summary>Handles changes to the proxy's entity.</summary>
    '''<param name="sender">The conProxy firing the event.</param>
    '''<param name="args">The EventArgs holding the change.</param>
    Protected Overridable Sub conProxy_ChangedIsSelected(ByVal sender As ResponseFunctionProxy(Of ModelConstraint), ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of Boolean))
        OnProxyPropertyChange(sender, args, "IsSelected")
    End Sub

    '''<summary>Handles partial changes to the proxy's entity.</summary>
    '''<param name="sender">The conProxy firing the event.</param>
    '''<param name="undos">The IUndoPack holding the undos.</param>
    '''<param name="args">The EventArgs holding the cancel reasons.</param>
    Protected Overridable Sub conProxy_PartialEvaluationModeChange(ByVal sender As ResponseFunctionProxy(Of ModelConstraint), ByVal undos As Common.Undoing.IUndoPack, ByVal args As Common.Events.ModifyValueCanceledEventArgs(Of ResponseFunctionProxy(Of ModelConstraint).EvaluationModeEnum))
        OnProxyPartialPropertyChange(sender, undos, args, "EvaluationMode")
    End Sub

    '''<summary>Handles changes to the proxy's entity.</summary>
    '''<param name="sender">The conProxy firing the event.</param>
    '''<param name="args">The EventArgs holding the change.</param>
    Protected Overridable Sub conProxy_ChangedEvaluationMode(ByVal sender As ResponseFunctionProxy(Of ModelConstraint), ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of ResponseFunctionProxy(Of ModelConstraint).EvaluationModeEnum))
        OnProxyPropertyChange(sender, args, "EvaluationMode")
    End Sub

    '''<summary>Handles partial changes to the proxy's entity.</summary>
    '''<param name="sender">The conProxy firing the event.</param>
    '''<param name="undos">The IUndoPack holding the undos.</param>
    '''<param name="args">The EventArgs holding the cancel reasons.</param>
    Protected Overridable Sub conProxy_PartialImprovementTypeChange(ByVal sender As ResponseFunctionProxy(Of ModelConstraint), ByVal undos As Common.Undoing.IUndoPack, ByVal args As Common.Events.ModifyValueCanceledEventArgs(Of ResponseFunctionProxy(Of ModelConstraint).ImprovementTypeEnum))
        OnProxyPartialPropertyChange(sender, undos, args, "ImprovementType")
    End Sub

    '''<summary>Handles changes to the proxy's entity.</summary>
    '''<param name="sender">The conProxy firing the event.</param>
    '''<param name="args">The EventArgs holding the change.</param>
    Protected Overridable Sub conProxy_ChangedImprovementType(ByVal sender As ResponseFunctionProxy(Of ModelConstraint), ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of ResponseFunctionProxy(Of ModelConstraint).ImprovementTypeEnum))
        OnProxyPropertyChange(sender, args, "ImprovementType")
    End Sub

    '''<summary>Handles partial changes to the proxy's entity.</summary>
    '''<param name="sender">The conProxy firing the event.</param>
    '''<param name="undos">The IUndoPack holding the undos.</param>
    '''<param name="args">The EventArgs holding the cancel reasons.</param>
    Protected Overridable Sub conProxy_PartialUseSingleValueResponseChange(ByVal sender As ResponseFunctionProxy(Of ModelConstraint), ByVal undos As Common.Undoing.IUndoPack, ByVal args As Common.Events.ModifyValueCanceledEventArgs(Of Boolean))
        OnProxyPartialPropertyChange(sender, undos, args, "UseSingleValueResponse")
    End Sub

    '''<summary>Handles changes to the proxy's entity.</summary>
    '''<param name="sender">The conProxy firing the event.</param>
    '''<param name="args">The EventArgs holding the change.</param>
    Protected Overridable Sub conProxy_ChangedUseSingleValueResponse(ByVal sender As ResponseFunctionProxy(Of ModelConstraint), ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of Boolean))
        OnProxyPropertyChange(sender, args, "UseSingleValueResponse")
    End Sub

    '''<summary>Handles partial changes to the proxy's entity.</summary>
    '''<param name="sender">The conProxy firing the event.</param>
    '''<param name="undos">The IUndoPack holding the undos.</param>
    '''<param name="args">The EventArgs holding the cancel reasons.</param>
    Protected Overridable Sub conProxy_PartialUsePeriodResponsesChange(ByVal sender As ResponseFunctionProxy(Of ModelConstraint), ByVal undos As Common.Undoing.IUndoPack, ByVal args As Common.Events.ModifyValueCanceledEventArgs(Of Boolean))
        OnProxyPartialPropertyChange(sender, undos, args, "UsePeriodResponses")
    End Sub

    '''<summary>Handles changes to the proxy's entity.</summary>
    '''<param name="sender">The conProxy firing the event.</param>
    '''<param name="args">The EventArgs holding the change.</param>
    Protected Overridable Sub conProxy_ChangedUsePeriodResponses(ByVal sender As ResponseFunctionProxy(Of ModelConstraint), ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of Boolean))
        OnProxyPropertyChange(sender, args, "UsePeriodResponses")
    End Sub

    '''<summary>Handles partial changes to the proxy's entity.</summary>
    '''<param name="sender">The conProxy firing the event.</param>
    '''<param name="undos">The IUndoPack holding the undos.</param>
    '''<param name="args">The EventArgs holding the cancel reasons.</param>
    Protected Overridable Sub conProxy_PartialUseCumulativeResponsesChange(ByVal sender As ResponseFunctionProxy(Of ModelConstraint), ByVal undos As Common.Undoing.IUndoPack, ByVal args As Common.Events.ModifyValueCanceledEventArgs(Of Boolean))
        OnProxyPartialPropertyChange(sender, undos, args, "UseCumulativeResponses")
    End Sub

    '''<summary>Handles changes to the proxy's entity.</summary>
    '''<param name="sender">The conProxy firing the event.</param>
    '''<param name="args">The EventArgs holding the change.</param>
    Protected Overridable Sub conProxy_ChangedUseCumulativeResponses(ByVal sender As ResponseFunctionProxy(Of ModelConstraint), ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of Boolean))
        OnProxyPropertyChange(sender, args, "UseCumulativeResponses")
    End Sub

    Protected Overridable Sub userDefConProxy_PartialEvaluationModeChange(ByVal sender As ResponseFunctionProxy(Of ModelConstraint), ByVal undos As Common.Undoing.IUndoPack, ByVal args As Common.Events.ModifyValueCanceledEventArgs(Of ResponseFunctionProxy(Of ModelConstraint).EvaluationModeEnum))
        'Display cancellation reasons
        DisplayCancellationReasons(args, True)

        'reload our own proxies
        If (Me(USR_DEF_TAG).Contains("EvaluationMode")) Then
            NeedsProxyReload(USR_DEF_TAG) = True
        End If

        'push on undos
        myUndoStack.Push(undos)
    End Sub

    '''<summary>Handles cancellation of changes to the proxy's entity.</summary>
    '''<param name="sender">The conProxy firing the event.</param>
    '''<param name="args">The EventArgs holding the cancel reasons.</param>
    Protected Overridable Sub userDefConProxy_ChangeEvaluationModeCanceled(ByVal sender As ResponseFunctionProxy(Of ModelConstraint), ByVal args As Common.Events.ModifyValueCanceledEventArgs(Of Boolean))
        'display cancellation reasons
        MyBase.DisplayCancellationReasons(args, frmBase.MMPropChangeCanceled, True)
    End Sub

    Protected Overridable Sub userDefConProxy_ChangedEvaluationMode(ByVal sender As ResponseFunctionProxy(Of ModelConstraint), ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of Boolean))
        'reload our own proxies
        If (Me(USR_DEF_TAG).Contains("EvaluationMode")) Then
            NeedsProxyReload(USR_DEF_TAG) = True
        End If

        'push on undos
        myUndoStack.Push(args.UndoPack)
    End Sub

#End Region ' Constraint Proxy Handling

#End Region ' Proxy Properties

#Region " Error Checking "

    ''' <summary>
    ''' The base runs first. Row indicators are then rebuilt on top of its log.
    ''' </summary>
    Protected Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        'let the superclass do first
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        'update the column widths for grid models, since nothing else really changed since the last form revolution
        AutosizeFixedColumns(gridModels)

        Return UpdateRowErrorIndicators(errLog)
    End Function

    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        ' errLog may be Nothing when the default is used, so it is checked before the first
        ' Merge.
        ValidateLog(errLog)

        'update the models' error indicators
        errLog.Merge(UpdateRowErrors(Of Model)(gridModels, Function(mdl) MySOSDataTester.Test(mdl), True, False))

        'update the constraints' error indicators
        errLog.Merge(UpdateRowErrors(Of ModelConstraintProxy)(gridPreDefCons, Function(proxy) MySOSDataTester.Test(proxy), True, False))
        gridPreDefCons.AutoSizeCol(0)
        errLog.Merge(UpdateRowErrors(Of ModelConstraintProxy)(gridUserDefCons, Function(proxy) MySOSDataTester.Test(proxy), True, False))
        gridUserDefCons.AutoSizeCol(0)

        Return errLog
    End Function

    ''' <summary>
    ''' Keep this in step with UpdateRowErrorIndicators, which covers the same three grids.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        'Let the base do its picky thing
        MyBase.ClearErrorIndicators()

        'clear the models' error indicators
        ClearRowErrors(gridModels, True, False)

        'now clear out the constraint properties
        ClearRowErrors(gridPreDefCons, True, False)
        ClearRowErrors(gridUserDefCons, True, False)
    End Sub

#End Region ' Error Checking

#Region " Model Constraint Handlers/Accessors (Adding/Removing) "

    ''' <summary>
    ''' The Delete key takes the same path as the Delete button.
    ''' </summary>
    Private Sub gridUserDefCons_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridUserDefCons.KeyDown
        If (e.KeyCode = Keys.Delete) Then
            DeleteConstraints(gridUserDefCons, AddressOf GetUserDefCons)
        End If
    End Sub

    Private Sub gridPreDefCons_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridPreDefCons.KeyDown
        If (e.KeyCode = Keys.Delete) Then
            DeleteConstraints(gridPreDefCons, AddressOf GetPreDefCons)
        End If
    End Sub

    Private Sub btnDelUserDefCon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelUserDefCons.Click
        DeleteUserDefinedConstraints()
    End Sub

    Private Sub btnDelPreDefCon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelPreDefCons.Click
        DeletePreDefinedConstraints()
    End Sub

    '''<summary>Adds the specified number of user defined constraints to the selected models.</summary>
    Private Sub btnAddUserDefCon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddUserDefCon.Click
        'disable the form
        SetEnabled(False)

        'grab the constraints to determine unique names
        Dim newConstraints As New StringIDKeyedCollection(Of ModelConstraint)()

        ' The existing user-defined constraints of all checked models are gathered with one
        ' entry per StringID. Generated names then avoid any name already used in any of those
        ' models.
        Dim checkedModels As IReadOnlyCollection(Of Model) = GetCheckedModels("Selection")
        Dim modelRows As RowCollection = gridModels.Rows
        For Each mdl In checkedModels
            For Each con In mdl.UserDefinedConstraints
                If (Not newConstraints.ContainsKey(con.StringID)) Then
                    newConstraints.Add(con)
                End If
            Next
        Next
        ' One progress step is made per model per new constraint. Example: 3 checked models
        ' and a count of 5 give 15 steps.
        Dim totalCount As Integer = checkedModels.Count * _numUserDefCon2Add
        ResetGeneralProgressBar(totalCount, 0, 0, True, 1000, "Adding")

        'do the undo pack baby!
        modelRows = gridModels.Rows
        ' A single pack covers every constraint added in this click, so one undo removes them
        ' all.
        Dim myPack As New UndoPack("Add " & MakePluralPhrase("Constraint", _numUserDefCon2Add, False, True) &
                                   " to " & MakePluralPhrase("selected Model", checkedModels.Count, False, True) & ".",
                                   ICompoundUndoable.BehaviorType.Sequential)

        'run through the user defined constraints to try to add
        Dim baseName As String = "Constraint"
        For j As Integer = 1 To _numUserDefCon2Add
            'get a decent name for this type and the model
            Dim uniqueName As String = GenerateTempName(Of ModelConstraint)(baseName, 1, newConstraints, False, False)

            'update status
            sslStatus.Text = "Adding """ & uniqueName & """"
            System.Windows.Forms.Application.DoEvents()

            'create a new constraint on all checked models
            For Each mdl In checkedModels
                'create a new constraint
                mdl.UserDefinedConstraints.Add(New ModelConstraint(mdl, uniqueName, "",
                                                                   ImprovementType.MAXIMIZE, True,
                                                                   True, False,
                                                                   ResponseFunction.EvaluationModeEnum.Internal), myPack)

                'update the progress bar
                sspbProgress.Value += 1
            Next
            ' The next round starts from the name just generated rather than from
            ' "Constraint".
            baseName = uniqueName
        Next

        'push the undo
        myUndoStack.Push(myPack)

        'reset the progress bar
        ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        ' The form is re-enabled before focus moves, because a disabled form cannot take
        ' focus.
        SetEnabled(True)

        'refocus the grid (just because)
        gridUserDefCons.Focus()

        'reload proxies if appropriate
        NeedsProxyReload(USR_DEF_TAG) = True
    End Sub

    ''' <summary>
    ''' The sender is both a ToolStripMenuItem and the StringID item. Its Text is the name that
    ''' is matched against existing constraints.
    ''' </summary>
    Private Sub conProtoMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim proto As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
        Dim item As StringIDToolStripMenuItem(Of Model.ConstraintPrototype) = DirectCast(sender, StringIDToolStripMenuItem(Of Model.ConstraintPrototype))
        Dim selection As IReadOnlyCollection(Of Model) = GetCheckedModels("Selection")
        Dim sharedEntityPack As UndoPack = New UndoPack(ICompoundUndoable.BehaviorType.Sequential)

        Dim addedCount As Integer = 0
        For Each mdl As Model In selection
            Dim found As Boolean = False
            For Each con As ModelConstraint In mdl.PreDefinedConstraints
                If (con.StringID = proto.Text) Then
                    found = True
                    Exit For
                End If
            Next
            ' A model that already has a pre-defined constraint with this name is skipped, so
            ' a model never receives a second constraint of that name.
            If (Not found) Then
                mdl.PreDefinedConstraints.Add(item.Item.CreateImpl(mdl), sharedEntityPack)
                addedCount += 1
            End If
        Next

        'push the pack if necessary
        If (addedCount > 0) Then
            sharedEntityPack.Description = "Add " & MakePluralPhrase("Constraint", addedCount, False, True) & " to " & MakePluralPhrase("selected Model", addedCount, False, True) & "."
            myUndoStack.Push(sharedEntityPack)
        End If
    End Sub

    ''' <summary>
    ''' An item is enabled when at least one checked model lacks that name. With no checked
    ''' models, every item is disabled. Matching uses item.Text, the same as the click handler,
    ''' and the two must agree.
    ''' </summary>
    Private Sub cmAddBtnItems_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmAddBtnItems.Opening
        'reset the state of the items
        Dim selection As IReadOnlyCollection(Of Model) = GetCheckedModels("Selection")
        For Each item As ToolStripMenuItem In cmAddBtnItems.Items
            Dim itemText As String = item.Text

            'look for a constraint that has the name
            Dim add As Boolean = False
            For Each mdl In selection
                Dim found As Boolean = False
                For Each con As ModelConstraint In mdl.PreDefinedConstraints
                    If (con.StringID = itemText) Then
                        found = True
                        Exit For
                    End If
                Next

                'check that we haven't found the constraint for all the models
                If (Not found) Then
                    'some model lacks the constraint, so it can be added
                    add = True
                    Exit For
                End If
            Next
            item.Enabled = add
        Next
    End Sub

    Private Sub btnAddNewPreDef_MouseUp(sender As Object, e As MouseEventArgs) Handles btnAddNewPreDef.MouseUp
        ' Only a left-button release opens the menu, placed directly below the button.
        If (e.Button = System.Windows.Forms.MouseButtons.Left) Then
            cmAddBtnItems.Show(btnAddNewPreDef, 0, btnAddNewPreDef.Height)
        End If
    End Sub

#Region " Get Constraint Collection Methods "

    '''<summary>
    ''' Deletes the currently selected user defined constraints from the
    ''' checked models' user defined constraints collection.
    '''</summary>
    Private Sub DeleteUserDefinedConstraints()
        DeleteConstraints(gridUserDefCons, AddressOf GetUserDefCons)
    End Sub

    '''<summary>
    ''' Deletes the currently selected predefined constraints from the
    ''' checked models' pre-defined constraints collection.
    '''</summary>
    Private Sub DeletePreDefinedConstraints()
        DeleteConstraints(gridPreDefCons, AddressOf GetPreDefCons)
    End Sub

    '''<summary>Gets the pre-defined constraints for the given model.</summary>
    Private Function GetPreDefCons(ByVal m As Model) As IKeyedCollectionWithUndo(Of Guid, ModelConstraint)
        Return m.PreDefinedConstraints
    End Function

    '''<summary>Gets the user defined constraints for the given model.</summary>
    Private Function GetUserDefCons(ByVal m As Model) As IKeyedCollectionWithUndo(Of Guid, ModelConstraint)
        Return m.UserDefinedConstraints
    End Function

    '''<summary>
    ''' Removes the selected Constraints from the
    ''' corresponding selected models.
    '''</summary>
    Private Sub DeleteConstraints(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid,
                                  ByVal conExtract As UnaryFunction(Of IKeyedCollectionWithUndo(Of Guid, ModelConstraint), Model))
        ' conExtract selects which collection of each model the selected rows are removed
        ' from.
        DeleteEntities(Of ModelConstraint, ModelConstraintProxy)(grid, conExtract,
                                                                 "Constraint")
    End Sub

#End Region ' Get Constraint Collection Methods

#Region " Add Constraint Count Handlers "

    ''' <summary>
    ''' Enter runs validation by hand and adds constraints only when the count is accepted.
    ''' Setting Handled keeps the Enter key from reaching the text box.
    ''' </summary>
    Private Sub txtNumUserCon2Add_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtNumUserCon2Add.KeyPress
        If (e.KeyChar = Microsoft.VisualBasic.vbCr) Then
            Dim cea As New CancelEventArgs()
            txtNumUserCon2Add_Validating(sender, cea)
            If (Not cea.Cancel) Then
                ' The key event args are passed as e, and the click handler does not use e.
                btnAddUserDefCon_Click(sender, e)
            End If
            e.Handled = True
        ElseIf (e.KeyChar = ChrW(Keys.Escape)) Then
            txtNumUserCon2Add.Text = _numUserDefCon2Add.ToString()
        End If
    End Sub

    Private Sub txtNumUserCon2Add_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles txtNumUserCon2Add.Validating
        txt_Validating(CType(sender, TextBox), e, _numUserDefCon2Add)
    End Sub

    ''' <summary>
    ''' Accepts whole numbers from 1 to 500 inclusive. toUpdate is written only on success.
    ''' Examples: "500" is accepted, while "0", "501", "abc" and out-of-range text such as
    ''' "99999999999" are rejected. Cancelling keeps focus in the box.
    ''' </summary>
    Private Sub txt_Validating(ByVal sender As TextBox,
                               ByVal e As CancelEventArgs, ByRef toUpdate As Integer)
        'if the text isn't a number or if it isn't within bounds,
        'Then give the box the focus again, and cancel further validation
        Dim newInt As Integer = 0
        Dim valid As Boolean = Integer.TryParse(sender.Text, newInt)
        e.Cancel = Not valid OrElse newInt < 1 OrElse newInt > 500
        If (Not e.Cancel) Then
            toUpdate = newInt
        Else
            DisplayAddCountFieldErrorReasons(newInt, valid, 500, frmBase.MMPropChangeCanceled)
        End If
    End Sub

#End Region ' Add Constraint Count Handlers

#End Region ' Model Constraint Handlers/Accessors (Adding/Removing)

#Region " Sorting Handlers "

    ''' <summary>
    ''' These fields carry state from a BeforeSort to its AfterSort and are shared by both
    ''' grids. Each grid's sort must finish before the other grid starts one.
    ''' </summary>
    Private _selCons As IReadOnlyCollection(Of ModelConstraintProxy)
    Private _sortUndo As UndoableSort(Of ModelConstraintProxy)

    Private Sub gridPreDefCons_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridPreDefCons.BeforeSort
        Dim src As ISortable(Of ModelConstraintProxy) = TryCast(gridPreDefCons.DataSource, ISortable(Of ModelConstraintProxy))
        If (src Is Nothing) Then Return

        _selCons = GetSelectedPreDefConstraints()
        ' The selection is captured before the grid reorders the rows. The undo description
        ' names the column caption and the sort order.
        _sortUndo = New UndoableConstraintSort(Me, src, _selCons, "Sort constraints list by """ & gridPreDefCons.Cols(e.Col).Caption & """ (" & e.Order.ToString() & ")")
    End Sub

    Private Sub gridPreDefCons_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridPreDefCons.AfterSort
        Dim src As ISortable(Of ModelConstraintProxy) = TryCast(gridPreDefCons.DataSource, ISortable(Of ModelConstraintProxy))
        If (src Is Nothing) Then Return

        ' The comparer is read after the sort so that redo can reapply the same ordering.
        _sortUndo.NewComparer = src.Comparer
        UndoStack.Push(_sortUndo)

        ' The selection taken in BeforeSort is restored here, then released so the proxies are
        ' not kept alive by this form.
        ApplyConstraintSelection(_selCons)
        _selCons = Nothing
    End Sub

    Private Sub gridUserDefCons_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridUserDefCons.BeforeSort
        Dim src As ISortable(Of ModelConstraintProxy) = TryCast(gridUserDefCons.DataSource, ISortable(Of ModelConstraintProxy))
        If (src Is Nothing) Then Return

        _selCons = GetSelectedUserDefConstraints()
        _sortUndo = New UndoableConstraintSort(Me, src, _selCons, "Sort constraints list by """ & gridUserDefCons.Cols(e.Col).Caption & """ (" & e.Order.ToString() & ")")
    End Sub

    Private Sub gridUserDefCons_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridUserDefCons.AfterSort
        Dim src As ISortable(Of ModelConstraintProxy) = TryCast(gridUserDefCons.DataSource, ISortable(Of ModelConstraintProxy))
        If (src Is Nothing) Then Return

        _sortUndo.NewComparer = src.Comparer
        UndoStack.Push(_sortUndo)

        ApplyConstraintSelection(_selCons)
        _selCons = Nothing
    End Sub

    ''' <summary>
    ''' Runs over both grids, so any row in either grid whose proxy is not in selCons ends up
    ''' unselected. Proxies are matched by unique identity because a sort moves them to new row
    ''' positions.
    ''' </summary>
    Private Sub ApplyConstraintSelection(ByVal selCons As IReadOnlyCollection(Of ModelConstraintProxy))
        If (selCons Is Nothing) Then Return

        Dim idComp As UniquelyIdentifiedComparer(Of ModelConstraintProxy) = UniquelyIdentifiedComparer(Of ModelConstraintProxy).INSTANCE
        With gridPreDefCons.Rows
            ' The loop starts at Fixed so the header rows are never selected or deselected.
            For i As Integer = .Fixed To .Count - 1
                Dim proxy As ModelConstraintProxy = GetBoundRowItem(Of ModelConstraintProxy)(gridPreDefCons, i)
                .Item(i).Selected = selCons.Contains(proxy, idComp)
            Next
        End With
        With gridUserDefCons.Rows
            For i As Integer = .Fixed To .Count - 1
                Dim proxy As ModelConstraintProxy = GetBoundRowItem(Of ModelConstraintProxy)(gridUserDefCons, i)
                .Item(i).Selected = selCons.Contains(proxy, idComp)
            Next
        End With
    End Sub

    Private Function GetSelectedPreDefConstraints() As IReadOnlyCollection(Of ModelConstraintProxy)
        Return GetSelectedBoundRowItems(Of ModelConstraintProxy)(gridPreDefCons, Nothing, False)
    End Function

    Private Function GetSelectedUserDefConstraints() As IReadOnlyCollection(Of ModelConstraintProxy)
        Return GetSelectedBoundRowItems(Of ModelConstraintProxy)(gridUserDefCons, Nothing, False)
    End Function

#Region " Class UndoableConstraintSort "

    Private Class UndoableConstraintSort
        Inherits Common.Undoing.UndoableSort(Of ModelConstraintProxy)

        ''' <summary>
        ''' The field is declared WithEvents so that assigning the owner hooks FormClosed
        ''' through the Handles clause below.
        ''' </summary>
        Private WithEvents _owner As frmEditSOSModelConstraints

        '''<inheritdoc/>
        Public Overrides Function Undo() As Boolean
            'do undo call
            Dim result As Boolean = MyBase.Undo()

            'apply selection
            If (result) Then
                ApplySelection()
            End If

            'return
            Return result
        End Function

        '''<inheritdoc/>
        Public Overrides Function Redo() As Boolean
            'do redo call
            Dim result As Boolean = MyBase.Redo()

            'apply selection
            If (result) Then
                ApplySelection()
            End If

            'return
            Return result
        End Function

        Private Sub ApplySelection()
            ' Once the owner form has closed, undo and redo still reorder the source but no
            ' selection is applied.
            If (_owner Is Nothing) Then Return
            _owner.ApplyConstraintSelection(_selCons)
        End Sub

        Private _selCons As IReadOnlyCollection(Of ModelConstraintProxy)
        Private Sub owner_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles _owner.FormClosed
            'release owner
            _owner = Nothing
            ' Both references are dropped on close so the undo stack does not keep the form or
            ' its proxies alive.
            _selCons = Nothing
        End Sub

        '''<summary>CONSTRUCTOR</summary>
        Public Sub New(ByVal owner As frmEditSOSModelConstraints,
                       ByVal src As ISortable(Of ModelConstraintProxy),
                       ByVal selCons As IReadOnlyCollection(Of ModelConstraintProxy),
                       Optional ByVal desc As String = "")
            ' The base receives the source and description before the selection and owner are
            ' stored.
            MyBase.New(src, desc)
            _selCons = selCons
            _owner = owner
        End Sub

    End Class

#End Region ' Class UndoableConstraintSort

#End Region ' Sorting Handlers

    Private Class MySOSDataTester
        Inherits SOSDataTester

        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry, ByVal mgr As WizardTreeManager) As Log
            ' entry and mgr are not used. The whole SystemOfSystems is tested.
            Return Test(Me.SystemOfSystems)
        End Function

        Public Overloads Shared Function Test(ByVal sos As SystemOfSystems) As Log
            'recursively add the test logs of the models to the return value
            Dim testLog As New Log()
            ' Each model's log is merged into one log for the system.
            For Each mdl As Model In sos.Models
                testLog.Merge(Test(mdl))
            Next
            Return testLog
        End Function

        Public Overloads Shared Function Test(ByVal m As Model) As Log
            'create a new log
            Dim testLog As New Log()

            Return testLog
        End Function

        Public Overloads Shared Function Test(ByVal conProxy As ModelConstraintProxy) As Log
            'tests whether the conProxy is ready for use
            Return conProxy.VerifyUsability(Nothing)
        End Function

        '''<inheritdoc/>
        Public Sub New(ByVal sos As SystemOfSystems)
            MyBase.New(sos)
        End Sub

    End Class

#Region " Constructors "

    '''<summary>Exists only to please the designer.</summary>
    Protected Sub New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    '''<inheritdoc/>
    Public Sub New(ByVal sos As SystemOfSystems, ByVal parent As System.Windows.Forms.Form, ByVal utils As TMOForm.Utilities)
        ' The base constructor runs before InitializeComponent, so the controls exist only
        ' after this constructor returns, and OnLoad depends on them.
        MyBase.New(sos, parent, utils)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region ' Constructors

End Class

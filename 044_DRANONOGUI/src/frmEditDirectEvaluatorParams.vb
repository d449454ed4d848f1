' A dialog for editing the string parameters that an Evaluator keeps for each direct evaluator
' class. Selection cascades: choosing an assembly in lbAssms fills lbEvalers with that assembly's
' evaluator types, and choosing a type fills myParamSrc with its parameter keys, which the grid is
' bound to. The grid reads values on demand through unbound-value events and writes edits back
' through the Evaluator's add and remove calls. The Evaluator's added and removed events then
' rebuild the key list, and its cancel events show the reasons to the user. Closing the form
' detaches handlers and data sources.
Imports Common.Collections
Imports System.IO
Imports Common.Util
Imports Common.Util.UtilFuncs
Imports C1Common.FlexGrid.UtilFuncs
Imports DRANONO.GUI.Controls.UtilFuncs
Imports Common.Databinding
Imports DRANONO.WellConst
Imports DRANONO
Imports Common

Public Class frmEditDirectEvaluatorParams
    Inherits DRANONO.GUI.TMOForm

    ''' <summary>
    ''' Fallback that GetEvaluators returns when the Evaluator has no classes for the selected
    ''' assembly. It is keyed by type name through GetTypeName and shared by every instance of the
    ''' form.
    ''' </summary>
    Private Shared EMPTY_EVALERS As New DelegateKeyedCollection(Of String, Type)( _
        New Common.Util.UtilFuncs.UnaryFunction(Of String, Type)( _
            Function(t As Type) GetTypeName(t)))

    Protected WithEvents myEvaluator As Evaluator
    Private ReadOnly _initAssm As String
    ''' <summary>
    ''' Holds only parameter keys for the grid, and values are fetched per cell from the Evaluator.
    ''' Its RemovedItem event forwards row deletions to the Evaluator.
    ''' </summary>
    Private WithEvents myParamSrc As New ObservableBindingList(Of String)(5, SortType.Default)

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        If Not Me.DesignMode Then
            DefaultInitializeGrid(gridParams, True, True)

            gridParams.DataSource = myParamSrc

            ' Returning here leaves both list boxes unbound, so no selection event fires and the
            ' evaluator list and the grid stay empty.
            If Me.myEvaluator.DirectAssemblies.Count = 0 Then Return

            Me.lbAssms.DataSource = Me.myEvaluator.DirectAssemblies
            Me.gbAssms.StringIdentified = Me.myEvaluator

            Dim i As Integer = 0
            If Not String.IsNullOrEmpty(Me._initAssm) Then
                ' IndexOf gives -1 for a name not in the list, and Max clamps that to 0, so an
                ' unknown initial assembly selects the first entry. Setting SelectedIndex raises
                ' lbAssms_SelectedIndexChanged, which cascades down to the grid.
                i = Math.Max(0, Me.myEvaluator.DirectAssemblies.IndexOf(Me._initAssm))
            End If

            Me.lbAssms.SelectedIndex = i
        End If
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        Me.myEvaluator = Nothing

        Me.gridParams.DataSource = GetType(String)

        ' myEvaluator is already Nothing at this point, so the selection handlers are removed
        ' before the data sources are cleared. Otherwise the selection changes caused by clearing
        ' could run reload code against the missing evaluator.
        RemoveHandler Me.lbAssms.SelectedIndexChanged, AddressOf Me.lbAssms_SelectedIndexChanged
        RemoveHandler Me.lbEvalers.SelectedIndexChanged, AddressOf Me.lbEvalers_SelectedIndexChanged

        Me.lbAssms.DataSource = Nothing
        Me.lbEvalers.DataSource = Nothing

        Me.gbAssms.StringIdentified = Nothing
    End Sub

    Private Sub lbAssms_SelectedIndexChanged( _
        ByVal sender As Object, ByVal e As System.EventArgs) Handles lbAssms.SelectedIndexChanged

        Me.ReloadEvaluatorList()
        ' GetFileName drops any directory part, so the caption shows only the assembly's file
        ' name.
        Me.gbEvalers.Text = "Evaluators of " & """" & Path.GetFileName(Me.GetAssembly()) & """"
    End Sub

    Private Sub ReloadEvaluatorList()
        'get the classes based on the selection
        Dim evalers As IReadOnlyKeyedCollection(Of String, Type) = Me.GetEvaluators()

        Me.lbEvalers.DataSource = evalers

        ' Selecting index 0 raises lbEvalers_SelectedIndexChanged, which loads that type's
        ' parameters into the grid.
        If Me.lbEvalers.Items.Count > 0 Then Me.lbEvalers.SelectedIndex = 0
    End Sub

    Private Sub lbEvalers_SelectedIndexChanged( _
        ByVal sender As Object, ByVal e As System.EventArgs) Handles lbEvalers.SelectedIndexChanged

        Me.ReloadParameterGrid()

        Dim evaler As System.Type = Me.GetEvaluator()
        Me.gbParams.Text = "Parameters of " & """" & If(evaler Is Nothing, String.Empty, evaler.Name) & """"
    End Sub

    Private Sub ReloadParameterGrid()


        'display the parameters of the evaluator
        Dim edparams As IReadOnlyDictionary(Of String, String) = Me.myEvaluator.DirectEvaluatorParameters(Me.GetEvaluator())

        RemoveHandler Me.myParamSrc.RemovedItem, AddressOf Me.myParamSrc_RemovedItem 'prevent binding mechanism from trying to remove the params when we clear the list
        Me.myParamSrc.Clear()
        AddHandler Me.myParamSrc.RemovedItem, AddressOf Me.myParamSrc_RemovedItem

        ' Only keys are copied, and each value is looked up later in gridParams_GetUnboundValue.
        For Each kvp As KeyValuePair(Of String, String) In edparams
            Me.myParamSrc.Add(kvp.Key)
        Next

    End Sub

    Private Function GetEvaluators() As IReadOnlyKeyedCollection(Of String, System.Type)
        Dim evalers As IReadOnlyKeyedCollection(Of String, System.Type) = Me.myEvaluator.DirectEvaluatorClasses(Me.GetAssembly)

        If evalers Is Nothing Then Return EMPTY_EVALERS
        Return evalers
    End Function

    Private Function GetAssembly() As String
        ' Expects an assembly to be selected, because a Nothing SelectedItem would throw here.
        Return Me.lbAssms.SelectedItem.ToString()
    End Function

    Private Function GetEvaluator() As System.Type
        Return TryCast(Me.lbEvalers.SelectedItem, System.Type)
    End Function

    Private Sub gridParams_GetUnboundValue( _
            ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridParams.GetUnboundValue

        Dim p_Key As String = GetBoundRowItem(Of String)(gridParams, e.Row)

        With Me.gridParams.Cols

            If e.Col = .Item("Key").Index Then
                e.Value = p_Key
            ElseIf e.Col = .Item("Value").Index Then
                ' Values are not cached, so each Value cell shows the Evaluator's current value.
                ' If no type is selected or the key is absent, the cell is left blank.
                Dim e_type As Type = Me.GetEvaluator
                If e_type Is Nothing Then Return
                Dim edparams As IReadOnlyDictionary(Of String, String) = Me.myEvaluator.DirectEvaluatorParameters(e_type)
                Dim value As String = String.Empty

                If Not edparams.TryGetValue(p_Key, value) Then Return
                e.Value = value

            End If

        End With
    End Sub

    Private Sub gridParams_SetUnboundValue( _
            ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridParams.SetUnboundValue

        Dim p_Key As String = GetBoundRowItem(Of String)(gridParams, e.Row)
        Dim e_type As Type = Me.GetEvaluator
        ' The old value is read before the switch so that a key rename can carry it over to the
        ' new key.
        Dim value As String = Me.myEvaluator.DirectEvaluatorParameters(e_type)(p_Key)
        Dim newValue As String = String.Empty
        If e.Value IsNot Nothing Then newValue = e.Value.ToString()

        With Me.gridParams.Cols

            If e.Col = .Item("Key").Index Then
                'removal then add
                Me.myEvaluator.RemoveDirectEvaluatorParameter(e_type, p_Key)
                Me.myEvaluator.AddDirectEvaluatorParameter(e_type, newValue, value)
            ElseIf e.Col = .Item("Value").Index Then
                Me.myEvaluator.AddDirectEvaluatorParameter(e_type, p_Key, newValue)
            End If

        End With
    End Sub

    Private Sub btnAddParam_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddParam.Click
        Dim edparams As IReadOnlyDictionary(Of String, String) = Me.myEvaluator.DirectEvaluatorParameters(Me.GetEvaluator())

        ' Probing starts at Count + 1 and steps up until a name is free. With keys "Param 1" and
        ' "Param 3", Count is 2, so "Param 3" is tried first, found taken, and "Param 4" is used.
        Dim nextIndex As Integer = edparams.Count + 1

        Do While (edparams.ContainsKey("Param " & nextIndex))
            nextIndex += 1
        Loop

        ' The grid is not updated here, because the Added event handler reloads it.
        Me.myEvaluator.AddDirectEvaluatorParameter(Me.GetEvaluator(), "Param " & nextIndex, String.Empty)

    End Sub

    Private Sub myEvaluator_AddRemoveDirectEvaluatorParameterCanceled(ByVal sender As Evaluator, ByVal args As Evaluator.ParameterChangeCanceledEventArgs) Handles myEvaluator.AddDirectEvaluatorParameterCanceled, myEvaluator.RemoveDirectEvaluatorParameterCanceled
        Me.DisplayCancellationReasons(args, True)
    End Sub

    Private Sub myEvaluator_AddedRemovedDirectEvaluatorParameter(ByVal sender As Evaluator, ByVal args As Evaluator.ParameterChangedEventArgs) Handles myEvaluator.AddedDirectEvaluatorParameter, myEvaluator.RemovedDirectEvaluatorParameter
        ' The grid is reloaded only when the changed type is the one currently shown, compared by
        ' reference with the selected Type.
        If args.Evaluator Is Me.GetEvaluator Then Me.ReloadParameterGrid()

        Me.entity_ChangedProp_ForAll(sender, args)
    End Sub

    Private Sub myParamSrc_RemovedItem(ByVal sender As Object, ByVal args As Events.ModifiedListEventArgs(Of String)) Handles myParamSrc.RemovedItem
        ' This runs when the grid binding deletes a row. ReloadParameterGrid unhooks it around
        ' Clear so that rebuilding the list does not delete every parameter.
        Me.myEvaluator.RemoveDirectEvaluatorParameter(Me.GetEvaluator(), args.Item)
    End Sub

    Private Shared Function GetTypeName(ByVal t As System.Type) As String
        Return t.Name
    End Function

    ''' <summary>
    ''' Leaves myEvaluator as Nothing, which OnLoad dereferences only outside design mode.
    ''' </summary>
    Protected Sub New()
        Me.InitializeComponent()
    End Sub

    Public Sub New(ByVal evaler As Evaluator, ByVal initialAssm As String, ByVal parent As System.Windows.Forms.Form, ByVal utils As Utilities)
        MyBase.New(parent, utils)
        Me.InitializeComponent()
        Me.myEvaluator = evaler
        Me._initAssm = initialAssm
    End Sub

    ''' <summary>
    ''' The empty initial assembly makes OnLoad select the first assembly.
    ''' </summary>
    Public Sub New(ByVal evaler As Evaluator, ByVal parent As System.Windows.Forms.Form, ByVal utils As Utilities)
        MyBase.New(parent, utils)
        Me.InitializeComponent()
        Me.myEvaluator = evaler
        Me._initAssm = String.Empty
    End Sub
End Class

Imports Common.Events
Imports Common.Collections
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports Common.Wizard.GUI

''' <summary>This defines an application form which uses a navigation
''' bar, and supports multi-level navigation with a breadcrumb at
''' the top of the form.  It gets its name from the idea that each
''' entry of the top level of the navigation bar represents a separate
''' "subform."  This form has the following child input form behaviors (subforms):<list type="bullet">
''' <listheader>
''' <description>Child Input Form Behavior</description></listheader>
''' <item><description>Child input forms may be closed in response to user actions,
''' and are not permitted to be closed as a part of constructing the input file.</description></item>
''' <item><description>Child input forms get the focus when selected by the user.</description></item>
''' <item><description>Only one input form may be open for any given entry of the
''' wizard grid at a time.  Children are reused when needed rather than constructing
''' a new child with the same entry and other parameters.</description></item>
''' </list>
''' Each input form is therefore presented as a separate input entity, much as an Excel spreadsheet.
''' It is still possible to construct non-modal dialogs as children of each child input
''' form, but the default child form is an MDI style child.</summary>
Partial Public Class frmNavSubforms
    Inherits frmMainNav

    ' Private Member Data

    ''' <summary>Whether or not to close child input forms when switching from one
    ''' wizard tree entry to another.</summary>
    Private _closeForms As Boolean = True

    '' Whether or not user navigations should cause the input page to
    '' be the active page.
    Private _showInputOnUserNav As Boolean = True

    ''' <summary>A mapping of wizard grid / wizard tree entry pairs to a form.</summary>
    Private ReadOnly _formMap As New Dictionary(Of WizardGrid, Dictionary(Of WizardTreeEntry, Form))(3)

    ''' <summary>The reverse mapping from input form to wizard grid / wizard tree
    ''' entry pair.</summary>
    Private ReadOnly _revFormMap As New Dictionary(Of Form, Pair(Of WizardGrid, WizardTreeEntry))(20)

    Public Sub New()
        ' This uses a fresh undo stack of its own.
        Me.New(New UndoStack())
    End Sub

    Public Sub New(uStack As UndoStack)
        MyBase.New(uStack)

        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()
    End Sub

#Region " Public Properties "

    <System.ComponentModel.Bindable(True)>
    <System.ComponentModel.Category("Behavior")>
    <System.ComponentModel.Description("Whether or not to close open navigator forms when changing from one subform to another.")>
    Public Property CloseFormsOnChange() As Boolean
        Get
            Return Me._closeForms
        End Get
        Set
            Me._closeForms = Value
        End Set
    End Property

    <System.ComponentModel.Bindable(True)>
    <System.ComponentModel.Category("Behavior")>
    <System.ComponentModel.Description("Whether or not to change focus to the input panel when a navigation operation is user initiated.")>
    Public Property ShowInputOnUserNavigate() As Boolean
        Get
            Return Me._showInputOnUserNav
        End Get
        Set
            Me._showInputOnUserNav = Value
        End Set
    End Property

    ''' <summary>Indicates that this form, or one of its child input forms,
    ''' needs to be checked for validity, or is in need of other input
    ''' verification.</summary>
    Public Overrides Property NeedsErrorCheck() As Boolean
        Get
            Return MyBase.NeedsErrorCheck
        End Get
        Set
            MyBase.NeedsErrorCheck = Value

            ' Only True is pushed to the children. Setting False clears this form alone, and each
            ' child then reports back when its own errors are cleared.
            If Value = True Then
                '' In the event that the current form is needing a new
                '' error check, set the child forms as well, who will in
                '' turn call the appropriate method in this form upon
                '' becoming un-errored.
                For Each frm In Me._revFormMap.Keys
                    Dim frmB As frmBase = TryCast(frm, frmBase)
                    If frmB IsNot Nothing Then frmB.NeedsErrorCheck = True
                Next frm
            End If
        End Set
    End Property

#End Region

#Region " Input Event Handling "

    ''' <summary>Retrieves the wizard grid indexer of this object.</summary>
    Protected Default ReadOnly Property WizardInfo(ofForm As Form) As Pair(Of WizardGrid, WizardTreeEntry)
        Get
            Dim pair As New Pair(Of WizardGrid, WizardTreeEntry)
            ' This returns Nothing for a form not opened through ShowForm, or one already closed.
            If Not Me._revFormMap.TryGetValue(ofForm, pair) _
                    Then Return Nothing
            Return pair
        End Get
    End Property

    ''' <inheritdoc/>
    Protected Overrides Sub OnChangedInputWizardEntry(wizGrid As WizardGrid, e As ModifiedValueEventArgs(Of WizardTreeEntry))
        MyBase.OnChangedInputWizardEntry(wizGrid, e)
        If Me._closeForms Then
            Dim oldForm As Form = Me.GetOpenFormOf(wizGrid, e.OldValue)

            '' This might have caused the current entry to change, and
            '' that wouldn't get propagated through until closing happens,
            '' so it's better to close the form here.
            If oldForm IsNot Nothing Then oldForm.Close()
        End If
    End Sub

    ''' <inheritdoc/>
    Protected Overrides Sub OnLogEntryDoubleClicked(entry As LogEntry)
        MyBase.OnLogEntryDoubleClicked(entry)
        Dim uData As LogEntryUserData = TryCast(entry.UserData, LogEntryUserData)
        If uData Is Nothing Then Exit Sub
        Dim pData As NavFormPathData = TryCast(uData.Tag, NavFormPathData)

        If pData IsNot Nothing Then
            Dim wizEnt As WizardTreeEntry = pData.WizardEntry
            If wizEnt IsNot Nothing Then
                Dim wizGrid As WizardGrid = Me.FindWizGrid(wizEnt)
                If wizGrid Is Nothing Then Exit Sub
                ' Making the entry current comes before the lookup. Navigation to the sub-page
                ' happens only when a frmSubForm is open for the entry by then.
                wizGrid.CurrentEntry = wizEnt

                '' At this point, we want to retrieve the associated child
                '' input form for this grid/entry and tell it to navigate
                '' to the appropriate sub-page.
                Dim frm As frmSubForm = TryCast(Me.GetOpenFormOf(wizGrid, wizEnt), frmSubForm)
                If frm IsNot Nothing Then
                    frm.NavigateTo(pData.PathData)

                    '' Bring input page to the front, if instructed to.
                    If ShowInputOnUserNavigate Then Me.nbMain.SelectedButton = Me.nbpInput.Button
                End If
            End If
        End If
    End Sub

#End Region

#Region " Form Creating / Retrieval "

    Protected Overridable Sub OnSubformClosed(frm As Form, e As FormClosedEventArgs)
        '' No need to run the other events, you know?
        RemoveHandler frm.FormClosed, AddressOf Me.form_FormClosed
        RemoveHandler frm.Activated, AddressOf Me.form_Activated

        '' Make certain it is removed from the reverse map.
        Dim pair As New Pair(Of WizardGrid, WizardTreeEntry)
        If Me._revFormMap.TryGetValue(frm, pair) Then Me._revFormMap.Remove(frm)

        '' It's a valid pair now...
        If pair.First IsNot Nothing Then
            Dim wizGrid As WizardGrid = pair.First
            Dim wizEnt As WizardTreeEntry = pair.Second

            '' Find the forward map of forms to entries, knowing
            '' that it can be null.
            Dim frmMap As Dictionary(Of WizardTreeEntry, Form) = Nothing
            If Me._formMap.TryGetValue(wizGrid, frmMap) _
                Then frmMap.Remove(wizEnt)

            ''If the current entry is this entry, then we need to
            ''attempt to figure out the best navigation location
            ''to display.  To do this, we first look at the
            ''active MDI child, and set the location to the wizard grid
            ''location, Failing this work, we find the location of the
            ''nearest child if one exists.
            If wizEnt Is wizGrid.CurrentEntry Then
                If frmMap Is Nothing OrElse frmMap.Count = 0 Then
                    wizGrid.CurrentEntry = Nothing
                Else
                    Dim mdi As Form = Me.ActiveMdiChild
                    If mdi IsNot Nothing Then
                        Dim newPair As New Pair(Of WizardGrid, WizardTreeEntry)
                        ' The active MDI child takes priority over the neighbor search, but only
                        ' if it is one of this window's mapped input forms.
                        If Me._revFormMap.TryGetValue(mdi, newPair) Then
                            newPair.First.CurrentEntry = newPair.Second
                            Exit Sub
                        End If
                    End If

                    If wizEnt Is Nothing Then
                        wizGrid.CurrentEntry = Nothing
                        Exit Sub
                    End If

                    ''This will slowly look for entries that have a form
                    ''open for them until it finds one, or runs out the
                    ''ends of the grid.
                    Dim begEnt As WizardTreeEntry = wizGrid.PeekBack(wizEnt)
                    Dim endEnt As WizardTreeEntry = wizGrid.PeekAhead(wizEnt)

                    ' The search steps outward one entry back and then one entry ahead on each
                    ' pass, so the nearest entry with an open form wins, and on a tie the earlier
                    ' one wins. With entries A B C D E, closing C while A and E have forms checks
                    ' B, then D, then A, and selects A. It stops when both directions run off the
                    ' ends of the grid, leaving CurrentEntry unchanged.
                    While begEnt IsNot Nothing OrElse endEnt IsNot Nothing
                        '' Since we're going away from the current
                        '' reference, this will eventually set the
                        '' current entry to something that has a
                        '' child associated already, if one exists.
                        If begEnt IsNot Nothing Then
                            If frmMap.ContainsKey(begEnt) Then
                                wizGrid.CurrentEntry = begEnt
                                Exit While
                            End If
                            begEnt = wizGrid.PeekBack(begEnt)
                        End If

                        If endEnt IsNot Nothing Then
                            If frmMap.ContainsKey(endEnt) Then
                                wizGrid.CurrentEntry = endEnt
                                Exit While
                            End If
                            endEnt = wizGrid.PeekAhead(endEnt)
                        End If
                    End While
                End If
            End If
        End If
    End Sub

    Protected Overridable Function ShowForm(wizGrid As WizardGrid, wizEnt As WizardTreeEntry,
            ParamArray args As Object()) As Form
        ' Overloads without a state open the form maximized. Overloads without a name use the
        ' entry's Content as the type name.
        Return Me.ShowForm(Of Form)(wizGrid, wizEnt, FormWindowState.Maximized, args)
    End Function

    Protected Overridable Function ShowForm(Of FormT As Form)(wizGrid As WizardGrid, wizEnt As WizardTreeEntry,
            ParamArray args As Object()) As FormT
        Return Me.ShowForm(Of FormT)(wizGrid, wizEnt, FormWindowState.Maximized, args)
    End Function

    Protected Overridable Function ShowForm(wizGrid As WizardGrid, wizEnt As WizardTreeEntry,
            state As FormWindowState, ParamArray args As Object()) As Form
        Return Me.ShowForm(Of Form)(wizEnt.Content, wizGrid, wizEnt, state, args)
    End Function

    Protected Overridable Function ShowForm(Of FormT As Form)(wizGrid As WizardGrid, wizEnt As WizardTreeEntry,
            state As FormWindowState, ParamArray args As Object()) As FormT
        Return Me.ShowForm(Of FormT)(wizEnt.Content, wizGrid, wizEnt, state, args)
    End Function

    Protected Overridable Function ShowForm(frmName As String, wizGrid As WizardGrid, wizEnt As WizardTreeEntry,
            ParamArray args As Object()) As Form
        Return Me.ShowForm(Of Form)(frmName, wizGrid, wizEnt, FormWindowState.Maximized, args)
    End Function

    Protected Overridable Function ShowForm(Of FormT As Form)(frmName As String, wizGrid As WizardGrid, wizEnt As WizardTreeEntry,
            ParamArray args As Object()) As FormT
        Return Me.ShowForm(Of FormT)(frmName, wizGrid, wizEnt, FormWindowState.Maximized, args)
    End Function

    Protected Overridable Function ShowForm(frmName As String, wizGrid As WizardGrid, wizEnt As WizardTreeEntry,
            state As FormWindowState, ParamArray args As Object()) As Form
        Return Me.ShowForm(Of Form)(frmName, wizGrid, wizEnt, state, args)
    End Function

    ''' <summary>Returns (or creates if necessary) the child input form
    ''' associated with the given wizard grid and wizard tree entry.</summary>
    ''' <param name="frmName">The name of the form to show.  This is the type name,
    ''' optionally followed by a ';' character and the assembly name, if
    ''' the type is not in the same assembly as Common.Application.GUI.dll</param>
    ''' <param name="wizGrid">The wizard grid whose entry will be associated with
    ''' the child input form.</param>
    ''' <param name="wizEnt">The wizard tree entry whose form will be returned.</param>
    ''' <param name="state">The state to open the form to.  Defaults to maximized.</param>
    ''' <param name="args">Any other arguments to pass to the form.</param>
    ''' <returns>The child input form that is paired with the given wizard tree
    ''' entry and input form.  May be newly created.</returns>
    Protected Overridable Function ShowForm(Of FormT As Form)(frmName As String, wizGrid As WizardGrid,
            wizEnt As WizardTreeEntry, state As FormWindowState, ParamArray args As Object()) As FormT
        Dim frm As Form = Nothing
        Dim frms As Dictionary(Of WizardTreeEntry, Form) = Nothing

        If Not Me._formMap.TryGetValue(wizGrid, frms) Then
            frms = New Dictionary(Of WizardTreeEntry, Form)(10)
            ' The forward map for a grid is created on first use and is never removed, even after
            ' its last form closes.
            Me._formMap.Add(wizGrid, frms)
        End If

        If frms.TryGetValue(wizEnt, frm) Then
            ' A reused form of a different type than FormT yields Nothing, but it is still brought
            ' to the front. A reused form keeps its window state, and state applies only to new
            ' forms.
            Dim result As FormT = TryCast(frm, FormT)
            frm.BringToFront()
            Return result
        Else
            Dim result As FormT = Me.CreateForm(Of FormT)(frmName, args)
            ' The handlers are attached only to forms created here, so OnSubformClosed and
            ' form_Activated run only for forms in the maps.
            AddHandler result.FormClosed, AddressOf Me.form_FormClosed
            AddHandler result.Activated, AddressOf Me.form_Activated

            '' Set the error check status to be equal to the current
            '' error check status if this is a frmBase...
            Dim frmB As frmBase = TryCast(result, frmBase)
            If frmB IsNot Nothing Then
                ' The real-time check setting is copied once here. Later changes reach open forms
                ' through OnRealTimeErrorCheckChanged.
                frmB.RealTimeErrorCheck = Me.RealTimeErrorCheck
            End If

            ' Both maps are filled before Show, because Show can raise Activated, whose handler
            ' looks the form up in _revFormMap to make its entry current.
            frms(wizEnt) = result
            Me._revFormMap(result) = New Pair(Of WizardGrid, WizardTreeEntry)(wizGrid, wizEnt)
            ' A context of its own, set once its controls are in place, binds them (Mono binds an MDI child's controls only then).
            result.BindingContext = New BindingContext()
            result.Show()
            result.WindowState = state
            Return result
        End If
    End Function

    Protected Function CreateForm(Of FormT As Form)(frmName As String, ParamArray args As Object()) As FormT
        ' The name has the form "TypeName;AssemblyName". Anything after a second ';' is ignored.
        Dim splt As String() = frmName.Split(";"c)
        If splt.Length > 1 Then
            Try
                '' The application invokation source assembly name was prepended.
                Return Common.Reflection.UtilFuncs.CreateObjectInstance(Of FormT)(
                    splt(0), splt(1), args)
            Catch oEx As Exception
                Throw New ApplicationError("Attempt to create a form of type " & GetType(FormT).Name &
                    " using the CreateForm method failed.  See inner exception for details.",
                    oEx)
            End Try
        ElseIf splt.Length = 1 Then
            '' We can use the form name to find the type, and create the instance.
            Dim frmType As Type = Nothing
            Try
                ' A name with no ';' is resolved by Type.GetType, which finds only types in the
                ' calling assembly or mscorlib unless the name is assembly-qualified.
                frmType = Type.GetType(frmName)
            Catch oEx As Exception
                Throw New ApplicationError("Attempt to create a form of type " &
                    GetType(FormT).Name & " using the CreateForm method with an " &
                    "invalid form name supplied.  See the inner exception for details.",
                    oEx)
            End Try

            If frmType Is Nothing Then
                Throw New ApplicationError("The form name " & frmName &
                    " does not resolve to a valid form type in this application.  No " &
                    "such form can be shown.")
            Else
                Try
                    Return Common.Reflection.UtilFuncs.CreateObjectInstance(Of FormT)(
                        frmType, args)
                Catch oEx As Exception
                    Throw New ApplicationError("Attempt to create a form of type " &
                        GetType(FormT).Name & " using the CreateForm method failed.  See " &
                        "the inner exception for details.",
                        oEx)
                End Try
            End If
        Else
            Throw New ApplicationError("Attempt to create a form of type " & GetType(FormT).Name &
                " using the CreateForm method with an empty form name supplied.")
        End If
    End Function

    ''' <summary>Returns the type of the current form named in the
    ''' given entry.</summary>
    Protected Function GetFormType(e As WizardTreeEntry, Optional throwOnError As Boolean = True) As Type
        Dim cont As String = e.Content
        If String.IsNullOrEmpty(cont) Then Return Nothing

        ' For example, "Ns.frmX;Ns.Lib" becomes "Ns.frmX, Ns.Lib", and "Ns.frmX;" becomes
        ' "Ns.frmX" alone. Empty content returns Nothing without throwing, even when throwOnError
        ' is True.
        Dim splt As String() = cont.Split(";"c)
        If splt.Length > 1 Then
            If String.IsNullOrEmpty(splt(1)) Then
                Return Type.GetType(splt(0), throwOnError)
            Else
                Return Type.GetType(splt(0) & ", " & splt(1), throwOnError)
            End If
        Else
            Return Type.GetType(splt(0), throwOnError)
        End If
    End Function

    ''' <summary>Verifies that an input form is actually valid, selecting the
    ''' appropriate node.</summary>
    Protected Function ValidateInputForm(frm As Form) As Boolean
        Dim pair As Pair(Of WizardGrid, WizardTreeEntry)
        ' A Nothing form counts as valid. A mapped form selects the row of its entry in its grid.
        If frm Is Nothing Then Return True
        pair = Nothing
        If Me._revFormMap.TryGetValue(frm, pair) Then
            pair.First.Row = pair.First.GetRowOf(pair.Second).Index
            Return True
        Else
            If pair.First IsNot Nothing Then pair.First.Row = If(pair.First.Rows.Count = 0, -1, 0)
            Return False
        End If
    End Function

    Protected Overridable Function ExtractFormRowTester(wizEnt As WizardTreeEntry, extractMethName As String, ParamArray args As Object()) As IWizardGridEntryTester
        ' Empty content, or content that names no loadable type, gives Nothing rather than an
        ' exception.
        If String.IsNullOrEmpty(wizEnt.Content) Then Return Nothing
        Dim frmType As Type = Me.GetFormType(wizEnt, throwOnError:=False)
        If frmType Is Nothing Then Return Nothing
        Return ExtractFormRowTester(frmType, extractMethName, args)
    End Function

    Protected Overridable Function ExtractFormRowTester(formType As Type, extractMethName As String, ParamArray args As Object()) As IWizardGridEntryTester
        ' The checks run in order: the method exists, it returns an IWizardGridEntryTester, it is
        ' static, and its parameter count matches args. Only the count is compared, not the
        ' parameter types. A missing method returns Nothing, and every other mismatch throws.
        Dim rowTestMethod As System.Reflection.MethodInfo = Common.Reflection.UtilFuncs.GetMethod(extractMethName, formType)

        If rowTestMethod Is Nothing Then Return Nothing
        Dim returnType As Type = rowTestMethod.ReturnType
        If Not Common.Reflection.UtilFuncs.IsA(returnType, GetType(IWizardGridEntryTester), False) _
                Then Throw New ApplicationError(
                    "An attempt was made to extract an IWizardGridEntryTester from a method named " &
                    extractMethName & " from type " & formType.Name & " which exists but returns " &
                    "an item of type " & returnType.Name & " which does not implement the tester interface.")
        If Not rowTestMethod.IsStatic _
                Then Throw New ApplicationError(
                    "An attempt was made to extract an IWizardGridEntryTester from a method named " &
                    extractMethName & " from type " & formType.Name & " which exists but is not static.")

        Dim cnt As Integer = rowTestMethod.GetParameters().Length
        If cnt <> args.Length _
                Then Throw New ApplicationError(
                    "An attempt was made to extract an IWizardGridEntryTester from a method named " &
                    extractMethName & " from type " & formType.Name & " which exists but requires " &
                    cnt & " parameter" & If(cnt = 1, "", "s") & ". " & args.Length & " supplied.")
        ' Invoke gets a Nothing target, which only works for the static method checked above. A
        ' Nothing return gives Nothing.
        Return TryCast(rowTestMethod.Invoke(Nothing, args), IWizardGridEntryTester)
    End Function

    Protected Overridable Function GetOpenFormOf(wizGrid As WizardGrid, wizEnt As WizardTreeEntry) As Form
        ' Dictionary lookups throw on a Nothing key, so a Nothing entry is answered here before
        ' any lookup.
        If wizEnt Is Nothing Then Return Nothing
        Dim frms As Dictionary(Of WizardTreeEntry, Form) = Nothing
        If Not Me._formMap.TryGetValue(wizGrid, frms) Then Return Nothing
        Dim result As Form = Nothing
        frms.TryGetValue(wizEnt, result)
        Return result
    End Function

    Protected Overridable Function GetWizardDataOf(frm As Form) As Pair(Of WizardGrid, WizardTreeEntry)
        If frm Is Nothing Then Return Nothing
        Dim result As New Pair(Of WizardGrid, WizardTreeEntry)

        result = Nothing
        Me._revFormMap.TryGetValue(frm, result)
        Return result
    End Function

#End Region

#Region " Form Interaction "

    ''' <inheritdoc/>
    Protected Overrides Sub OnRealTimeErrorCheckChanged()
        '' Change all open forms with this entry.
        MyBase.OnRealTimeErrorCheckChanged()

        For Each frms As Dictionary(Of WizardTreeEntry, Form) In Me._formMap.Values
            For Each frm In frms.Values
                ' Forms that are not frmBase have no error-check setting and are skipped.
                Dim frmB As frmBase = TryCast(frm, frmBase)
                If frmB IsNot Nothing Then frmB.RealTimeErrorCheck = Me.RealTimeErrorCheck
            Next frm
        Next frms
    End Sub

#End Region

#Region " Wizard Grid Event Handling "

    Protected Overridable Sub BringFormToFront(wizGrid As WizardGrid, wizEnt As WizardTreeEntry)
        Dim frm As Form = Nothing
        Dim frms As Dictionary(Of WizardTreeEntry, Form) = Nothing

        If Me._formMap.TryGetValue(wizGrid, frms) _
                AndAlso frms.TryGetValue(wizEnt, frm) Then frm.BringToFront()
    End Sub

    ''' <inheritdoc/>
    Protected Overrides Sub OnDoubleClickedInputWizardEntry(wizGrid As WizardGrid, e As SingleValueEventArgs(Of WizardTreeEntry))
        Me.BringFormToFront(wizGrid, e.Value)
    End Sub

    ''' <inheritdoc/>
    Protected Overrides Sub RegisterWizardGrid(wizGrid As WizardGrid)
        MyBase.RegisterWizardGrid(wizGrid)
        ' RemovedEntry is hooked per registered grid so that forms of removed entries are closed.
        ' UnregisterWizardGrid detaches it again.
        AddHandler wizGrid.RemovedEntry, AddressOf Me.wizGrid_RemovedEntry
    End Sub

    ''' <inheritdoc/>
    Protected Overrides Sub UnregisterWizardGrid(wizGrid As WizardGrid)
        MyBase.UnregisterWizardGrid(wizGrid)
        RemoveHandler wizGrid.RemovedEntry, AddressOf Me.wizGrid_RemovedEntry
    End Sub

#End Region

#Region " Accessors "

    ''' <summary>Makes the active MDI form current, and sets the current entry.</summary>
    Protected Function MakeActiveMDICurrent() As Form
        Dim mdi As Form = Me.ActiveMdiChild
        Dim wizPair As New Pair(Of WizardGrid, WizardTreeEntry)

        If mdi IsNot Nothing Then Me._revFormMap.TryGetValue(mdi, wizPair)
        ' The grid's current entry follows whichever mapped form the user activates. The form is
        ' returned only when it is mapped, and an unmapped or absent child returns Nothing.
        If wizPair.First IsNot Nothing Then wizPair.First.CurrentEntry = wizPair.Second

        If mdi IsNot Nothing AndAlso wizPair.First IsNot Nothing Then Return mdi
        Return Nothing
    End Function

    ''' <summary>Finds the wizard grid for the given entry.</summary>
    Protected Function FindWizGrid(ofEntry As WizardTreeEntry) As WizardGrid
        For Each grid In Me.WizardGrids
            ' The first grid holding the entry wins. The result is Nothing when no registered grid
            ' holds it.
            If grid.Entries.IndexOf(ofEntry) >= 0 Then Return grid
        Next grid
        Return Nothing
    End Function

    ''' <summary>Returns the form / entry map for the given grid, or null
    ''' if it isn't mapped.</summary>
    Friend Function FormMap(forGrid As WizardGrid) As IReadOnlyDictionary(Of WizardTreeEntry, Form)
        Dim result As Dictionary(Of WizardTreeEntry, Form) = Nothing
        Me._formMap.TryGetValue(forGrid, result)
        Return result
    End Function

#End Region

#Region " Form Event Handling "

    Private Sub form_FormClosed(sender As Object, e As FormClosedEventArgs)
        Dim frm As Form = TryCast(sender, Form)
        If frm IsNot Nothing Then OnSubformClosed(frm, e)
    End Sub

    Private Sub form_Activated(sender As Object, e As EventArgs)
        Me.MakeActiveMDICurrent()
    End Sub

    ''' <summary>
    ''' Grids that never showed a form have no forward map and are ignored.
    ''' </summary>
    Private Sub wizGrid_RemovedEntry(sender As WizardGrid, args As ModifiedListEventArgs(Of WizardTreeEntry)) Handles wgInput.RemovedEntry
        Dim frm As Form = Nothing
        Dim map As Dictionary(Of WizardTreeEntry, Form) = Nothing
        If Me._formMap.TryGetValue(sender, map) Then
            Dim wizEnt As WizardTreeEntry = args.Item

            If map.TryGetValue(wizEnt, frm) Then
                ' Close normally runs OnSubformClosed, which removes both map entries already.
                ' Dictionary.Remove on a missing key just returns False, so repeating the removals
                ' is harmless and also covers a Close that raises no FormClosed.
                frm.Close()
                map.Remove(wizEnt)
                Me._revFormMap.Remove(frm)
            End If
        End If
    End Sub

#End Region

End Class

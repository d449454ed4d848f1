''' <summary>
''' A form for editing a FitnessAssessor's name, notes and normalizer. The assessor is bound through
''' FitnessAssessorBindingSource, and gbNormInput hosts an input control built for the current
''' normalizer. Derived forms must supply Normalizers, CreateNormalizer and
''' CreateNormalizerInputControl, because the base versions throw. Picking an entry in comboNorm
''' creates a new normalizer and assigns it to the assessor, and the ChangedNormalizer handler
''' brings the combo, group box and input control back in line with the assessor. OnLoad attaches
''' the value-change handlers and OnFormClosed detaches them before dropping every reference.
''' </summary>
Public Class frmConfigureFitnessAssessor
#Region " Private Data "
    Protected WithEvents myFitnessAssessor As FitnessAssessor
    Protected WithEvents myNormalizer As Normalizer
    Protected WithEvents myCurrNormCont As ucConfigureNormalizer = Nothing
#End Region
#Region " Form Life Cycle "

    ''' <summary>
    ''' Leaves both references Nothing; OnLoad exits before binding anything when in design mode.
    ''' </summary>
    Protected Sub New()
        InitializeComponent()

        myNormalizer = Nothing
        myFitnessAssessor = Nothing
    End Sub

    Public Sub New(assessor As FitnessAssessor, parent As Form, utils As TMOForm.Utilities)
        MyBase.New(parent, utils)

        InitializeComponent()

        myFitnessAssessor = assessor
        myNormalizer = Nothing

        ' The normalizer is always taken from the assessor, so the form and the assessor start out
        ' sharing one normalizer instance.
        If myFitnessAssessor IsNot Nothing Then
            myNormalizer = myFitnessAssessor.Normalizer
        End If
    End Sub 'New

    Protected Overrides Sub OnLoad(e As EventArgs)

        MyBase.OnLoad(e)

        ' The bindings and the normalizer control need a real assessor, so none of this runs in
        ' the designer.
        If Me.DesignMode Then Exit Sub

        FitnessAssessorBindingSource.DataSource = myFitnessAssessor
        gbNormInput.StringIdentified = myNormalizer

        AddFtnsAssessorHandlers()

        AddHandler txtName.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler txtName.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler comboNorm.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundComboBox_KeyUp_EscapeRevert
        AddHandler comboNorm.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundComboBox_Validated_Revert

        ' Items must be in the combo before ManageNormalizerCombo selects one, and
        ' ResetNormalizerControl then builds the input control for the current normalizer.
        comboNorm.Items.AddRange(Normalizers.ToArray)
        ManageNormalizerCombo()
        ResetNormalizerControl()
        ShowToolBar = True
        tsbFileOpen.Visible = False
        tsbFileNew.Visible = False
        tsbFilePrint.Visible = False
        tsbEditCut.Visible = False
        tsbEditCopy.Visible = False
        tsbEditPaste.Visible = False
        tssEditItems.Visible = False

    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        ' Handlers are detached while myFitnessAssessor is still set, because the Remove calls
        ' need the same instance the Add calls used.
        RemoveFtnsAssessorHandlers()

        ' Pointing the binding source at the type instead of the instance detaches the controls
        ' from the assessor but keeps the bound property schema.
        FitnessAssessorBindingSource.DataSource = GetType(FitnessAssessor)
        myNormalizer = Nothing
        myFitnessAssessor = Nothing
        myCurrNormCont = Nothing
        MyBase.OnFormClosed(e)
    End Sub

#End Region

#Region " Error Checking "

    Protected Overrides Function UpdateAllErrorIndicators(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        ' Each SetError result goes into the shared log, so one pass gathers the errors from the
        ' name, the normalizer and the child control.
        errLog.AddEntry(SetError(txtName, myFitnessAssessor.CheckStringID(), ErrorIconAlignment.MiddleRight))
        errLog.AddEntry(SetError(comboNorm, myNormalizer.VerifyUsability(Nothing), ErrorIconAlignment.MiddleRight, 12))

        ' The hosted normalizer control adds its own field errors to the same log.
        If myCurrNormCont IsNot Nothing Then _
            myCurrNormCont.UpdateAllErrorIndicators(errLog)

        Return errLog
    End Function


    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        If myCurrNormCont IsNot Nothing Then myCurrNormCont.ClearErrorIndicators()
    End Sub

#End Region
#Region " Binding "

    Protected Overridable Sub AddFtnsAssessorHandlers()
        AddAllValueChangeEvents(myFitnessAssessor, "StringID", "Notes")
        ' Normalizer is registered on its own, separately from the StringID and Notes properties
        ' above.
        AddValueChangeEvents(myFitnessAssessor, "Normalizer", False, True, False)
    End Sub

    Protected Overridable Sub RemoveFtnsAssessorHandlers()
        RemoveAllValueChangeEvents(myFitnessAssessor, "StringID", "Notes")
        RemoveValueChangeEvents(myFitnessAssessor, "Normalizer", False, True, False)
    End Sub

#End Region

#Region " Normalizer Handling "

    ''' <summary>
    ''' The base form has no list of normalizer choices, so a derived form that does not override
    ''' this fails as soon as OnLoad fills the combo.
    ''' </summary>
    Protected Overridable ReadOnly Property Normalizers As Common.Collections.IReadOnlyList(Of NormalizerEntry)
        Get
            Throw New Common.Exceptions.ApplicationError("Form type " & Me.GetType().Name & " has not overridden the Normalizers property which is required by the frmConfigureFitnessAssessor base class.")
        End Get
    End Property

    Protected Overridable Function CreateNormalizer(evalEntry As NormalizerEntry) As Normalizer
        Throw New Common.Exceptions.ApplicationError("Form type " & Me.GetType().Name & " has not overridden the CreateNormalizer Function which is required by the frmConfigureFitnessAssessor base class.")
    End Function

    Protected Overridable Function CreateNormalizerInputControl(forNorm As Normalizer) As ucConfigureNormalizer
        Throw New Common.Exceptions.ApplicationError("Form type " & Me.GetType().Name & " has not overridden the CreateNormalizerInputControl Function which is required by the frmConfigureFitnessAssessor base class.")
    End Function

    Protected Sub ManageNormalizerCombo()
        ' The handler is detached so that selecting the item from code does not count as a user
        ' choice and create a replacement normalizer.
        RemoveHandler comboNorm.SelectedValueChanged, AddressOf comboNorm_SelectedValueChanged
        ' A Type is assigned here, not an entry; NormalizerEntry.Equals(Object) accepts a Type,
        ' which lets the normalizer's runtime type match its entry.
        comboNorm.SelectedItem = myNormalizer.GetType
        ' Records the entry actually selected, so the change handler can tell a new user choice
        ' from this selection.
        _selNorm = comboNorm.SelectedItem
        AddHandler comboNorm.SelectedValueChanged, AddressOf comboNorm_SelectedValueChanged
    End Sub

    Private Sub ResetNormalizerControl()

        Dim myNorm As Normalizer = myFitnessAssessor.Normalizer
        ' The new control is created before the old children are disposed, so a throwing override
        ' leaves the old control in place.
        myCurrNormCont = CreateNormalizerInputControl(myNorm)
        Common.GUI.Util.UtilFuncs.DisposeAllChildren(gbNormInput)
        gbNormInput.Controls.Add(myCurrNormCont)
        myCurrNormCont.Dock = DockStyle.Fill

    End Sub

    Private Sub btnNotes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNotes.Click

        UtilFuncs.EditNotes(myNormalizer, False)
    End Sub

    ''' <summary>
    ''' Runs whenever the assessor reports a new normalizer; it refreshes the local reference, the
    ''' group box, the combo selection and the input control, in that order.
    ''' </summary>
    Private Sub myFitnessAssessor_ChangedNormalizer(sender As FitnessAssessor, args As Common.Events.ModifiedValueWithUndoEventArgs(Of Normalizer)) Handles myFitnessAssessor.ChangedNormalizer

        myNormalizer = myFitnessAssessor.Normalizer
        gbNormInput.StringIdentified = myNormalizer
        ManageNormalizerCombo()
        ResetNormalizerControl()
    End Sub

    ''' <summary>
    ''' The last entry seen in comboNorm, compared by reference only.
    ''' </summary>
    Private _selNorm As Object
    Private Sub comboNorm_SelectedValueChanged(sender As Object, e As EventArgs) Handles comboNorm.SelectedValueChanged

        Dim selector As NormalizerEntry = comboNorm.SelectedItem

        ' IsNot compares identity, so choosing the entry that is already recorded does nothing,
        ' while any other entry object replaces the normalizer.
        If selector IsNot _selNorm Then
            _selNorm = selector
            Dim newNormz As Normalizer = CreateNormalizer(selector)
            myFitnessAssessor.Normalizer = newNormz
            myNormalizer = myFitnessAssessor.Normalizer
            ResetNormalizerControl()
        End If
    End Sub

    Private Sub myCurrNormCont_NormalizerPropertyChanged(ByVal who As Normalizer, ByVal args As Common.Events.UndoPackEventArgs) Handles myCurrNormCont.NormalizerPropertyChanged
        ' Passes edits reported by the input control to the generic property-change handling for
        ' Normalizer.
        entity_ChangedProp_ForAll(Of Normalizer)(who, args)
    End Sub


    ''' <summary>
    ''' Pairs a display name with a normalizer type; ToString supplies the combo text.
    ''' </summary>
    Protected Class NormalizerEntry
        Implements IEquatable(Of NormalizerEntry)
        Implements IEquatable(Of Type)

        Public Sub New(normName As String, normType As Type)
            _normName = normName
            _normType = normType
        End Sub

        Public Overrides Function ToString() As String
            Return NormalizerName
        End Function
        Private _normName As String
        Private _normType As Type

        Overloads Overrides Function Equals(obj As Object) As Boolean
            Dim other = TryCast(obj, NormalizerEntry)

            If other IsNot Nothing Then
                Return Equals(other)
            Else
                Dim otherType = TryCast(obj, Type)

                If otherType IsNot Nothing Then
                    Return Equals(otherType)
                Else
                    Return False
                End If
            End If
        End Function

        ''' <summary>
        ''' Entries are equal when their names match and their types are the same object; for
        ''' example ("A", T) equals ("A", T) but not ("B", T).
        ''' </summary>
        Overloads Function Equals(other As NormalizerEntry) As Boolean Implements IEquatable(Of frmConfigureFitnessAssessor.NormalizerEntry).Equals
            If Me._normName <> other._normName Then Return False
            If Not Equals(other.NormalizerType) Then Return False

            Return True
        End Function
        Overloads Function Equals(other As Type) As Boolean Implements IEquatable(Of System.Type).Equals
            ' Tests reference identity of Type objects, so only the exact type matches and a
            ' subclass of the stored type does not.
            Return Me._normType Is other
        End Function

        Public ReadOnly Property NormalizerType As Type
            Get
                Return _normType
            End Get
        End Property
        Public ReadOnly Property NormalizerName As String
            Get
                Return _normName
            End Get
        End Property
    End Class
#End Region
End Class

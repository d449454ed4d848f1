Imports Common.Databinding
Imports Common.Events
Imports Common.Util
Imports Common.Collections
Imports Common.Identified
Imports Common.Undoing

''' <summary>
''' Displays a list of level vs. volume values for a given <see cref="WaterStorageTankSpec">spec.</see>
''' </summary>
Public Class ucLevelVsVolumeEditor
    Inherits C1.Win.C1Input.DropDownForm

#Region "Private Classes"
    ''' <summary>
    ''' Row object for one entry of the spec's level vs. volume list. It keeps only the spec and a
    ''' position, so every read goes to the live list and a row never holds stale values.
    ''' </summary>
    Private Class LVEntry
        Inherits BasicUniquelyIdentified

#Region "Properties"
        ''' <summary>
        ''' The spec this value is a member of.
        ''' </summary>
        Public Property TankSpec As WaterStorageTankSpec
        Public Property Index As Integer = 0

        ''' <summary>
        ''' The Volume value at <see cref="TankSpec"/>.<see cref="WaterStorageTankSpec.LevelVsVolumeValues">LevelVsVolumeValues</see> at <see cref="Index"/>.
        ''' </summary>
        Public Overridable Property Volume() As Double
            Get
                ' The stored pair is read fresh on every get, so changes made elsewhere show up on
                ' the next repaint.
                Return MyFRV.Second
            End Get
            Set(ByVal value As Double)
                InstallNewPair(value, Me.Level)
            End Set
        End Property

        ''' <summary>
        ''' The Level value at <see cref="TankSpec"/>.<see cref="WaterStorageTankSpec.LevelVsVolumeValues">LevelVsVolumeValues</see> at <see cref="Index"/>.
        ''' </summary>
        Public Overridable Property Level() As Double
            Get
                Return MyFRV.First
            End Get
            Set(ByVal value As Double)
                InstallNewPair(Me.Volume, value)
            End Set
        End Property

#End Region 'Properties

#Region "Methods"

        ''' <summary>
        ''' Removes and re-inserts at the same position under one UndoPack, so a single undo
        ''' restores the old pair. The list's undo is driven by add and remove steps, not by
        ''' overwriting an element in place.
        ''' </summary>
        Private Sub InstallNewPair(ByVal h As Double, ByVal f As Double)
            Dim pr As Pair(Of Double, Double) = Common.Util.UtilFuncs.MakePair(f, h)
            Dim lvl As IListWithUndo(Of Pair(Of Double, Double)) = Me.TankSpec.LevelVsVolumeValues
            Dim cur As Pair(Of Double, Double) = lvl(Me.Index)
            Dim pk As New UndoPack("Changing level vs. volume values from " & ToString(cur) & " to " & ToString(pr) & ".")
            lvl.RemoveAt(Me.Index, pk)
            lvl.Insert(Me.Index, pr, pk)
        End Sub

        Private Overloads Shared Function ToString(ByVal pr As Pair(Of Double, Double)) As String
            Return "(" & pr.First.ToString & ", " & pr.Second.ToString & ")"
        End Function

        ''' <summary>
        ''' An index at or past the end of the list reads as (0, 0) instead of throwing. This covers
        ''' a row that outlives a removal until the grid reloads.
        ''' </summary>
        Private ReadOnly Property MyFRV() As Pair(Of Double, Double)
            Get
                Dim l As IListWithUndo(Of Pair(Of Double, Double)) = Me.TankSpec.LevelVsVolumeValues
                If Index < l.Count Then
                    Return TankSpec.LevelVsVolumeValues(Index)
                Else
                    Return Common.Util.UtilFuncs.MakePair(0.0, 0.0)
                End If
            End Get
        End Property
#End Region 'Methods

#Region "Constructors"

        Public Sub New(ByVal forSpec As WaterStorageTankSpec, ByVal index As Integer)
            MyBase.New()
            Me.TankSpec = forSpec
            Me.Index = index
        End Sub

#End Region 'Constructors

    End Class ' LVEntry

    ''' <summary>
    ''' Entry that represents the "new" entry.  Since it cannot be found in <see cref="WaterStorageTankSpec">the underlying spec,</see>
    ''' all of the values need copies that can be edited in the interim.
    ''' </summary>
    Private Class NewLVEntry
        Inherits LVEntry

#Region "Methods"
        ''' <summary>
        ''' Installs the value into <see cref="WaterStorageTankSpec">the underlying spec.</see>
        ''' </summary>
        Public Sub Install()
            ' Always appends to the end of the list. Index is not used here.
            Me.TankSpec.LevelVsVolumeValues.Add(Common.Util.UtilFuncs.MakePair(Me.Level, Me.Volume))
        End Sub

#End Region 'Methods

#Region "Constructors"

        Public Sub New(ByVal forSpec As WaterStorageTankSpec, ByVal index As Integer)
            MyBase.New(forSpec, index)
        End Sub

#End Region 'Constructors

#Region "Properties"
        ''' <summary>
        ''' Values live here until Install, because there is no list element yet for the base
        ''' getters to read.
        ''' </summary>
        Private _volume As Double

        ''' <summary>
        ''' Property for holding the Volume for this value.
        ''' </summary>
        Public Overrides Property Volume() As Double
            Get
                Return _volume
            End Get
            Set(ByVal value As Double)
                _volume = value
            End Set
        End Property
        Private _level As Double

        ''' <summary>
        ''' Property for holding the Level for this value.
        ''' </summary>
        Public Overrides Property Level() As Double
            Get
                Return _level
            End Get
            Set(ByVal value As Double)
                _level = value
            End Set
        End Property

#End Region 'Properties

    End Class ' NewLVEntry

#End Region 'Private Classes

#Region "Properties"
    ''' <summary>
    ''' Declared WithEvents, so assigning a new spec moves the Added/Removed handlers to it, and
    ''' setting it to Nothing detaches them.
    ''' </summary>
    Protected WithEvents myTankSpec As WaterStorageTankSpec
    ''' <summary>
    ''' Indicates whether or not this needs to reload itself to reflect (possibly) new values from <see cref="myTankSpec"/>.
    ''' </summary>
    Public Property NeedsReload As Boolean = False

    ''' <summary>
    ''' Grid data source. CreateNewItem below makes its add-new rows NewLVEntry instances.
    ''' </summary>
    Private WithEvents myEntries As New UIDObservableKeyedBindingList(Of LVEntry)()

    ''' <summary>
    ''' Returns or sets the <see cref="WaterStorageTankSpec"/> for this editor.
    ''' </summary>
    Public Property TankSpec() As WaterStorageTankSpec
        Get
            Return myTankSpec
        End Get
        Set(ByVal value As WaterStorageTankSpec)
            myTankSpec = value
            ' Reloads at once on assignment. Later list changes wait for the idle reload instead.
            ReloadValuesGrid()
        End Set
    End Property

    ''' <summary>
    ''' Grabs focus on the contained grid.
    ''' </summary>
    Public Sub GrabFocus()
        gridVolVsLevel.Focus()
    End Sub

#End Region 'Properties

#Region "Overridden Methods"

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' Initializes the grid before binding, so the data source is attached to a grid that is
        ' already set up.
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridVolVsLevel, True, True)

        ' Subscribe to the Idle event
        AddHandler Application.Idle, AddressOf application_Idle

        gridVolVsLevel.DataSource = myEntries
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        RemoveHandler Application.Idle, AddressOf application_Idle

        ' Dropping the spec detaches its event handlers. Clearing the flag stops a pending idle
        ' reload for the closed editor.
        myTankSpec = Nothing
        NeedsReload = False
        ' Binding to the type rather than Nothing unbinds the rows but keeps a schema for the
        ' columns.
        gridVolVsLevel.DataSource = GetType(LVEntry)
    End Sub

#End Region 'Overridden Methods

#Region "Methods"
    ''' <summary>
    ''' Reloads the grid if needed.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="args"><see cref="EventArgs"/> specifying the event arguments.</param>
    Private Sub application_Idle(ByVal sender As System.Object, ByVal args As System.EventArgs)
        ' Deferring to idle folds a burst of add/remove events into one rebuild. It also keeps the
        ' rebuild out of the grid's own event handling.
        If NeedsReload Then
            ConvertAllNewEntries()
            Me.ReloadValuesGrid()
            NeedsReload = False
        End If
    End Sub

    Private Sub myTankSpec_AddedLevelVsVolumeValue(ByVal sender As WaterStorageTankSpec, ByVal args As ModifiedListWithUndoEventArgs(Of Pair(Of Double, Double))) Handles myTankSpec.AddedLevelVsVolumeValue
        Me.NeedsReload = True
    End Sub

    Private Sub myTankSpec_RemovedLevelVsVolumeValue(ByVal sender As WaterStorageTankSpec, ByVal args As ModifiedListWithUndoEventArgs(Of Pair(Of Double, Double))) Handles myTankSpec.RemovedLevelVsVolumeValue
        Me.NeedsReload = True
    End Sub

    Private Sub ReloadValuesGrid()
        ' With no spec the existing entries are left as they are, not cleared.
        If Me.myTankSpec IsNot Nothing Then
            With Me.myTankSpec.LevelVsVolumeValues
                myEntries.Clear()
                For i As Integer = 0 To .Count - 1
                    myEntries.Add(New LVEntry(Me.myTankSpec, i))
                Next i
            End With
        End If
    End Sub

    Private Sub myEntries_CreateNewItem(sender As Object, ByRef item As LVEntry) Handles myEntries.CreateNewItem
        ' The index is the current count, the slot just past the existing rows.
        item = New NewLVEntry(Me.myTankSpec, myEntries.Count())
    End Sub

    Private Sub me_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        'convert the "new" row here
        'On load was causing problems (.Row was -1)
        ConvertAllNewEntries()
    End Sub

    Private Sub ConvertAllNewEntries()
        ' Starts at Rows.Fixed so the header rows are skipped.
        For i As Integer = gridVolVsLevel.Rows.Fixed To gridVolVsLevel.Rows.Count - 1
            Dim entry As NewLVEntry = TryCast(C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of LVEntry)(Me.gridVolVsLevel, i), NewLVEntry)
            If entry IsNot Nothing Then
                entry.Install()
            End If
        Next
    End Sub

    Private Sub gridVolVsLevel_BeforeDeleteRow(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridVolVsLevel.BeforeDeleteRow
        ' Cancels the grid's own delete and removes the element from the spec instead. Grid row
        ' minus fixed rows gives the list index, e.g. row 3 with 1 fixed row removes element 2.
        e.Cancel = True
        Me.myTankSpec.LevelVsVolumeValues.RemoveAt(e.Row - Me.gridVolVsLevel.Rows.Fixed)
    End Sub

    Private Sub gridVolVsLevel_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridVolVsLevel.BeforeEdit
        'select the row at beforeEdit
        Me.gridVolVsLevel.Row = e.Row
    End Sub

#End Region 'Methods

#Region "Constructors"

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

#End Region 'Constructors
End Class ' ucLevelVsVolumeEditor

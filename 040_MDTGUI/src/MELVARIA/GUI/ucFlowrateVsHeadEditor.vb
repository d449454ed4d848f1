' Lets the flow rate and head pairs of a WaterPumpSpec be edited in a drop-down grid bound to a
' list of FHEntry rows. Each FHEntry reads its pair live from the spec's FlowrateVsHeadValues by
' index and writes through an undo-tracked replace. Rows typed into the grid's add row are
' NewFHEntry objects that hold their values until ConvertAllNewEntries appends them to the spec.
' Spec add and remove events only set NeedsReload, and the Application.Idle handler hooked in
' OnLoad later installs pending rows and rebuilds the list.
Option Strict On
Imports MDT
Imports MDT.GUI
Imports DRANONO
Imports DRANONO.GUI
Imports DRANONO.GUI.Controls
Imports DRANONO.TimeValueData.Flowrate
Imports DRANONO.TimeValueData.Pressure
Imports MELVARIA.Events
Imports MELVARIA.Entities
Imports MELVARIA.Entities.GUI
Imports Common.Undoing
Imports Common.Collections
Imports Common.Util
Imports Common.Identified
Imports Common.Databinding
Imports Common.Events

Namespace Global.MELVARIA.GUI
''' <summary>
''' Allows pairs of data representing head vs. flowrate to be edited 
''' in a grid.
''' </summary>
Partial Public Class ucFlowrateVsHeadEditor
    Inherits C1.Win.C1Input.DropDownForm
    Private Sub ucFlowrateVsHeadEditor_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged

        ' Pending add-row values are pushed into the spec whenever the drop-down is shown or
        ' hidden, so they are kept.
        ConvertAllNewEntries()

    End Sub

#Region "GUI Controls"

    Protected WithEvents myPumpSpec As WaterPumpSpec
    Public Property PumpSpec() As WaterPumpSpec
        Get
            Return myPumpSpec
        End Get

        Set(ByVal value As WaterPumpSpec)
            myPumpSpec = value
            ' The rows are rebuilt at once; with Nothing, ReloadValuesGrid leaves the existing
            ' rows as they are.
            ReloadValuesGrid()
        End Set
    End Property

    ''' <summary>
    ''' Indicates if the values on the grid need to be updated.
    ''' </summary>
    Public Property NeedsReload() As Boolean

#End Region

#Region "Fields"
    ''' <summary>
    ''' This is the grid's data source; its CreateNewItem event supplies the NewFHEntry used for the
    ''' grid's add row.
    ''' </summary>
    Private WithEvents myEntries As New UIDObservableKeyedBindingList(Of FHEntry)
#End Region

#Region "Interface Properties/Methods"

    ''' <summary>
    ''' A row that keeps no values of its own, only an index into the spec's list; in each pair,
    ''' First is flow rate and Second is head.
    ''' </summary>
    Private Class FHEntry
        Inherits BasicUniquelyIdentified
        Public Property PumpSpec() As WaterPumpSpec

        Public Property Index As Integer = 0

        Public Overridable Property Head() As Double
            Get
                Return MyFRV.Second
            End Get
            Set(ByVal value As Double)
                ' The current flow rate is kept and the whole pair is replaced, so pair (10, 50)
                ' with Head set to 60 becomes (10, 60).
                InstallNewPair(value, Flowrate)
            End Set
        End Property

        Public Overridable Property Flowrate() As Double
            Get
                Return Me.MyFRV.First
            End Get
            Set(ByVal value As Double)
                Me.InstallNewPair(Me.Head, value)
            End Set
        End Property

        ''' <summary>
        ''' The pair at Index is read first, so Index must be inside the list. Remove and insert
        ''' share one UndoPack, so an undo reverts them as a single step. Each raises a spec event
        ''' that sets NeedsReload.
        ''' </summary>
        Private Sub InstallNewPair(ByVal h As Double, ByVal f As Double)
            Dim newFRV As Pair(Of Double, Double) = MakePair(f, h)
            Dim theList As IListWithUndo(Of Pair(Of Double, Double)) = PumpSpec.FlowrateVsHeadValues

            Dim oldPair As Pair(Of Double, Double) = theList(Index)
            Dim new_pack As New UndoPack("Changing flow rate vs. head values from " & ToString(oldPair) & " to " & ToString(newFRV) & ".")
            theList.RemoveAt(Index, new_pack)
            theList.Insert(Index, newFRV, new_pack)
        End Sub

        Private Overloads Shared Function ToString(ByVal pr As Pair(Of Double, Double)) As String
            Return ("(" & pr.First.ToString & ", " & pr.Second.ToString & ")")
        End Function

        Private ReadOnly Property MyFRV() As Pair(Of Double, Double)
            Get
                Dim theList As IListWithUndo(Of Pair(Of Double, Double)) = PumpSpec.FlowrateVsHeadValues

                ' An index at or past the end reads as (0, 0), so a row left over after a removal
                ' does not throw before the idle reload replaces it.
                If Index < theList.Count Then
                    Return _PumpSpec.FlowrateVsHeadValues(Index)
                Else
                    Return MakePair(0.0, 0.0)
                End If
            End Get
        End Property
        Public Sub New(ByVal forSpec As WaterPumpSpec, ByVal index As Integer)
            PumpSpec = forSpec
            Me.Index = index
        End Sub

    End Class

    ''' <summary>
    ''' Stands for a row not yet in the spec. Head and flow rate live in its own fields, and nothing
    ''' reaches the spec until Install is called.
    ''' </summary>
    Private Class NewFHEntry
        Inherits FHEntry

        Public Sub Install()
            ' Appends (flow rate, head) to the end of the list, ignoring Index. The add event sets
            ' NeedsReload, and the idle reload then replaces this row with a plain FHEntry.
            Me.PumpSpec.FlowrateVsHeadValues.Add(MakePair(Me.Flowrate, Me.Head))
        End Sub

        Private _head As Double
        Public Overrides Property Head() As Double
            Get
                Return Me._head
            End Get
            Set(ByVal value As Double)
                Me._head = value
            End Set
        End Property
        Private _flow As Double
        Public Overrides Property Flowrate() As Double
            Get
                Return Me._flow
            End Get
            Set(ByVal value As Double)
                Me._flow = value
            End Set
        End Property

        Public Sub New(ByVal forSpec As WaterPumpSpec, ByVal index As Integer)
            MyBase.New(forSpec, index)
        End Sub
    End Class

    ''' <summary>
    ''' Tells whether or not the values can be shown in Inverted order.
    ''' This is basically Head values first instead of Flowrate values first.
    ''' </summary>
    Public Property Inverted() As Boolean
        Get
            Dim headIndex As Integer = gridHeadVsFlow.Cols("Head").Index
            Dim flowIndex As Integer = gridHeadVsFlow.Cols("Flowrate").Index
            ' True when the Head column comes before the Flowrate column.
            Return (headIndex < flowIndex)
        End Get
        Set(ByVal value As Boolean)
            Dim headIndex As Integer = gridHeadVsFlow.Cols("Head").Index
            Dim flowIndex As Integer = gridHeadVsFlow.Cols("Flowrate").Index
            ' A move happens only if the current order differs from the one asked for. For
            ' example, with Flowrate at 1, Head at 2 and True asked, Move(1, 2) puts Flowrate
            ' after Head.
            If value AndAlso headIndex >= flowIndex OrElse _
               (Not value AndAlso headIndex <= flowIndex) Then
                If value Then
                    Me.gridHeadVsFlow.Cols.Move(flowIndex, headIndex)
                Else
                    Me.gridHeadVsFlow.Cols.Move(headIndex, flowIndex)
                End If
            End If
        End Set
    End Property

    Public Sub GrabFocus()

        gridHeadVsFlow.Focus()

    End Sub
#End Region

#Region "Implementation - Form stuff"
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridHeadVsFlow, True, True)
        ' This idle hook is removed on close, or by the handler itself once the form is disposed.
        AddHandler Application.Idle, AddressOf application_Idle
        gridHeadVsFlow.DataSource = myEntries
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Clearing a WithEvents field also detaches this form's handlers from the old spec's
        ' events.
        myPumpSpec = Nothing
        Me.NeedsReload = False
        gridHeadVsFlow.DataSource = GetType(FHEntry)
        RemoveHandler Application.Idle, AddressOf application_Idle

    End Sub

#End Region

#Region "Implementation"

    Private Sub application_Idle(ByVal sender As Object, ByVal args As EventArgs)
        If Me.IsDisposed Then
            RemoveHandler Application.Idle, AddressOf application_Idle
            Return
        End If
        ' New rows are installed before the rebuild, because ReloadValuesGrid clears myEntries and
        ' would drop them.
        If Me.NeedsReload Then
            ConvertAllNewEntries()
            ReloadValuesGrid()
            Me.NeedsReload = False
        End If
    End Sub

    Private Sub myPumpSpec_AddedHeadVsFlowrateValue(ByVal sender As WaterPumpSpec, ByVal args As ModifiedListWithUndoEventArgs(Of Pair(Of Double, Double))) Handles myPumpSpec.AddedFlowrateVsHeadValue
        ' Changes only set a flag, so the paired remove and insert from InstallNewPair lead to a
        ' single rebuild on the next idle.
        Me.NeedsReload = True
    End Sub

    Private Sub myPumpSpec_RemovedHeadVsFlowrateValue(ByVal sender As WaterPumpSpec, ByVal args As ModifiedListWithUndoEventArgs(Of Pair(Of Double, Double))) Handles myPumpSpec.RemovedFlowrateVsHeadValue
        Me.NeedsReload = True
    End Sub

    ''' <summary>
    ''' Creates one FHEntry per pair, with indices 0 to count - 1.
    ''' </summary>
    Private Sub ReloadValuesGrid()
        If myPumpSpec IsNot Nothing Then
            myEntries.Clear()
            For i As Integer = 0 To PumpSpec.FlowrateVsHeadValues.Count - 1
                myEntries.Add(New FHEntry(myPumpSpec, i))
            Next i
        End If
    End Sub

    Private Sub myEntries_CreateNewItem(ByVal sender As Object, ByRef item As FHEntry) Handles myEntries.CreateNewItem
        ' The new row's index is the current row count.
        item = New NewFHEntry(myPumpSpec, myEntries.Count)
    End Sub

    Private Sub ConvertAllNewEntries()
        Dim theRows As C1.Win.C1FlexGrid.RowCollection = gridHeadVsFlow.Rows

        ' Data rows start after the fixed header rows. TryCast skips ordinary FHEntry rows, so
        ' only uninstalled rows are appended.
        For i As Integer = theRows.Fixed To theRows.Count - 1
            Dim bd_ent As NewFHEntry = TryCast(C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of FHEntry)(gridHeadVsFlow, i), NewFHEntry)

            If bd_ent IsNot Nothing Then
                bd_ent.Install()
            End If
        Next i

    End Sub

    Private Sub gridHeadVsFlow_BeforeDeleteRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridHeadVsFlow.BeforeDeleteRow
        ' For a row held in the spec, the grid's own delete is cancelled, and the pair is removed
        ' from the spec instead. The removal event then marks the grid for reload. With Fixed = 1,
        ' grid row 3 is list index 2.
        Dim listIndex As Integer = e.Row - gridHeadVsFlow.Rows.Fixed
        ' A row at or past the list count is an uninstalled NewFHEntry, so the grid's own delete
        ' goes ahead for it.
        If listIndex < myPumpSpec.FlowrateVsHeadValues.Count Then
            e.Cancel = True

            myPumpSpec.FlowrateVsHeadValues.RemoveAt(listIndex)
        End If

    End Sub


    Private Sub gridHeadVsFlow_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridHeadVsFlow.BeforeEdit
        ' The row about to be edited becomes the grid's current row.
        gridHeadVsFlow.Row = e.Row
    End Sub

    Public Sub New()
        ' NeedsReload starts as False, so the first idle tick does not rebuild before a spec is
        ' assigned.
        NeedsReload = False

        InitializeComponent()
    End Sub

#End Region

End Class
End Namespace

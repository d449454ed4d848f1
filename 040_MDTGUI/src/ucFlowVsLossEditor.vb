' Provides a drop-down form for editing a water valve spec's list of head/flow-rate pairs in a
' grid. The grid binds to a list of row wrappers. Each wrapper reads its pair from the spec by
' index and writes an edit back as a remove plus an insert recorded in one undo pack. A row typed
' into the grid's new-item line keeps its values to itself until it is appended to the spec,
' either when the form's visibility changes or on an idle pass. The spec's add and remove events
' only set NeedsReload, and the idle handler then installs pending rows and rebuilds the wrapper
' list.
Imports System.ComponentModel
Imports Common.Util
Imports Common.Events.UtilFuncs
Imports Common.Databinding
Imports Common.Identified
Imports Common.Undoing


Partial Public Class ucFlowVsLossEditor
   Inherits C1.Win.C1Input.DropDownForm

   ''' <summary>
   ''' WithEvents, so the AddedHeadLossValue and RemovedHeadLossValue handlers below follow
   ''' whichever spec this holds.
   ''' </summary>
   Protected WithEvents myValveSpec As WaterValveSpec
   ''' <summary>
   ''' Set by the spec list events and cleared by the idle handler once the grid is rebuilt, and
   ''' also cleared on close.
   ''' </summary>
   Public Property NeedsReload As Boolean = False


#Region "HF entry grid"

   ''' <summary>
   ''' Stores only a position in the spec's HeadLossValues, not the pair itself, so after inserts or
   ''' removals the rows must be rebuilt to stay aligned.
   ''' </summary>
   Private Class HFEntry
      Inherits BasicUniquelyIdentified

      Public Property ValveSpec As WaterValveSpec

      Public Property Index As Integer = 0

      ''' <summary>
      ''' Setting either coordinate rebuilds the whole pair, taking the other coordinate's current
      ''' value.
      ''' </summary>
      Public Overridable Property Head() As Double
         Get
            Return MyFRV.First
         End Get
         Set(ByVal value As Double)
            InstallNewPair(value, Flowrate)
         End Set
      End Property

      Public Overridable Property Flowrate() As Double
         Get
            Return MyFRV.Second
         End Get
         Set(ByVal value As Double)
            InstallNewPair(Head, value)
         End Set
      End Property

      ''' <summary>
      ''' Both list changes share one UndoPack whose text names old and new pairs, e.g. changing
      ''' head from 2 to 3 at flow 5 gives "from (2, 5) to (3, 5)".
      ''' </summary>
      Private Sub InstallNewPair(ByVal h As Double, ByVal f As Double)
         Dim newPair As Pair(Of Double, Double) = MakePair(h, f)

         Dim specVals As IListWithUndo(Of Pair(Of Double, Double)) = ValveSpec.HeadLossValues
         Dim oldPair As Pair(Of Double, Double) = specVals(Index)

         Dim pack As New UndoPack("Changing head vs. flow rate values from " + ToString(oldPair) +
                                  " to " + ToString(newPair) + ".")
         specVals.RemoveAt(Index, pack)
         specVals.Insert(Index, newPair, pack)
      End Sub

      ''' <summary>
      ''' A shared overload taking a pair, formatting it as "(head, flow)" for the undo description.
      ''' </summary>
      Private Shared Function ToString(ByVal pr As Pair(Of Double, Double)) As String
         Return "(" + pr.First.ToString() + ", " + pr.Second.ToString() + ")"
      End Function

      ''' <summary>
      ''' Gives (0, 0) when Index is past the end of the list, e.g. a row still shown after a
      ''' removal and before the idle reload.
      ''' </summary>
      Private ReadOnly Property MyFRV() As Pair(Of Double, Double)
         Get
            Dim specVals As IListWithUndo(Of Pair(Of Double, Double)) = ValveSpec.HeadLossValues
            If Index < specVals.Count Then
               Return _ValveSpec.HeadLossValues(Index)
            Else
               Return MakePair(0.0, 0.0)
            End If
         End Get
      End Property

      Public Sub New(ByVal forSpec As WaterValveSpec, ByVal index As Integer)
         MyBase.New()
         Me.ValveSpec = forSpec
         Me.Index = index
      End Sub

   End Class

   ''' <summary>
   ''' Backs the grid's new-item row with its own fields, so typing into it does not touch the spec
   ''' until Install runs.
   ''' </summary>
   Private Class NewHFEntry
      Inherits HFEntry

#Region "Implementation"

      Private _head As Double
      Private _flow As Double
#End Region

      ''' <summary>
      ''' Appends at the end of the list regardless of Index.
      ''' </summary>
      Public Sub Install()
         ValveSpec.HeadLossValues.Add(MakePair(Head, Flowrate))
      End Sub

      Public Overrides Property Head() As Double
         Get
            Return _head
         End Get
         Set(ByVal value As Double)
            _head = value
         End Set
      End Property

      Public Overrides Property Flowrate() As Double
         Get
            Return _flow
         End Get
         Set(ByVal value As Double)
            _flow = value
         End Set
      End Property


      Public Sub New(ByVal forSpec As WaterValveSpec, ByVal index As Integer)
         MyBase.New(forSpec, index)
      End Sub

   End Class

   ''' <summary>
   ''' Grid data source with one HFEntry per spec pair, plus any NewHFEntry the grid has created for
   ''' its add row.
   ''' </summary>
   Private WithEvents myEntries As New UIDObservableKeyedBindingList(Of HFEntry)

#End Region

   ''' <summary>
   ''' Assigning rebuilds the rows at once; assigning Nothing keeps the rows already shown.
   ''' </summary>
   Public Property ValveSpec() As WaterValveSpec
      Get
         Return myValveSpec
      End Get
      Set(ByVal value As WaterValveSpec)
         myValveSpec = value
         ReloadValuesGrid()
      End Set
   End Property

   Public Sub GrabFocus()
      gridFlowVsLoss.Focus()
   End Sub


   Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
      MyBase.OnLoad(e)

      DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridFlowVsLoss, True, True)
      ' Removed again in OnFormClosed, so the idle reload only runs while the form is open.
      AddHandler Application.Idle, AddressOf application_Idle
      gridFlowVsLoss.DataSource = myEntries
   End Sub

   Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
      MyBase.OnFormClosed(e)
      ' Clearing the WithEvents field detaches the spec handlers, so later list changes no longer
      ' set NeedsReload.
      myValveSpec = Nothing
      NeedsReload = False
      gridFlowVsLoss.DataSource = GetType(HFEntry)  ' This prevents a changed value after closing from messing up the undo manager.
      RemoveHandler Application.Idle, AddressOf application_Idle
   End Sub


   Private Sub application_Idle(ByVal sender As Object, ByVal args As System.EventArgs)
      If NeedsReload Then
         ' Pending new rows are installed first, because the reload clears the list and would
         ' otherwise drop their values.
         ConvertAllNewEntries()
         ReloadValuesGrid()
         NeedsReload = False
      End If
   End Sub


#Region "Spec listeners"

   Private Sub myValveSpec_AddedHeadVsFlowrateValue(ByVal sender As WaterValveSpec, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of Pair(Of Double, Double))) Handles myValveSpec.AddedHeadLossValue
      NeedsReload = True
   End Sub

   Private Sub myValveSpec_RemovedHeadVsFlowrateValue(ByVal sender As WaterValveSpec, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of Pair(Of Double, Double))) Handles myValveSpec.RemovedHeadLossValue
      NeedsReload = True
   End Sub

#End Region


   ''' <summary>
   ''' Rebuilds from scratch: a spec with three pairs yields entries with Index 0, 1 and 2.
   ''' </summary>
   Private Sub ReloadValuesGrid()
      If myValveSpec IsNot Nothing Then
         myEntries.Clear()

         Dim specEntries As Common.Collections.IList(Of Pair(Of Double, Double)) = myValveSpec.HeadLossValues
         For index = 0 To specEntries.Count - 1
            myEntries.Add(New HFEntry(myValveSpec, index))
         Next
      End If
   End Sub

   Private Sub myEntries_CreateNewItem(ByVal sender As Object, ByRef item As HFEntry) Handles myEntries.CreateNewItem
      ' Uses the current row count as the index, which is the position the pair takes once
      ' appended.
      item = New NewHFEntry(myValveSpec, myEntries.Count)
   End Sub

   Private Sub me_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
      ' Showing or hiding the drop-down commits any pending new rows to the spec.
      ConvertAllNewEntries()
   End Sub

   Private Sub ConvertAllNewEntries()
      With gridFlowVsLoss.Rows
         ' Starts after the fixed header rows; TryCast skips rows bound to ordinary HFEntry items.
         For rowIndex As Integer = .Fixed To .Count - 1
            Dim row As NewHFEntry = TryCast(C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of HFEntry)(gridFlowVsLoss, rowIndex), NewHFEntry)
            If row IsNot Nothing Then
               row.Install()
            End If
         Next
      End With
   End Sub


#Region "Grid delete functions"

   Private Sub gridHeadVsFlow_BeforeDeleteRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridFlowVsLoss.BeforeDeleteRow
      ' The grid's own deletion is cancelled and the pair is removed from the spec instead. The
      ' rows then catch up on the idle reload triggered by the removal event.
      e.Cancel = True
      Dim deleteRowIndex As Integer = e.Row
      ' Maps a grid row to a list index, e.g. row 3 with one fixed row removes index 2.
      myValveSpec.HeadLossValues.RemoveAt(deleteRowIndex - gridFlowVsLoss.Rows.Fixed)
   End Sub

   Private Sub gridHeadVsFlow_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridFlowVsLoss.BeforeEdit
      ' Makes the edited row current before the editor opens.
      gridFlowVsLoss.Row = e.Row
   End Sub

#End Region

   Public Sub New()
      MyBase.New()
      InitializeComponent()
   End Sub

End Class

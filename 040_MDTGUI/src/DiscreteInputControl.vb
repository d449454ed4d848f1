' Edits the value and probability entries of a discrete distribution in a grid. The control wraps
' the given distribution, or a new empty one, and binds its entry list to the grid when loaded.
' Every change to that list redraws both the base error markers and per-row markers, and each row
' is checked through Test. Mouse movement shows column descriptions from a shared table, and
' Ctrl+V turns tab-separated clipboard lines into new entries.
Option Compare Binary
Option Explicit On
Option Infer Off
Option Strict On

Imports System.ComponentModel
Imports Common.Util
Imports Common.Distributions
Imports Common.Logging
Imports Common.Windows

''' <summary>
''' Control for inputing values of a <see cref="Discrete"/> distribution.
''' </summary>
''' <remarks></remarks>
Public Class DiscreteInputControl
  Inherits Common.Distributions.GUI.DistributionInputControl

#Region " CONSTANTS "

  ''' <summary>
  ''' Column name to tooltip text lookup used by the grid's mouse-move handler; it is filled once by
  ''' the shared constructor and exposed only through the read-only interface.
  ''' </summary>
  Private Shared ReadOnly DD_PROP_DESC As Common.Collections.IReadOnlyDictionary(Of String, String)

#End Region

#Region " SHARED "

  Public Shared ReadOnly DIST_TYPE As Type = GetType(Discrete)

#End Region

#Region " CONSTRUCTORS "

  Shared Sub New()

    Dim propDescs As New Common.Collections.Dictionary(Of String, String)
    propDescs.Add("Value", "The values possible from the discrete distribution.")
    propDescs.Add("Probability", "The probabilities associated with each value of the distribution.")
    DD_PROP_DESC = propDescs

  End Sub
  ''' <summary>
  ''' The base control receives the distribution first, and myDiscDist is then recovered from the
  ''' base's myDist by cast, so both fields refer to the object the base stores.
  ''' </summary>
  Public Sub New(Optional initDist As Discrete = Nothing)
    MyBase.New(If(initDist, New Discrete()))

    'This call is required by the Windows Form Designer.
    Me.InitializeComponent()

    'add any initialization after the InitializeComponent() call.
    Me.myDiscDist = DirectCast(Me.myDist, Discrete)

  End Sub

#End Region

#Region " PROPERTIES "

  Protected WithEvents myDiscDist As Discrete
  Public ReadOnly Property Distribution As Discrete
    Get
      Return myDiscDist
    End Get
  End Property

#End Region

#Region " METHS "

  Public Overrides Function CheckAllInput() As Log
    Return myDiscDist.CheckDistribution
  End Function

#End Region

#Region " EVENT HANDLERS "

  Public Overrides Sub UpdateAllErrorIndicators()

    MyBase.UpdateAllErrorIndicators()
    Me.UpdateRowErrorIndicators()

  End Sub
  Protected Overrides Sub OnLoad(e As System.EventArgs)

    MyBase.OnLoad(e)

    ' The list handler is attached only after binding and the first error refresh, so that setup
    ' does not trigger a second refresh through the event.
    Me.DiscreteEntryBindingSource.DataSource = Me.myDiscDist.Entries

    DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(Me.gridValues, True, True)
    C1Common.FlexGrid.UtilFuncs.ManageRowIndices(Me.gridValues, -1, -1, Integer.MinValue)
    Me.UpdateAllErrorIndicators()
    AddHandler Me.DiscreteEntryBindingSource.ListChanged, AddressOf Me.entrySource_ListChanged

  End Sub
  Protected Overridable Sub UpdateRowErrorIndicators()

    ' The grid helper calls Test for each row's DiscreteEntry and marks that row from the returned
    ' log.
    C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of DiscreteEntry)(Me.gridValues, AddressOf Me.Test, True, False)

  End Sub
  Protected Overrides Sub ClearErrorIndicators()

    MyBase.ClearErrorIndicators()
    C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridValues, True, False)

  End Sub
  Protected Function Test(entry As DiscreteEntry) As Log

    Return entry.VerifyUsability(Nothing)

  End Function

  Private Sub entrySource_ListChanged(sender As Object, e As ListChangedEventArgs)

    ' Only these change types refresh the markers; other notifications, such as
    ' property-descriptor changes, are ignored.
    Select Case e.ListChangedType
      Case ListChangedType.ItemAdded,
          ListChangedType.ItemChanged,
          ListChangedType.ItemDeleted,
          ListChangedType.ItemMoved,
          ListChangedType.Reset
        Me.UpdateAllErrorIndicators()
    End Select

  End Sub
  Private Sub gridValues_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridValues.MouseMove

    C1Common.UtilFuncs.HandleAllToolTip(Me.gridValues, DD_PROP_DESC, Me.toolTip, 13, e, True, False, True, 8, True)

  End Sub
  Private Sub gridValues_KeyDown(sender As Object, e As KeyEventArgs) Handles gridValues.KeyDown

    Dim isCTRL As Boolean = e.Control
    Dim keyData As Keys = e.KeyData
    ' KeyData must equal exactly Ctrl+V, so Ctrl+Shift+V or other modifiers do not paste.
    If e.KeyData = (Keys.V Or Keys.Control) Then

      Dim clipData As Object = Clipboard.GetData(DataFormats.Text)
      If clipData Is Nothing Then Return
      ' CRLF is folded to LF before splitting so Windows and Unix line endings both work, and
      ' blank lines are dropped.
      Dim strArray() As String = clipData.ToString().Replace(vbCrLf, vbLf).Split(New String() {vbLf}, StringSplitOptions.RemoveEmptyEntries)
      For Each str As String In strArray
        ' Empty fields are removed, so a line starting with a tab shifts its second field into the
        ' value position, and a line holding only tabs adds an entry with value 0 and probability
        ' 1.
        Dim strArray2() As String = str.Split(New String() {vbTab}, StringSplitOptions.RemoveEmptyEntries)
        Dim value As Double = 0
        Dim probability As Double = 1
        ' For example, "3.5<tab>25%" gives value 3.5, probability 0.25; "2" alone gives
        ' probability 1; "abc<tab>0.5" is skipped.
        If strArray2.Length > 0 AndAlso Not Double.TryParse(strArray2(0), value) Then
          ' we've got a string that does not represent a value so skip it
          Continue For
        End If
        If strArray2.Length > 1 Then
          Dim probStr As String = strArray2(1)
          Dim probDivisor As Double = 1
          ' Trim lets trailing spaces follow the percent sign; TrimEnd strips the sign and spaces
          ' before parsing, and the divisor of 100 turns "25%" into 0.25.
          If strArray2(1).Trim.EndsWith("%"c) Then
            probStr = strArray2(1).TrimEnd("%"c, " "c)
            probDivisor = 100
          End If
          If Not Double.TryParse(probStr, probability) Then
            ' An unparsable probability falls back to 1 without applying the percent divisor.
            probability = 1
          Else
            probability = probability / probDivisor 'Percent adjust back down
          End If
        End If
        Dim NewItem As New DiscreteEntry(value, probability)
        Me.myDiscDist.Entries.Add(NewItem)
      Next
    End If

  End Sub

#End Region

End Class

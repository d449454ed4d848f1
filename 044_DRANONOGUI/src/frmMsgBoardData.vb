Imports ChartFX.WinForms
Imports Common.Util

Imports SOLLENIX.FrontEnd.Managed

''' <summary>
'''   Plots the numeric values of matching message board messages
'''   on a chart as they arrive.
''' </summary>
Public Class frmMsgBoardData
  Inherits TMOForm

#Region " Properties & Variables "

  Public Property DataTag As String
  Public Property SenderType As String
  Public Property SenderID As ULong

  Private _subscription As MMessageBoard.Subscription = Nothing

#End Region ' Properties & Variables


#Region " From & Form Elements Management "

  ''' <summary>
  '''   Loads form elements with values.
  ''' </summary>
  Protected Overrides Sub OnLoad(ByVal e As EventArgs)
    MyBase.OnLoad(e)

    _subscription = MMessageBoard.Subscribe(AddressOf TestMessage, _
                                            AddressOf ProcessMessage)

    ' Starts each load from an empty chart so appended points begin at index 0.
    chrtData.Data.Clear()
  End Sub

  Private Sub frmMsgBoardData_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
    ' Stops further callbacks, since ProcessMessage posts to this form and cannot do so once the
    ' window is gone.
    MMessageBoard.Unsubscribe(_subscription)
    _subscription = Nothing
  End Sub

#End Region ' From & Form Elements Management


#Region " Message Board Functions "

  Protected Overridable Function TestMessage(ByVal msgID As MMessageBoard.MessageIdentifier) As Boolean
    If Not String.IsNullOrEmpty(DataTag) AndAlso _
       Not msgID.Tag() = DataTag Then
      Return False
    End If

    If Not String.IsNullOrEmpty(SenderType) AndAlso _
       Not msgID.SenderType() = SenderType Then
      Return False
    End If

    ' A SenderID of 0 means any sender, just as an empty DataTag or SenderType accepts any value.
    If SenderID > 0 AndAlso _
       msgID.Sender() <> SenderID Then
      Return False
    End If

    Return True
  End Function

  Protected Overridable Function ProcessMessage(ByVal msg As MMessageBoard.Message) As Boolean
    ' Only the value parse runs on the caller's thread, so a bad message throws from here;
    ' BeginInvoke posts the chart update to the form's UI thread, which needs the window handle to
    ' still exist.
    BeginInvoke(New Common.Util.UtilFuncs.UnarySub(Of Double)(AddressOf AppendDataPoint), ExtractValue(msg))

    Return True
  End Function

  Protected Overridable Function ExtractValue(ByVal fromMsg As MMessageBoard.Message) As Double
    Dim val As Double = 0.0
    ' Parsing follows the current culture's number format.
    If Not Double.TryParse(fromMsg.Text(), val) Then
      Throw New ArgumentException("Unable to cast message contents """ & fromMsg.Text() & """ to a double precision number.")
    End If

    Return val
  End Function

  Protected Overridable Sub AppendDataPoint(ByVal msgValue As Double)
    ' Grows series 0 by one point and writes the new last index; e.g. with 3 points, Points
    ' becomes 4 and the value goes to Y(0, 3).
    With chrtData.Data
      Dim i As Integer = .Points
      .Points = i + 1
      .Y(0, i) = msgValue
    End With
  End Sub

#End Region ' Message Board Functions


#Region " Overrides "

  ''' <summary>
  '''   Gets the help topic that should be displayed when the user requests
  '''   help on this form.
  ''' </summary>
  ''' <value>The topic's filename.</value>
  Protected Overrides ReadOnly Property HelpTopic() As String
    Get
      Return "ConvergencePlot.html"
    End Get
  End Property

#End Region ' Overrides

  ''' <summary>
  ''' Initializes a new instance of the <see cref="frmMsgBoardData" /> class 
  ''' with no parent and default arguments.
  ''' </summary>
  Public Sub New()
    MyBase.New(Nothing, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), New TMOForm.NullChangeSaver()))

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

  End Sub

  ''' <summary>
  ''' Initializes a new instance of the <see cref="frmMsgBoardData" /> class 
  ''' with the given parent and arguments.
  ''' </summary>
  ''' <param name="parent">The parent of this control.</param>
  Public Sub New(ByVal parent As Form, ByVal dataTag As String, _
                 Optional ByVal senderType As String = "", _
                 Optional ByVal senderID As ULong = 0)
    MyBase.New(parent, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), New TMOForm.NullChangeSaver()))

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    Me.DataTag = dataTag
    Me.SenderType = senderType
    Me.SenderID = senderID
  End Sub

End Class

''' <summary>
''' Keeps a head and a flowrate as Doubles and binds each to its text box on load, so validated text
''' updates the property.
''' </summary>
Public Class ucEnterHeadVsFlowValues

  ''' <summary>
  ''' Values set before load are what the text boxes first show.
  ''' </summary>
  Private _head As Double = 0.0
  Private _flow As Double = 0.0

  Public Property Head() As Double
    Get
      Return _head
    End Get
    Set(ByVal value As Double)
      _head = value
    End Set
  End Property

  Public Property Flowrate() As Double
    Get
      Return _flow
    End Get
    Set(ByVal value As Double)
      _flow = value
    End Set
  End Property

  Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
    MyBase.OnLoad(e)

    ' Formatting is on so the text converts to and from Double.
    txtHead.DataBindings.Add(New Binding("Text", Me, "Head", True))
    txtFlowrate.DataBindings.Add(New Binding("Text", Me, "Flowrate", True))

  End Sub

End Class

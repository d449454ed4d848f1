Imports System.IO
Imports System.Text
Imports System.Xml
Imports C1.Win.C1Command
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1SplitContainer

Namespace Command
''' <summary>
''' Utility functions for handling general operations
''' for the Command dll.
''' </summary>
Public NotInheritable Class UtilFuncs

  ''' <summary>
  ''' Private constructor: no class level instantiation allowed.
  ''' </summary>
  Private Sub New()

  End Sub

#Region "C1DockingTab"

  ''' <summary>
  ''' Extracts docking tab layout from a form
  ''' </summary>
  ''' <param name="forForm"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function ExtractDockingTabLayout(ByVal forForm As Form) As String
    ' The capacity is only a starting size; the stream grows if the saved layout is larger.
    Dim wMemStream As New IO.MemoryStream(4096)

    ' Extract the docking tab layout for specified form
    C1DockingTab.SaveLayout(forForm, wMemStream)

    ' Read the docking tab layout XML data from the stream
    wMemStream.Position = 0
    ' The reader starts at the stream's current position, so the reset above is needed. It decodes
    ' as UTF-8 by default, which matches the UTF-8 bytes that ApplyDockingTabLayout builds.
    Dim wStreamReader As New IO.StreamReader(wMemStream)
    Return wStreamReader.ReadToEnd
  End Function

  ''' <summary>
  ''' Apply extracted docking tab layout to a form
  ''' </summary>
  ''' <param name="forForm"></param>
  ''' <param name="layout"></param>
  ''' <remarks></remarks>
  Public Shared Sub ApplyDockingTabLayout(ByVal forForm As Form, ByVal layout As String)
    ' A stream built from a byte array starts at position 0, so RestoreLayout reads the whole
    ' layout without a seek.
    Dim wMemStream As New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(layout))
    C1DockingTab.RestoreLayout(forForm, wMemStream)
  End Sub

#End Region

#Region "C1Split Container"

  ''' <summary>
  ''' Looks for SplitContainers on the specified form
  ''' and serializes their state.
  ''' </summary>
  ''' <param name="forForm"></param>
  ''' <returns></returns>
  ''' <remarks>Returned data can be applied with the ApplySplitPanelLayout() method.</remarks>
  Public Shared Function ExtractSplitPanelLayout(forForm As Form) As String
    ' Declare a local XML doc to serialize into
    Dim wXmlDoc As New XmlDocument()

    ' Create the root node
    Dim wAllScNode As XmlElement = wXmlDoc.CreateElement("AllSplitContainers")
    ' ApplySplitPanelLayout reaches the containers through FirstChild.FirstChild, so the root must
    ' be the document's first node.
    wXmlDoc.AppendChild(wAllScNode)

    ' This wrapper must stay the root's first child, because the apply step looks for it in that
    ' place.
    Dim wScNode As XmlElement = wXmlDoc.CreateElement("SplitContainers")
    wAllScNode.AppendChild(wScNode)

    ' Search for split containers within the form and add their layout xml node
    For Each wControl As Control In forForm.Controls
      ' Only the form's top-level controls are walked here. The recursion finds nested containers
      ' and adds them all as flat siblings under the same wrapper.
      LoadSplitPanelLayout(wControl, wScNode)
    Next wControl

    ' Done: extract the xml string
    Dim wRet As String
    Using wStringWriter As StringWriter = New StringWriter()
      Using wXmlTextWriter As XmlTextWriter = New XmlTextWriter(wStringWriter)
        wXmlTextWriter.Formatting = Formatting.Indented
        wXmlTextWriter.Indentation = 4
        ' After writing the xml contents to the text writer,
        ' the text writer can be used to get the xml string.
        wXmlDoc.WriteTo(wXmlTextWriter)
        ' Flush it.
        wXmlTextWriter.Flush()
        ' Read the builder only after the flush above, or buffered output could be missing from
        ' the string.
        wRet = wStringWriter.GetStringBuilder().ToString()
      End Using
    End Using

    Return wRet
  End Function

  ''' <summary>
  ''' Applies layout stored by ExtractSplitPanelLayout to
  ''' the specified form.
  ''' </summary>
  ''' <param name="forForm"></param>
  ''' <param name="layout"></param>
  ''' <remarks>Layout string must have been obtained by the
  ''' ExtractSplitPanelLayout()</remarks>
  Public Shared Sub ApplySplitPanelLayout(forForm As Form, layout As String)
    ' Parse the data into an xml doc
    Dim wXmlDoc As New XmlDocument()
    ' Malformed or empty text throws an XmlException before any panel is touched. Whitespace from
    ' the indented output is dropped because PreserveWhitespace defaults to False.
    wXmlDoc.LoadXml(layout)

    ' Apply the layout contained in the xml doc
    Dim wScNode As XmlNode = wXmlDoc.FirstChild.FirstChild

    ' Each child is expected to be a SplitContainer element with a Name attribute.
    For Each wUnknown As XmlNode In wScNode
      ' This calls the private (Form, XmlNode) overload.
      ApplySplitPanelLayout(forForm, wUnknown)
    Next wUnknown
  End Sub


  ''' <summary>
  ''' Finds a split container with the required name in a form
  ''' then applies the required spitter panel settings in the
  ''' XML node provided.
  ''' </summary>
  ''' <param name="inFrm"></param>
  ''' <param name="scNode"></param>
  ''' <remarks></remarks>
  Private Shared Sub ApplySplitPanelLayout(inFrm As Form, scNode As XmlNode)
    ' Find the split container for this node
    Dim wAttr As XmlAttribute = scNode.Attributes("Name")

    ' A container node without a Name attribute is skipped without any error.
    If wAttr IsNot Nothing Then
      Dim wSCName As String = wAttr.Value
      ' If two containers share a name, every node with that name is applied to the first one
      ' found depth-first.
      Dim wSplitCont As C1SplitContainer = FindSplitContainer(inFrm, wSCName)

      ' If splitter panels cannot be found then bail
      If wSplitCont IsNot Nothing Then
        ' Apply the layout setting for each panel
        For Each wUnknown As XmlNode In scNode
          ' Make sure it has an attribute with the panel name
          Dim wPanAttr As XmlAttribute = wUnknown.Attributes("Name")

          If wPanAttr IsNot Nothing Then
            ' Get the panel from the attribute's name
            Dim wPanName As String = wPanAttr.Value
            ' A panel node whose name matches no panel in this container is skipped.
            Dim wCp As C1SplitterPanel = FindSplitterPanel(wSplitCont, wPanName)

            ' If the panel was found then apply the layout
            If wCp IsNot Nothing Then
              ApplySplitPanelLayout(wUnknown, wCp)
            End If
          End If
        Next wUnknown
      End If
    End If
  End Sub

  ''' <summary>
  ''' Applies panel settings found in the xml node to the
  ''' respective splitter panel.
  ''' </summary>
  ''' <param name="panNode"></param>
  ''' <param name="panel"></param>
  ''' <remarks>
  ''' A single panel node has the following basic structure:
  ''' 
  ''' <SplitterPanel Name="...">
  '''  <Size>{Width=0, Height=0}</Size>
  '''  <Collapsed>True/False</Collapsed>
  '''  </SplitterPanel>
  ''' </remarks>
  Private Shared Sub ApplySplitPanelLayout(panNode As XmlNode, panel As C1SplitterPanel)
    ' Extract the size and collapsed status of this panel from the node
    Dim wSizeNode As XmlNode = Nothing
    ' Only the first Size child and the first Collapsed child are used, in any order. Matching on
    ' LocalName ignores any namespace prefix.
    Dim wCollNode As XmlNode = Nothing
    For Each wChild As XmlNode In panNode.ChildNodes
      If wSizeNode Is Nothing AndAlso wChild.LocalName = "Size" Then
        wSizeNode = wChild
      ElseIf wCollNode Is Nothing AndAlso wChild.LocalName = "Collapsed" Then
        wCollNode = wChild
      End If
    Next

    ' Apply the size
    If wSizeNode IsNot Nothing Then
      ' Parse the inner text to get the desired width/height parameters
      Dim wSplitStr As String() = wSizeNode.InnerText.Replace("Height", "").Replace("Width",
          "").Replace("{", "").Replace("}", "").Replace("=", "").Split(","c)

      ' For example, "{Width=204, Height=170}" becomes "204", " 170". Integer.TryParse accepts the
      ' leading space, giving 204 and 170.
      Dim wW As Integer = -1
      Dim wH As Integer = -1
      ' A failed TryParse leaves 0 in the variable. Resetting to -1 makes an unreadable part leave
      ' that dimension unchanged instead of zeroing it.
      If wSplitStr.Length > 0 AndAlso Not Integer.TryParse(wSplitStr(0), wW) Then wW = -1
      If wSplitStr.Length > 1 AndAlso Not Integer.TryParse(wSplitStr(1), wH) Then wH = -1

      ' Apply width/height parameters
      If wW >= 0 Then panel.Width = wW
      ' A zero value is applied, while negative or missing values are not. Width is set before
      ' height.
      If wH >= 0 Then panel.Height = wH
    End If

    ' Apply collapse state
    If wCollNode IsNot Nothing Then
      Dim wC As Boolean = False
      ' Text that cannot be parsed counts as not collapsed, so a present but bad node expands the
      ' panel.
      If Not Boolean.TryParse(wCollNode.InnerText, wC) Then wC = False
      panel.Collapsed = wC
    End If
  End Sub

  ''' <summary>
  ''' Finds a splitter panel in the provided split container.
  ''' </summary>
  ''' <param name="splitCont"></param>
  ''' <param name="panName"></param>
  ''' <returns></returns>
  Private Shared Function FindSplitterPanel(splitCont As C1SplitContainer, panName As String) As C1SplitterPanel

    For Each wC As C1SplitterPanel In splitCont.Panels

      ' The first panel with a matching name wins.
      If wC.Name = panName Then
        Return wC
      End If

    Next wC

    ' Callers treat Nothing as "skip this panel".
    Return Nothing
  End Function

  ''' <summary>
  ''' Searches inside the provided control (and its children/grand children; recursively) for a split 
  ''' control with the specified name.  If found then returns it, otherwise returns nothing.
  ''' </summary>
  ''' <param name="inCont"></param>
  ''' <param name="scName"></param>
  ''' <returns>C1SplitContainer if found; nothing otherwise.</returns>
  Private Shared Function FindSplitContainer(inCont As Control, scName As String) As C1SplitContainer
    ' Search recursively in the control's children for requested split container
    For Each wChild As Control In inCont.Controls
      Dim wSC As C1SplitContainer = TryCast(wChild, C1SplitContainer)

      ' Each child is tested before its own descendants, and earlier siblings are tested before
      ' later ones. The control passed in is never tested itself.
      If wSC IsNot Nothing AndAlso wSC.Name = scName Then
        ' If the child is the required split container then return it
        Return wSC
      End If

      Dim wRet As C1SplitContainer = FindSplitContainer(wChild, scName)

      If wRet IsNot Nothing Then
        Return wRet
      End If

    Next wChild

    ' Nothing means no descendant has the name, and the caller then ignores that node.
    Return Nothing
  End Function

  ''' <summary>
  ''' Searches inside the provided control (and its children/grand children; recursively) for 
  ''' C1SplitContainers. Then extracts the panel size and visibility information from them and 
  ''' attaches the xml nodes needed to store these settings to the provided node.
  ''' </summary>
  ''' <param name="ofCont"></param>
  ''' <param name="withinNode"></param>
  Private Shared Sub LoadSplitPanelLayout(ofCont As Control, withinNode As XmlElement)

    ' Validate arguments
    If ofCont Is Nothing Then
      ' A Nothing control adds no output.
      Exit Sub
    End If

    ' First, attach the split container layout
    Dim wSplt As C1SplitContainer = TryCast(ofCont, C1SplitContainer)
    If wSplt IsNot Nothing Then
      ' This resolves to the C1SplitContainer overload. The loop below still visits this
      ' container's children, so split containers inside its panels are written too.
      LoadSplitPanelLayout(wSplt, withinNode)
    End If

    ' Finally, search recursively in the control's children for other split containers
    For Each wChild As Control In ofCont.Controls
      LoadSplitPanelLayout(wChild, withinNode)
    Next
  End Sub

  ''' <summary>
  ''' Load the specified C1SplitContainer's layout information as an XML node.
  ''' </summary>
  ''' <param name="cont">split container to load.</param>
  ''' <param name="withinNode">node to embed into</param>
  ''' <remarks></remarks>
  Private Shared Sub LoadSplitPanelLayout(cont As C1SplitContainer, withinNode As XmlElement)

    ' New nodes must come from the same owning document as withinNode, or AppendChild throws.
    Dim wXmlDoc As XmlDocument = withinNode.OwnerDocument
    Dim wSplitterNode As XmlElement = wXmlDoc.CreateElement("SplitContainer")
    withinNode.AppendChild(wSplitterNode)
    Dim wNameAttr As XmlAttribute = wXmlDoc.CreateAttribute("Name")
    wNameAttr.Value = cont.Name
    wSplitterNode.Attributes.Append(wNameAttr)

    ' Iterate the panels and build the xml node stream
    For Each wSplitPan As C1SplitterPanel In cont.Panels
      Dim wItem As XmlElement = wXmlDoc.CreateElement("SplitterPanel")
      wSplitterNode.AppendChild(wItem)
      Dim wNameAttr2 As XmlAttribute = wXmlDoc.CreateAttribute("Name")
      wNameAttr2.Value = wSplitPan.Name
      wItem.Attributes.Append(wNameAttr2)

      ' Append the split panel's size node
      Dim wSizeNode As XmlElement = wXmlDoc.CreateElement("Size")
      wItem.AppendChild(wSizeNode)
      ' Size is a structure, so the adjustments below change this copy and not the panel.
      Dim wSz As Size = wSplitPan.Size

      ' Pump this up by the respective splitter component. Else, when we 
      ' re-apply the layout, the size parameter would be off because 
      ' splitter panel does not account for the header or splitter width.
      wSz.Height += cont.HeaderHeight
      ' For example, a 200x150 panel docked Left, with HeaderHeight 20 and SplitterWidth 4, is
      ' saved as {Width=204, Height=170}. The header is always added to the height.
      If wSplitPan.Dock = PanelDockStyle.Top OrElse wSplitPan.Dock = PanelDockStyle.Bottom Then
        wSz.Height += cont.SplitterWidth
      Else
        wSz.Width += cont.SplitterWidth
      End If

      ' Size.ToString yields "{Width=..., Height=...}", which is the form the apply step strips
      ' and parses.
      wSizeNode.InnerText = wSz.ToString

      ' Append the split panel's collapsed state
      Dim wCollNode As XmlElement = wXmlDoc.CreateElement("Collapsed")
      wItem.AppendChild(wCollNode)
      ' This writes "True" or "False", which Boolean.TryParse reads back.
      wCollNode.InnerText = wSplitPan.Collapsed.ToString

    Next wSplitPan
  End Sub

#End Region

End Class

End Namespace

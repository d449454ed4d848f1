''' <summary>
''' Represents a form to display during the initialization of the project.
''' </summary>
''' <remarks>
''' Should be safe to show in a separate thread while initialization takes place in that thread.
''' </remarks>
Public Class frmSplashScreen

#Region "Implementation"

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region 'Implementation

#Region "Overrides"

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' If the product name lacks this prefix, it is shown unchanged.
        labAppTitle.Text =
            My.Application.Info.ProductName.Replace("Technology Management Optimization -", "")

        Dim v = My.Application.Info.Version
        labVersion.Text = String.Format(labVersion.Text, v.Major, v.Minor, v.Build, v.Revision)

        'change parents if necessary
        ChangeParent(labVersion, pbMainImage)
        ChangeParent(labAppTitle, pbMainImage)
        ChangeParent(pbDravotix, pbMainImage)
    End Sub

#End Region 'Overrides

#Region "Methods"

    Private Sub ChangeParent(ofChild As Control, toPrnt As Control)
        'change the child's parent, keeping its position on screen
        Dim loc = PointToScreen(ofChild.Location)
        loc = toPrnt.PointToClient(loc)
        ofChild.Parent = toPrnt
        ofChild.Location = loc

        'make background transparent
        ofChild.BackColor = Color.Transparent
    End Sub

#End Region 'Methods

End Class

Imports Common.GUI.Util
Imports Common.Logging
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports C1.Win.C1Command
Imports C1.Win.C1Chart
Imports System.Math
Imports Common
Imports Common.Logging.GUI
Imports Common.Exceptions
Imports Common.GUI.Chart3D

Partial Public Class ucProgressChart
    ''' <summary>
    ''' Refreshes the contents of the control.
    ''' </summary>
    ''' <remarks>
    ''' By default, this method calls RefreshChart to refresh the chart when the underlying model or
    ''' selection manager has been changed.  Derived classes may override this method to use another
    ''' mechanism for updating when the underlying data has changed.
    ''' </remarks>
    Public Overrides Sub RefreshContents()
        RefreshChart()
    End Sub

#Region "Overrides"

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        If Me.DesignMode() Then
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Every derived chart must override this. RefreshContents calls it, so a subclass that
    ''' does not override it throws on its first refresh.
    ''' </summary>
    Protected Overridable Sub RefreshChart()
        Throw New ApplicationError("Control type """ & Me.GetType.Name & """ has not overridden the ""RefreshChart"" method as is required by the ucProgressChart base class.")
    End Sub

    Protected Overridable Sub ResetTitle()
        ' Title is empty by default, so the header stays blank unless a derived class
        ' overrides Title.
        chrtProgress.Header.Text = Title
    End Sub

    Protected Overridable ReadOnly Property Title() As String
        Get
            Return ""
        End Get
    End Property

    Protected Overridable ReadOnly Property YLabel() As String
        Get
            Return ""
        End Get
    End Property
#End Region

#Region "Code"
    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
#End Region
End Class

Public Class TMOEchelonForm : Inherits TMOSOSForm

    ' Ref to our Echelon
    Protected WithEvents myEchelon As Echelon
    Protected WithEvents myParentNode As StructureNode


    ''' <summary>
    ''' Setting swaps listeners: they are removed while myEchelon still refers to the old echelon,
    ''' then added for the new one.
    ''' </summary>
    Public Overridable Property Echelon() As Echelon
        Get
            Return Me.myEchelon
        End Get
        Set(ByVal newEch As Echelon)
            ' remove existing listeners, if existing
            RemoveEchelonListeners()
            ' save ref to new ech
            myEchelon = newEch
            ' add listeners to new ech
            AddEchelonListeners()
        End Set
    End Property

    ' Returns the Echelon test class
    Public Overridable Function GetEchelonDataTester(ByVal ech As Echelon) As EchelonDataTester
        Return Nothing
    End Function

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        ' add listeners to newly loaded ech; any already added through the Echelon property are
        ' removed first
        RemoveEchelonListeners()
        AddEchelonListeners()
    End Sub

    ''' <summary>
    ''' Listeners are removed before myEchelon is cleared, since removal works on the current
    ''' reference.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        ' remove listeners from current ech
        RemoveEchelonListeners()
        ' clean up ref to current ech
        myEchelon = Nothing
        MyBase.OnFormClosed(e)
    End Sub


    ' Add any needed listeners to the myEchelon object
    Protected Overridable Sub AddEchelonListeners()
    End Sub

    ' Remove any listeners from myEchelon
    Protected Overridable Sub RemoveEchelonListeners()
    End Sub

    Protected Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Protected Sub New(ByVal ech As Echelon, _
                      ByVal parent As System.Windows.Forms.Form, _
                      ByVal utils As Utilities)
        MyBase.New(ech.SystemOfSystems, parent, utils)
        InitializeComponent()
        ' Assigned directly, not through Echelon, so no listeners are hooked until OnLoad. ech
        ' must not be Nothing.
        myEchelon = ech
        myParentNode = ech.ParentNode
    End Sub

End Class

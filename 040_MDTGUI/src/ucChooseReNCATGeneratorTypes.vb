Imports Common

Public Class ucChooseReNCATGeneratorTypes

    '#Of generators to switch on...
    Private WithEvents myGenTypes As New ComponentModel.BindingList(Of GeneratorEntry)
    'TYPES allowed
    'diesel|Natural Gas|Propane|Solar|Wind|Hydro


    Private _inputArgs As Serialization.ImporterExporterInputArgs

    ''' <summary>
    ''' Builds a fresh map from "subgrid/generator" to the chosen type: subgrid "A" with generator
    ''' "G1" gives the key "A/G1". Dictionary.Add throws on a repeated key.
    ''' </summary>
    Public ReadOnly Property GeneratorSelections() As Dictionary(Of String, String)
        Get
            Dim retDict As New Dictionary(Of String, String)(myGenTypes.Count)
            For Each p As GeneratorEntry In myGenTypes
                retDict.Add(p.Subgrid & "/" & p.GeneratorName, p.GeneratorType)
            Next
            Return retDict
        End Get
    End Property

    Private Class GeneratorEntry

        Public ReadOnly Property Subgrid As String

        Public ReadOnly Property GeneratorName As String


        Public Sub New(subGridName As String, genName As String)
            _Subgrid = subGridName
            _GeneratorName = genName
            ' Every row starts as "Natural Gas" until the user picks another type.
            GeneratorType = "Natural Gas"
        End Sub

        Public Property GeneratorType As String
    End Class

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' The grid is bound to the entry type before the list is filled, then to the filled list.
        gridGenTypes.DataSource = GetType(GeneratorEntry)
        BuildGenTypesList()
        gridGenTypes.DataSource = myGenTypes

        ' The combo list limits the GeneratorType column to these six choices.
        With gridGenTypes.Cols("GeneratorType")
            .ComboList = "Diesel|Natural Gas|Propane|Solar|Wind|Hydro"
        End With
    End Sub

    Private Sub BuildGenTypesList()

        For Each s In _inputArgs.Messages
            ' The message Tag becomes the subgrid and the message text becomes the generator name;
            ' a Nothing Tag would fail on ToString.
            Dim E As New GeneratorEntry(s.Tag.ToString, s.Message)
            myGenTypes.Add(E)
        Next
    End Sub


    Sub New(args As Serialization.ImporterExporterInputArgs)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _inputArgs = args
    End Sub
End Class

' Holds the outcome of an upgrade run: baseline and investment cost texts plus the investments,
' split into continuous, wind and DER lists. Serialize writes all three lists into the same
' archive node. Deserialize reads them back as one collection and redistributes each item by its
' IsDER and IsWind flags, so the split is rebuilt from the items rather than stored. The lists
' must exist before Deserialize adds to them, which the constructors ensure.
Imports System.ComponentModel.DataAnnotations
Imports System.Linq
Imports Common.Collections
Imports Common.Util
Imports Common.Logging
Imports Common.Exceptions
Imports Common.Undoing
Imports Common.Databinding
Imports Common.Entities
Imports Common.Serialization
Imports DRANONO


Public Class MSCUpgradeConfiguration
    Inherits SOSUpgradeConfiguration

    Private Const BASE_COST_STR_TAG As String = "BaselineCostStr"
    Private Const INV_COST_STR_TAG As String = "InvestCostStr"

    ''' <summary>
    ''' Receives every investment that is flagged as neither DER nor wind.
    ''' </summary>
    Private _ContInvestments As UIDObservableKeyedBindingList(Of MSCInvestmentOutput)
    Public Property ContInvestments As UIDObservableKeyedBindingList(Of MSCInvestmentOutput)
        Get
            Return Me._ContInvestments
        End Get
        Set(value As UIDObservableKeyedBindingList(Of MSCInvestmentOutput))
            Me._ContInvestments = value
        End Set
    End Property

    Private _WindInvestments As UIDObservableKeyedBindingList(Of MSCInvestmentOutput)
    Public Property WindInvestments As UIDObservableKeyedBindingList(Of MSCInvestmentOutput)
        Get
            Return Me._WindInvestments
        End Get
        Set(value As UIDObservableKeyedBindingList(Of MSCInvestmentOutput))
            Me._WindInvestments = value
        End Set
    End Property

    Private _DERInvestments As UIDObservableKeyedBindingList(Of MSCInvestmentOutput)
    Public Property DERInvestments As UIDObservableKeyedBindingList(Of MSCInvestmentOutput)
        Get
            Return Me._DERInvestments
        End Get
        Set(value As UIDObservableKeyedBindingList(Of MSCInvestmentOutput))
            Me._DERInvestments = value
        End Set
    End Property

    Private _BaselineCostStr As String
    Public Property BaselineCostStr() As String
        Get
            Return _BaselineCostStr
        End Get
        Set(value As String)
            _BaselineCostStr = value
        End Set
    End Property

    Private _InvestmentCostStr As String
    Public Property InvestmentCostStr() As String
        Get
            Return Me._InvestmentCostStr
        End Get
        Set(value As String)
            _InvestmentCostStr = value
        End Set
    End Property

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As ResponseSet
        Return New MSCUpgradeConfiguration(Me, copyUID)
    End Function


    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        ' Costs are stored as preformatted text rather than numbers, so they reload exactly as
        ' written.
        into.AddString(BASE_COST_STR_TAG, BaselineCostStr)
        into.AddString(INV_COST_STR_TAG, Me.InvestmentCostStr)

        ' All three lists go into the same node with no separate grouping, so the archive does not
        ' record which list an item came from. Deserialize recovers that from each item's flags.
        Common.Entities.UtilFuncs.SerializeEntities(Of MSCInvestmentOutput)(into, ContInvestments, typeTag, errLog)
        Common.Entities.UtilFuncs.SerializeEntities(Of MSCInvestmentOutput)(into, WindInvestments, typeTag, errLog)
        Common.Entities.UtilFuncs.SerializeEntities(Of MSCInvestmentOutput)(into, DERInvestments, typeTag, errLog)

        Return errLog
    End Function

    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        Me.BaselineCostStr = ExtractString(from, BASE_COST_STR_TAG, "", errLog, "", "")
        Me.InvestmentCostStr = ExtractString(from, INV_COST_STR_TAG, "", errLog, "", "")

        Dim allInvs As New ObservableBindingList(Of MSCInvestmentOutput)
        ' Every stored investment is first read into one temporary list and then sorted into the
        ' three properties.
        Common.Entities.UtilFuncs.DeserializeEntities(Of MSCInvestmentOutput)(typeTag, from, errLog, allInvs, False, New Object() {})

        ' Items are appended to whatever the lists already hold, so the result is only the stored
        ' set when the lists start empty. IsDER is tested first, so an item flagged as both DER
        ' and wind goes to DERInvestments.
        For Each inv In allInvs
            If inv.IsDER Then
                Me.DERInvestments.Add(inv)
            Else
                If inv.IsWind Then
                    Me.WindInvestments.Add(inv)
                Else
                    Me.ContInvestments.Add(inv)
                End If
            End If
        Next

        Return errLog
    End Function


    ''' <summary>
    ''' Creates empty lists so that Deserialize can add to them right after construction.
    ''' </summary>
    Public Sub New(mainSite As SystemOfSystems)
        MyBase.New(mainSite)
        ContInvestments = New UIDObservableKeyedBindingList(Of MSCInvestmentOutput)
        WindInvestments = New UIDObservableKeyedBindingList(Of MSCInvestmentOutput)
        DERInvestments = New UIDObservableKeyedBindingList(Of MSCInvestmentOutput)
        ContInvestments = New UIDObservableKeyedBindingList(Of MSCInvestmentOutput)
        WindInvestments = New UIDObservableKeyedBindingList(Of MSCInvestmentOutput)
        DERInvestments = New UIDObservableKeyedBindingList(Of MSCInvestmentOutput)

    End Sub

    ''' <summary>
    ''' The cost texts are copied as they are. Each list is then rebuilt from the source's list
    ''' through the list constructor, so the empty lists created at the start end up replaced.
    ''' </summary>
    Public Sub New(copy As MSCUpgradeConfiguration, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
        ContInvestments = New UIDObservableKeyedBindingList(Of MSCInvestmentOutput)
        WindInvestments = New UIDObservableKeyedBindingList(Of MSCInvestmentOutput)
        DERInvestments = New UIDObservableKeyedBindingList(Of MSCInvestmentOutput)
        Me.InvestmentCostStr = copy.InvestmentCostStr
        Me.BaselineCostStr = copy.BaselineCostStr
        Me.DERInvestments = New UIDObservableKeyedBindingList(Of MSCInvestmentOutput)(copy.DERInvestments, 0, SortType.Ascending)
        Me.ContInvestments = New UIDObservableKeyedBindingList(Of MSCInvestmentOutput)(copy.ContInvestments, 0, SortType.Ascending)
        Me.WindInvestments = New UIDObservableKeyedBindingList(Of MSCInvestmentOutput)(copy.WindInvestments, 0, SortType.Ascending)

    End Sub

End Class

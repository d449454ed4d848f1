' Holds one investment result from a sizing run: a purchase value plus two flags marking it as a
' DER or a wind investment. MSCUpgradeConfiguration sorts items into its lists by these flags. The
' values are set only by the constructors or by Deserialize and are read-only afterwards. They
' round-trip through Serialize and Deserialize under three fixed tags.
Imports Common.Logging
Imports Common.Entities
Imports Common.Serialization

<Common.Util.TypeName("msc investments")>
Public Class MSCInvestmentOutput
    Inherits Entity

    Private Const PURCH_VALUE_TAG As String = "PurchaseValue"
    Private Const IS_DER_TAG As String = "IsDER"
    Private Const IS_WIND_TAG As String = "IsWind"

    Private _purchaseVal As Double
    Private _isDER As Boolean
    Private _isWind As Boolean

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of MSCInvestmentOutput)(Me, "Name")
        End Get
    End Property

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New MSCInvestmentOutput(Me, copyUID)
    End Function

    Public ReadOnly Property PurchaseValue As Double
        Get
            Return _purchaseVal
        End Get
    End Property

    Public ReadOnly Property IsDER As Boolean
        Get
            Return _isDER
        End Get
    End Property

    Public ReadOnly Property IsWind As Boolean
        Get
            Return _isWind
        End Get
    End Property

    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        into.AddDouble(PURCH_VALUE_TAG, PurchaseValue)
        into.AddBoolean(IS_DER_TAG, IsDER)
        into.AddBoolean(IS_WIND_TAG, IsWind)
        Return errLog
    End Function

    ''' <summary>
    ''' The base entity state is restored first, then the three values. A tag absent from the
    ''' archive falls back to 0 or False, the defaults passed to the Extract calls.
    ''' </summary>
    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        _purchaseVal = ExtractDouble(from, PURCH_VALUE_TAG, 0, errLog, "", "")
        _isDER = ExtractBoolean(from, IS_DER_TAG, False, errLog, "", "")
        _isWind = ExtractBoolean(from, IS_WIND_TAG, False, errLog, "", "")
        Return errLog
    End Function

    Public Sub New()
        MyBase.New(String.Empty, True, True)
    End Sub

    Public Sub New(name As String, val As Double, isDER As Boolean, isWind As Boolean)
        MyBase.New(name, True, True)
        _purchaseVal = val
        _isDER = isDER
        _isWind = isWind
    End Sub

    ''' <summary>
    ''' Copies all three values. Whether the identifier is carried over is left to the base
    ''' constructor through copyUID, which Clone passes along.
    ''' </summary>
    Public Sub New(copy As MSCInvestmentOutput, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
        _purchaseVal = copy._purchaseVal
        _isDER = copy._isDER
        _isWind = copy._isWind
    End Sub
End Class

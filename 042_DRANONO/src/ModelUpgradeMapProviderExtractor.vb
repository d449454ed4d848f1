Imports Common.Databinding

Public Class ModelUpgradeMapProviderExtractor
    Implements IUpgradeMapProviderExtractor
    Public Property Model As Model

    Public ReadOnly Property UpgradeMapProvider(sosConfig As SOSUpgradeConfiguration) As IUpgradeMapProvider Implements IUpgradeMapProviderExtractor.UpgradeMapProvider
        Get
            Return sosConfig.Item(Model)
        End Get
    End Property

    Public Sub New(ByVal forModel As Model)
        Model = forModel
    End Sub
End Class

''' <summary>
''' A ResponseSet provider that provides a response set for whatever model the input SOS is a copy of (presumes there is one)
''' </summary>
Public Class MultiSameModelResponseSetExtractor
    Inherits MultiSameModelExtractor
    Implements IResponseSetExtractor
    Public ReadOnly Property ResponseSet(sosConfig As SOSUpgradeConfiguration, Optional forRespFunc As ResponseFunction = Nothing) As ResponseSet Implements IResponseSetExtractor.ResponseSet
        Get
            Dim modelFromSOS = FindModel(sosConfig.SystemOfSystems)
            If modelFromSOS Is Nothing Then Return Nothing
            ' When a response function is given, the found model only gates the call. The
            ' response set comes from the function-specific extractor.
            Return If(forRespFunc Is Nothing, sosConfig.Item(modelFromSOS), RespFuncSpecificResponseSetExtractor.INSTANCE.ResponseSet(sosConfig, forRespFunc))
        End Get
    End Property

    Public Sub New(ByVal mainModel As Model)
        MyBase.New(mainModel)
    End Sub
End Class

''' <summary>
''' A IUpgradeMapProviderExtractor that provides an upgrade map provider for whatever model the input SOS is a copy of (presumes there is one)
''' </summary>
Public Class MultiSameModelUpgradeMapProviderExtractor
    Inherits MultiSameModelExtractor
    Implements IUpgradeMapProviderExtractor
    Public ReadOnly Property UpgradeMapProvider(sosConfig As SOSUpgradeConfiguration) As IUpgradeMapProvider Implements IUpgradeMapProviderExtractor.UpgradeMapProvider
        Get
            Dim modelFromSOS = FindModel(sosConfig.SystemOfSystems)
            ' Returns Nothing instead of failing when no copy exists.
            Return If(modelFromSOS Is Nothing, Nothing, sosConfig.Item(modelFromSOS))
        End Get
    End Property

    Public Sub New(ByVal mainModel As Model)
        MyBase.New(mainModel)
    End Sub
End Class

''' <summary>
''' A class which extracts various different things from a model by locating the SOS which contains the given model
''' as a copy of that Model, or explaining to the caller that it can't
''' </summary>
Public Class MultiSameModelExtractor
    Private ReadOnly _models As New UIDDictionary(Of SystemOfSystems, Model)(10)

    Public ReadOnly Property MainModel As Model
        Get
            Return _models.First.Value
        End Get
    End Property

    Protected Function FindModel(ByVal sos As SystemOfSystems) As Model
        Dim found As Model = Nothing
        ' Only hits are cached. A system of systems with no matching copy is scanned again on
        ' every call.
        If _models.TryGetValue(sos, found) Then Return found

        Dim cmpto = MainModel
        For Each candCmp In sos.Models
            ' The first matching model wins and stays cached for this system of systems, even
            ' if later models also match.
            If candCmp.NonGUIDEquals(cmpto) Then
                _models.Add(sos, candCmp)
                Return candCmp
            End If
        Next

        Return Nothing
    End Function

    Public Sub New(ByVal mainModel As Model)
        ' The main model is cached under its own system of systems, so lookups for that system
        ' return it without a scan. Until FindModel adds more entries, it is the only entry
        ' MainModel can read.
        _models.Add(mainModel.SystemOfSystems, mainModel)
    End Sub
End Class

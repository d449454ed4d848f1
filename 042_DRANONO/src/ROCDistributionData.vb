''' <summary>
''' A distribution data set with no state of its own: each constructor passes straight to
''' DistributionDataSet, and each Clone overload calls the matching copy constructor so clones keep
''' this type.
''' </summary>
<Common.Util.TypeName("ROC distribution data")>
Public Class ROCDistributionData
    Inherits DistributionDataSet

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of ROCDistributionData)(Me, "Name")
        End Get
    End Property

    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As Common.Entities.IEntity
        Return New ROCDistributionData(Me, copyUID)
    End Function

    ''' <summary>
    ''' Builds the copy for the given forSOS instead of the source's own.
    ''' </summary>
    Public Overrides Function Clone(ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = False) As ISOSEntity
        Return New ROCDistributionData(Me, forSOS, copyUID)
    End Function

    Public Sub New(ByVal forSOS As SystemOfSystems)
        MyBase.New(forSOS)
    End Sub

    Public Sub New(ByVal forSOS As SystemOfSystems, ByVal name As String)
        MyBase.New(forSOS, name)
    End Sub

    Public Sub New(ByVal copy As ROCDistributionData, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
    End Sub

    ''' <summary>
    ''' copyUID defaults to True here but False in the other copy constructor; Clone always passes
    ''' its own value explicitly.
    ''' </summary>
    Public Sub New(ByVal copy As ROCDistributionData, ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = True)
        MyBase.New(copy, forSOS, copyUID)
    End Sub
End Class

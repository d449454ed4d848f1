Imports Common
Imports Common.Entities
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util

Public Class StoredThermalLoad : Inherits StoredTimePeriodDataSet

#Region "Labeling and Errors"

    ''' <summary>
    ''' Fixed label returned by TypeName for this data set type.
    ''' </summary>
    Private Const TYPE_NAME As String = "stored thermal load"
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return TYPE_NAME
        End Get
    End Property

#End Region

#Region "Construction and Initialization"

    Public Sub New()
        MyBase.New()
        'Required for deserialization
    End Sub

    Public Sub New(fPath As String)
        MyBase.New(fPath)
    End Sub

    ''' <summary>
    ''' copyUID defaults to False here, unlike in EntityOptionBase's copy constructors, and is
    ''' passed unchanged to the base copy constructor.
    ''' </summary>
    Public Sub New(copy As StoredThermalLoad, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
    End Sub

#End Region

#Region "Clone interface members"

    ''' <summary>
    ''' Clones through the copy constructor and forwards copyUID, so the returned IEntity is a
    ''' StoredThermalLoad built from this one.
    ''' </summary>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New StoredThermalLoad(Me, copyUID)
    End Function

#End Region

End Class

' Adds no fields or behaviour to ControllerStatistics; its default, copy and deserialization
' constructors only forward to the base class.
Imports System.Runtime.Serialization

<Serializable()>
Public Class MicrogridControllerStatistics
    Inherits ControllerStatistics

#Region "Methods"


#Region "Constructors"


    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal copy As MicrogridControllerStatistics)
        MyBase.new(copy)
    End Sub
#End Region ' Constructors

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region ' Methods

End Class

Imports MDT
Imports Common.Util

Namespace Global.MDT
''' <summary>
''' Makes one UPSSpec for each battery through the base generator's MakeBatterySpecs.
''' </summary>
Public Class UPSSpecGenerator
    Inherits BatterySpecGenerator

    Sub New()
    End Sub

    ''' <summary>
    ''' Gets the name the type of the Specification that this Generator generates, e.g., BasicServeSpecification.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides ReadOnly Property SpecificationTypeName As String

        Get
            ' The reported type name is UPSSpec's, so it matches what Generate produces.
            Return GetTypeName(Of UPSSpec)("Name")
        End Get
    End Property

    ''' <summary>
    ''' Makes a Specification for each Battery.
    ''' </summary>
    Public Overrides Sub Generate()
        MakeBatterySpecs(Of UPSSpec)()
    End Sub

End Class
End Namespace

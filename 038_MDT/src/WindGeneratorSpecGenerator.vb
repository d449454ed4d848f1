' Adapts the generic generator-specification generator to wind generator specifications, reusing
' the base name decoding and spec creation with the wind type.
Imports Common.Identified.UtilFuncs
Imports Common.Util.UtilFuncs

Partial Public Class WindGeneratorSpecGenerator
Inherits GeneratorSpecGenerator

    Public Overrides Function DecodeNamePattern(name As String, forSpec As Specification) As String
        Dim prefix = MyBase.DecodeNamePattern(name, forSpec)
        Dim i = 1
        ' The base-decoded prefix, a counter starting at 1 and the driver's existing wind
        ' generator specifications together produce the returned name.
        Return GenerateTempName(Of WindGeneratorSpec)(prefix, i, Driver.INSTANCE.WindGeneratorSpecifications, True, False)
    End Function

    Public Overrides ReadOnly Property SpecificationTypeName() As String
        Get
            Return GetTypeName(Of WindGeneratorSpec)("Name")
        End Get
    End Property

    Public Overrides Sub Generate()
        MakeSpecs(Of WindGeneratorSpec)()
    End Sub

End Class

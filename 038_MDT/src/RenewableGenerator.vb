' Abstract base for generators whose specification type must also be a voltage node. Every
' constructor reaches Generator, directly or through another overload here, and each subclass must
' supply its renewable generator specifications.
Imports Common
Imports Common.Collections
Imports Common.Numeric
Imports Common.Util
Imports Common.Databinding
Imports Common.Serialization

<TypeName("renewable generator")>
Public MustInherit Class RenewableGenerator(Of SpecT As {Specification, IVoltageNode})
    Inherits Generator(Of SpecT)

#Region "Properties"
    ''' <summary>
    ''' Each subclass provides this read-only list of renewable generator specifications.
    ''' </summary>
    Public MustOverride ReadOnly Property RenewableGeneratorSpecifications As Common.Collections.IReadOnlyList(Of RenewableGeneratorSpec)

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of RenewableGenerator(Of SpecT))(Me, "Name")
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New(forMG As Microgrid)
        MyBase.New(forMG)
    End Sub

    Public Sub New(b As Bus)
        ' Delegates to the named overload with an empty name.
        MyClass.New(b, String.Empty)
    End Sub

    Public Sub New(b As Bus, name As String)
        MyBase.New(b, name)
    End Sub

    Public Sub New(copy As RenewableGenerator(Of SpecT), Optional copyUID As Boolean = False)
        ' Keeps the copy on the source's bus and passes copyUID through unchanged; it defaults to
        ' False.
        MyClass.New(copy, copy.Bus, copyUID)
    End Sub

    Public Sub New(copy As RenewableGenerator(Of SpecT), b As Bus, Optional copyUID As Boolean = False)
        MyBase.New(copy, b, copyUID)
    End Sub
#End Region
End Class

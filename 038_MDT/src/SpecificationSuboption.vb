' Generic layer over SpecificationSuboptionBase that exposes the base's specification as the
' concrete type SpecT; every constructor only forwards to the base.
Imports DRANONO

Public MustInherit Class SpecificationSuboption(Of SpecT As Specification)
  Inherits SpecificationSuboptionBase

  Public Shadows ReadOnly Property Specification() As SpecT
    Get
      ' DirectCast passes Nothing through but throws if the stored specification is not a SpecT.
      Return DirectCast(MyBase.Specification, SpecT)
    End Get
  End Property

  Public Sub New(ByVal tecOpt As ModelTechnologyOption, ByVal outerTimeProvider As ITimeframeProvider)
    MyBase.new(tecOpt, outerTimeProvider)
  End Sub

  Public Sub New(ByVal tecOpt As ModelTechnologyOption, ByVal outerTimeProvider As ITimeframeProvider, ByVal spec As SpecT)
    MyBase.New(tecOpt, outerTimeProvider, spec)
  End Sub

  Public Sub New(ByVal copy As SpecificationSuboption(Of SpecT), ByVal forTecOpt As ModelTechnologyOption, ByVal outerTimeProvider As ITimeframeProvider, Optional ByVal copyUID As Boolean = False)
    MyBase.New(copy, forTecOpt, outerTimeProvider, copyUID)
  End Sub

  Public Sub New(ByVal copy As SpecificationSuboption(Of SpecT), Optional ByVal copyUID As Boolean = False)
    ' Forwards to this class's copy constructor, reusing the source's own technology option and
    ' outer time provider.
    MyClass.New(copy, copy.myModelOption, copy.myOuterTimeProvider, copyUID)
  End Sub
End Class

' Is a technology suboption bound to a single Specification, whose notes it mirrors. Serialization
' stores only the specification's GUID. Deserialization keeps that GUID in ResolveData instead of
' looking it up. Subclasses later find the specification, call SetSpecification and clear _resDat,
' which defers the binding until every object has been loaded.
Option Explicit On

Imports DRANONO
Imports MDT.VariableSet
Imports Common.Identified
Imports Common.Entities
Imports Common.Serialization

<Common.Util.TypeName("specification technology suboption")>
Public Class SpecificationSuboptionBase
  Inherits ModelTechnologySuboption


  ''' <summary>
  ''' Archive key for the specification GUID, shared by Serialize and Deserialize.
  ''' </summary>
  Private Const SPEC_ID_TAG = "SpecID"

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of SpecificationSuboptionBase)(Me, "Name")
    End Get
  End Property

  Private _spec As Specification
  ''' <summary>
  ''' Holds the deserialized ID until reference resolution; a non-null _resDat means the
  ''' specification is still unbound.
  ''' </summary>
  Protected Class ResolveData
    Public Property SpecID As Guid
  End Class
  Protected _resDat As ResolveData

  Public ReadOnly Property Specification As Specification
    Get
      Return _spec
    End Get
  End Property

#Region " Configuration - serialization and de-serialization"

  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version,
                                      Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    ' Guid.Empty is written when no specification is attached.
    into.AddGuid(SPEC_ID_TAG, If(_spec Is Nothing, Guid.Empty, _spec.GUID))

    Return errLog
  End Function

  Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version,
                                        Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    ' _spec is left untouched here and stays unset until a subclass resolves SpecID.
    _resDat = New ResolveData With {.SpecID = Common.Serialization.UtilFuncs.ExtractGuid(from, SPEC_ID_TAG, StringID)}

    Return errLog
  End Function

#End Region 'Configuration - serialization and de-serialization

  Protected Sub SetSpecification(spec As Specification)
    _spec = spec
    ' Notes follows the specification and becomes an empty string when spec is Nothing.
    Notes = If(_spec Is Nothing, String.Empty, _spec.Notes)
  End Sub

#Region " Constructors "

  Public Sub New(tecOpt As ModelTechnologyOption, outerTimeProvider As ITimeframeProvider)
    MyBase.New(tecOpt, outerTimeProvider)
  End Sub

  Public Sub New(tecOpt As ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, spec As Specification)
    MyBase.New(tecOpt, outerTimeProvider, spec.StringID)

    _spec = spec
    Notes = If(_spec Is Nothing, String.Empty, _spec.Notes)
  End Sub

  'Copy constructor
  Public Sub New(copy As SpecificationSuboptionBase, forTecOpt As ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, Optional copyUID As Boolean = False)
    MyBase.New(copy, forTecOpt, outerTimeProvider, copyUID)
    ' The copy shares the same Specification object rather than cloning it.
    _spec = copy._spec
  End Sub

  'Copy constructor
  Public Sub New(copy As SpecificationSuboptionBase, Optional copyUID As Boolean = False)
    ' Reuses the source's own model option and time provider.
    Me.New(copy, copy.myModelOption, copy.myOuterTimeProvider, copyUID)
  End Sub

#End Region 'Constructors

End Class

Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util

''' <summary>
''' Suboption carrying one design option realization. The realization is written as a child node
''' of this suboption rather than stored by reference.
''' </summary>
<TypeNameAttribute("microgrid design option realization technology suboption")>
Public Class MicrogridDesignOptionRealizationSuboption : Inherits DRANONO.ModelTechnologySuboption

#Region "Instance Properties and Methods"

  ''' <inheritdoc/>
  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of MicrogridDesignOptionRealizationSuboption)(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' Gets the Microgrid to which this suboption belongs.
  ''' </summary>
  Public ReadOnly Property Microgrid As Microgrid
    Get
      ' Converts the base model to Microgrid; realization references are resolved against it.
      Return Model
    End Get
  End Property

  ''' <summary>
  ''' Gets the Microgrid design option realization corresponding to this suboption.
  ''' </summary>
  Public ReadOnly Property Realization As MicrogridDesignOptionRealization
    Get
      Return _realization
    End Get
  End Property

#End Region 'Instance Properties and Methods

#Region "Instance Variables and Data"

  ''' <summary>The microgrid design option realization to which this suboption corresponds.</summary>
  Private _realization As MicrogridDesignOptionRealization

#End Region 'Instance Variables and Data

#Region "Constructors and Generators"

  ''' <summary>
  ''' Base constructor for a microgrid design option realization suboption.
  ''' </summary>
  ''' <param name="tecOpt">The option to which this suboption belongs.</param>
  ''' <param name="outerTimeProvider">The parent of this suboption.</param>
  Public Sub New(tecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As DRANONO.ITimeframeProvider)
    MyBase.New(tecOpt, outerTimeProvider)
  End Sub

  ''' <summary>
  ''' Constructor for a microgrid design option realization suboption.
  ''' </summary>
  ''' <param name="tecOpt">The technology option to which this suboption corresponds.</param>
  ''' <param name="outerTimeProvider">The parent of this suboption.</param>
  ''' <param name="realization">The microgrid design option realization to which this suboption corresponds.</param>
  Public Sub New(tecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As DRANONO.ITimeframeProvider, realization As MicrogridDesignOptionRealization)
    MyBase.New(tecOpt, outerTimeProvider, realization.StringID)
    _realization = realization
    ' Notes is a text rendering of the realization; ResolveAllReferences rebuilds it once
    ' references are resolved.
    Notes = _realization.WriteText(0, 100, Nothing, False, False).ToString()
  End Sub

  ''' <summary>
  ''' Copy constructor for a microgrid design option realization suboption.
  ''' </summary>
  ''' <param name="copy">The suboption to be copied.</param>
  ''' <param name="forTecOpt">The technology option to which this suboption corresponds.</param>
  ''' <param name="outerTimeProvider">The parent of this suboption.</param>
  ''' <param name="copyUID">If true, copies copy's GUID as well.</param>
  Public Sub New(copy As MicrogridDesignOptionRealizationSuboption, forTecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As DRANONO.ITimeframeProvider, Optional copyUID As Boolean = False)
    MyBase.New(copy, forTecOpt, outerTimeProvider, copyUID)
    ' The realization object is shared with the copy, not cloned.
    _realization = copy._realization
  End Sub

  ''' <summary>
  ''' Copy constructor for this microgrid design option realization suboption.
  ''' </summary>
  ''' <param name="copy">The suboption to be copied.</param>
  ''' <param name="copyUID">If true, copies copy's GUID as well.</param>
  Public Sub New(copy As MicrogridDesignOptionRealizationSuboption, Optional copyUID As Boolean = False)
    Me.New(copy, copy.myModelOption, copy.myOuterTimeProvider, copyUID)
  End Sub

#End Region ' Constructors and Generators

#Region "Methods to Support General Implementations"

  Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
    Return New MicrogridDesignOptionRealizationSuboption(Me, copyUID:=copyUID)
  End Function

  Public Overrides Function Clone(forOpt As DRANONO.TechnologyOption, Optional copyUID As Boolean = False) As DRANONO.TechnologySuboption
    Dim forMOpt As DRANONO.ModelTechnologyOption = CastToModelOption(forOpt, True)
    ' The target option's model serves as the parent time provider of the new suboption.
    Return New MicrogridDesignOptionRealizationSuboption(Me, forMOpt, forMOpt.Model, copyUID:=copyUID)
  End Function

  ''' <inheritdoc/>
  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
    ' Without a realization no child is written; Deserialize reads a missing child back as
    ' Nothing.
    If _realization IsNot Nothing Then _
      into.AddChild(_realization, typeTag, _realization.GUID.ToString(), errLog)
    Return errLog
  End Function

  ''' <inheritdoc/>
  Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
    Dim children As Common.Collections.IReadOnlyCollection(Of IInputArchiveNode) = from.ChildrenOfType(GetType(MicrogridDesignOptionRealization))
    ' Only the first realization child is read; any further ones are ignored.
    If children.Count = 0 Then
      _realization = Nothing
    Else
      Dim childDeserTuple = children.First().Deserialize(Of MicrogridDesignOptionRealization)("OUTPUT", errLog)
      _realization = childDeserTuple.First
    End If
    Return errLog
  End Function

  ''' <inheritdoc/>
  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()
    ' References are resolved against this suboption's own microgrid, so the realization must
    ' fit that microgrid.
    If _realization IsNot Nothing Then _realization.ResolveAllReferences(Microgrid)
    ' Rebuilt after resolution so the text reflects resolved references; empty when there is no
    ' realization.
    Notes = If(_realization Is Nothing, String.Empty, _realization.WriteText(0, 100, Nothing, False, True).ToString())
  End Sub

  ''' <inheritdoc/>
  Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.VerifyAllReferencesResolved(errLog)
    If _realization IsNot Nothing Then _realization.VerifyAllReferencesResolved(errLog)
    Return errLog
  End Function

#End Region 'Methods To Support General Implementations

End Class 'MicrogridDesignOptionRealizationSuboption

Imports Common
Imports Common.Logging
Imports DRANONO

''' <summary>
''' A ModelTechnologySuboption providing choices for the realization of a water network design option from a WaterNetworkDesignOption.
''' </summary>
''' <remarks></remarks>
<Util.TypeNameAttribute("water network design option realization technology suboption")>
Public Class WaterDesignOptionRealizationSuboption
  Inherits ModelTechnologySuboption

  ''' <summary>
  ''' The realization defining the pipes and pumps making up this design
  ''' </summary>
  ''' <remarks></remarks>
  Private _realization As WaterNetworkDesignOptionRealization

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of WaterDesignOptionRealizationSuboption)(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' Convenience property for the water network this is based on.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property WaterNetwork As WaterNetwork
    Get
      ' CType throws InvalidCastException if the model is not a WaterNetwork.
      Return CType(Model, WaterNetwork)
    End Get
  End Property

  ''' <summary>
  ''' The wrapped WaterNetworkDesignOptionRealization.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property Realization As WaterNetworkDesignOptionRealization
    Get
      Return _realization
    End Get
  End Property

  ''' <summary>
  ''' Overridden to clone this WaterDesignOptionRealizationSuboption.
  ''' </summary>
  ''' <param name="copyUID"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
    Return New WaterDesignOptionRealizationSuboption(Me, copyUID)
  End Function

  Public Overrides Function Clone(forOpt As TechnologyOption, Optional copyUID As Boolean = False) As TechnologySuboption
    Dim modelOpt As DRANONO.ModelTechnologyOption = UtilFuncs.CastToModelOption(forOpt, True)
    Return New WaterDesignOptionRealizationSuboption(Me, modelOpt, modelOpt.Model, copyUID)
  End Function

  Public Overrides Function Serialize(typeTag As Object, into As Serialization.IOutputArchiveNode, forAppVersion As Version, Optional errLog As Logging.Log = Nothing) As Logging.Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
    ' When there is no realization, no child is written. Deserialize then reads the missing
    ' child back as Nothing.
    If _realization IsNot Nothing Then
      'Serialize _realization.
      'NOTE: We use the blanket typeTag rather than the entity's actual type tag because, as with  other irregularly named children, deserializers for this class expect to find a nested child named WaterNetworkDesignOptionRealization.
      into.AddChild(_realization, typeTag, _realization.GUID.ToString, errLog)
    End If
    Return errLog
  End Function

  Public Overrides Function Deserialize(typeTag As Object, from As Serialization.IInputArchiveNode, forAppVersion As Version, Optional errLog As Logging.Log = Nothing) As Logging.Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
    'Deserialize the realization.
    'NOTE: Since we're nesting this child in order to mimic the nesting of its parent in its source (which can't support it being an immediate child), we have to early access and return it separate rather than use the more normal DeserializeEntityLists or the like
    Dim realization = from.ChildrenOfType(GetType(WaterNetworkDesignOptionRealization))
    ' With no nested realization child, _realization becomes Nothing. When several exist, only
    ' the first is read.
    If realization.Count = 0 Then
      _realization = Nothing
    Else
      ' Only the entity from the returned pair is kept. Messages are written to errLog.
      Dim deserializedRealization As Common.Util.Pair(Of WaterNetworkDesignOptionRealization, Log) = realization.First.Deserialize(Of WaterNetworkDesignOptionRealization)("OUTPUT", errLog)
      _realization = deserializedRealization.First
    End If
    Return errLog
  End Function

  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()
    If _realization IsNot Nothing Then
      ' The realization is resolved against this suboption's own water network. Notes is rebuilt
      ' afterwards so the text reflects resolved references. With no realization, Notes is
      ' empty.
      _realization.ResolveAllReferences(WaterNetwork)
    End If
    Me.Notes = If(_realization Is Nothing, String.Empty, _realization.WriteText(0, 100, Nothing, False, True).ToString)
  End Sub

  Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.VerifyAllReferencesResolved(errLog)
    ' The realization appends to the same log instance, so its return value is not needed.
    If _realization IsNot Nothing Then _realization.VerifyAllReferencesResolved(errLog)
    Return errLog
  End Function

  ''' <summary>
  ''' Constructor
  ''' </summary>
  ''' <param name="tecOpt"></param>
  ''' <remarks></remarks>
  Public Sub New(tecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As ITimeframeProvider)
    MyBase.New(tecOpt, outerTimeProvider)
  End Sub

  ''' <summary>
  ''' Constructor with realization.
  ''' </summary>
  ''' <param name="tecOpt"></param>
  ''' <param name="realization"></param>
  ''' <remarks></remarks>
  Public Sub New(tecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, realization As WaterNetworkDesignOptionRealization)
    ' realization must not be Nothing, because its StringID becomes this suboption's ID and its
    ' text fills Notes.
    MyBase.New(tecOpt, outerTimeProvider, realization.StringID)
    _realization = realization
    Me.Notes = _realization.WriteText(0, 100, Nothing, False, True).ToString
  End Sub

  Public Sub New(copy As WaterDesignOptionRealizationSuboption, forTecOpt As DRANONO.ModelTechnologyOption, outerTimeProvider As ITimeframeProvider, Optional copyUID As Boolean = False)
    MyBase.New(copy, forTecOpt, outerTimeProvider, copyUID)
    ' The copy shares the same realization instance with the source, so changes to it show in
    ' both.
    _realization = copy._realization
  End Sub

  ''' <summary>
  ''' Copy constructor
  ''' </summary>
  ''' <param name="copy"></param>
  ''' <remarks></remarks>
  Public Sub New(copy As WaterDesignOptionRealizationSuboption, Optional copyUID As Boolean = False)
    Me.New(copy, copy.myModelOption, copy.myOuterTimeProvider, copyUID)
  End Sub

End Class

Imports Common.Logging
Imports Common.Serialization

Public MustInherit Class JEGASOSOSOptimizer
  Inherits JEGASOOptimizer
  Implements ISOSSolver

#Region "Methods"

  ''' <summary>
  ''' Checks that each group entry (except arbitrary combination
  ''' constraints) that references any response function exists in its
  ''' group's list of contained response functions.
  ''' </summary>
  ''' <param name="errLog">The Log object to which any error messages should be
  ''' appended.</param>
  ''' <returns>
  ''' If errLog is non-Nothing, it is returned, otherwise, the log is returned only
  ''' if errors occurred, else Nothing is returned.</returns>
  ''' <remarks></remarks>
  Public Overrides Function CheckAllResponseFunctionsInGroups( _
      Optional ByVal errLog As Log = Nothing) As Log

    Return CheckAllResponseFunctionsInGroups(mySOS, errLog)

  End Function

  Public Overridable Function GetDesignSpaceMap() As DesignSpaceMap

    Return GetDesignSpace()(mySOS)

  End Function

  ' Resolves references of all types: variables, responses, etc.
  Public Overrides Sub ResolveAllReferences()

    ' Base references resolve first, then the SOS-level groups, then each selected model's groups,
    ' and finally every echelon tree.
    MyBase.ResolveAllReferences()
    Dim sosresolver As Converter(Of Guid, Guid) = _
        Function(id As Guid) As Guid
          Return mySOS.ResolveID(id)
        End Function

    ' CONSTRAINTS
    ResolveResponseFunctionGroupReferences(Of SOSConstraint)( _
        mySOS.Constraints, sosresolver)

    ' NECESSITATION/OBVIATION SUBOPTION DEPENDENCIES ON THE SOS LEVEL
    ResolveResponseFunctionGroupReferences(Of NecessitationSOSSuboptionDependency)( _
        mySOS.NecessitationSuboptionDependencies, sosresolver)
    ResolveResponseFunctionGroupReferences(Of ObviationSOSSuboptionDependency)( _
        mySOS.ObviationSuboptionDependencies, sosresolver)

    ' MODELS
    For Each selModel As Model In mySOS.SelectedModels

      ' Each model resolves IDs against itself, so a resolver is built per selected model. Models
      ' that are not selected are not resolved.
      Dim modelresolver As Converter(Of Guid, Guid) = _
           Function(id As Guid) As Guid
             Return selModel.ResolveID(id)
           End Function

      ' CONSTRAINTS
      ResolveResponseFunctionGroupReferences(Of ModelConstraint)( _
          selModel.Constraints, modelresolver)

      ' NECESSITATION/OBVIATION SUBOPTION DEPENDENCIES ON THE MODEL LEVEL
      ResolveResponseFunctionGroupReferences(Of NecessitationModelSuboptionDependency)( _
          selModel.NecessitationSuboptionDependencies, modelresolver)
      ResolveResponseFunctionGroupReferences(Of ObviationModelSuboptionDependency)( _
          selModel.ObviationSuboptionDependencies, modelresolver)

    Next

    ' ECHELONS
    For Each ech As Echelon In mySOS.Subechelons
      ResolveEchelonGroupEntries(ech)
    Next
  End Sub

  Public Overrides Function Deserialize(ByVal typeTag As Object, _
                                        ByVal from As IInputArchiveNode, _
                                        ByVal forVersion As Version, _
                                        Optional ByVal errLog As Log = Nothing) _
                                        As Log

    ' Base state is restored first. The evaluator and fitness assessor below are deserialized
    ' against mySOS.
    errLog = MyBase.Deserialize(typeTag, from, forVersion, errLog)

    Dim evalNode As IInputArchiveNode = from.FirstChildOfType(GetType(Evaluator), False)
    ' The evaluator and fitness assessor nodes are optional, and when one is absent the current
    ' value stays. Assigning through the properties applies the type checks and raises the change
    ' handlers.
    If evalNode IsNot Nothing Then _
      Evaluator = evalNode.Deserialize(Of Evaluator)(typeTag, errLog, mySOS).First

    Dim ftnsAssessorNode As IInputArchiveNode = from.FirstChildOfType(GetType(FitnessAssessor), False)
    If ftnsAssessorNode IsNot Nothing Then _
      FitnessAssessor = ftnsAssessorNode.Deserialize(Of FitnessAssessor)(typeTag, errLog, mySOS).First

    Return errLog

  End Function

  Protected Overrides ReadOnly Property ResponseSetExtractor() As IResponseSetExtractor
    Get
      ' A new extractor is returned on every access.
      Return New SOSResponseSetExtractor()
    End Get
  End Property

  Private Sub ResolveEchelonGroupEntries(ByVal forEch As Echelon)

    ' GROUPS
    Dim echresolver As Converter(Of Guid, Guid) = _
        Function(id As Guid) As Guid
          Return forEch.ResolveID(id)
        End Function

    ' CONSTRAINTS
    ResolveResponseFunctionGroupReferences(Of EchelonConstraint)( _
        forEch.Constraints, echresolver)

    For Each sub_echelon As Echelon In forEch.Subechelons
      ' This recurses through nested echelons, each resolving IDs against itself.
      ResolveEchelonGroupEntries(sub_echelon)
    Next

  End Sub

#End Region

#Region "Properties"

#Region "Solver Implementation"
  Private _ftnsAssessor As SOSFitnessAssessor

  ''' <summary>
  ''' Typed storage behind Evaluator. Setting it directly skips
  ''' OnChangedEvaluator.
  ''' </summary>
  Private Property SOSEvaluator As SOSEvaluator

  Private Property ISOSSolver_Evaluator As SOSEvaluator Implements ISOSSolver.Evaluator
    Get
      Return SOSEvaluator
    End Get
    Set(value As SOSEvaluator)
      Evaluator = value
    End Set
  End Property

  Public Overrides Property FitnessAssessor() As FitnessAssessor
    Get
      Return _ftnsAssessor
    End Get
    Set(ByVal value As FitnessAssessor)
      Dim sosfa As SOSFitnessAssessor = TryCast(value, SOSFitnessAssessor)
      ' Nothing is accepted and clears the assessor. Any type that is not an SOSFitnessAssessor
      ' throws before any state changes.
      If value IsNot Nothing AndAlso sosfa Is Nothing Then _
          Throw New Common.Exceptions.ApplicationError( _
              "A " & GetTypeAndIDString() & " requires an " & _
              "SOSFitnessAssessor.  One of type """ & _
              value.GetType().Name & """ has been " & _
              "supplied.")
      ' The previous assessor is kept so the change handler receives it.
      Dim oldFtnsAssessor As SOSFitnessAssessor = _ftnsAssessor
      _ftnsAssessor = sosfa
      OnChangedFitnessAssessor(oldFtnsAssessor)
    End Set
  End Property

  Private Property ISOSSolver_FitnessAssessor() As SOSFitnessAssessor Implements ISOSSolver.FitnessAssessor
    Get
      Return _ftnsAssessor
    End Get
    Set(ByVal value As SOSFitnessAssessor)
      ' This goes through the public setter so the type check and change handler run.
      FitnessAssessor = value
    End Set
  End Property

  ''' <summary>
  ''' Property access for the <see cref="Evaluator">Evaluator</see> property.  This
  ''' is the Function used to perform the function evaluations required for this
  ''' solver.
  ''' </summary>
  ''' <value></value>
  ''' <remarks></remarks>
  Public Overrides Property Evaluator() As Evaluator
    Get
      Return SOSEvaluator
    End Get
    Set(ByVal value As Evaluator)
      Dim sosEvaler As SOSEvaluator = TryCast(value, SOSEvaluator)
      If value IsNot Nothing AndAlso sosEvaler Is Nothing Then _
          Throw New Common.Exceptions.ApplicationError( _
              "A " & GetTypeAndIDString() & " requires an " & _
              "SOSEvaluator.  One of type """ & _
              value.GetType().Name & """ has been " & _
              "supplied.")
      Dim oldEvaler As SOSEvaluator = SOSEvaluator
      SOSEvaluator = sosEvaler
      OnChangedEvaluator(oldEvaler)
    End Set
  End Property

#End Region
#End Region

#Region "Constructors"
  ''' <summary>
  ''' Protected constructor for use by derived classes.
  ''' </summary>
  ''' <param name="forSOS">The SOS for which the derived class will work.</param>
  ''' <remarks></remarks>
  Protected Sub New( _
      ByVal forSOS As SystemOfSystems, _
      ByVal name As String, _
      ByVal evaler As SOSEvaluator, _
      ByVal ftnsAssessor As SOSFitnessAssessor)
    MyBase.New(name, forSOS)
    ' Fields are set directly, so no change handlers run during construction.
    SOSEvaluator = evaler
    _ftnsAssessor = ftnsAssessor
  End Sub

  ''' <summary>
  ''' Copy Constructor
  ''' </summary>
  ''' <param name="copy">The instance to copy.</param>
  ''' <param name="forSOS">A new SystemOfSystems to use, if desired.</param>
  ''' <param name="copyUID">If True, the resultant copy will have the same UID as
  ''' <paramref name="copy">copy</paramref>, otherwise, a new one will be
  ''' generated for it.</param>
  ''' <remarks>This constructor is to be called by child class' copy
  ''' constructors.</remarks>
  Protected Sub New( _
      ByVal copy As JEGASOSOSOptimizer, _
      ByVal forSOS As SystemOfSystems, _
      Optional ByVal copyUID As Boolean = True)

    MyBase.New(copy, forSOS, copyUID)

    ' The evaluator and assessor are cloned against forSOS rather than taken from the original. A
    ' Nothing in the original stays Nothing.
    If copy.SOSEvaluator IsNot Nothing Then
      SOSEvaluator = DirectCast(copy.SOSEvaluator.Clone(forSOS, copyUID), SOSEvaluator)
    End If
    If copy._ftnsAssessor IsNot Nothing Then _
        _ftnsAssessor = DirectCast( _
        copy._ftnsAssessor.Clone(forSOS, copyUID), SOSFitnessAssessor)

  End Sub

  ''' <summary>
  ''' Copy Constructor
  ''' </summary>
  ''' <param name="copy">The instance to copy.</param>
  ''' <param name="copyUID">If True, the resultant copy will have the same UID as
  ''' <paramref name="copy">copy</paramref>, otherwise, a new one will be
  ''' generated for it.</param>
  ''' <remarks>This constructor is to be called by child class' copy
  ''' constructors.</remarks>
  Protected Sub New( _
      ByVal copy As JEGASOSOSOptimizer, _
      Optional ByVal copyUID As Boolean = False)

    ' Unlike the three-argument overload, copyUID defaults to False here, so the copy gets a new
    ' UID unless asked otherwise.
    Me.New(copy, copy.mySOS, copyUID)

  End Sub
#End Region

End Class

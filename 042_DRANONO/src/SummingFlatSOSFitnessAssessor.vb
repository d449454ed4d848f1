Imports Common
Imports Common.Collections

''' <summary>
''' Implements the idea of a simple flat sum of fitness values.  Uses only the lowest level fitness for 
''' each response function (as opposed to the fitness of groups).
''' </summary>
<TypeNameAttribute("summing flat system of systems fitness assessor")>
Public Class SummingFlatSOSFitnessAssessor
    Inherits SOSFitnessAssessor

#Region " HELPERS "

    ''' <summary>
    ''' Assesses fitness and cascades the calculation of fitness from the given response function's
    ''' subchildren up to the parent group.
    ''' </summary>
    ''' <param name="sosConfig">The SOS config to use to help assess this group's fitness.</param>
    ''' <param name="rfGroup">The group to assess the fitness of.</param>
    ''' <param name="rfCache">The cache where pre-computed fitness values can be found.</param>
    ''' <param name="errLog">The error log to use.</param>
    ''' <returns>The error log.</returns>
    Protected Overloads Function AssessFitness(ByVal sosConfig As SOSUpgradeConfiguration,
                                               ByVal rfGroup As ResponseFunctionGroup,
                                               ByVal rfCache As Dictionary(Of ResponseFunction, Double),
                                               Optional ByVal errLog As Log = Nothing) As Log
        ' Only selected response functions count toward the group, so a group whose functions are
        ' all unselected, or that is empty, sums to 0.
        Dim groupFit As Double = 0.0@
        For Each rf In rfGroup.ResponseFunctions
            If Not rf.IsSelected Then Continue For
            Dim fit As Double = 0.0@
            ' This overload only reads the cache and never computes. Every selected function in
            ' the group must already have been reached by the model, echelon or SOS passes, or the
            ' whole assessment fails here instead of counting it as 0.
            If Not rfCache.TryGetValue(rf, fit) Then Throw New ApplicationError("Unable to find a pre-computed fitness value for " & rf.GetTypeAndIDString & " when assessing the fitness of " & rfGroup.GetTypeAndIDString & ".")
            groupFit += fit
        Next
        ' The group total is stored under the group's TypeAndID string; the public AssessFitness
        ' reads it back from there to build the overall value.
        sosConfig(rfGroup.GetTypeAndIDString) = groupFit

        Return ValidateLog(errLog)
    End Function

    ''' <summary>
    ''' Compute the fitness of the given model, ''m'', using a simple flat summing scheme.  Then it is placed 
    ''' in the given config using the TypeAndID of the model as a tag.
    ''' </summary>
    ''' <returns>The sum.</returns>
    Protected Function ComputeFitness(ByVal m As Model, ByVal config As SOSUpgradeConfiguration, ByVal rfCache As Dictionary(Of ResponseFunction, Double)) As Double
        ' Only constraints and suboption dependencies of the model's response set are summed. The
        ' caller, not this function, stores the returned total in the config. Example: selected
        ' constraints at 1.5 and 2.0 plus an unselected one give 3.5.
        Dim sum As Double = 0.0
        Dim respSet As ModelUpgradeConfiguration = config(m)
        For Each con In respSet.Constraints
            sum += ComputeFitness(con, respSet, rfCache)
        Next
        For Each sod In respSet.SuboptionDependencies
            sum += ComputeFitness(sod, respSet, rfCache)
        Next

        Return sum
    End Function

    ''' <summary>
    ''' Compute the fitness of the given SOS, ''sos'', using a simple flat summing scheme.  Then it is placed 
    ''' in the given config using the TypeAndID of the SOS as a tag.
    ''' </summary>
    ''' <returns>The sum.</returns>
    Protected Function ComputeFitness(ByVal sos As SystemOfSystems, ByVal config As SOSUpgradeConfiguration, ByVal rfCache As Dictionary(Of ResponseFunction, Double)) As Double
        ' SOS-level constraints and dependencies are held by the configuration itself, so config
        ' is passed on as the response set.
        Dim sum As Double = 0.0
        For Each con In config.Constraints
            sum += ComputeFitness(con, config, rfCache)
        Next
        For Each sod In config.SuboptionDependencies
            sum += ComputeFitness(sod, config, rfCache)
        Next

        Return sum
    End Function

    ''' <summary>
    ''' Compute the fitness of the given echelon, ''ech'', using a simple flat summing scheme.  Then it is placed 
    ''' in the given config using the TypeAndID of the echelon as a tag.
    ''' </summary>
    ''' <returns>The sum.</returns>
    Protected Function ComputeFitness(ByVal ech As Echelon, ByVal config As SOSUpgradeConfiguration, ByVal rfCache As Dictionary(Of ResponseFunction, Double)) As Double
        ' The returned sum covers only this echelon's own constraints.
        Dim sum As Double = 0.0

        Dim echRespSet As EchelonResponseSet = config.EchelonResponse(ech)
        For Each con In echRespSet.Constraints
            sum += ComputeFitness(con, echRespSet, rfCache)
        Next
        ' Each sub-echelon's total is stored under its own tag and is not added into this
        ' echelon's sum. The recursion gives every nested echelon its own entry.
        For Each subech In ech.Subechelons
            config(subech.GetTypeAndIDString) = ComputeFitness(subech, config, rfCache)
        Next

        Return sum
    End Function

    ''' <summary>
    ''' Computes the fitness of the given @MOC.Constraint by simply selecting the highest response the 
    ''' set ascribes to the constraint.
    ''' </summary>
    ''' <param name="con">The constraint to compute the fitness of.</param>
    ''' <param name="respSet">The response set to consult.</param>
    ''' <param name="rfCache">The cache to use when getting or storing pre-computed fitness values.</param>
    ''' <returns>The response.</returns>
    Private Function ComputeFitness(ByVal con As Constraint, _
                                     ByVal respSet As ResponseSet, _
                                     ByVal rfCache As Dictionary(Of ResponseFunction, Double)) As Double
        ' The cache is keyed by response function, not by response set. If the same constraint
        ' appears in several sets, only the first set to reach it supplies the response, and only
        ' that set gets the per-function value.
        Dim fit As Double = 0.0@

        ' If the response function is not selected, it has no effect.
        If Not con.IsSelected Then Return fit

        ' Otherwise, it is selected.  First, see if it was computed before.
        If Not rfCache.TryGetValue(con, fit) Then
            ' Computing the fitness for the first time.  Get its response.
            fit = ComputeFitnessAdd(con, respSet.Response(con))

            ' Stash the value in the cache.
            rfCache(con) = fit

            ' Store this value in this response for this rf.  This is primarily done for informational purposes so the 
            ' REVEAL model editor can report this value for each response function which is important information.
            If InstallIndividualRFFitnesses Then respSet(con.GetTypeAndIDString) = fit
        End If

        ' An unselected constraint returns 0 without being cached.
        Return fit
    End Function

    ''' <summary>
    ''' Computes the fitness of the given @MOC.SuboptionDependency by simply selecting the highest response 
    ''' the set ascribes to the constraint.
    ''' </summary>
    ''' <param name="sod">The constraint to compute the fitness of.</param>
    ''' <param name="respSet">The response set to consult.</param>
    ''' <param name="rfCache">The cache to use when getting or storing pre-computed fitness values.</param>
    ''' <returns>The response.</returns>
    Private Function ComputeFitness(ByVal sod As SuboptionDependency, ByVal respSet As ResponseSet, ByVal rfCache As Dictionary(Of ResponseFunction, Double)) As Double
        ' Same first-come caching as for constraints: a dependency shared by several response sets
        ' is computed once, from the first set that reaches it.
        Dim fit As Double = 0.0@

        ' If the response function is not selected, it has no effect.
        If Not sod.IsSelected Then Return fit

        ' Otherwise, it is selected.  First, see if it was computed before.
        If Not rfCache.TryGetValue(sod, fit) Then
            ' Computing the fitness for the first time.  Get its response.
            fit = ComputeFitnessAdd(sod, respSet.Response(sod))

            ' Stash the value in the cache.
            rfCache(sod) = fit

            ' Store this value in this response for this rf.  This is primarily done for informational purposes so the 
            ' REVEAL model editor can report this value for each response function which is important information.
            If InstallIndividualRFFitnesses Then respSet(sod.GetTypeAndIDString) = fit
        End If

        Return fit
    End Function

    ''' <summary>
    ''' Computes the fitness of the given @TMO.Resource by simply selecting the highest response the 
    ''' set ascribes to the constraint.
    ''' </summary>
    ''' <param name="res">The resource to compute the fitness of.</param>
    ''' <param name="respSet">The response set to consult.</param>
    ''' <param name="rfCache">The cache to use when getting or storing pre-computed fitness values.</param>
    ''' <returns>The response.</returns>
    Private Function ComputeFitness(ByVal res As Resource, ByVal respSet As ResponseSet, ByVal rfCache As Dictionary(Of ResponseFunction, Double)) As Double
        ' Same first-come caching as for constraints, keyed by the resource.
        Dim fit As Double = 0.0@

        ' If the response function is not selected, it has no effect.
        If Not res.IsSelected Then Return fit

        ' Otherwise, it is selected.  First, see if it was computed before.
        If Not rfCache.TryGetValue(res, fit) Then
            ' Computing the fitness for the first time.  Get its response.
            fit = ComputeFitnessAdd(res, respSet.Response(res))

            ' Stash the value in the cache.
            rfCache(res) = fit

            ' Store this value in this response for this rf.  This is primarily done for informational purposes so the 
            ' REVEAL model editor can report this value for each response function which is important information.
            If InstallIndividualRFFitnesses Then respSet(res.GetTypeAndIDString) = fit
        End If

        Return fit

    End Function

#End Region ' HELPERS

#Region " CONSTRUCTION "

    ''' <summary>
    ''' A single dictionary shared by every instance and handed out directly by ResponsesInstalled.
    ''' Its key and value are both OVERALL_FITNESS_TAG.
    ''' </summary>
    Private Shared ReadOnly INSTALLED_RESPS As New Dictionary(Of String, String)(1)

    Shared Sub New()
        INSTALLED_RESPS.Add(OVERALL_FITNESS_TAG, OVERALL_FITNESS_TAG)
    End Sub

    Public Sub New(ByVal forSOS As SystemOfSystems)
        ' No normalizer is supplied.
        MyClass.New(forSOS, Nothing)
    End Sub

    Public Sub New(ByVal forSOS As SystemOfSystems, ByVal norm As Normalizer)
        ' The name comes from the "Name" entry of this type's TypeNameAttribute.
        MyBase.New(forSOS, GetTypeName(Of SummingFlatSOSFitnessAssessor)("Name"), norm)
    End Sub

    Public Sub New(ByVal copy As ModelFitnessAssessor, ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = True)
        MyBase.New(copy, forSOS, copyUID)
    End Sub

    Public Sub New(ByVal copy As SummingFlatSOSFitnessAssessor, ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = True)
        MyBase.New(copy, forSOS, copyUID)
    End Sub

    ''' <summary>
    ''' Unlike the overloads that take an SOS, copyUID defaults to False here, so a plain copy gets
    ''' a new UID unless asked otherwise. The copy stays with the source's SOS.
    ''' </summary>
    Public Sub New(ByVal copy As SummingFlatSOSFitnessAssessor, Optional ByVal copyUID As Boolean = False)
        Me.New(copy, copy.SystemOfSystems, copyUID)
    End Sub

#End Region ' CONSTRUCTION

#Region " TYPE "

    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return GetTypeName(Me, "Name")
        End Get
    End Property

    ''' <summary>
    ''' Assesses the fitness of the given ''rfGroup'' by using this sos fitness assessor's notion of fitness.
    ''' Record the fitness of the group then place the fitness of it and all of its children into the given 
    ''' ''sosConfig''.
    ''' </summary>
    ''' <param name="sosConfig">The SOS config to use to help assess this group's fitness.</param>
    ''' <param name="rfGroups">The group to assess the fitness of.</param>
    ''' <param name="errLog">The error log to use.</param>
    ''' <returns>The response.</returns>
    Public Overrides Function AssessFitness(sosConfig As SOSUpgradeConfiguration, rfGroups As IReadOnlyList(Of ResponseFunctionGroup), Optional errLog As Log = Nothing) As Log
        ' A new cache is made on every call, so fitness values never carry over between
        ' configurations. The 100 is only an initial capacity.
        Dim rfCache As New Databinding.UIDDictionary(Of ResponseFunction, Double)(100)

        ' [1] Assess and store fitness for each model, echelon and the SOS.
        Dim sos As SystemOfSystems = sosConfig.SystemOfSystems
        ' The SOS is assessed first, then models, then echelons. Because the cache is first-come,
        ' a response function reachable from several levels takes its value from the first level
        ' that reaches it.
        Dim sysFit As Double = ComputeFitness(sos, sosConfig, rfCache)
        sosConfig(sos.GetTypeAndIDString) = sysFit
        ' Only selected models are assessed; unselected models get no entry in the config.
        For Each mdl In mySOS.SelectedModels
            Dim modelFit As Double = ComputeFitness(mdl, sosConfig, rfCache)
            sosConfig(mdl.GetTypeAndIDString) = modelFit
        Next
        For Each ech In mySOS.Subechelons
            Dim echFit = ComputeFitness(ech, sosConfig, rfCache)
            sosConfig(ech.GetTypeAndIDString) = echFit
        Next

        ' [2] Assess and store the fitness of each response function group and build cumulative value.
        Dim overallFit As Double = 0.0@
        ' Groups must be assessed after step [1], because group assessment only reads the cache
        ' and throws on a miss. A function in two groups counts twice toward the overall value,
        ' and one in no group counts not at all. Example: groups summing to 3.5 and 1.0 give 4.5;
        ' no groups give 0.
        For Each rfGroup In rfGroups
            AssessFitness(sosConfig, rfGroup, rfCache, errLog)
            overallFit += sosConfig(rfGroup.GetTypeAndIDString)
        Next

        ' [3] Save overall fitness value.
        sosConfig(OVERALL_FITNESS_TAG) = overallFit

        Return ValidateLog(errLog)
    End Function

    ''' <summary>
    ''' Throws an error because it is structurally impossible to assess the fitness of a single response function
    ''' group in the context of an SOS assessor.  This is because it is impossible to determine where a
    ''' particular response function group resides in the hierarchy.  Use @TMO.ModelFitnessAssessor instead.
    ''' </summary>
    ''' <param name="sosConfig">Will not be filled.</param>
    ''' <param name="rfGroup">Throws an error.</param>
    ''' <param name="errLog">Not used.</param>
    ''' <returns>Not applicable.</returns>
    Public Overrides Function AssessFitness(sosConfig As SOSUpgradeConfiguration, rfGroup As ResponseFunctionGroup, Optional errLog As Log = Nothing) As Log
        ' Always throws, whatever the arguments.
        Throw New ApplicationError("Cannot assess the fitness of a single response function group in the context " &
                                   "of an SOS fitness assessor because it cannot be easily determined where a response " &
                                   "function comes from (a model, echelon, the SOS).")
    End Function

    ''' <summary>
    ''' Assesses the fitness of the given response function, ''respFunc'', having the given response, 
    ''' ''resp'', by simple addition.
    ''' </summary>
    ''' <param name="respFunc">The response function to assess the fitness of.</param>
    ''' <param name="resp">The response to consider.</param>
    ''' <returns>The fitness.</returns>
    Public Overrides Function AssessFitness(ByVal respFunc As ResponseFunction, ByVal resp As Response) As Double
        ' The response function's fitness is whatever ComputeFitnessAdd yields for this response;
        ' no grouping or caching applies.
        Return ComputeFitnessAdd(respFunc, resp)
    End Function

    ''' <summary>
    ''' Returns a dictionary having a key equal to @SummingSOSFitnessAssessor.OVERALL_FITNESS_TAG and a value 
    ''' equal to "Overall Fitness".  This is because, this type of fitness assessor only records the overall
    ''' fitness up at the SOS level; it rolls up all the value from different models and echelons.
    ''' </summary>
    Public Overrides ReadOnly Property ResponsesInstalled() As IReadOnlyDictionary(Of String, String)
        Get
            ' The same shared dictionary is returned on every call.
            Return INSTALLED_RESPS
        End Get
    End Property

    Public Overrides Function Clone(ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = False) As ISOSEntity
        ' Copies into the given SOS; copyUID defaults to False, so the clone gets a new UID.
        Return New SummingFlatSOSFitnessAssessor(Me, forSOS, copyUID)
    End Function

    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As Entities.IEntity
        ' Copies into the source's SOS.
        Return New SummingFlatSOSFitnessAssessor(Me, copyUID)
    End Function

#End Region ' TYPE

End Class

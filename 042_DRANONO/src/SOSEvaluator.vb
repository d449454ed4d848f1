Imports TMO.ResponseFunction
Imports Common.Exceptions
Imports Common.Collections
Imports Common.Entities
Imports Common.Identified
Imports Common.Util
Imports Common.Logging
Imports Common.Databinding

''' <summary>
''' A subclass of <c>Evaluator</c> for use in system-of-systems problems.
''' </summary>
''' 
''' <remarks>In addition to the test and verify methods overriden from <c>Evaluator</c>, the <c>SOSEvaluator</c> 
''' also adds tests and verification to those defined in <c>Evaluator</c> for:
''' <list type="bullet">
''' <item>Checking the system of systems's <c>Constraint</c>s and <c>Function</c>s for evaluator needs.</item>
''' <item>Checking the system of systems's <c>Constraint</c>s needs for necessitation-driven and obviation-driven suboption independence.</item>
''' </list></remarks>
<TypeNameAttribute("system of systems evaluator")> Public MustInherit Class SOSEvaluator
    Inherits Evaluator
    Implements ISOSEntity

#Region "Fields & Auto-Properties"

    ''' <summary>
    ''' The <c>SystemOfSystems</c> containing <c>Me</c>.
    ''' </summary>
    Protected WithEvents mySOS As SystemOfSystems

    Public ReadOnly Property SystemOfSystems As SystemOfSystems Implements ISOSEntity.SystemOfSystems
        Get
            Return mySOS
        End Get
    End Property

    Public Overloads MustOverride Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity Implements ISOSEntity.Clone
#End Region

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Of SOSEvaluator)(Me, "Name")
        End Get
    End Property

#Region "Methods"

    ''' <summary>
    ''' Tests for errors in the definition of this <c>Evaluator</c>'s <see cref="Evaluator.IndirectParameterFilePattern">IndirectParameterFilePattern</see>.  
    ''' Records to the <paramref name="errLog"/> If errors are detected.
    ''' </summary>
    ''' <param name="potential"> The proposed <c>IndirectParameterFilepattern</c> to test.</param>
    ''' <param name="errLog">The <see cref="Log">Log</see> to record to.  
    ''' If none given (or null), a default <c>Log</c> will be created.</param>
    ''' <returns>The <paramref name="errLog"/>, possibly expanded with newly recorded errors.</returns>
    ''' <remarks>Errors are recorded if:
    ''' <list type="bullet">
    ''' <item>If the <paramref name="potential"/> <c>IndirectParameterFilepattern</c> fails the following tests:
    ''' <list type="number">
    ''' <item>The <c>IndirectParameterFilepattern</c> does not contain exactly <c>1</c> place holder character for each required parameter file number.</item>
    ''' <item>Any <c>Objective</c> to be evaluated has no defined <c>ResponseFunction</c> of <c>ResponseFunction.EvaluationModeEnum.Indirect</c> or 
    ''' has more than one.</item>
    ''' </list></item>
    ''' </list></remarks>
    Public Overrides Function TestIndirectParameterFilePattern(potential As String, Optional ByVal errLog As Log = Nothing) As Log
        ' ValidateLog runs before the early return, so the skip path and the checked path hand
        ' back a log prepared the same way.
        ValidateLog(errLog)
        ' Indirect settings are only checked when the system of systems has at least one
        ' indirect response. Otherwise an unset or malformed pattern is not an error, and the
        ' log comes back without new entries.
        If Not mySOS.HasIndirectResponses(True) Then
            Return errLog
        Else
            Return MyBase.TestIndirectParameterFilePattern(potential, errLog)
        End If
    End Function

    ''' <summary>
    ''' Tests for errors in the definition of this <c>Evaluator</c>'s <see cref="Evaluator.IndirectResultFilepattern">IndirectResultFilepattern</see>.
    ''' Records to the<paramref name="errLog"/> if errors are detected.
    ''' </summary>
    ''' <inheritdoc cref="TestIndirectParameterFilePattern(String, Log)" select="returns|param[@name='errLog']"/>		 
    ''' <remarks>Errors are recorded if:
    ''' <list type="bullet">
    ''' <item> The <paramref name="potential"/> <c>IndirectResultFilepattern</c> does not contain exactly 1 place holder character.</item>
    ''' </list></remarks>
    Public Overrides Function TestIndirectResultFilePattern(potential As String, Optional ByVal errLog As Log = Nothing) As Log
        ' Same gate as the parameter file pattern: result file patterns matter only when some
        ' response is evaluated indirectly.
        ValidateLog(errLog)
        If Not mySOS.HasIndirectResponses(True) Then
            Return errLog
        Else
            Return MyBase.TestIndirectResultFilePattern(potential, errLog)
        End If
    End Function

    ''' <summary>
    ''' Tests for errors in the definition of this <c>Evaluator</c>'s <see cref="Evaluator.IndirectEvaluationDriver">IndirectEvaluationDriver</see>.
    ''' Records to the <paramref name="errLog"/> if errors are detected.
    ''' </summary>
    ''' <inheritdoc cref="TestIndirectParameterFilePattern(String, Log)" select="returns|param[@name='errLog']"/>
    ''' <remarks>Errors are recorded if:
    ''' <list type="bullet">
    ''' <item>The <paramref name="potential"/> <c>IndirectUnderlyingDriver</c> is undefined.</item>
    ''' <item>The file specified by the <paramref name="potential"/> <c>IndirectUnderlyingDriver</c>  is not executable.</item>
    ''' <item>The file specified by the <paramref name="potential"/> <c>IndirectUnderlyingDriver</c> does not exist.</item>
    ''' <item>The name of the file specified by the <paramref name="potential"/> <c>IndirectUnderlyingDriver</c> 
    ''' does not match the <c>Name</c> of its driving executable specified by its associated
    ''' <see cref="DriverWrapper">DriverWrapper</see>.</item>
    ''' </list></remarks>
    Public Overrides Function TestIndirectEvaluationDriver(potential As String, Optional ByVal errLog As Log = Nothing) As Log
        ' The driver is only needed for indirect evaluation, so with no indirect responses a
        ' missing or non-executable driver is not reported.
        ValidateLog(errLog)
        If Not mySOS.HasIndirectResponses(True) Then
            Return errLog
        Else
            Return MyBase.TestIndirectEvaluationDriver(potential, errLog)
        End If
    End Function

    ''' <summary>
    ''' Tests for errors in the definition of this <c>Evaluator</c>'s <see cref="Evaluator.IndirectFileDirectory">IndirectFileDirectory</see>.
    ''' Records to the <paramref name="errLog"/> if errors are detected.
    ''' </summary>
    ''' <inheritdoc cref="TestIndirectParameterFilePattern(String, Log)" select="returns|param[@name='errLog']"/>
    ''' <remarks>Errors are recorded if:
    ''' <list type="bullet">
    ''' <item>The <paramref name="potential"/> <c>IndirectFileDirectory</c> is undefined.</item>
    ''' <item>The directory specified by the <paramref name="potential"/> <c>IndirectFileDirectory</c> does not exist.</item>
    ''' </list></remarks>
    Public Overrides Function TestIndirectFileDirectory(potential As String, Optional ByVal errLog As Log = Nothing) As Log
        ' The directory is only used for indirect evaluation files, so it is not checked when
        ' there are no indirect responses.
        ValidateLog(errLog)
        If Not mySOS.HasIndirectResponses(True) Then
            Return errLog
        Else
            Return MyBase.TestIndirectFileDirectory(potential, errLog)
        End If
    End Function

    ''' <inheritdoc cref="Evaluator.TestPurgeIndirectFiles(Boolean, Log)"/>
    ''' <remarks>headdoc: Evaluator.TestPurgeIndirectFiles
    ''' </remarks>
    Public Overrides Function TestPurgeIndirectFiles(potential As Boolean, Optional ByVal errLog As Log = Nothing) As Log
        ' Purging applies only to indirect files, so this check is also skipped when no
        ' indirect responses exist.
        ValidateLog(errLog)
        If Not mySOS.HasIndirectResponses(True) Then
            Return errLog
        Else
            Return MyBase.TestPurgeIndirectFiles(potential, errLog)
        End If
    End Function

    ''' <summary>
    ''' Tests for errors in the definition of this <c>Evaluator</c>'s 
    ''' <see cref="Evaluator.AllAssemblies">AllAssemblies</see>. Records to the 
    ''' <paramref name="errLog"/> if errors are detected.
    ''' </summary>
    ''' <inheritdoc cref="TestIndirectParameterFilePattern(String, Log)" select="returns|param[@name='errLog']"/>
    ''' <remarks>Errors are recorded if:
    ''' <list type="bullet">
    ''' <item>There are no assemblies defined.</item>
    ''' <item>Any defined assembly 
    ''' <list type="bullet">
    ''' <item>Fails the tests defined in 
    ''' <see cref="TestAssembly(String, Log)">TestAssembly(String, Log)</see></item>
    ''' <item> Is not mapped by at least one <c>ResponseFunction</c> 
    ''' <see cref="ResponseFunction.AssemblyMaps">AssemblyMaps</see>.</item>
    ''' </list></item>
    ''' </list></remarks>
    Public Overrides Function TestAllAssemblies(Optional ByVal errLog As Log = Nothing) As Log
        ' ValidateLog comes before the gate, as in the indirect checks, so the returned log is
        ' prepared on both paths.
        ValidateLog(errLog)
        ' Assemblies serve direct evaluation only. Without any direct response, having no
        ' assemblies is not an error.
        If Not mySOS.HasDirectResponses(True) Then
            Return errLog
        Else
            Return MyBase.TestAllAssemblies(errLog)
        End If
    End Function

    ''' <summary>
    ''' Tests for errors in the definition of <paramref name="assm"/>. Records to the
    ''' <paramref name="errLog"/> if errors are detected.
    ''' </summary>
    ''' <inheritdoc cref="TestAllAssemblies(Log)" select="returns"/>
    ''' <param name="assm">The assembly to check.</param>
    ''' <inheritdoc cref="TestIndirectParameterFilePattern(String, Log)" select="param[@name='errLog']"/>
    ''' <remarks>Errors recorded if:
    ''' <list type="bullet">
    ''' <item><paramref name="assm"/> is not defined.</item>
    ''' <item><paramref name="assm"/> extends beyond the end of 
    ''' <see cref="Evaluator.GetTotalAssembliesWidth">defined assemblies</see>.</item>
    ''' </list></remarks>
    Public Overrides Function TestAssembly(assm As String, Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' Gated on direct responses like TestAllAssemblies, so a single assembly is never
        ' flagged when the whole assembly set would not be.
        If Not mySOS.HasDirectResponses(True) Then
            Return errLog
        Else
            Return MyBase.TestAssembly(assm, errLog)
        End If
    End Function

    ''' <summary>
    ''' Tests for errors in the definition of this <c>Evaluator</c>'s assemblies.
    ''' Records to the <paramref name="errLog"/> if errors are detected.
    ''' </summary>
    ''' <inheritdoc cref="TestIndirectParameterFilePattern(String, Log)" select="returns|param[@name='errLog']"/>
    ''' <remarks>Errors recorded if:
    ''' <list type="bullet">
    ''' <item>This <c>Evaluator</c> does not provide any defined assemblies.</item>
    ''' </list></remarks>
    Public Overrides Function TestHasAssemblies(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' Same direct-response gate. An SOS with only indirect or internal responses may
        ' define no assemblies.
        If Not mySOS.HasDirectResponses(True) Then
            Return errLog
        Else
            Return MyBase.TestHasAssemblies(errLog)
        End If
    End Function

    ''' <summary>
    ''' Tests for errors in all defined <c>ResponseFunction</c>s'
    ''' <see cref="ResponseFunction.AssemblyMaps">AssemblyMaps</see> in the context of this <c>Evaluator</c>.
    ''' Records to the <paramref name="errLog"/> if errors are detected.
    ''' </summary>
    ''' <inheritdoc cref="TestIndirectParameterFilePattern(String, Log)" select="returns|param[@name='errLog']"/>
    ''' <remarks>Errors are recorded if any tests for
    ''' <see cref="TestAssemblyMapping(ResponseFunction, String, Log)">AssemblyMapping(ResponseFunction, String, Log)</see> fail. 
    ''' This includes any failure of assemblies to be 
    ''' <see cref="TestAllAssemblies(Log)">well-defined</see>.</remarks>
    Public Overrides Function TestAllAssemblyMappings(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' Mapping checks depend on assemblies, so they use the same direct-response gate as
        ' the assembly checks.
        If Not mySOS.HasDirectResponses(True) Then
            Return errLog
        Else
            Return MyBase.TestAllAssemblyMappings(errLog)
        End If
    End Function

    ''' <summary>
    ''' Tests for errors in <paramref name="respFunc"/>'s 
    ''' <see cref="ResponseFunction.AssemblyMaps">AssemblyMaps</see> targeting <paramref name="assm"/> in the context of this <c>Evaluator</c>.
    ''' Records to the <paramref name="errLog"/> if errors are detected.
    ''' </summary>
    ''' <inheritdoc cref="TestIndirectParameterFilePattern(String, Log)" select="returns|param[@name='errLog']"/>
    ''' <param name="respFunc">The <see cref="ResponseFunction">ResponseFunction</see> to check.</param>
    ''' <param name="assm">The target assembly.</param>
    ''' <remarks>Errors are recorded if <list type="bullet">
    ''' <item>The <paramref name="assm"/> fails the tests of 
    ''' <see cref="TestAssembly(String, Log)">TestAssembly(String, Log)</see>.</item>
    ''' <item><c>respFunc</c> has no defined <c>AssemblyMaps</c> specifically targeting <paramref name="assm"/>.</item>
    ''' </list></remarks>
    Public Overrides Function TestAssemblyMapping(respFunc As ResponseFunction, assm As String,
                                           Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' Uses the same gate as TestAllAssemblyMappings so the two checks agree on when
        ' mappings matter.
        If Not mySOS.HasDirectResponses(True) Then
            Return errLog
        Else
            Return MyBase.TestAssemblyMapping(respFunc, assm, errLog)
        End If
    End Function

    ''' <summary>
    ''' Tests for errors in all defined <c>ResponseFunction</c>s'
    ''' <see cref="ResponseFunction.EvaluatorMaps">EvaluatorMaps</see> 
    ''' in the context of this <c>Evaluator</c>.
    ''' Records to the <paramref name="errLog"/> if errors are detected.
    ''' </summary>
    ''' <inheritdoc cref="TestAllAssemblyMappings(Log)" select="returns|remarks|param"/>
    Public Overrides Function TestAllEvaluatorMappings(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' Evaluator mappings follow the same direct-response gate as assembly mappings.
        If Not mySOS.HasDirectResponses(True) Then
            Return errLog
        Else
            Return MyBase.TestAllEvaluatorMappings(errLog)
        End If
    End Function

    ''' <summary>
    ''' Tests for errors in <paramref name="respFunc"/>'s <c>EvaluatorMaps</c>  
    '''  targeting <paramref name="assm"/> in the context of this <c>Evaluator</c>.
    ''' Records to the <paramref name="errLog"/> if errors are detected.
    ''' </summary>
    ''' <inheritdoc cref="TestAssemblyMapping(ResponseFunction, String, Log)" select="returns|remarks|param"/>
    Public Overrides Function TestEvaluatorMapping(respFunc As ResponseFunction,
                                           assm As String, Optional ByVal errLog As Log = Nothing) _
                                                As Log
        ValidateLog(errLog)
        ' Same direct-response gate as TestAllEvaluatorMappings.
        If Not mySOS.HasDirectResponses(True) Then
            Return errLog
        Else
            Return MyBase.TestEvaluatorMapping(respFunc, assm, errLog)
        End If
    End Function

#Region "Rollups"
    ''' <summary>
    ''' Overrides can be used to control how the evaluator handles rollup <c>ResponseFunction</c>s
    ''' to verify that the appropriate data is provided.
    ''' </summary>
    Public Overrides Function TestAllResponseFunctionDirectInput(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' Direct input is only required when direct responses exist.
        If Not mySOS.HasDirectResponses(True) Then
            Return errLog
        Else
            Return MyBase.TestAllResponseFunctionDirectInput(errLog)
        End If
    End Function

    ''' <summary>
    ''' Overrides can be used to control how the evaluator handles rollup <c>ResponseFunction</c>s
    ''' to verify that the appropriate data is provided.
    ''' </summary>
    Public Overrides Function TestResponseFunctionDirectInput(respFunc As ResponseFunction, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' Same gate as TestAllResponseFunctionDirectInput, applied to one response function.
        If Not mySOS.HasDirectResponses(True) Then
            Return errLog
        Else
            Return MyBase.TestResponseFunctionDirectInput(respFunc, errLog)
        End If
    End Function
#End Region

    ''' <summary>
    ''' Returns all indirect <c>ResponseFunction</c>s for all the 
    ''' <c>Entity</c>s holding them associated with the system of systems owning this <c>Evaluator</c>.  
    ''' </summary>
    Public Overrides Function GetAllIndirectResponseFunctions() As IReadOnlyKeyedCollection(Of Guid, ResponseFunction)
        ' Includes echelons (with their subechelons) and selected models, not only the system
        ' of systems' own elements.
        Return GetAllResponses(ResponseFunction.EvaluationModeEnum.Indirect, True)
    End Function

    Public Overrides Function GetAllDirectResponseFunctions() As IReadOnlyKeyedCollection(Of Guid, ResponseFunction)
        ' Mirrors GetAllIndirectResponseFunctions with the Direct mode, so both lists draw
        ' from the same sources.
        Return GetAllResponses(ResponseFunction.EvaluationModeEnum.Direct, True)
    End Function


    ''' <summary>
    ''' Clears the SOS link before the base detach. After this, SystemOfSystems returns Nothing,
    ''' and every Test override above dereferences mySOS and would throw a
    ''' NullReferenceException.
    ''' </summary>
    Public Overrides Sub Detach()
        mySOS = Nothing
        MyBase.Detach()
    End Sub

#Region "Equality Members"

    ''' <summary>
    ''' Compares only the Evaluator state. The owning system of systems is not part of equality,
    ''' so evaluators in different SOSs can be equal.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim tObj As SOSEvaluator = TryCast(obj, SOSEvaluator)
        If tObj Is Nothing Then Return False
        ' The casts select the Evaluator equality operator rather than reference comparison.
        Return CType(Me, Evaluator) = CType(tObj, Evaluator)
    End Function

    ''' <summary>
    ''' The type check comes first, so a non-SOS evaluator is never equal even if its base state
    ''' matches.
    ''' </summary>
    Overloads Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        Dim asSOSEval As SOSEvaluator = TryCast(other, SOSEvaluator)
        If asSOSEval Is Nothing Then Return False
        If Not MyBase.Equals(other, idMap) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Follows the same order as Equals(IEntity, GUIDMapManager): type first, then the base
    ''' comparison that ignores GUIDs.
    ''' </summary>
    Overloads Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Dim asSOSEval As SOSEvaluator = TryCast(other, SOSEvaluator)
        If asSOSEval Is Nothing Then Return False
        If Not MyBase.NonGUIDEquals(other) Then Return False
        Return True
    End Function

#End Region

    ''' <summary>
    ''' Collects response functions of one evaluation mode from the SOS's constraints and both
    ''' kinds of suboption dependency. When incEchsAndModels is True, it also collects from
    ''' every subechelon at any depth and from selected models only. Everything goes into one
    ''' collection.
    ''' </summary>
    Protected Function GetAllResponses(ofType As ResponseFunction.EvaluationModeEnum,
                                       Optional incEchsAndModels As Boolean = False) _
                                                As IReadOnlyKeyedCollection(Of Guid, ResponseFunction)
        Dim retVal As New UIDKeyedCollection(Of ResponseFunction)
        With mySOS
            If .Constraints.Count > 0 Then
                For Each cnst In .Constraints
                    If cnst.EvaluationMode = ofType Then retVal.Add(CType(cnst, ResponseFunction))
                Next
            End If
            If .NecessitationSuboptionDependencies.Count > 0 Then
                For Each nsdep In .NecessitationSuboptionDependencies
                    If nsdep.EvaluationMode = ofType Then retVal.Add(CType(nsdep, ResponseFunction))
                Next
            End If
            If .ObviationSuboptionDependencies.Count > 0 Then
                For Each ndep In .ObviationSuboptionDependencies
                    If ndep.EvaluationMode = ofType Then retVal.Add(CType(ndep, ResponseFunction))
                Next
            End If
            ' The default is False here, but both overrides above pass True, so evaluator
            ' checks always see echelon and model responses.
            If incEchsAndModels Then
                For Each ech In .Subechelons
                    ' Passing retVal as the target makes the recursive calls append into this
                    ' collection instead of returning separate ones.
                    GetAllResponses(ech, ofType, True, retVal)
                Next
                For Each mdl In .SelectedModels
                    ' Only selected models contribute. Responses on unselected models are
                    ' never gathered.
                    GetAllResponses(mdl, ofType, retVal)
                Next
            End If
        End With
        Return retVal
    End Function

    ''' <summary>
    ''' Echelon overload. Only Constraints are read from an echelon; echelons contribute no
    ''' suboption dependencies.
    ''' </summary>
    Protected Function GetAllResponses(fromEch As Echelon, ofType As ResponseFunction.EvaluationModeEnum,
                                       Optional incSubechelons As Boolean = False, Optional into As UIDKeyedCollection(Of ResponseFunction) = Nothing) _
                                                As IReadOnlyKeyedCollection(Of Guid, ResponseFunction)
        ' Reuses the caller's collection when one is passed, so the return value is that same
        ' instance. A fresh collection is made only for a top-level call.
        Dim retVal As UIDKeyedCollection(Of ResponseFunction) = If(into, New UIDKeyedCollection(Of ResponseFunction))
        With fromEch
            If .Constraints.Count > 0 Then
                For Each cnst In .Constraints
                    If cnst.EvaluationMode = ofType Then retVal.Add(CType(cnst, ResponseFunction))
                Next
            End If
        End With
        If incSubechelons Then
            For Each ech In fromEch.Subechelons
                ' Recursion passes True and the shared collection, so each nested level is
                ' walked and gathered into one result.
                GetAllResponses(ech, ofType, True, retVal)
            Next
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Model overload. It reads constraints and both dependency lists but does not recurse,
    ''' because models are not walked for sub-elements here.
    ''' </summary>
    Protected Function GetAllResponses(m As Model, ofType As ResponseFunction.EvaluationModeEnum,
                                       Optional into As UIDKeyedCollection(Of ResponseFunction) = Nothing) _
                                            As IReadOnlyKeyedCollection(Of Guid, ResponseFunction)
        ' As in the echelon overload, the caller's collection is extended in place when given.
        Dim retVal As UIDKeyedCollection(Of ResponseFunction) = If(into, New UIDKeyedCollection(Of ResponseFunction))
        If m.Constraints.Count > 0 Then
            For Each cnst In m.Constraints
                If cnst.EvaluationMode = ofType Then retVal.Add(CType(cnst, ResponseFunction))
            Next
        End If
        If m.NecessitationSuboptionDependencies.Count > 0 Then
            For Each sdep In m.NecessitationSuboptionDependencies
                If sdep.EvaluationMode = ofType Then retVal.Add(CType(sdep, ResponseFunction))
            Next
        End If
        If m.ObviationSuboptionDependencies.Count > 0 Then
            For Each sdep In m.ObviationSuboptionDependencies
                If sdep.EvaluationMode = ofType Then retVal.Add(CType(sdep, ResponseFunction))
            Next
        End If
        Return retVal
    End Function

#End Region

#Region "Construction & Cloning"
    ''' <summary>
    ''' Makes a new one for the indicated <paramref name="forSOS"/> with a default name.
    ''' </summary>
    Protected Sub New(forSOS As SystemOfSystems)
        ' An empty name is passed through, and the base constructor decides the default.
        Me.New(forSOS, String.Empty)
    End Sub

    ''' <summary>
    ''' Makes a new one for the indicated <paramref name="forSOS"/> with the given 
    ''' <paramref name="name"/>.
    ''' </summary>
    Protected Sub New(forSOS As SystemOfSystems, name As String)
        ' The base constructor runs before mySOS is assigned. Any overridable member it calls
        ' sees mySOS as Nothing.
        MyBase.New(name)
        mySOS = forSOS
    End Sub

    ''' <summary>
    ''' Makes a copy of <paramref name="copy"/> in the context of a <paramref name="forSOS"/>, 
    ''' optionally copying its UID as well.
    ''' </summary>
    Public Sub New(copy As ModelEvaluator, forSOS As SystemOfSystems, Optional copyUID As Boolean = False)
        ' Builds an SOS evaluator from a ModelEvaluator's base state. The SOS comes only from
        ' forSOS. This overload defaults copyUID to False.
        MyBase.New(copy, copyUID)
        mySOS = forSOS
    End Sub

    ''' <summary>
    ''' Makes a copy of <paramref name="copy"/> in the context of a <paramref name="forSOS"/>, 
    ''' optionally copying its UID as well.
    ''' </summary>
    Protected Sub New(copy As SOSEvaluator, forSOS As SystemOfSystems, Optional copyUID As Boolean = True)
        ' This overload defaults copyUID to True, unlike the single-argument copy constructor
        ' below.
        MyBase.New(copy, copyUID)
        mySOS = forSOS
    End Sub

    ''' <summary>
    ''' Makes an identical copy of <paramref name="copy"/>, optionally copying its UID as well.
    ''' </summary>
    ''' <param name="copyUID">When <c>True</c> copies the UID from <paramref name="copy"/>,
    ''' otherwise, generates a unique UID.</param>
    Protected Sub New(copy As SOSEvaluator, Optional copyUID As Boolean = False)
        ' Keeps the copy's SOS. If the copy was detached, the new evaluator also has no SOS.
        Me.New(copy, copy.mySOS, copyUID)
    End Sub

#End Region

End Class

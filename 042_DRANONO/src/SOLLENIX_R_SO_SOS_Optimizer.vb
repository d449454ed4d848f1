Imports System.Numerics

Imports SOLLENIX.FrontEnd.Managed

Imports TMO.IterationDataSet
Imports TMO.SOLLENIXInterface

Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util

''' <summary>
''' Iteration data set that exposes add, remove, clear and history length through Overloads members
''' passing straight to IterationDataSet, so the optimizers here can manage their results. Clone
''' keeps the derived type.
''' </summary>
Public Class NewIterationDataSet

    Inherits IterationDataSet

#Region "Methods"

    ''' <summary>
    ''' Adds the given <see cref="IterationData"/> object to this
    ''' <see cref="NewIterationDataSet"/>.
    ''' </summary>
    ''' <param name="data">
    ''' The <see cref="IterationData"/> to be added to this object.
    ''' </param>
    ''' <remarks>
    ''' This method should be limited in accessibility to 
    ''' <see cref="Friend"/> only.  The idea is that only the
    ''' <see cref="JEGAMOSOSOptimizer"/> should be allowed to insert data.
    ''' </remarks>
    Public Overloads Sub Add(ByVal data As IterationData)
        MyBase.Add(data)
    End Sub

    ''' <summary>
    ''' Removes any <see cref="IterationData"/> at the given iteration
    ''' from this <see cref="NewIterationDataSet"/> and returns whether
    ''' it was successful.
    ''' </summary>
    ''' <param name="iteration">
    ''' The iteration from which to remove any associated
    ''' <see cref="IterationData"/> from this object.
    ''' </param>
    ''' <remarks>
    ''' This method should be limited in accessibility to 
    ''' <see cref="Friend"/> only.  The idea is that only the
    ''' <see cref="JEGAMOSOSOptimizer"/> should be allowed to remove data.
    ''' </remarks>
    Public Overloads Function Remove(ByVal iteration As Integer) As Boolean
        Return MyBase.Remove(iteration)
    End Function

    ''' <summary>
    ''' Clears all <see cref="IterationData"/> from this
    ''' <see cref="NewIterationDataSet"/>.
    ''' </summary>
    ''' <remarks>
    ''' This method should be limited in accessibility to 
    ''' <see cref="Friend"/> only.  The idea is that only the
    ''' <see cref="JEGAMOSOSOptimizer"/> should be allowed to clear data.
    ''' </remarks>
    Public Overloads Sub Clear()
        MyBase.Clear()
    End Sub

    ''' <summary>
    ''' Clears the <see cref="IterationData"/> associated with the given
    ''' <paramref name="iteration"/> from this
    ''' <see cref="NewIterationDataSet"/>.
    ''' </summary>
    ''' <remarks>
    ''' This method should be limited in accessibility to 
    ''' <see cref="Friend"/> only.  The idea is that only the
    ''' <see cref="JEGAMOSOSOptimizer"/> should be allowed to clear data.
    ''' </remarks>
    Public Overloads Sub Clear(ByVal iteration As Integer)
        MyBase.Clear(iteration)
    End Sub

    ''' <summary>
    ''' Performs a type-safe query for a <see cref="NewIterationDataSet"/> clone.
    ''' </summary>
    ''' <param name="forSOS">
    ''' The system of systems for which the clone is sought.
    ''' </param>
    ''' <param name="copyUID">
    ''' A boolean flag indicating whether or not to copy the UID of this 
    ''' ISOSEntity to the copy.
    ''' </param>
    ''' <returns>
    ''' The copy of this entity.
    ''' </returns>
    Public Overrides Function Clone(
       ByVal forSOS As SystemOfSystems,
       Optional ByVal copyUID As Boolean = False) As ISOSEntity

        ' Returning the derived type lets the optimizer copy constructors DirectCast the clone to
        ' NewIterationDataSet.
        Return New NewIterationDataSet(Me, forSOS, copyUID)

    End Function

#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets or sets the maximum length of the history of iterations (data) to
    ''' be maintained by this <see cref="NewIterationDataSet"/>.  
    ''' </summary>
    ''' <value>
    ''' A positive integer value, if a length is being enforced on the
    ''' history or -1 if no length should be enforced and ALL iterations
    ''' should be maintained (default).
    ''' </value>
    Public Overloads Property HistoryLength() As Integer
        Get
            ' A positive value limits the history; -1 keeps every iteration.
            Return MyBase.HistoryLength
        End Get
        Set(ByVal value As Integer)
            MyBase.HistoryLength = value
        End Set
    End Property

#End Region

#Region "CTors"

    ''' <summary>
    ''' Constructs a new, empty <see cref="NewIterationDataSet"/> for 
    ''' the given <see cref="SystemOfSystems"/>.
    ''' </summary>
    ''' <param name="forSOS">The <see cref="SystemOfSystems"/> for which this is
    ''' gathering data.</param>
    Public Sub New(ByVal forSOS As SystemOfSystems)
        ' The set gets an empty name; Setup uses the other constructor to give it a descriptive
        ' one.
        Me.New(forSOS, String.Empty)
    End Sub

    ''' <summary>
    ''' Constructs a new, empty <see cref="NewIterationDataSet"/> of the given 
    ''' <paramref name="name"/> for the given <paramref name="forSOS"/>.
    ''' </summary>
    ''' <param name="forSOS">The <see cref="SystemOfSystems"/> for which this is
    ''' gathering data.</param>
    ''' <param name="name">The name to give to the new
    ''' <see cref="NewIterationDataSet"/>.</param>
    Public Sub New(ByVal forSOS As SystemOfSystems, ByVal name As String)
        MyBase.New(forSOS, name)
    End Sub

    ''' <summary>
    ''' Copy constructor for the generation of copies.
    ''' </summary>
    ''' <param name="copy">The <see cref="NewIterationDataSet"/> to be copied.</param>
    ''' <param name="forSOS">The <see cref="SystemOfSystems"/> for which this is
    ''' gathering data.</param>
    ''' <param name="copyUID">A boolean flag indicating whether or not the UniquelyIdentified 
    ''' properties (name, description, uid) should be copied from
    ''' <paramref name="copy"/>.  True indicates that they should be copied.
    ''' False (the default) indicates that they should not be copied.</param>
    Public Sub New(ByVal copy As IterationDataSet, ByVal forSOS As SystemOfSystems, _
                   Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, forSOS, copyUID)
    End Sub

    ''' <summary>
    ''' Copy constructor for the generation of copies.
    ''' </summary>
    ''' <param name="copy">The <see cref="NewIterationDataSet"/> to be copied.</param>
    ''' <param name="copyUID">A boolean flag indicating whether or not the UniquelyIdentified 
    ''' properties (name, description, uid) should be copied from
    ''' <paramref name="copy"/>.  True indicates that they should be copied.
    ''' False (the default) indicates that they should not be copied.</param>
    Public Sub New(ByVal copy As IterationDataSet, Optional ByVal copyUID As Boolean = False)
        ' The copy stays with the source's system of systems.
        Me.New(copy, copy.SystemOfSystems, copyUID)
    End Sub


#End Region

End Class

''' <summary>
''' Multi-objective SOLLENIX optimizer with one objective to maximize per response function group.
''' Results per iteration are kept in _solutions, and the design space is mapped in Setup and
''' cleared after teardown.
''' </summary>
Public Class SOLLENIXFlatMOSOSOptimizer
    Inherits JEGAMOSOSOptimizer

#Region "Fields"

    ''' <summary>
    ''' Stores the <see cref="NewIterationDataSet"/> class object.
    ''' </summary>
    Private _solutions As NewIterationDataSet

    ''' <summary>
    ''' Stores the DesignSpace that defines the design space over which
    ''' this <see cref="SOLLENIXFlatMOSOSOptimizer"/> is optimizing.
    ''' </summary>
    Private _dSpace As DesignSpace

    ''' <summary>
    ''' Stores the number of hard constraints in this
    ''' <see cref="SOLLENIXFlatMOSOSOptimizer"/> during current run.
    ''' </summary>
    Private _hardConCt As Integer


#End Region

#Region "Overridable Methods"

    ''' <summary>
    ''' Gets the long term type name for this <see cref="BaseSOSOptimizer"/>.
    ''' </summary>
    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return GetTypeName(Of SOLLENIXFlatMOSOSOptimizer)(Me, "Name")
        End Get
    End Property

    ''' <summary>
    ''' Computes the number of possibilities to be considered by this
    ''' <see cref="SOLLENIXFlatMOSOSOptimizer"/> if asked to find the exact optimal design
    ''' by brute force.
    ''' </summary>
    ''' <returns>
    ''' The number of possibilities.
    ''' </returns>
    Public Overrides Function ComputeSolutionSpaceSize() As BigInteger
        Dim desMap = _dSpace
        ' When Setup has not run or teardown cleared _dSpace, a fresh design space is mapped. It
        ' is not cached, so each such call maps again.
        If (desMap Is Nothing) Then desMap = SOSConfigurationFormulator.MapCompleteDesignSpace(mySOS)
        Return desMap.ComputeSizeOfSearchSpace()
    End Function

    ''' <summary>
    ''' Gets the complete <see cref="DesignSpace"/> for the system of systems.
    ''' </summary>
    ''' <returns>
    ''' The complete <see cref="DesignSpace"/> for the system of systems.
    ''' </returns>
    Public Overrides Function GetDesignSpace() As DesignSpace
        Dim desMap = _dSpace
        If (desMap Is Nothing) Then desMap = SOSConfigurationFormulator.MapCompleteDesignSpace(mySOS)
        Return desMap
    End Function

    Public Overrides Function CreateUpgradeConfig(ByVal extractor As IVariableExtractor, _
            Optional ByVal desMap As DesignSpace = Nothing) As SOSUpgradeConfiguration
        ' The design space defaults to GetDesignSpace, which maps one if _dSpace is unset.
        ' Timeframe ranges from the system of systems are passed along.
        If (desMap Is Nothing) Then desMap = GetDesignSpace()
        Return SOSConfigurationFormulator.GetUpgradeConfiguration(extractor, mySOS, desMap, mySOS.EnumerateTimeframeRanges())
    End Function

    ''' <summary>
    ''' Configures this <see cref="SOLLENIXFlatMOSOSOptimizer"/> for solution by
    ''' SOLLENIX.
    ''' </summary>
    ''' <param name="errLog">
    ''' The <see cref="Log"/> to which errors, warnings, and other
    ''' notifications should be written as this object is setup for solving.
    ''' </param>
    ''' <returns>
    ''' The <see cref="Log"/> to which errors, warnings, and other
    ''' notifications were written as this object is setup for solving.
    ''' <paramref name="errLog"/> if that was what was passed in or a
    ''' reference to the newly created <see cref="Log"/> that was generated
    ''' if <see langword="Nothing"/> was passed in.
    ''' </returns>
    Public Overrides Function Setup(Optional ByVal errLog As Log = Nothing) As Log

        ' Ensure a log instance exists.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Create a design space.
        _dSpace = SOSConfigurationFormulator.MapCompleteDesignSpace(mySOS)

        ' Create a data instance to hold the solutions.
        _solutions = New NewIterationDataSet( _
          mySOS, _
          "Results of " & StringID & " @ " & Date.Now.ToString())
        ' The new results set takes the optimizer's current history length. Later changes reach it
        ' through me_ChangedHistoryLength. Each Setup replaces _solutions, so results from earlier
        ' runs are no longer reachable through AllData.
        _solutions.HistoryLength = HistoryLength
        ' _dSpace is mapped before the base setup so it is available when LoadProblemConfiguration
        ' loads variables from it.
        Return MyBase.Setup(errLog)

    End Function

    ''' <summary>
    ''' Evaluates the given <see cref="MDesign"/> and assigns its objective and
    ''' constraint values.
    ''' </summary>
    ''' <param name="des">
    ''' The <see cref="MDesign"/> to be evaluated.
    ''' </param>
    ''' <param name="injections">
    ''' Additional designs to be injected into the population can be
    ''' returned via this list.
    ''' </param>
    ''' <returns>
    ''' True if the evaluation succeeds, False otherwise.
    ''' </returns>
    Public Overrides Function Evaluate( _
            ByVal des As MDesign, _
            ByVal injections As System.Collections.Generic.List(Of MDesign)) As Boolean

        ' First see if the sollenix optimizer has already evaluated this 
        ' designreading and assigned it an upgrade configuration.
        Dim config = TryCast(des.GetTag(), SOSUpgradeConfiguration)

        ' An exception from building, evaluating, assessing fitness or local search ends here and
        ' yields False. Designs already added to injections before the failure stay in that list.
        Try
            ' Only untagged designs are built and evaluated here. Designs injected below already
            ' carry their configuration, so this branch does not run for them again, and the
            ' work-list is never restarted from an injected design.
            If (config Is Nothing) Then

                ' Build the upgrade config from the design itself.
                config = BuildUpgradeConfiguration(des)

                ' Note that BuildUpgradeConfiguration(des) does NOT evaluate the
                ' SOSUpgdateConfiguration it builds from the initial design.
                ' So compute all of the hi-fi responses
                Dim extraSosConfigs = Evaluator.ComputeAllResponses(config, RunLog).Second ' Returns aggregated gradient configs, if they exist, but we only want results.

                ' Compute the overall fitness of the new config using the results we just obtained
                FitnessAssessor.AssessFitness(config, ResponseFunctionGroups, RunLog)

                ' Set the SOSUpgradeConfig as the design's tag.
                des.SetTag(config)

                ' Set the objective(s) on the design.
                Dim cnt = ResponseFunctionGroups.Count
                For i = 0 To cnt - 1
                    ' Objective i is the i-th response function group, the same order
                    ' LoadProblemConfiguration uses to add objectives. Reordering the groups
                    ' between problem loading and evaluation would mismatch values and objectives.
                    des.SetObjective(CUInt(i), config(ResponseFunctionGroups(i).GetTypeAndIDString()))
                Next

                ' Similar to calling ComputeHardConstraintViolations in sosrace
                RecordConValues(mySOS, des, config, _hardConCt)

                ' We have initial evaluations. Compute execessive grad config evaluations.
                ' NOTE that evaluate will be called after this returns, but computing all of the extra 
                ' grads AFTER this list has been passed back to the FE causes problems, so we must evaluate
                ' the designs/configs in the FE injection machinery.
                If (Not extraSosConfigs Is Nothing) Then
                    ' Work-list loop over the gradient configurations. Each one is taken from the
                    ' front and may add more to the back, so the loop runs until no evaluation
                    ' returns new configurations. Every configuration reached this way becomes its
                    ' own injected design.
                    While extraSosConfigs.Count > 0
                        ' Evaluate the new point
                        Dim extraSosConfig = extraSosConfigs(0)
                        ' The entry is removed before any follow-ups are appended, so
                        ' configurations are handled first-in, first-out. The count shrinks by one
                        ' per pass and grows only when ComputeAllResponses returns more.
                        extraSosConfigs.RemoveAt(0)

                        ' Compute gradient configs computed for extraSosConfig (which WILL NOT contain gradient computations for the initial upgrade config passed in here)
                        Dim extraSosConfigs2 = Evaluator.ComputeAllResponses(extraSosConfig, RunLog).Second

                        ' Nothing means this point produced no further gradient configurations.
                        If Not extraSosConfigs2 Is Nothing Then
                            ' Keep computing gradient designs
                            extraSosConfigs.AddRange(extraSosConfigs2)
                        End If

                        ' Fitness is assessed only after responses for this point are computed,
                        ' because the assessment uses those results.
                        FitnessAssessor.AssessFitness(extraSosConfig, ResponseFunctionGroups, RunLog)

                        ' Make a new design instance to hold the extra gradient "info"
                        Dim extraDes = MDesign.Create(des)

                        ' Fill the new design instance with the extra design info
                        Dim exList = SOSConfigurationFormulator.GetUpgradeList(extraSosConfig, GetDesignSpace(), Nothing)
                        ' Variable indices follow the position in the upgrade list, starting at 0.
                        ' For example, the third entry is written to variable 2.
                        Dim counter As ULong = 0
                        For Each value In exList
                            extraDes.SetVariable(counter, value)
                            counter = counter + 1
                        Next

                        ' With its configuration as tag, the injected design takes the
                        ' already-tagged branch when SOLLENIX evaluates it later. It is not rebuilt or
                        ' re-evaluated there; it only goes through local search.
                        extraDes.SetTag(extraSosConfig)

                        ' Set the objective(s) on the design.
                        Dim cnt2 = ResponseFunctionGroups.Count
                        For i = 0 To cnt2 - 1
                            extraDes.SetObjective(CUInt(i), extraSosConfig(ResponseFunctionGroups(i).GetTypeAndIDString()))
                        Next

                        ' Similar to calling ComputeHardConstraintViolations in sosrace
                        RecordConValues(mySOS, extraDes, extraSosConfig, _hardConCt)

                        ' The design is injected only after its tag, objectives and constraint
                        ' values are all set.
                        injections.Add(extraDes)
                    End While
                End If
            Else
                ' The design already has a config attached.  This happens when the
                ' config was injected OR the design was evaluated and then passed into the
                ' optimization. 
            End If

            ' Runs for both fresh and pre-tagged designs, so injected designs get local search
            ' too. It depends on _hardConCt, which is zero until LoadProblemConfiguration has run.
            PerformLocalSearch(config, des, GetDesignSpaceMap(), injections, _hardConCt)

            Return True

        Catch ex As Exception

            ' The entry's UserData pairs the design's index list with its configuration. If the
            ' failure came from BuildUpgradeConfiguration, config is still Nothing in that pair.
            RunLog.AddEntry( _
              LogCategories.Error, _
              "Exception of type " & ex.GetType().FullName & _
              " was caught while evaluating design reading: """ & _
              ExtractFullMessage(ex, True, True) & """" & _
              System.Environment.NewLine & _
              "The associated design will be considered ill-conditioned by " & _
              "SOLLENIX and discarded.", Nothing).UserData = MakePair( _
                            Of IReadOnlyList(Of Double), SOSUpgradeConfiguration)( _
                            BuildIndexList(des), config)


            ' False tells SOLLENIX this design failed; the log text says SOLLENIX treats it as
            ' ill-conditioned and discards it.
            Return False

        End Try

    End Function

    Public Overrides Function SOLLENIXEvaluate(designs As DesignVector, injections As System.Collections.Generic.List(Of MDesign)) As Boolean

        ' Only designs without a tag are collected, so designs evaluated earlier or injected with
        ' a configuration are not recomputed. designs.Count is an upper bound on the list size.
        Dim validLevelEvals As New List(Of SOSUpgradeConfiguration)(designs.Count)

        Try
            Dim totalValid = True

            ' Build an SOSUpgradeConfiguration for every MDesign in the designs DesignVector
            For cnt1 = 0 To designs.Count - 1
                ' The element is an MDesign despite the variable name.
                Dim config = designs(cnt1)

                ' Get the current upgrade config from the design itself.
                Dim iugc = TryCast(config.GetTag(), SOSUpgradeConfiguration)
                If (iugc Is Nothing) Then

                    ' Build the upgrade config from the design itself.
                    iugc = BuildUpgradeConfiguration(config)

                    ' The tag is set right away so the second loop can read it back. Later
                    ' Evaluate calls on this design will then skip rebuilding it.
                    validLevelEvals.Add(iugc)
                    config.SetTag(iugc)

                End If
            Next
            ' Compute the low-fi responses of the new configs
            Dim responsegroups = ResponseFunctionGroups

            ' When every design already had a tag, nothing is evaluated in batch.
            If (validLevelEvals.Count > 0) Then

                ' The batch result is not used. This path never adds to injections, unlike
                ' Evaluate.
                Evaluator.ComputeAllResponses(validLevelEvals, RunLog)

                ' Compute the overall fitness of the new configs using the low-fi results we just obtained
                FitnessAssessor.AssessFitness(validLevelEvals, ResponseFunctionGroups, RunLog)

            End If


            ' Determine if any of the configs are invalid
            For cnt1 = 0 To designs.Count - 1

                ' For each MDesign, we need to iterate over the MDesign's Responses and set those in the MDesign
                ' Then, we need to iterate over the MDesign's GradientResponses and assign those as well
                ' NOTE that we should BE ABLE TO assume we are using aggregated gradient responses at this point.
                ' The BaseEvaluator object should be properly acting as a Gradient evaluator, which consolidates
                ' all the individual responses to give the gradient of a response. This is not the same as the
                ' Gradient object in SOS that describes the change in a response wrt a variable. This lack of 
                ' clarity is a source of great confusion...

                ' Set the objective(s) on the design.
                Dim config = designs(cnt1)
                Dim iugc = TryCast(config.GetTag(), SOSUpgradeConfiguration)

                ' After the first loop every design should carry a tag. A missing one throws, the
                ' Catch below logs it, and the method returns False.
                If iugc Is Nothing Then
                    Throw New ApplicationError("Unable to extract upgrade configuration from supposedly evaluated design.")
                End If

                ' Mark config as ill-conditioned if necessary.
                If (Not iugc.HasResponses()) Then

                    ' Designs without responses are flagged but the loop goes on, so the other
                    ' designs still get objectives and constraint values.
                    config.SetIllconditioned(True)
                    totalValid = False

                Else

                    ' populate objectives in design with overall fitness and response values
                    Dim rgCount = responsegroups.Count
                    For i = 0 To rgCount - 1
                        ' Objective i matches the i-th group added in LoadProblemConfiguration.
                        config.SetObjective(CUInt(i), iugc(responsegroups(i).GetTypeAndIDString()))
                    Next

                    ' Post processing on the config to compute hard constraint violations and store them
                    ' Similar to calling ComputeHardConstraintViolations in sosrace
                    RecordConValues(mySOS, config, iugc, _hardConCt)

                End If
            Next


            ' False when at least one design had no responses.
            Return totalValid

        Catch ex As Exception

            RunLog.AddEntry( _
              LogCategories.Error, _
              "Exception of type " & ex.GetType().FullName & _
              " was caught while evaluating design reading: """ & _
              ExtractFullMessage(ex, True, True) & """" & _
              System.Environment.NewLine & _
              "The associated design will be considered ill-conditioned by " & _
              "SOLLENIX and discarded.", Nothing)


            ' Designs handled before the exception keep the objectives already set. No design is
            ' flagged ill-conditioned by this path.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Gets the <see cref="IterationDataSet"/> to which
    ''' all results data should be written.
    ''' </summary>
    Public Overrides ReadOnly Property AllData() As IterationDataSet
        Get
            Return _solutions
        End Get
    End Property


    ''' <summary>
    ''' Removes the data stored within. 
    ''' </summary>
    Public Overrides Sub RemoveCurrentData()
        ' Only the results are cleared. The design space and hard constraint count stay as they
        ' are.
        _solutions.Clear()
    End Sub

    ''' <summary>
    ''' Performs a type-safe query for a <see cref="SOLLENIXFlatMOSOSOptimizer"/> clone.
    ''' </summary>
    ''' <param name="forSOS">
    ''' The system of systems for which the clone is sought.
    ''' </param>
    ''' <param name="copyUID">
    ''' A boolean flag indicating whether or not to copy the UID of this 
    ''' <see cref="IUniquelyIdentifiable"/> to the copy.
    ''' </param>
    ''' <returns>
    ''' The copy of this entity.
    ''' </returns>
    Public Overrides Function Clone(
       ByVal forSOS As SystemOfSystems,
       Optional ByVal copyUID As Boolean = False) As ISOSEntity

        Return New SOLLENIXFlatMOSOSOptimizer(Me, forSOS, copyUID)

    End Function

    ''' <summary>
    ''' Performs a type-safe query for a <see cref="SOLLENIXFlatMOSOSOptimizer"/> clone.
    ''' </summary>
    ''' <param name="copyUID">
    ''' A boolean flag indicating whether or not to copy the UID of this
    ''' <see cref="SOLLENIXFlatMOSOSOptimizer"/> to the copy.
    ''' </param>
    ''' <returns>
    ''' The copy of this entity.
    ''' </returns>
    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
        Return New SOLLENIXFlatMOSOSOptimizer(Me, copyUID)
    End Function


#End Region

#Region "Destructor and Dispose"

    ''' <summary>
    ''' Stores whether this <see cref="SOLLENIXFlatMOSOSOptimizer"/> has been
    ''' disposed or not.
    ''' </summary>
    Private _disposedValue As Boolean = False

    ''' <summary>
    ''' Dispose implementation that handles disposing of the data collection.
    ''' </summary>
    ''' <param name="disposing">
    ''' True if this call is being made from the 
    ''' disposing interface of the extended IDisposable.Dispose(boolean)
    ''' interface or False if it is being made as a result of finalization.
    ''' </param>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        ' Dispose of the data if not previously disposed.
        If (Not _disposedValue AndAlso disposing) Then _solutions.Dispose()

        ' Set this object as disposed.
        _disposedValue = True

        ' Call my parent.
        MyBase.Dispose(disposing)

    End Sub

#End Region

#Region "Serialization Interface"

    ''' <summary>
    ''' Does the deserialization work for this class.
    ''' </summary>
    ''' <param name="typeTag">
    ''' The type tag to be used to deserialize this
    ''' instance.  See the type tag registration in JEGAMOSOSOptimizer class.
    ''' </param>
    ''' <param name="from">
    ''' The <see cref="InputArchiveNode"/> from which
    ''' this <see cref="IEntity"/> should be extracted.
    ''' </param>
    ''' <param name="forVersion">
    ''' The <see cref="System.Version"/> of the
    ''' tmo serialization document this node came from.
    ''' </param>
    ''' <param name="errLog">
    ''' The <see cref="Log"/> to which issues are
    ''' to be reported during processing of the serialization
    ''' document.  See remarks for more information on error
    ''' handling.
    ''' </param>
    ''' <returns>
    ''' The log to which any problems found during 
    ''' deserialization were reported.  This may have just
    ''' been defined or may have been a pre-existing
    ''' instance.
    ''' </returns>
    ''' <remarks>
    ''' Note that the errLog parameter may BE NULL when this method is called.
    ''' This method is written to report all errors in as generic
    ''' a way as possible and to remain silent on problems that
    ''' can be explained (in greater detail) by the throw point
    ''' up the stack.  To overcome this, the lowest level parent
    ''' of any given call stack must create a log in which to
    ''' record its issues.
    ''' </remarks>
    Public Overrides Function Deserialize(ByVal typeTag As Object, _
                                 ByVal from As IInputArchiveNode, _
                                 ByVal forVersion As System.Version, _
                                 Optional ByVal errLog As Log = Nothing) As Log

        ' The base state is restored first, which also makes sure a log exists for the child
        ' deserialization.
        errLog = MyBase.Deserialize(typeTag, from, forVersion, errLog)
        Dim nextChild = from.FirstChildOfType(GetType(NewIterationDataSet), True)

        ' Without a results child in the archive, _solutions keeps the empty set made by the
        ' constructor. With one, the first deserialized set replaces it.
        If (Not nextChild Is Nothing) Then _
           _solutions = nextChild.Deserialize(Of NewIterationDataSet)( _
              typeTag, errLog, mySOS).First

        Return errLog

    End Function

#End Region

#Region "Methods"

    ''' <summary>
    ''' Gets the number of hard constraints this <see cref="BaseSOSOptimizer"/>
    ''' is using.
    ''' </summary>
    Protected ReadOnly Property HardConstraintCount() As Integer
        Get
            Return _hardConCt
        End Get
    End Property

    ''' <summary>
    ''' Builds the upgrade configuration form the given
    ''' <paramref name="extractor"/>.
    ''' </summary>
    ''' <param name="extractor">
    ''' The extractor to be used to build the configuration describing
    ''' this system.  It will be extracted from based on every
    ''' variable in this configuration.
    ''' </param>
    ''' <returns>
    ''' The upgrade configuration for this system is given to the 
    ''' <paramref name="extractor"/>.
    ''' </returns>
    Protected Overrides Function BuildUpgradeConfiguration( _
          ByVal extractor As IVariableExtractor) As SOSUpgradeConfiguration
        ' Uses _dSpace directly with no fallback, so it relies on Setup having mapped it and
        ' teardown not having cleared it. No timeframe ranges are passed, unlike
        ' CreateUpgradeConfig.
        Return SOSConfigurationFormulator.GetUpgradeConfiguration(extractor, mySOS, _dSpace, Nothing)
    End Function

    ''' <summary>
    ''' More-derived types should implement this
    ''' method to load all of the variables, constraints
    ''' and objectives into the given 
    ''' <paramref name="config"/>.
    ''' </summary>
    ''' <remarks>
    ''' This method is called just prior to running SOLLENIX
    ''' so that the config is constructed as late as
    ''' possible.  So, overriders MUST call
    ''' this baee implementation to ensure the params
    ''' initial values are correctly stored.
    ''' </remarks>
    ''' <param name="config">
    ''' The <see cref="MProblemConfig"/> to be filled
    ''' with problem formulation.
    ''' </param>
    ''' <returns>
    ''' True if the config is loaded
    ''' without incident and false otherwise.  False 
    ''' will cause SOLLENIX runs to abort.
    ''' </returns>
    Protected Overrides Function _
    LoadProblemConfiguration( _
          ByVal config As MProblemConfig) As Boolean

        ' Add the currently active response functions as objectives
        For Each rfGroup In ResponseFunctionGroups
            ' The order of these calls fixes the objective indices that Evaluate and SOLLENIXEvaluate
            ' write with SetObjective(i). Every response function group is added as an objective
            ' to maximize.
            config.AddNonlinearMaximizeObjective(rfGroup.StringID)
        Next

        ' Argue to load the variables.
        LoadVariables(config, _dSpace)

        ' Add the constraints.
        _hardConCt = LoadHardConstraints(mySOS, config)

        Return MyBase.LoadProblemConfiguration(config)

    End Function

    ''' <summary>
    ''' Records the solutions in the Algorithm's current
    ''' SolutionVector or the FinalSolutions of this object.
    ''' </summary>
    Protected Overrides Sub RecordBests()

        ' Record the first evaluation and then the rest.
        RecordSolutions(Me.Algorithm.GetCurrentSolution)

    End Sub

    ''' <summary>
    ''' Records the solutions into the final solutions data.
    ''' </summary>
    ''' <param name="solVec">
    ''' The <see cref="SolutionVector"/> to be recorded.
    ''' </param>
    ''' <param name="iteration">
    ''' The iteration number at which these solutions were
    ''' produced.  This is used to generate a <see cref="IterationData"/>
    ''' object to hold the passed solutions.
    ''' </param>
    Protected Sub RecordSolutions(
          ByVal solVec As SolutionVector,
          Optional ByVal iteration As Integer = -1)

        ' An empty vector records nothing, so no empty iteration enters the history.
        If (solVec.Count = 0) Then Return
        ' -1 stands for the current step.
        If (iteration = -1) Then iteration = CurrentStep

        ' Create a new iteration object w/ full attribution.
        Dim iterationData _
           As New NewIterationData(mySOS, iteration, 1.0)

        ' Add each solution ( if not a duplicate ).
        Dim counter As Integer = 0
        For Each sol In solVec

            ' Get the needed upgrade configuration.
            Dim config = TryCast(sol.GetTag(), SOSUpgradeConfiguration)
            ' Solutions without a tag, such as restored ones, are built and evaluated here.
            ' Nothing is passed as the log, so problems are not written to RunLog.
            If (config Is Nothing) Then
                config = BuildUpgradeConfiguration(sol)
                Evaluator.ComputeAllResponses(config, Nothing)
                FitnessAssessor.AssessFitness(config, ResponseFunctionGroups, Nothing)
            End If

            ' If not already there, add it.
            If (Not iterationData.Configurations.ContainsKey(config.GUID)) Then _
               iterationData.AddConfiguration(config)

        Next

        ' Add the iteration to the results data.
        If (iterationData.Configurations.Count > 0) Then _
           _solutions.Add(iterationData)

    End Sub

    ''' <summary>
    ''' Called to poke the FinalSolutions from elsewhere
    ''' (after DirectPopulating or restoring from a TSF
    ''' file for instance).
    ''' </summary>
    ''' <remarks>
    ''' Adds the next iteration to the results.
    ''' </remarks>
    Protected Overrides Property FinalSolutions( _
       ) As SOLLENIX.FrontEnd.Managed.SolutionVector
        Get
            Return MyBase.FinalSolutions
        End Get
        Set(ByVal value As SOLLENIX.FrontEnd.Managed.SolutionVector)
            MyBase.FinalSolutions = value
            ' Recorded at one past the current step, so the final solutions get their own
            ' iteration rather than the one RecordBests uses for CurrentStep. The base setter runs
            ' first so the getter returns the new vector.
            RecordSolutions(Me.FinalSolutions, CurrentStep + 1)
        End Set
    End Property

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Handles clearing our desmap after clearing the problem config.
    ''' </summary>
    ''' <param name="who">The who.</param>
    ''' <param name="args">The <see cref="SingleValueEventArgs{Integer}" /> instance containing the event data.</param>
    Private Sub _
    me_AfterTakeDown( _
          ByVal who As SolverInterface, _
          ByVal args As SingleValueEventArgs(Of Integer)) Handles Me.AfterTakenDown
        ' After teardown, GetDesignSpace and ComputeSolutionSpaceSize map the design space again
        ' on demand.
        _dSpace = Nothing
    End Sub

    ''' <summary>
    ''' Handles changing the length of history tracked.
    ''' </summary>
    ''' <param name="sender">
    ''' The <see cref="SOLLENIXInterface"/> sender 
    ''' of the event.
    ''' </param>
    ''' <param name="args">
    ''' The <see cref="ModifiedValueWithUndoEventArgs(Of Integer)"/>
    ''' that holds the event data.
    ''' </param>
    Private Sub _
    me_ChangedHistoryLength( _
     ByVal sender As SOLLENIXInterface, _
     ByVal args As ModifiedValueWithUndoEventArgs(Of Integer)) Handles Me.ChangedHistoryLength

        ' Keeps the results set's limit equal to the optimizer's HistoryLength. A value of -1
        ' keeps all iterations.
        _solutions.HistoryLength = args.NewValue

    End Sub

#End Region

#Region "CTors"

    ''' <summary>
    ''' Constructs a new <see cref="SOLLENIXFlatMOSOSOptimizer"/> for the
    ''' given <paramref name="forSOS"/>.
    ''' </summary>
    ''' <param name="forSOS">
    ''' The <see cref="SystemOfSystems"/> for which this object
    ''' is optimizing.
    ''' </param>
    Public Sub New(ByVal forSOS As SystemOfSystems)
        ' Defaults to a summing fitness assessor with the solver's default normalizer.
        Me.New( _
          forSOS, _
          New SummingFlatSOSFitnessAssessor(forSOS, SolverInterface.DefaultNormalizer))
    End Sub

    ''' <summary>
    ''' Constructs a new <see cref="SOLLENIXFlatMOSOSOptimizer"/> for the
    ''' given <paramref name="forSOS"/>.
    ''' </summary>
    ''' <param name="forSOS">
    ''' The <see cref="SystemOfSystems"/> for which this object
    ''' is optimizing.
    ''' </param>
    ''' <param name="ftnsAssessor">
    ''' The <see cref="SOSFitnessAssessor"/> to be used to
    ''' assess fitness.
    ''' </param>
    Public Sub New( _
          ByVal forSOS As SystemOfSystems, _
          ByVal ftnsAssessor As SOSFitnessAssessor)

        ' Responses are always computed by a BasicSOSEvaluator built for forSOS.
        MyBase.New(forSOS, _
                    "SOLLENIX Flat Multi-Objective SOS Optimizer", _
                    New BasicSOSEvaluator(forSOS), ftnsAssessor)

        ' Set the number of hard constraints to 0.
        _hardConCt = 0

        ' Create a data instance to hold the solutions.
        _solutions = New NewIterationDataSet(mySOS)

    End Sub

    ''' <summary>
    ''' Copy constructor for generating copies of a 
    ''' <paramref name="copy"/> <see cref="SOLLENIXFlatMOSOSOptimizer"/> for a 
    ''' different <see cref="SystemOfSystems"/> object.
    ''' </summary>
    ''' <param name="copy">
    ''' The <see cref="SOLLENIXFlatMOSOSOptimizer"/> to be copied.
    ''' </param>
    ''' <param name="forSOS">
    ''' The <see cref="SystemOfSystems"/> for which this object is
    ''' optimizing.
    ''' </param>
    ''' <param name="copyUID">
    ''' A boolean flag indicating whether or not the UniquelyIdentified
    ''' properties (name, description, uid) should be copied from
    ''' <paramref name="copy"/>. True (the default) indicates that they
    ''' should be copied. False indicates that they should not be copied.
    ''' </param>
    ''' <remarks>
    ''' Note that dependency injected objects within the
    ''' <paramref name="copy"/> object are, in all cases,
    ''' copied by reference regardless of the state of the
    ''' <paramref name="copyUID"/> flag.
    ''' </remarks>
    Public Sub New(ByVal copy As SOLLENIXFlatMOSOSOptimizer, _
                    ByVal forSOS As SystemOfSystems, _
                    Optional ByVal copyUID As Boolean = True)

        MyBase.New(copy, forSOS, copyUID)

        ' Set the number of hard constraints to 0.
        _hardConCt = 0

        ' Create a data instance to hold the solutions.
        _solutions = _
           DirectCast(copy._solutions.Clone(mySOS, copyUID), NewIterationDataSet)

    End Sub

    ''' <summary>
    ''' Copy constructor for generating copies of a 
    ''' <paramref name="copy"/> <see cref="SOLLENIXFlatMOSOSOptimizer"/> for a 
    ''' same <see cref="SystemOfSystems"/> object.
    ''' </summary>
    ''' <param name="copy">
    ''' The <see cref="SOLLENIXFlatMOSOSOptimizer"/> to be copied.
    ''' </param>
    ''' <param name="copyUID">
    ''' A boolean flag indicating whether or not the UniquelyIdentified
    ''' properties (name, description, uid) should be copied from
    ''' <paramref name="copy"/>. True indicates that they
    ''' should be copied. False (the default) indicates that they should not be copied.
    ''' </param>
    ''' <remarks>
    ''' Note that dependency injected objects within the
    ''' <paramref name="copy"/> object are, in all cases,
    ''' copied by reference regardless of the state of the
    ''' <paramref name="copyUID"/> flag.
    ''' </remarks>
    Public Sub New(ByVal copy As SOLLENIXFlatMOSOSOptimizer, Optional ByVal copyUID As Boolean = False)
        ' The copy is made for the same system of systems as the source.
        Me.New(copy, copy.mySOS, copyUID)
    End Sub

#End Region

End Class

''' <summary>
''' Provides a mechanism for extended <see cref="SOSOptimizer"/>
''' functionality by specifying a <see cref="SOSEvaluator"/> of 
''' type <see cref="SOLLENIXEvaluator"/> to perform the evaluation.
''' </summary>
''' <remarks>
''' Do not access members on here either.
''' </remarks>
<TypeNameAttribute("SOLLENIX single objective flat system of systems optimizer")> _
Public Class SOLLENIXFlatSOSOSOptimizer

    Inherits JEGASOSOSOptimizer

#Region "Fields"

    ''' <summary>
    ''' Stores the <see cref="NewIterationDataSet"/> class object.
    ''' </summary>
    Private _solutions As NewIterationDataSet

    ''' <summary>
    ''' Stores the DesignSpace that defines the design space over which
    ''' this <see cref="SOLLENIXFlatSOSOSOptimizer"/> is optimizing.
    ''' </summary>
    Private _dSpace As DesignSpace

    ''' <summary>
    ''' Stores the number of hard constraints in this
    ''' <see cref="SOLLENIXFlatSOSOSOptimizer"/> during current run.
    ''' </summary>
    Private _hardConCt As Integer

#End Region

#Region "Overridable Methods"

    ''' <summary>
    ''' Gets the long term type name for this <see cref="BaseSOSOptimizer"/>.
    ''' </summary>
    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return GetTypeName(Of SOLLENIXFlatSOSOSOptimizer)(Me, "Name")
        End Get
    End Property

    ''' <summary>
    ''' Computes the number of possibilities to be considered by this
    ''' <see cref="SOLLENIXFlatSOSOSOptimizer"/> if asked to find the exact optimal
    ''' design by brute force.
    ''' </summary>
    ''' <returns>
    ''' The number of possibilities.
    ''' </returns>
    Public Overrides Function ComputeSolutionSpaceSize() As BigInteger
        Dim desMap = _dSpace
        ' When _dSpace is unset, a design space is mapped on every call without being cached.
        If (desMap Is Nothing) Then desMap = SOSConfigurationFormulator.MapCompleteDesignSpace(mySOS)
        Return desMap.ComputeSizeOfSearchSpace()
    End Function

    ''' <summary>
    ''' Gets the complete <see cref="DesignSpace"/> for the system of systems.
    ''' </summary>
    ''' <returns>
    ''' The complete <see cref="DesignSpace"/> for the system of systems.
    ''' </returns>
    Public Overrides Function GetDesignSpace() As DesignSpace
        Dim desMap = _dSpace
        If (desMap Is Nothing) Then desMap = SOSConfigurationFormulator.MapCompleteDesignSpace(mySOS)
        Return desMap
    End Function

    Public Overrides Function CreateUpgradeConfig(ByVal extractor As IVariableExtractor, _
            Optional ByVal desMap As DesignSpace = Nothing) As SOSUpgradeConfiguration
        ' Defaults to GetDesignSpace and passes the system of systems' timeframe ranges.
        If (desMap Is Nothing) Then desMap = GetDesignSpace()
        Return SOSConfigurationFormulator.GetUpgradeConfiguration(extractor, mySOS, desMap, mySOS.EnumerateTimeframeRanges())
    End Function

    ''' <summary>
    ''' Configures this <see cref="SOLLENIXFlatSOSOSOptimizer"/> for solution by
    ''' SOLLENIX.
    ''' </summary>
    ''' <param name="errLog">
    ''' The <see cref="Log"/> to which errors, warnings, and
    ''' other notifications should be written as this object
    ''' is setup for solving.
    ''' </param>
    ''' <returns>
    ''' The <see cref="Log"/> to which errors, warnings, and other
    ''' notifications were written as this object is setup for solving.
    ''' <paramref name="errLog"/> if that was what was passed in or a
    ''' reference to the newly created <see cref="Log"/> that was generated
    ''' if <see langword="null"/> was passed in.
    ''' </returns>
    Public Overrides Function Setup(Optional ByVal errLog As Log = Nothing) As Log

        ' Ensure a log instance exists.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Create a design space.
        _dSpace = SOSConfigurationFormulator.MapCompleteDesignSpace(mySOS)

        ' Create a data instance to hold the solutions.
        _solutions = New NewIterationDataSet( _
          mySOS, _
          "Results of " & StringID & " @ " & Date.Now.ToString())
        ' Later history length changes reach the set through me_ChangedHistoryLength. Each Setup
        ' replaces the results set.
        _solutions.HistoryLength = HistoryLength

        ' _dSpace is mapped before the base setup so LoadProblemConfiguration can load variables
        ' from it.
        Return MyBase.Setup(errLog)

    End Function

    ''' <summary>
    ''' Handles clearing our desmap after clearing the problem config.
    ''' </summary>
    ''' <param name="who">The <see cref="SolverInterface" /> that tore down its problem formulation.</param>
    ''' <param name="args">The <see cref="SingleValueEventArgs{Integer}" /> instance containing the event data.</param>
    Private Sub _
    me_AfterTakeDown( _
          ByVal who As SolverInterface, _
          ByVal args As SingleValueEventArgs(Of Integer)) Handles Me.AfterTakenDown
        ' After teardown, the design space is mapped again on demand.
        _dSpace = Nothing
    End Sub

    ''' <summary>
    ''' Evaluates the given <see cref="MDesign"/> and assigns its objective and
    ''' constraint values.
    ''' </summary>
    ''' <param name="des">
    ''' The <see cref="MDesign"/> to be evaluated.
    ''' </param>
    ''' <param name="injections">
    ''' Additional designs to be injected into the population can be
    ''' returned via this list.
    ''' </param>
    ''' <returns>
    ''' True if the evaluation succeeds, False otherwise.
    ''' </returns>
    Public Overrides Function Evaluate( _
          ByVal des As MDesign, _
          ByVal injections As System.Collections.Generic.List(Of MDesign)) As Boolean

        ' First see if the sollenix optimizer has already evaluated this 
        ' designreading and assigned it an upgrade configuration.
        Dim config = TryCast(des.GetTag(), SOSUpgradeConfiguration)

        Try
            ' Already-tagged designs, including those injected below, skip evaluation here.
            If (config Is Nothing) Then

                ' Build the upgrade config from the design itself.
                config = BuildUpgradeConfiguration(des)

                ' Note that BuildUpgradeConfiguration(des) does NOT evaluate the
                ' SOSUpgdateConfiguration it builds from the initial design.
                ' So compute all of the hi-fi responses
                Dim extraSosConfigs = Evaluator.ComputeAllResponses(config, RunLog).Second ' Returns aggregated gradient configs, if they exist, but we only want results.

                ' Compute the overall fitness of the new config using the results we just obtained
                FitnessAssessor.AssessFitness(config, ResponseFunctionGroups, RunLog)

                ' Set the SOSUpgradeConfig as the design's tag.
                des.SetTag(config)

                ' Set the objective(s) on the design.
                des.SetObjective(0UI, config("Overall Fitness"))

                ' Similar to calling ComputeHardConstraintViolations in sosrace
                RecordConValues(mySOS, des, config, _hardConCt)


                ' We have initial evaluations. Compute execessive grad config evaluations.
                ' NOTE that evaluate will be called after this returns, but computing all of the extra 
                ' grads AFTER this list has been passed back to the FE causes problems, so we must evaluate
                ' the designs/configs in the FE injection machinery.
                If (Not extraSosConfigs Is Nothing) Then
                    ' Work-list loop as in the multi-objective optimizer. Gradient configurations
                    ' are handled first-in, first-out, and follow-ups are appended, until no
                    ' evaluation returns more.
                    While extraSosConfigs.Count > 0
                        ' Evaluate the new point
                        Dim extraSosConfig = extraSosConfigs(0)
                        extraSosConfigs.RemoveAt(0)

                        ' Compute gradient configs computed for extraSosConfig (which WILL NOT contain gradient computations for the initial upgrade config passed in here)
                        Dim extraSosConfigs2 = Evaluator.ComputeAllResponses(extraSosConfig, RunLog).Second

                        If Not extraSosConfigs2 Is Nothing Then
                            ' Keep computing gradient designs
                            extraSosConfigs.AddRange(extraSosConfigs2)
                        End If

                        ' Fitness is assessed only after this point's responses are computed.
                        FitnessAssessor.AssessFitness(extraSosConfig, ResponseFunctionGroups, RunLog)

                        ' Make a new design instance to hold the extra gradient "info"
                        Dim extraDes = MDesign.Create(des)

                        ' Fill the new design instance with the extra design info
                        Dim exList = SOSConfigurationFormulator.GetUpgradeList(extraSosConfig, GetDesignSpace(), Nothing)
                        ' Variable index follows the position in the upgrade list, starting at 0.
                        Dim counter As ULong = 0
                        For Each value In exList
                            extraDes.SetVariable(counter, value)
                            counter = counter + 1
                        Next

                        ' Tagged so SOLLENIX's later evaluation of this injected design skips
                        ' rebuilding and goes straight to local search.
                        extraDes.SetTag(extraSosConfig)

                        ' Set the objective(s) on the design.
                        extraDes.SetObjective(0UI, extraSosConfig("Overall Fitness"))

                        ' Similar to calling ComputeHardConstraintViolations in sosrace
                        RecordConValues(mySOS, extraDes, extraSosConfig, _hardConCt)

                        ' Injected only after its tag, objective and constraint values are set.
                        injections.Add(extraDes)
                    End While
                End If

            Else

                ' The design already has a config attached.  This happens when the
                ' config was injected OR the design was evaluated and then passed into the
                ' optimization. 

            End If


            ' Runs for fresh and pre-tagged designs alike and depends on _hardConCt set by
            ' LoadProblemConfiguration.
            PerformLocalSearch(config, des, GetDesignSpaceMap(), injections, _hardConCt)

            Return True

        Catch ex As Exception

            ' UserData pairs the design's index list with its configuration, which is still
            ' Nothing if building it failed.
            RunLog.AddEntry( _
              LogCategories.Error, _
              "Exception of type " & ex.GetType().FullName & _
              " was caught while evaluating design reading: """ & _
              ExtractFullMessage(ex, True, True) & """" & _
              System.Environment.NewLine & _
              "The associated design will be considered ill-conditioned by " & _
              "SOLLENIX and discarded.", Nothing).UserData = MakePair( _
                            Of IReadOnlyList(Of Double), SOSUpgradeConfiguration)( _
                            BuildIndexList(des), config)

            ' False tells SOLLENIX this design failed; the log text says it is discarded as
            ' ill-conditioned.
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Evaluates the given <see cref="DesignVector"/> and assigns the fitness and constraint values.
    ''' </summary>
    Public Overrides Function SOLLENIXEvaluate(designs As DesignVector, injections As System.Collections.Generic.List(Of MDesign)) As Boolean

        ' Only untagged designs are collected for the batch evaluation.
        Dim validLevelEvals As New List(Of SOSUpgradeConfiguration)(designs.Count)

        Try
            Dim totalValid = True

            ' Build an SOSUpgradeConfiguration for every MDesign without one
            For cnt1 = 0 To designs.Count - 1
                Dim config = designs(cnt1)

                ' Get the current upgrade config from the design itself.
                Dim iugc = TryCast(config.GetTag(), SOSUpgradeConfiguration)
                If (iugc Is Nothing) Then

                    ' Build the upgrade config from the design itself.
                    iugc = BuildUpgradeConfiguration(config)

                    ' Tagged at once so the second loop finds it and later Evaluate calls skip
                    ' rebuilding.
                    validLevelEvals.Add(iugc)
                    config.SetTag(iugc)

                End If
            Next

            If (validLevelEvals.Count > 0) Then

                ' The result is not used, and this path never adds to injections.
                Evaluator.ComputeAllResponses(validLevelEvals, RunLog)

                ' Compute the overall fitness of the new config using the results we just obtained
                FitnessAssessor.AssessFitness(validLevelEvals, ResponseFunctionGroups, RunLog)

            End If

            ' Determine if any of the configs are invalid
            For cnt1 = 0 To designs.Count - 1

                ' Set the objective(s) on the design.
                Dim config = designs(cnt1)
                Dim iugc = TryCast(config.GetTag(), SOSUpgradeConfiguration)

                ' Every design should be tagged by now. A missing tag throws, is logged below, and
                ' gives False.
                If iugc Is Nothing Then
                    Throw New ApplicationError("Unable to extract upgrade configuration from supposedly evaluated design.")
                End If

                ' Mark config as ill-conditioned if necessary.
                If (Not iugc.HasResponses()) Then

                    ' Flagged designs do not stop the loop; the remaining designs still get their
                    ' values.
                    config.SetIllconditioned(True)
                    totalValid = False

                Else

                    ' Objective 0 is the only objective, the one LoadProblemConfiguration adds,
                    ' and it receives the configuration's overall fitness.
                    config.SetObjective(0UI, iugc("Overall Fitness"))

                    ' Post processing on the config to compute hard constraint violations and store them
                    ' Similar to calling ComputeHardConstraintViolations in sosrace
                    RecordConValues(mySOS, config, iugc, _hardConCt)

                End If
            Next

            ' False when any design had no responses.
            Return totalValid

        Catch ex As Exception

            RunLog.AddEntry( _
              LogCategories.Error, _
              "Exception of type " & ex.GetType().FullName & _
              " was caught while evaluating design reading: """ & _
              ExtractFullMessage(ex, True, True) & """" & _
              System.Environment.NewLine & _
              "The associated design will be considered ill-conditioned by " & _
              "SOLLENIX and discarded.", Nothing)


            ' Designs handled before the exception keep the values already set.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Gets the <see cref="IterationDataSet"/> to which
    ''' all results data should be written.
    ''' </summary>
    Public Overrides ReadOnly Property AllData() As IterationDataSet
        Get
            Return _solutions
        End Get
    End Property

    ''' <summary>
    ''' Removes the data stored within. 
    ''' </summary>
    Public Overrides Sub RemoveCurrentData()
        _solutions.Clear()
    End Sub

    ''' <summary>
    ''' Performs a type-safe query for a <see cref="SOLLENIXFlatSOSOSOptimizer"/> clone.
    ''' </summary>
    ''' <param name="forSOS">
    ''' The system of systems for which the clone is sought.
    ''' </param>
    ''' <param name="copyUID">
    ''' A boolean flag indicating whether or not to copy the UID of this 
    ''' IUniquelyIdentified to the copy.
    ''' </param>
    ''' <returns>
    ''' The copy of this entity.
    ''' </returns>
    Public Overrides Function Clone(
       ByVal forSOS As SystemOfSystems,
       Optional ByVal copyUID As Boolean = False) As ISOSEntity

        Return New SOLLENIXFlatSOSOSOptimizer(Me, forSOS, copyUID)

    End Function

    ''' <summary>
    ''' Performs a type-safe query for a <see cref="SOLLENIXFlatSOSOSOptimizer"/> clone.
    ''' </summary>
    ''' <param name="copyUID">
    ''' A boolean flag indicating whether or not to copy the UID of this
    ''' <see cref="SOLLENIXFlatSOSOSOptimizer"/> to the copy.
    ''' </param>
    ''' <returns>
    ''' The copy of this entity.
    ''' </returns>
    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
        Return New SOLLENIXFlatSOSOSOptimizer(Me, copyUID)
    End Function


#End Region

#Region "Destructor and Dispose"

    ''' <summary>
    ''' Stores whether this <see cref="SOLLENIXFlatSOSOSOptimizer"/> has been
    ''' disposed or not.
    ''' </summary>
    Private _disposedValue As Boolean = False

    ''' <summary>
    ''' Dispose implementation that handles disposing of the data collection.
    ''' </summary>
    ''' <param name="disposing">
    ''' True if this call is being made from the 
    ''' disposing interface of the extended IDisposable.Dispose(boolean)
    ''' interface or False if it is being made as a result of finalization.
    ''' </param>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        ' Dispose of the data if not previously disposed.
        If (Not _disposedValue AndAlso disposing) Then _solutions.Dispose()

        ' Set this object as disposed.
        _disposedValue = True

        ' Call my parent.
        MyBase.Dispose(disposing)

    End Sub

#End Region

#Region "Serialization Interface"

    ''' <summary>
    ''' Does the deserialization work for this class.
    ''' </summary>
    ''' <param name="typeTag">
    ''' The type tag to be used to deserialize this
    ''' instance.  See the type tag registration in JEGASOSSolver class.
    ''' </param>
    ''' <param name="from">
    ''' The <see cref="InputArchiveNode"/> from which
    ''' this <see cref="IEntity"/> should be extracted.
    ''' </param>
    ''' <param name="forVersion">
    ''' The <see cref="System.Version"/> of the
    ''' tmo serialization document this node came from.
    ''' </param>
    ''' <param name="errLog">
    ''' The <see cref="Log"/> to which issues are
    ''' to be reported during processing of the serialization
    ''' document.  See remarks for more information on error
    ''' handling.
    ''' </param>
    ''' <returns>
    ''' The log to which any problems found during 
    ''' deserialization were reported.  This may have just
    ''' been defined or may have been a pre-existing
    ''' instance.
    ''' </returns>
    ''' <remarks>
    ''' Note that the errLog parameter may BE NULL when this method is called.
    ''' This method is written to report all errors in as generic
    ''' a way as possible and to remain silent on problems that
    ''' can be explained (in greater detail) by the throw point
    ''' up the stack.  To overcome this, the lowest level parent
    ''' of any given call stack must create a log in which to
    ''' record its issues.
    ''' </remarks>
    Public Overrides Function Deserialize(ByVal typeTag As Object, _
                                 ByVal from As IInputArchiveNode, _
                                 ByVal forVersion As System.Version, _
                                 Optional ByVal errLog As Log = Nothing) As Log

        errLog = MyBase.Deserialize(typeTag, from, forVersion, errLog)
        Dim nextChild = from.FirstChildOfType(GetType(NewIterationDataSet), True)

        ' Without a results child, the empty set from the constructor stays; otherwise the first
        ' deserialized set replaces it.
        If (Not nextChild Is Nothing) Then _
           _solutions = nextChild.Deserialize(Of NewIterationDataSet)( _
              typeTag, errLog, mySOS).First

        Return errLog

    End Function

#End Region

#Region "Methods"

    ''' <summary>
    ''' Gets the number of hard constraints this <see cref="BaseSOSOptimizer"/>
    ''' is using.
    ''' </summary>
    Protected ReadOnly Property HardConstraintCount() As Integer
        Get
            Return _hardConCt
        End Get
    End Property

    ''' <summary>
    ''' More-derived types should implement this
    ''' method to load all of the variables, constraints
    ''' and objectives into the given 
    ''' <paramref name="config"/>.
    ''' </summary>
    ''' <remarks>
    ''' This method is called just prior to running SOLLENIX
    ''' so that the config is constructed as late as
    ''' possible.  So, overriders MUST call
    ''' this baee implementation to ensure the params
    ''' initial values are correctly stored.
    ''' </remarks>
    ''' <param name="config">
    ''' The <see cref="MProblemConfig"/> to be filled
    ''' with problem formulation.
    ''' </param>
    ''' <returns>
    ''' True if the config is loaded
    ''' without incident and false otherwise.  False 
    ''' will cause SOLLENIX runs to abort.
    ''' </returns>
    Protected Overrides Function _
    LoadProblemConfiguration( _
          ByVal config As MProblemConfig) As Boolean

        ' Add the fitness function as the objective.
        config.AddNonlinearMaximizeObjective("Fitness")

        ' Argue to load the variables.
        LoadVariables(config, _dSpace)

        ' Add the constraints.
        _hardConCt = LoadHardConstraints(mySOS, config)

        Return MyBase.LoadProblemConfiguration(config)

    End Function

    ''' <summary>
    ''' Records the solutions in the Algorithm's current
    ''' SolutionVector or the FinalSolutions of this object.
    ''' </summary>
    Protected Overrides Sub RecordBests()

        ' Record the first evaluation and then the rest.
        RecordSolutions(Me.Algorithm.GetCurrentSolution)

    End Sub

    ''' <summary>
    ''' Records the solutions into the final solutions data.
    ''' </summary>
    ''' <param name="solVec">
    ''' The <see cref="SolutionVector"/> to be recorded.
    ''' </param>
    ''' <param name="iteration">
    ''' The iteration number at which these solutions were
    ''' produced.  This is used to generate a <see cref="IterationData"/>
    ''' object to hold the passed solutions.
    ''' </param>
    Protected Sub RecordSolutions(
          ByVal solVec As SolutionVector,
          Optional ByVal iteration As Integer = -1)

        ' An empty vector adds no iteration.
        If (solVec.Count = 0) Then Return
        ' -1 stands for the current step.
        If (iteration = -1) Then iteration = CurrentStep

        ' Create a new iteration object w/ full attribution.
        Dim iterationData _
           As New NewIterationData(mySOS, iteration, 1.0)

        ' Add each solution ( if not a duplicate ).
        Dim counter As Integer = 0
        For Each sol In solVec

            ' Get the needed upgrade configuration.
            Dim config = TryCast(sol.GetTag(), SOSUpgradeConfiguration)

            ' Untagged solutions are evaluated here without a log.
            If (config Is Nothing) Then
                config = BuildUpgradeConfiguration(sol)
                Evaluator.ComputeAllResponses(config, Nothing)
                FitnessAssessor.AssessFitness(config, ResponseFunctionGroups, Nothing)
            End If

            ' If not already there, add it.
            If (Not iterationData.Configurations.ContainsKey(config.GUID)) Then _
               iterationData.AddConfiguration(config)

        Next

        ' Add the iteration to the results data.
        If (iterationData.Configurations.Count > 0) Then _
           _solutions.Add(iterationData)

    End Sub

    ''' <summary>
    ''' Called to poke the FinalSolutions from elsewhere
    ''' (after DirectPopulating or restoring from a TSF
    ''' file for instance).
    ''' </summary>
    ''' <remarks>
    ''' Adds the next iteration to the results.
    ''' </remarks>
    Protected Overrides Property FinalSolutions( _
          ) As SOLLENIX.FrontEnd.Managed.SolutionVector
        Get
            Return MyBase.FinalSolutions
        End Get
        Set(ByVal value As SOLLENIX.FrontEnd.Managed.SolutionVector)
            MyBase.FinalSolutions = value
            ' Recorded at one past the current step so the final solutions get their own
            ' iteration.
            RecordSolutions(Me.FinalSolutions, CurrentStep + 1)
        End Set
    End Property

    ''' <summary>
    ''' Builds the upgrade configuration form the given
    ''' <paramref name="extractor"/>.
    ''' </summary>
    ''' <param name="extractor">
    ''' The extractor to be used to build the configuration describing
    ''' this system.  It will be extracted from based on every
    ''' variable in this configuration.
    ''' </param>
    ''' <returns>
    ''' The upgrade configuration for this system is given to the 
    ''' <paramref name="extractor"/>.
    ''' </returns>
    Protected Overrides Function BuildUpgradeConfiguration( _
          ByVal extractor As IVariableExtractor) As SOSUpgradeConfiguration
        ' Relies on _dSpace from Setup, with no fallback, and passes no timeframe ranges.
        Return SOSConfigurationFormulator.GetUpgradeConfiguration(extractor, mySOS, _dSpace, Nothing)
    End Function

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Handles changing the length of history tracked.
    ''' </summary>
    ''' <param name="sender">
    ''' The <see cref="SOLLENIXInterface"/> sender 
    ''' of the event.
    ''' </param>
    ''' <param name="args">
    ''' The <see cref="ModifiedValueWithUndoEventArgs(Of Integer)"/>
    ''' that holds the event data.
    ''' </param>
    Private Sub _
    me_ChangedHistoryLength( _
     ByVal sender As SOLLENIXInterface, _
     ByVal args As ModifiedValueWithUndoEventArgs(Of Integer)) Handles Me.ChangedHistoryLength

        ' Keeps the results set's limit equal to the optimizer's HistoryLength.
        _solutions.HistoryLength = args.NewValue

    End Sub

#End Region

#Region "CTors"

    ''' <summary>
    ''' Constructs a new <see cref="SOLLENIXFlatSOSOSOptimizer"/> for the
    ''' given <paramref name="forSOS"/>.
    ''' </summary>
    ''' <param name="forSOS">
    ''' The <see cref="SystemOfSystems"/> for which this object
    ''' is optimizing.
    ''' </param>
    Public Sub New(ByVal forSOS As SystemOfSystems)
        ' Defaults to a summing fitness assessor with the solver's default normalizer.
        Me.New( _
          forSOS, _
          New SummingFlatSOSFitnessAssessor(forSOS, SolverInterface.DefaultNormalizer))
    End Sub


    ''' <summary>
    ''' Constructs a new <see cref="SOLLENIXFlatSOSOSOptimizer"/> for the
    ''' given <paramref name="forSOS"/>.
    ''' </summary>
    ''' <param name="forSOS">
    ''' The <see cref="SystemOfSystems"/> for which this object
    ''' is optimizing.
    ''' </param>
    ''' <param name="ftnsAssessor">
    ''' The <see cref="SOSFitnessAssessor"/> to be used to
    ''' assess fitness.
    ''' </param>
    Public Sub New( _
          ByVal forSOS As SystemOfSystems, _
          ByVal ftnsAssessor As SOSFitnessAssessor)

        MyBase.New(forSOS, _
                    "SOLLENIX Flat Single Objective SOS Optimizer", _
                    New BasicSOSEvaluator(forSOS), ftnsAssessor)

        ' Set the number of hard constraints to 0.
        _hardConCt = 0

        ' Create a data instance to hold the solutions.
        _solutions = New NewIterationDataSet(mySOS)

    End Sub


    ''' <summary>
    ''' Copy constructor for generating copies.
    ''' </summary>
    ''' <param name="copy">The object to be copied.</param>
    ''' <param name="forSOS">
    ''' The <see cref="SystemOfSystems"/> for which this object
    ''' is optimizing.
    ''' </param>
    ''' <param name="copyUID">
    ''' A boolean flag indicating whether or not the UniquelyIdentified 
    ''' properties (name, description, uid) should be copied from
    ''' <paramref name="copy"/>.  True (the default) indicates that they should be copied.
    ''' False indicates that they should not be copied.
    ''' </param>
    ''' <remarks>
    ''' Note that dependency injected objects within the
    ''' <paramref name="copy"/> object are, in all cases,
    ''' copied by reference regardless of the state of the
    ''' <paramref name="copyUID"/> flag.
    ''' </remarks>
    Public Sub New(ByVal copy As SOLLENIXFlatSOSOSOptimizer, _
                   ByVal forSOS As SystemOfSystems, _
                   Optional ByVal copyUID As Boolean = True)

        MyBase.New(copy, forSOS, copyUID)

        ' Set the number of hard constraints to 0.
        _hardConCt = 0

        ' Create a data instance to hold the solutions.
        _solutions = _
           DirectCast(copy._solutions.Clone(mySOS, copyUID), NewIterationDataSet)

    End Sub


    ''' <summary>
    ''' Copy constructor for generating copies.
    ''' </summary>
    ''' <param name="copy">The object to be copied.</param>
    ''' <param name="copyUID">
    ''' A boolean flag indicating whether or not the UniquelyIdentified 
    ''' properties (name, description, uid) should be copied from
    ''' <paramref name="copy"/>.  True indicates that they should be copied.
    ''' False (the default) indicates that they should not be copied.
    ''' </param>
    ''' <remarks>
    ''' Note that dependency injected objects within the
    ''' <paramref name="copy"/> object are, in all cases,
    ''' copied by reference regardless of the state of the
    ''' <paramref name="copyUID"/> flag.
    ''' </remarks>
    Public Sub New(ByVal copy As SOLLENIXFlatSOSOSOptimizer, Optional ByVal copyUID As Boolean = False)

        ' The copy is made for the source's system of systems.
        Me.New(copy, copy.mySOS, copyUID)

    End Sub

#End Region

End Class

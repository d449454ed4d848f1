Imports Common.Collections
Imports Common.Logging
Imports Common.Util
Imports Common.Exceptions
Imports Common.Serialization

''' <summary>
'''   Concrete version of a <see cref="BasicSOSEvaluator">BasicSOSEvaluator</see> that uses a 
'''   Latest Step Comparison Evaluation.
''' </summary>
''' <remarks>
'''   A <see cref="SOSEvaluator">SOSEvaluator</see> is an <see cref="Evaluator">evaluator</see>
'''   for a particular <see cref="SystemOfSystems">system of systems</see> including a criteria that
'''   must be satisfied with a particular aggregation method.  
'''   
'''   This evaluator compares upgrade pathway results to determine if the alternative drags the system below what it
'''   started at. 
'''   As the results are the result of the alternative solution, the
'''   the latest down on the spectrum is compared with starting point, any tie
'''   goes to the result of the later in time alternative.
'''   
'''   The main inputs for this evaluator is that its responses (they must be the same
'''   set of function-specific responses AND they must be in descending benefit order).  Also see the 
'''   <see cref="SOSEvaluator">SOSEvaluator</see> remarks on result types that can be 
'''   imported results.
''' </remarks>
<TypeNameAttribute("LSC model evaluator")>
Public Class LSCSOSEvaluator : Inherits BasicSOSEvaluator

   ''' <inheritdoc />
   Public Overrides ReadOnly Property TypeName As String
      Get
         ' The type name comes from the "Name" attribute, not from this evaluator's Name.
         Return Common.Util.UtilFuncs.GetTypeName(Me, "Name")
      End Get
   End Property

#Region "Clone, 2 Compute methods and Deserialize"

   ''' <inheritdoc />
   Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
      ' The clone stays in the original's system of systems, and the copy constructor forces batch
      ' mode on.
      Return New LSCSOSEvaluator(Me, copyUID)
   End Function

   ''' <inheritdoc cref="ISOSEntity.Clone" />
   Public Overrides Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) _
      As ISOSEntity
      ' The clone belongs to forSOS, and the copy constructor forces batch mode on.
      Return New LSCSOSEvaluator(Me, forSOS, copyUID)
   End Function

   ''' <inheritdoc />
   Public Overrides Function ComputeAllResponses(configs As IReadOnlyList(Of SOSUpgradeConfiguration),
                                                 Optional errLog As Log = Nothing) _
      As Pair(Of Log, List(Of SOSUpgradeConfiguration))
      ' errLog may arrive as Nothing, so it is validated before anything is merged into it.
      Common.Logging.UtilFuncs.ValidateLog(errLog)

      ' The result list is never Nothing. It is empty when no configuration yields new responses.
      Dim allNewResponsesConfigs As New List(Of SOSUpgradeConfiguration)(5)
      For Each config In configs
         ' MyBase is called explicitly to reach the base single-configuration computation. Calling
         ' through the override would throw.
         Dim newCs = MyBase.ComputeAllResponses(config, errLog)
         ' Entries from every configuration end up in one log, in the order of the configurations.
         errLog.Merge(newCs.First)
         ' A configuration that returns Nothing adds nothing and does not stop the loop.
         If newCs.Second IsNot Nothing Then allNewResponsesConfigs.AddRange(newCs.Second)
      Next

      ' The configurations come back in the order they were processed.
      Return Common.Util.UtilFuncs.MakePair(errLog, allNewResponsesConfigs)
   End Function

   ''' <inheritdoc cref="ComputeAllResponses(IReadOnlyList(Of SOSUpgradeConfiguration), Log)" />
   Public Overrides Function ComputeAllResponses(sosConfig As SOSUpgradeConfiguration, Optional errLog As Log = Nothing) _
      As Pair(Of Log, List(Of SOSUpgradeConfiguration))
      ' The single-configuration entry point is disabled. The batch overload reaches the base
      ' implementation directly through MyBase.
      Throw New ApplicationError("A call was made to the ComputeAllResponses overload of the LSCSOSEvaluator " &
                                 "taking a single upgrade configuration.  It should not be possible " &
                                 "for this method to be called.")

   End Function

   ''' <inheritdoc />
   Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version,
                                         Optional errLog As Log = Nothing) As Log
      ' The base deserialization runs first, so its batch flag is checked afterwards.
      errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

      ' The loaded file is corrected rather than rejected. The log records the change under
      ' Compatibility.
      If Not IsBatchEvaluator Then
         errLog.AddEntry(LogCategories.Error,
                         "The loaded batch status for the " & TypeName & " was False.  " &
                         "The LSC evaluators must be batch evaluators. The value is being reset to True.", Nothing)
         ' if subclasses each go through this, it will only record the message once but will ensure it is true. 
         ResetIsBatchEvaluator(True)
      End If

      ' The returned log holds the base entries plus any compatibility note.
      Return errLog
   End Function

#End Region

#Region "Constructors"

   ''' <summary>
   '''   Main constructor.  This type of evaluator must provide functions specific to each result (in the proper 
   '''   descending benefit order) on creation.
   ''' </summary>
   ''' <param name="forSOS">
   '''   The <see cref="SystemOfSystems">system of systems</see> in which this evaluator is 
   '''   declared.
   ''' </param>
   Public Sub New(forSOS As SystemOfSystems)
      ' The default name is the type's "Name" attribute.
      Me.New(forSOS, Common.Util.UtilFuncs.GetTypeName(Of LSCSOSEvaluator)("Name"))
   End Sub

   ''' <summary>
   '''   Alternate constructor for subclasses
   ''' </summary>
   ''' <param name="forSOS">
   '''   The <see cref="SystemOfSystems">system of systems</see> in which this evaluator is 
   '''   declared.
   ''' </param>
   ''' <param name="name">The name to assign to this entity</param>
   Protected Sub New(forSOS As SystemOfSystems, name As String)
      MyBase.New(forSOS, name)
      ' Set after the base constructor so that no base default can override the batch requirement.
      IsBatchEvaluator = True
   End Sub

   ''' <summary>
   '''   Copy constructor
   ''' </summary>
   ''' <param name="copy">The evaluator to copy</param>
   ''' <param name="copyUID">
   '''   Whether or not to copy the <see cref="BaseEntity.UID">unique identifier</see> of the
   '''   passed-in <paramref name="copy" /> to this entity.
   ''' </param>
   ''' <remarks>
   '''   This constructor simply copies the <see cref="ResponseFunction">response functions
   '''   </see> from the original evaluator.
   ''' </remarks>
   Public Sub New(ByVal copy As LSCSOSEvaluator, ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = _
                                                                                     False)
      MyBase.New(copy, forSOS, copyUID)
      ' Set after the base copy, so batch mode holds even if the copied state says otherwise.
      IsBatchEvaluator = True
   End Sub

   ''' <summary>
   '''   Copy constructor
   ''' </summary>
   ''' <param name="copy">The evaluator to copy</param>
   ''' <param name="copyUID">
   '''   Whether or not to copy the <see cref="BaseEntity.UID">unique identifier</see> of the
   '''   passed-in <paramref name="copy" /> to this entity.
   ''' </param>
   ''' <remarks>
   '''   This constructor simply copies the <see cref="ResponseFunction">response functions
   '''   </see> from the original evaluator.
   ''' </remarks>
   Public Sub New(ByVal copy As LSCSOSEvaluator, Optional ByVal copyUID As Boolean = False)
      MyBase.New(copy, copyUID)
      ' Set after the base copy, so batch mode holds even if the copied state says otherwise.
      IsBatchEvaluator = True
   End Sub

   ''' <summary>
   '''   Copy constructor
   ''' </summary>
   ''' <param name="copy">The evaluator to copy</param>
   ''' <param name="copyUID">
   '''   Whether or not to copy the <see cref="BaseEntity.UID">unique identifier</see> of the
   '''   passed-in <paramref name="copy" /> to this entity.
   ''' </param>
   ''' <remarks>
   '''   This constructor simply copies the <see cref="ResponseFunction">response functions
   '''   </see> from the original evaluator.
   ''' </remarks>
   Public Sub New(ByVal copy As SOSEvaluator, ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As _
                                                                                      Boolean = False)
      MyBase.New(copy, forSOS, copyUID)
      ' The source may be any SOSEvaluator, including a non-batch one. The copy is still forced
      ' into batch mode.
      IsBatchEvaluator = True
   End Sub

   ''' <summary>
   '''   Copy constructor
   ''' </summary>
   ''' <param name="copy">The evaluator to copy</param>
   ''' <param name="copyUID">
   '''   Whether or not to copy the <see cref="BaseEntity.UID">unique identifier</see> of the
   '''   passed-in <paramref name="copy" /> to this entity.
   ''' </param>
   ''' <remarks>
   '''   This constructor simply copies the <see cref="ResponseFunction">response functions
   '''   </see> from the original evaluator.
   ''' </remarks>
   Public Sub New(ByVal copy As SOSEvaluator, Optional ByVal copyUID As Boolean = False)
      MyBase.New(copy, copyUID)
      ' The source may be any SOSEvaluator, including a non-batch one. The copy is still forced
      ' into batch mode.
      IsBatchEvaluator = True
   End Sub

#End Region 'Constructors

End Class

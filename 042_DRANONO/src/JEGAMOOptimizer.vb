Imports System.Reflection

Imports SOLLENIX.FrontEnd

Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Extensions
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing

''' <summary>
''' This is the abstract base for SOLLENIX multi-objective optimizers. It holds the niching,
''' caching, domination and shrinkage settings. Each change is validated through a Changing
''' event handled in this class, recorded for undo, and serialized. The settings are handed to
''' SOLLENIX as a MOGA with domination-count fitness. The class also injects local search results
''' into the population and compares configurations by domination.
''' </summary>
Public MustInherit Class JEGAMOOptimizer
	Inherits SOLLENIXInterface

#Region "GUI/API"

#Region "Shared Members"

#Region "Convergers"

#Region "Supported Niche Methods"
	''' <summary>
	''' This holds the mappings of niching method implementations to user-readable
	''' strings to identify them.  The rows are the user-readable names of the
	''' niching methods and the values are the strings used to identify them to SOLLENIX.
	''' </summary>
	Protected Shared ReadOnly NICHE_METH_MAPPINGS As SortedList(Of String, String) =
	 New SortedList(Of String, String)
#End Region 'Supported Niche Methods

#Region "Member Property Infos"

	''' <summary>
	''' This field holds the <see cref="PropertyInfo"/> for the
	''' <see cref="NicherName"/> property.
	''' </summary>
	Private Shared ReadOnly NICHE_NAME_PROP As PropertyInfo =
	  GetType(JEGAMOOptimizer).GetProperty("NicherName", Type.EmptyTypes)

	''' <summary>
	''' This field holds the <see cref="PropertyInfo"/> for the
	''' <see cref="NichingPercentage"/> property.
	''' </summary>
	Private Shared ReadOnly NICHE_PCT_PROP As PropertyInfo =
	  GetType(JEGAMOOptimizer).GetProperty("NichingPercentage", Type.EmptyTypes)

	''' <summary>
	''' This field holds the <see cref="PropertyInfo"/> for the
	''' <see cref="CacheNichedDesigns"/> property.
	''' </summary>
	Private Shared ReadOnly CACHE_NICHED_PROP As PropertyInfo =
	  GetType(JEGAMOOptimizer).GetProperty("CacheNichedDesigns", Type.EmptyTypes)

	''' <summary>
	''' This field holds the <see cref="PropertyInfo"/> for the
	''' <see cref="MaxNicheCacheSize"/> property.
	''' </summary>
	Private Shared ReadOnly MAX_NICHE_CACHE_SIZE_PROP As PropertyInfo =
	  GetType(JEGAMOOptimizer).GetProperty("MaxNicheCacheSize", Type.EmptyTypes)

	''' <summary>
	''' This field holds the <see cref="PropertyInfo"/> for the 
	''' <see cref="MaxNicheDesigns"/> property.
	''' </summary>
	Private Shared ReadOnly MAX_NICHE_DES_PROP As PropertyInfo =
	  GetType(JEGAMOOptimizer).GetProperty("MaxNicheDesigns", Type.EmptyTypes)

	''' <summary>
	''' This field holds the <see cref="PropertyInfo"/> for the 
	''' <see cref="DominationCutoff"/> property.
	''' </summary>
	Private Shared ReadOnly DOM_CUTOFF_PROP As PropertyInfo =
	  GetType(JEGAMOOptimizer).GetProperty("DominationCutoff", Type.EmptyTypes)

	''' <summary>
	''' This field holds the <see cref="PropertyInfo"/> for the 
	''' <see cref="ShrinkagePercentage"/> property.
	''' </summary>
	Private Shared ReadOnly SHRINK_PCT_PROP As PropertyInfo =
	  GetType(JEGAMOOptimizer).GetProperty("ShrinkagePercentage", Type.EmptyTypes)

#End Region 'Member Property Infos

#End Region 'Convergers

#End Region 'Shared Members

#Region "Implementer Data Members"

	''' <summary>
	''' This must be a key of NICHE_METH_MAPPINGS, because LoadAlgorithmConfiguration looks it
	''' up there.
	''' </summary>
	Private _nicherName As String = "Orthogonal Distance"
	''' <summary>
	''' 10 ^ -2 is the Double 0.01, so this is 0.08. It reaches SOLLENIX as the entry of
	''' method.sollenix.niche_vector.
	''' </summary>
	Private _nichePct As Double = 8 * 10 ^ -2
	''' <summary>
	''' This flag is sent to SOLLENIX as method.sollenix.cache_niched_designs.
	''' </summary>
	Private _cacheNiched As Boolean = True
	''' <summary>
	''' The same value is passed to ExtractUInt32 as the default in Deserialize, so the two
	''' defaults should stay equal.
	''' </summary>
	Private _maxNicheCacheSize As UInt32 = UInt32.MaxValue
	''' <summary>
	''' These are the default bounds on the number of response function groups. Counts from 2 to
	''' 10 inclusive pass CheckHasResponseFunctionGroups.
	''' </summary>
	Private _minRFGroups As Integer = 2
	Private _maxRFGroups As Integer = 10
	''' <summary>
	''' This is sent to SOLLENIX as method.sollenix.fitness_limit. Deserialize passes the same 5 as its
	''' default.
	''' </summary>
	Private _domCutoff As UInt32 = 5
	''' <summary>
	''' Deserialize passes the same 0.9 as its default. TestShrinkagePercentage accepts values
	''' from 0 through 1.
	''' </summary>
	Private _shrinkPct As Double = 0.9
	''' <summary>
	''' Deserialize passes the same 1000 as its default. TestMaxNicheDesigns rejects anything
	''' below 2.
	''' </summary>
	Private _maxNicheDes As UInt32 = 1000

#End Region 'Implementer Data Members

#Region "Implementer Constructors / Initializers / Finalizers"

	''' <summary>
	''' This event handler validates changes of the niching percentage.
	''' </summary>
	Private Sub me_ChangingAlgorithmName(who As JEGAMOOptimizer,
																			 args As ModifyingValueEventArgs(Of Double)) _
	 Handles Me.ChangingNichingPercentage

		' validate the new value.
		args.CancelIfErrors(TestNichingPercentage(args.NewValue))
	End Sub

	''' <summary>
	''' This event handler validates changes of the nicher name.
	''' </summary>
	Private Sub me_ChangingConvergerName(who As JEGAMOOptimizer,
																			 args As ModifyingValueEventArgs(Of String)) _
	 Handles Me.ChangingNicherName
		' validate the new value.
		args.CancelIfErrors(TestNicherName(args.NewValue))
	End Sub

	''' <summary>
	''' This event handler validates changes of the niched design caching flag.
	''' </summary>
	Private Sub me_ChangingMaxEvaluations(who As JEGAMOOptimizer,
																				args As ModifyingValueEventArgs(Of Boolean)) _
	 Handles Me.ChangingCacheNichedDesigns
		' validate the new value.
		args.CancelIfErrors(TestCacheNichedDesigns(args.NewValue))
	End Sub

	''' <summary>
	''' This event handles changing domination cutoff changes.
	''' </summary>
	Private Sub me_ChangingDominationCutoff(who As JEGAMOOptimizer,
																				 args As ModifyingValueEventArgs(Of UInt32)) _
	 Handles Me.ChangingDominationCutoff
		' validate the new value.
		args.CancelIfErrors(TestDominationCutoff(args.NewValue))
	End Sub

	''' <summary>
	''' This event handles changing shrinkage percentage changes.
	''' </summary>
	Private Sub me_ChangingShrinkagePercentage(who As JEGAMOOptimizer,
																						 args As ModifyingValueEventArgs(Of Double)) _
	 Handles Me.ChangingShrinkagePercentage
		' validate the new value.
		args.CancelIfErrors(TestShrinkagePercentage(args.NewValue))
	End Sub

	''' <summary>
	''' This event handles changing max niche designs changes.
	''' </summary>
	Private Sub me_ChangingMaxNicheDesigns(who As JEGAMOOptimizer,
																				 args As ModifyingValueEventArgs(Of UInt32)) _
	 Handles Me.ChangingMaxNicheDesigns
		' validate the new value.
		args.CancelIfErrors(TestMaxNicheDesigns(args.NewValue))
	End Sub

	''' <summary>
	''' This event handles changing max niche cache size changes.
	''' </summary>
	Private Sub me_ChangingMaxNicheCacheSize(who As JEGAMOOptimizer,
																					 args As ModifyingValueEventArgs(Of UInt32)) _
	 Handles Me.ChangingMaxNicheCacheSize
		' validate the new value.
		args.CancelIfErrors(TestMaxNicheCacheSize(args.NewValue))
	End Sub

	''' <summary>
	''' This is the copy constructor that performs a deep copy on the supplied object
	''' and returns the copy.
	''' </summary>
	''' <param name="copy">
	''' The object to be copied.
	''' </param>
	''' <param name="forSOS">
	''' The <see cref="SystemOfSystems"/> that will be the host for this copy of the
	''' <see cref="JEGAMOOptimizer"/>.
	''' <remarks>
	''' NOTE: It is necessary to supply this as a separate parameter because this
	''' copy ctor will be called indirectly by subclasses during their copy ctors which
	''' will result in calls to this ctor followed by the call to the most-derived
	''' ctor *without* their own calls to the base ctors because the base ctors (i.e.
	''' this one) have already been called by the most-derived ctor.  In this case,
	''' the host hasn't yet been set and the setting of the host is actually performed
	''' by this ctor with the push to the super.  If we did not supply a parameter,
	''' we would not be able to access copy.mySOS during this ctor since it hasn't
	''' been assigned yet and we do not want to store it off until after this function
	''' would return since all of the initialization of the host of this object during
	''' the complete construction process is assumed to have to occur before this
	''' object is transferred over and set as the host of this one.  However, we
	''' cannot push that host up to the super during our call to the superctor because
	''' the superctor here assumes that this object is the most-derived object being
	''' constructed.  Therefore, we supply the host as a separate parameter here so
	''' that we can push that to the super AND set this object's parent to it
	''' without having to wait until the most-derived copy ctor calls ITS superctor.
	''' </remarks>
	''' </param>
	''' <param name="copyUID">
	''' If <c>True</c>, this object assumes the UID of <paramref name="copy"/> and
	''' it's ID is appended with "copy of".  If <c>False</c>, then this object
	''' is assigned a new UID and its ID is set to "Untitled &lt;typename&gt;".  The
	''' default is <c>True</c>.
	''' </param>
	Protected Sub New(copy As JEGAMOOptimizer,
									  forSOS As SystemOfSystems,
									  Optional copyUID As Boolean = True)

		' VB requires the base constructor call to come first. Passing forSOS explicitly lets
		' the base set the host before this constructor's body runs.
		MyBase.New(copy, forSOS, copyUID)

		With copy

			' Every copied field is a value type or an immutable String, so plain assignment
			' gives the copy independent settings. _rfTIDs and _locSrchRNG are not copied;
			' Setup rebuilds both before a run.
			_nicherName = ._nicherName
			_nichePct = ._nichePct
			_cacheNiched = ._cacheNiched
			_domCutoff = ._domCutoff
			_maxNicheDes = ._maxNicheDes
			_shrinkPct = ._shrinkPct
			_maxNicheCacheSize = ._maxNicheCacheSize
		End With
	End Sub

	''' <summary>
	''' This is the copy constructor that performs a deep copy on the supplied object
	''' and returns the copy.
	''' </summary>
	''' <param name="copy">
	''' The object to be copied.
	''' </param>
	''' <param name="copyUID">
	''' If <c>True</c>, this object assumes the UID of <paramref name="copy"/> and
	''' it's ID is appended with "copy of".  If <c>False</c>, then this object
	''' is assigned a new UID and its ID is set to "Untitled &lt;typename&gt;".  The
	''' default is <c>True</c>.
	''' </param>
	Protected Sub New(copy As JEGAMOOptimizer,
									  Optional copyUID As Boolean = True)

		' NOTE: See note in ctor on why to call the ctor that takes the host here.
		Me.New(copy, copy.mySOS, copyUID)
	End Sub

#End Region 'Implementer Constructors / Initializers / Finalizers

#Region "Implementer Properties / Methods / Events"

	''' <summary>
	''' This is overridden so as to clear the cached response function group type IDs
	''' and to create the random number generator used for local searches before the
	''' base setup is performed.
	''' </summary>
	Public Overrides Function Setup(Optional errLog As Log = Nothing) As Log

		' Clearing the cache makes QualityCompare rebuild the type IDs from the response
		' function groups as they stand for this run, rather than reuse IDs built for an
		' earlier one.
		_rfTIDs = Nothing
		' A RandomSeed of 0 gives a clock-seeded generator, so local search decisions differ
		' between runs. Any other seed repeats the same sequence of draws. A new generator is
		' made on every Setup, so each run with the same seed starts the sequence again from
		' its beginning.
		_locSrchRNG = If(RandomSeed = 0, New Random, New Random(CInt(RandomSeed)))
		' Setup the base.
		Return MyBase.Setup(errLog)
	End Function

#Region "Niching Properties"

	''' <summary>
	''' This property gets a list of all niching types allowed by this class.
	''' </summary>
	Public Shared ReadOnly Property AllowedNichingTypes As IReadOnlyList(Of String)
		Get
			' The list follows the SortedList key order, not the order of the Add calls in the
			' shared constructor. That gives "Maximum Designs", "No Niching", "Orthogonal
			' Distance", "Radial Distance", "Random", "Space Filling".
			Return New ListWrapper(Of String)(NICHE_METH_MAPPINGS.Keys)
		End Get
	End Property

	''' <summary>
	''' This property is the name of the method to be used for niching the population
	''' in the SOLLENIX optimizer.
	''' </summary>
	''' <value>
	''' A String value to which to set the SOLLENIX niching method to be used by SOLLENIX.
	''' The value should be one of the strings in
	''' <see cref="JEGAMOOptimizer.AllowedNichingTypes"/>.
	''' <para/>
	''' The backing value for this property is "Orthogonal Distance".
	''' </value>
	''' <returns>
	''' A String indicating the name of the currently active value to be used for
	''' niching.  The value will always be one of the strings in
	''' <see cref="JEGAMOOptimizer.AllowedNichingTypes"/>.
	''' </returns>
	<EventAffiliatedValue>
	Public Property NicherName() As String
		Get
			' Extract the value we seek, then return it.
			Return _nicherName
		End Get
		Set(ByVal value As String)
			' The description is built before the change, so it records the old value.
			' NicherName(uPack) reaches the undoable NicherName overload. There is no
			' equal-value guard here, unlike MaxNicheDesigns, DominationCutoff and
			' ShrinkagePercentage. Setting the current name therefore still goes through the
			' undoable change.
			Dim uPack = New UndoPack(
				"Change of niching method for " & GetTypeAndIDString() &
				" from """ & _nicherName & """ to """ & value & """"
			)

			' Now create and execute the op and return the undo pack
			NicherName(uPack) = value
		End Set
	End Property

	''' <summary>
	''' This property is the name of the method to be used for niching the population
	''' in the SOLLENIX optimizer.
	''' </summary>
	''' <param name="undos"></param>
	''' Set the property with the supplied value and report that this was done in the
	''' given iundo pack.
	''' <param name="value">
	''' A String which represents the value that the SOLLENIX niching method is to be set to.
	''' This will always be one of the strings in 
	''' <see cref="JEGAMOOptimizer.AllowedNichingTypes"/>.
	''' <para/>The backing value for this property is "Orthogonal Distance".
	''' </param>
	Public WriteOnly Property NicherName(ByVal undos As IUndoPack) As String
		Set(ByVal value As String)
			' Perform the undoable update to the property.
			UndoManager.ExecuteUndoablePropertyChange(Of JEGAMOOptimizer, String)(
			 Me, "NicherName", _nicherName, value, ChangingNicherNameEvent,
			 AfterChangingNicherNameEvent, ChangedNicherNameEvent,
			 ChangeNicherNameCanceledEvent,
			 Sub(s As String) RaisePropertyChanged(s), NICHE_NAME_PROP,
			 "Nicher name change", "", undos)
		End Set
	End Property

	''' <summary>
	''' This event is raised just before the value of <see cref="NicherName"/> is to
	''' be changed so that the new value can be validated.
	''' </summary>
	''' <remarks>
	''' When this event is raised, ALL subscribers to it will be given a chance to
	''' handle it.  Once ALL subscribers have been given a chance to handle this, the
	''' <see cref="NicherName"/> property will be set according to the current status
	''' of the <see cref="SystemOfSystems.ErrorManager"/>.  If the manager is not set
	''' to throw an exception on getting an error, then even if an error is logged with
	''' this event, the value will be validated after all event handlers have been
	''' called.  Therefore, your event handler should cancel the value change for you
	''' by calling the <see cref="ReasonedCancelEventArgs.CancelIfErrors"/>
	''' function on the args parameter passed into the handler for this event.
	''' </remarks>
	Public Event ChangingNicherName As Common.Events.UtilFuncs.EventHandler(Of JEGAMOOptimizer, ModifyingValueEventArgs(Of String))

	''' <summary>
	''' This event is raised after <see cref="ChangingNicherName"/> has been raised
	''' and all subscribers have been given a chance to validate the new value to be
	''' placed in the <see cref="NicherName"/> property.  This is only raised if the
	''' new value was deemed valid and the new value HAS been set.
	''' </summary>
	Public Event AfterChangingNicherName As Common.Events.UtilFuncs.EventHandler(Of JEGAMOOptimizer, ModifyingValueEventArgs(Of String))

	''' <summary>
	''' This event is raised after <see cref="AfterChangingNicherName"/> has been
	''' raised AND after the <see cref="NicherName"/> property
	''' has been placed in the <see cref="IUndoable.UndoManager"/> and is therefore
	''' undoable making the change complete.
	''' </summary>
	''' <remarks>
	''' By the time this event is raised, the <see cref="NicherName"/> will have a
	''' new value.
	''' </remarks>
	Public Event ChangedNicherName As Common.Events.UtilFuncs.EventHandler(Of JEGAMOOptimizer, ModifiedValueWithUndoEventArgs(Of String))

	''' <summary>
	''' This event is raised if <see cref="ChangingNicherName"/> determines that the
	''' NicherName should not be set.  This means that the 
	''' <see cref="ChangingNicherName"/> event was raised, but no new value was given
	''' to the <see cref="NicherName"/> property.
	''' </summary>
	Public Event ChangeNicherNameCanceled As Common.Events.UtilFuncs.EventHandler(Of JEGAMOOptimizer, ModifyValueCanceledEventArgs(Of String))

	''' <summary>
	''' This property determines what the SOLLENIX Genetic Algorithm niching percentage
	''' should be.
	''' </summary>
	''' <value>
	''' A value of type Double which represents the value that will be used for the
	''' niching percentage.  This value represents the percentage of the population
	''' that can be of the same niche before it gets niched.  <b>If</b> the niching
	''' method used is not affected by niching percentages (that is, if 
	''' <see cref="NicherName"/> is set to anything but "distance") then this value is
	''' ignored.  Therefore, this value will actually have a valid affect on the
	''' solution ONLY if (that is, iff) 
	''' <see cref="NicherName"/> = <c>"distance"</c>).
	''' This value must be between 0.0 and 1.0, where 1.0 would mean that the niche 
	''' percentage is 100% and would therefore be equivalent to having no
	''' niching at all since a population can never have more than 100% of its members
	''' in the same niche.  A value of false 0.0 would mean that ALL designs in the
	''' population in generation n+1 are in the same niche as the design with the best
	''' fitness in generation n.  That is, it would mean that every single design
	''' in the population for generation n+1 has the same fitness as the best design
	''' in generation n.  The default for SOLLENIX is .08.  A more sensible value is
	''' something around 0.80 because this allows the ideal of generation n+1 to at
	''' least not stray too far off from where it used to be.
	''' </value>
	''' <returns>
	''' A Double indicating the portion of the SOLLENIX population that can have members
	''' with the same fitness as each other/
	''' </returns>
	<EventAffiliatedValue>
	Public Property NichingPercentage As Double
		Get
			' Extract the value we seek, then return it.
			Return _nichePct
		End Get
		Set(ByVal value As Double)
			' The old value is captured in the description before the indexed overload applies
			' the change.
			Dim uPack = New UndoPack(
				"Change of niching percentage for " & GetTypeAndIDString() & " from " &
				_nichePct & " to " & value
			)

			' Now create and execute the op and return the undo pack
			Me.NichingPercentage(uPack) = value
		End Set
	End Property

	''' <summary>
	''' This property determines what the SOLLENIX Genetic Algorithm niching percentage
	''' should be.
	''' </summary>
	''' <param name="undos"></param>
	''' Set the property with the supplied value and report that this was done in the
	''' given iundo pack.
	''' <param name="value">
	''' A value of type Double which represents the value that will be used for the
	''' niching percentage.  This value represents the percentage of the population
	''' that can be of the same niche before it gets niched.  <b>If</b> the niching
	''' method used is not affected by niching percentages (that is, if 
	''' <see cref="NicherName"/> is set to anything but "distance") then this value is
	''' ignored.  Therefore, this value will actually have a valid affect on the
	''' solution ONLY if (that is, iff) 
	''' <see cref="NicherName"/> = <c>"distance"</c>).
	''' This value must be between 0.0 and 1.0, where 1.0 would mean that the niche 
	''' percentage is 100% and would therefore be equivalent to having no
	''' niching at all since a population can never have more than 100% of its members
	''' in the same niche.  A value of false 0.0 would mean that ALL designs in the
	''' population in generation n+1 are in the same niche as the design with the best
	''' fitness in generation n.  That is, it would mean that every single design
	''' in the population for generation n+1 has the same fitness as the best design
	''' in generation n.  The default for SOLLENIX is .08.  A more sensible value is
	''' something around 0.80 because this allows the ideal of generation n+1 to at
	''' least not stray too far off from where it used to be.
	''' </param>
	Public WriteOnly Property NichingPercentage(ByVal undos As IUndoPack) As Double
		Set(ByVal value As Double)
			' Perform the undoable update to the property.
			UndoManager.ExecuteUndoablePropertyChange(Of JEGAMOOptimizer, Double)(
			 Me, "NichingPercentage", _nichePct, value, ChangingNichingPercentageEvent,
			 AfterChangingNichingPercentageEvent, ChangedNichingPercentageEvent,
			 ChangeNichingPercentageCanceledEvent,
			 Sub(s As String) RaisePropertyChanged(s), NICHE_PCT_PROP,
			 "Niching percentage change", "", undos)
		End Set
	End Property

	''' <summary>
	''' This event is raised just before the value of <see cref="NichingPercentage"/> is to
	''' be changed so that the new value can be validated.
	''' </summary>
	''' <remarks>
	''' When this event is raised, ALL subscribers to it will be given a chance to
	''' handle it.  Once ALL subscribers have been given a chance to handle this, the
	''' <see cref="NichingPercentage"/> property will be set according to the current status
	''' of the <see cref="SystemOfSystems.ErrorManager"/>.  If the manager is not set
	''' to throw an exception on getting an error, then even if an error is logged with
	''' this event, the value will be validated after all event handlers have been
	''' called.  Therefore, your event handler should cancel the value change for you
	''' by calling the <see cref="ReasonedCancelEventArgs.CancelIfErrors"/>
	''' function on the args parameter passed into the handler for this event.
	''' </remarks>
	Public Event ChangingNichingPercentage As Common.Events.UtilFuncs.EventHandler(Of JEGAMOOptimizer, ModifyingValueEventArgs(Of Double))

	''' <summary>
	''' This event is raised after <see cref="ChangingNichingPercentage"/> has been raised
	''' and all subscribers have been given a chance to validate the new value to be
	''' placed in the <see cref="NichingPercentage"/> property.  This is only raised if the
	''' new value was deemed valid and the new value HAS been set.
	''' </summary>
	Public Event AfterChangingNichingPercentage As Common.Events.UtilFuncs.EventHandler(Of JEGAMOOptimizer, ModifyingValueEventArgs(Of Double))

	''' <summary>
	''' This event is raised after <see cref="AfterChangingNichingPercentage"/> has been
	''' raised AND after the <see cref="NichingPercentage"/> property
	''' has been placed in the <see cref="IUndoable.UndoManager"/> and is therefore
	''' undoable making the change complete.
	''' </summary>
	''' <remarks>
	''' By the time this event is raised, the <see cref="NichingPercentage"/> will have a
	''' new value.
	''' </remarks>
	Public Event ChangedNichingPercentage As Common.Events.UtilFuncs.EventHandler(Of JEGAMOOptimizer, ModifiedValueWithUndoEventArgs(Of Double))

	''' <summary>
	''' This event is raised if <see cref="ChangingNichingPercentage"/> determines that the
	''' NichingPercentage should not be set.  This means that the 
	''' <see cref="ChangingNichingPercentage"/> event was raised, but no new value was given
	''' to the <see cref="NichingPercentage"/> property.
	''' </summary>
	Public Event ChangeNichingPercentageCanceled As Common.Events.UtilFuncs.EventHandler(Of JEGAMOOptimizer, ModifyValueCanceledEventArgs(Of Double))

	''' <summary>
	''' This property determines whether or not the SOLLENIX Genetic Algorithm niches
	''' designs that it deems unfit for propagation of their genes to the next 
	''' generation.  That is, if True, then SOLLENIX will find suitable designs (those
	''' that are no less fit than designs that were passed to next generation) and
	''' cache them away for later usage to fill out the population in a generation
	''' for which exclusively superior designs were unable to fill the population.
	''' If False, then SOLLENIX will not attempt to store unsuitable designs for reuse
	''' and, if similarly competent designs for a generation do not sufficiently
	''' fill the population, SOLLENIX will send in randomly generated designs to fill
	''' the gaps.
	''' </summary>
	''' <value>
	''' A Boolean value.  If True, then it is assumed that designs which were culled
	''' from a population (i.e. niched) should be cached away and reused during the
	''' creation of a new generation as opposed to simply niching them from the
	''' population and using randomly generated designs in their place should there
	''' be a lack of sufficient superior designs to fill the population.  If False,
	''' then this behavior is turned off.
	''' <para/>
	''' The backing value for this property is True.
	''' </value>
	''' <returns>
	''' A Boolean value indicating whether or not SOLLENIX is set to cache "bad" designs
	''' for later re-use in the evolution process.
	''' </returns>
	<EventAffiliatedValue>
	Public Property CacheNichedDesigns As Boolean
		Get
			' Extract the value we seek, then return it.
			Return _cacheNiched
		End Get
		Set(ByVal value As Boolean)
			' The old flag is captured in the description before the change is applied.
			Dim uPack = New UndoPack(
				"Change of niched design caching for " & GetTypeAndIDString() & " from " &
				_cacheNiched & " to " & value
			)

			' Now create and execute the op and return the undo pack
			Me.CacheNichedDesigns(uPack) = value
		End Set
	End Property

	''' <summary>
	''' This property determines whether or not the SOLLENIX Genetic Algorithm niches
	''' designs that it deems unfit for propagation of their genes to the next 
	''' generation.  That is, if True, then SOLLENIX will find suitable designs (those
	''' that are no less fit than designs that were passed to next generation) and
	''' cache them away for later usage to fill out the population in a generation
	''' for which exclusively superior designs were unable to fill the population.
	''' If False, then SOLLENIX will not attempt to store unsuitable designs for reuse
	''' and, if similarly competent designs for a generation do not sufficiently
	''' fill the population, SOLLENIX will send in randomly generated designs to fill
	''' the gaps.
	''' </summary>
	''' <param name="undos"></param>
	''' Set the property with the supplied value and report that this was done in the
	''' given iundo pack.
	''' <param name="value">
	''' A Boolean value.  If True, then it is assumed that designs which were culled
	''' from a population (i.e. niched) should be cached away and reused during the
	''' creation of a new generation as opposed to simply niching them from the
	''' population and using randomly generated designs in their place should there
	''' be a lack of sufficient superior designs to fill the population.  If False,
	''' then this behavior is turned off.
	''' <para/>
	''' The backing value for this property is True.
	''' </param>
	Public WriteOnly Property CacheNichedDesigns(ByVal undos As IUndoPack) As Boolean
		Set(ByVal value As Boolean)
			' Perform the undoable update to the property.
			UndoManager.ExecuteUndoablePropertyChange(Of JEGAMOOptimizer, Boolean)(
			 Me, "CacheNichedDesigns", _cacheNiched, value, ChangingCacheNichedDesignsEvent,
			 AfterChangingCacheNichedDesignsEvent, ChangedCacheNichedDesignsEvent,
			 ChangeCacheNichedDesignsCanceledEvent,
			 Sub(s As String) RaisePropertyChanged(s), CACHE_NICHED_PROP,
			 "Cache niched designs change", "", undos)
		End Set
	End Property

	''' <summary>
	''' This event is raised just before the value of <see cref="CacheNichedDesigns"/> is to
	''' be changed so that the new value can be validated.
	''' </summary>
	''' <remarks>
	''' When this event is raised, ALL subscribers to it will be given a chance to
	''' handle it.  Once ALL subscribers have been given a chance to handle this, the
	''' <see cref="CacheNichedDesigns"/> property will be set according to the current status
	''' of the <see cref="SystemOfSystems.ErrorManager"/>.  If the manager is not set
	''' to throw an exception on getting an error, then even if an error is logged with
	''' this event, the value will be validated after all event handlers have been
	''' called.  Therefore, your event handler should cancel the value change for you
	''' by calling the <see cref="ReasonedCancelEventArgs.CancelIfErrors"/>
	''' function on the args parameter passed into the handler for this event.
	''' </remarks>
	Public Event ChangingCacheNichedDesigns As Common.Events.UtilFuncs.EventHandler(Of JEGAMOOptimizer, ModifyingValueEventArgs(Of Boolean))

	''' <summary>
	''' This event is raised after <see cref="ChangingCacheNichedDesigns"/> has been raised
	''' and all subscribers have been given a chance to validate the new value to be
	''' placed in the <see cref="CacheNichedDesigns"/> property.  This is only raised if the
	''' new value was deemed valid and the new value HAS been set.
	''' </summary>
	Public Event AfterChangingCacheNichedDesigns As Common.Events.UtilFuncs.EventHandler(Of JEGAMOOptimizer, ModifyingValueEventArgs(Of Boolean))

	''' <summary>
	''' This event is raised after <see cref="AfterChangingCacheNichedDesigns"/> has been
	''' raised AND after the <see cref="CacheNichedDesigns"/> property
	''' has been placed in the <see cref="IUndoable.UndoManager"/> and is therefore
	''' undoable making the change complete.
	''' </summary>
	''' <remarks>
	''' By the time this event is raised, the <see cref="CacheNichedDesigns"/> will have a
	''' new value.
	''' </remarks>
	Public Event ChangedCacheNichedDesigns As Common.Events.UtilFuncs.EventHandler(Of JEGAMOOptimizer, ModifiedValueWithUndoEventArgs(Of Boolean))

	''' <summary>
	''' This event is raised if <see cref="ChangingCacheNichedDesigns"/> determines that the
	''' CacheNichedDesigns should not be set.  This means that the 
	''' <see cref="ChangingCacheNichedDesigns"/> event was raised, but no new value was given
	''' to the <see cref="CacheNichedDesigns"/> property.
	''' </summary>
	Public Event ChangeCacheNichedDesignsCanceled As Common.Events.UtilFuncs.EventHandler(Of JEGAMOOptimizer, ModifyValueCanceledEventArgs(Of Boolean))

	''' <summary>
	''' This property determines the maximum number of bad designs that can sit in the
	''' niche cache.
	''' </summary>
	''' <value>
	''' A value of type UInt32 which represents the value that will be used for the
	''' maximum niche cache size.  <b>If</b> niche caching is disabled, then this value
	''' is ignored.  Therefore, this value will actually have a valid affect on the
	''' solution ONLY if (that is, iff) 
	''' <see cref="CacheNichedDesigns"/> = <c>True</c>).
	''' This value must be greater than 0.  The default value is
	''' <see cref="UInt32.MaxValue"/>.
	''' </value>
	''' <returns>
	''' A UInt32 indicating the maximum permissible number of niched designs which
	''' can be stored in the nich cache at any given time.
	''' </returns>
	<EventAffiliatedValue>
	Public Property MaxNicheCacheSize As UInt32
		Get
			' Extract the value we seek, then return it.
			Return _maxNicheCacheSize
		End Get
		Set(ByVal value As UInt32)
			' The old size is captured in the description before the change is applied.
			Dim uPack = New UndoPack(
				"Change of max niche cache size for " & GetTypeAndIDString() & " from " &
				_maxNicheCacheSize & " to " & value
			)

			' Now create and execute the op and return the undo pack
			Me.MaxNicheCacheSize(uPack) = value
		End Set
	End Property

	''' <summary>
	''' This property determines the maximum number of bad designs that can sit in the
	''' niche cache.
	''' </summary>
	''' <param name="undos"></param>
	''' Set the property with the supplied value and report that this was done in the
	''' given iundo pack.
	''' <param name="value">
	''' A value of type UInt32 which represents the value that will be used for the
	''' maximum niche cache size.  <b>If</b> niche caching is disabled, then this value
	''' is ignored.  Therefore, this value will actually have a valid affect on the
	''' solution ONLY if (that is, iff) 
	''' <see cref="CacheNichedDesigns"/> = <c>True</c>).
	''' This value must be greater than 0.  The default value is
	''' <see cref="UInt32.MaxValue"/>.
	''' </param>
	Public WriteOnly Property MaxNicheCacheSize(ByVal undos As IUndoPack) As UInt32
		Set(ByVal value As UInt32)
			' Perform the undoable update to the property.
			UndoManager.ExecuteUndoablePropertyChange(Of JEGAMOOptimizer, UInt32)(
			 Me, "MaxNicheCacheSize", _maxNicheCacheSize, value, ChangingMaxNicheCacheSizeEvent,
			 AfterChangingMaxNicheCacheSizeEvent, ChangedMaxNicheCacheSizeEvent,
			 ChangeMaxNicheCacheSizeCanceledEvent,
			 Sub(s As String) RaisePropertyChanged(s), MAX_NICHE_CACHE_SIZE_PROP,
			 "Max niche cache size change", "", undos)
		End Set
	End Property

	''' <summary>
	''' This event is raised just before the value of <see cref="MaxNicheCacheSize"/> is to
	''' be changed so that the new value can be validated.
	''' </summary>
	''' <remarks>
	''' When this event is raised, ALL subscribers to it will be given a chance to
	''' handle it.  Once ALL subscribers have been given a chance to handle this, the
	''' <see cref="MaxNicheCacheSize"/> property will be set according to the current status
	''' of the <see cref="SystemOfSystems.ErrorManager"/>.  If the manager is not set
	''' to throw an exception on getting an error, then even if an error is logged with
	''' this event, the value will be validated after all event handlers have been
	''' called.  Therefore, your event handler should cancel the value change for you
	''' by calling the <see cref="ReasonedCancelEventArgs.CancelIfErrors"/>
	''' function on the args parameter passed into the handler for this event.
	''' </remarks>
	Public Event ChangingMaxNicheCacheSize As Common.Events.UtilFuncs.EventHandler(Of JEGAMOOptimizer, ModifyingValueEventArgs(Of UInt32))

	''' <summary>
	''' This event is raised after <see cref="ChangingMaxNicheCacheSize"/> has been raised
	''' and all subscribers have been given a chance to validate the new value to be
	''' placed in the <see cref="MaxNicheCacheSize"/> property.  This is only raised if the
	''' new value was deemed valid and the new value HAS been set.
	''' </summary>
	Public Event AfterChangingMaxNicheCacheSize As Common.Events.UtilFuncs.EventHandler(Of JEGAMOOptimizer, ModifyingValueEventArgs(Of UInt32))

	''' <summary>
	''' This event is raised after <see cref="AfterChangingMaxNicheCacheSize"/> has been
	''' raised AND after the <see cref="MaxNicheCacheSize"/> property
	''' has been placed in the <see cref="IUndoable.UndoManager"/> and is therefore
	''' undoable making the change complete.
	''' </summary>
	''' <remarks>
	''' By the time this event is raised, the <see cref="MaxNicheCacheSize"/> will have a
	''' new value.
	''' </remarks>
	Public Event ChangedMaxNicheCacheSize As Common.Events.UtilFuncs.EventHandler(Of JEGAMOOptimizer, ModifiedValueWithUndoEventArgs(Of UInt32))

	''' <summary>
	''' This event is raised if <see cref="ChangingMaxNicheCacheSize"/> determines 
	''' that the MaxNicheCacheSize should not be set.  This means that the 
	''' <see cref="ChangingMaxNicheCacheSize"/> event was raised, but no new value was given
	''' to the <see cref="MaxNicheCacheSize"/> property.
	''' </summary>
	Public Event ChangeMaxNicheCacheSizeCanceled As Common.Events.UtilFuncs.EventHandler(Of JEGAMOOptimizer, ModifyValueCanceledEventArgs(Of UInt32))



	''' <summary>
	''' This property determines the maximum number of designs that should be
	''' deemed equally suitable in a multi-objective optimization problem to be
	''' propagated forward to the next generation of the population.  During niching
	''' if that size is reached, the supplied <see cref="NicherName"/> is used to
	''' reduce the size of the niche to this value.
	''' </summary>
	''' <value>
	''' A value of type <see cref="UInt32"/> which represents the value that will be used for the
	''' maximum design niche size.  <b>If</b> niching does not include any reduction
	''' of a niche which exceeds this limit, then this value is
	''' ignored.  Therefore, this value will actually have a valid affect on the
	''' solution ONLY if (that is, iff) 
	''' <see cref="NicherName"/> = <c>("distance" || "radial")</c>).
	''' This value should be comparable to the optimizer's
	''' <see cref="TotalPopulationSize"/> and greater than twice the number of
	''' objectives.  This is because if a niche is reduced to only one design, then
	''' a whole generation of that design is effectively created and that's not good.
	''' So there should be enough designs allowed in the niche to accomodate such
	''' reduction across all manner of objectives.
	''' <para/>
	''' The backing value for this property is 1000.
	''' </value>
	''' <returns>
	''' A <see cref="UInt32"/> indicating the maximum niche design value.
	''' </returns>
	<EventAffiliatedValue>
	Public Property MaxNicheDesigns() As UInt32
		Get
			' Extract the value we seek, then return it.
			Return _maxNicheDes
		End Get
		Set(ByVal value As UInt32)
			' Returning on an unchanged value avoids creating an undo entry and raising the
			' change events for a no-op.
			If (value = _maxNicheDes) Then
				Return
			End If

			Dim uPack = New UndoPack(
				"Change of max niche designs for " & GetTypeAndIDString() & " from " &
				_maxNicheDes & " to " & value
			)

			' Now create and execute the op and return the undo pack
			Me.MaxNicheDesigns(uPack) = value
		End Set
	End Property

	''' <summary>
	''' This property determines the maximum number of designs that should be
	''' deemed equally suitable in a multi-objective optimization problem to be
	''' propagated forward to the next generation of the population.  During niching
	''' if that size is reached, the supplied <see cref="NicherName"/> is used to
	''' reduce the size of the niche to this value.
	''' </summary>
	''' <param name="undos"></param>
	''' Set the property with the supplied value and report that this was done in the
	''' given iundo pack.
	''' <param name="value">
	''' A value of type <see cref="UInt32"/> which represents the value that will be used for the
	''' maximum design niche size.  <b>If</b> niching does not include any reduction
	''' of a niche which exceeds this limit, then this value is
	''' ignored.  Therefore, this value will actually have a valid affect on the
	''' solution ONLY if (that is, iff) 
	''' <see cref="NicherName"/> = <c>("distance" || "radial")</c>).
	''' This value should be comparable to the optimizer's
	''' <see cref="TotalPopulationSize"/> and greater than twice the number of
	''' objectives.  This is because if a niche is reduced to only one design, then
	''' a whole generation of that design is effectively created and that's not good.
	''' So there should be enough designs allowed in the niche to accomodate such
	''' reduction across all manner of objectives.
	''' <para/>
	''' The backing value for this property is 1000.
	''' </param>
	Public WriteOnly Property MaxNicheDesigns(ByVal undos As IUndoPack) As UInt32
		Set(ByVal value As UInt32)
			' This repeats the no-op guard for callers that reach this overload directly with
			' their own undo pack; an unchanged value adds nothing to that pack.
			If (value = _maxNicheDes) Then
				Return
			End If

			' Perform the undoable update to the property.
			UndoManager.ExecuteUndoablePropertyChange(Of JEGAMOOptimizer, UInt32)(
			 Me, "MaxNicheDesigns", _maxNicheDes, value, ChangingMaxNicheDesignsEvent,
			 AfterChangingMaxNicheDesignsEvent, ChangedMaxNicheDesignsEvent,
			 ChangeMaxNicheDesignsCanceledEvent,
			 Sub(s As String) RaisePropertyChanged(s), MAX_NICHE_DES_PROP,
			 "Max niche designs change", "", undos)
		End Set
	End Property
	''' <summary>
	''' This event is raised just before the value of <see cref="MaxNicheDesigns"/> is to
	''' be changed so that the new value can be validated.
	''' </summary>
	''' <remarks>
	''' When this event is raised, ALL subscribers to it will be given a chance to
	''' handle it.  Once ALL subscribers have been given a chance to handle this, the
	''' <see cref="MaxNicheDesigns"/> property will be set according to the current status
	''' of the <see cref="SystemOfSystems.ErrorManager"/>.  If the manager is not set
	''' to throw an exception on getting an error, then even if an error is logged with
	''' this event, the value will be validated after all event handlers have been
	''' called.  Therefore, your event handler should cancel the value change for you
	''' by calling the <see cref="ReasonedCancelEventArgs.CancelIfErrors"/>
	''' function on the args parameter passed into the handler for this event.
	''' </remarks>
	Public Event ChangingMaxNicheDesigns As Common.Events.UtilFuncs.EventHandler(Of JEGAMOOptimizer, ModifyingValueEventArgs(Of UInt32))

	''' <summary>
	''' This event is raised after <see cref="ChangingMaxNicheDesigns"/> has been raised
	''' and all subscribers have been given a chance to validate the new value to be
	''' placed in the <see cref="MaxNicheDesigns"/> property.  This is only raised if the
	''' new value was deemed valid and the new value HAS been set.
	''' </summary>
	Public Event AfterChangingMaxNicheDesigns As Common.Events.UtilFuncs.EventHandler(Of JEGAMOOptimizer, ModifyingValueEventArgs(Of UInt32))

	''' <summary>
	''' This event is raised after <see cref="AfterChangingMaxNicheDesigns"/> has
	''' been raised AND after the <see cref="MaxNicheDesigns"/> property
	''' has been placed in the <see cref="IUndoable.UndoManager"/> and is therefore
	''' undoable making the change complete.
	''' </summary>
	''' <remarks>
	''' By the time this event is raised, the <see cref="MaxNicheDesigns"/> will have a
	''' new value.
	''' </remarks>
	Public Event ChangedMaxNicheDesigns As Common.Events.UtilFuncs.EventHandler(Of JEGAMOOptimizer, ModifiedValueWithUndoEventArgs(Of UInt32))

	''' <summary>
	''' This event is raised if <see cref="ChangingMaxNicheDesigns"/> determines 
	''' that the MaxNicheDesigns should not be set.  This means that the 
	''' <see cref="ChangingMaxNicheDesigns"/> event was raised, but no new value was given
	''' to the <see cref="MaxNicheDesigns"/> property.
	''' </summary>
	Public Event ChangeMaxNicheDesignsCanceled As Common.Events.UtilFuncs.EventHandler(Of JEGAMOOptimizer, ModifyValueCanceledEventArgs(Of UInt32))


	''' <summary>
	''' This property determines the number of times one design in a multiobjective
	''' problem has to dominate another design for the dominated design to be neglected
	''' from being fairly considered during an evolution of designs during the Genetic
	''' Algorithm phase of a multiobjective study.
	''' </summary>
	''' <value>
	''' A value of type <see cref="UInt32"/> which represents the value that will be used for the
	''' domination cutoff.  <b>If</b> there are no
	''' multi-objective response function groups, then this is irrelevant.
	''' This value should be a fraction of either the number of total generations or
	''' the number of total designs that will be evaluated during a multiobjective
	''' study.  Therefore, the more objectives one posits, the higher the cutoff must
	''' be in order for this parameter to come into play and affect the efficiency of
	''' searching.  Additionally, larger Domination Cutoffs would assume that more
	''' designs would dominate a dominated design over a longer series of generatios
	''' before it "sees the light" and gets under the skin of the much better designs
	''' of the population.  The backing value for this property is 5.
	''' This value should be greater than 1.  The default value is 5.
	''' </value>
	''' <returns>
	''' A <see cref="UInt32"/> indicating the domination cutoff.
	''' </returns>
	<EventAffiliatedValue>
	Public Property DominationCutoff() As UInt32
		Get
			' Extract the value we seek, then return it.
			Return _domCutoff
		End Get
		Set(ByVal value As UInt32)
			' An unchanged cutoff returns before any undo pack is built.
			If (value = _domCutoff) Then
				Return
			End If

			Dim uPack = New UndoPack(
				"Change of domination cutoff for " & GetTypeAndIDString() & " from " &
				_domCutoff & " to " & value
			)

			' Now create and execute the op and return the undo pack
			Me.DominationCutoff(uPack) = value
		End Set
	End Property

	''' <summary>
	''' This property determines the number of times one design in a multiobjective
	''' problem has to dominate another design for the dominated design to be neglected
	''' from being fairly considered during an evolution of designs during the Genetic
	''' Algorithm phase of a multiobjective study.
	''' </summary>
	''' <param name="undos"></param>
	''' Set the property with the supplied value and report that this was done in the
	''' given iundo pack.
	''' <param name="value">
	''' A value of type <see cref="UInt32"/> which represents the value that will be used for the
	''' domination cutoff.  <b>If</b> there are no
	''' multi-objective response function groups, then this is irrelevant.
	''' This value should be a fraction of either the number of total generations or
	''' the number of total designs that will be evaluated during a multiobjective
	''' study.  Therefore, the more objectives one posits, the higher the cutoff must
	''' be in order for this parameter to come into play and affect the efficiency of
	''' searching.  Additionally, larger Domination Cutoffs would assume that more
	''' designs would dominate a dominated design over a longer series of generatios
	''' before it "sees the light" and gets under the skin of the much better designs
	''' of the population.  The backing value for this property is 5.
	''' This value should be greater than 1.  The default value is 5.
	''' </param>
	Public WriteOnly Property DominationCutoff(ByVal undos As IUndoPack) As UInt32
		Set(ByVal value As UInt32)
			' This is the same guard for callers supplying their own pack.
			If (value = _domCutoff) Then
				Return
			End If

			' Perform the undoable update to the property.
			UndoManager.ExecuteUndoablePropertyChange(Of JEGAMOOptimizer, UInt32)(
			 Me, "DominationCutoff", _domCutoff, value, ChangingDominationCutoffEvent,
			 AfterChangingDominationCutoffEvent, ChangedDominationCutoffEvent,
			 ChangeDominationCutoffCanceledEvent,
			 Sub(s As String) RaisePropertyChanged(s), DOM_CUTOFF_PROP,
			 "Domination cutoff change", "", undos)
		End Set
	End Property

	''' <summary>
	''' This event is raised just before the value of <see cref="DominationCutoff"/> is to
	''' be changed so that the new value can be validated.
	''' </summary>
	''' <remarks>
	''' When this event is raised, ALL subscribers to it will be given a chance to
	''' handle it.  Once ALL subscribers have been given a chance to handle this, the
	''' <see cref="DominationCutoff"/> property will be set according to the current status
	''' of the <see cref="SystemOfSystems.ErrorManager"/>.  If the manager is not set
	''' to throw an exception on getting an error, then even if an error is logged with
	''' this event, the value will be validated after all event handlers have been
	''' called.  Therefore, your event handler should cancel the value change for you
	''' by calling the <see cref="ReasonedCancelEventArgs.CancelIfErrors"/>
	''' function on the args parameter passed into the handler for this event.
	''' </remarks>
	Public Event ChangingDominationCutoff As Common.Events.UtilFuncs.EventHandler(Of JEGAMOOptimizer, ModifyingValueEventArgs(Of UInt32))

	''' <summary>
	''' This event is raised after <see cref="ChangingDominationCutoff"/> has been raised
	''' and all subscribers have been given a chance to validate the new value to be
	''' placed in the <see cref="DominationCutoff"/> property.  This is only raised if the
	''' new value was deemed valid and the new value HAS been set.
	''' </summary>
	Public Event AfterChangingDominationCutoff As Common.Events.UtilFuncs.EventHandler(Of JEGAMOOptimizer, ModifyingValueEventArgs(Of UInt32))

	''' <summary>
	''' This event is raised after <see cref="AfterChangingDominationCutoff"/> has been
	''' raised AND after the <see cref="DominationCutoff"/> property
	''' has been placed in the <see cref="IUndoable.UndoManager"/> and is therefore
	''' undoable making the change complete.
	''' </summary>
	''' <remarks>
	''' By the time this event is raised, the <see cref="DominationCutoff"/> will have a
	''' new value.
	''' </remarks>
	Public Event ChangedDominationCutoff As Common.Events.UtilFuncs.EventHandler(Of JEGAMOOptimizer, ModifiedValueWithUndoEventArgs(Of UInt32))

	''' <summary>
	''' This event is raised if <see cref="ChangingDominationCutoff"/> determines that the
	''' DominationCutoff should not be set.  This means that the 
	''' <see cref="ChangingDominationCutoff"/> event was raised, but no new value was given
	''' to the <see cref="DominationCutoff"/> property.
	''' </summary>
	Public Event ChangeDominationCutoffCanceled As Common.Events.UtilFuncs.EventHandler(Of JEGAMOOptimizer, ModifyValueCanceledEventArgs(Of UInt32))


	''' <summary>
	''' This property determines the percentage of designs from a generation which
	''' will be maintained in the each successive generation while operating in a multi-
	''' objective environment.
	''' </summary>
	''' <value>
	''' A fraction between 0 and 1.  This represents the percentage of designs.  So, a
	''' value of 1.0 would indicate that the entire generation is to be maintained
	''' while a value of 0.0 would indicate that the entire generation should be thrown
	''' out (an obviously worthless situation but an explainable one.)  <b>If</b> this
	''' pertains to a single objective problem, then this value is ignored.
	''' <para/>
	''' The backing value for this property is 90% (0.9).
	''' </value>
	''' <returns>
	''' The value of the ShrinkagePercentage.
	''' </returns>
	<EventAffiliatedValue>
	Public Property ShrinkagePercentage As Double
		Get
			' Extract the value we seek, then return it.
			Return _shrinkPct
		End Get
		Set(ByVal value As Double)
			' The Double comparison is exact, so a value differing from the current one only
			' in its last bit still counts as a change.
			If (value = _shrinkPct) Then
				Return
			End If

			Dim uPack = New UndoPack(
				"Change of shrinkage percentage for " & GetTypeAndIDString() & " from " &
				_shrinkPct & " to " & value
			)

			' Now create and execute the op and return the undo pack
			Me.ShrinkagePercentage(uPack) = value
		End Set
	End Property

	''' <summary>
	''' This property determines the percentage of designs from a generation which
	''' will be maintained in the each successive generation while operating in a multi-
	''' objective environment.
	''' </summary>
	''' <param name="undos"></param>
	''' Set the property with the supplied value and report that this was done in the
	''' given iundo pack.
	''' <param name="value">
	''' A fraction between 0 and 1.  This represents the percentage of designs.  So, a
	''' value of 1.0 would indicate that the entire generation is to be maintained
	''' while a value of 0.0 would indicate that the entire generation should be thrown
	''' out (an obviously worthless situation but an explainable one.)  <b>If</b> this
	''' pertains to a single objective problem, then this value is ignored.
	''' <para/>
	''' The backing value for this property is 90% (0.9).
	''' </param>
	Public WriteOnly Property ShrinkagePercentage(ByVal undos As IUndoPack) As Double
		Set(ByVal value As Double)
			' This is the same exact-value guard for callers supplying their own pack.
			If (value = _shrinkPct) Then
				Return
			End If

			' Perform the undoable update to the property.
			UndoManager.ExecuteUndoablePropertyChange(Of JEGAMOOptimizer, Double)(
			 Me, "ShrinkagePercentage", _shrinkPct, value, ChangingShrinkagePercentageEvent,
			 AfterChangingShrinkagePercentageEvent, ChangedShrinkagePercentageEvent,
			 ChangeShrinkagePercentageCanceledEvent,
			 Sub(s As String) RaisePropertyChanged(s), SHRINK_PCT_PROP,
			 "Shrinkage percentage change", "", undos)
		End Set
	End Property

	''' <summary>
	''' This event is raised just before the value of <see cref="ShrinkagePercentage"/> 
	''' is to be changed so that the new value can be validated.
	''' </summary>
	''' <remarks>
	''' When this event is raised, ALL subscribers to it will be given a chance to
	''' handle it.  Once ALL subscribers have been given a chance to handle this, the
	''' <see cref="ShrinkagePercentage"/> property will be set according to the current status
	''' of the <see cref="SystemOfSystems.ErrorManager"/>.  If the manager is not set
	''' to throw an exception on getting an error, then even if an error is logged with
	''' this event, the value will be validated after all event handlers have been
	''' called.  Therefore, your event handler should cancel the value change for you
	''' by calling the <see cref="ReasonedCancelEventArgs.CancelIfErrors"/>
	''' function on the args parameter passed into the handler for this event.
	''' </remarks>
	Public Event ChangingShrinkagePercentage As Common.Events.UtilFuncs.EventHandler(Of JEGAMOOptimizer, ModifyingValueEventArgs(Of Double))

	''' <summary>
	''' This event is raised after <see cref="ChangingShrinkagePercentage"/> has been 
	''' raised and all subscribers have been given a chance to validate the new value 
	''' to be placed in the <see cref="ShrinkagePercentage"/> property.  This is only 
	''' raised if the new value was deemed valid and the new value HAS been set.
	''' </summary>
	Public Event AfterChangingShrinkagePercentage As Common.Events.UtilFuncs.EventHandler(Of JEGAMOOptimizer, ModifyingValueEventArgs(Of Double))

	''' <summary>
	''' This event is raised after <see cref="AfterChangingShrinkagePercentage"/> has 
	''' been raised AND after the <see cref="ShrinkagePercentage"/> property
	''' has been placed in the <see cref="IUndoable.UndoManager"/> and is therefore
	''' undoable making the change complete.
	''' </summary>
	''' <remarks>
	''' By the time this event is raised, the <see cref="ShrinkagePercentage"/> will
	''' have a new value.
	''' </remarks>
	Public Event ChangedShrinkagePercentage As Common.Events.UtilFuncs.EventHandler(Of JEGAMOOptimizer, ModifiedValueWithUndoEventArgs(Of Double))

	''' <summary>
	''' This event is raised if <see cref="ChangingShrinkagePercentage"/> determines 
	''' that the ShrinkagePercentage should not be set.  This means that the 
	''' <see cref="ChangingShrinkagePercentage"/> event was raised, but no new value 
	''' was given to the <see cref="ShrinkagePercentage"/> property.
	''' </summary>
	Public Event ChangeShrinkagePercentageCanceled As Common.Events.UtilFuncs.EventHandler(Of JEGAMOOptimizer, ModifyValueCanceledEventArgs(Of Double))
#End Region 'Niching Properties

#End Region 'Implementer Properties / Methods / Events

#Region "Methods"

#Region "Convergers"
	''' <summary>
	''' This function is a virtual function which allows implementers to check for
	''' the validity and usability of this optimizer's NicherName property and to report
	''' this by logging entries into the supplied <see cref="Log"/> and returning it.
	''' If no log is supplied, then a new one is created.
	''' </summary>
	''' <param name="errLog">
	''' The <see cref="Log"/> into which problems should be reported.  This can be
	''' Null in which case a new <see cref="Log"/> is created and returned.
	''' </param>
	''' <returns>
	''' The <see cref="Log"/> into which problems were reported.
	''' </returns>
	Public Overridable Function CheckNicherName(
	 Optional errLog As Log = Nothing) As Log
		' Ref the other overloaded function.
		Return TestNicherName(NicherName, errLog)
	End Function

	''' <summary>
	''' This function is a virtual function which allows implementers to check for
	''' the validity and usability of this optimizer's NicherName property and to report
	''' this by logging entries into the supplied <see cref="Log"/> and returning it.
	''' If no log is supplied, then a new one is created.
	''' </summary>
	''' <param name="potential">
	''' The value for which validity should be checked.  This is not limited to what
	''' is presently set.  This allows checks before setting new values.
	''' </param>
	''' <param name="errLog">
	''' The <see cref="Log"/> into which problems should be reported.  This can be
	''' Null in which case a new <see cref="Log"/> is created and returned.
	''' </param>
	''' <returns>
	''' The <see cref="Log"/> into which problems were reported.
	''' </returns>
	Public Overridable Function TestNicherName(potential As String,
																							Optional errLog As Log = Nothing) As Log

		' Ensure we have a log
		ValidateLog(errLog)

		' The lookup is an exact, case-sensitive match on display names. Both "orthogonal
		' distance" and the SOLLENIX identifier "distance" are logged as unrecognized. A Nothing
		' name makes ContainsKey throw ArgumentNullException instead of logging an entry.
		If (Not NICHE_METH_MAPPINGS.ContainsKey(potential)) Then
			errLog.AddEntry(LogCategories.Error, """" & potential &
			 """ is an unrecognized nicher name for the chosen SOLLENIX optimizer.")
		End If

		Return errLog
	End Function


	''' <summary>
	''' This function is a virtual function which allows implementers to check for
	''' the validity and usability of this optimizer's NichingPercentage property and to report
	''' this by logging entries into the supplied <see cref="Log"/> and returning it.
	''' If no log is supplied, then a new one is created.
	''' </summary>
	''' <param name="errLog">
	''' The <see cref="Log"/> into which problems should be reported.  This can be
	''' Null in which case a new <see cref="Log"/> is created and returned.
	''' </param>
	''' <returns>
	''' The <see cref="Log"/> into which problems were reported.
	''' </returns>
	Public Overridable Function CheckNichingPercentage(
	 Optional errLog As Log = Nothing) As Log
		' Ref the other overloaded function.
		Return TestNichingPercentage(NichingPercentage, errLog)
	End Function

	''' <summary>
	''' This function is a virtual function which allows implementers to check for
	''' the validity and usability of this optimizer's NichingPercentage property and to report
	''' this by logging entries into the supplied <see cref="Log"/> and returning it.
	''' If no log is supplied, then a new one is created.
	''' </summary>
	''' <param name="potential">
	''' The value for which validity should be checked.  This is not limited to what
	''' is presently set.  This allows checks before setting new values.
	''' </param>
	''' <param name="errLog">
	''' The <see cref="Log"/> into which problems should be reported.  This can be
	''' Null in which case a new <see cref="Log"/> is created and returned.
	''' </param>
	''' <returns>
	''' The <see cref="Log"/> into which problems were reported.
	''' </returns>
	Public Overridable Function TestNichingPercentage(potential As Double,
																							Optional errLog As Log = Nothing) As Log

		' Ensure we have a log
		ValidateLog(errLog)

		' Both ends of the range are allowed, so 0 and 1 pass. Because of the ElseIf, at most
		' one entry is logged per call.
		If (potential < 0) Then
			errLog.AddEntry(LogCategories.Error,
			 "The SOLLENIX niching percentage must be greater than or equal to 0.")
		ElseIf (potential > 1) Then
			errLog.AddEntry(LogCategories.Error,
			 "The SOLLENIX niching percentage must be less than or equal to 1.")
		End If

		Return errLog
	End Function

	''' <summary>
	''' This function is a virtual function which allows implementers to check for
	''' the validity and usability of this optimizer's CacheNichedDesigns property and to report
	''' this by logging entries into the supplied <see cref="Log"/> and returning it.
	''' If no log is supplied, then a new one is created.
	''' </summary>
	''' <param name="errLog">
	''' The <see cref="Log"/> into which problems should be reported.  This can be
	''' Null in which case a new <see cref="Log"/> is created and returned.
	''' </param>
	''' <returns>
	''' The <see cref="Log"/> into which problems were reported.
	''' </returns>
	Public Overridable Function CheckCacheNichedDesigns(
	 Optional errLog As Log = Nothing) As Log
		' Ref the other overloaded function.
		Return TestCacheNichedDesigns(CacheNichedDesigns, errLog)
	End Function

	''' <summary>
	''' This function is a virtual function which allows implementers to check for
	''' the validity and usability of this optimizer's CacheNichedDesigns property and to report
	''' this by logging entries into the supplied <see cref="Log"/> and returning it.
	''' If no log is supplied, then a new one is created.
	''' </summary>
	''' <param name="potential">
	''' The value for which validity should be checked.  This is not limited to what
	''' is presently set.  This allows checks before setting new values.
	''' </param>
	''' <param name="errLog">
	''' The <see cref="Log"/> into which problems should be reported.  This can be
	''' Null in which case a new <see cref="Log"/> is created and returned.
	''' </param>
	''' <returns>
	''' The <see cref="Log"/> into which problems were reported.
	''' </returns>
	Public Overridable Function TestCacheNichedDesigns(potential As Boolean,
																							Optional errLog As Log = Nothing) As Log

		' Ensure we have a log
		ValidateLog(errLog)


		Return errLog
	End Function


	''' <summary>
	''' This function is a virtual function which allows implementers to check for
	''' the validity and usability of this optimizer's MaxNicheCacheSize property and to report
	''' this by logging entries into the supplied <see cref="Log"/> and returning it.
	''' If no log is supplied, then a new one is created.
	''' </summary>
	''' <param name="errLog">
	''' The <see cref="Log"/> into which problems should be reported.  This can be
	''' Null in which case a new <see cref="Log"/> is created and returned.
	''' </param>
	''' <returns>
	''' The <see cref="Log"/> into which problems were reported.
	''' </returns>
	Public Overridable Function CheckMaxNicheCacheSize(
	 Optional errLog As Log = Nothing) As Log
		' Ref the other overloaded function.
		Return TestMaxNicheCacheSize(MaxNicheCacheSize, errLog)
	End Function

	''' <summary>
	''' This function is a virtual function which allows implementers to check for
	''' the validity and usability of this optimizer's MaxNicheCacheSize property and to report
	''' this by logging entries into the supplied <see cref="Log"/> and returning it.
	''' If no log is supplied, then a new one is created.
	''' </summary>
	''' <param name="potential">
	''' The value for which validity should be checked.  This is not limited to what
	''' is presently set.  This allows checks before setting new values.
	''' </param>
	''' <param name="errLog">
	''' The <see cref="Log"/> into which problems should be reported.  This can be
	''' Null in which case a new <see cref="Log"/> is created and returned.
	''' </param>
	''' <returns>
	''' The <see cref="Log"/> into which problems were reported.
	''' </returns>
	Public Overridable Function TestMaxNicheCacheSize(potential As UInt32,
																							Optional errLog As Log = Nothing) As Log

		' Ensure we have a log
		ValidateLog(errLog)

		Return errLog
	End Function


	''' <summary>
	''' This function is a virtual function which allows implementers to check for
	''' the validity and usability of this optimizer's DominationCutoff property and to report
	''' this by logging entries into the supplied <see cref="Log"/> and returning it.
	''' If no log is supplied, then a new one is created.
	''' </summary>
	''' <param name="errLog">
	''' The <see cref="Log"/> into which problems should be reported.  This can be
	''' Null in which case a new <see cref="Log"/> is created and returned.
	''' </param>
	''' <returns>
	''' The <see cref="Log"/> into which problems were reported.
	''' </returns>
	Public Overridable Function CheckDominationCutoff(
	 Optional errLog As Log = Nothing) As Log
		' Ref the other overloaded function.
		Return TestDominationCutoff(DominationCutoff, errLog)
	End Function

	''' <summary>
	''' This function is a virtual function which allows implementers to check for
	''' the validity and usability of this optimizer's DominationCutoff property and to report
	''' this by logging entries into the supplied <see cref="Log"/> and returning it.
	''' If no log is supplied, then a new one is created.
	''' </summary>
	''' <param name="potential">
	''' The value for which validity should be checked.  This is not limited to what
	''' is presently set.  This allows checks before setting new values.
	''' </param>
	''' <param name="errLog">
	''' The <see cref="Log"/> into which problems should be reported.  This can be
	''' Null in which case a new <see cref="Log"/> is created and returned.
	''' </param>
	''' <returns>
	''' The <see cref="Log"/> into which problems were reported.
	''' </returns>
	Public Overridable Function TestDominationCutoff(potential As UInt32,
																							Optional errLog As Log = Nothing) As Log

		' Ensure we have a log
		ValidateLog(errLog)


		Return errLog
	End Function


	''' <summary>
	''' This function is a virtual function which allows implementers to check for
	''' the validity and usability of this optimizer's ShrinkagePercentage property and to report
	''' this by logging entries into the supplied <see cref="Log"/> and returning it.
	''' If no log is supplied, then a new one is created.
	''' </summary>
	''' <param name="errLog">
	''' The <see cref="Log"/> into which problems should be reported.  This can be
	''' Null in which case a new <see cref="Log"/> is created and returned.
	''' </param>
	''' <returns>
	''' The <see cref="Log"/> into which problems were reported.
	''' </returns>
	Public Overridable Function CheckShrinkagePercentage(
	 Optional errLog As Log = Nothing) As Log
		' Ref the other overloaded function.
		Return TestShrinkagePercentage(ShrinkagePercentage, errLog)
	End Function

	''' <summary>
	''' This function is a virtual function which allows implementers to check for
	''' the validity and usability of this optimizer's ShrinkagePercentage property and to report
	''' this by logging entries into the supplied <see cref="Log"/> and returning it.
	''' If no log is supplied, then a new one is created.
	''' </summary>
	''' <param name="potential">
	''' The value for which validity should be checked.  This is not limited to what
	''' is presently set.  This allows checks before setting new values.
	''' </param>
	''' <param name="errLog">
	''' The <see cref="Log"/> into which problems should be reported.  This can be
	''' Null in which case a new <see cref="Log"/> is created and returned.
	''' </param>
	''' <returns>
	''' The <see cref="Log"/> into which problems were reported.
	''' </returns>
	Public Overridable Function TestShrinkagePercentage(potential As Double,
																							Optional errLog As Log = Nothing) As Log
		' Ensure we have a log
		ValidateLog(errLog)

		' check for bad value and log an error if found.
		If potential < 0 OrElse potential > 1 Then _
			errLog.AddEntry(LogCategories.Error, "The shrinkage percentage for a " &
			   "multi-objective solver must be greater than or equal to 0 and " &
			   "less than or equal to 1")

		' The bounds are inclusive here too: 0 and 1 are accepted and one combined message
		' covers both sides.
		Return errLog
	End Function


	''' <summary>
	''' This function is a virtual function which allows implementers to check for
	''' the validity and usability of this optimizer's MaxNicheDesigns property and to report
	''' this by logging entries into the supplied <see cref="Log"/> and returning it.
	''' If no log is supplied, then a new one is created.
	''' </summary>
	''' <param name="errLog">
	''' The <see cref="Log"/> into which problems should be reported.  This can be
	''' Null in which case a new <see cref="Log"/> is created and returned.
	''' </param>
	''' <returns>
	''' The <see cref="Log"/> into which problems were reported.
	''' </returns>
	Public Overridable Function CheckMaxNicheDesigns(
	 Optional errLog As Log = Nothing) As Log
		' Ref the other overloaded function.
		Return TestMaxNicheDesigns(MaxNicheDesigns, errLog)
	End Function

	''' <summary>
	''' This function is a virtual function which allows implementers to check for
	''' the validity and usability of this optimizer's MaxNicheDesigns property and to report
	''' this by logging entries into the supplied <see cref="Log"/> and returning it.
	''' If no log is supplied, then a new one is created.
	''' </summary>
	''' <param name="potential">
	''' The value for which validity should be checked.  This is not limited to what
	''' is presently set.  This allows checks before setting new values.
	''' </param>
	''' <param name="errLog">
	''' The <see cref="Log"/> into which problems should be reported.  This can be
	''' Null in which case a new <see cref="Log"/> is created and returned.
	''' </param>
	''' <returns>
	''' The <see cref="Log"/> into which problems were reported.
	''' </returns>
	Public Overridable Function TestMaxNicheDesigns(potential As UInt32,
																						 Optional errLog As Log = Nothing) As Log

		' Ensure we have a log
		ValidateLog(errLog)

		' Ensure that the niche size is at least larger than the order of MOO.
		If (potential < 2) Then
			' A UInt32 cannot be negative, so only 0 and 1 fail this check and 2 passes.
			errLog.AddEntry(LogCategories.Error,
				"The SOLLENIX maximum niche designs size must be at least 2 and " &
				"should be considerably larger.")
		End If

		Return errLog
	End Function


	''' <summary>
	''' The base checks run first and share their log with the count checks below.
	''' </summary>
	Public Overrides Function CheckHasResponseFunctionGroups(
	 Optional errLog As Log = Nothing) As Log
		' Call base.
		errLog = MyBase.CheckHasResponseFunctionGroups(errLog)

		' With the default limits, 1 group logs "at least 2 ... has 1" and 11 groups logs the
		' "no more than 10" error. Counts from 2 through 10 add nothing. The limits come from
		' MinRespFuncGroups and MaxRespFuncGroups, which derived classes can change.
		If (ResponseFunctionGroups.Count < MinRespFuncGroups) Then _
			errLog.AddEntry(LogCategories.Error,
				"Multi-objective solvers must have at least " & MinRespFuncGroups &
				" response function groups defined.  " &
				Me.GetTypeAndIDString() & " has " & ResponseFunctionGroups.Count & ".")

		If (ResponseFunctionGroups.Count > MaxRespFuncGroups) Then _
			errLog.AddEntry(LogCategories.Error,
				Common.Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString()) &
				" requires that there be no more than " & MaxRespFuncGroups &
				" response function groups.  There are " &
				ResponseFunctionGroups.Count & " defined.  Please remove extra " &
				"response function groups.")

		Return errLog
	End Function

	''' <summary>
	''' Every check writes into the same log, and all of them run even after earlier errors, so
	''' one call reports every problem found.
	''' </summary>
	Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log

		' Call base
		errLog = MyBase.VerifyUsability(errLog)

		' Verifies that the nicher name is set correctly.
		CheckNicherName(errLog)

		' Verifies that niching percentage is set correctly.
		CheckNichingPercentage(errLog)

		' Verifies that cache design flag is set correctly.
		CheckCacheNichedDesigns(errLog)

		' Verifies that max niche designs is set correctly.
		CheckMaxNicheDesigns(errLog)

		' Verifies that shrink percentage is set correctly.
		CheckShrinkagePercentage(errLog)

		' Verifies that max niche cache size is set correctly.
		CheckMaxNicheCacheSize(errLog)

		Return errLog
	End Function

#End Region 'Convergers

	''' <summary>
	''' Overrides equals...
	''' </summary>
	''' <param name="obj"></param>
	''' <returns></returns>
	Public Overrides Function Equals(obj As Object) As Boolean
		If obj Is Me Then
			Return True
		End If
		' TryCast yields Nothing for any other type and for Nothing itself, and both of those
		' compare unequal below.
		Dim tAsMO As JEGAMOOptimizer = TryCast(obj, JEGAMOOptimizer)

		' This delegates to the = operator so that Equals and = always agree.
		Return (tAsMO IsNot Nothing) AndAlso (Me = tAsMO)
	End Function

	''' <summary>
	''' Overloads equality.
	''' </summary>
	''' <param name="o1"></param>
	''' <param name="o2"></param>
	''' <returns></returns>
	Public Shared Operator =(o1 As JEGAMOOptimizer, o2 As JEGAMOOptimizer) As Boolean

		' Reference equality also covers two Nothing arguments. If only one argument is
		' Nothing, the field reads below throw NullReferenceException. Equals avoids this by
		' passing Me and a non-Nothing cast.
		If (o1 Is o2) Then
			Return True
		End If

		' Doubles are compared exactly, so 0.9 and a computed 0.8999999999999999 count as
		' different. VB string comparison treats a Nothing nicher name and an empty one as
		' equal.
		If ((o1._nichePct <> o2._nichePct) OrElse
			 (o1._nicherName <> o2._nicherName) OrElse
			 (o1._domCutoff <> o2._domCutoff) OrElse
			 (o1._maxNicheDes <> o2._maxNicheDes) OrElse
			 (o1._cacheNiched <> o2._cacheNiched) OrElse
			 (o1._shrinkPct <> o2._shrinkPct)) Then
			Return False
		End If

		If (o1._maxNicheCacheSize <> o2._maxNicheCacheSize) Then
			Return False
		End If

		' Then, the base call
		Return DirectCast(o1, SOLLENIXInterface) = DirectCast(o2, SOLLENIXInterface)
	End Operator

	''' <summary>
	''' Overloads inequality.
	''' </summary>
	''' <param name="o1"></param>
	''' <param name="o2"></param>
	''' <returns></returns>
	Public Shared Operator <>(o1 As JEGAMOOptimizer, o2 As JEGAMOOptimizer) As Boolean
		' Defined through = so the two operators can never disagree. VB requires = and <> to
		' be declared as a pair.
		Return Not (o1 = o2)
	End Operator

	''' <summary>
	''' Serializes this object to the supplied <paramref name="into"/>
	''' <see cref="Archive"/> (with a node with tag equal to <paramref name="typeTag"/>
	''' and version = the version of this type in the app domain).
	''' </summary>
	''' <param name="typeTag">
	''' If this object is being serialized as part of another object's serialization,
	''' then this indicates the reference by which this object is being serialized by
	''' its parent.  If this is being called at the top level, then a value of
	''' <c>Nothing</c> or <c>Nothing</c> should be supplied (either way).
	''' </param>
	''' <param name="into">
	''' The <see cref="Archive"/> into which this object is to be serialized.
	''' </param>
	''' <param name="forAppVersion">
	''' The <see cref="System.Version"/> number of the application
	''' for which this archive is being serialized.  This may be used to tailor the
	''' serialized output to be compatible with earlier version archive consumers.
	''' </param>
	''' <param name="errLog">
	''' The <see cref="Log"/> to which to log errors.  If this is
	''' <c>Nothing</c>, then a new <see cref="Log"/> is
	''' created and returned to the caller.  The errors will be categorized as
	''' <see cref="Common.Logging.LogCategories.Error"/>.
	''' </param>
	''' <returns>
	''' The <paramref name="errLog"/> to which any errors were reported or a new
	''' one (if the supplied one is <c>Nothing</c>) containing any errors that
	''' occurred.
	''' </returns>
	Public Overrides Function Serialize(ByVal typeTag As Object,
																		 ByVal into As IOutputArchiveNode,
																		 ByVal forAppVersion As Version,
																		 Optional ByVal errLog As Log = Nothing) As Log

		' NOTE: We will only use the indicated type tag if one was provided.

		' Call the base function.
		errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

		' Add our own data...
		' Add a node for the niching method
		into.AddString("Nicher", _nicherName)

		' Add a node for the niching percentage
		into.AddDouble("NichePct", _nichePct)

		' Add a node for the caching flag
		into.AddBoolean("CacheNiched", _cacheNiched)

		' Add a node for the domination cutoff
		into.AddUInt32("DominationCutoff", _domCutoff)

		' Add a node for the maximum designs to keep in a niche
		into.AddUInt32("MaxNicheDesigns", _maxNicheDes)

		' Add a node for the shrinkage percentage
		into.AddDouble("ShrinkagePercentage", _shrinkPct)

		' Add a node for the MaxNicheCacheSize
		into.AddUInt32("MaxNicheCacheSize", _maxNicheCacheSize)

		' Return the log
		Return errLog
	End Function

	''' <summary>
	''' Deserializes this object within the scope of the supplied
	''' <paramref name="from"/> <paramref name="from"/>.  This presumes
	''' that the <see cref="CurrentArchive.CurrentNode"/> is positioned
	''' at the node which represents this object (if the archive
	''' <see cref="HasTypeTags">has type tags</see>, then this is
	''' independent of the tag).
	''' </summary>
	''' <param name="typeTag">
	''' If this object is being deserialized as part of another object's
	''' deserialization, then this indicates the reference by which
	''' this object is being deserialized by its parent.  If this is
	''' being called at the top level, then a value of
	''' <c>Nothing</c> or <c>Nothing</c> should be supplied
	''' (either way).
	''' </param>
	''' <param name="from">
	''' The <see cref="Archive"/> from which this object is to be
	''' deserialized.
	''' </param>
	''' <param name="forAppVersion">
	''' The <see cref="System.Version"/> number of the application
	''' for which this archive is being submitted.  This may be used to tailor the
	''' serialized input to be compatible with earlier version archive providers so
	''' long as they do not have to have been written by this application version.
	''' </param>
	''' <param name="errLog">
	''' The <see cref="Log"/> to which to log errors.  If this is
	''' <c>Nothing</c>, then a new <see cref="Log"/> is
	''' created and returned to the caller.  The errors will be categorized as
	''' <see cref="Common.Logging.LogCategories.Error"/>.
	''' </param>
	''' <returns>
	''' The <paramref name="errLog">Log of errors</paramref> which will record any and
	''' all errors that occur or a new one if none was supplied but any were encountered.
	''' If this is Nothing, then no errors occCurred.
	''' </returns>
	Public Overrides Function Deserialize(ByVal typeTag As Object,
																				ByVal from As IInputArchiveNode,
																				ByVal forAppVersion As Version,
																				Optional ByVal errLog As Log = Nothing) As Log

		' NOTE: We will only try to get our type tag from the archive if
		' no type tag was supplied (it could have been supplied as ""
		' indicating that we should not look for one in the archive).

		' Call the base function.
		errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

		' Read in our own data...
		' Read the niching method
		_nicherName = ExtractString(from, "Nicher", StringID)

		' Read the niching percentage
		_nichePct = ExtractDouble(from, "NichePct", StringID)

		' Read the caching flag
		_cacheNiched = ExtractBoolean(from, "CacheNiched", StringID)

		' Read the domination cutoff
		_domCutoff = ExtractUInt32(from,
															 "DominationCutoff",
															 5,
															 errLog,
															 StringID)

		' Read the maximum designs to keep in a niche
		_maxNicheDes = ExtractUInt32(from,
																 "MaxNicheDesigns",
																 1000,
																 errLog,
																 StringID)

		' Read the shrinkage percentage
		_shrinkPct = ExtractDouble(from,
															 "ShrinkagePercentage",
															 0.9,
															 errLog,
															 StringID)

		' Read the MaxNicheCacheSize
		_maxNicheCacheSize = ExtractUInt32(from,
																			 "MaxNicheCacheSize",
																			 UInt32.MaxValue,
																			 errLog,
																			 StringID)

		' return the error log.
		Return errLog
	End Function

#End Region 'Methods

#End Region 'GUI/API

#Region "Private Class Implementation"

#Region "Shared Members"

#Region "Constructors"

	''' <summary>
	''' This is the static constructor and it is used to ensure that everything which
	''' is composed at design time exists in our dictionaries.  There are some things
	''' which can't be composed at design time because their compositions depend on
	''' Settings.  Obviously, those cannot be composed here.
	''' </summary>
	Shared Sub New()
		' Add the one, required, external MOO conver name to its name value pair.
		CONV_METH_MAPPINGS.Add("Pareto Metric Tracking", "metric_tracker")

		' Add the Niching algorithms supported.
		NICHE_METH_MAPPINGS.Add("Orthogonal Distance", "distance")
		' Keys are the names shown to users and stored by NicherName; values are the SOLLENIX
		' identifiers. SortedList.Add throws ArgumentException on a duplicate key. An
		' exception in a shared constructor leaves the type unusable with
		' TypeInitializationException, so each display name must be unique. The field default
		' "Orthogonal Distance" must stay one of these keys.
		NICHE_METH_MAPPINGS.Add("Radial Distance", "radial")
		NICHE_METH_MAPPINGS.Add("Maximum Designs", "max_designs")
		NICHE_METH_MAPPINGS.Add("No Niching", "null_niching")
		NICHE_METH_MAPPINGS.Add("Space Filling", "space_filling")
		NICHE_METH_MAPPINGS.Add("Random", "random")

	End Sub

#End Region 'Constructors

#End Region 'Shared Members

#Region "Implementer Constructors/Initailizers/Finalizers"

	''' <summary>
	''' This is the default constructor performs general "constructing" duties like
	''' adding to TheHub object dictionaries, setting host etc. in order to finalize
	''' the object's construction..
	''' </summary>
	Protected Sub New(name As String,
	                  forSOS As SystemOfSystems)

		' The shared constructor has already run before any instance is built. "Pareto Metric
		' Tracking" is therefore in CONV_METH_MAPPINGS when ConvergerName is set below.
		MyBase.New(name, forSOS)

		' Then, set our converger names assuming it is valid.
		ConvergerName = "Pareto Metric Tracking"
		' LoadAlgorithmConfiguration also fixes the algorithm type to moga, whatever is set
		' here.
		AlgorithmName = "MOGA"
	End Sub

#End Region 'Implementer Constructors/Initailizers/Finalizers

#Region "Implementer Properties/Methods/Events"

	''' <summary>
	''' Implementation here is to execute the SOS's local search function to get a
	''' new configuration from the "best" solution found and then inject that
	''' configuration into the initial population.
	''' </summary>
	''' <param name="fromSol">
	''' The solution configuration from which the local search should be performed.
	''' </param>
	''' <param name="injections">
	''' The list of injection designs into which any local searches should be placed.
	''' </param>
	''' <param name="spaceMap">
	''' The <see cref="DesignSpaceMap"/> to be used to translate designs to config.
	''' </param>
	''' <param name="seedDes">
	''' The seed design for uipping new designs.
	''' </param>
	''' <param name="hardConCt">
	''' The number of hard constraints for the 
	''' <see cref="ConstrainedSystemOfSystems"/> that is being solved.
	''' </param>
	Protected Overrides Sub PerformLocalSearch(
	 fromSol As SOSUpgradeConfiguration,
	 seedDes As Managed.MDesign,
	 spaceMap As DesignSpaceMap,
	 injections As System.Collections.Generic.List(Of Managed.MDesign),
	 hardConCt As Int32)
		' Test whether to do a local search.
		Dim locSrchProb As Double = LocalSearchProbability

		' First, if the probability is <= 0 then don't even bother...
		If (locSrchProb <= 0) Then _
			Return

		' Local searches are skipped until the optimizer reaches LocalSearchStartIteration.
		' With a start of 3, every step below 3 returns at the next check.
		Dim [step] As Int32 = CurrentStep

		If ([step] < LocalSearchStartIteration) Then _
			Return

		Dim val As Double = 0

		' System.Random is not thread-safe, and concurrent calls to NextDouble can corrupt its
		' state. Every draw is therefore taken under a lock on the generator itself. The lock
		' needs a non-Nothing object, which Setup creates before a run.
		SyncLock (_locSrchRNG)
			val = _locSrchRNG.NextDouble()
		End SyncLock

		' NextDouble returns a value in [0, 1), so a draw above the probability skips the
		' search. With a probability of 0.25, draws of 0.25 or less go on to search, about a
		' quarter of the calls. A probability of 1 or more never skips here.
		If (val > LocalSearchProbability) Then _
			Return

		' The upgrade list describes fromSol in terms of the current design space. It is both
		' the starting point of the enumeration and the baseline the result is compared
		' against.
		Dim curSpace = GetDesignSpace()
		' A model solver's configuration holds its own model alone, so its list is the seed
		' design's own variables (which fromSol was built from).
		Dim upgList As IList(Of Double) = If(TypeOf Me Is IModelSolver, New List(Of Double)(BuildIndexList(seedDes)),
			SOSConfigurationFormulator.GetUpgradeList(fromSol, curSpace, Nothing))

		' Do an lexicographic ordering and check if it differs from the old.

		Dim opRes = PerformLexicographicEnumeration(upgList,
		                                            fromSol,
		                                            spaceMap,
		                                            ResponseSetExtractor,
		                                            Nothing)

		' When the enumeration returns the same upgrade list it started from, the search found
		' nothing new. Injecting it would only add another copy of fromSol to the population.
		If (ItemListEquality(upgList, opRes.First)) Then _
			Return

		' The injected design starts from seedDes. Its variables, tag, objectives and
		' constraint values are all filled in below before it is added.
		Dim des = Managed.MDesign.Create(seedDes)
		Dim i As UInt64 = 0

		' Set the variables to the values in opRes.
		For Each configValue In opRes.First
			' Variables are set by position from 0 in the order of opRes.First, so that list
			' must follow the design's variable order.
			des.SetVariable(i, configValue)
			i += 1UL
		Next configValue

		' Set the tag to be our response set (early).
		des.SetTag(opRes.Second)
		' The collection is read once so that the loop bound and the indexed reads below use
		' the same instance.
		Dim rfGrps = ResponseFunctionGroups

		' Now enumerate again assigning objectives.
		For ii As Int32 = 0 To rfGrps.Count - 1
			' Objective ii is the response of the group at index ii, read from opRes.Second by
			' that group's type-and-ID string. Objective order therefore follows the order of
			' ResponseFunctionGroups.
			des.SetObjective(ii, opRes.Second(rfGrps(ii).GetTypeAndIDString()))
		Next ii

		' Constraint values are taken from the same response set as the objectives, with
		' hardConCt giving the number of hard constraints.
		SOLLENIXInterface.RecordConValues(mySOS,
		                              des,
		                              opRes.Second,
		                              hardConCt)
		' The design is only appended to the caller's list; nothing in this method evaluates
		' it further.
		injections.Add(des)
	End Sub

	''' <summary>
	''' Load Algorithm configuration is pretty well nailed down.
	''' </summary>
	''' <param name="config"></param>
	''' <param name="pdb"></param>
	''' <returns></returns>
	Protected Overloads Overrides Function LoadAlgorithmConfiguration(
	 config As Managed.MAlgorithmConfig,
	 pdb As Managed.MParameterDatabase) As Boolean
		' The algorithm type is set before the base loads its share of the configuration.
		config.SetAlgorithmType(Managed.MAlgorithmConfig.AlgType.moga)

		Dim ret As Boolean = MyBase.LoadAlgorithmConfiguration(config, pdb)

		' This pairs domination-count fitness with the below_limit selector. The fitness_limit
		' and shrinkage_percentage parameters added below are the ones this selector reads.
		config.SetFitnessAssessorName("domination_count")
		config.SetSelectorName("below_limit")

		' Load the parameters into the database
		pdb.AddDoubleParam("method.sollenix.shrinkage_percentage",
		                   _shrinkPct)
		' Converting a UInt32 to Double is exact, so the default 5 becomes 5.0.
		pdb.AddDoubleParam("method.sollenix.fitness_limit",
		                   CType(_domCutoff, Double))
		' This is a size-type parameter, 1000 by default.
		pdb.AddSizeTypeParam("method.sollenix.max_designs",
		                     _maxNicheDes)
		' NICHE_METH_MAPPINGS is indexed by the display name, so "Orthogonal Distance" is sent
		' to SOLLENIX as "distance". The SortedList indexer throws KeyNotFoundException for a name
		' that is not a key. That is why every NicherName change passes through TestNicherName
		' first.
		config.SetNichePressureApplicatorName(NICHE_METH_MAPPINGS(_nicherName))

		' The niche vector holds only the niching percentage.
		Const tDvCount As Int32 = 1

		' Set up the double vector parameters.
		Dim raiseVect = _
			New Managed.DoubleVector(tDvCount) From {_nichePct}

		' With the default niching percentage, this vector carries 0.08.
		pdb.AddDoubleVectorParam("method.sollenix.niche_vector",
		                         raiseVect)

		' Now, set up the booleans 
		pdb.AddBooleanParam("method.sollenix.cache_niched_designs",
		                    _cacheNiched)
		' With the default, this passes UInt32.MaxValue, which is 4294967295.
		pdb.AddSizeTypeParam("method.sollenix.max_niche_cache_size",
		                     _maxNicheCacheSize)

		' The post-processor is fixed to SOLLENIX's null post-processor for this optimizer.
		config.SetPostProcessorName("null_postprocessor")

		' The base result is returned unchanged. The parameters above are added whether that
		' result is True or False.
		Return ret
	End Function

	Protected Overrides Function QualityCompare(config1 As SOSUpgradeConfiguration,
	                                            config2 As SOSUpgradeConfiguration) _
	 As Int32

		' The type IDs are built on first use and kept until Setup clears them. A change to
		' ResponseFunctionGroups between Setup calls is not seen by this comparison.
		If (_rfTIDs Is Nothing) Then
			_rfTIDs = UtilFuncs.GetRFGroupTypeIDs(Me.ResponseFunctionGroups)
		End If

		' Configurations are ordered by domination over the cached group type IDs rather than
		' by a single scalar value, since there is more than one objective.
		Return UtilFuncs.DominationCompare(config1,
		                                   config2,
		                                   _rfTIDs)
	End Function

#Region "Requirement Properties"

	''' <summary>
	''' This property determines the minimum number of 
	''' <see cref="ResponseFunctionGroup"/>s that this optimizer can handle.
	''' </summary>
	''' <value>
	''' A value of type Int32 which represents the value that this minimum should be
	''' set to.
	''' This value should be greater than 1.  By default, this is set to 2.
	''' </value>
	''' <returns>
	''' A Int32 indicating the current minimum number of response functions that are
	''' required for this optimizer.
	''' </returns>
	Protected Property MinRespFuncGroups() As Int32
		Get
			' Extract the value we seek, then return it.
			Return _minRFGroups
		End Get
		Set(ByVal value As Int32)
			' check for no change
			If (value = _minRFGroups) Then
				' These limits are plain fields with no validation, undo or events, and they
				' are read by CheckHasResponseFunctionGroups. If the minimum is set above the
				' maximum, every group count fails one of the two checks there.
				Return
			End If
			_minRFGroups = value
		End Set
	End Property

	''' <summary>
	''' This property determines the maximum number of 
	''' <see cref="ResponseFunctionGroup"/>s that this optimizer can handle.
	''' </summary>
	''' <value>
	''' A value of type Int32 which represents the value that this maximum should be
	''' set to.
	''' This value should be greater than 1.  By default, this is set to 10.
	''' </value>
	''' <returns>
	''' A Int32 indicating the current maximim number of response functions that are
	''' allowed for this optimizer.
	''' </returns>
	Protected Property MaxRespFuncGroups() As Int32
		Get
			' Extract the value we seek, then return it.
			Return _maxRFGroups
		End Get
		Set(ByVal value As Int32)
			' check for no change
			If (value = _maxRFGroups) Then
				' The same plain-field rule applies to the maximum: a repeated value returns
				' here, and any other value is stored directly.
				Return
			End If
			_maxRFGroups = value
		End Set
	End Property

#End Region 'Requirement Properties

#End Region 'Implementer Properties/Methods/Events

#End Region 'Private Class Implementation

#Region "Private Data Members"

	''' <summary>
	''' The list of response function group TypeIDs that are capable of being 
	''' optimized for which the seeking is towards maxima (or if they are deemed
	''' irrelevant in their direction)...  Sorted in ascending order.
	''' </summary>
	Private _rfTIDs As IList(Of String) = Nothing

	''' <summary>
	''' This RNG is used to test whether to do a local search during PAO.
	''' </summary>
	Private _locSrchRNG As Random

#End Region

End Class

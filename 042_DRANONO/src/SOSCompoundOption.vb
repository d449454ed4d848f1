Imports System.Text
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Time
Imports Common.Util
Imports TMO.TechnologySuboption

''' <summary>
'''   Represents a compound option that resides within a <see cref="SystemOfSystems" /> and can reference options 
'''   therein.
''' </summary>
<TypeNameAttribute("SOS compound option")>
Public Class SOSCompoundOption : Inherits CompoundOption : Implements ISOSEntity

#Region "Fields and properties"

   ''' <inheritdoc cref="ISOSEntity.SystemOfSystems" />
   <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected WithEvents mySOS As SystemOfSystems

   ''' <summary>
   '''   The entities (options and models) that this compound option is listening to.
   ''' </summary>
   Private ReadOnly _listeningTo As New UIDHashSet(Of IEntity)(50)

   ''' <inheritdoc />
   Public ReadOnly Property SystemOfSystems As SystemOfSystems Implements ISOSEntity.SystemOfSystems
      Get
         ' Nothing after Detach.
         Return mySOS
      End Get
   End Property

   ''' <summary>
   '''   Return the name of this entity.
   ''' </summary>
   Public Overrides ReadOnly Property TypeName As String
      Get
         Return Common.Util.UtilFuncs.GetTypeName(Me, "Name")
      End Get
   End Property

   ''' <summary>
   '''   Get the owner of this term
   ''' </summary>
   ''' <remarks>
   '''   This property will always return the <see cref="mySOS">system-of-systems containing this compound option.</see>
   ''' </remarks>
   Public Overrides ReadOnly Property Owner As IEntity
      Get
         ' The owner is always the containing system of systems, so it becomes Nothing after
         ' Detach.
         Return mySOS
      End Get
   End Property

#End Region 'Properties

   ''' <inheritdoc />
   Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
      ' Keeps the original's system of systems.
      Return New SOSCompoundOption(Me, copyUID)
   End Function

   ''' <inheritdoc cref="ISOSEntity.Clone" />
   Public Overridable Overloads Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) _
      As ISOSEntity Implements ISOSEntity.Clone
      ' The clone belongs to forSOS. Its references are bound to forSOS only when
      ' ResolveAllReferences runs against it.
      Return New SOSCompoundOption(Me, forSOS, copyUID)
   End Function

   ''' <inheritdoc />
   Public Overrides Sub ResolveAllReferences()

      ' Technology options are resolved before compound options, so compound terms can refer to
      ' options that are already resolved.
      Try

         ' Resolve the id references in the model options
         For Each mdl As Model In mySOS.Models
            For Each mopt As ModelTechnologyOption In mdl.LocalTechnologyOptions
               ' A result of 0 from any resolver stops all remaining resolution. The Finally block
               ' still runs.
               If ResolveSuboptionTermReferences(mopt.Suboptions, AddressOf mopt.ResolveID) = 0 Then Return
            Next

            For Each mopt As SharedModelTechnologyOption In mdl.SharedTechnologyOptions
               If ResolveSuboptionTermReferences(mopt.Suboptions, AddressOf mopt.ResolveID) = 0 Then Return
            Next
         Next

         ' Resolve the id references in the SOS options
         For Each sopt As SOSTechnologyOption In mySOS.TechnologyOptions
            If ResolveSuboptionTermReferences(sopt.Suboptions, AddressOf sopt.ResolveID) = 0 Then Return
         Next

         ' Resolve the id references in the model compound options
         For Each mdl As Model In mySOS.Models
            If ResolveCompoundOptionTermReferences(mdl.CompoundOptions, AddressOf mdl.ResolveID) = 0 Then Return
         Next

         ' Resolve the id references in the SOS compound options
         If ResolveCompoundOptionTermReferences(mySOS.CompoundOptions, Function(id) mySOS.ResolveID(id)) = 0 Then Return

      Finally
         ' Listeners are attached even after an early return or an exception, so every term is
         ' always listened to once resolution is attempted.
         AddAllListeners()
      End Try

   End Sub

   ''' <summary>
   '''   When detached, unhook from handled events.
   ''' </summary>
   Public Overrides Sub Detach()
      ' Listeners are removed while mySOS is still set, before the WithEvents field is cleared.
      RemoveAllListeners()

      ' Assigning Nothing to the WithEvents field unhooks mySOS_RemovedModel.
      mySOS = Nothing

      ' The base detach runs last, after this class has released its own references.
      MyBase.Detach()
   End Sub

   ''' <inheritdoc />
   ''' <summary>
   '''   Determines whether this compound option is equivalent to the passed in <see cref="Object" /> including
   '''   <see cref="Equals(IUniquelyIdentified,Boolean)">unique identifiers</see>.
   ''' </summary>
   ''' <param name="obj">
   '''   The object to test against.  If <c>Nothing</c>, then <see cref="Equals(IUniquelyIdentified,Boolean)" /> will
   '''   trivially be <c>false</c>.
   ''' </param>
   ''' <returns>
   '''   <c>True</c> if <paramref name="obj" /> is the same exact reference as this instance or is a 
   '''   <see cref="SOSCompoundOption" /> that is <see cref="UtilFuncs.Equals(IUniquelyIdentified,IUniquelyIdentified,
   '''                                                                         Boolean)">equivalent to it</see> including
   '''   unique identifiers, <c>false</c> if not.
   ''' </returns>
   Public Overrides Function Equals(ByVal obj As Object) As Boolean
      ' optimization
      If obj Is Me Then Return True

      ' The cast on the next line will return Nothing if we are comparing to anything other than
      ' just another CompoundOption.
      Dim other As SOSCompoundOption = TryCast(obj, SOSCompoundOption)

      ' a CompoundOption is never equal to anything that is not a CompoundOption or Nothing
      Return other IsNot Nothing AndAlso Me = other
   End Function

   ''' <summary>
   '''   Determines whether this compound option is equivalent to the passed in <see cref="IEntity" /> using the
   '''   provided <paramref name="idMap" />.
   ''' </summary>
   ''' <param name="other">
   '''   The entity to test against.
   ''' </param>
   ''' <param name="idMap">The ID Map.</param>
   ''' <returns>
   '''   <c>True</c> if the objects are the same exact reference, or if the recursive equality test (using the provided
   '''   ID Map) succeeds, <c>False</c> otherwise.
   ''' </returns>
   Public Overrides Function Equals(other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
      ' optimization
      If other Is Me Then Return True

      ' The cast on the next line will return Nothing if we are comparing to anything other than
      ' just another CompoundOption.
      Dim oSOSCO As SOSCompoundOption = TryCast(other, SOSCompoundOption)

      ' a CompoundOption is never equal to anything that is not a CompoundOption or Nothing
      Return oSOSCO IsNot Nothing AndAlso MyBase.Equals(other, idMap)
   End Function

   ''' <summary>
   '''   Implementation of <see cref="NonGUIDEquals" />.
   ''' </summary>
   ''' <returns>Equivalent to invoking <see cref="Equals" /></returns>
   Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean Implements _
      IUniquelyIdentified.NonGUIDEquals
      ' optimization
      If other Is Me Then Return True

      ' The cast on the next line will return Nothing if we are comparing to anything other than
      ' just another CompoundOption.
      Dim oSOSCO As SOSCompoundOption = TryCast(other, SOSCompoundOption)

      ' a CompoundOption is never equal to anything that is not a CompoundOption or Nothing
      Return oSOSCO IsNot Nothing AndAlso MyBase.NonGUIDEquals(other)
   End Function

   ''' <summary>
   '''   Add all listeners to the filter terms.
   ''' </summary>
   Protected Overridable Sub AddAllListeners()
      ' Registers each term currently in CompoundTerms. Terms added later are handled by
      ' me_AddedDependencyTerm.
      For Each cmpdTerm As CompoundOptionTerm In CompoundTerms
         AddTermListeners(cmpdTerm)
      Next
   End Sub

   ''' <summary>
   '''   Remove all listeners from the filter terms.
   ''' </summary>
   Protected Overridable Sub RemoveAllListeners()
      ' Mirrors AddAllListeners for the terms currently present.
      For Each cmpdTerm As CompoundOptionTerm In CompoundTerms
         RemoveTermListeners(cmpdTerm)
      Next
   End Sub

   ''' <summary>
   '''   Looks at <paramref name="tfp1" /> and <paramref name="tfp2" /> and provides if they are the same, including
   '''   their time frame.
   ''' </summary>
   ''' <param name="tfp1">A timeframe</param>
   ''' <param name="tfp2">A timeframe</param>
   ''' <returns>True if they are the same entity or have the same timeframe</returns>
   Protected Shared Function AreSame(ByVal tfp1 As ITimeframeProvider, ByVal tfp2 As ITimeframeProvider) As Boolean
      ' check timeunits and interval for each time option
      Return tfp1 Is tfp2 OrElse (tfp1.TimeUnits = tfp2.TimeUnits AndAlso tfp1.NumTimeIntervals = tfp2.NumTimeIntervals _
                                  AndAlso tfp1.StartDate = tfp2.StartDate)
   End Function

   ''' <summary>
   '''   Determines if <paramref name="toTest" /> is compatible with <paramref name="baseline" /> in that they have
   '''   compatible timeframes.
   ''' </summary>
   ''' <param name="baseline">The baseline timeframe provider against which <paramref name="toTest" /> tested.</param>
   ''' <param name="toTest">The timeframe provider being tested.</param>
   ''' <returns>true if compatible, false if not.</returns>
   Protected Shared Function AreCompatible(ByVal baseline As ITimeframeProvider,
                                           ByVal toTest As ITimeframeProvider) As Boolean
      ' An identical provider is trivially compatible, which also avoids the date-range work
      ' below.
      If baseline Is toTest Then Return True

      ' check timeunits and interval for each time option
      If Not baseline.DateRange.Overlaps(toTest.DateRange) Then Return True
      ' if there is no overlap, it is not necessary to check compatibility for 
      ' aligning the DR's of these time frames

      If toTest.TimeUnits < baseline.TimeUnits Then Return False
      ' if the time unit of toTest is larger than that of baseline, check interval alignment

      If baseline.TimeUnits = TimeAccumulation.Units.Undefined Then Return False
      ' we cant fit toTest into baseline which has units NTimes --- NTimes can never 
      ' align properly with any other base period 

      Dim offset As Integer = baseline.NumTimeIntervals(baseline.StartDate, toTest.StartDate, True)

      ' Integer.MinValue is the value this code treats as "does not align". Any other offset,
      ' including 0 or a negative one, counts as compatible.
      Return offset <> Integer.MinValue
      ' This ensures that the they're compatible only if the interval of toTest aligns 
      ' with that of baseline.
   End Function

   ''' <summary>
   '''   Add all listeners to <paramref name="sdt">CompoundOptionTerm</paramref> related to the term.
   ''' </summary>
   ''' <param name="sdt">The filter term.</param>
   Protected Overridable Sub AddTermListeners(ByVal sdt As CompoundOptionTerm)
      ' intentionally left as a template
      If sdt Is Nothing Then Return
   End Sub

   ''' <summary>
   '''   Remove all listeners from <paramref name="sdt">CompoundOptionTerm</paramref> related to the term.
   ''' </summary>
   ''' <param name="sdt">The filter term.</param>
   Protected Overridable Sub RemoveTermListeners(ByVal sdt As CompoundOptionTerm)
      ' intentionally left as a template
      If sdt Is Nothing Then Return
   End Sub

   ''' <summary>
   '''   Add other listeners relative to the Option regardless of whether it is used in a valid term.
   ''' </summary>
   Protected Overridable Sub AddOptionListeners(ByVal tecOpt As TechnologyOption)
      ' The membership check keeps an option from being registered twice when several terms refer
      ' to it.
      If tecOpt Is Nothing OrElse _listeningTo.Contains(tecOpt) Then Return

      Dim sopt As SOSTechnologyOption = TryCast(tecOpt, SOSTechnologyOption)
      ' An option is added only after the Nothing and duplicate checks pass.
      _listeningTo.Add(tecOpt)
   End Sub

   ''' <summary>
   '''   Remove any other listeners relative to the Option.
   ''' </summary>
   Protected Overridable Sub RemoveOptionListeners(ByVal tecOpt As TechnologyOption)
      If tecOpt Is Nothing Then Return

      Dim sopt As SOSTechnologyOption = TryCast(tecOpt, SOSTechnologyOption)
      ' Removing an option that was never added is harmless for a set.
      _listeningTo.Remove(tecOpt)
   End Sub

   ''' <summary>
   '''   Add other listeners relative to the Model.
   ''' </summary>
   Protected Overridable Sub AddModelListeners(ByVal m As Model)
      ' The membership check keeps a model from being registered twice.
      If m Is Nothing OrElse _listeningTo.Contains(m) Then Return

      _listeningTo.Add(m)
   End Sub

   ''' <summary>
   '''   Remove any other listeners relative to the Model.
   ''' </summary>
   Protected Overridable Sub RemoveModelListeners(ByVal m As Model)
      If m Is Nothing Then Return

      ' Removal happens whatever the number of terms that referred to the model.
      _listeningTo.Remove(m)
   End Sub

   ''' <summary>
   '''   Provides the line break for the particular type of text (html or plain). html option has be or use styles
   '''   instead.  Style = white-space:pre-line.
   ''' </summary>
   ''' <param name="inHTML">true for html, false for plain.</param>
   ''' <returns>the break text.</returns>
   Protected Shared ReadOnly Property LineBreak(ByVal inHTML As Boolean) As String
      Get
         ' The HTML break relies on the rendering style to lay out lines. The plain form uses the
         ' platform newline.
         Return If(inHTML, "<BR>", Environment.NewLine)
      End Get
   End Property

   ''' <summary>
   '''   Provides the tab for the particular type of text (html or plain). html option has be or use styles instead.
   '''   Style = white-space:pre.
   ''' </summary>
   ''' <param name="inHTML">true for html, false for plain.</param>
   ''' <returns>the tab text.</returns>
   Protected Shared ReadOnly Property Tab(ByVal inHTML As Boolean) As String
      Get
         ' The HTML form is four non-breaking spaces, because plain spaces would collapse.
         Return If(inHTML, "&nbsp;&nbsp;&nbsp;&nbsp;", vbTab)
      End Get
   End Property

   ''' <summary>
   '''   Provides the or for the particular type of text (html or plain).
   ''' </summary>
   ''' <param name="inHTML">true for html, false for plain.</param>
   ''' <returns>the or text.</returns>
   Protected Shared ReadOnly Property [Or](ByVal inHTML As Boolean) As String
      Get
         If inHTML Then
            ' The padding spaces let this value be placed directly between two term strings.
            Return " <FONT COLOR=#000099><I>or</I></FONT> "
         Else
            Return " or "
         End If
      End Get
   End Property

   ''' <summary>
   '''   Provides the and for the particular type of text (html or plain).
   ''' </summary>
   ''' <param name="inHTML">true for html, false for plain.</param>
   ''' <returns>the and text.</returns>
   Protected Shared ReadOnly Property [And](ByVal inHTML As Boolean) As String
      Get
         If inHTML Then
            ' The padding spaces let this value be placed directly between two term strings.
            Return " <FONT COLOR=#000099><I>and</I></FONT> "
         Else
            Return " and "
         End If
      End Get
   End Property

   ''' <summary>
   '''   Gets the bolded string of the pertinent type and string id used in all info strings.
   ''' </summary>
   ''' <param name="subOpt">The filter term option to get info from.</param>
   ''' <returns>the pertinent type and string id used in all info strings.</returns>
   Private Function GetTypeAndIDString(ByVal subOpt As IIsPresentInSolution, ByVal inHtml As Boolean) As String
      ' The builder starts with the type name and a capacity of 128. Longer text still works and
      ' only causes a reallocation.
      Dim sb As New StringBuilder(subOpt.TypeName, 128)
      sb.Append(" "c)
      ' In HTML the string ID is bolded. In plain text it follows the space unmarked.
      If inHtml Then sb.Append("<b>")
      sb.Append(subOpt.StringID)
      If inHtml Then sb.Append("</b>")

      Return sb.ToString()
   End Function

   ''' <summary>
   '''   Catches when a <see cref="CompoundOptionTerm" /> gets added.
   '''   When handled register it with listeners or perform model updates.
   ''' </summary>
   ''' <param name="sender">This object.</param>
   ''' <param name="args">The filter term that got added.</param>
   Private Sub me_AddedDependencyTerm(ByVal sender As CompoundOption, ByVal args As _
                                      ModifiedListWithUndoEventArgs(Of CompoundOptionTerm)) _
      Handles MyBase.AddedCompoundTerm
      ' Keeps listeners in step with terms added after resolution.
      AddTermListeners(args.Item)
   End Sub

   ''' <summary>
   '''   Catches when a <see cref="CompoundOptionTerm" /> gets removed.
   '''   When handled unregister it with listeners or perform model updates.
   ''' </summary>
   ''' <param name="sender">This object.</param>
   ''' <param name="args">The filter term that got removed.</param>
   Private Sub me_RemovedDependencyTerm(ByVal sender As CompoundOption, ByVal args As _
                                        ModifiedListWithUndoEventArgs(Of CompoundOptionTerm)) _
      Handles MyBase.RemovedCompoundTerm
      ' Keeps listeners in step with terms removed after resolution.
      RemoveTermListeners(args.Item)
   End Sub

   ''' <summary>
   '''   When removing a model from a <see cref="SystemOfSystems" />, remove all of its listeners.
   ''' </summary>
   ''' <param name="sender">The system of systems.</param>
   ''' <param name="args">Provides the model that was removed.</param>
   Private Sub mySOS_RemovedModel(ByVal sender As SystemOfSystems, ByVal args As ModifiedListWithUndoEventArgs(Of Model)) _
      Handles mySOS.RemovedModel

      ' remove model listeners for the model removed
      RemoveModelListeners(args.Item)

   End Sub

   ' ////////////////////////////////////////////////////// Constructors

   ''' <summary>
   '''   Initializes the class.
   ''' </summary>
   ''' <param name="forSOS">The system of systems to which this compound option is going to be added.</param>
   Public Sub New(ByVal forSOS As SystemOfSystems)
      ' Chains to the named constructor, so the name starts as an empty string.
      Me.New(forSOS, String.Empty)
   End Sub

   ''' <summary>
   '''   Alternate constructor; used primarily by subclass constructors, to set the name without causing an 
   '''   additional memory allocation needed to set the name in the assignment to <see cref="CompoundOption.Name" />.
   ''' </summary>
   ''' <param name="forSOS">The system of systems to which this compound option is going to be added.</param>
   ''' <param name="name">The name of this detached instance.</param>
   Public Sub New(ByVal forSOS As SystemOfSystems, ByVal name As String)
      MyBase.New(name)
      ' Assigning the WithEvents field attaches mySOS_RemovedModel to forSOS.
      mySOS = forSOS
   End Sub

   ''' <summary>
   '''   Copy constructor: intended primarily for use by public clone methods
   ''' </summary>
   ''' <param name="copy">The compound option to copy.</param>
   ''' <param name="forSOS">The system of systems to which the copy will belong.</param>
   ''' <param name="copyUID">
   '''   Whether or not to copy the unique identifier of the passed-in <paramref name="copy" /> to this
   '''   compound option.
   ''' </param>
   Public Sub New(ByVal copy As SOSCompoundOption, ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = True)
      ' Term references are not rebound here. They are rebound only by ResolveAllReferences.
      MyBase.New(copy, copyUID)
      mySOS = forSOS
   End Sub

   ''' <summary>
   '''   Copy constructor: intended primarily for use by public clone methods
   ''' </summary>
   ''' <param name="copy">The compound option to copy.</param>
   ''' <param name="copyUID">
   '''   Whether or not to copy the unique identifier of the passed-in <paramref name="copy" /> to this
   '''   compound option.
   ''' </param>
   Public Sub New(ByVal copy As SOSCompoundOption, Optional ByVal copyUID As Boolean = False)
      ' Passes copyUID explicitly, so the True default of the three-argument overload never
      ' applies here.
      Me.New(copy, copy.mySOS, copyUID)
   End Sub

End Class 'SOSCompoundOption

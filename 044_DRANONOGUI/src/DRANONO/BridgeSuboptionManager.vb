Imports DRANONO.GUI
Imports System.Reflection
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Time
Imports Common.Undoing
Imports Common.Util
Imports Common.Util.UtilFuncs

Namespace Global.DRANONO
  ''' <summary>
  ''' A class to represent a <see cref="TechnologySuboption"/> that has been copied to create
  ''' variants that will rely upon bridge parts and will therefore have implementation as well as
  ''' usage shifted.  A bridge variant represents a suboption as it would occur if implementation
  ''' of the suboption began at a later period than the one it fact is scheduled to occur.
  ''' The copy may occur at any time period in the scheduling timeframe following the end of the
  ''' legacy system's supportability.
  ''' This class disallows the ordinary creation of variants via the parent object's sub-variant
  ''' management methods.  This class uses more customized tools to manage the anticipated
  ''' replacement (by mini-portfolios) variant's alternative inter-temporal configuration.
  ''' </summary>
  ''' <remarks></remarks>
  <TypeNameAttribute("bridge suboption generator")>
  Public Class BridgeSuboptionManager
    Inherits Entity

#Region "UnsupportabilityDate Property Change Infrastructure"

#Region "UnsupportabilityDate Property Change Event Declarations"

    ''' <summary>
    ''' UnsupportabilityDate is overloaded with an indexed write-only form. The lookup passes
    ''' Type.EmptyTypes to pick the parameterless property, since a lookup by name alone would be
    ''' ambiguous.
    ''' </summary>
    Private Shared ReadOnly UNSUP_DATE_PROP As PropertyInfo = GetType(BridgeSuboptionManager).GetProperty("UnsupportabilityDate", Type.EmptyTypes)

    Public Event ChangingUnsupportabilityDate As EventHandler(Of BridgeSuboptionManager,
                                                                 ModifyingValueEventArgs(Of Date))

    Public Event AfterChangingUnsupportabilityDate As EventHandler(Of BridgeSuboptionManager,
                                                                      ModifyingValueEventArgs(Of Date))

    Public Event ChangedUnsupportabilityDate As EventHandler(Of BridgeSuboptionManager,
                                                                ModifiedValueWithUndoEventArgs(Of Date))

    Public Event ChangeUnsupportabilityDateCanceled As EventHandler(Of BridgeSuboptionManager,
                                                                       ModifyValueCanceledEventArgs(Of Date))

#End Region

#Region "UnsupportabilityDate Property Change Trigger Method"

#Region "UnsupportabilityDate Property Change Undo Wrapper"

    ''' <summary>
    ''' Writing through this overload records the change into the given pack instead of one built
    ''' here.
    ''' </summary>
    Public WriteOnly Property UnsupportabilityDate(undos As IUndoPack) As Date
      Set(ByVal unsupDate As Date)
        UndoManager.ExecuteUndoablePropertyChange(Of BridgeSuboptionManager, Date)(
          Me, "UnsupportabilityDate", _unsupDate, unsupDate,
          ChangingUnsupportabilityDateEvent, AfterChangingUnsupportabilityDateEvent,
          ChangedUnsupportabilityDateEvent, ChangeUnsupportabilityDateCanceledEvent,
          Sub(s) RaisePropertyChanged(s), UNSUP_DATE_PROP, "Unsupportability date change",
          String.Empty, undos, Nothing, True)
      End Set
    End Property

#End Region

#End Region

#End Region

#Region "AddDesiredBuys Property Change Infrastructure"

#Region "AddDesiredBridgeBuy Property Change Event Declarations"

    Public Event AddingDesiredBridgeBuy As EventHandler(Of BridgeSuboptionManager, ModifyingListEventArgs(Of Integer))

    Public Event AfterAddingDesiredBridgeBuy As EventHandler(Of BridgeSuboptionManager,
                                                                ModifyingListEventArgs(Of Integer))

    Public Event AddedDesiredBridgeBuy As EventHandler(Of BridgeSuboptionManager, ModifiedListWithUndoEventArgs(Of Integer))

    Public Event AddDesiredBridgeBuyCanceled As EventHandler(Of BridgeSuboptionManager, ModifyListCanceledEventArgs(Of Integer))

#End Region

#Region "RemoveDesiredBridgeBuy Property Change Event Declarations"

    Public Event RemovingDesiredBridgeBuy As EventHandler(Of BridgeSuboptionManager,
                                                             ModifyingListEventArgs(Of Integer))

    Public Event AfterRemovingDesiredBridgeBuy As EventHandler(Of BridgeSuboptionManager,
                                                                  ModifyingListEventArgs(Of Integer))

    Public Event RemovedDesiredBridgeBuy As EventHandler(Of BridgeSuboptionManager, ModifiedListWithUndoEventArgs(Of Integer))

    Public Event RemoveDesiredBridgeBuyCanceled As EventHandler(Of BridgeSuboptionManager,
                                                                   ModifyListCanceledEventArgs(Of Integer))

#End Region

#End Region

#Region "Suboption Variant Collection Property Change Infrastructure"

#Region "AddSuboptionVariant Property Change Event Declarations"

    Public Event AddingSuboptionVariant As EventHandler(Of BridgeSuboptionManager,
                                                           ModifyingListEventArgs(Of TechnologySuboption))

    Public Event AfterAddingSuboptionVariant As EventHandler(Of BridgeSuboptionManager,
                                                                ModifyingListEventArgs(Of TechnologySuboption))

    Public Event AddedSuboptionVariant As EventHandler(Of BridgeSuboptionManager,
                                                          ModifiedListWithUndoEventArgs(Of TechnologySuboption))

    Public Event AddSuboptionVariantCanceled As EventHandler(Of BridgeSuboptionManager,
                                                                ModifyListCanceledEventArgs(Of TechnologySuboption))

#End Region

#Region "RemoveSuboptionVariant Property Change Event Declarations"

    Public Event RemovingSuboptionVariant As EventHandler(Of BridgeSuboptionManager,
                                                             ModifyingListEventArgs(Of TechnologySuboption))

    Public Event AfterRemovingSuboptionVariant As EventHandler(Of BridgeSuboptionManager,
                                                                  ModifyingListEventArgs(Of TechnologySuboption))

    Public Event RemovedSuboptionVariant As EventHandler(Of BridgeSuboptionManager,
                                                            ModifiedListWithUndoEventArgs(Of TechnologySuboption))

    Public Event RemoveSuboptionVariantCanceled As EventHandler(Of BridgeSuboptionManager,
                                                                   ModifyListCanceledEventArgs(Of TechnologySuboption))

#End Region

#Region "MoveSuboptionVariant Property Change Event Declarations"

    Public Event MovingSuboptionVariant As EventHandler(Of BridgeSuboptionManager,
                                                           MovingListItemEventArgs(Of TechnologySuboption))

    Public Event AfterMovingSuboptionVariant As EventHandler(Of BridgeSuboptionManager,
                                                                MovingListItemEventArgs(Of TechnologySuboption))

    Public Event MovedSuboptionVariant As EventHandler(Of BridgeSuboptionManager,
                                                          MovedListItemWithUndoEventArgs(Of TechnologySuboption))

    Public Event MoveSuboptionVariantCanceled As EventHandler(Of BridgeSuboptionManager,
                                                                 MoveListItemCanceledEventArgs(Of TechnologySuboption))

#End Region

#End Region

    Protected WithEvents mySubopt As TechnologySuboption

    Protected WithEvents myCostCon As Constraint

    Private _unsupDate As Date

    Private WithEvents myBuys As ObservableBindingListWithUndo(Of Integer)
    Private WithEvents allBridgeSubopts As _
      New UIDObservableKeyedBindingListWithUndo(Of TechnologySuboption)(8, SortType.Default)
    Private WithEvents newBridgeSubopts As _
      New UIDObservableKeyedBindingListWithUndo(Of TechnologySuboption)(8, SortType.Default)
    Private ReadOnly _origUseProbs As Dictionary(Of Date, Double)
    Private ReadOnly _origImpProbs As Dictionary(Of Date, Double)

    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
      ' The clone goes through the copy constructor, so it shares the suboption with this manager.
      Return New BridgeSuboptionManager(Me, copyUID)
    End Function

    ''' <summary>
    ''' Gets the name of this type
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property TypeName() As String
      Get
        Return GetTypeName(Me, "Name")
      End Get
    End Property

    ''' <summary>
    ''' Gets the <see cref="TechnologySuboption"/> that will be modified by the suboption variant
    ''' created by this object.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Suboption() As TechnologySuboption
      Get
        Return mySubopt
      End Get
    End Property

    ''' <summary>
    ''' Gets the cost constraint on which the 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CostConstraint() As Constraint
      Get
        Return myCostCon
      End Get
    End Property

    ''' <summary>
    ''' Gets all the suboption variants that have been created to represent variations of
    ''' replacement alternatives for the the <see cref="mySubopt"/>.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AllBridgeSuboptions() As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption)
      Get
        Return allBridgeSubopts
      End Get
    End Property

    ''' <summary>
    ''' Gets the usage probability that <paramref name="ofDate"/> was prior to the change in the
    ''' the original usage probabilities 
    ''' </summary>
    ''' <param name="ofDate"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property OriginalUseProbability(ByVal ofDate As Date) As Double
      Get
        Dim prob As Double = 0.0
        ' A date absent from the snapshot had no custom usability and reads as 1.0, not 0.0.
        If Not _origUseProbs.TryGetValue(ofDate, prob) Then Return 1.0
        Return prob
      End Get
    End Property

    Public ReadOnly Property OriginalImplProbability(ByVal ofDate As Date) As Double
      Get
        Dim prob As Double = 0.0
        ' This follows the same rule as OriginalUseProbability: a date with no custom
        ' implementability reads as 1.0.
        If Not _origImpProbs.TryGetValue(ofDate, prob) Then Return 1.0
        Return prob
      End Get
    End Property

    ''' <summary>
    ''' Gets or sets the date on which the original suboption being targeted will become unsupported
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property UnsupportabilityDate() As Date
      Get
        Return _unsupDate
      End Get
      Set(ByVal unsupDate As Date)
        ' The plain setter builds a Normal compound undo pack from the old and new value. It then
        ' routes through the indexed setter, so both paths share one change pipeline and raise the
        ' same events.
        UnsupportabilityDate(BuildChangeUndoPack(Of Date)("unsupportability date", Me, _unsupDate, unsupDate,
                                                          ICompoundUndoable.BehaviorType.Sequential)) = unsupDate
      End Set
    End Property

    ''' <summary>
    ''' Generates the bridge suboptions that will replace the specified <see cref="mySubopt">original
    ''' suboption</see> in the all the <see cref="BuyOptions">desired number of
    ''' intervals</see> with known need.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GenerateBridgeSuboptions() As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption)

      ' Both lists are emptied on every call, so the result reflects only this run. When the date
      ' is not one of the timeframe's periods, the result is empty.
      allBridgeSubopts.Clear()
      newBridgeSubopts.Clear()
      Dim maxPeriods As Integer = MaxBridgePeriods
      Dim units As TimeAccumulation.Units = mySubopt.InnerTimeProvider.TimeUnits
      Dim period As IReadOnlySortedIndexSet(Of Date) = mySubopt.InnerTimeProvider.EnumerateTimeframe
      Dim unsupDateIndex As Integer = period.IndexOf(UnsupportabilityDate)
      If unsupDateIndex = -1 Then
        Return allBridgeSubopts
      Else
        For Each Buy As Integer In myBuys
          ' Buys longer than the periods left after the unsupportability date are skipped without
          ' any log entry.
          If Buy <= maxPeriods Then
            ' An existing variant with this bridge length is reused rather than recreated, so
            ' running generation again does not add a second variant for the same buy. Reused
            ' variants go only into allBridgeSubopts, while newBridgeSubopts holds just the ones
            ' created in this call.
            Dim bridgeSubopt As TechnologySuboption = VariantOptionForBuy(Buy)
            If bridgeSubopt Is Nothing Then
              Dim accum As New TimeAccumulation(Buy, units)
              bridgeSubopt = mySubopt.CreateVariant(
                                       mySubopt.StringID & " Bridge " & accum.ToPrimaryUnitsString("0"))
              ' The bridge covers Buy periods starting at the unsupportability date itself. With
              ' unsupDateIndex 3 and Buy 2, periods 3 and 4 stay usable, and period 5 onward is
              ' zeroed.
              Dim lastBridgePeriod As Integer = unsupDateIndex + Buy - 1
              ' Periods before the unsupportability date are left as CreateVariant produced them.
              For p As Integer = unsupDateIndex To period.Count - 1
                Dim at As Date = period(p)
                If p <= lastBridgePeriod Then
                  ' Only a zero usability is raised to 1.0. Any nonzero value the copied variant
                  ' already carries in a bridge period is kept.
                  If bridgeSubopt.UsabilityProbability(at) = 0.0 Then _
                          bridgeSubopt.UsabilityProbability(at) = 1.0
                  ' Implementability is zeroed in every period from the unsupportability date on,
                  ' bridge or not. The variant can only be implemented before that date and is
                  ' only used during the bridge.
                  bridgeSubopt.ImplementabilityProbability(at) = 0.0
                Else
                  ' Both probabilities are zeroed after the bridge. The zero usability at
                  ' lastBridgePeriod + 1 ends the run that VariantOptionForBuy, BridgeLength and
                  ' DiscoverExistingBridgeVariants count, so a generated variant is later
                  ' recognised with exactly Buy as its length. Changing this pattern, or their
                  ' scan, breaks that match.
                  bridgeSubopt.UsabilityProbability(at) = 0.0
                  bridgeSubopt.ImplementabilityProbability(at) = 0.0
                End If
              Next
              newBridgeSubopts.Add(bridgeSubopt)
            End If
            allBridgeSubopts.Add(bridgeSubopt)
          End If
        Next
      End If
      Return allBridgeSubopts
    End Function

    ''' <summary>
    ''' Gets the list of the desired number of bridge years in which capacity (or budget) should
    ''' be allocated to bridge suboptions
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property BuyOptions() As IBindingList(Of Integer)
      Get
        Return myBuys
      End Get
    End Property

    ''' <summary>
    ''' A nincs larger than the number of periods from the unsupportability date to the end, such as
    ''' a buy being removed after the date moved later, ends at the timeframe's EndDate.
    ''' </summary>
    Public Function GetBridgeBuyDescription(ByVal nincs As Integer) As String
      Dim transf As ITimeframeProvider = mySubopt.InnerTimeProvider
      ' The unit name loses a trailing "s" so the text reads in the singular.
      Dim pdesc As String = transf.TimeUnits.ToString.TrimEnd("s"c)
      Dim unsupDate As Date = UnsupportabilityDate
      Dim period As IReadOnlySortedIndexSet(Of Date) = transf.EnumerateTimeframe
      Dim unsupDateIndex As Integer = period.IndexOf(unsupDate)
      ' When the bridge reaches the last period, the text says Lifetime and the end is the
      ' timeframe's EndDate. Otherwise the end is the first period after the bridge. With 10
      ' periods and the date at index 6, a buy of 4 gives Lifetime, and a buy of 2 ends at
      ' period(8).
      Dim lifeTimeSuffix As String = If(nincs + unsupDateIndex = period.Count, " (Lifetime)", String.Empty)
      Dim endDate As Date = If(nincs + unsupDateIndex >= period.Count, transf.EndDate,
                               period(nincs + unsupDateIndex))
      Return nincs & " " & pdesc & " Buy" & lifeTimeSuffix & ": Bridge From " & unsupDate.ToShortDateString & " to " & endDate.ToShortDateString
    End Function

    ''' <summary>
    ''' Returns the maximum number of bridge buys that could be considered (measured in units of the
    ''' mySubopt's timeframe, which may differ from the environment's timeframe.)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MaxBridgePeriods() As Integer
      Get
        Dim tfProv As ITimeframeProvider = mySubopt.InnerTimeProvider
        ' The count is in the suboption's own time units, which may differ from the environment's.
        ' It is the upper limit on any buy used for generation or kept after a date change.
        Return tfProv.NumTimeIntervals(UnsupportabilityDate, tfProv.EndDate, True)
      End Get
    End Property

    ''' <summary>
    ''' Gets the maximum buy of the chosen bridge years that can be used.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MaxUsableChosenBridgePeriod() As Integer
      Get
        Dim maxSize As Integer = MaxBridgePeriods
        Dim retVal As Integer = 0
        ' Because myBuys is kept in ascending order, the last buy that fits is the largest usable
        ' one. The result is 0 when none fits or the list is empty.
        For Each Buy As Integer In myBuys
          If Buy <= maxSize Then retVal = Math.Min(Buy, maxSize)
        Next
        Return retVal
      End Get
    End Property

    ''' <summary>
    ''' Determines if any of the potential number of bridge years initial values can be used to
    ''' generate a suboption variant targetting the <see cref="mySubopt"/>.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HasUsableBuyOptions() As Boolean
      ' The result is False when the list is empty or every buy exceeds MaxBridgePeriods.
      Dim maxSize As Integer = MaxBridgePeriods
      For Each buy As Integer In myBuys
        If buy <= maxSize Then Return True
      Next
      Return False
    End Function

    Public Overridable Function CheckHasUsableBuyOptions(Optional ByVal errLog As Log = Nothing) As Log
      ValidateLog(errLog)
      ' The entry is added to the given log and that same log is returned, so checks can be
      ' chained into one log, as VerifyUsability does.
      If Not HasUsableBuyOptions() Then
        errLog.AddEntry(LogCategories.Error,
                        "There are no usable buy options to use in the generation of suboption variants.", Nothing)
      End If
      Return errLog
    End Function

    Public Function HasUsableUnsupportabilityDate() As Boolean
      ' Usable here means the timeframe accepts the date. GenerateBridgeSuboptions further needs
      ' the date to be one of the enumerated period dates.
      Return (mySubopt.InnerTimeProvider.IsValidDate(UnsupportabilityDate))
    End Function

    Public Overridable Function CheckHasUsableUnsupportabilityDate(Optional ByVal errLog As Log = Nothing) As Log
      ValidateLog(errLog)
      If Not HasUsableUnsupportabilityDate() Then
        errLog.AddEntry(LogCategories.Error, "The current unsupportability date of " _
                        & UnsupportabilityDate.ToShortDateString & " is not usable.", Nothing)
      End If
      Return errLog
    End Function

    ''' <summary>
    ''' Determines if there is a unique unsupportability date for the suboption being varied and
    ''' sets <see cref="UnsupportabilityDate"/> to this value
    ''' </summary>
    ''' <returns>The current <see cref="UnsupportabilityDate"/> after looking for a unique sentinel
    ''' date in the suboption being varied.</returns>
    ''' <remarks></remarks>
    Public Function DiscoverUnsupportabilityDate(Optional ByVal undos As IUndoPack = Nothing) As Date
      Dim period As IReadOnlySortedIndexSet(Of Date) = mySubopt.InnerTimeProvider.EnumerateTimeframe
      ' Without a pack from the caller, the change is recorded into a fresh pack that is never
      ' returned.
      If undos Is Nothing Then undos = New UndoPack(String.Empty)
      ' The chosen date is the earliest period whose usability is not positive and after which
      ' every usability is exactly zero. That is the start of the trailing run of unusable
      ' periods. With usabilities 1, 1, 0, 1, 0, 0, index 2 is rejected by the later 1 and index 4
      ' is picked. If the last period is usable, no period qualifies and UnsupportabilityDate
      ' keeps its previous value.
      For p As Integer = 0 To period.Count - 1
        If (mySubopt.UsabilityProbability(period(p)) > 0.0) Then Continue For
        Dim hasLaterUpd As Boolean = False
        For q As Integer = p + 1 To period.Count - 1
          ' Comparing with <> rather than > means a later negative usability also counts as later
          ' use and rejects the candidate.
          If (mySubopt.UsabilityProbability(period(q)) <> 0.0) Then
            hasLaterUpd = True
            Exit For
          End If
        Next
        If Not hasLaterUpd Then
          ' The change goes through the indexed setter and so through
          ' ExecuteUndoablePropertyChange with this class's change events. The Changed event is
          ' what reaches me_ChangedUnsupportabilityDate and prunes the buys.
          UnsupportabilityDate(undos) = period(p)
          ' The first match is the earliest, because every later period of a trailing zero run
          ' would also qualify.
          Exit For
        End If
      Next
      Return _unsupDate
    End Function

    ''' <summary>
    ''' Discovers all of the existing bridge variants for a suboption and makes them the chosen
    ''' bridge sizes for variants to be generated.
    ''' </summary>
    ''' <returns>A collection of the buys that were discovered.</returns>
    ''' <remarks></remarks>
    Public Function DiscoverExistingBridgeVariants() As ICollection(Of Integer)
      ' The buy list is emptied first, so buys chosen earlier by hand are replaced by what the
      ' variants show. The result is empty when the suboption has no variants, or when no
      ' unsupportability date lies in the timeframe.
      myBuys.Clear()
      Dim variants As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption) = mySubopt.Variants
      If variants.Count = 0 Then Return myBuys

      ' A. Ensure the <unsupDate> is correct.
      DiscoverUnsupportabilityDate(Nothing)

      ' B. Determine the date at which is precedes after which no support for the subopt exists.  
      ' If this date isn't set then there is no existing bridging variants to be discovered.
      Dim transf As ITimeframeProvider = mySubopt.InnerTimeProvider
      ' The date can still fall outside the timeframe when discovery found no qualifying period
      ' and an earlier value stands.
      If Not transf.IsValidDate(_unsupDate) Then Return myBuys
      Dim period As IReadOnlySortedIndexSet(Of Date) = transf.EnumerateTimeframe
      Dim unsupDateIndex As Integer = period.IndexOf(UnsupportabilityDate)
      If unsupDateIndex = -1 Then Return myBuys

      ' Find the largest consecutive string of periods (starting at <unsupDate>) during which 
      ' there is both implementablity probability and usability probability.  This number less 
      ' one represents the last existing bridging variant and identifies the largest candidate 
      ' bridge size (buy).  If the largest bridging variant of any variant of the subption was 
      ' to be extended to cover any later period to the end of the planning period (all possible 
      ' mid-stream replacements) then
      ' THAT number represents the maximim number of periods that could ever be bridged for 
      ' any future buy.  Thus any bridge that serves *fewer* than this many periods of need 
      ' is a candidate for later buys (to be decided upon by the user manually).  There is no 
      ' need to look for bridging buys of lengths greater than this maximum allowed value.

      ' Consider every variant.
      Dim maxPossBridge As Integer = period.Count - unsupDateIndex

      For Each [variant] As TechnologySuboption In variants
        ' Find the last bridging variant.
        Dim maxuptoPer As Integer = 0
        ' A variant's bridge length is the count of consecutive periods, from the unsupportability
        ' date on, with nonzero usability and no positive implementability. With the date at index
        ' 3, a variant usable without implementation at 3, 4 and 5 but unusable at 6 has length 3.
        For p As Integer = unsupDateIndex To period.Count - 1
          If ([variant].UsabilityProbability(period(p)) = 0.0) OrElse _
                  ([variant].ImplementabilityProbability(period(p)) > 0.0) Then Exit For
          maxuptoPer = p - unsupDateIndex + 1
        Next
        ' A variant with no such run is not a bridge and adds nothing. A length already listed is
        ' not added again, so several variants of one length give a single buy. myBuys keeps the
        ' buys in ascending order whatever order the variants come in.
        If maxuptoPer > 0 AndAlso maxuptoPer <= maxPossBridge _
                  AndAlso Not myBuys.Contains(maxuptoPer) Then
          myBuys.Add(maxuptoPer)
        End If
      Next
      Return myBuys
    End Function

    ''' <summary>
    ''' Determines the length (in terms of time intervals) of the bridging variant presently being 
    ''' considered in the manager by examining the indicated <paramref name="ofVariant"/>.  If the 
    ''' configuration provided appears to be not that of a bridge variant then a value of -1 is 
    ''' returned (the default).
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function BridgeLength(ByVal ofVariant As TechnologySuboption) As Integer
      ' Ensure the <unsupDate> is correct.
      DiscoverUnsupportabilityDate(Nothing)

      ' Determine the date at which is precedes after which no support for the subopt exists.  
      ' If this date isn't set then there is no way to determine the bridge length.
      Dim transf As ITimeframeProvider = mySubopt.InnerTimeProvider
      ' The discovery just above can move UnsupportabilityDate as a side effect and, through the
      ' change handler, drop buys.
      If Not transf.IsValidDate(_unsupDate) Then Return -1
      Dim period As IReadOnlySortedIndexSet(Of Date) = transf.EnumerateTimeframe
      Dim unsupDateIndex As Integer = period.IndexOf(UnsupportabilityDate)
      If unsupDateIndex = -1 Then Return -1

      ' Find the largest consecutive string of periods (starting at <unsupDate>) during which 
      ' there is both implementablity probability and usability probability.  This number less 
      ' one represents the last existing bridging variant and identifies the largest candidate 
      ' bridge size (buy).  If the largest bridging variant of any variant of the subption was 
      ' to be extended to cover any later period to the end of the planning period (all possible 
      ' mid-stream replacements) then
      ' THAT number represents the maximim number of periods that could ever be bridged for 
      ' any future buy.  Thus any bridge that serves *fewer* than this many periods of need 
      ' is a candidate for later buys (to be decided upon by the user manually).  There is no 
      ' need to look for bridging buys of lengths greater than this maximum allowed value.
      Dim maxPossBridge As Integer = period.Count - unsupDateIndex

      ' Consider the variant.
      ' Find the last bridging variant.
      Dim maxuptoPer As Integer = 0
      For p As Integer = unsupDateIndex To period.Count - 1
        If (ofVariant.UsabilityProbability(period(p)) = 0.0) OrElse _
                (ofVariant.ImplementabilityProbability(period(p)) > 0.0) Then Exit For
        maxuptoPer = p - unsupDateIndex + 1
      Next
      ' The result is -1 for any variant whose run from the date is empty. Otherwise it is a
      ' length between 1 and the number of periods from the date to the end.
      If maxuptoPer > 0 AndAlso maxuptoPer <= maxPossBridge Then Return maxuptoPer Else Return -1
    End Function

    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
      ValidateLog(errLog)
      ' Both checks write into the same log before the base checks run, so a caller sees every
      ' problem from one call.
      CheckHasUsableBuyOptions(errLog)
      CheckHasUsableUnsupportabilityDate(errLog)
      Return MyBase.VerifyUsability(errLog)
    End Function

    ''' <summary>
    ''' Returns the variant option for the suboption being managed that is a bridging variant for 
    ''' the <paramref name="buy"/>ith interval past the end of the date that first the assumed 
    ''' unsupportable variant if it exists.  If there is no such variant of the indicated length 
    ''' then a Nothing value is returned.
    ''' </summary>
    ''' <param name="buy">The buy for which variant bridge generation is desired</param>
    ''' <returns>A suboption that is a variation of the <see cref="mySubopt">suboption being 
    ''' managed</see>if one exists</returns>
    ''' <remarks>Care must be taken to use this method with adequate knowledge of the bridge length
    ''' that lies 'beyond' the initially discovered day of lasting unsupportability for the 
    ''' suboption.</remarks>
    Protected Function VariantOptionForBuy(ByVal buy As Integer) As TechnologySuboption
      ' This uses the same run rule as BridgeLength. It returns Nothing when there are no
      ' variants, no date in the timeframe, or no variant whose run matches.
      Dim variants As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption) = mySubopt.Variants
      If variants.Count = 0 Then Return Nothing

      ' A. Ensure the <unsupDate> is correct.
      DiscoverUnsupportabilityDate(Nothing)

      ' B. Determine the date at which is precedes after which no support for the subopt exists.  
      ' If this date isn't set then there is no existing bridging variants to be discovered.
      Dim transf As ITimeframeProvider = mySubopt.InnerTimeProvider
      If Not transf.IsValidDate(_unsupDate) Then Return Nothing
      Dim period As IReadOnlySortedIndexSet(Of Date) = transf.EnumerateTimeframe
      Dim unsupDateIndex As Integer = period.IndexOf(UnsupportabilityDate)
      If unsupDateIndex = -1 Then Return Nothing

      ' Find the largest consecutive string of periods (starting at <unsupDate>) 
      '        during which there is both implementablity probability and usability probability
      ' Consider every variant.
      For Each [variant] As TechnologySuboption In variants
        ' Find the last bridging variant.
        Dim maxuptoPer As Integer = 0
        For p As Integer = unsupDateIndex To period.Count - 1
          If ([variant].UsabilityProbability(period(p)) = 0.0) OrElse _
             ([variant].ImplementabilityProbability(period(p)) > 0.0) Then Exit For
          maxuptoPer = p - unsupDateIndex + 1
        Next
        ' The first variant in enumeration order whose run equals buy wins. With several matches,
        ' the later ones are never returned.
        If maxuptoPer = buy Then Return [variant]
      Next
      Return Nothing
    End Function

    '''<summary>
    ''' Handles the AddingDesiredBridgeBuy event of the myBuys control
    ''' </summary>
    ''' <param name="sender">The control that raised the event</param>
    ''' <param name="args">The arguments describing the event</param>
    ''' <remarks>This is a handler for the adding desired bridge buy in an event handler. It
    ''' propagates the event for objects interested in handling an initial year addition attempt.</remarks>
    Private Sub myBuys_AddingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of Integer)) _
      Handles myBuys.AddingItem
      ' Context is set before forwarding, so a listener that vetoes the addition can report which
      ' buy it was.
      args.Context = "Addition of desired buy """ & GetBridgeBuyDescription(args.Item) & """ to " &
                     GetTypeAndIDString() & "."
      RaiseEvent AddingDesiredBridgeBuy(Me, args)
    End Sub

    ''' <summary>
    ''' Handles the AfterAddingDesiredBridgeBuy event of the myBuys control
    ''' </summary>
    ''' <param name="sender">The control that raised the event</param>
    ''' <param name="args">The arguments describing the event</param>
    ''' <remarks>This is a handler for the adding BridgeInitialYear in an event handler. It forwards
    ''' the event to indicate to other objects that are watching that the growth is pending after all
    ''' other handlers have had their chance to stop the addition.</remarks>
    Private Sub myBuys_AfterAddingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of Integer)) _
      Handles myBuys.AfterAddingItem
      RaiseEvent AfterAddingDesiredBridgeBuy(Me, args)
    End Sub

    ''' <summary>
    ''' Handles the AddedDesiredBridgeBuy event of the myBuys control
    ''' </summary>
    ''' <param name="sender">The control that raised the event</param>
    ''' <param name="args">The arguments describing the event</param>
    ''' <remarks>This is a handler for the adding a desired bridge buy in an event handler.
    ''' It creates the undo pack for controlling changes to the list after adding a new desired 
    ''' bridge buyvalue and then forwards
    ''' the event to indicate to other objects that are watching that the new value has been added.</remarks>
    Private Sub myBuys_AddedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of Integer)) _
      Handles myBuys.AddedItem
      RaisePropertyChanged("BuyOptions")
      Dim undo As IUndoPack = myBuys.LastUndoPack
      ' The list's own undo pack is used when it has one. Otherwise a fresh pack is made only if
      ' someone listens. With neither, no undo step is recorded.
      If undo Is Nothing AndAlso AddedDesiredBridgeBuyEvent IsNot Nothing Then undo = New UndoPack(String.Empty)
      If undo IsNot Nothing Then
        undo.Add(New UndoableListInsert(Of Integer)(myBuys, args.Item, args.Index,
                                        "Add desired buy """ & GetBridgeBuyDescription(args.Item) & """ to " &
                                        GetTypeAndIDString() & "."))
        RaiseEvent AddedDesiredBridgeBuy(Me, New ModifiedListWithUndoEventArgs(Of Integer)(args, undo))
      End If
    End Sub

    ''' <summary>
    ''' Handles the AddedDesiredBridgeBuy event of the myBuys control
    ''' </summary>
    ''' <param name="sender">The object raising the event.</param>
    ''' <param name="args">The arguments stating the addition that was canceled.</param>
    ''' <remarks></remarks>
    Private Sub myBuys_AddItemCanceled(ByVal sender As Object, ByVal args As ModifyListCanceledEventArgs(Of Integer)) _
      Handles myBuys.AddItemCanceled
      RaiseEvent AddDesiredBridgeBuyCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Handles the RemovingDesiredBridgeBuy event of the myBuys control
    ''' </summary>
    ''' <param name="sender">The control that raised the event</param>
    ''' <param name="args">The arguments describing the event</param>
    ''' <remarks>This is a handler for the removing InitialYear in an event handler.  It propagates the 
    ''' event for objects interested in handling a value removal attempt.</remarks>
    Private Sub myBuys_RemovingItem(ByVal sender As Object, _
                                     ByVal args As ModifyingListEventArgs(Of Integer)) _
      Handles myBuys.RemovingItem
      ' With no listener, the removal goes ahead without building the description text.
      If RemovingDesiredBridgeBuyEvent Is Nothing Then Exit Sub
      args.Context = "Removal of desired buy """ & GetBridgeBuyDescription(args.Item) & """ from " &
                     GetTypeAndIDString() & "."
      RaiseEvent RemovingDesiredBridgeBuy(Me, args)
    End Sub

    ''' <summary>
    ''' Handles the AfterRemovingDesiredBridgeBuy event of the myBuys control
    ''' </summary>
    ''' <param name="sender">The control that raised the event</param>
    ''' <param name="args">The arguments describing the event</param>
    ''' <remarks>This is a handler for the removing InitialYear in an event handler. It forwards
    ''' the event for objects interested in handling a value removal attempt after any handlers who
    ''' need to have vetoed the removal have had a chance to raise an error.</remarks>
    Private Sub myBuys_AfterRemovingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of Integer)) _
      Handles myBuys.AfterRemovingItem
      RaiseEvent AfterRemovingDesiredBridgeBuy(Me, args)
    End Sub

    ''' <summary>
    ''' Handles the RemovedDesiredBridgeBuy event of the myBuys control
    ''' </summary>
    ''' <param name="sender">The control that raised the event</param>
    ''' <param name="args">The arguments describing the event</param>
    ''' <remarks>This is a handler for the removal of a desired bridge buyvalue in an event handler.  It 
    ''' creates the undo pack used to undo the modification to the list and forwards
    ''' the event for objects interested in handling a value removal attempt.</remarks>
    Private Sub myBuys_RemovedItem(ByVal sender As Object, _
                                    ByVal args As ModifiedListEventArgs(Of Integer)) _
      Handles myBuys.RemovedItem
      RaisePropertyChanged("BuyOptions")
      Dim undo As IUndoPack = myBuys.LastUndoPack
      ' This follows the same pack rule as additions, and the removal is recorded as a checked
      ' remove.
      If undo Is Nothing AndAlso RemovedDesiredBridgeBuyEvent IsNot Nothing Then undo = New UndoPack(String.Empty)
      If undo IsNot Nothing Then
        undo.Add(New CheckedUndoableListRemove(Of Integer)(myBuys, args.Item, args.Index,
                                             "Remove desired buy """ & GetBridgeBuyDescription(args.Item) & """ from " &
                                             GetTypeAndIDString() & "."))
        RaiseEvent RemovedDesiredBridgeBuy(Me, New ModifiedListWithUndoEventArgs(Of Integer)(args, undo))
      End If
    End Sub

    ''' <summary>
    ''' Handles the RemoveDesiredBridgeBuyCanceled event of the myBuys control
    ''' </summary>
    ''' <param name="sender">The object raising the event.</param>
    ''' <param name="args">The arguments stating the removal that was canceled.</param>
    ''' <remarks></remarks>
    Private Sub myBuys_RemoveItemCanceled(ByVal sender As Object, ByVal args As ModifyListCanceledEventArgs(Of Integer)) _
      Handles myBuys.RemoveItemCanceled
      RaiseEvent RemoveDesiredBridgeBuyCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Handles the CreateNewItem event
    ''' </summary>
    ''' <param name="forList">The control that raised the event</param>
    ''' <param name="item">The item to create</param>
    ''' <remarks></remarks>
    Private Sub myBuys_CreateNewItem(ByVal forList As Object, ByRef item As Integer) _
      Handles myBuys.CreateNewItem
      ' Buys can only be added as explicit values, never through a new-item request from the list.
      Throw New ApplicationError("Cannot create desired bridge buy options using the list.")
    End Sub

#Region "allBridgeSubopts Ignored List to TechnologySuboption Collection Modification Handling"

    ''' <summary>
    ''' Handles the AddingItem event of the allBridgeSubopts Ignored List to TechnologySuboption Collection 
    ''' control
    ''' </summary>
    ''' <param name="sender">The control that raised the event</param>
    ''' <param name="args">The arguments describing the event</param>
    ''' <remarks>This is a handler for the adding of allBridgeSubopts Ignored list to TechnologySuboption 
    ''' collection to an InitialYear in an event handler.  It propagates the 
    ''' event for objects interested in handling a value insertion attempt.</remarks>
    Private Sub allBridgeSubopts_AddingItem(ByVal sender As Object, _
                                             ByVal args As ModifyingListEventArgs(Of TechnologySuboption)) _
      Handles allBridgeSubopts.AddingItem
      args.Context = "Addition of " & args.Item.GetTypeAndIDString & " to " & GetTypeAndIDString() & "."
      RaiseEvent AddingSuboptionVariant(Me, args)
    End Sub

    ''' <summary>
    ''' Handles the AfterAddingItem event of the allBridgeSubopts Ignored List to TechnologySuboption 
    ''' Collection control
    ''' </summary>
    ''' <param name="sender">The control that raised the event</param>
    ''' <param name="args">The arguments describing the event</param>
    ''' <remarks>This is a handler for the adding allBridgeSubopts Ignored list to TechnologySuboption 
    ''' Collection in an event handler. It forwards
    ''' the event to indicate to other objects that are watching that the Ignored List to Bridge Variant list insertion is pending 
    ''' after all other handlers have had their chance to stop the insertion.</remarks>
    Private Sub allBridgeSubopts_AfterAddingItem(ByVal sender As Object, _
                                                  ByVal args As ModifyingListEventArgs(Of TechnologySuboption)) _
      Handles allBridgeSubopts.AfterAddingItem
      RaiseEvent AfterAddingSuboptionVariant(Me, args)
    End Sub

    ''' <summary>
    ''' Handles the AddedItem event of the allBridgeSubopts Ignored List to TechnologySuboption Collection 
    ''' control
    ''' </summary>
    ''' <param name="sender">The control that raised the event</param>
    ''' <param name="args">The arguments describing the event</param>
    ''' <remarks>This is a handler for the adding allBridgeSubopts Ignored list to TechnologySuboption 
    ''' collection in an event handler.  It creates the undo pack for controlling changes to the list after 
    ''' adding an ignored sub-element and then forwards the event to indicate to other objects 
    ''' that are watching that the growth has been added.</remarks>
    Private Sub allBridgeSubopts_AddedItem(ByVal sender As Object, _
                                            ByVal args As ModifiedListEventArgs(Of TechnologySuboption)) _
      Handles allBridgeSubopts.AddedItem
      RaisePropertyChanged("AllBridgeSuboptions")
      Dim undo As IUndoPack = allBridgeSubopts.LastUndoPack
      ' This follows the same pack rule as the buy list: a fresh pack only when a listener exists.
      If undo Is Nothing AndAlso AddedSuboptionVariantEvent IsNot Nothing Then undo = New UndoPack(String.Empty)
      If undo IsNot Nothing Then
        undo.Add(New UndoableListInsert(Of TechnologySuboption)(allBridgeSubopts, args.Item, args.Index,
                                                                "Add " & args.Item.GetTypeAndIDString() & " to " & GetTypeAndIDString() & "."))
        RaiseEvent AddedSuboptionVariant(Me, New ModifiedListWithUndoEventArgs(Of TechnologySuboption)(args, undo))
      End If
    End Sub

    ''' <summary>
    ''' Handles the AddItemCanceled event of the allBridgeSubopts Ignored List to TechnologySuboption 
    ''' Collection control
    ''' </summary>
    ''' <param name="sender">The object raising the event.</param>
    ''' <param name="args">The arguments stating the addition that was canceled.</param>
    ''' <remarks>This method reports to listeners of allBridgeSubopts Ignored list to TechnologySuboption 
    ''' being canceled.</remarks>
    Private Sub allBridgeSubopts_AddItemCanceled(ByVal sender As Object, _
                                                  ByVal args As ModifyListCanceledEventArgs(Of TechnologySuboption)) _
      Handles allBridgeSubopts.AddItemCanceled
      RaiseEvent AddSuboptionVariantCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Handles the RemovingItem event of the allBridgeSubopts Ignored List to TechnologySuboption Collection control
    ''' </summary>
    ''' <param name="sender">The control that raised the event</param>
    ''' <param name="args">The arguments describing the event</param>
    ''' <remarks>This is a handler for the removing allBridgeSubopts Ignored list to TechnologySuboption 
    ''' collection in an event handler.  It propagates the 
    ''' event for objects interested in handling a value removal attempt.</remarks>
    Private Sub allBridgeSubopts_RemovingItem(ByVal sender As Object, _
                                               ByVal args As ModifyingListEventArgs(Of TechnologySuboption)) _
      Handles allBridgeSubopts.RemovingItem
      ' With no listener, the removal proceeds without building the context text.
      If RemovingSuboptionVariantEvent Is Nothing Then Exit Sub
      args.Context = "Removal of " & args.Item.GetTypeAndIDString & " from " & GetTypeAndIDString() & "."
      RaiseEvent RemovingSuboptionVariant(Me, args)
    End Sub

    ''' <summary>
    ''' Handles the AfterRemovingItem event of the TechnologySuboption Collection control
    ''' </summary>
    ''' <param name="sender">The control that raised the event</param>
    ''' <param name="args">The arguments describing the event</param>
    ''' <remarks>This is a handler for allBridgeSubopts Ignored list to TechnologySuboption 
    ''' Collection in an event handler.  It propagates the event for objects 
    ''' interested in handling a value removal attempt.</remarks>
    Private Sub allBridgeSubopts_AfterRemovingItem(ByVal sender As Object, _
                                                    ByVal args As ModifyingListEventArgs(Of TechnologySuboption)) _
      Handles allBridgeSubopts.AfterRemovingItem
      RaiseEvent AfterRemovingSuboptionVariant(Me, args)
    End Sub

    ''' <summary>
    ''' Handles the RemovedItem event of the allBridgeSubopts Ignored List to TechnologySuboption Collection control
    ''' </summary>
    ''' <param name="sender">The control that raised the event</param>
    ''' <param name="args">The arguments describing the event</param>
    ''' <remarks>This is a handler for removing allBridgeSubopts Ignored list to TechnologySuboption 
    ''' Collection in an event handler.  It creates the undo pack used to undo the modification to the 
    ''' list and forwards the event for objects interested in handling a value removal attempt.</remarks>
    Private Sub allBridgeSubopts_RemovedItem(ByVal sender As Object, _
                                              ByVal args As ModifiedListEventArgs(Of TechnologySuboption)) _
      Handles allBridgeSubopts.RemovedItem
      RaisePropertyChanged("AllBridgeSuboptions")
      Dim undo As IUndoPack = allBridgeSubopts.LastUndoPack
      If undo Is Nothing AndAlso RemovedSuboptionVariantEvent IsNot Nothing Then undo = New UndoPack(String.Empty)
      If undo IsNot Nothing Then
        undo.Add(New CheckedUndoableListRemove(Of TechnologySuboption)(allBridgeSubopts, args.Item, args.Index,
                                                                       "Remove " & args.Item.GetTypeAndIDString() & " from " & GetTypeAndIDString() & "."))
        RaiseEvent RemovedSuboptionVariant(Me, New ModifiedListWithUndoEventArgs(Of TechnologySuboption)(args, undo))
      End If
    End Sub

    ''' <summary>
    ''' Handles the RemoveItemCanceled event of the allBridgeSubopts Ignored List to TechnologySuboption 
    ''' Collection control
    ''' </summary>
    ''' <param name="sender">The object raising the event.</param>
    ''' <param name="args">The arguments stating the removal that was canceled.</param>
    ''' <remarks>This method reports to listeners of allBridgeSubopts Ignored list to TechnologySuboption 
    ''' being canceled.</remarks>
    Private Sub allBridgeSubopts_RemoveItemCanceled(ByVal sender As Object, _
                                                     ByVal args As ModifyListCanceledEventArgs(Of TechnologySuboption)) _
      Handles allBridgeSubopts.RemoveItemCanceled
      RaiseEvent RemoveSuboptionVariantCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Handles the MovingItem event of Ignored List to Bridge Variant collection control
    ''' </summary>
    ''' <param name="sender">The control that raised the event</param>
    ''' <param name="args">The arguments describing the event</param>
    ''' <remarks>This is a handler for moving Ignored List to Bridge Variant list an item in an event handler.  It 
    ''' propagates the event for objects interested in handling a value removal attempt.</remarks>
    Private Sub allBridgeSubopts_MovingItem(ByVal sender As Object, _
                                             ByVal args As MovingListItemEventArgs(Of TechnologySuboption)) _
      Handles allBridgeSubopts.MovingItem
      ' With no listener, the move proceeds without building the context text.
      If MovingSuboptionVariantEvent Is Nothing Then Exit Sub
      args.Context = "Move of " & args.Item.GetTypeAndIDString & " in " & GetTypeAndIDString() & " from index " &
                     args.Index & " to " & args.NewIndex & "."
      RaiseEvent MovingSuboptionVariant(Me, args)
    End Sub

    ''' <summary>
    ''' Handles the AfterMovingItem event of Ignored List to Bridge Variant list
    ''' </summary>
    ''' <param name="sender">The control that raised the event</param>
    ''' <param name="args">The arguments describing the event</param>
    ''' <remarks>This is a handler for the moving Ignored List to Bridge VariantBridgeInitialYear list 
    ''' in an event handler. It forwards the event to indicate to other objects that are watching that the
    ''' allBridgeSubopts Ignored list to TechnologySuboption move is pending after all other handlers have had their
    ''' chance to stop the addition.</remarks>
    Private Sub allBridgeSubopts_AfterMovingItem(ByVal sender As Object, _
                                                  ByVal args As MovingListItemEventArgs(Of TechnologySuboption)) _
      Handles allBridgeSubopts.AfterMovingItem
      RaiseEvent AfterMovingSuboptionVariant(Me, args)
    End Sub

    ''' <summary>
    ''' Handles the MovedItem event of the allBridgeSubopts Ignored List to TechnologySuboption Collection 
    ''' control
    ''' </summary>
    ''' <param name="sender">The control that raised the event</param>
    ''' <param name="args">The arguments describing the event</param>
    ''' <remarks>This is a handler for moving allBridgeSubopts Ignored list to TechnologySuboption 
    ''' Collection in an event handler.  It creates the undo pack used to undo the modification to the 
    ''' list and forwards the event for objects interested in handling a value removal attempt.</remarks>
    Private Sub allBridgeSubopts_MovedItem(ByVal sender As Object, _
                                            ByVal args As MovedListItemEventArgs(Of TechnologySuboption)) _
      Handles allBridgeSubopts.MovedItem
      RaisePropertyChanged("AllBridgeSuboptions")
      ' The move undo is built only when a listener is attached; otherwise no undo step exists for
      ' the move.
      If MovedSuboptionVariantEvent IsNot Nothing Then
        Dim undo As IUndoPack = CreateComplementaryMethodUndoForMove(Me, allBridgeSubopts, args)
        RaiseEvent MovedSuboptionVariant(Me, New MovedListItemWithUndoEventArgs(Of TechnologySuboption)(args, undo))
      End If
    End Sub

    ''' <summary>
    ''' Handles the MoveItemCanceled event of the allBridgeSubopts Ignored List to TechnologySuboption 
    ''' Collection control
    ''' </summary>
    ''' <param name="sender">The object raising the event.</param>
    ''' <param name="args">The arguments stating the move that was canceled.</param>
    ''' <remarks>This method reports to listeners of allBridgeSubopts Ignored list to TechnologySuboption 
    ''' being canceled.</remarks>
    Private Sub allBridgeSubopts_MoveItemCanceled(ByVal sender As Object, _
                                                   ByVal args As MoveListItemCanceledEventArgs(Of TechnologySuboption)) _
      Handles allBridgeSubopts.MoveItemCanceled
      RaiseEvent MoveSuboptionVariantCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Handles the CreateNewItem event
    ''' </summary>
    ''' <param name="forList">The control that raised the event</param>
    ''' <param name="item">The item to create</param>
    ''' <remarks></remarks>
    Private Sub allBridgeSubopts_CreateNewItem(ByVal forList As Object, ByRef item As TechnologySuboption) _
      Handles allBridgeSubopts.CreateNewItem
      ' Variants come only from GenerateBridgeSuboptions, never from a new-item request on the
      ' list.
      Throw New ApplicationError("The BridgeSuboptionManager cannot create new suboption variants via the collection.")
    End Sub

#End Region

    ''' <summary>
    ''' Buys longer than the periods left after the new date are dropped.
    ''' </summary>
    Private Sub me_ChangedUnsupportabilityDate(sender As BridgeSuboptionManager, args As ModifiedValueWithUndoEventArgs(Of Date)) _
        Handles Me.ChangedUnsupportabilityDate
      Dim transf As ITimeframeProvider = mySubopt.InnerTimeProvider
      ' This counts from args.NewValue, the incoming date, in the suboption's own time units.
      Dim maxBuy As Integer = transf.NumTimeIntervals(args.NewValue, transf.EndDate, True)
      Dim i As Integer = 0
      ' The index only advances when nothing is removed, because RemoveAt shifts the later items
      ' down. With buys 1, 3, 5 and a new maximum of 3, only 5 is removed.
      While i < myBuys.Count
        If myBuys(i) > maxBuy Then
          myBuys.RemoveAt(i)
        Else
          i = i + 1
        End If
      End While
    End Sub

    ''' <summary>
    ''' Creates an instance of this type.
    ''' </summary>
    ''' <param name="forSubopt">The suboption that will serve as the template for variants being
    ''' created.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal forSubopt As TechnologySuboption, ByVal forCostCon As Constraint)
      MyBase.New(String.Empty, True, True)
      mySubopt = forSubopt
      myCostCon = forCostCon
      ' myBuys must exist before DiscoverUnsupportabilityDate runs on the next line, because a
      ' date change reaches me_ChangedUnsupportabilityDate, which walks myBuys.
      myBuys = New ObservableBindingListWithUndo(Of Integer)(mySubopt.InnerTimeProvider.NumTimeIntervals,
                                                             SortType.Default)
      ' This runs here as well as inside DiscoverExistingBridgeVariants, because that method
      ' returns before discovering the date when the suboption has no variants.
      DiscoverUnsupportabilityDate(Nothing)
      DiscoverExistingBridgeVariants()
      ' The original probabilities are snapshotted once, at construction, from the suboption's
      ' custom values only.
      _origImpProbs = New Dictionary(Of Date, Double)(mySubopt.CustomImplementabilityProbabilities)
      _origUseProbs = New Dictionary(Of Date, Double)(mySubopt.CustomUsabilityProbabilities)
    End Sub

    ''' <summary>
    ''' Copies the specified <see cref="BridgeSuboptionManager"/> to create a new instance.  A complete Clone
    ''' is created if <paramref name="copyUID"/> is true, then the UID of the <paramref name="copy"/> is 
    ''' preserved in the clone, otherwise the clone preserves only the type ID.
    ''' </summary>
    ''' <param name="copy">The object to be copied</param>
    ''' <param name="copyUID">A flags indicating whether to copy the UID (true) or to ignore it (false)</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal copy As BridgeSuboptionManager, Optional ByVal copyUID As Boolean = False)
      MyBase.New(copy, copyUID)
      ' The copy shares the same suboption object and takes the date straight from the field, so
      ' no date-change events fire and no discovery runs. The buys are copied into a new list of
      ' their own.
      mySubopt = copy.mySubopt
      myCostCon = copy.myCostCon
      _origImpProbs = New Dictionary(Of Date, Double)(copy._origImpProbs)
      _origUseProbs = New Dictionary(Of Date, Double)(copy._origUseProbs)
      _unsupDate = copy._unsupDate
      myBuys = New ObservableBindingListWithUndo(Of Integer)(copy.myBuys, SortType.Default)
    End Sub

  End Class
End Namespace

' Part of a microgrid design option: shared log message prototypes, bulk clearing of its component
' collections, and factories that create components under unique temporary names. It also holds an
' undo pack that drops the cached non-taboo realizations, and several taboo filters. Each filter
' casts the realization to MicrogridDesignOptionRealization, returns False for any other type, and
' returns True when the realization breaks its rule. The rules are: incomplete or orphaned paths,
' generators with no selected tank, and selected tanks that no selected generator uses.
' FixedPieces keeps the specifications of fixed components and the node, insertion and
' thermal-load collections, and answers membership, specification and bounds queries over them.
Imports MDT.EntityCollectionExtensions
Imports MDT.MDTEntityExtensions
Imports System.Reflection
Imports System.ComponentModel
Imports Common
Imports Common.Entities
Imports Common.Collections
Imports Common.Util
Imports Common.Identified
Imports Common.Databinding
Imports Common.Units
Imports Common.Undoing
Imports Common.Logging

Partial Public Class MicrogridDesignOption
  Inherits MicrogridEntity
  Implements IOptionalEntity
  Implements IComplexOption

  ''' <summary>
  ''' Message prototypes are registered in this logger, keyed by the integer ERRS codes, by the
  ''' shared constructor.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(MicrogridDesignOption), False)
  ''' <summary>
  ''' Reflected once per type: the public parameterless property named by COLOR_TAG, or Nothing if
  ''' there is no such property.
  ''' </summary>
  Private Shared ReadOnly COLOR_PROP As PropertyInfo = GetType(MicrogridDesignOption).GetProperty(COLOR_TAG, Type.EmptyTypes)


  ''' <summary>
  ''' Clears all nine component collections, passing the same undo pack to each Clear so the changes
  ''' are recorded together rather than as separate undo steps.
  ''' </summary>
  Private Sub ClearAllItems(ByVal undos As IUndoPack)
    myBusOpts.Clear(undos)
    myDieselTanks.Clear(undos)
    myPropaneTanks.Clear(undos)
    myInsertions.Clear(undos)
    myLines.Clear(undos)
    myNodes.Clear(undos)
    mySwitches.Clear(undos)
    myTransformers.Clear(undos)
    myThermalLoads.Clear(undos)
  End Sub

  ''' <summary>
  ''' Runs once, before the type is first used, so the prototypes exist before any instance logs.
  ''' Each message takes two format arguments: this option's type and name, and its owner's type and
  ''' name. The entity-type assertion comes after all prototypes are registered.
  ''' </summary>
  Shared Sub New()
    LOGENTMGR.Prototype(ERRS.NO_REALIZATIONS) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
      "{0} of {1} does not have any allowed realizations.",
      "There must be a minimum of 1 realization allowed for a microgrid design option.  Without at least 1, there is no way for the solver to account it.  Generally, there should be at least 2 in order that the option really does represent a search ""option"".",
      New String() {"The type and name of this microgrid option.", "The type and name of the owner of this microgrid option."})
    LOGENTMGR.Prototype(ERRS.EMPTY_OPTION) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
      "{0} of {1} does not have any components.",
      "There must be a minimum of 1 component defined within a microgrid design option.  Without at least 1, no realizations can be formulated and there is nothing to do.",
      New String() {"The type and name of this microgrid option.", "The type and name of the owner of this microgrid option."})
    ' Logged as a warning, not an error: one realization is allowed and makes the option a
    ' constant in the search.
    LOGENTMGR.Prototype(ERRS.ONLY_1_REALIZATION) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning,
      "{0} of {1} has only 1 allowed realization.",
      "Generally, there should be at least 2 realizations in a design option in order that it really does represent a search ""option"".  With only 1, the option is treated as a constant in the search." &
      Environment.NewLine & Environment.NewLine &
      "If this is the intent, you can safely ignore this message.  Otherwise, consider making the features of the allowed realization part of the fixed components of the microgrid.",
      New String() {"The type and name of this microgrid option.", "The type and name of the owner of this microgrid option."})
    ' Logged at information level, since clearing the taboo realizations is an expected result of
    ' a resolve failure.
    LOGENTMGR.Prototype(ERRS.RESOLVE_FAIL_CLEARING_REALS) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Information,
      "{0} of {1} is clearing all taboo realizations due to the failure to resolve all references.",
      "The taboo realizations are no longer sensible if a failure to resolve references occurred b/c they are references to names within the enumeration.  The enumeration will proceed differently if the details of the option assets are different.",
      New String() {"The type and name of this microgrid option.", "The type and name of the owner of this microgrid option."})
    LOGENTMGR.AssertEntityType(GetType(MicrogridDesignOption))
  End Sub

  ''' <summary>
  ''' Creates an option in the given microgrid with an empty name.
  ''' </summary>
  Public Sub New(ByVal mg As Microgrid)
    Me.New(mg, String.Empty)
  End Sub

  ''' <summary>
  ''' The copy belongs to the same microgrid as the source; its UID is copied only when copyUID is
  ''' True.
  ''' </summary>
  Public Sub New(ByVal copy As MicrogridDesignOption, Optional copyUID As Boolean = False)
    Me.New(copy, copy.Microgrid, copyUID)
  End Sub

  Private ReadOnly Property NewTempLine As Line
    Get
      ' Each read builds a new Line whose name is generated from the "Line" base, starting at 1
      ' and checked against myLines, so it does not clash with existing lines. The sibling
      ' properties below follow the same pattern for their own collections.
      Return New Line(Me.Microgrid, Common.Identified.UtilFuncs.GenerateTempName(Of Line)("Line", 1, myLines, False, False))
    End Get
  End Property

  Private ReadOnly Property NewTempNode As Node
    Get
      Return New Node(Me.Microgrid, Common.Identified.UtilFuncs.GenerateTempName(Of Node)("Node", 1, myNodes, False, False))
    End Get
  End Property

  Private ReadOnly Property NewBusOption As BusDesignOption
    Get
      ' Bus options are not created directly; creation is delegated to OnCreateBusOption.
      Return OnCreateBusOption()
    End Get
  End Property

  Private ReadOnly Property NewTempTransformer As Transformer
    Get
      Return New Transformer(Me.Microgrid, Common.Identified.UtilFuncs.GenerateTempName(Of Transformer)("Transformer", 1, myTransformers, False, False))
    End Get
  End Property

  Private ReadOnly Property NewTempSwitch As [Switch]
    Get
      Return New [Switch](Me.Microgrid, Common.Identified.UtilFuncs.GenerateTempName(Of [Switch])("Switch", 1, mySwitches, False, False))
    End Get
  End Property

  Private ReadOnly Property NewTempThermalLoad As ThermalLoad
    Get
      Return New ThermalLoad(Me.Microgrid, Common.Identified.UtilFuncs.GenerateTempName(Of ThermalLoad)("Thermal Load", 1, myThermalLoads, False, False))
    End Get
  End Property

  Private ReadOnly Property NewTempDieselTank As DieselTank
    Get
      Return New DieselTank(Me.Microgrid, Common.Identified.UtilFuncs.GenerateTempName(Of DieselTank)("Diesel Tank", 1, myDieselTanks, False, False))
    End Get
  End Property

  Private ReadOnly Property NewTempPropaneTank As PropaneTank
    Get
      Return New PropaneTank(Me.Microgrid, Common.Identified.UtilFuncs.GenerateTempName(Of PropaneTank)("Propane Tank", 1, myPropaneTanks, False, False))
    End Get
  End Property

  Private ReadOnly Property NewTempInsertion As MicrogridDesignOptionNodeInsertion
    Get
      Return New MicrogridDesignOptionNodeInsertion(Me.Microgrid, Common.Identified.UtilFuncs.GenerateTempName(Of MicrogridDesignOptionNodeInsertion)("Node Insertion", 1, myInsertions, False, False))
    End Get
  End Property

  ''' <summary>
  ''' Undo pack that sets _cachedNonTabooReals to Nothing before undoing or redoing. Without this,
  ''' the cache would still reflect the filter state from before the undo or redo, and the next read
  ''' would return stale realizations.
  ''' </summary>
  Private Class TabooFilterUndoPack
    Inherits UndoPack

    Private ReadOnly _mdo As MicrogridDesignOption

    Public Overrides Function Undo() As Boolean
      _mdo._cachedNonTabooReals = Nothing
      Return MyBase.Undo()
    End Function

    Public Overrides Function Redo() As Boolean
      _mdo._cachedNonTabooReals = Nothing
      Return MyBase.Redo()
    End Function

    Public Sub New(ByVal mdo As MicrogridDesignOption, Optional desc As String = "", Optional behav As ICompoundUndoable.BehaviorType = ICompoundUndoable.BehaviorType.Sequential)
      MyBase.New(desc, behav)
      _mdo = mdo
    End Sub

  End Class

  ''' <summary>
  ''' Marks a realization whose paths are incomplete, or which has assets that lie on no complete
  ''' path, even when other design options are taken into account.
  ''' </summary>
  Public Class IncompletePathTabooFilter
    Inherits BasicTabooFilter

    Default Public Overrides ReadOnly Property Test(ByVal real As IComplexOptionRealization) As Boolean
      Get
        Dim mgReal = TryCast(real, MicrogridDesignOptionRealization)
        ' Non-microgrid realizations and the empty realization are never marked by this filter.
        If mgReal Is Nothing Then Return False
        If real.IsTheEmptyRealization Then Return False

        ' Any single incomplete path in this realization is enough to mark it.
        Dim paths = mgReal.BuildAllPaths()
        For Each pth As Path In paths
          If Not IsCompletePath(mgReal, pth) Then Return True
        Next

        ' Orphans are assets of this realization that lie on none of its own paths. They may still
        ' be valid if they connect through assets of other options.
        Dim orphans = mgReal.FindAssetsNotInPaths(paths)
        If orphans.Count > 0 Then
          Dim thisOpt = real.[Option]
          Dim allOpts = mgReal.Microgrid.DesignOptions
          ' Sized one less than the option count because this option is skipped. The other
          ' options' paths are then built together with this realization.
          Dim otherOpts As New Common.Collections.List(Of MicrogridDesignOption)(allOpts.Count - 1)
          For Each mdo As MicrogridDesignOption In allOpts
            If mdo IsNot thisOpt Then otherOpts.Add(mdo)
          Next
          Dim otherPaths = mgReal.Microgrid.BuildAllPaths(otherOpts, New MicrogridDesignOptionRealization() {mgReal})
          ' After removal, only assets that are on no complete path anywhere remain; any such
          ' asset marks the realization.
          RemoveAssetsFoundInPaths(orphans, mgReal, otherPaths)
          If orphans.Count > 0 Then Return True
        End If

        Return False
      End Get
    End Property

    ''' <summary>
    ''' Removes from orphans every asset that appears on at least one complete path. Matches are
    ''' collected first and removed afterwards, so orphans is not changed while it is being
    ''' enumerated. An asset found on two paths is added to found twice, and its second Remove finds
    ''' nothing.
    ''' </summary>
    Private Sub RemoveAssetsFoundInPaths(ByVal orphans As ICollection(Of IEntity), ByVal real As MicrogridDesignOptionRealization, ByVal pths As IEnumerable(Of Path))
      Dim found As New Common.Collections.List(Of IEntity)(orphans.Count)
      For Each orphan As IEntity In orphans
        For Each pth As Path In pths
          If pth.Contains(orphan) AndAlso IsCompletePath(real, pth) Then
            found.Add(orphan)
          End If
        Next
      Next
      For Each ent As IEntity In found
        orphans.Remove(ent)
      Next
    End Sub

    ''' <summary>
    ''' A path is complete only if it has both endpoints and neither endpoint is null. An endpoint
    ''' with no specification is allowed, but one with a null specification is not. Every asset on
    ''' the path must have a non-null specification. For example, two unspecified nodes joined by a
    ''' line with a null specification give False.
    ''' </summary>
    Private Shared Function IsCompletePath(ByVal mgReal As MicrogridDesignOptionRealization, ByVal pth As Path) As Boolean
      If Not pth.HasNode1 OrElse Not pth.HasNode2 Then Return False
      If DirectCast(pth.Node1, INullable).IsNull OrElse DirectCast(pth.Node2, INullable).IsNull Then Return False

      Dim spec1 = mgReal.FindSpecification(pth.Node1)
      Dim spec2 = mgReal.FindSpecification(pth.Node2)
      ' A Nothing specification is tolerated for endpoints, unlike for the path's assets below.
      If spec1 IsNot Nothing AndAlso spec1.IsNull Then Return False
      If spec2 IsNot Nothing AndAlso spec2.IsNull Then Return False

      For Each asset As IEntity In pth.AllAssets
        Dim spec = mgReal.FindSpecification(asset)
        If spec Is Nothing OrElse spec.IsNull Then Return False
      Next

      Return True
    End Function

    Public Sub New()
      MyBase.New("Incomplete Path")
    End Sub

  End Class

  ''' <summary>
  ''' Marks a realization in which any selected diesel generator, in any bus realization, has none
  ''' of its tanks selected. A generator whose Tanks list is empty leaves hasTank False, so it marks
  ''' the realization too.
  ''' </summary>
  Public Class TanklessDieselGeneratorTabooFilter
    Inherits BasicTabooFilter

    Public Sub New()
      MyBase.New("")
    End Sub

    Default Public Overrides ReadOnly Property Test(ByVal real As IComplexOptionRealization) As Boolean
      Get
        Dim mgReal = TryCast(real, MicrogridDesignOptionRealization)
        If mgReal Is Nothing Then Return False

        For Each busReal As BusDesignOptionRealization In mgReal.BusRealizations
          For Each genKvp As KeyValuePair(Of DieselGenerator, DieselGeneratorSpec) In busReal.DieselGeneratorSelections
            If Not genKvp.Value.IsNull Then
              Dim hasTank As Boolean = False
              For Each tank As DieselTank In genKvp.Key.Tanks
                ' The indexer assumes every tank listed on a generator is a key in this
                ' realization's DieselTankSelections.
                If Not mgReal.DieselTankSelections(tank).IsNull Then
                  hasTank = True
                  Exit For
                End If
              Next
              If Not hasTank Then Return True
            End If
          Next
        Next

        Return False
      End Get
    End Property

  End Class

  ''' <summary>
  ''' Propane counterpart of the diesel filter: any selected propane generator without a selected
  ''' tank marks the realization.
  ''' </summary>
  Public Class TanklessPropaneGeneratorTabooFilter
    Inherits BasicTabooFilter

    Public Sub New()
      MyBase.New("")
    End Sub

    Default Public Overrides ReadOnly Property Test(ByVal real As IComplexOptionRealization) As Boolean
      Get
        Dim mgReal = TryCast(real, MicrogridDesignOptionRealization)
        If mgReal Is Nothing Then Return False

        For Each busReal As BusDesignOptionRealization In mgReal.BusRealizations
          For Each genKvp As KeyValuePair(Of PropaneGenerator, PropaneGeneratorSpec) In busReal.PropaneGeneratorSelections
            If Not genKvp.Value.IsNull Then
              Dim hasTank As Boolean = False
              For Each tank As PropaneTank In genKvp.Key.Tanks
                If Not mgReal.PropaneTankSelections(tank).IsNull Then
                  hasTank = True
                  Exit For
                End If
              Next
              If Not hasTank Then Return True
            End If
          Next
        Next

        Return False
      End Get
    End Property

  End Class

  ''' <summary>
  ''' Marks a realization that selects a diesel tank that no selected diesel generator lists among
  ''' its tanks. This is the reverse check of TanklessDieselGeneratorTabooFilter.
  ''' </summary>
  Public Class UnusedDieselTanksTabooFilter
    Inherits BasicTabooFilter

    Public Sub New()
      MyBase.New("")
    End Sub

    Default Public Overrides ReadOnly Property Test(ByVal real As IComplexOptionRealization) As Boolean
      Get
        Dim mgReal = TryCast(real, MicrogridDesignOptionRealization)
        If mgReal Is Nothing Then Return False

        For Each tankKvp As KeyValuePair(Of DieselTank, DieselTankSpec) In mgReal.DieselTankSelections
          If Not tankKvp.Value.IsNull Then
            Dim isUsed As Boolean = False
            For Each busReal As BusDesignOptionRealization In mgReal.BusRealizations
              For Each genKvp As KeyValuePair(Of DieselGenerator, DieselGeneratorSpec) In busReal.DieselGeneratorSelections
                If Not genKvp.Value.IsNull AndAlso genKvp.Key.Tanks.Contains(tankKvp.Key) Then
                  isUsed = True
                  Exit For
                End If
              Next
              ' Leaves the bus loop as soon as one generator using the tank is found; the inner
              ' Exit For only left the generator loop.
              If isUsed Then Exit For
            Next
            If Not isUsed Then Return True
          End If
        Next

        Return False
      End Get
    End Property

  End Class

  ''' <summary>
  ''' Propane counterpart: a selected propane tank used by no selected propane generator marks the
  ''' realization.
  ''' </summary>
  Public Class UnusedPropaneTanksTabooFilter
    Inherits BasicTabooFilter

    Public Sub New()
      MyBase.New("")
    End Sub

    Default Public Overrides ReadOnly Property Test(ByVal real As IComplexOptionRealization) As Boolean
      Get
        Dim mgReal = TryCast(real, MicrogridDesignOptionRealization)
        If mgReal Is Nothing Then Return False

        For Each tankKvp As KeyValuePair(Of PropaneTank, PropaneTankSpec) In mgReal.PropaneTankSelections
          If Not tankKvp.Value.IsNull Then
            Dim isUsed As Boolean = False
            For Each busReal As BusDesignOptionRealization In mgReal.BusRealizations
              For Each genKvp As KeyValuePair(Of PropaneGenerator, PropaneGeneratorSpec) In busReal.PropaneGeneratorSelections
                If Not genKvp.Value.IsNull AndAlso genKvp.Key.Tanks.Contains(tankKvp.Key) Then
                  isUsed = True
                  Exit For
                End If
              Next
              If isUsed Then Exit For
            Next
            If Not isUsed Then Return True
          End If
        Next

        Return False
      End Get
    End Property

  End Class

#Region " Fixed Pieces "

  Partial Public Class FixedPieces

    ''' <summary>
    ''' Specifications of fixed components, keyed by component UID. The numbers are initial
    ''' capacities only.
    ''' </summary>
    Public ReadOnly Property Lines As UIDDictionary(Of Line, LineSpec) = New UIDDictionary(Of Line, LineSpec)(20)
    Public ReadOnly Property Switches As UIDDictionary(Of [Switch], SwitchSpec) = New UIDDictionary(Of [Switch], SwitchSpec)(5)
    Public ReadOnly Property Transformers As UIDDictionary(Of Transformer, TransformerSpec) = New UIDDictionary(Of Transformer, TransformerSpec)(5)
    Public ReadOnly Property DieselTanks As UIDDictionary(Of DieselTank, DieselTankSpec) = New UIDDictionary(Of DieselTank, DieselTankSpec)(5)
    Public ReadOnly Property PropaneTanks As UIDDictionary(Of PropaneTank, PropaneTankSpec) = New UIDDictionary(Of PropaneTank, PropaneTankSpec)(5)

    ''' <summary>
    ''' These three collections are assigned from outside rather than created here. They are read by
    ''' ContainsAsset and, for nodes and thermal loads, by ComputeBounds.
    ''' </summary>
    Public Property Nodes As IReadOnlyKeyedCollection(Of Guid, Node) 'Not really fixed, but need a place to keep the reference
    Public Property Insertions As IReadOnlyList(Of MicrogridDesignOptionNodeInsertion)
    Public Property ThermalLoads As IReadOnlyKeyedCollection(Of Guid, ThermalLoad)

    ''' <summary>
    ''' True if the asset is found in any of the eight groups: the five specification dictionaries'
    ''' keys plus nodes, insertions and thermal loads.
    ''' </summary>
    Public Function ContainsAsset(Of AssetT As IUniquelyIdentified)(asset As AssetT) As Boolean
      Return FindAsset(asset, Switches.Keys, Transformers.Keys, Lines.Keys, DieselTanks.Keys, ThermalLoads, Nodes,
                       Insertions, PropaneTanks.Keys)
    End Function

    ''' <summary>
    ''' Linear scan that compares keys by reference identity, not UID. Only the five specification
    ''' dictionaries are searched, so nodes, insertions and thermal loads always give Nothing, as
    ''' does any object that is not ISpecifiedBase.
    ''' </summary>
    Public Function FindSpecification(forItem As Object) As Specification
      Dim spdInst = TryCast(forItem, ISpecifiedBase)
      If spdInst Is Nothing Then Return Nothing

      For Each kvp In Lines
        If kvp.Key Is spdInst Then Return kvp.Value
      Next

      For Each kvp In Switches
        If kvp.Key Is spdInst Then Return kvp.Value
      Next

      For Each kvp In Transformers
        If kvp.Key Is spdInst Then Return kvp.Value
      Next

      For Each kvp In DieselTanks
        If kvp.Key Is spdInst Then Return kvp.Value
      Next

      For Each kvp In PropaneTanks
        If kvp.Key Is spdInst Then Return kvp.Value
      Next

      Return Nothing
    End Function

    ''' <summary>
    ''' Bounds are computed over transformers, switches, both tank kinds, nodes and thermal loads;
    ''' lines and insertions are not passed in.
    ''' </summary>
    Public Overridable Function ComputeBounds() As RectangleF
      Return UtilFuncs.ComputeBounds(
        Transformers.Keys, Switches.Keys, DieselTanks.Keys, Nodes, ThermalLoads, PropaneTanks.Keys)
    End Function


  End Class

#End Region 'FixedPieces

End Class

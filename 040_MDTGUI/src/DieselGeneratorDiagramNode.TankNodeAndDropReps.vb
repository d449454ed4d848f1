' Supplies the diagram drag-and-drop types for diesel generators and diesel tanks, plus their
' shared base class and a base for fossil generator nodes. A drop rep's DoDrop creates a new
' entity when it lands on empty diagram space. When it lands on an existing object, it calls that
' node's ExecuteDrop overload for the rep's type, found by reflection. Drop validity works the
' same way: IsDropEffectAllowed calls the target node's IsDropEffectAllowed overload whose first
' parameter is the concrete rep type, and a node label is first redirected to its owning node.
' DieselTankDiagramNode keeps its label, specification and position in step with its DieselTank
' through WithEvents handlers.
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports Northwoods.Go

'*****************************************************************************************************************
' DIESEL GENERATOR DROP REP
'*****************************************************************************************************************
Public Class DieselGeneratorDropRep
    Inherits MDT.GUI.DroppableDiagramItemRep

    ''' <summary>
    ''' Read-only auto-property set only by the two-argument constructor; it is Nothing when the rep
    ''' is built from a name alone, and MakeItem then assigns Nothing as the baseline.
    ''' </summary>
    Public ReadOnly Property InitialBaselineSpec() As DieselGeneratorSpec

    ''' <summary>
    ''' Holds a one-element array with the same spec as the baseline, or Nothing, in which case
    ''' MakeItem leaves the new generator's Specifications as constructed.
    ''' </summary>
    Public ReadOnly Property InitialAllowableSpecs() As IEnumerable(Of DieselGeneratorSpec)

    ''' <summary>
    ''' The rep's StringID doubles as the base name from which unique generator names are generated.
    ''' </summary>
    Public ReadOnly Property GeneratorName() As String
        Get
            Return StringID
        End Get
    End Property


    ''' <summary>
    ''' The bus is not known here, so creation and insertion are passed as lambdas to the shared
    ''' helper, which resolves the bus; the returned (item, line, undo) tuple is discarded.
    ''' </summary>
    Public Overrides Sub DoDrop(ByVal onto As GUI.ucDiagram, ByVal evt As System.Windows.Forms.DragEventArgs)
        DoDropBusItemOntoDiagram(Of DieselGenerator)(onto, evt, Function(b) MakeItem(b), Sub(b, i, u) b.DieselGenerators.Add(i, u))
    End Sub
    ''' <summary>
    ''' Builds but does not attach the generator: the caller's addFunc adds it to the bus with an
    ''' undo pack. The name is made unique against the bus's existing DieselGenerators, starting
    ''' from index 1.
    ''' </summary>
    Public Function MakeItem(ByVal forBus As Bus) As DieselGenerator
        Dim DieselGeneratorName As String, newDieselGenerator As DieselGenerator
        DieselGeneratorName = Common.Identified.UtilFuncs.GenerateTempName(Of DieselGenerator)(GeneratorName, 1, forBus.DieselGenerators, True, False)
        newDieselGenerator = New DieselGenerator(forBus, DieselGeneratorName)
        newDieselGenerator.BaselineSpecification = InitialBaselineSpec

        ' Copies the allowable specs into the new generator's own Specifications collection rather
        ' than assigning the enumerable itself.
        If (InitialAllowableSpecs IsNot Nothing) Then Common.Collections.UtilFuncs.CopyTo(InitialAllowableSpecs, newDieselGenerator.Specifications)
        Return newDieselGenerator
    End Function
    Public Overrides Function IsDropEffectAllowed( _
        ByVal onNode As Northwoods.Go.GoObject, _
        ByVal evt As System.Windows.Forms.DragEventArgs _
    ) As Pair(Of System.Windows.Forms.DragDropEffects, Log)

        ' Passes the static type DieselGeneratorDropRep so the target node's matching
        ' IsDropEffectAllowed overload is chosen.
        Return DroppableDiagramItemRep.DispatchAllowedDropEffects(Of DieselGeneratorDropRep)(Me, onNode, evt)
    End Function

    Public Overrides Function GetImage() As System.Drawing.Image
        Return My.Resources.DieselGenerator
    End Function

    ''' <summary>
    ''' Display name of the DieselGenerator type, used by AorAn, AorAnEntityType and pluralized
    ''' messages in the base class.
    ''' </summary>
    Public Overrides ReadOnly Property EntityType() As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(GetType(DieselGenerator), "Name")
        End Get
    End Property

    Public Sub New( _
        ByVal newGenName As String _
    )
        MyBase.New(newGenName)
    End Sub
    Public Sub New( _
        ByVal newGenName As String, _
        ByVal initSpec As DieselGeneratorSpec _
    )
        MyBase.New(newGenName)
        _InitialBaselineSpec = initSpec
        ' Baseline and the sole allowable spec are the same spec instance.
        _InitialAllowableSpecs = {initSpec}
    End Sub

End Class

'******************************************************************************************************************
' DIESEL TANK DIAGRAM CLASS
'******************************************************************************************************************
Public Class DieselTankDiagramNode
    Inherits MDTElectricNode

    ''' <summary>
    ''' Supplied only through the constructor; nothing in this class reads it.
    ''' </summary>
    Public Property Statistics As DieselTankStatistics
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below attach to whichever tank is assigned;
    ''' setting it to Nothing in Dispose detaches them.
    ''' </summary>
    Private WithEvents myDTank As DieselTank
    ''' <summary>
    ''' The single spec whose capacity is shown in the label; it is replaced whenever the tank's
    ''' Specifications change, and may be Nothing.
    ''' </summary>
    Private WithEvents mySpec As DieselTankSpec
    Public ReadOnly Property DieselTank() As DieselTank
        Get
            Return myDTank
        End Get
    End Property
    Public ReadOnly Property Specification() As DieselTankSpec
        Get
            Return mySpec
        End Get
    End Property
    Public Overrides Function GetSpecification() As Specification
        Return mySpec
    End Function

    Public Overrides Function GetDisplayProperties(Optional ByVal sr As SiteRealization = Nothing) As PropertyEntry
        ' Starts from a blank root entry that the tank fills with its own properties for the given
        ' site realization.
        Dim toRet As New PropertyEntry("", Nothing, "", "", Nothing, Nothing, Nothing)
        myDTank.LoadPropertyEntries(toRet, sr)
        Return toRet
    End Function
    Public Sub New( _
        ByVal forTank As DieselTank, _
        ByVal onView As GUI.MDTGoView, _
        Optional ByVal [readOnly] As Boolean = False, _
        Optional ByVal spec As DieselTankSpec = Nothing, _
        Optional ByVal stats As DieselTankStatistics = Nothing _
    )
        ' GetLabelText and the other overrides dereference myDTank, so the fields are set before
        ' Initialize() runs.
        MyBase.New(forTank, onView, [readOnly])
        myDTank = forTank
        mySpec = spec
        Statistics = stats

        Initialize()
    End Sub

    Public Overrides Function GetLabelText() As String
        ' Example: a tank named "Tank 1" with a 500-gallon spec gives two lines, "Tank 1" and
        ' "(500 Gal)"; with no spec only the name appears.
        Return myDTank.ToString() & If(mySpec Is Nothing, String.Empty, vbCrLf & "(" & mySpec.Capacity & " Gal)")
    End Function
    Public Overrides Function GetImageString() As String
        Return NameOf(My.Resources.DieselTank)
    End Function
    ''' <summary>
    ''' Checks in order: the peer must be a diesel generator node, the fuel-line test must report no
    ''' errors, then the base rules apply; the first failure's log is returned.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(ByVal other As GUI.MDTGoNode) As Log
        If (TypeOf other IsNot DieselGeneratorDiagramNode) Then
            Return MDT.UtilFuncs.MakeErrorLog("Diesel tanks can only be connected to diesel generators.")
        End If
        Dim fuelLineLog As Log = TestForDieselFuelLineConnection(other)
        If (fuelLineLog.HasErrors) Then Return fuelLineLog
        Return MyBase.CanBeConnectedTo(other)
    End Function
    Public Overrides Function CanBeConnectedTo(ByVal other As DieselGeneratorDiagramNode) As Log
        ' A generator's Tanks are keyed by tank GUID, so this rejects a second link to a tank
        ' already attached; EMPTY_LOG signals that the connection is allowed.
        If (Not other.DieselGenerator.Tanks.ContainsKey(myDTank.GUID)) Then
            Return MDTGoNode.EMPTY_LOG
        Else
            Return MDT.UtilFuncs.MakeErrorLog(Common.Util.UtilFuncs.FirstCharUpper(myDTank.GetTypeAndIDString()) & " is already connected to " & other.DieselGenerator.GetTypeAndIDString() & ".")
        End If
    End Function
    Public Overrides Function GetTooltipText( _
        ByVal dgPt As System.Drawing.PointF, _
        Optional ByVal realSite As SiteRealization = Nothing, _
        Optional ByVal unitSys As Common.Units.Managed.System = Nothing, _
        Optional ByVal inHtml As Boolean = True _
    ) As String

        Return ExtractTooltipText(myDTank, dgPt, realSite, unitSys, inHtml)
    End Function
    Public Overrides Sub DeleteEntity(ByVal undos As IUndoPack)
        ' The tank reference is cleared in Dispose, so a disposed node deletes nothing.
        If (myDTank Is Nothing) Then Exit Sub
        ' Removal goes through the owning microgrid's collection so that it is recorded in the
        ' caller's undo pack.
        myDTank.Microgrid.DieselTanks.Remove(myDTank, undos)
    End Sub

    Public Overrides Function GetEditor(ByVal sfUtils As SubformUtilities) As System.Windows.Forms.Form
        If (myDTank Is Nothing) Then Return Nothing
        ' Opens the microgrid-wide diesel tank form with this tank preselected instead of a
        ' single-tank editor.
        Return New MDT.GUI.frmDieselTanks(myDTank.Microgrid, Nothing, sfUtils) With {.InitialSelection = myDTank, .ShowToolBar = True}
    End Function
    Protected Overrides Function GetParameterStudySelectionControl( _
        ByVal sfUtils As GUI.SubformUtilities, _
        ByVal type As MDT.GUI.MDTGoNode.PARAM_STUDY_TYPE _
    ) As System.Windows.Forms.Form

        If (myDTank Is Nothing) Then Return Nothing
        Return GetParameterStudySelectionControlForEntity(myDTank, "Diesel Tank", sfUtils, type)
    End Function

    ''' <summary>
    ''' A generator must be attached to a bus, and a tank offers none, so this drop is always
    ''' refused with an explanatory message.
    ''' </summary>
    Public Overloads Overrides Function IsDropEffectAllowed( _
        ByVal droppable As DieselGeneratorDropRep, _
        ByVal evt As System.Windows.Forms.DragEventArgs _
    ) As Pair(Of System.Windows.Forms.DragDropEffects, Log)

        Return UtilFuncs.MakeNonePair(Common.Util.UtilFuncs.FirstCharUpper(droppable.AorAnEntityType) & " cannot be dropped on " & AorAnEntityType & " because the bus assignment for the generator cannot be determined.")
    End Function
    Public Overloads Overrides Function IsDropEffectAllowed( _
        ByVal droppable As BusDropRep, ByVal evt As System.Windows.Forms.DragEventArgs _
    ) As Pair(Of System.Windows.Forms.DragDropEffects, Log)

        Return GetRejectAllMethods()
    End Function
    Public Overloads Overrides Function IsDropEffectAllowed( _
        ByVal droppable As SwitchDropRep, _
        ByVal evt As System.Windows.Forms.DragEventArgs _
    ) As Pair(Of System.Windows.Forms.DragDropEffects, Log)

        Return GetRejectAllMethods()
    End Function
    Public Overloads Overrides Function IsDropEffectAllowed( _
        ByVal droppable As TransformerDropRep, _
        ByVal evt As System.Windows.Forms.DragEventArgs _
    ) As Pair(Of System.Windows.Forms.DragDropEffects, Log)

        Return GetRejectAllMethods()
    End Function
    Public Overloads Overrides Function IsDropEffectAllowed( _
        ByVal droppable As BatteryDropRep, _
        ByVal evt As System.Windows.Forms.DragEventArgs _
    ) As Pair(Of System.Windows.Forms.DragDropEffects, Log)

        Return GetRejectAllMethods()
    End Function
    Public Overloads Overrides Function IsDropEffectAllowed( _
        ByVal droppable As LoadSectionDropRep, _
        ByVal evt As System.Windows.Forms.DragEventArgs _
    ) As Pair(Of System.Windows.Forms.DragDropEffects, Log)

        Return GetRejectAllMethods()
    End Function
    Public Overloads Overrides Function IsDropEffectAllowed( _
        ByVal droppable As SolarGeneratorDropRep, _
        ByVal evt As System.Windows.Forms.DragEventArgs _
    ) As Pair(Of System.Windows.Forms.DragDropEffects, Log)

        Return GetRejectAllMethods()
    End Function
    Public Overloads Overrides Function IsDropEffectAllowed( _
        ByVal droppable As WindGeneratorDropRep, _
        ByVal evt As System.Windows.Forms.DragEventArgs _
    ) As Pair(Of System.Windows.Forms.DragDropEffects, Log)

        Return GetRejectAllMethods()
    End Function
    Public Overloads Overrides Function IsDropEffectAllowed( _
        ByVal droppable As HydroGeneratorDropRep, _
        ByVal evt As System.Windows.Forms.DragEventArgs _
    ) As Pair(Of System.Windows.Forms.DragDropEffects, Log)

        Return GetRejectAllMethods()
    End Function
    Public Overloads Overrides Function IsDropEffectAllowed( _
        ByVal droppable As NaturalGasGeneratorDropRep, _
        ByVal evt As System.Windows.Forms.DragEventArgs _
    ) As Pair(Of System.Windows.Forms.DragDropEffects, Log)

        Return GetRejectAllMethods()
    End Function
    Public Overloads Overrides Function IsDropEffectAllowed( _
        ByVal droppable As NodeDropRep, _
        ByVal evt As System.Windows.Forms.DragEventArgs _
    ) As Pair(Of System.Windows.Forms.DragDropEffects, Log)

        Return GetRejectAllMethods()
    End Function

    Public Overloads Overrides Function IsDropEffectAllowed( _
        ByVal droppable As DieselTankDropRep, _
        ByVal evt As System.Windows.Forms.DragEventArgs _
    ) As Pair(Of System.Windows.Forms.DragDropEffects, Log)

        ' Dropping a tank on a tank with a copy gesture gets the base class's replace-with-same
        ' response; every other drop of a tank is refused.
        If (IsCopyAction(evt)) Then
            Return RejectReplaceWithSame(evt)
        End If

        Return GetRejectAllMethods()
    End Function
    Public Overloads Overrides Function IsDropEffectAllowed( _
        ByVal droppable As InverterDropRep, _
        ByVal evt As System.Windows.Forms.DragEventArgs _
    ) As Pair(Of System.Windows.Forms.DragDropEffects, Log)

        Return GetRejectAllMethods()
    End Function

    Public Overloads Overrides Function IsDropEffectAllowed( _
        ByVal droppable As UPSDropRep, _
        ByVal evt As System.Windows.Forms.DragEventArgs _
    ) As Pair(Of System.Windows.Forms.DragDropEffects, Log)

        Return GetRejectAllMethods()
    End Function

    ''' <summary>
    ''' Reports zero added entries, so the tank node contributes no disconnect items to the context
    ''' menu.
    ''' </summary>
    Public Overrides Function LoadDisconnectableMenuEntries(ByVal into As Northwoods.Go.GoContextMenu) As Integer
        Return 0
    End Function
    Protected Overrides Sub OnLabelChanged(ByVal oldLabel As String)
        ' Pushes an in-diagram label edit back into the tank's StringID, keeping model and diagram
        ' names the same.
        myDTank.StringID = Label.Text
    End Sub
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The base dispose runs first while the fields are still set; clearing them afterwards
        ' also unhooks the WithEvents handlers.
        MyBase.Dispose(disposing)
        myDTank = Nothing
        mySpec = Nothing
    End Sub

    ''' <summary>
    ''' Shared by every rejecting overload above so they all give the same message.
    ''' </summary>
    Protected Shared Function GetRejectAllMethods() As Pair(Of System.Windows.Forms.DragDropEffects, Log)
        Return UtilFuncs.MakeNonePair("Nothing can be dropped onto a diesel tank.")
    End Function

    Private Sub myDTank_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles myDTank.PropertyChanged
        ' Ignored until the node is in a document, and ignored for any property other than
        ' Specifications.
        If (Not IsInDocument OrElse e.PropertyName <> "Specifications") Then Exit Sub
        Dim specs As Common.Databinding.IKeyedCollectionWithUndo(Of Guid, DieselTankSpec) = myDTank.Specifications
        ' A capacity is shown only when exactly one spec exists; with zero or two or more specs
        ' mySpec becomes Nothing and the label shows the name alone.
        mySpec = If(specs.Count = 1, specs(0), Nothing)
        ResetText()
    End Sub
    Private Sub mySpec_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles mySpec.PropertyChanged
        ' Any change to the displayed spec, such as its capacity, refreshes the label text.
        ResetText()
    End Sub
    Private Sub myDTank_ChangedLocation(ByVal sender As ILocated, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of System.Drawing.PointF)) Handles myDTank.ChangedLocation
        ' The node moves only when the model location differs, so a matching value triggers no
        ' redundant assignment.
        If (args.NewValue <> Location) Then Location = args.NewValue
    End Sub
End Class

'*****************************************************************************************************************
' DIESEL TANK DROP REP
'*****************************************************************************************************************
Public Class DieselTankDropRep
    Inherits MDT.GUI.DroppableDiagramItemRep

    Public ReadOnly Property InitialBaselineSpec() As DieselTankSpec

    Public ReadOnly Property InitialAllowableSpecs() As IEnumerable(Of DieselTankSpec)

    Public ReadOnly Property DieselTankName() As String
        Get
            Return StringID
        End Get
    End Property


    ''' <summary>
    ''' Tanks are not bus items, so an empty-space drop attaches the new tank directly to the
    ''' diagram's microgrid instead of using DoDropBusItemOntoDiagram.
    ''' </summary>
    Public Overrides Sub DoDrop(ByVal onto As GUI.ucDiagram, ByVal evt As System.Windows.Forms.DragEventArgs)
        ' Takes the view's last input point in document coordinates rather than the drag event's X
        ' and Y.
        Dim dropPt As System.Drawing.PointF = onto.gvDiagram.LastInput.DocPoint
        Dim objAt As GoObject = onto.GetObjectAtPoint(dropPt, True, True, True, False)
        Dim thisMG As Microgrid

        ' Item dropped directly on the diagram
        If (objAt Is Nothing) Then
            thisMG = onto.Microgrid
            Dim newTank As DieselTank = MakeItem(thisMG)

            newTank.Location = dropPt
            ' The tank is positioned before it is added, and the add is recorded in a sequential
            ' undo pack labelled with the tank and the microgrid.
            thisMG.DieselTanks.Add(newTank, MakeDropOnMicrogridUndoPack(newTank))

            ' Item dropped upon another node
        Else
            ' Runs the target node's ExecuteDrop for this rep type; its return value is not used
            ' here.
            DispatchDropAction(onto, Me, objAt, evt)
        End If
    End Sub
    Public Function MakeItem(ByVal mg As Microgrid) As DieselTank
        Dim newTankName As String, newDieselTank As DieselTank
        ' The new name is made unique against the microgrid's existing DieselTanks, starting from
        ' index 1.
        newTankName = Common.Identified.UtilFuncs.GenerateTempName(Of DieselTank)(DieselTankName, 1, mg.DieselTanks, True, False)
        newDieselTank = New DieselTank(mg, newTankName)
        newDieselTank.BaselineSpecification = InitialBaselineSpec

        ' Copies each allowable spec into the tank's own collection; it is skipped when the rep
        ' was built from a name only.
        If (InitialAllowableSpecs IsNot Nothing) Then Common.Collections.UtilFuncs.CopyTo(InitialAllowableSpecs, newDieselTank.Specifications)
        Return newDieselTank
    End Function
    Public Overrides Function IsDropEffectAllowed( _
        ByVal onNode As Northwoods.Go.GoObject, _
        ByVal evt As System.Windows.Forms.DragEventArgs _
    ) As Pair(Of System.Windows.Forms.DragDropEffects, Log)

        ' Passes the static type DieselTankDropRep so nodes such as DieselTankDiagramNode resolve
        ' their DieselTankDropRep overload.
        Return DroppableDiagramItemRep.DispatchAllowedDropEffects(Of DieselTankDropRep)(Me, onNode, evt)
    End Function

    Public Overrides Function GetImage() As System.Drawing.Image
        Return My.Resources.DieselTank
    End Function

    Public Overrides ReadOnly Property EntityType() As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(GetType(DieselTank), "Name")
        End Get
    End Property

    Public Sub New( _
        ByVal newDTName As String _
    )
        MyBase.New(newDTName)
    End Sub
    Public Sub New( _
        ByVal newGenName As String, _
        ByVal initSpec As DieselTankSpec _
    )
        ' The parameter is the tank's base name despite its name.
        MyBase.New(newGenName)
        _InitialBaselineSpec = initSpec
        _InitialAllowableSpecs = {initSpec}
    End Sub
End Class

'******************************************************************************************************************
' DROPPABLE ITEM REP CLASS
'******************************************************************************************************************
''' <summary>
''' Represents an item that can be dragged onto diagrams.
''' </summary>
''' 
<Serializable()>
Partial Public MustInherit Class DroppableDiagramItemRep
    Inherits Common.Identified.BasicStringIdentified


    ''' <summary>
    ''' Each rep either creates its entity on empty space or forwards to the target node's
    ''' ExecuteDrop.
    ''' </summary>
    Public MustOverride Sub DoDrop(ByVal onto As ucDiagram, ByVal evt As System.Windows.Forms.DragEventArgs)
    ''' <summary>
    ''' Returns the permitted drag effect together with a log explaining any refusal.
    ''' </summary>
    Public MustOverride Function IsDropEffectAllowed( _
        ByVal onNode As Northwoods.Go.GoObject, _
        ByVal evt As System.Windows.Forms.DragEventArgs _
    ) As Pair(Of System.Windows.Forms.DragDropEffects, Log)

    <NonSerialized()> _
    Protected Shared ReadOnly EMPTY_LOG As New Log()

    ''' <summary>
    ''' Only the article for EntityType; AorAnEntityType below returns the article and the type
    ''' together.
    ''' </summary>
    Public ReadOnly Property AorAn() As String
        Get
            Return Common.Util.UtilFuncs.AorAn(EntityType, EntityTypeIsAcronym)
        End Get
    End Property
    Public ReadOnly Property AorAnEntityType() As String
        Get
            Return Common.Util.UtilFuncs.MakeAorAnPhrase(EntityType, EntityTypeIsAcronym)
        End Get
    End Property
    Public MustOverride ReadOnly Property EntityType() As String

    Public Overridable Function GetImage() As System.Drawing.Image
        Return My.Resources.EmptyNode
    End Function
    ''' <summary>
    ''' Subclasses whose type name is an acronym return True, which changes the article choice and
    ''' pluralization in the helpers above and below.
    ''' </summary>
    Public Overridable ReadOnly Property EntityTypeIsAcronym() As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Shared Function GetLocation(ByVal fromEvt As System.Windows.Forms.DragEventArgs) As System.Drawing.PointF
        ' Copies the drag event's raw X and Y, which WinForms reports in screen coordinates, not
        ' document coordinates.
        Return New System.Drawing.PointF(fromEvt.X, fromEvt.Y)
    End Function

    ''' <summary>
    ''' Resolves whether a rep of type DerT may drop on onNode. Empty space allows all effects
    ''' unless noNodeRet supplies another answer; a label recurses to its parent. Otherwise
    ''' reflection looks for a public IsDropEffectAllowed(DerT, DragEventArgs) on the node's runtime
    ''' type. Example: a DieselTankDropRep over a DieselTankDiagramNode finds the DieselTankDropRep
    ''' overload above and is refused unless it is a copy gesture. A node lacking that overload
    ''' yields a None effect naming DerT.
    ''' </summary>
    Protected Shared Function DispatchAllowedDropEffects(Of DerT As DroppableDiagramItemRep)( _
        ByVal derivedNode As DerT, _
        ByVal onNode As Northwoods.Go.GoObject, _
        ByVal evt As System.Windows.Forms.DragEventArgs, _
        Optional ByVal noNodeRet As Common.Util.UtilFuncs.NullaryFunction(Of Pair(Of System.Windows.Forms.DragDropEffects, Log)) = Nothing _
    ) As Pair(Of System.Windows.Forms.DragDropEffects, Log)

        If (onNode Is Nothing) Then
            If (noNodeRet Is Nothing) Then
                Return UtilFuncs.MakeAllowAllPair("")
            Else
                Return noNodeRet()
            End If
        End If

        If (Common.Reflection.UtilFuncs.IsA(Of GUI.MDTGoNode.MyLabel)(onNode.GetType(), False)) Then
            ' Recursing instead of looping lets a label nested inside another label climb until it
            ' reaches a non-label parent.
            Return DispatchAllowedDropEffects(Of DerT)(derivedNode, onNode.Parent, evt, noNodeRet)
        End If

        ' The lookup matches the exact compile-time DerT parameter type, so each rep class passes
        ' its own type when it calls this.
        Dim relevantMethod As System.Reflection.MethodInfo = onNode.GetType().GetMethod( _
            "IsDropEffectAllowed", _
            {GetType(DerT), GetType(System.Windows.Forms.DragEventArgs)} _
        )
        If (relevantMethod Is Nothing) Then Return UtilFuncs.MakeNonePair("Proper drop-allowability dispatch method could not be found on " & GetType(DerT).Name)
        Return CType(relevantMethod.Invoke(onNode, {derivedNode, evt}), Pair(Of System.Windows.Forms.DragDropEffects, Log))
    End Function
    ''' <summary>
    ''' Shared drop path for bus-attached items. On empty space it delegates to
    ''' DropBusItemOntoDiagram with the caller's create and add functions. On a node it forwards to
    ''' that node's ExecuteDrop and reinterprets the result. Either way it returns the created item,
    ''' a Line and the undo pack.
    ''' </summary>
    Protected Function DoDropBusItemOntoDiagram(Of ItemT As {Class, IMicrogridNode})( _
        ByVal onto As GUI.ucDiagram, _
        ByVal evt As System.Windows.Forms.DragEventArgs, _
        ByVal makeFunc As Func(Of Bus, ItemT), _
        ByVal addFunc As Action(Of Bus, ItemT, IUndoPack) _
    ) As (ItemT, Line, IUndoPack)

        Dim dropPt As System.Drawing.PointF = onto.gvDiagram.LastInput.DocPoint
        Dim objAt As GoObject = onto.GetObjectAtPoint(dropPt, True, True, True, False)

        ' Item dropped directly on the diagram
        If (objAt Is Nothing) Then
            Return DropBusItemOntoDiagram(onto, dropPt, makeFunc, addFunc)

            ' Item dropped upon another node
        Else
            ' The node's ExecuteDrop returns an (IMicrogridEntity, Line, IUndoPack) tuple.
            Dim r = DirectCast(DispatchDropAction(onto, Me, objAt, evt), (IMicrogridEntity, Line, IUndoPack))
            ' Item1 arrives typed as IMicrogridEntity and is cast back to the caller's concrete
            ' item type.
            Return (DirectCast(r.Item1, ItemT), r.Item2, r.Item3)
        End If
    End Function
    ''' <summary>
    ''' Finds ExecuteDrop(ucDiagram, rep type, DragEventArgs) on the target node's runtime type and
    ''' invokes it; it returns Nothing when the node defines no such overload, otherwise whatever
    ''' that method returns.
    ''' </summary>
    Protected Shared Function DispatchDropAction(Of DerT As DroppableDiagramItemRep)( _
        ByVal onto As GUI.ucDiagram, _
        ByVal derivedNode As DerT, _
        ByVal onNode As Northwoods.Go.GoObject, _
        ByVal evt As System.Windows.Forms.DragEventArgs _
    ) As Object

        Dim dropPt As System.Drawing.PointF = onto.gvDiagram.LastInput.DocPoint

        ' Unlike DispatchAllowedDropEffects, this redirects from a label to its parent only once.
        If (Common.Reflection.UtilFuncs.IsA(Of GUI.MDTGoNode.MyLabel)(onNode.GetType(), False)) Then
            onNode = onNode.Parent
        End If

        ' The rep's runtime type, not a generic parameter, selects the overload, so a subclassed
        ' rep needs a node overload for its exact class.
        Dim relevantMethod As System.Reflection.MethodInfo = onNode.GetType().GetMethod( _
            "ExecuteDrop", _
            {GetType(ucDiagram), derivedNode.GetType(), GetType(System.Windows.Forms.DragEventArgs)} _
        )
        Return If(relevantMethod Is Nothing, Nothing, relevantMethod.Invoke(onNode, {onto, derivedNode, evt}))
    End Function
    Protected Function MakeDropOnMicrogridUndoPack(ByVal fromNode As IMicrogridEntity) As UndoPack
        ' Sequential behaviour keeps the steps added to this pack in order; the description reads
        ' "Drop new <entity> onto <microgrid>".
        Return New UndoPack("Drop new " & Common.Entities.UtilFuncs.GetTypeAndIDString(fromNode) & " onto " & fromNode.Microgrid.GetTypeAndIDString(), ICompoundUndoable.BehaviorType.Sequential)
    End Function
    Protected Function MakeDropOnWaterNetUndoPack(ByVal fromNode As IWaterEntity) As UndoPack
        ' Water-network counterpart of the pack above, labelled with the entity's WaterNetwork.
        Return New UndoPack("Drop new " & Common.Entities.UtilFuncs.GetTypeAndIDString(fromNode) & " onto " & fromNode.WaterNetwork.GetTypeAndIDString(), ICompoundUndoable.BehaviorType.Sequential)
    End Function
    Protected Function GetNoNodeBusEntityDropReturn() As Pair(Of System.Windows.Forms.DragDropEffects, Log)
        ' Used as a noNodeRet answer for bus items: the plural of EntityType with a message saying
        ' they must go on a bus or a bus-connected intermediate asset.
        Return UtilFuncs.MakeNonePair(Common.Util.UtilFuncs.Pluralize(EntityType, EntityTypeIsAcronym, True) & " must be dropped directly on busses or on bus connected intermediate assets.")
    End Function

    Public Sub New( _
        ByVal sid As String _
    )
        MyBase.New(sid)
    End Sub

    ''' <summary>
    ''' Immutable record of a microgrid drop: the new entity, the entity it landed on and the drop
    ''' location.
    ''' </summary>
    Public Class MGDropResult
        Public ReadOnly Property DroppedEntity As IMicrogridEntity
        Public ReadOnly Property DroppedOnEntity As IMicrogridEntity
        Public ReadOnly Property DroppedLocation As System.Drawing.PointF
        Public Sub New(ByVal dropped As IMicrogridEntity, ByVal droppedOn As IMicrogridEntity, ByVal dropLoc As System.Drawing.PointF)
            DroppedEntity = dropped
            DroppedOnEntity = droppedOn
            DroppedLocation = dropLoc
        End Sub
    End Class

    ''' <summary>
    ''' Same record for water-network entities.
    ''' </summary>
    Public Class WNDropResult
        Public ReadOnly Property DroppedEntity As IWaterEntity
        Public ReadOnly Property DroppedOnEntity As IWaterEntity
        Public ReadOnly Property DroppedLocation As System.Drawing.PointF
        Public Sub New(ByVal dropped As IWaterEntity, ByVal droppedOn As IWaterEntity, ByVal dropLoc As System.Drawing.PointF)
            DroppedEntity = dropped
            DroppedOnEntity = droppedOn
            DroppedLocation = dropLoc
        End Sub
    End Class
End Class

'*****************************************************************************************************************
'*****************************************************************************************************************
' FOSSIL GENERATORS
'*****************************************************************************************************************
'*****************************************************************************************************************

''' <summary>
''' The node type for displaying a <see cref="FossilFuelGenerator">fossil fuel generator</see> on an MDT diagram.
''' </summary>
Public MustInherit Class FossilGeneratorDiagramNode
    Inherits MDT.GUI.MDTElectricNode
    ''' <summary>
    ''' Public flag that starts False.
    ''' </summary>
    Public Property IsRelinkingThermalLoad As Boolean = False
    Protected Overrides Function CreatePort() As GoPort
        ' No port is created during initialization; after that each port takes the node's
        ' read-only setting.
        Return If(Initializing, Nothing, New MDT.GUI.MDTGoNodePort(IsReadOnly))
    End Function

    ''' <summary>
    ''' Standard constructor for a <see cref="FossilFuelGenerator">fossil fuel generator</see> node.
    ''' </summary>
    ''' <param name="forEnt">The represented <see cref="FossilFuelGenerator">fossil fuel generator</see>.</param>
    ''' <param name="onView">The owner <see cref="MDTGoView">view</see>.</param>
    ''' <param name="readOnly">Whether the represented <see cref="FossilFuelGenerator">fossil fuel generator</see> is read only.</param>
    Public Sub New(ByVal forEnt As Common.Entities.Entity, ByVal onView As MDT.GUI.MDTGoView, ByVal [readOnly] As Boolean)
        MyBase.New(forEnt, onView, [readOnly])
    End Sub
End Class

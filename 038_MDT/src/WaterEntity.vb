Imports System.Reflection
Imports Common.DataManagement
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util.UtilFuncs


''' <summary>
''' An abstract entity in a <see cref="WaterNetwork">water network</see> with a <see cref="WaterEntity.WaterNetwork">
''' "containing water network"</see>.
''' </summary>
Public MustInherit Class WaterEntity
    Inherits SiteEntity
    Implements IWaterEntity


    '''' Event Declarations '''
    '''''''''''''''''''''''''''

    ''' <summary>
    ''' Event fired when changing this entity's <see cref="WaterEntity.WaterNetwork">water network</see>, before the change occurs.
    ''' </summary>
    Public Event ChangingWaterNetwork(sender As IWaterEntity,
                                      e As ModifyingValueEventArgs(Of WaterNetwork)) _
    Implements IWaterEntity.ChangingWaterNetwork

    ''' <summary>
    ''' Event fired when changing this entity's <see cref="WaterEntity.WaterNetwork">water network</see>, after the change is made but
    ''' before the event is considered handled.
    ''' </summary>
    Public Event AfterChangingWaterNetwork(sender As IWaterEntity,
                                           e As ModifyingValueEventArgs(Of WaterNetwork)) _
    Implements IWaterEntity.AfterChangingWaterNetwork

    ''' <summary>
    ''' Event fired when changing this entity's <see cref="WaterEntity.WaterNetwork">water network</see> after the change is complete.
    ''' </summary>
    ''' <remarks>This event not fired if the change was canceled. It is only fired if the change was complete (regardless of
    ''' exceptions).</remarks>
    Public Event ChangedWaterNetwork(sender As IWaterEntity,
                                     e As ModifiedValueWithUndoEventArgs(Of WaterNetwork)) _
    Implements IWaterEntity.ChangedWaterNetwork

    ''' <summary>
    ''' Event fired  when changing this entity's <see cref="WaterEntity.WaterNetwork">water network</see> is canceled.
    ''' </summary>
    Public Event ChangeWaterNetworkCanceled(sender As IWaterEntity,
                                            e As ModifyValueCanceledEventArgs(Of WaterNetwork)) _
    Implements IWaterEntity.ChangeWaterNetworkCanceled


    ''' <summary>
    ''' Archive key for the holding network's GUID. Renaming it changes the saved format.
    ''' </summary>
    Private Const WN_ID_TAG As String = "WaterNetID"

    '''' Constructor(s) '''
    '''''''''''''''''''''''

    ''' <summary>
    ''' Blank ctor
    ''' </summary>
    ''' <param name="needUndoMgr">Whether or not this object needs to create an <see cref="UndoManager"/>. Defaults to
    ''' <c>True</c>. If <c>False</c>, then this object's <see cref="StoresLocalUndoables.UndoManager"/> must be set manually
    ''' upon adding this object (not before). Said <see cref="UndoManager"/> must be the entity-subnetwork-level undo manager
    ''' that should be shared by all elements at the <see cref="WaterNetwork">water network</see> level.</param>
    ''' <param name="needMapMgr">Whether or not this object needs to create an <see cref="IMapManager"/>. Defaults to
    ''' <c>True</c>.</param>
    Public Sub New(wn As WaterNetwork,
                   Optional needUndoMgr As Boolean = True, Optional needMapMgr As Boolean = True)
        ' A blank-named entity uses String.Empty, never Nothing.
        Me.New(wn, String.Empty, needUndoMgr, needMapMgr)
    End Sub

    ''' <summary>
    ''' Named ctor
    ''' </summary>
    ''' <param name="wn"></param>
    ''' <param name="name"></param>
    ''' <param name="needUndoMgr">Whether or not this object needs to create an <see cref="UndoManager"/>. Defaults to
    ''' <c>True</c>. If <c>False</c>, then this object's <see cref="StoresLocalUndoables.UndoManager"/> must be set manually
    ''' upon adding this object (not before). Said <see cref="UndoManager"/> must be the entity-subnetwork-level undo manager
    ''' that should be shared by all elements at the <see cref="WaterNetwork">water network</see> level.</param>
    ''' <param name="needMapMgr">Whether or not this object needs to create an <see cref="IMapManager"/>. Defaults to
    ''' <c>True</c>.</param>
    Public Sub New(wn As WaterNetwork, name As String,
                   Optional needUndoMgr As Boolean = True, Optional needMapMgr As Boolean = True)

        ' The null-conditional lets wn be Nothing, giving a network-less entity with no site
        ' rather than an exception.
        MyBase.New(wn?.Site, name, needUndoMgr, needMapMgr)

        ' Set only after the base constructor returns, so anything the base constructor runs sees
        ' no network yet. Writing the field directly raises no change events and records no undo.
        myWaterNet = wn
    End Sub

    ''' <summary>
    ''' Copy ctor, shallow-copying <paramref name="copy">the specified <see cref="WaterEntity"></see></paramref> <em>to the same
    ''' <see cref="WaterNetwork">water network</see> and</em>, optionally, <see cref="IUniquelyIdentified.GUID">UID</see>.
    ''' </summary>
    Public Sub New(copy As WaterEntity, Optional copyUID As Boolean = False)
        ' The copy lands in the same network as the source; copy itself must not be Nothing.
        Me.New(copy, copy.WaterNetwork, copyUID)
    End Sub

    ''' <summary>
    ''' Copy ctor, shallow-copying <paramref name="copy">the specified <see cref="WaterEntity"></see></paramref> <em>to the
    ''' specified <paramref name="forWN">water network</paramref></em> and, optionally, <see cref="IUniquelyIdentified.GUID">UID</see>.
    ''' </summary>
    Public Sub New(copy As WaterEntity, forWN As WaterNetwork, Optional copyUID As Boolean = False)
        ' Unlike the other constructors, forWN must not be Nothing here; forWN.Site would throw.
        MyBase.New(copy, forWN.Site, copyUID)

        ' As in the named constructor, the field is set directly, so placing the copy raises no
        ' change events.
        myWaterNet = forWN
    End Sub


    '''' Member Variables '''
    '''''''''''''''''''''''''

    ''' <summary>
    ''' The <see cref="WaterNetwork">water network</see> containing this <see cref="WaterEntity"></see>.
    ''' </summary>
    Protected WithEvents myWaterNet As WaterNetwork


    '''' Properties '''
    '''''''''''''''''''

    ''' <summary>
    ''' Gets or sets the the <see cref="WaterNetwork">water network</see> in which this <see cref="WaterEntity"></see> resides.
    ''' </summary>
    Public Overridable Property WaterNetwork As WaterNetwork Implements IWaterEntity.WaterNetwork
        Get
            Return myWaterNet
        End Get
        Set(wn As WaterNetwork)
            ' Plain assignment goes through the undoable overload with a new unnamed pack of its
            ' own, so it raises the same events as a grouped change.
            Me.WaterNetwork(New UndoPack("")) = wn
        End Set
    End Property

    ''' <summary>
    ''' Moves this <see cref="WaterEntity"></see> into the specified water network.
    ''' </summary>
    ''' <param name="undos">The <see cref="UndoPack"/> that should be used if this is part of a greater undoable
    '''                     change.</param>
    ''' <remarks>Fires the <see cref="ChangingWaterNetwork"/>, <see cref="AfterChangingWaterNetwork"/>,
    ''' <see cref="ChangedWaterNetwork"/> and <see cref="ChangeWaterNetworkCanceled"/> events as applicable.</remarks>
    Public Overridable WriteOnly Property WaterNetwork(undos As IUndoPack) As WaterNetwork _
    Implements IWaterEntity.WaterNetwork
        Set(wn As WaterNetwork)
            ' IsNot compares references, so assigning the current network does nothing: no events,
            ' no undo entry. A different network instance always counts as a change.
            If wn IsNot Me.WaterNetwork Then
                ' The ...Event fields are the delegate fields behind the four events, so the undo
                ' manager can raise them itself. myWaterNet is passed as the old value before
                ' anything is changed.
                MyBase.UndoManager.ExecuteUndoablePropertyChange(Of IWaterEntity, WaterNetwork)(
                    Me, StringID, NameOf(WaterNetwork), myWaterNet, wn,
                     ChangingWaterNetworkEvent, AfterChangingWaterNetworkEvent, ChangedWaterNetworkEvent, ChangeWaterNetworkCanceledEvent,
                     Sub(s) MyBase.RaisePropertyChanged(s), WN_PROP,
                     "WaterNetwork", Common.Undoing.UtilFuncs.BuildChangeDescription("water network", TypeName, Me.WaterNetwork, wn), undos,
                     Nothing, True)
                ' set equality-of-next-field comparer to nothing because "wn is WaterNetwork" check above '
                '                           catches it anyway! (We're changing references) '
            End If
        End Set
    End Property

    ''' <summary>
    ''' What is returned by <see cref="GetType"/> for each underlying <b>WNTR</b> entity for this type of
    ''' <see cref="WaterEntity"/>.
    ''' </summary>
    Public MustOverride ReadOnly Property WNTRTypeName As String Implements IWaterEntity.WNTRTypeName

    ''' <summary>
    ''' Type.EmptyTypes selects the parameterless WaterNetwork property. A lookup by name alone
    ''' would be ambiguous, because the indexed overload shares the name.
    ''' </summary>
    Private Shared ReadOnly WN_PROP As PropertyInfo = GetType(WaterEntity).GetProperty("WaterNetwork", Type.EmptyTypes)


    '''' Methods '''
    ''' ''''''''''''

    ''' <summary>
    ''' Installs a <see cref="WaterEntity"></see> into the specified <paramref name="into">water network</paramref> and
    ''' <see cref="UndoPack"/> (optional but recommended param).
    ''' </summary>
    Public MustOverride Overloads Sub Install(into As WaterNetwork, Optional undos As IUndoPack = Nothing) _
    Implements IWaterEntity.Install

    ''' <summary>
    ''' Converts all values to and from the specified unit systems, if applicable.
    ''' </summary>
    ''' <param name="toSys">Should be equivalent to the <see cref="Common.Units.Managed.System"/> that is not
    '''                     equivalent to the <see cref="UnitsManager.CurrentSystem">current system</see>, of which there will
    '''                     be only two.</param>
    ''' <param name="fromSys">This should always be the <see cref="UnitsManager.CurrentSystem">current system</see>.</param>
    ''' <param name="undos">The optional <see cref="IUndoPack">undoes</see> used for an actions that is part of undoable change,
    '''                     as otherwise they have <em>no</em> bearing on saving.</param>
    Public MustOverride Overloads Sub ConvertAllUnits(fromSys As Common.Units.Managed.System,
                                                      toSys As Common.Units.Managed.System,
                                                      Optional undos As IUndoPack = Nothing) _
    Implements IWaterEntity.ConvertAllUnits

    ''' <summary>
    ''' The <see cref="ControlAttribute">control attributes</see> supported by this type of water entity.
    ''' </summary>
    Public MustOverride ReadOnly Property ControlAttributes As IEnumerable(Of WaterControlAttribute) _
    Implements IWaterEntity.ControlAttributes

    ''' <summary>
    ''' Creates a copy of this <see cref="WaterEntity"/> for the specified water
    ''' <see cref="WaterNetwork">network</see>, optionally with its globally unique identifier
    ''' (<see cref="UniqueIDable.GUID"/>). 
    ''' </summary>
    ''' <param name="forWN">The <see cref="WaterNetwork">water network</see> to which to copy this <see cref="WaterEntity"/>.</param>
    ''' <param name="copyUID">Specifies whether or not to copy this <see cref="WaterEntity"/>'s
    ''' <see cref="UniqueIDable.GUID"/>. Default is <c>False</c>.</param>
    ''' <returns>The copy of this <see cref="WaterEntity"/>.</returns>
    Public Overloads MustOverride Function Clone(forWN As WaterNetwork, Optional copyUID As Boolean = False) As IWaterEntity _
    Implements IWaterEntity.Clone


    ''' <inheritdoc cref="Clone(Site, Boolean)"/>
    Public Overrides Function Clone(forSite As Site, Optional copyUID As Boolean = False) As ISiteEntity
        ' Every water entity needs a network, so site-only cloning is refused. Callers must use
        ' the overload that takes a water network.
        Throw New ApplicationError("A WaterEntity cannot be cloned without a water network.")
    End Function
    
    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version,
                                        Optional errLog As Log = Nothing) As Log
        ' Base data is written first and its log is carried on, so entries from both levels end up
        ' in one log.
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' Only the network's GUID is stored, not the network. The entity must have a network here,
        ' or myWaterNet.GUID throws.
        into.AddGuid(WN_ID_TAG, myWaterNet.GUID)

        Return errLog
    End Function
End Class

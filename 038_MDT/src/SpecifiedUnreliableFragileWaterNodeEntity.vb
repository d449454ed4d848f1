Imports MDT
Imports System.Reflection
Imports Common
Imports Common.Collections
Imports Common.Drawing
Imports Common.Distributions
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Math
Imports Common.Random
Imports Common.Reflection
Imports Common.Serialization
Imports Common.Units.Managed
Imports Common.Util
Imports Common.Undoing

Namespace Global.MDT

    ''' <summary>
    ''' Provides a base class for water entities that must be tied to a water node in order to serve as part of some
    ''' larger spatial process.
    ''' </summary>
    Partial Public MustInherit Class SpecifiedUnreliableFragileWaterNodeEntity(Of SpecT As Specification)
        Inherits SpecifiedUnreliableFragileSiteNodeEntity(Of SpecT)
        Implements IWaterNode

#Region "State Variables"

        ''' <summary>
        ''' Holds the network returned by WaterNetwork. Serialize writes its GUID, so it must be set
        ''' before saving.
        ''' </summary>
        Protected WithEvents myWaterNet As WaterNetwork

#End Region

#Region "Properties"
        ''' <summary>
        ''' The water network in which this water node is located (if any)
        ''' </summary>
        Public Property WaterNetwork As WaterNetwork Implements IWaterNode.WaterNetwork
            Get
                Return myWaterNet
            End Get
            Set(ByVal wn As WaterNetwork)
                ' The plain setter wraps each assignment in a new UndoPack with an empty
                ' description, so every change is still recorded for undo.
                Me.WaterNetwork(New UndoPack("")) = wn
            End Set
        End Property

        Public WriteOnly Property WaterNetwork(ByVal undos As IUndoPack) As WaterNetwork Implements IWaterEntity.WaterNetwork
            Set(ByVal wn As WaterNetwork)
                ' Assigning the same network instance does nothing: no events are raised and no
                ' undo entry is made. This matches the reference-equality comparer passed below.
                If wn Is Me.WaterNetwork Then Return

                ' The change goes through the undo manager along with the changing,
                ' after-changing, changed and canceled events. The ChangedWaterNetwork handler in
                ' this class then moves Site to follow the new network.
                UndoManager.ExecuteUndoablePropertyChange(Of IWaterEntity, WaterNetwork)(Me, StringID, "WaterNetwork", myWaterNet, wn,
                    ChangingWaterNetworkEvent, AfterChangingWaterNetworkEvent, ChangedWaterNetworkEvent, ChangeWaterNetworkCanceledEvent,
                    Sub(s As String) MyBase.RaisePropertyChanged(s), WN_PROP, "WaterNetwork",
                    Common.Undoing.UtilFuncs.BuildChangeDescription("water network", Me.TypeName, Me.WaterNetwork, wn),
                    undos, ReferenceEqualityComparer(Of WaterNetwork).INSTANCE, True)

            End Set
        End Property

        ''' <summary>
        ''' Defaults to False. Subclasses that end a line of the network override this.
        ''' </summary>
        Public Overridable ReadOnly Property IsTerminal As Boolean Implements IWaterNode.IsTerminal
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Defaults to False. Only subclasses override this.
        ''' </summary>
        Public Overridable ReadOnly Property IsBlank As Boolean Implements IWaterNode.IsBlank
            Get
                Return False
            End Get
        End Property


        Public MustOverride Overloads Sub Install(ByVal into As WaterNetwork, Optional ByVal undos As IUndoPack = Nothing) _
        Implements IWaterNode.Install

        Public MustOverride ReadOnly Property ControlAttributes As IEnumerable(Of WaterControlAttribute) _
        Implements IWaterNode.ControlAttributes

        Public MustOverride ReadOnly Property WNTRTypeName As String Implements IWaterEntity.WNTRTypeName

        Public MustOverride Sub ConvertAllUnits(ByVal fromSys As Common.Units.Managed.System, ByVal toSys As Common.Units.Managed.System,
                                                Optional ByVal undos As IUndoPack = Nothing) _
        Implements IWaterEntity.ConvertAllUnits

        Public MustOverride Overloads Function Clone(ByVal forMG As WaterNetwork, Optional ByVal copyUID As Boolean = False) As IWaterEntity _
        Implements IWaterEntity.Clone

        ''' <summary>
        ''' This is a constant shared version of the WaterNetwork Property info. 
        ''' </summary>
        Private Shared ReadOnly WN_PROP As PropertyInfo =
                    GetType(SpecifiedUnreliableFragileWaterNodeEntity(Of SpecT)).
                        GetProperty("WaterNetwork", System.Type.EmptyTypes)

#End Region


#Region "Variable Changed/ing Handlers Handler"

        ' -- myWaterNet -- 
        Public Event ChangingWaterNetwork As Common.Events.UtilFuncs.EventHandler(Of IWaterEntity, ModifyingValueEventArgs(Of WaterNetwork)) _
        Implements IWaterEntity.ChangingWaterNetwork

        Public Event AfterChangingWaterNetwork As Common.Events.UtilFuncs.EventHandler(Of IWaterEntity, ModifyingValueEventArgs(Of WaterNetwork)) _
        Implements IWaterEntity.AfterChangingWaterNetwork

        Public Event ChangedWaterNetwork As Common.Events.UtilFuncs.EventHandler(Of IWaterEntity, ModifiedValueWithUndoEventArgs(Of WaterNetwork)) _
        Implements IWaterEntity.ChangedWaterNetwork

        Public Event ChangeWaterNetworkCanceled As Common.Events.UtilFuncs.EventHandler(Of IWaterEntity, ModifyValueCanceledEventArgs(Of WaterNetwork)) _
        Implements IWaterEntity.ChangeWaterNetworkCanceled

#End Region


#Region "Public Methods"

        Public Overrides Sub LoadPropertyEntries(ByVal pe As PropertyEntry, Optional ByVal sr As SiteRealization = Nothing)
            MyBase.LoadPropertyEntries(pe, sr)
            ' The null-conditional shows an empty entry for a node with no network.
            pe.AddSubProperty("Water Network", Me.WaterNetwork?.StringID, "Location", "", Nothing, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Checks the retrofit cost of this water node, naming its water network in any errors.
        ''' </summary>
        ''' <param name="errLog">Provides a log to which to add the new errors (if any).</param>
        ''' <returns>The log with the errors (if any) added.</returns>
        Public Overrides Function CheckRetrofitCost(Optional ByVal errLog As Log = Nothing) As Log
            ' Error prefixes name the network's type and ID, with the first letter upper-cased,
            ' rather than this node.
            Return CheckRetrofitCost(If(WaterNetwork Is Nothing, FirstCharUpper(Me.TypeName), FirstCharUpper(WaterNetwork.GetTypeAndIDString())), errLog)
        End Function

        ''' <summary>
        ''' Checks that this water node has specifications, naming its water network in any errors.
        ''' </summary>
        ''' <param name="errLog">Provides the log to which to add the errors (if any) added by this method.</param>
        ''' <returns>The log with the errors (if any) added.</returns>
        Public Overrides Function CheckHasSpecifications(Optional ByVal errLog As Log = Nothing) As Log
            ' Uses the same network-based prefix as the other checks.
            Return CheckHasSpecifications(If(WaterNetwork Is Nothing, FirstCharUpper(Me.TypeName), FirstCharUpper(WaterNetwork.GetTypeAndIDString())), errLog)
        End Function

        ''' <summary>
        ''' Checks that this water node has a baseline specification, naming its water network in any errors.
        ''' </summary>
        ''' <param name="errLog">Provides the log to which to add the errors (if any) added by this method.</param>
        ''' <returns>The log with the errors (if any) added.</returns>
        Public Overrides Function CheckHasBaselineSpecification(Optional ByVal errLog As Log = Nothing) As Log
            Return CheckHasBaselineSpecification(If(WaterNetwork Is Nothing, FirstCharUpper(Me.TypeName), FirstCharUpper(WaterNetwork.GetTypeAndIDString())), errLog)
        End Function

        ''' <summary>
        ''' Checks that this water node has failure modes, naming its water network in any errors.
        ''' </summary>
        ''' <param name="errLog">Provides the log to which to add the errors (if any) added by this method.</param>
        ''' <returns>The log with the errors (if any) added.</returns>
        Public Overrides Function CheckHasFailureModes(Optional ByVal errLog As Log = Nothing) As Log
            Return CheckHasFailureModes(If(WaterNetwork Is Nothing, FirstCharUpper(Me.TypeName), FirstCharUpper(WaterNetwork.GetTypeAndIDString())), errLog)
        End Function


        ''' <summary>
        ''' Copies this water node to a new site.  THIS METHOD CANNOT BE APPLIED WITHOUT A WATER NETWORK and thus always throws an error.
        ''' </summary>
        ''' <param name="forSite">The site into which the copy will be placed.</param>
        ''' <param name="copyUID">True to carry the UID of this object into the copy; false to generate a new UID 
        '''                       for the copy.</param>
        ''' <returns>A copy of this object.</returns>
        ''' <exception cref="ApplicationError">This object cannot be cloned without a water network.</exception>
        Public Overrides Function Clone(ByVal forSite As Site, Optional ByVal copyUID As Boolean = False) As ISiteEntity
            ' A copy needs a network to join, so this overload always throws. Use
            ' Clone(WaterNetwork) instead.
            Throw New ApplicationError("A water network entity cannot be cloned without a water network.")
        End Function


        Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode,
                                            ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
            errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
            ' Only the network's GUID is stored, not the network itself. The tag string is part of
            ' the saved format.
            into.AddGuid(WN_ID_TAG, myWaterNet.GUID)
            Return errLog
        End Function

        Public Overrides Function VerifyAllReferencesResolved(Optional ByVal errLog As Log = Nothing) As Log
            ' Names the network in unresolved-reference errors, the same way as the check methods.
            Return VerifyAllReferencesResolved(If(WaterNetwork Is Nothing, FirstCharUpper(Me.TypeName), FirstCharUpper(WaterNetwork.GetTypeAndIDString)), errLog)
        End Function


#End Region

#Region "Event Handlers"

        Private Sub me_ChangedWaterNetwork(ByVal sender As IWaterEntity, ByVal args As ModifiedValueWithUndoEventArgs(Of WaterNetwork)) Handles Me.ChangedWaterNetwork
            ' The site always follows the network. Moving to no network sets Site to Nothing.
            Me.Site = args.NewValue?.Site
        End Sub


#End Region

#Region "Serialization Options"

        ''' <summary>
        ''' Renaming this tag changes the saved format written by Serialize.
        ''' </summary>
        Private Const WN_ID_TAG As String = "WaterNetworkID"

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Leaves myWaterNet unset.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(ByVal wn As WaterNetwork)
            MyClass.New(wn, String.Empty)
        End Sub

        ''' <summary>
        ''' The node joins the network's site and takes the network directly (no undo entry, no
        ''' events); it is not added to any of the network's collections.
        ''' </summary>
        Public Sub New(ByVal wn As WaterNetwork, ByVal name As String)
            MyBase.New(wn?.Site, name)
            myWaterNet = wn
        End Sub

        ''' <summary>
        ''' Copies <paramref name="copy"/> into <paramref name="forWN"/> and that network's site.
        ''' </summary>
        Public Sub New(ByVal copy As SpecifiedUnreliableFragileWaterNodeEntity(Of SpecT), ByVal forWN As WaterNetwork,
                       Optional ByVal copyUID As Boolean = False)
            MyBase.New(copy, If(forWN?.Site, copy.Site), copyUID)
            myWaterNet = forWN
        End Sub


        Public Sub New(ByVal copy As SpecifiedUnreliableFragileWaterNodeEntity(Of SpecT),
                       Optional ByVal copyUID As Boolean = False)
            ' The copy stays in the source's network. Use Clone(WaterNetwork) to place a copy in
            ' another network.
            MyClass.New(copy, copy.WaterNetwork, copyUID)
        End Sub

#End Region

    End Class

End Namespace

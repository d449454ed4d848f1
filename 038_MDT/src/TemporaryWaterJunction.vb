Imports MDT
Imports Common.Collections
Imports Common.Indexing
Imports Common.Undoing

Namespace Global.MDT

    ''' <summary>
    ''' A water node type that can only be created and used by traversal algorithms that need to temporarily
    ''' denote nodes (e.g., in traversal from a given starting junction).  The idea is to create a node that
    ''' is almost exactly identical to one of the nodes in the water network and that links to the same pipes,
    ''' but lacks all the detail of the latter.
    ''' </summary>
    Public Class TemporaryWaterJunction
        Inherits WaterJunction

#Region "Properties"

        Public Property OriginalNode As IWaterNode
        Public Property RelinkPipes As IEnumerable(Of WaterPipe)

        Public Overrides ReadOnly Property IsTemporaryJunction As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property RelinkFirst As Boolean
            Get
                If IsNullOrEmpty(RelinkPipes) Then Return False
                ' Only the first relinked pipe is examined. True means this junction took the
                ' original node's place at that pipe's first end.
                Return RelinkPipes.First.FirstNode Is Me
            End Get
        End Property

        Public ReadOnly Property FirstRelinkPipe As WaterPipe
            Get
                ' Nothing when no pipes were relinked.
                If Me.RelinkPipes Is Nothing Then Return Nothing
                Return Me.RelinkPipes.FirstOrDefault
            End Get
        End Property

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Installs this node into the water network where it mimics having been placed
        ''' between forNode and the other node of relinkPipe.
        ''' </summary>
        Public Sub InstallSelf(ByVal forNode As IWaterNode, ByVal relinkPipe As WaterPipe,
                               Optional ByVal undos As IUndoPack = Nothing)
            InstallSelf(forNode, {relinkPipe}, undos)
        End Sub


        ''' <summary>
        ''' Installs this node into the water network where it mimics having been placed
        ''' between forNode and the other node of relinkPipes.
        ''' </summary>
        Public Sub InstallSelf(ByVal forNode As IWaterNode, ByVal relinkPipes As IEnumerable(Of WaterPipe),
                               Optional ByVal undos As IUndoPack = Nothing)

            ' With null or empty pipes nothing is installed. OriginalNode and RelinkPipes stay
            ' unset and the junction joins no network.
            If IsNullOrEmpty(relinkPipes) Then Exit Sub

            Me.OriginalNode = forNode
            Me.RelinkPipes = relinkPipes
            ' Taken from the first pipe only. It is used only to describe the undo pack.
            Dim otherNode As IWaterNode = relinkPipes.First.OtherNode(forNode)

            ' One pack covers both the junction add and every relink, so all of them undo
            ' together.
            If undos Is Nothing Then _
                undos = New UndoPack("Install temporary water junction between " &
                                     Common.Entities.UtilFuncs.GetTypeAndIDString(Me.OriginalNode) & " and " &
                                     Common.Entities.UtilFuncs.GetTypeAndIDString(otherNode) & ".")

            ' Add this node to water network. 
            Dim gc As IGridComponent = TryCast(forNode, IGridComponent)
            ' A node belonging to a WaterNetworkDesignOption gets the junction added to that
            ' option's list. Otherwise it goes into the base network.
            If gc Is Nothing Then
                Me.WaterNetwork.Junctions.Add(Me, undos)
            Else
                Dim wndopt As WaterNetworkDesignOption = TryCast(gc.ComplexOption, WaterNetworkDesignOption)
                If wndopt Is Nothing Then
                    Me.WaterNetwork.Junctions.Add(Me, undos)
                Else
                    wndopt.Junctions.Add(Me, undos)
                End If
            End If

            For Each pRelinkPipe As WaterPipe In relinkPipes
                ' Each pipe is expected to touch forNode. A pipe whose first node is not forNode
                ' always has its second node replaced.
                If pRelinkPipe.FirstNode Is forNode Then
                    pRelinkPipe.FirstNode(undos) = Me
                Else
                    pRelinkPipe.SecondNode(undos) = Me
                End If

            Next pRelinkPipe

        End Sub

        ''' <summary>
        ''' Uninstalls this node from its current water network.
        ''' </summary>
        Public Sub UninstallSelf(Optional ByVal undos As IUndoPack = Nothing)

            ' Creates the pack first so that the removal and the relinks share it.
            undos = UninstallPhase1(undos)

            Dim gc As IGridComponent = TryCast(Me.OriginalNode, IGridComponent)
            Dim wndopt As WaterNetworkDesignOption = Nothing
            If gc IsNot Nothing Then wndopt = TryCast(gc.ComplexOption, WaterNetworkDesignOption)
            If wndopt Is Nothing Then
                Me.WaterNetwork.Junctions.Remove(Me, undos)
            Else
                wndopt.Junctions.Remove(Me, undos)
            End If

            UninstallPhase2(undos)

        End Sub

        ''' <summary>
        ''' Uninstalls this node from the given realization.
        ''' </summary>
        Public Sub UninstallSelf(ByVal fromWNR As WaterNetworkRealization,
                                 Optional ByVal undos As IUndoPack = Nothing)

            undos = UninstallPhase1(undos)

            ' No undo pack is passed to this removal.
            fromWNR.RemoveJunction(Me)

            UninstallPhase2(undos)

        End Sub

        Private Function UninstallPhase1(Optional ByVal undos As IUndoPack = Nothing) As IUndoPack

            ' With no relinked pipes, undos is returned unchanged and may be Nothing.
            If IsNullOrEmpty(RelinkPipes) Then Return undos

            Dim otherNode As IWaterNode = Me.RelinkPipes.First.OtherNode(Me.OriginalNode)

            If undos Is Nothing Then
                undos = New UndoPack("Uninstall temporary water junction between " &
                                     Common.Entities.UtilFuncs.GetTypeAndIDString(Me.OriginalNode) & " and " &
                                     Common.Entities.UtilFuncs.GetTypeAndIDString(otherNode) & ".")
            End If

            Return undos

        End Function

        Private Sub UninstallPhase2(ByVal undos As IUndoPack)

            ' Only pipe ends that still point at this junction go back to OriginalNode. Ends that
            ' were moved elsewhere are left alone.
            If IsNullOrEmpty(Me.RelinkPipes) Then Exit Sub
            For Each relinkPipe As WaterPipe In Me.RelinkPipes
                If relinkPipe.FirstNode Is Me Then
                    relinkPipe.FirstNode(undos) = Me.OriginalNode
                ElseIf relinkPipe.SecondNode Is Me Then
                    relinkPipe.SecondNode(undos) = Me.OriginalNode
                End If
            Next relinkPipe

        End Sub

#End Region

#Region "Constructors"

        Public Sub New(ByVal forWN As WaterNetwork)
            MyBase.New(forWN)
        End Sub

        ''' <summary>
        ''' Constructs a temporary water node onto which forNode is relinked.
        ''' </summary>
        Public Sub New(ByVal forNode As IWaterNode, ByVal relinkPipe As WaterPipe,
                       Optional ByVal undos As IUndoPack = Nothing)
            Me.New(forNode, {relinkPipe}, undos)
        End Sub


        ''' <summary>
        ''' Constructs a temporary water node onto which forNode is relinked.
        ''' </summary>
        Public Sub New(ByVal forNode As IWaterNode, ByVal relinkPipes As IEnumerable(Of WaterPipe),
                       Optional ByVal undos As IUndoPack = Nothing)

            ' The junction joins forNode's network before InstallSelf relinks any pipes.
            MyBase.New(forNode.WaterNetwork)

            InstallSelf(forNode, relinkPipes, undos)

            Me.PeriodUnits = Me.IntervalUnits

        End Sub

#End Region

    End Class

End Namespace

' Lets the user pick a probability distribution from a combo box and edit its parameters in a
' matching input control hosted in a panel. A shared registry maps each distribution name to a
' proxy built from an input control type. The combo holds those proxy objects, and choosing one
' disposes the old input control and creates a new one from the proxy. Selections come either from
' the user through the SelectedValueChanged handler or from code through the SetProxy overloads,
' which detach that handler while changing the index so the panel is built once. Each rebuild
' raises DistributionChanged, which also reapplies Units, and the input control's validation
' messages are shown beside the combo by an error provider.
Option Explicit On
Option Strict On
Option Infer On

Imports Common.Collections
Imports Common.Distributions
Imports Common.Events
Imports Common.Exceptions
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Reflection
Imports Common.Util
Imports System.Linq

Public Partial Class DistributionChooserControl
   Inherits InputVerifiedUserControl


#Region "Event Declarations"

   ''' <summary>
   ''' The Type argument is the newly hosted distribution's type, or Nothing when the panel was left
   ''' empty.
   ''' </summary>
   Public Delegate Sub DistributionChangedEventHandler(
         sender As DistributionChooserControl, args As SingleValueEventArgs(Of Type) )
   Public Event DistributionChanged As DistributionChangedEventHandler

#End Region

#Region "Proxy Pattern Support Classes"

   ''' <summary>
   ''' Describes one selectable distribution, derived from its input control type. The type must
   ''' inherit DistributionInputControl and expose a DIST_TYPE field holding an IDistribution type
   ''' with a non-empty name from GetTypeName. The constructor throws an ApplicationError for each
   ''' violation, so a constructed proxy has all three properties set.
   ''' </summary>
   Private Class Proxy
      Public ReadOnly Property InputControlType As Type
      Public ReadOnly Property DistributionType As Type
      Public ReadOnly Property DistributionName As String

      ''' <summary>
      ''' The combo displays proxies through this text, so it is also what FindStringExact in
      ''' SetProxy(name) matches. It comes from a separate display-name lookup, not from
      ''' DistributionName.
      ''' </summary>
      Public Overrides Function ToString() As String
         Return GetDisplayName( Me.DistributionType, "DisplayName" )
      End Function

      ''' <summary>
      ''' Builds a fresh input control by reflection, passing forDist to its constructor; Nothing
      ''' lets the control start from its own defaults. A distribution whose type is unrelated to
      ''' DistributionType is refused before anything is created.
      ''' </summary>
      Public Function CreateInputControl( Optional forDist As IDistribution = Nothing ) As DistributionInputControl
         If forDist IsNot Nothing AndAlso
            Not IsA( forDist.GetType(), Me.DistributionType, False ) Then

            Throw New ApplicationError(
               "An attempt was made to create a distribution proxy for an input control for distributions of type """ &
               Me.DistributionType.Name & """ using a distribution argument of type """ & forDist.GetType().Name &
               """ which is unrelated." )
         End If
         Return CreateObjectInstance(Of DistributionInputControl)( Me.InputControlType, forDist )
      End Function

      Public Sub New( contType As Type )
         If contType Is Nothing Then
            Throw New ApplicationError(
               "An attempt was made to create a distribution proxy for a null input control type." )
         End If

         If Not IsA( contType, GetType( DistributionInputControl ), False ) Then
            Throw New ApplicationError(
               "An attempt was made to create a distribution proxy for an input control type named """ &
               contType.Name & """ which does not inherit DistributionInputControl." )
         End If

         Me.InputControlType = contType
         ' DIST_TYPE is read as a shared field, hence the Nothing instance passed to GetValue.
         Me.DistributionType = DirectCast( Me.InputControlType.GetField( "DIST_TYPE" ).GetValue( Nothing ), Type )

         If Me.DistributionType Is Nothing Then
            Throw New ApplicationError(
               "An attempt was made to create a distribution proxy for an input control type named """ &
               contType.Name &
               """ which does not define an appropriate DIST_TYPE field holding a Type object of a derived IDistribution." )
         End If

         If Not IsA( Me.DistributionType, GetType( IDistribution ), False ) Then
            Throw New ApplicationError(
               "An attempt was made to create a distribution proxy for an input control type named """ & contType.Name &
               """ which defines a DIST_TYPE field named """ & Me.DistributionType.Name &
               """ which does not inherit IDistribution." )
         End If
         ' This name becomes the registry key, which is why an empty one is rejected.
         Me.DistributionName = GetTypeName(Me.DistributionType, "Name")
         If String.IsNullOrEmpty( Me.DistributionName ) Then
            Throw New ApplicationError(
               "An attempt was made to create a distribution proxy for an input control type named """ & contType.Name &
               """ for use on a distribution of type """ & Me.DistributionType.Name &
               """ which does not have the required TypeNameAttribute." )
         End If
      End Sub
   End Class

   ''' <summary>
   ''' Process-wide table shared by every chooser, keyed by DistributionName. The SortedDictionary
   ''' keeps keys in sorted order, so a chooser loaded from all keys lists distributions sorted by
   ''' name.
   ''' </summary>
   Private Class Registry
      Private Shared _registry As _
         New SortedDictionary(Of String, Proxy)()

      ''' <summary>
      ''' First registration wins. A second proxy with the same name is not stored and False is
      ''' returned, so registering NormalInputControl twice keeps the original proxy.
      ''' </summary>
      Public Shared Function Register( p As Proxy ) As Boolean
         If Not IsRegistered( p.DistributionName ) Then
            _registry.Add( p.DistributionName, p )
            Return True
         Else
            Return False
         End If
      End Function

      Public Shared Sub Unregister( p As Proxy )
         Unregister(p.DistributionName)
      End Sub
      Public Shared Sub Unregister( distName As String )
         _registry.Remove( distName )
      End Sub

      Public Shared Function IsRegistered( p As Proxy ) As Boolean
         Return IsRegistered(p.DistributionName)
      End Function
      Public Shared Function IsRegistered( distName As String ) As Boolean
         Return _registry.ContainsKey( distName )
      End Function

      ''' <summary>
      ''' Looks up by the distribution's TypeName. A null distribution or an unregistered name gives
      ''' Nothing.
      ''' </summary>
      Public Shared Function GetProxyFor( dist As IDistribution ) As Proxy
         If dist Is Nothing Then Return Nothing
         Return GetProxyFor(dist.TypeName)
      End Function
      Public Shared Function GetProxyFor( distName As String ) As Proxy
         Dim res As Proxy = Nothing
         _registry.TryGetValue( distName, res )
         Return res
      End Function
   
      ''' <summary>
      ''' Returns the live dictionary rather than a copy, so later registrations show through it.
      ''' </summary>
      Public Shared Function GetAllProxies() As IReadOnlyDictionary(Of String, Proxy)
         Return _registry
      End Function
   End Class

   ''' <summary>
   ''' Runs once before the class is first used and registers the six built-in input controls. Combo
   ''' order comes from the sorted keys, not from the order of these calls.
   ''' </summary>
   Shared Sub New()
      'The distribution name is used as the object key for the sorted dictionary in the Registry class.

      Registry.Register( New Proxy( GetType( ExponentialInputControl ) ) )
      Registry.Register( New Proxy( GetType( UniformInputControl ) ) )
      Registry.Register( New Proxy( GetType( FixedInputControl ) ) )
      Registry.Register( New Proxy( GetType( LogNormalInputControl ) ) )
      Registry.Register( New Proxy( GetType( NormalInputControl ) ) )
      Registry.Register( New Proxy( GetType( TriangularInputControl ) ) )
   End Sub

#End Region


#Region "Private Member Variables"

   ''' <summary>
   ''' _proxy is the proxy whose control is in the panel. _prevSelVal is the combo item last acted
   ''' on, which the selection handler uses to ignore repeated notifications. _currInputCont is the
   ''' hosted control, or Nothing.
   ''' </summary>
   Private _proxy As Proxy = Nothing
   Private _prevSelVal As Object = Nothing
   Private _currInputCont As DistributionInputControl = Nothing

#End Region

#Region "Constructors"

   Public Sub New()
      Me.New( DistributionChooserControl.Registry.GetAllProxies().Keys )
   End Sub

   ''' <summary>
   ''' allowedDists is enumerated here to refuse an empty sequence and again in LoadProxies, so it
   ''' must be re-enumerable. Each name is looked up in the registry to get the combo item.
   ''' </summary>
   Public Sub New( allowedDists As IEnumerable(Of String) )
      If Not allowedDists.GetEnumerator().MoveNext() Then
         Throw New ApplicationError(
            "There must be at least 1 allowed distribution for selection in the distribution chooser control." )
      End If
      Me.InitializeComponent()
      Me.LoadProxies( allowedDists )
   End Sub

   ''' <summary>
   ''' After the base constructor the panel is empty. A non-null initDist then selects its entry and
   ''' builds a control preloaded with its values. When allowSelect is False the combo is disabled,
   ''' which fixes the distribution type.
   ''' </summary>
   Public Sub New( initDist As IDistribution, Optional allowSelect As Boolean = True )
      Me.New()
      If initDist IsNot Nothing Then Me.SetProxy( initDist )
      Me.comboChooseDist.Enabled = allowSelect
   End Sub
   Public Sub New( initDist As IDistribution, allowedDists As IEnumerable(Of String) )
      Me.New( allowedDists )
      If initDist IsNot Nothing Then Me.SetProxy( initDist )
   End Sub

   ''' <summary>
   ''' Selection goes through the normal handler, so the control starts with default parameters
   ''' rather than an existing distribution.
   ''' </summary>
   Public Sub New( initDistName As String, Optional allowSelect As Boolean = True )
      Me.New()
      Me.SetProxy( initDistName )
      Me.comboChooseDist.Enabled = allowSelect
   End Sub
   Public Sub New( initDistName As String, allowedDists As IEnumerable(Of String) )
      Me.New( allowedDists )
      Me.SetProxy( initDistName )
   End Sub

#End Region

#Region "Public Properties"

   Public Property AllowedDistributions As IEnumerable(Of String)
      Get
         ' Reads back the names of the proxies actually in the combo, as a new list.
         Return Me.comboChooseDist.Items.Cast(Of Proxy)().Select( Function(p) p.DistributionName ).ToList()
      End Get
      Set( value As IEnumerable(Of String) )
         LoadProxies( value )
      End Set
   End Property
   ''' <summary>
   ''' When no control is hosted an empty Log is shown, so testing a chooser with nothing selected
   ''' clears the error display.
   ''' </summary>
   Public Overrides Function TestInput() As Log
      Return Me.SetError( (If(_currInputCont Is Nothing, New Log(), _currInputCont.CheckAllInput()) ) )
   End Function
   Public Overrides Sub StoreInput()
      If _currInputCont IsNot Nothing Then Call _currInputCont.StoreInput()
   End Sub

   Private _units As String = Nothing
   Public Property Units As String
      Get
         Return _units
      End Get
      Set( value As String )
         ' The value is applied immediately to the current distribution and again after each
         ' distribution change through me_DistributionChanged.
         _units = value
         Me.UpdateDistUnits()
      End Set
   End Property

   Public Overridable Property CurrentDistribution As IDistribution
      Get
         ' The value comes from the hosted input control, so it follows each panel rebuild.
         Return If( _currInputCont Is Nothing, Nothing, _currInputCont.Distribution )
      End Get
      Set( value As IDistribution )
         ' Goes through SetProxy(IDistribution), which rebuilds the panel with a control
         ' initialised from value; Nothing clears the panel.
         Me.SetProxy( value )
      End Set
   End Property

   Public ReadOnly Property CurrentDistributionInputControl As DistributionInputControl
      Get
         Return _currInputCont
      End Get
   End Property

#End Region

#Region "Public Methods"

   ''' <summary>
   ''' Adds an input control type for choosers loaded afterwards. An invalid type throws from the
   ''' Proxy constructor, and a duplicate name is ignored because the Register result is discarded.
   ''' </summary>
   Public Shared Sub RegisterDistribution( inputControlType As Type )
      Registry.Register( New Proxy( inputControlType ) )
   End Sub

   ''' <summary>
   ''' Renders the log as HTML table text on the error provider next to the combo. Non-empty text
   ''' narrows the combo to leave room for the icon: for a control 200 wide, the combo is 194
   ''' without messages and 166 with them. The log is returned so that TestInput can pass it on.
   ''' </summary>
   Public Function SetError(msg As Log,
                            Optional showTags As Boolean = False, Optional showCats As Boolean = True,
                            Optional alignment As ErrorIconAlignment = ErrorIconAlignment.MiddleRight,
                            Optional maxEntries As Integer = 12, Optional htmlIfyMsg As Boolean = True
                           ) As Log
      Dim txt As String = Common.Logging.UtilFuncs.HTMLTabularLogData(msg, showTags, showCats, maxEntries, htmlIfyMsg)
      Me.epMain.ErrorText(Me.comboChooseDist) = txt
      Me.epMain.IconAlignment(Me.comboChooseDist) = alignment
      If String.IsNullOrEmpty(txt) Then
         Me.comboChooseDist.Width = Me.Width - 6
         Me.epMain.Icon(Me.comboChooseDist) = Nothing
      Else
         Me.comboChooseDist.Width = Me.Width - 34
         Me.epMain.Icon(Me.comboChooseDist) = msg.Icon
      End If
      Return msg
   End Function

   Protected Overrides Sub OnLoad(e As EventArgs)
      MyBase.OnLoad(e)
      ' Starting with an empty log gives the combo its full width and no icon.
      Me.SetError(New Log(), False, True, ErrorIconAlignment.MiddleRight, 12)
   End Sub

#End Region

#Region "Private and Protected Methods"

   ''' <summary>
   ''' Detaches the message listener before disposing the panel's children, so the chooser stops
   ''' listening to a control that is going away. With no proxy the panel stays empty and the event
   ''' reports Nothing. Otherwise a new control is created from initDist, docked to fill, and the
   ''' event reports the distribution type.
   ''' </summary>
   Protected Overridable Sub SetProxyPanel( Optional initDist As IDistribution = Nothing )
      Me.RemoveInputListeners(_currInputCont)
      Common.GUI.Util.UtilFuncs.DisposeAllChildren( Me.panDistInput )
      If _proxy Is Nothing Then
         _currInputCont = Nothing
         RaiseEvent DistributionChanged( Me, New SingleValueEventArgs(Of Type)(CType(Nothing, Type)) )
      Else
         _currInputCont = _proxy.CreateInputControl( initDist )
         Me.AddInputListeners(_currInputCont)
         _currInputCont.Dock = DockStyle.Fill
         Me.panDistInput.Dock = DockStyle.Fill
         Me.panDistInput.Controls.Add(_currInputCont)

         RaiseEvent DistributionChanged( Me, New SingleValueEventArgs(Of Type)(_proxy.DistributionType) )
      End If
   End Sub

   Protected Overridable Sub LoadAllKnownProxies()
      Me.LoadProxies( DistributionChooserControl.Registry.GetAllProxies().Keys )
   End Sub

   ''' <summary>
   ''' Refills the combo with the selection handler detached, so clearing the items does not tear
   ''' down the panel. The previous proxy object is then reselected; reference equality works
   ''' because items are the shared registry instances. If it is back in the list, the remembered
   ''' distribution is reassigned, which rebuilds the panel with its values. On first load both are
   ''' Nothing, so the panel is cleared and DistributionChanged reports Nothing.
   ''' </summary>
   Protected Overridable Sub LoadProxies( distNames As IEnumerable(Of String) )
      Dim selObj = Me.comboChooseDist.SelectedItem
      Dim dist = Me.CurrentDistribution
      RemoveHandler Me.comboChooseDist.SelectedValueChanged, AddressOf Me.comboChooseDist_SelectedValueChanged
      Try
         Me.comboChooseDist.Items.Clear()
         For Each d As String In distNames : Me.comboChooseDist.Items.Add( _
                                         DistributionChooserControl.Registry.GetProxyFor( d ) ) : Next
      Finally
         AddHandler Me.comboChooseDist.SelectedValueChanged, AddressOf Me.comboChooseDist_SelectedValueChanged
      End Try
      Me.comboChooseDist.SelectedItem = selObj
      If Me.comboChooseDist.SelectedItem Is selObj Then Me.CurrentDistribution = dist
   End Sub

   Private Sub AddInputListeners(cont As DistributionInputControl)
      If cont IsNot Nothing Then AddHandler cont.InputMessagesChanged, AddressOf Me.inputCont_InputMessagesChanged
   End Sub
   Private Sub RemoveInputListeners(cont As DistributionInputControl)
      If cont IsNot Nothing Then RemoveHandler cont.InputMessagesChanged, AddressOf Me.inputCont_InputMessagesChanged
   End Sub
   Private Sub inputCont_InputMessagesChanged( sender As DistributionInputControl, 
                                               args As SingleValueEventArgs(Of Log) )
      Me.SetError(args.Value)
   End Sub

   Private Sub SetProxy( proxy As Proxy, Optional initDist As IDistribution = Nothing )
      _proxy = proxy
      Me.SetProxyPanel(initDist)
   End Sub
   ''' <summary>
   ''' FindStringExact matches the combo's display text. No match gives -1, which clears the
   ''' selection.
   ''' </summary>
   Private Sub SetProxy( name As String )

      'Make the corresponding proxy with input control get selected as if the user had selected it:
      Me.comboChooseDist.SelectedIndex = comboChooseDist.FindStringExact(name)
   End Sub
   ''' <summary>
   ''' Changes the index with the handler detached so that no default control is built, then records
   ''' the item in _prevSelVal. It then builds the panel from dist's registry proxy with dist as the
   ''' initial values. If that name is not among the combo's items, IndexOf gives -1 and the combo
   ''' shows nothing while the panel still hosts a control.
   ''' </summary>
   Private Sub SetProxy( dist As IDistribution )
      RemoveHandler Me.comboChooseDist.SelectedValueChanged, AddressOf Me.comboChooseDist_SelectedValueChanged
      Try
         If dist Is Nothing Then Me.comboChooseDist.SelectedIndex = -1 Else _
            Me.comboChooseDist.SelectedIndex = Me.comboChooseDist.Items.IndexOf( Registry.GetProxyFor( dist.TypeName ) )
      Finally
         AddHandler Me.comboChooseDist.SelectedValueChanged, AddressOf Me.comboChooseDist_SelectedValueChanged
      End Try
      Me._prevSelVal = Me.comboChooseDist.SelectedItem
      If dist Is Nothing Then Me.SetProxy( DirectCast( Nothing, Proxy ), Nothing ) Else _
         Me.SetProxy( Registry.GetProxyFor( dist.TypeName ), dist )
   End Sub

   ''' <summary>
   ''' Handles user choices and SetProxy(name). A repeat of the last item is ignored only while a
   ''' proxy is active, so reselecting after the panel was cleared still builds a control. No
   ''' distribution is passed, so the new control starts with defaults.
   ''' </summary>
   Private Sub comboChooseDist_SelectedValueChanged(sender As Object, e As EventArgs) Handles comboChooseDist.SelectedValueChanged
      Dim val = Me.comboChooseDist.SelectedItem
      If val Is Me._prevSelVal AndAlso Me._proxy IsNot Nothing Then Exit Sub
      Me._prevSelVal = val
      Me.SetProxy(DirectCast(val, Proxy), Nothing)
   End Sub

   Private Sub UpdateDistUnits()
      ' When Units is Nothing, the distribution's own units are left untouched.
      If Me.Units Is Nothing Then Exit Sub
      Dim dist = Me.CurrentDistribution
      If dist Is Nothing Then Exit Sub
      dist.Units = Me.Units
   End Sub

   ''' <summary>
   ''' Each rebuild hosts a control with a different distribution, so units are reapplied on every
   ''' change.
   ''' </summary>
   Private Sub me_DistributionChanged(sender As DistributionChooserControl, args As SingleValueEventArgs(Of Type)) Handles Me.DistributionChanged
      Me.UpdateDistUnits()
   End Sub

#End Region

End Class

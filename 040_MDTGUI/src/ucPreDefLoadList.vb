Imports System.ComponentModel
Imports System.IO
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1SuperTooltip
Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports Common.Util
Imports MDT
Imports MDT.GUI.MDT_Spreadsheet_Items
Imports C1Common.FlexGrid
Imports Common

''' <summary>
''' Lists the stored electrical and thermal load profiles, keeps them in step with their folders,
''' filters them by the toolbar text and lets a row be dragged into the current microgrid.
''' </summary>
Public Class ucPreDefLoadList
    Private WithEvents myMicrogrid As Microgrid

#Region " Declarations "

    ''' <summary>Collection holding known <see cref="StoredTierLoadConfiguration">StoredLoadConfigurations</see>.</summary>
    Private ReadOnly _knownStoredElecConfigs As New BindingList(Of StoredTierLoadConfiguration)
    Private ReadOnly _knownStoredThermConfigs As New BindingList(Of StoredTierLoadConfiguration)

    'Holds the value of the current data directory
    Private _storedElecDataDir As String = Nothing
    Private _storedThermDataDir As String = Nothing

    Private _needElecListReload As Boolean = True
    Private _needThermListReload As Boolean = True

#End Region

#Region " Properties "

    ''' <summary>Returns the <see cref="SessionSettings.StoredElectricalProfileDataDirectory">directory</see> used
    ''' to store the electrical <see cref="StoredTierLoadConfiguration">StoredLoadConfigurations</see>s.</summary>
    Public ReadOnly Property StoredElectricalProfileDataDirectory As String
        Get
            ' Make sure the value is cached so we can still access it in a component's destructor.
            If String.IsNullOrEmpty(_storedElecDataDir) Then
                _storedElecDataDir = Driver.MakeLoadDataDirectory()
            End If
            Return _storedElecDataDir
        End Get
    End Property

    ''' <summary>Returns the <see cref="SessionSettings.StoredThermalProfileDataDirectory">directory</see> used
    ''' to store the thermal <see cref="StoredTierLoadConfiguration">StoredLoadConfigurations</see>s.</summary>
    Public ReadOnly Property StoredThermalProfileDataDirectory As String
        Get
            ' Make sure the value is cached so we can still access it in a component's destructor.
            If String.IsNullOrEmpty(_storedThermDataDir) Then
                _storedThermDataDir = Driver.MakeThermalLoadDataDirectory()
            End If
            Return _storedThermDataDir
        End Get
    End Property

    Public Property Microgrid() As Microgrid
        Get
            Return myMicrogrid
        End Get
        Set(ByVal value As Microgrid)
            myMicrogrid = value
        End Set
    End Property

#End Region

#Region " Boilerplate Event-Handling Code "

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Both lists are flagged so the first idle after loading fills them.
        _needElecListReload = True
        _needThermListReload = True

        'Pass the data source to each tab
        gridPreDefElecLoads.DataSource = _knownStoredElecConfigs
        gridPreDefThermLoads.DataSource = _knownStoredThermConfigs

        ' The designer already turns on EnableRaisingEvents; assigning Path here starts watching
        ' the real data folders.
        fswElecLoadPath.Path = StoredElectricalProfileDataDirectory
        fswThermLoadPath.Path = StoredThermalProfileDataDirectory

        'Remove water demand tab (until that is fully implemented)
        tcPreDefLoads.TabPages.Remove(tpDemand)

        ' Reloads run from System.Windows.Forms.Application.Idle rather than from the watcher events, so a burst of
        ' file events only sets a flag and the folder is read once when the UI goes idle.
        AddHandler System.Windows.Forms.Application.Idle, AddressOf application_Idle
    End Sub

    Private Sub me_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' System.Windows.Forms.Application.Idle is a shared event, so without this removal it would keep calling into
        ' this control after disposal.
        RemoveHandler System.Windows.Forms.Application.Idle, AddressOf application_Idle
        ' Dropping the reference also detaches the WithEvents handlers from the microgrid.
        myMicrogrid = Nothing
    End Sub

#End Region

    ''' <exclude/>
    Private Sub application_Idle(sender As Object, args As EventArgs)
        'We must be able to ignore this event at design time
        If Me.DesignMode Then Exit Sub

        If _needElecListReload Then
            ReloadElecList()
            ' The flag is cleared only after a successful reload; if ReloadElecList throws, the
            ' reload is tried again on the next idle.
            _needElecListReload = False
        End If
        If _needThermListReload Then
            ReloadThermList()
            _needThermListReload = False
        End If
    End Sub

#Region " Methods & Functions "

    Private Sub ReloadElecList()
        If Me.DesignMode Then Exit Sub

        'The data directory should have been set up in OnLoad(); abort this operation if it hasn't
        Dim thisDataDir As String = StoredElectricalProfileDataDirectory
        If thisDataDir Is Nothing Then Exit Sub

        gridPreDefElecLoads.BeginUpdate()
        Dim logger As New Log()

        Try
            'Clear the list because we are going to set up a new set of results
            _knownStoredElecConfigs.Clear()

            ' Only *.msrd files in the top folder are listed; subfolders are not searched.
            For Each fileName As String In Directory.GetFiles(thisDataDir, "*.msrd")
                Dim newResult As New StoredTierLoadConfiguration(fileName)
                ' The notes read here feed the hover tooltip in the MouseMove handler.
                newResult.LoadNotesOnly(logger, True)
                _knownStoredElecConfigs.Add(newResult)
            Next
        Finally
            ' This runs in Finally so the filter is reapplied and the grid leaves update mode even
            ' when a file fails to load partway through the list.
            ApplyFilter()
            gridPreDefElecLoads.EndUpdate()
        End Try
    End Sub

    Private Sub ReloadThermList()
        If Me.DesignMode Then Exit Sub

        'The data directory should have been set up in OnLoad(); abort this operation if it hasn't
        Dim thisDataDir As String = StoredThermalProfileDataDirectory
        If thisDataDir Is Nothing Then Exit Sub

        gridPreDefThermLoads.BeginUpdate()
        Dim logger As New Log()

        Try
            'Clear the list because we are going to set up a new set of results
            _knownStoredThermConfigs.Clear()

            For Each fileName As String In Directory.GetFiles(thisDataDir, "*.msrd")
                Dim newResult As New StoredTierLoadConfiguration(fileName)
                newResult.LoadNotesOnly(logger, True)
                _knownStoredThermConfigs.Add(newResult)
            Next
        Finally
            ApplyFilter()
            gridPreDefThermLoads.EndUpdate()
        End Try
    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        ' Refresh reloads only the visible tab. Any other tab gives Nothing from CurrentGrid, and
        ' the click does nothing.
        If CurrentGrid() Is gridPreDefElecLoads Then
            _needElecListReload = True
        ElseIf CurrentGrid() Is gridPreDefThermLoads Then
            _needThermListReload = True
        End If
    End Sub

    Private Function CurrentGrid() As C1FlexGrid
        If tcPreDefLoads.SelectedTab Is tpElectrical Then
            Return gridPreDefElecLoads
        ElseIf tcPreDefLoads.SelectedTab Is tpThermal Then
            Return gridPreDefThermLoads
        Else
            Return Nothing
        End If
    End Function

    Private Sub gridPreDefElecLoads_MouseMove(sender As Object, e As MouseEventArgs) Handles gridPreDefElecLoads.MouseMove
        Dim item As StoredTierLoadConfiguration = GetBoundRowItem(Of StoredTierLoadConfiguration)(gridPreDefElecLoads, gridPreDefElecLoads.MouseRow)
        If item IsNot Nothing AndAlso e.Button = MouseButtons.Left Then
            Dim source As String = item.StringID
            ' Any move with the left button held over a row starts a drag. Microgrid must be
            ' assigned before then, since its load sections are read here.
            Dim dragData As LoadSectionDropRep = New LoadSectionDropRep(GenerateTempName(Of ILoadSection)(source, 1, myMicrogrid.LoadSections(False), True, True), item)
            gridPreDefElecLoads.DoDragDrop(New DataObject("DropNode", dragData), DragDropEffects.Copy Or DragDropEffects.Link)
        Else
            If item IsNot Nothing Then
                If toolTip.GetToolTip(gridPreDefElecLoads) <> item.Notes Then
                    'Give a new tooltip
                    toolTip.SetToolTip(gridPreDefElecLoads, HTMLifyNewlines(item.Notes))
                End If
            Else
                ' Hovering off the data rows clears the tooltip.
                toolTip.SetToolTip(gridPreDefElecLoads, String.Empty)
            End If
        End If
    End Sub

    Private Sub gridPreDefThermLoads_MouseMove(sender As Object, e As MouseEventArgs) Handles gridPreDefThermLoads.MouseMove
        Dim item As StoredTierLoadConfiguration = GetBoundRowItem(Of StoredTierLoadConfiguration)(gridPreDefThermLoads, gridPreDefThermLoads.MouseRow)
        If item IsNot Nothing AndAlso e.Button = MouseButtons.Left Then
            Dim source As String = item.StringID
            Dim dragData As ThermalLoadDropRep = New ThermalLoadDropRep(GenerateTempName(Of ThermalLoad)(source, 1, myMicrogrid.ThermalLoads, True, True), item)
            gridPreDefThermLoads.DoDragDrop(New DataObject("DropNode", dragData), DragDropEffects.Copy Or DragDropEffects.Link)
        Else
            If item IsNot Nothing Then
                If toolTip.GetToolTip(gridPreDefThermLoads) <> item.Notes Then
                    'Give a new tooltip
                    toolTip.SetToolTip(gridPreDefThermLoads, HTMLifyNewlines(item.Notes))
                End If
            Else
                toolTip.SetToolTip(gridPreDefThermLoads, String.Empty)
            End If
        End If
    End Sub


#End Region

#Region " Filewatcher Events "

    ''' <summary>
    ''' The watchers' SynchronizingObject is this control, so these handlers run on the UI thread
    ''' and can set the flags directly.
    ''' </summary>
    Private Sub fswElecLoadPath_AddedRemovedChanged(sender As Object, e As FileSystemEventArgs) Handles fswElecLoadPath.Changed, fswElecLoadPath.Created, fswElecLoadPath.Deleted, fswElecLoadPath.Renamed
        _needElecListReload = True
    End Sub

    Private Sub fswThermLoadPath_AddedRemovedChanged(sender As Object, e As FileSystemEventArgs) Handles fswThermLoadPath.Changed, fswThermLoadPath.Created, fswThermLoadPath.Deleted, fswThermLoadPath.Renamed
        _needThermListReload = True
    End Sub

#End Region

#Region " Filter Events "

    Private Sub txtFilter_TextChanged(sender As Object, e As EventArgs) Handles txtFilter.TextChanged
        ApplyFilter()
    End Sub

    Private Sub tsbClearFilter_Click(sender As Object, e As EventArgs) Handles tsbClearFilter.Click
        ' Setting Text raises TextChanged, which reapplies the now empty filter.
        txtFilter.Text = String.Empty
    End Sub

    Private Sub ApplyFilter()

        Dim filter As ConditionFilter = Nothing
        If Not String.IsNullOrEmpty(txtFilter.Text) Then
            filter = New ConditionFilter()
            filter.Conditions(0).Operator = ConditionOperator.Contains
            filter.Conditions(0).Parameter = txtFilter.Text
        End If

        ' One filter object is shared by all three grids and tests column 0 only. Nothing removes
        ' the filter, so empty text shows every row.
        gridPreDefThermLoads.Cols(0).Filter = filter
        gridPreDefElecLoads.Cols(0).Filter = filter
        gridPreDefWaterDemands.Cols(0).Filter = filter
    End Sub

#End Region

End Class

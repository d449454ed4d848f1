' Gathers the state this sizing capability works with, all of it reached through its single
' microgrid: the market, battery, solar generator, DER list and wind generator list. The Bus,
' LoadSections and SetLoadTier members all read the first bus of that microgrid. Model reads the
' first model of SystemOfSystems. Install always throws. Log entry registration chains the base
' Entity entries with this class's LOGENTMGR entries.
Imports DERConEval.Solvers
Imports MDT.Tuples.Value
Imports Common
Imports Common.Collections.Extensions
Imports Common.Databinding
Imports Common.Events
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports DRANONO
Imports MDT.Reflection
Imports MDT.Reflection.ReflectionUtils
Imports Common.Exceptions

''' <summary>
''' A capability to size DERs, optionally Wind and Solar generators,
''' and optionally construct installations that serve Loads
''' for a single bus in a microgrid
''' given a load, a set of candidate DERs and some objective criteria
''' </summary>
Partial Public Class MicrogridSizingCapability
    Inherits SiteEntity

    ''' <summary>
    ''' These events surround a change of the Solvers value: the Changed variant carries undo
    ''' information and the Canceled variant reports a change that did not go ahead.
    ''' </summary>
    Public Event ChangingSolver As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, ModifyingValueEventArgs(Of Solvers))
    Public Event AfterChangingSolver As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, ModifyingValueEventArgs(Of Solvers))
    Public Event ChangedSolver As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, ModifiedValueWithUndoEventArgs(Of Solvers))
    Public Event ChangeSolverCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridSizingCapability, ModifyValueCanceledEventArgs(Of Solvers))

    ''' <summary>
    ''' WithEvents lets Handles clauses in other parts of the partial class react to these objects,
    ''' and assigning a new object to a field moves those handlers to it.
    ''' </summary>
    Private WithEvents myMicrogrid As Microgrid
    Private WithEvents myMarket As Market
    Private WithEvents myBattery As MSCBattery
    Private WithEvents mySolarGenerator As MSCSolarGenerator
    Private WithEvents myDERs As UIDObservableKeyedBindingListWithUndo(Of DER)
    Private WithEvents myWindGenerators As UIDObservableKeyedBindingListWithUndo(Of MSCWindGenerator)

    Public Property SystemOfSystems As DRANONO.SystemOfSystems
    Public Property BaselineCostConstraint As MSCBaselineCostConstraint
    Public Property InvestmentsCostConstraint As MSCInvestmentsCostConstraint

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of MicrogridSizingCapability)(Me, "Name")
        End Get
    End Property

    Public ReadOnly Property Model As DRANONO.Model
        Get
            ' Only the first entry of SystemOfSystems.Models is exposed as the model.
            Return SystemOfSystems.Models(0)
        End Get
    End Property

    Public Overrides Sub Install(into As Site, Optional undos As IUndoPack = Nothing)
        ' Always throws, so this capability can never be placed into a Site through the SiteEntity
        ' install path.
        Throw New ApplicationError("Cannot install a solver into a site.")
    End Sub

    Public Sub SetLoadTier(value As LoadTier)
        Try
            ' Walks bus 0, then load section 0, then data set 0; the empty Catch means any failure
            ' along that path, including a wrong cast, leaves the tier untouched.
            Dim loadData As LoadDataWithTier = CType(myMicrogrid.Busses(0).LoadSections(0), ILoadContainer).LoadDataSets(0)
            ' An existing tier is never replaced, so after several calls the first value set stays
            ' in place.
            If loadData.LoadTier Is Nothing Then
                loadData.LoadTier = value
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        ' This class's prototypes are appended after those the base class added.
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    Public Shared Overloads Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        ' The base Entity entries are registered before this class's own entries.
        Common.Entities.Entity.RegisterAllLogEntries(Of String)(reg)
        LOGENTMGR.RegisterAllEntries(Of String)(reg)
    End Sub

    Public ReadOnly Property Market As Market
        Get
            Return myMarket
        End Get
    End Property

    Public ReadOnly Property Battery As MSCBattery
        Get
            Return myBattery
        End Get
    End Property

    Public ReadOnly Property SolarGenerator As MSCSolarGenerator
        Get
            Return mySolarGenerator
        End Get
    End Property

    Public ReadOnly Property LoadSections As IKeyedCollectionWithUndo(Of Guid, ILoadSection)
        Get
            ' Like Bus, this reads bus 0 only.
            Return myMicrogrid.Busses(0).LoadSections
        End Get
    End Property

    Public ReadOnly Property Bus As Bus
        Get
            Return myMicrogrid.Busses(0)
        End Get
    End Property

    <EventAffiliatedValue>
    Public Property MaxPaybackPeriod As Double
        Get
            Return _maxPaybackPeriod
        End Get
        Set(value As Double)
            ' A plain assignment is forwarded to the MaxPaybackPeriod overload that takes an
            ' UndoPack, here a new one with an empty name.
            Me.MaxPaybackPeriod(New UndoPack("")) = value
        End Set
    End Property

End Class

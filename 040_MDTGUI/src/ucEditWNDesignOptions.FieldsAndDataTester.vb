' Holds the shared and per-instance state of the water network design options editor, plus the
' data tester that checks the network for its wizard tree. The tester walks every design option in
' order and runs either a usability check or a notes to-do check on it. It tags each result with
' the option's index and the grid name gridDesOpts, then merges all results into one Log. The
' shared constructor builds the column description dictionaries once, and the instance constructor
' builds the per-grid map after the designer controls exist.
Option Strict On
Option Explicit On

Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Entities.GUI
Imports Common.GUI
Imports Common.GUI.FlexGridUtils
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Wizard.GUI

Partial Public Class ucEditWNDesignOptions
    Inherits MDTUserControl

#Region "Fields"

    ''' <summary>
    ''' Shared message managers for failed removals, additions and moves; they differ only in their
    ''' title text and are created once for all instances.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As LogMessageManager = New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As LogMessageManager = New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")
    Protected Shared ReadOnly MMMoveFailed As LogMessageManager = New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Move Failed")
    ''' <summary>
    ''' Shared empty lists, one per network element type, common to all instances of the control.
    ''' </summary>
    Private Shared ReadOnly EMPTY_OPT_SRC As UIDObservableKeyedBindingList(Of WaterNetworkDesignOption) = New UIDObservableKeyedBindingList(Of WaterNetworkDesignOption)
    Private Shared ReadOnly EMPTY_PIPE_SRC As New UIDObservableKeyedBindingList(Of WaterPipe)
    Private Shared ReadOnly EMPTY_RESERVOIR_SRC As New UIDObservableKeyedBindingList(Of WaterReservoir)
    Private Shared ReadOnly EMPTY_VALVE_SRC As New UIDObservableKeyedBindingList(Of WaterValve)
    Private Shared ReadOnly EMPTY_TANK_SRC As New UIDObservableKeyedBindingList(Of WaterStorageTank)
    Private Shared ReadOnly EMPTY_JUNCTION_SRC As New UIDObservableKeyedBindingList(Of WaterJunction)
    Private Shared ReadOnly EMPTY_PUMP_SRC As New UIDObservableKeyedBindingList(Of WaterPump)

    ''' <summary>
    ''' Editor controls created once per instance and kept for its lifetime; the four spec selectors
    ''' are all built with the same False argument.
    ''' </summary>
    Private ReadOnly _pSpecEditor As New ucPipeSpecSelector(False)
    Private ReadOnly _tSpecEditor As New ucTankSpecSelector(False)
    Private ReadOnly _vSpecEditor As New ucValveSpecSelector(False)
    Private ReadOnly _pmpSpecEditor As New ucPumpSpecSelector(False)
    Private ReadOnly _fmEditor As New ucEditFailureModes()
    Private ReadOnly _fcEditor As New ucEditFragilityCurves()
    Private ReadOnly _pipeNodeEditor As New ucWaterNodeSelector()
    ''' <summary>
    ''' Maps each grid to its dictionary of column descriptions; the capacity of 20 only presizes
    ''' the dictionary and is not a limit.
    ''' </summary>
    Private ReadOnly _descPropMap As New Dictionary(Of C1.Win.C1FlexGrid.C1FlexGrid, IReadOnlyDictionary(Of String, String))(20)
    ''' <summary>
    ''' Note editor ties for grids; the capacity of 15 only presizes the list.
    ''' </summary>
    Private ReadOnly _notesBinders As New List(Of FlexGridNoteEditorTie)(15)

#End Region

#Region "Nested Types"

    ''' <summary>
    ''' Checks a WaterNetworkDesignOption and all property Entities of the design option for necessary
    ''' but missing data.  Returns a Log if any bad data is found.
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester
        ''' <summary>
        ''' Network whose design options both TestEntry overloads walk; set only by the constructor.
        ''' </summary>
        Private ReadOnly _wn As WaterNetwork

#Region "Methods"

        ''' <summary>
        ''' The overload that receives the tree manager ignores it and runs the usability check.
        ''' </summary>
        Public Overloads Overrides Function TestEntry(entry As WizardTreeEntry, ByVal mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, _wn)
        End Function

        ''' <summary>
        ''' Builds one Log over all design options of wn; with no options the result is an empty
        ''' Log, and a Nothing wn fails on the DesignOptions access.
        ''' </summary>
        Public Shared Function ErrorTest(entry As WizardTreeEntry, ByVal wn As WaterNetwork) As Log
            Dim result As New Log

            For curOptNum As Integer = 0 To wn.DesignOptions.Count - 1
                Dim curResult As Log = Test(wn.DesignOptions(curOptNum))
                ' The navigation is built from the option's position, so the third option gets
                ' index 2 and its results are paired with that index and gridDesOpts.
                Dim nav As New UtilFuncs.C1FlexGridRowColNavigation(curOptNum, Nothing, 0)
                UpdateUserData(curResult, entry, New Common.Util.Pair(Of String, UtilFuncs.BasicNavigation)("gridDesOpts", nav))
                ' Each option's annotated Log is folded into the running result one option at a
                ' time.
                result.Merge(curResult)
            Next curOptNum

            Return result
        End Function

        ''' <summary>
        ''' Each Test overload delegates to the element's VerifyUsability with a Nothing argument;
        ''' ErrorTest uses only the design option overload.
        ''' </summary>
        Public Shared Overloads Function Test(opt As WaterNetworkDesignOption) As Log
            Return opt.VerifyUsability(Nothing)
        End Function

        Public Shared Overloads Function Test(p As WaterPipe) As Log
            Return p.VerifyUsability(Nothing)
        End Function

        Public Shared Overloads Function Test(p As WaterPump) As Log
            Return p.VerifyUsability(Nothing)
        End Function

        Public Shared Overloads Function Test(t As WaterStorageTank) As Log
            Return t.VerifyUsability(Nothing)
        End Function

        Public Shared Overloads Function Test(v As WaterValve) As Log
            Return v.VerifyUsability(Nothing)
        End Function

        Public Shared Overloads Function Test(j As WaterJunction) As Log
            Return j.VerifyUsability(Nothing)
        End Function

        Public Shared Overloads Function Test(r As WaterReservoir) As Log
            Return r.VerifyUsability(Nothing)
        End Function

        ''' <summary>
        ''' The single-argument overload checks notes for to-do items instead of usability, over the
        ''' same network.
        ''' </summary>
        Public Overloads Overrides Function TestEntry(entry As WizardTreeEntry) As Log
            Return TaskTest(entry, _wn)
        End Function

        ''' <summary>
        ''' Mirrors ErrorTest step for step but calls the design option TaskTest, so its results
        ''' carry the same index and grid name annotations.
        ''' </summary>
        Public Shared Overloads Function TaskTest(entry As WizardTreeEntry, ByVal wn As WaterNetwork) As Log
            Dim result As New Log

            For curOptNum As Integer = 0 To wn.DesignOptions.Count - 1
                Dim curResult As Log = TaskTest(wn.DesignOptions(curOptNum))
                Dim nav As New UtilFuncs.C1FlexGridRowColNavigation(curOptNum, Nothing, 0)
                UpdateUserData(curResult, entry, New Common.Util.Pair(Of String, UtilFuncs.BasicNavigation)("gridDesOpts", nav))
                result.Merge(curResult)
            Next curOptNum

            Return result
        End Function

        ''' <summary>
        ''' Each TaskTest overload calls CheckNotesForToDos with Nothing and True; they differ only
        ''' in element type.
        ''' </summary>
        Public Shared Overloads Function TaskTest(opt As WaterNetworkDesignOption) As Log
            Return opt.CheckNotesForToDos(Nothing, True)
        End Function

        Public Shared Overloads Function TaskTest(p As WaterPipe) As Log
            Return p.CheckNotesForToDos(Nothing, True)
        End Function

        Public Shared Overloads Function TaskTest(p As WaterPump) As Log
            Return p.CheckNotesForToDos(Nothing, True)
        End Function

        Public Shared Overloads Function TaskTest(t As WaterStorageTank) As Log
            Return t.CheckNotesForToDos(Nothing, True)
        End Function

        Public Shared Overloads Function TaskTest(v As WaterValve) As Log
            Return v.CheckNotesForToDos(Nothing, True)
        End Function

        Public Shared Overloads Function TaskTest(j As WaterJunction) As Log
            Return j.CheckNotesForToDos(Nothing, True)
        End Function

        Public Shared Overloads Function TaskTest(r As WaterReservoir) As Log
            Return r.CheckNotesForToDos(Nothing, True)
        End Function

        ''' <summary>
        ''' Stores the network without checking it; a Nothing network makes both TestEntry overloads
        ''' throw when they read DesignOptions.
        ''' </summary>
        Public Sub New(ByVal wn As WaterNetwork)
            _wn = wn
        End Sub

#End Region

    End Class

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Runs once, before the class's shared members are first used and after the shared field
    ''' initializers above. Design options start with two custom entries and pumps with three line
    ''' entries before the UtilFuncs helpers add the common ones; the other dictionaries start
    ''' empty. Pipes and tanks use AddSpecifiedColumnDescriptions, while pumps, valves, junctions
    ''' and reservoirs use the Unreliable variant.
    ''' </summary>
    Shared Sub New()
        OPT_PROP_DESC = New Dictionary(Of String, String) From {
            {"EnumeratedSize", MicrogridDesignOption.EnumeratedSizeDescription},
            {"Realizations", "Use the buttons in this column to view and select from the possible ways this design option can be realized."}
        }
        UtilFuncs.AddEntityColumnDescriptions(OPT_PROP_DESC, "design option")
        PUMP_PROP_DESC = New Dictionary(Of String, String) From {
            {"FirstNodeCol", Line.FirstNodeDescription},
            {"SecondNodeCol", Line.SecondNodeDescription},
            {"Length", Line.LengthDescription}
        }
        UtilFuncs.AddSpecifiedUnreliableColumnDescriptions(PUMP_PROP_DESC, "pump")
        VALVE_PROP_DESC = New Dictionary(Of String, String)
        UtilFuncs.AddSpecifiedUnreliableColumnDescriptions(VALVE_PROP_DESC, "valve")
        PIPE_PROP_DESC = New Dictionary(Of String, String)
        UtilFuncs.AddSpecifiedColumnDescriptions(PIPE_PROP_DESC, "pipe")
        TANK_PROP_DESC = New Dictionary(Of String, String)
        UtilFuncs.AddSpecifiedColumnDescriptions(TANK_PROP_DESC, "tank")
        JUNCTION_PROP_DESC = New Dictionary(Of String, String)
        UtilFuncs.AddSpecifiedUnreliableColumnDescriptions(JUNCTION_PROP_DESC, "junction")
        RESERVOIR_PROP_DESC = New Dictionary(Of String, String)
        UtilFuncs.AddSpecifiedUnreliableColumnDescriptions(RESERVOIR_PROP_DESC, "reservoir")
    End Sub

    ''' <summary>
    ''' InitializeComponent runs first, so the designer-created controls exist before
    ''' BuildPropDescMap is called.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        BuildPropDescMap()
    End Sub

#End Region

End Class

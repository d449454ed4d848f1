Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports Common
Imports Common.Collections
Imports Common.ComponentModel
Imports Common.ComponentModel.Annotations
Imports Common.Data.Hierarchies
Imports Common.Data.Utils
Imports Common.Databinding
Imports Common.Entities.GUI
Imports Common.Extensions
Imports Common.Threading
Imports Common.Undoing
Imports Common.Utils
Imports MDT.GUI.ComponentModel.Data
Imports DRANONO

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ucEditMGConstraints
    Inherits MDTUserControl

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    'Contains property descriptions

#Region " MGConstraints Data-Binding "

#Region " Constraint Types "

#Region " Constraint Type Binding Lists "

    ''' <summary>
    ''' List of cost constraint types.
    ''' </summary>
    Private Shared ReadOnly COST_CON_TYPES As BindingList(Of MicrogridConstraint.Prototype)

    ''' <summary>
    ''' List of load constraint types.
    ''' </summary>
    Private Shared ReadOnly LOAD_CON_TYPES As BindingList(Of MicrogridConstraint.Prototype)

    ''' <summary>
    ''' List of fuel constraint types.
    ''' </summary>
    Private Shared ReadOnly FUEL_CON_TYPES As BindingList(Of MicrogridConstraint.Prototype)

    ''' <summary>
    ''' List of efficiency constraint types.
    ''' </summary>
    Private Shared ReadOnly EFF_CON_TYPES As BindingList(Of MicrogridConstraint.Prototype)

    ''' <summary>
    ''' List of renewable constraint types.
    ''' </summary>
    Private Shared ReadOnly RENEW_CON_TYPES As BindingList(Of MicrogridConstraint.Prototype)

    ''' <summary>
    ''' List of footprint constraint types.
    ''' </summary>
    Private Shared ReadOnly FOOT_CON_TYPES As BindingList(Of MicrogridConstraint.Prototype)

    ''' <summary>
    ''' List of operational constraint types.
    ''' </summary>
    Private Shared ReadOnly OP_CON_TYPES As BindingList(Of MicrogridConstraint.Prototype)

    ''' <summary>
    ''' List of powerflow constraint types.
    ''' </summary>
    Private Shared ReadOnly PFLOW_CON_TYPES As BindingList(Of MicrogridConstraint.Prototype)

    ''' <summary>
    ''' List of mission constraint types.
    ''' </summary>
    Private Shared ReadOnly MISSION_CON_TYPES As BindingList(Of SiteConstraint.Prototype)

    ''' <summary>
    '''  List of mission functional constraint types.
    ''' </summary>
    Private Shared ReadOnly MISSION_FUNC_CON_TYPES As BindingList(Of SiteConstraint.Prototype)

#End Region

#End Region

#Region " Constraint Sources "

    ''' <summary>
    ''' The powerflow constraints of the <see cref="myMicrogrid"/>.
    ''' </summary>
    Private WithEvents myPFMetrics As ObservableBindingListWithUndo(Of MicrogridPowerflowConstraint)

    ''' <summary>
    ''' The mission constraints of the <see cref="mySite"/>.
    ''' </summary>
    Private WithEvents myMissionMetrics As ObservableBindingListWithUndo(Of SiteMissionConstraint)

    ''' <summary>
    ''' The mission function constraints of the <see cref="mySite"/>.
    ''' </summary>
    Private WithEvents myMissionFuncMetrics As ObservableBindingListWithUndo(Of SiteMissionFunctionConstraint)

#End Region

#End Region

    ''' <summary>
    ''' Unlike the fields above it, this one is not ReadOnly, so it can be reassigned at any time
    ''' and is Nothing until first set; code that reads it has to allow for Nothing.
    ''' </summary>
    Private _copyTab As C1.Win.C1SplitContainer.C1SplitContainer

End Class

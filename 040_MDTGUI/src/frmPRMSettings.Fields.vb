' Holds the control and settings-object fields of the partial frmPRMSettings form. Every field is
' declared WithEvents, so any method of the class can handle its events through a Handles clause.
Imports MDT.GUI.Wizards
Imports MDT.GUI.Common
Imports TTIControls = MDT.AC.GUI.Controls
Imports TTIWizards = MDT.AC.GUI.Wizards
Imports Common.Events
Imports Common.GUI
Imports GUI.Application
Imports Common.Tuples

Partial Public Class frmPRMSettings
    Inherits MDT.GUI.MDTSiteForm

    Protected Friend WithEvents gridPropaneTanks As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents PropaneTankBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents tpPropaneRefueler As System.Windows.Forms.TabPage
    ''' <summary>
    ''' The propane quantity, period and TofD inputs are plain TextBoxes, so their values arrive as
    ''' text and must be parsed before use as numbers.
    ''' </summary>
    Protected Friend WithEvents txtPropaneMaxQty As System.Windows.Forms.TextBox
    Protected Friend WithEvents txtPropanePeriod As System.Windows.Forms.TextBox
    Protected Friend WithEvents labPropaneMaxQty As System.Windows.Forms.Label
    Protected Friend WithEvents txtPropaneTofD As System.Windows.Forms.TextBox
    Protected Friend WithEvents labPropanePeriod As System.Windows.Forms.Label
    Protected Friend WithEvents labPropaneTofD As System.Windows.Forms.Label
    Protected Friend WithEvents ckbUseReliability As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbUseFragility As System.Windows.Forms.CheckBox
    Protected Friend WithEvents comboPFPrec As System.Windows.Forms.ComboBox
    Protected Friend WithEvents labPFPrec As System.Windows.Forms.Label

#Region "PRM Simulation Settings"

    ''' <summary>
    ''' Because this field is WithEvents, assigning a new PRMSettings instance moves any
    ''' Handles-bound handlers from the old object to the new one, and Nothing leaves none attached.
    ''' </summary>
    Protected WithEvents mySettings As PRMSettings

#End Region

#Region "PRM MG Settings"

    Protected WithEvents myPRMMGSettings As PRMMicrogridSettings

#End Region

#Region "Startup Controller Settings"

    Protected WithEvents myStartupContSettings As StartupControllerSettings

#End Region

#Region "MicrogridController Settings"

    ''' <summary>
    ''' The same reassignment rule holds for the microgrid, startup controller and microgrid
    ''' controller settings fields.
    ''' </summary>
    Protected WithEvents myMGContSettings As MicrogridControllerSettings

#End Region

End Class

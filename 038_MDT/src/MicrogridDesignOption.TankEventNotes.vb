Imports Common
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Databinding
Imports Common.Logging
Imports Common.Tuples
Imports Common.Util
Imports System.ComponentModel.DataAnnotations
Imports System.Linq.Expressions
Imports System.Text.Json.Serialization
Imports System.Numerics
Imports System.Math
Imports Common.Math.RootFinding
Imports System.Text.Json
Imports Common.Utilities.Text.Ascii
Imports Common.Undoing
Imports Microsoft.WindowsAPICodePack.Dialogs
Imports Common.Propane
Imports Common.DataManagement
Imports MDT.Data
Imports Common.Utilities

Partial Public Class MicrogridDesignOption
    Inherits MicrogridEntity
    Implements IOptionalEntity
    Implements IComplexOption

    ' This event occurs when adding dieselTank was canceled
    ' This event occurs when dieselTank is about to be removed from Me.DieselTank
    ' This event occurs after dieselTank is being removed from Me.DieselTank
    ' This event occurs after dieselTank was removed from Me.DieselTank
    ' This event occurs when removing dieselTank was canceled
    ' This event occurs before the DieselTank is moved within Me.DieselTank list
    ' This event occurs after the DieselTank is being moved within Me.DieselTank list
    ' This event occurs after the DieselTank was moved within Me.DieselTank list
    ' This event occurs when moving the DieselTank was canceled


    ' This event occurs before the propaneTank is added to the PropaneTank list
    ' This event occurs after the propaneTank is being added to the PropaneTank list
    ' This event occurs after a PropaneTank was added to the PropaneTank list
    ' This event occurs when adding propaneTank was canceled

End Class

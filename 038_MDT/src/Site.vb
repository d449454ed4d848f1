' Part of the Site class: string tags for fuel cost values, private backing fields for the power
' utility, fuel costs, delivery charges and a name-validation flag, and two events typed on
' SolarResource list changes.
Option Strict On

Imports C = MDT.Constants
Imports Common.Logging
Imports Common.Events
Imports Common.Collections
Imports Common.Databinding
Imports Common.Extensions.MathExt
Imports Common.Undoing
Imports Common.Entities
Imports Common.Serialization
Imports Common.Time
Imports Common.Exceptions
Imports Common.Util
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Reflection
Imports DRANONO
Imports MDT.MDTLogEntryTypeDescriptions
Imports Common
Imports Common.Checking
Imports Common.Units
Imports MathExt
Imports MDT.Serialization
Imports System.Text.Json

<TypeName("site")>
Partial Public Class Site
    Inherits SystemOfSystems


#Region "Fields"

    ' every type has its own LogEntryManager

    Private Const DIESEL_COST_TAG As String = "DieselCost"
    ''' <summary>
    ''' These tags are compile-time constants, so their values are inlined wherever they are used,
    ''' and changing one changes every key built from it.
    ''' </summary>
    Private Const DIESEL_DEL_CHRG_TAG As String = "DieselDelCharge"
    Private Const PROPANE_COST_TAG As String = "PropaneCost"
    Private Const PROPANE_DEL_CHRG_TAG As String = "PropaneDelCharge"
    Private Const NAT_GAS_COST_TAG As String = "NatGasCost"

    ''' <summary>
    ''' As a reference field, this is Nothing until a PowerUtility is assigned.
    ''' </summary>
    Private _utility As PowerUtility

    ''' <summary>
    ''' The cost and charge fields are Doubles that stay 0 until set.
    ''' </summary>
    Private _dieselDeliveryCharge As Double

    Private _dieselFuelCost As Double

    Private _propaneDeliveryCharge As Double

    Private _propaneFuelCost As Double

    Private _natGasCost As Double

    ''' <summary>
    ''' Starts as False, the Boolean default.
    ''' </summary>
    Private _validateNames As Boolean

#End Region

#Region "Events"

    ''' <summary>
    ''' Handlers receive the Site as sender and ModifyingListEventArgs of SolarResource. RaiseEvent
    ''' does nothing when no handler is attached.
    ''' </summary>
    Public Event AddingSolarResource As Common.Events.UtilFuncs.EventHandler(Of Site, ModifyingListEventArgs(Of SolarResource))
    Public Event AfterAddingSolarResource As Common.Events.UtilFuncs.EventHandler(Of Site, ModifyingListEventArgs(Of SolarResource))

#End Region ' Events

End Class

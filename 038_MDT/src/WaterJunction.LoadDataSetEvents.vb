Option Strict On
Option Explicit On
Option Infer Off

Imports MDT
Imports System.Reflection

Imports MELVARIA.WaterTools.Constants
Imports MELVARIA.ReadWrite.MELVARIAKeyWords

Imports Common
Imports Common.Collections
Imports Common.ComponentModel
Imports Common.Databinding
Imports Common.Distributions
Imports Common.Events
Imports Common.ExceptionManagement
Imports Common.ExceptionManagement.StandardExceptions
Imports Common.Identification
Imports Common.LibraryTools
Imports Common.Logging
Imports Common.RandomVariables
Imports Common.ReadWrite.Reporting
Imports Common.Serialization
Imports Common.Tuples
Imports Common.Undoing
Imports Common.Util
Imports Common.WaterOptions
Imports Common.DataManagement
Imports Common.DataManagement.FieldDataManagement
Imports Common.MathOptions


Namespace Global.MDT
<Serializable> _
<TypeNameAttribute("water junction")> _
Partial Public Class WaterJunction
    Inherits WaterNodeEntity
    Implements ILoadContainer, IElevated, IGridComponent

#Region "Event Handlers"

#Region "Loads"

#Region "Collection"

    'Data set

    '**AddingLoadData
    <NonSerialized()> _
    Public Event AddingLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingListEventArgs(Of LoadDataWithTier)) _
        Implements ILoadContainer.AddingLoadDataSet
    '**AfterAddingLoadData
    <NonSerialized()> _
    Public Event AfterAddingLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingListEventArgs(Of LoadDataWithTier)) _
        Implements ILoadContainer.AfterAddingLoadDataSet
    '**AddedLoadData
    <NonSerialized()> _
    Public Event AddedLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifiedListWithUndoEventArgs(Of LoadDataWithTier)) _
        Implements ILoadContainer.AddedLoadDataSet
    '**AddLoadDataSetCanceled
    <NonSerialized()> _
    Public Event AddLoadDataSetCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyListCanceledEventArgs(Of LoadDataWithTier)) _
        Implements ILoadContainer.AddLoadDataSetCanceled
    '**RemovingLoadDataSet
    <NonSerialized()> _
    Public Event RemovingLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingListEventArgs(Of LoadDataWithTier)) _
        Implements ILoadContainer.RemovingLoadDataSet
    '**AfterRemovingLoadDataSet
    <NonSerialized()> _
    Public Event AfterRemovingLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingListEventArgs(Of LoadDataWithTier)) _
        Implements ILoadContainer.AfterRemovingLoadDataSet
    '**RemovedLoadDataSet
    <NonSerialized()> _
    Public Event RemovedLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifiedListWithUndoEventArgs(Of LoadDataWithTier)) _
        Implements ILoadContainer.RemovedLoadDataSet

#End Region

#End Region

#End Region


End Class

End Namespace

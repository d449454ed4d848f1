' Keeps, for each piece of equipment in a parameter study, a list of candidate specs, and for each
' complex design option, its list of realizations. It then relays change notifications from a
' design-option realization list as this class's own events. Add and remove cancellations pass
' straight through. A pending removal is tagged with a "Parameter Study" removal context. A
' completed removal is recorded in an undo pack before it is announced.
Option Strict On
Option Explicit On
Option Infer Off

#Region " Imports "

Imports System.ComponentModel
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Undoing

#End Region

Partial Public Class ParameterStudyConfig
#Region " Fields "

#End Region

#Region " Constructors "
#End Region

#Region " Serialization "

#End Region

#Region " Destructors "
#End Region

#Region " Public Events "

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Each dictionary maps one equipment instance to its spec list and starts with capacity 5. The
    ''' fields are ReadOnly, so entries are changed in place and the dictionaries themselves are
    ''' never replaced.
    ''' </summary>
    Private ReadOnly _dgSpecs As _
        New UIDDictionary(Of DieselGenerator, Common.Collections.IList(Of DieselGeneratorSpec))(5)
    Private ReadOnly _pgSpecs As _
        New UIDDictionary(Of PropaneGenerator, Common.Collections.IList(Of PropaneGeneratorSpec))(5)
    Private ReadOnly _ngSpecs As _
        New UIDDictionary(Of NaturalGasGenerator, Common.Collections.IList(Of NaturalGasGeneratorSpec))(5)
    Private ReadOnly _sgSpecs As _
        New UIDDictionary(Of SolarGenerator, Common.Collections.IList(Of SolarGeneratorSpec))(5)
    Private ReadOnly _wgSpecs As _
        New UIDDictionary(Of WindGenerator, Common.Collections.IList(Of WindGeneratorSpec))(5)
    Private ReadOnly _hgSpecs As _
        New UIDDictionary(Of HydroGenerator, Common.Collections.IList(Of HydroGeneratorSpec))(5)
    Private ReadOnly _batSpecs As _
        New UIDDictionary(Of Battery, Common.Collections.IList(Of BatterySpec))(5)
    Private ReadOnly _invSpecs As _
        New UIDDictionary(Of Inverter, Common.Collections.IList(Of InverterSpec))(5)
    Private ReadOnly _upsSpecs As _
        New UIDDictionary(Of UninterruptiblePowerSupply, Common.Collections.IList(Of UPSSpec))(5)
    Private ReadOnly _lineSpecs As _
        New UIDDictionary(Of Line, Common.Collections.IList(Of LineSpec))(5)
    Private ReadOnly _dtSpecs As _
        New UIDDictionary(Of DieselTank, Common.Collections.IList(Of DieselTankSpec))(5)
    Private ReadOnly _ptSpecs As _
        New UIDDictionary(Of PropaneTank, Common.Collections.IList(Of PropaneTankSpec))(5)
    Private ReadOnly _swSpecs As _
        New UIDDictionary(Of [Switch], Common.Collections.IList(Of SwitchSpec))(5)
    Private ReadOnly _transSpecs As _
        New UIDDictionary(Of Transformer, Common.Collections.IList(Of TransformerSpec))(5)
    ''' <summary>
    ''' Holds every realization offered for each complex option, while _SelectedRealizations holds
    ''' only the chosen one per option.
    ''' </summary>
    Private ReadOnly _desOpts As _
        New UIDDictionary(Of IComplexOption, Common.Collections.IList(Of IComplexOptionRealization))(5)


#Region " Design Option "

    ''' <summary>
    ''' The Complex Option Realization that has been selected for each Complex Option.</summary>
        Private _SelectedRealizations As New UIDDictionary(Of IComplexOption, IComplexOptionRealization)(5)

#End Region 'Design Option

#End Region

#Region " Private Methods "


    ''' <summary>
    ''' Re-raises a cancelled add under this object as sender, leaving the original args untouched.
    ''' </summary>
    Private Sub myDesignOptionRealizations_AddItemCanceled(sender As Object,
                                             args As ModifyListCanceledEventArgs(Of IComplexOptionRealization))
        RaiseEvent AddDesignOptionRealizationCanceled(Me, args)
    End Sub

    Private Sub myDesignOptionRealizations_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of IComplexOptionRealization))
        ' In VB the hidden RemovingDesignOptionRealizationEvent field is Nothing when no handler
        ' is attached, so the removal context is only built when someone will read it.
        If RemovingDesignOptionRealizationEvent Is Nothing Then Return
        ' Overwrites args.Context so that listeners see this removal as coming from the parameter
        ' study.
        args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Of IComplexOptionRealization)("Parameter Study", args)
        RaiseEvent RemovingDesignOptionRealization(Me, args)
    End Sub

    ''' <summary>
    ''' Forwarded unchanged, after the removing stage and before the removed notification.
    ''' </summary>
    Private Sub myDesignOptionRealizations_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of IComplexOptionRealization))
        RaiseEvent AfterRemovingDesignOptionRealization(Me, args)
    End Sub


    Private Sub myDesignOptionRealizations_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of IComplexOptionRealization))
        Dim mySender As UIDObservableKeyedBindingListWithUndo(Of IComplexOptionRealization) = CType(sender, UIDObservableKeyedBindingListWithUndo(Of IComplexOptionRealization))
        ' The Removed event delegate is passed in, and a Nothing result means no undo pack
        ' applies. In that case nothing is recorded and no Removed event is raised.
        Dim undoPack As IUndoPack = ResolveUndoPack(Of IComplexOptionRealization)(mySender, RemovedDesignOptionRealizationEvent)
        If undoPack Is Nothing Then Return
        ' Captures the list, the removed item and its former index, which undoing the removal
        ' needs, with the same "Parameter Study" context used while removing.
        undoPack.Add(New CheckedUndoableListRemove(Of IComplexOptionRealization)(
                     mySender, args.Item, args.Index, Common.Entities.UtilFuncs.MakeRemovalContext(Of IComplexOptionRealization)("Parameter Study", args)))
        ' Wraps the original args together with the undo pack, so subscribers can add their own
        ' undo steps to the same pack.
        RaiseEvent RemovedDesignOptionRealization(Me, New ModifiedListWithUndoEventArgs(Of IComplexOptionRealization)(args, undoPack))
    End Sub


    ''' <summary>
    ''' Forwards a cancelled removal unchanged, so listeners can react when a veto stops the item
    ''' from leaving the list.
    ''' </summary>
    Private Sub myDesignOptionRealizations_RemoveItemCanceled(sender As Object,
                                            args As ModifyListCanceledEventArgs(Of IComplexOptionRealization))
        RaiseEvent RemoveDesignOptionRealizationCanceled(Me, args)
    End Sub

#End Region

End Class

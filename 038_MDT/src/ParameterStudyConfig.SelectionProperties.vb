Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Serialization
Imports Common.Serializing
Imports Common.Structures
Imports Common.Undoing
Imports ICSharpCode.SharpZipLib.Zip
Imports MDT.ManagedUnits
Imports MDT.DataManagement
Imports MDT.DataManagement.ExcelDataTypes
Imports DP = Common.Parsing.DelegateParse
Imports DA = Common.Databinding.DataAdapter

Partial Public Class ParameterStudyConfig

#Region "Properties: To Be Modeled"

#Region "Design Option Of This Entity"

    ''' <summary>
    ''' Unlike the selection maps, this value can be replaced wholesale, and the setter stores
    ''' Nothing without a check.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public Property DesOptOfEntity As IComplexOption
        Get
            Return _DesOptOfEntity
        End Get
        Set(value As IComplexOption)
            ' Plain assignment: setting this raises none of the events declared in this class, so
            ' subscribers are not told when the entity's design option is replaced.
            _DesOptOfEntity = value
        End Set
    End Property

#End Region

#Region "Selected Realizations"

    ''' <summary>
    ''' Used to point to the currently selected realization of a given option.
    ''' </summary>
    Public ReadOnly Property SelectedRealizations As UIDDictionary(Of IComplexOption, IComplexOptionRealization)
        Get
            ' This returns the stored dictionary, so edits made through it change which
            ' realization counts as selected for each option.
            Return _SelectedRealizations
        End Get
    End Property

#End Region

#Region "Line"

    ''' <summary>
    ''' The key is a Line representing a line in the network.
    ''' The value is a list of LineSpec representing the chosen specifications
    ''' of the line.
    ''' </summary>
    Public ReadOnly Property LineSelections As IDictionary(Of Line, IList(Of LineSpec))
        Get
            ' This returns the stored dictionary itself, not a copy. Adding a key or editing a
            ' spec list through it changes the study directly. ReadOnly only stops the dictionary
            ' reference from being replaced; the same holds for every equipment map below.
            Return _lineSpecs
        End Get
    End Property

#End Region

#Region "Transformer"

    ''' <summary>
    ''' This returns the live dictionary, so changes made through it alter the transformer specs
    ''' under study.
    ''' </summary>
    Public ReadOnly Property TransformerSelections As IDictionary(Of Transformer, IList(Of TransformerSpec))
        Get
            Return _transSpecs
        End Get
    End Property

#End Region

#Region "Switch"

    ''' <summary>
    ''' This returns the live dictionary, so changes made through it alter the switch specs under
    ''' study.
    ''' </summary>
    Public ReadOnly Property SwitchSelections As IDictionary(Of Switch, IList(Of SwitchSpec))
        Get
            Return _swSpecs
        End Get
    End Property

#End Region

#Region "Diesel Generator"

    ''' <summary>
    ''' The key is a DieselGenerator representing a diesel generator in the network.
    ''' The value is a list of DieselGeneratorSpec representing the chosen specifications.
    ''' </summary>
    Public ReadOnly Property DieselGeneratorSelections As IDictionary(Of DieselGenerator, IList(Of DieselGeneratorSpec))
        Get
            Return _dgSpecs
        End Get
    End Property

#End Region

#Region "Propane Generator"

    Public ReadOnly Property PropaneGeneratorSelections As IDictionary(Of PropaneGenerator, IList(Of PropaneGeneratorSpec))
        Get
            Return _pgSpecs
        End Get
    End Property

#End Region

#Region "Natural Gas Generator"

    Public ReadOnly Property NaturalGasGeneratorSelections As IDictionary(Of NaturalGasGenerator, IList(Of NaturalGasGeneratorSpec))
        Get
            Return _ngSpecs
        End Get
    End Property

#End Region

#Region "Solar Generator"

    Public ReadOnly Property SolarGeneratorSelections As IDictionary(Of SolarGenerator, IList(Of SolarGeneratorSpec))
        Get
            Return _sgSpecs
        End Get
    End Property

#End Region

#Region "Wind Generator"

    Public ReadOnly Property WindGeneratorSelections As IDictionary(Of WindGenerator, IList(Of WindGeneratorSpec))
        Get
            Return _wgSpecs
        End Get
    End Property

#End Region

#Region "Hydro Generator"

    Public ReadOnly Property HydroGeneratorSelections As IDictionary(Of HydroGenerator, IList(Of HydroGeneratorSpec))
        Get
            Return _hgSpecs
        End Get
    End Property

#End Region

#Region "Battery"

    ''' <summary>
    ''' This returns the live dictionary. Battery spec removals have their own events below, but
    ''' edits made through this dictionary go straight to the stored lists.
    ''' </summary>
    Public ReadOnly Property BatterySelections As IDictionary(Of Battery, IList(Of BatterySpec))
        Get
            Return _batSpecs
        End Get
    End Property

#End Region

#Region "Inverter"

    Public ReadOnly Property InverterSelections As IDictionary(Of Inverter, IList(Of InverterSpec))
        Get
            Return _invSpecs
        End Get
    End Property

#End Region

#Region "UPS"

    Public ReadOnly Property UPSSelections As IDictionary(Of UninterruptiblePowerSupply, IList(Of UPSSpec))
        Get
            Return _upsSpecs
        End Get
    End Property

#End Region

#Region "Diesel Tank"

    Public ReadOnly Property DieselTankSelections As IDictionary(Of DieselTank, IList(Of DieselTankSpec))
        Get
            Return _dtSpecs
        End Get
    End Property
#End Region

#Region "PropaneTank"

    Public ReadOnly Property PropaneTankSelections As IDictionary(Of PropaneTank, IList(Of PropaneTankSpec))
        Get
            Return _ptSpecs
        End Get
    End Property

#End Region

#End Region

#Region "Properties: Contextual"

#Region "Design Options"

    ''' <summary>
    ''' The key is an IComplexOption representing a design option in the network.
    ''' The value is a list of IComplexOptionRealization representing the realizations of the design option that will
    ''' be considered to build the network from.
    ''' </summary>
    ''' <remarks>If any of the collections returned by this method are empty, then the corresponding equipment
    ''' will not be modeled at all in the network.</remarks>
    Public ReadOnly Property DesignOptionSelections As IDictionary(Of IComplexOption, IList(Of IComplexOptionRealization))
        Get
            ' This returns the stored dictionary, so emptying a list through it stops that
            ' option's equipment from being modeled, per the remark above.
            Return _desOpts
        End Get
    End Property

#End Region

#End Region

#Region "Events"

#Region "Battery Spec"

#End Region

#Region "Design Option Realization"

#End Region

#End Region

End Class

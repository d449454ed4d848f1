Option Strict Off
Option Explicit On

'''<summary>
'''Represents a strongly typed in-memory cache of data.
'''</summary>
<Global.System.Serializable(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.ComponentModel.ToolboxItem(true),  _
 Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedDataSetSchema"),  _
 Global.System.Xml.Serialization.XmlRootAttribute("SpecificationDBDataSet"),  _
 Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.DataSet")>  _
Partial Public Class SpecificationDBDataSet
    Inherits Global.System.Data.DataSet
    
    Private tableBatterySpecs As BatterySpecsDataTable
    
    Private tableWindGeneratorSpecs As WindGeneratorSpecsDataTable
    
    Private tableDieselGeneratorSpecs As DieselGeneratorSpecsDataTable
    
    Private tableDieselTankSpecs As DieselTankSpecsDataTable
    
    Private tableFailureModes As FailureModesDataTable
    
    Private tableHeadLossValues As HeadLossValuesDataTable
    
    Private tableHeadVsFlowValues As HeadVsFlowValuesDataTable
    
    Private tableHydroGeneratorSpecs As HydroGeneratorSpecsDataTable
    
    Private tableInverterSpecs As InverterSpecsDataTable
    
    Private tableLineSpecs As LineSpecsDataTable
    
    Private tableNaturalGasGeneratorSpecs As NaturalGasGeneratorSpecsDataTable
    
    Private tableSolarGeneratorSpecs As SolarGeneratorSpecsDataTable
    
    Private tableSwitchSpecs As SwitchSpecsDataTable
    
    Private tableTransformerSpecs As TransformerSpecsDataTable
    
    Private tableUPSSpecs As UPSSpecsDataTable
    
    Private tableVersionInfo As VersionInfoDataTable
    
    Private tableVolumeVsLevelValues As VolumeVsLevelValuesDataTable
    
    Private tableWaterPipeSpecs As WaterPipeSpecsDataTable
    
    Private tableWaterPumpSpecs As WaterPumpSpecsDataTable
    
    Private tableWaterStorageTankSpecs As WaterStorageTankSpecsDataTable
    
    Private tableWaterValveSpecs As WaterValveSpecsDataTable
    
    Private tablePropaneGeneratorSpecs As PropaneGeneratorSpecsDataTable
    
    Private tablePropaneTankSpecs As PropaneTankSpecsDataTable
    
    Private _schemaSerializationMode As Global.System.Data.SchemaSerializationMode = Global.System.Data.SchemaSerializationMode.IncludeSchema
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Sub New()
        MyBase.New
        Me.BeginInit
        Me.InitClass
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler MyBase.Tables.CollectionChanged, schemaChangedHandler
        AddHandler MyBase.Relations.CollectionChanged, schemaChangedHandler
        Me.EndInit
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context, false)
        If (Me.IsBinarySerialized(info, context) = true) Then
            Me.InitVars(false)
            Dim schemaChangedHandler1 As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
            AddHandler Me.Tables.CollectionChanged, schemaChangedHandler1
            AddHandler Me.Relations.CollectionChanged, schemaChangedHandler1
            Return
        End If
        Dim strSchema As String = CType(info.GetValue("XmlSchema", GetType(String)),String)
        If (Me.DetermineSchemaSerializationMode(info, context) = Global.System.Data.SchemaSerializationMode.IncludeSchema) Then
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
            If (Not (ds.Tables("BatterySpecs")) Is Nothing) Then
                MyBase.Tables.Add(New BatterySpecsDataTable(ds.Tables("BatterySpecs")))
            End If
            If (Not (ds.Tables("WindGeneratorSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New WindGeneratorSpecsDataTable(ds.Tables("WindGeneratorSpecs")))
            End If
            If (Not (ds.Tables("DieselGeneratorSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New DieselGeneratorSpecsDataTable(ds.Tables("DieselGeneratorSpecs")))
            End If
            If (Not (ds.Tables("DieselTankSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New DieselTankSpecsDataTable(ds.Tables("DieselTankSpecs")))
            End If
            If (Not (ds.Tables("FailureModes")) Is Nothing) Then
                MyBase.Tables.Add(New FailureModesDataTable(ds.Tables("FailureModes")))
            End If
            If (Not (ds.Tables("HeadLossValues")) Is Nothing) Then
                MyBase.Tables.Add(New HeadLossValuesDataTable(ds.Tables("HeadLossValues")))
            End If
            If (Not (ds.Tables("HeadVsFlowValues")) Is Nothing) Then
                MyBase.Tables.Add(New HeadVsFlowValuesDataTable(ds.Tables("HeadVsFlowValues")))
            End If
            If (Not (ds.Tables("HydroGeneratorSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New HydroGeneratorSpecsDataTable(ds.Tables("HydroGeneratorSpecs")))
            End If
            If (Not (ds.Tables("InverterSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New InverterSpecsDataTable(ds.Tables("InverterSpecs")))
            End If
            If (Not (ds.Tables("LineSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New LineSpecsDataTable(ds.Tables("LineSpecs")))
            End If
            If (Not (ds.Tables("NaturalGasGeneratorSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New NaturalGasGeneratorSpecsDataTable(ds.Tables("NaturalGasGeneratorSpecs")))
            End If
            If (Not (ds.Tables("SolarGeneratorSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New SolarGeneratorSpecsDataTable(ds.Tables("SolarGeneratorSpecs")))
            End If
            If (Not (ds.Tables("SwitchSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New SwitchSpecsDataTable(ds.Tables("SwitchSpecs")))
            End If
            If (Not (ds.Tables("TransformerSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New TransformerSpecsDataTable(ds.Tables("TransformerSpecs")))
            End If
            If (Not (ds.Tables("UPSSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New UPSSpecsDataTable(ds.Tables("UPSSpecs")))
            End If
            If (Not (ds.Tables("VersionInfo")) Is Nothing) Then
                MyBase.Tables.Add(New VersionInfoDataTable(ds.Tables("VersionInfo")))
            End If
            If (Not (ds.Tables("VolumeVsLevelValues")) Is Nothing) Then
                MyBase.Tables.Add(New VolumeVsLevelValuesDataTable(ds.Tables("VolumeVsLevelValues")))
            End If
            If (Not (ds.Tables("WaterPipeSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New WaterPipeSpecsDataTable(ds.Tables("WaterPipeSpecs")))
            End If
            If (Not (ds.Tables("WaterPumpSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New WaterPumpSpecsDataTable(ds.Tables("WaterPumpSpecs")))
            End If
            If (Not (ds.Tables("WaterStorageTankSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New WaterStorageTankSpecsDataTable(ds.Tables("WaterStorageTankSpecs")))
            End If
            If (Not (ds.Tables("WaterValveSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New WaterValveSpecsDataTable(ds.Tables("WaterValveSpecs")))
            End If
            If (Not (ds.Tables("PropaneGeneratorSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New PropaneGeneratorSpecsDataTable(ds.Tables("PropaneGeneratorSpecs")))
            End If
            If (Not (ds.Tables("PropaneTankSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New PropaneTankSpecsDataTable(ds.Tables("PropaneTankSpecs")))
            End If
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
            Me.InitVars
        Else
            Me.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
        End If
        Me.GetSerializationData(info, context)
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler MyBase.Tables.CollectionChanged, schemaChangedHandler
        AddHandler Me.Relations.CollectionChanged, schemaChangedHandler
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property BatterySpecs() As BatterySpecsDataTable
        Get
            Return Me.tableBatterySpecs
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property WindGeneratorSpecs() As WindGeneratorSpecsDataTable
        Get
            Return Me.tableWindGeneratorSpecs
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property DieselGeneratorSpecs() As DieselGeneratorSpecsDataTable
        Get
            Return Me.tableDieselGeneratorSpecs
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property DieselTankSpecs() As DieselTankSpecsDataTable
        Get
            Return Me.tableDieselTankSpecs
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property FailureModes() As FailureModesDataTable
        Get
            Return Me.tableFailureModes
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property HeadLossValues() As HeadLossValuesDataTable
        Get
            Return Me.tableHeadLossValues
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property HeadVsFlowValues() As HeadVsFlowValuesDataTable
        Get
            Return Me.tableHeadVsFlowValues
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property HydroGeneratorSpecs() As HydroGeneratorSpecsDataTable
        Get
            Return Me.tableHydroGeneratorSpecs
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property InverterSpecs() As InverterSpecsDataTable
        Get
            Return Me.tableInverterSpecs
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property LineSpecs() As LineSpecsDataTable
        Get
            Return Me.tableLineSpecs
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property NaturalGasGeneratorSpecs() As NaturalGasGeneratorSpecsDataTable
        Get
            Return Me.tableNaturalGasGeneratorSpecs
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property SolarGeneratorSpecs() As SolarGeneratorSpecsDataTable
        Get
            Return Me.tableSolarGeneratorSpecs
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property SwitchSpecs() As SwitchSpecsDataTable
        Get
            Return Me.tableSwitchSpecs
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property TransformerSpecs() As TransformerSpecsDataTable
        Get
            Return Me.tableTransformerSpecs
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property UPSSpecs() As UPSSpecsDataTable
        Get
            Return Me.tableUPSSpecs
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property VersionInfo() As VersionInfoDataTable
        Get
            Return Me.tableVersionInfo
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property VolumeVsLevelValues() As VolumeVsLevelValuesDataTable
        Get
            Return Me.tableVolumeVsLevelValues
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property WaterPipeSpecs() As WaterPipeSpecsDataTable
        Get
            Return Me.tableWaterPipeSpecs
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property WaterPumpSpecs() As WaterPumpSpecsDataTable
        Get
            Return Me.tableWaterPumpSpecs
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property WaterStorageTankSpecs() As WaterStorageTankSpecsDataTable
        Get
            Return Me.tableWaterStorageTankSpecs
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property WaterValveSpecs() As WaterValveSpecsDataTable
        Get
            Return Me.tableWaterValveSpecs
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property PropaneGeneratorSpecs() As PropaneGeneratorSpecsDataTable
        Get
            Return Me.tablePropaneGeneratorSpecs
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property PropaneTankSpecs() As PropaneTankSpecsDataTable
        Get
            Return Me.tablePropaneTankSpecs
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.BrowsableAttribute(true),  _
     Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible)>  _
    Public Overrides Property SchemaSerializationMode() As Global.System.Data.SchemaSerializationMode
        Get
            Return Me._schemaSerializationMode
        End Get
        Set
            Me._schemaSerializationMode = value
        End Set
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public Shadows ReadOnly Property Tables() As Global.System.Data.DataTableCollection
        Get
            Return MyBase.Tables
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
     Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public Shadows ReadOnly Property Relations() As Global.System.Data.DataRelationCollection
        Get
            Return MyBase.Relations
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Sub InitializeDerivedDataSet()
        Me.BeginInit
        Me.InitClass
        Me.EndInit
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Overrides Function Clone() As Global.System.Data.DataSet
        Dim cln As SpecificationDBDataSet = CType(MyBase.Clone,SpecificationDBDataSet)
        cln.InitVars
        cln.SchemaSerializationMode = Me.SchemaSerializationMode
        Return cln
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Function ShouldSerializeTables() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Function ShouldSerializeRelations() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Sub ReadXmlSerializable(ByVal reader As Global.System.Xml.XmlReader)
        If (Me.DetermineSchemaSerializationMode(reader) = Global.System.Data.SchemaSerializationMode.IncludeSchema) Then
            Me.Reset
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXml(reader)
            If (Not (ds.Tables("BatterySpecs")) Is Nothing) Then
                MyBase.Tables.Add(New BatterySpecsDataTable(ds.Tables("BatterySpecs")))
            End If
            If (Not (ds.Tables("WindGeneratorSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New WindGeneratorSpecsDataTable(ds.Tables("WindGeneratorSpecs")))
            End If
            If (Not (ds.Tables("DieselGeneratorSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New DieselGeneratorSpecsDataTable(ds.Tables("DieselGeneratorSpecs")))
            End If
            If (Not (ds.Tables("DieselTankSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New DieselTankSpecsDataTable(ds.Tables("DieselTankSpecs")))
            End If
            If (Not (ds.Tables("FailureModes")) Is Nothing) Then
                MyBase.Tables.Add(New FailureModesDataTable(ds.Tables("FailureModes")))
            End If
            If (Not (ds.Tables("HeadLossValues")) Is Nothing) Then
                MyBase.Tables.Add(New HeadLossValuesDataTable(ds.Tables("HeadLossValues")))
            End If
            If (Not (ds.Tables("HeadVsFlowValues")) Is Nothing) Then
                MyBase.Tables.Add(New HeadVsFlowValuesDataTable(ds.Tables("HeadVsFlowValues")))
            End If
            If (Not (ds.Tables("HydroGeneratorSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New HydroGeneratorSpecsDataTable(ds.Tables("HydroGeneratorSpecs")))
            End If
            If (Not (ds.Tables("InverterSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New InverterSpecsDataTable(ds.Tables("InverterSpecs")))
            End If
            If (Not (ds.Tables("LineSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New LineSpecsDataTable(ds.Tables("LineSpecs")))
            End If
            If (Not (ds.Tables("NaturalGasGeneratorSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New NaturalGasGeneratorSpecsDataTable(ds.Tables("NaturalGasGeneratorSpecs")))
            End If
            If (Not (ds.Tables("SolarGeneratorSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New SolarGeneratorSpecsDataTable(ds.Tables("SolarGeneratorSpecs")))
            End If
            If (Not (ds.Tables("SwitchSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New SwitchSpecsDataTable(ds.Tables("SwitchSpecs")))
            End If
            If (Not (ds.Tables("TransformerSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New TransformerSpecsDataTable(ds.Tables("TransformerSpecs")))
            End If
            If (Not (ds.Tables("UPSSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New UPSSpecsDataTable(ds.Tables("UPSSpecs")))
            End If
            If (Not (ds.Tables("VersionInfo")) Is Nothing) Then
                MyBase.Tables.Add(New VersionInfoDataTable(ds.Tables("VersionInfo")))
            End If
            If (Not (ds.Tables("VolumeVsLevelValues")) Is Nothing) Then
                MyBase.Tables.Add(New VolumeVsLevelValuesDataTable(ds.Tables("VolumeVsLevelValues")))
            End If
            If (Not (ds.Tables("WaterPipeSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New WaterPipeSpecsDataTable(ds.Tables("WaterPipeSpecs")))
            End If
            If (Not (ds.Tables("WaterPumpSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New WaterPumpSpecsDataTable(ds.Tables("WaterPumpSpecs")))
            End If
            If (Not (ds.Tables("WaterStorageTankSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New WaterStorageTankSpecsDataTable(ds.Tables("WaterStorageTankSpecs")))
            End If
            If (Not (ds.Tables("WaterValveSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New WaterValveSpecsDataTable(ds.Tables("WaterValveSpecs")))
            End If
            If (Not (ds.Tables("PropaneGeneratorSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New PropaneGeneratorSpecsDataTable(ds.Tables("PropaneGeneratorSpecs")))
            End If
            If (Not (ds.Tables("PropaneTankSpecs")) Is Nothing) Then
                MyBase.Tables.Add(New PropaneTankSpecsDataTable(ds.Tables("PropaneTankSpecs")))
            End If
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
            Me.InitVars
        Else
            Me.ReadXml(reader)
            Me.InitVars
        End If
    End Sub
    
End Class

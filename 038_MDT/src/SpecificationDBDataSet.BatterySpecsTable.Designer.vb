Option Strict Off
Option Explicit On

Partial Public Class SpecificationDBDataSet
    Inherits Global.System.Data.DataSet
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Protected Overrides Function GetSchemaSerializable() As Global.System.Xml.Schema.XmlSchema
        Dim stream As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
        Me.WriteXmlSchema(New Global.System.Xml.XmlTextWriter(stream, Nothing))
        stream.Position = 0
        Return Global.System.Xml.Schema.XmlSchema.Read(New Global.System.Xml.XmlTextReader(stream), Nothing)
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Friend Overloads Sub InitVars()
        Me.InitVars(True)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Friend Overloads Sub InitVars(ByVal initTable As Boolean)
        Me.tableBatterySpecs = CType(MyBase.Tables("BatterySpecs"),SpecificationDBDataSet.BatterySpecsDataTable)
        If (initTable = True) Then
            If (Not (Me.tableBatterySpecs) Is Nothing) Then
                Me.tableBatterySpecs.InitVars
            End If
        End If
        Me.tableWindGeneratorSpecs = CType(MyBase.Tables("WindGeneratorSpecs"),SpecificationDBDataSet.WindGeneratorSpecsDataTable)
        If (initTable = True) Then
            If (Not (Me.tableWindGeneratorSpecs) Is Nothing) Then
                Me.tableWindGeneratorSpecs.InitVars
            End If
        End If
        Me.tableDieselGeneratorSpecs = CType(MyBase.Tables("DieselGeneratorSpecs"),SpecificationDBDataSet.DieselGeneratorSpecsDataTable)
        If (initTable = True) Then
            If (Not (Me.tableDieselGeneratorSpecs) Is Nothing) Then
                Me.tableDieselGeneratorSpecs.InitVars
            End If
        End If
        Me.tableDieselTankSpecs = CType(MyBase.Tables("DieselTankSpecs"),SpecificationDBDataSet.DieselTankSpecsDataTable)
        If (initTable = True) Then
            If (Not (Me.tableDieselTankSpecs) Is Nothing) Then
                Me.tableDieselTankSpecs.InitVars
            End If
        End If
        Me.tableFailureModes = CType(MyBase.Tables("FailureModes"),SpecificationDBDataSet.FailureModesDataTable)
        If (initTable = True) Then
            If (Not (Me.tableFailureModes) Is Nothing) Then
                Me.tableFailureModes.InitVars
            End If
        End If
        Me.tableHeadLossValues = CType(MyBase.Tables("HeadLossValues"),SpecificationDBDataSet.HeadLossValuesDataTable)
        If (initTable = True) Then
            If (Not (Me.tableHeadLossValues) Is Nothing) Then
                Me.tableHeadLossValues.InitVars
            End If
        End If
        Me.tableHeadVsFlowValues = CType(MyBase.Tables("HeadVsFlowValues"),SpecificationDBDataSet.HeadVsFlowValuesDataTable)
        If (initTable = True) Then
            If (Not (Me.tableHeadVsFlowValues) Is Nothing) Then
                Me.tableHeadVsFlowValues.InitVars
            End If
        End If
        Me.tableHydroGeneratorSpecs = CType(MyBase.Tables("HydroGeneratorSpecs"),SpecificationDBDataSet.HydroGeneratorSpecsDataTable)
        If (initTable = True) Then
            If (Not (Me.tableHydroGeneratorSpecs) Is Nothing) Then
                Me.tableHydroGeneratorSpecs.InitVars
            End If
        End If
        Me.tableInverterSpecs = CType(MyBase.Tables("InverterSpecs"),SpecificationDBDataSet.InverterSpecsDataTable)
        If (initTable = True) Then
            If (Not (Me.tableInverterSpecs) Is Nothing) Then
                Me.tableInverterSpecs.InitVars
            End If
        End If
        Me.tableLineSpecs = CType(MyBase.Tables("LineSpecs"),SpecificationDBDataSet.LineSpecsDataTable)
        If (initTable = True) Then
            If (Not (Me.tableLineSpecs) Is Nothing) Then
                Me.tableLineSpecs.InitVars
            End If
        End If
        Me.tableNaturalGasGeneratorSpecs = CType(MyBase.Tables("NaturalGasGeneratorSpecs"),SpecificationDBDataSet.NaturalGasGeneratorSpecsDataTable)
        If (initTable = True) Then
            If (Not (Me.tableNaturalGasGeneratorSpecs) Is Nothing) Then
                Me.tableNaturalGasGeneratorSpecs.InitVars
            End If
        End If
        Me.tableSolarGeneratorSpecs = CType(MyBase.Tables("SolarGeneratorSpecs"),SpecificationDBDataSet.SolarGeneratorSpecsDataTable)
        If (initTable = True) Then
            If (Not (Me.tableSolarGeneratorSpecs) Is Nothing) Then
                Me.tableSolarGeneratorSpecs.InitVars
            End If
        End If
        Me.tableSwitchSpecs = CType(MyBase.Tables("SwitchSpecs"),SpecificationDBDataSet.SwitchSpecsDataTable)
        If (initTable = True) Then
            If (Not (Me.tableSwitchSpecs) Is Nothing) Then
                Me.tableSwitchSpecs.InitVars
            End If
        End If
        Me.tableTransformerSpecs = CType(MyBase.Tables("TransformerSpecs"),SpecificationDBDataSet.TransformerSpecsDataTable)
        If (initTable = True) Then
            If (Not (Me.tableTransformerSpecs) Is Nothing) Then
                Me.tableTransformerSpecs.InitVars
            End If
        End If
        Me.tableUPSSpecs = CType(MyBase.Tables("UPSSpecs"),SpecificationDBDataSet.UPSSpecsDataTable)
        If (initTable = True) Then
            If (Not (Me.tableUPSSpecs) Is Nothing) Then
                Me.tableUPSSpecs.InitVars
            End If
        End If
        Me.tableVersionInfo = CType(MyBase.Tables("VersionInfo"),SpecificationDBDataSet.VersionInfoDataTable)
        If (initTable = True) Then
            If (Not (Me.tableVersionInfo) Is Nothing) Then
                Me.tableVersionInfo.InitVars
            End If
        End If
        Me.tableVolumeVsLevelValues = CType(MyBase.Tables("VolumeVsLevelValues"),SpecificationDBDataSet.VolumeVsLevelValuesDataTable)
        If (initTable = True) Then
            If (Not (Me.tableVolumeVsLevelValues) Is Nothing) Then
                Me.tableVolumeVsLevelValues.InitVars
            End If
        End If
        Me.tableWaterPipeSpecs = CType(MyBase.Tables("WaterPipeSpecs"),SpecificationDBDataSet.WaterPipeSpecsDataTable)
        If (initTable = True) Then
            If (Not (Me.tableWaterPipeSpecs) Is Nothing) Then
                Me.tableWaterPipeSpecs.InitVars
            End If
        End If
        Me.tableWaterPumpSpecs = CType(MyBase.Tables("WaterPumpSpecs"),SpecificationDBDataSet.WaterPumpSpecsDataTable)
        If (initTable = True) Then
            If (Not (Me.tableWaterPumpSpecs) Is Nothing) Then
                Me.tableWaterPumpSpecs.InitVars
            End If
        End If
        Me.tableWaterStorageTankSpecs = CType(MyBase.Tables("WaterStorageTankSpecs"),SpecificationDBDataSet.WaterStorageTankSpecsDataTable)
        If (initTable = True) Then
            If (Not (Me.tableWaterStorageTankSpecs) Is Nothing) Then
                Me.tableWaterStorageTankSpecs.InitVars
            End If
        End If
        Me.tableWaterValveSpecs = CType(MyBase.Tables("WaterValveSpecs"),SpecificationDBDataSet.WaterValveSpecsDataTable)
        If (initTable = True) Then
            If (Not (Me.tableWaterValveSpecs) Is Nothing) Then
                Me.tableWaterValveSpecs.InitVars
            End If
        End If
        Me.tablePropaneGeneratorSpecs = CType(MyBase.Tables("PropaneGeneratorSpecs"),SpecificationDBDataSet.PropaneGeneratorSpecsDataTable)
        If (initTable = True) Then
            If (Not (Me.tablePropaneGeneratorSpecs) Is Nothing) Then
                Me.tablePropaneGeneratorSpecs.InitVars
            End If
        End If
        Me.tablePropaneTankSpecs = CType(MyBase.Tables("PropaneTankSpecs"),SpecificationDBDataSet.PropaneTankSpecsDataTable)
        If (initTable = True) Then
            If (Not (Me.tablePropaneTankSpecs) Is Nothing) Then
                Me.tablePropaneTankSpecs.InitVars
            End If
        End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Sub InitClass()
        Me.DataSetName = "SpecificationDBDataSet"
        Me.Prefix = ""
        Me.Namespace = "http://tempuri.org/SpecificationDBDataSet.xsd"
        Me.EnforceConstraints = true
        Me.SchemaSerializationMode = Global.System.Data.SchemaSerializationMode.IncludeSchema
        Me.tableBatterySpecs = New BatterySpecsDataTable()
        MyBase.Tables.Add(Me.tableBatterySpecs)
        Me.tableWindGeneratorSpecs = New WindGeneratorSpecsDataTable()
        MyBase.Tables.Add(Me.tableWindGeneratorSpecs)
        Me.tableDieselGeneratorSpecs = New DieselGeneratorSpecsDataTable()
        MyBase.Tables.Add(Me.tableDieselGeneratorSpecs)
        Me.tableDieselTankSpecs = New DieselTankSpecsDataTable()
        MyBase.Tables.Add(Me.tableDieselTankSpecs)
        Me.tableFailureModes = New FailureModesDataTable()
        MyBase.Tables.Add(Me.tableFailureModes)
        Me.tableHeadLossValues = New HeadLossValuesDataTable()
        MyBase.Tables.Add(Me.tableHeadLossValues)
        Me.tableHeadVsFlowValues = New HeadVsFlowValuesDataTable()
        MyBase.Tables.Add(Me.tableHeadVsFlowValues)
        Me.tableHydroGeneratorSpecs = New HydroGeneratorSpecsDataTable()
        MyBase.Tables.Add(Me.tableHydroGeneratorSpecs)
        Me.tableInverterSpecs = New InverterSpecsDataTable()
        MyBase.Tables.Add(Me.tableInverterSpecs)
        Me.tableLineSpecs = New LineSpecsDataTable()
        MyBase.Tables.Add(Me.tableLineSpecs)
        Me.tableNaturalGasGeneratorSpecs = New NaturalGasGeneratorSpecsDataTable()
        MyBase.Tables.Add(Me.tableNaturalGasGeneratorSpecs)
        Me.tableSolarGeneratorSpecs = New SolarGeneratorSpecsDataTable()
        MyBase.Tables.Add(Me.tableSolarGeneratorSpecs)
        Me.tableSwitchSpecs = New SwitchSpecsDataTable()
        MyBase.Tables.Add(Me.tableSwitchSpecs)
        Me.tableTransformerSpecs = New TransformerSpecsDataTable()
        MyBase.Tables.Add(Me.tableTransformerSpecs)
        Me.tableUPSSpecs = New UPSSpecsDataTable()
        MyBase.Tables.Add(Me.tableUPSSpecs)
        Me.tableVersionInfo = New VersionInfoDataTable()
        MyBase.Tables.Add(Me.tableVersionInfo)
        Me.tableVolumeVsLevelValues = New VolumeVsLevelValuesDataTable()
        MyBase.Tables.Add(Me.tableVolumeVsLevelValues)
        Me.tableWaterPipeSpecs = New WaterPipeSpecsDataTable()
        MyBase.Tables.Add(Me.tableWaterPipeSpecs)
        Me.tableWaterPumpSpecs = New WaterPumpSpecsDataTable()
        MyBase.Tables.Add(Me.tableWaterPumpSpecs)
        Me.tableWaterStorageTankSpecs = New WaterStorageTankSpecsDataTable()
        MyBase.Tables.Add(Me.tableWaterStorageTankSpecs)
        Me.tableWaterValveSpecs = New WaterValveSpecsDataTable()
        MyBase.Tables.Add(Me.tableWaterValveSpecs)
        Me.tablePropaneGeneratorSpecs = New PropaneGeneratorSpecsDataTable()
        MyBase.Tables.Add(Me.tablePropaneGeneratorSpecs)
        Me.tablePropaneTankSpecs = New PropaneTankSpecsDataTable()
        MyBase.Tables.Add(Me.tablePropaneTankSpecs)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeBatterySpecs() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeWindGeneratorSpecs() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeDieselGeneratorSpecs() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeDieselTankSpecs() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeFailureModes() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeHeadLossValues() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeHeadVsFlowValues() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeHydroGeneratorSpecs() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeInverterSpecs() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeLineSpecs() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeNaturalGasGeneratorSpecs() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeSolarGeneratorSpecs() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeSwitchSpecs() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeTransformerSpecs() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeUPSSpecs() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeVersionInfo() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeVolumeVsLevelValues() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeWaterPipeSpecs() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeWaterPumpSpecs() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeWaterStorageTankSpecs() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializeWaterValveSpecs() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializePropaneGeneratorSpecs() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Function ShouldSerializePropaneTankSpecs() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Private Sub SchemaChanged(ByVal sender As Object, ByVal e As Global.System.ComponentModel.CollectionChangeEventArgs)
        If (e.Action = Global.System.ComponentModel.CollectionChangeAction.Remove) Then
            Me.InitVars
        End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
    Public Shared Function GetTypedDataSetSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
        Dim ds As SpecificationDBDataSet = New SpecificationDBDataSet()
        Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType()
        Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence()
        Dim any As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
        any.Namespace = ds.Namespace
        sequence.Items.Add(any)
        type.Particle = sequence
        Dim dsSchema As Global.System.Xml.Schema.XmlSchema = ds.GetSchemaSerializable
        If xs.Contains(dsSchema.TargetNamespace) Then
            Dim s1 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
            Dim s2 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
            Try 
                Dim schema As Global.System.Xml.Schema.XmlSchema = Nothing
                dsSchema.Write(s1)
                Dim schemas As Global.System.Collections.IEnumerator = xs.Schemas(dsSchema.TargetNamespace).GetEnumerator
                Do While schemas.MoveNext
                    schema = CType(schemas.Current,Global.System.Xml.Schema.XmlSchema)
                    s2.SetLength(0)
                    schema.Write(s2)
                    If (s1.Length = s2.Length) Then
                        s1.Position = 0
                        s2.Position = 0
                        
                        Do While ((s1.Position <> s1.Length)  _
                                    AndAlso (s1.ReadByte = s2.ReadByte))
                            
                            
                        Loop
                        If (s1.Position = s1.Length) Then
                            Return type
                        End If
                    End If
                    
                Loop
            Finally
                If (Not (s1) Is Nothing) Then
                    s1.Close
                End If
                If (Not (s2) Is Nothing) Then
                    s2.Close
                End If
            End Try
        End If
        xs.Add(dsSchema)
        Return type
    End Function
    
    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable(),  _
     Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")>  _
    Partial Public Class BatterySpecsDataTable
        Inherits Global.System.Data.TypedTableBase(Of BatterySpecsRow)
        
        Private columnId As Global.System.Data.DataColumn
        
        Private columnGUID As Global.System.Data.DataColumn
        
        Private columnStringID As Global.System.Data.DataColumn
        
        Private columnNotes As Global.System.Data.DataColumn
        
        Private columnUnitSystem As Global.System.Data.DataColumn
        
        Private columnMaxChargeRate As Global.System.Data.DataColumn
        
        Private columnMaxDischargeRate As Global.System.Data.DataColumn
        
        Private columnEnergyCapacity As Global.System.Data.DataColumn
        
        Private columnMinStateOfCharge As Global.System.Data.DataColumn
        
        Private columnMaxStateOfCharge As Global.System.Data.DataColumn
        
        Private columnDesiredStateOfCharge As Global.System.Data.DataColumn
        
        Private columnCost As Global.System.Data.DataColumn
        
        Private columnVolume As Global.System.Data.DataColumn
        
        Private columnChargeEff25 As Global.System.Data.DataColumn
        
        Private columnChargeEff50 As Global.System.Data.DataColumn
        
        Private columnChargeEff75 As Global.System.Data.DataColumn
        
        Private columnChargeEff100 As Global.System.Data.DataColumn
        
        Private columnDischargeEff25 As Global.System.Data.DataColumn
        
        Private columnDischargeEff50 As Global.System.Data.DataColumn
        
        Private columnDischargeEff75 As Global.System.Data.DataColumn
        
        Private columnDischargeEff100 As Global.System.Data.DataColumn
        
        Private columnWeight As Global.System.Data.DataColumn
        
        Private columnChargeEff0 As Global.System.Data.DataColumn
        
        Private columnDischargeEff0 As Global.System.Data.DataColumn
        
        Private columnOpCost As Global.System.Data.DataColumn
        
        Private columnVoltageReal As Global.System.Data.DataColumn
        
        Private columnVoltageReactive As Global.System.Data.DataColumn
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub New()
            MyBase.New
            Me.TableName = "BatterySpecs"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            If (table.Namespace <> table.DataSet.Namespace) Then
                Me.Namespace = table.Namespace
            End If
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property IdColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnId
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property GUIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnGUID
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property StringIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnStringID
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property NotesColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnNotes
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property UnitSystemColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnUnitSystem
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property MaxChargeRateColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnMaxChargeRate
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property MaxDischargeRateColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnMaxDischargeRate
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property EnergyCapacityColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnEnergyCapacity
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property MinStateOfChargeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnMinStateOfCharge
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property MaxStateOfChargeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnMaxStateOfCharge
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property DesiredStateOfChargeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDesiredStateOfCharge
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property CostColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCost
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property VolumeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnVolume
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property ChargeEff25Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnChargeEff25
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property ChargeEff50Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnChargeEff50
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property ChargeEff75Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnChargeEff75
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property ChargeEff100Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnChargeEff100
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property DischargeEff25Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnDischargeEff25
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property DischargeEff50Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnDischargeEff50
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property DischargeEff75Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnDischargeEff75
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property DischargeEff100Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnDischargeEff100
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property WeightColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnWeight
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property ChargeEff0Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnChargeEff0
            End Get
        End Property
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Event BatterySpecsRowChanging As BatterySpecsRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Event BatterySpecsRowChanged As BatterySpecsRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Event BatterySpecsRowDeleting As BatterySpecsRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Event BatterySpecsRowDeleted As BatterySpecsRowChangeEventHandler
        
    End Class
    
End Class

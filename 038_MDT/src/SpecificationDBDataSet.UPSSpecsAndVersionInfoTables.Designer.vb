Option Strict Off
Option Explicit On

Partial Public Class SpecificationDBDataSet
    Inherits Global.System.Data.DataSet
    
    Partial Public Class UPSSpecsDataTable
        Inherits Global.System.Data.TypedTableBase(Of UPSSpecsRow)
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Overloads Function AddUPSSpecsRow( _
                    ByVal Id As Integer,  _
                    ByVal GUID As System.Guid,  _
                    ByVal StringID As String,  _
                    ByVal Notes As String,  _
                    ByVal UnitSystem As String,  _
                    ByVal MaxChargeRate As Double,  _
                    ByVal MaxDischargeRate As Double,  _
                    ByVal EnergyCapacity As Double,  _
                    ByVal MinStateOfCharge As Double,  _
                    ByVal MaxStateOfCharge As Double,  _
                    ByVal DesiredStateOfCharge As Double,  _
                    ByVal Cost As Decimal,  _
                    ByVal Volume As Double,  _
                    ByVal ChargeEff25 As Double,  _
                    ByVal ChargeEff50 As Double,  _
                    ByVal ChargeEff75 As Double,  _
                    ByVal ChargeEff100 As Double,  _
                    ByVal DischargeEff25 As Double,  _
                    ByVal DischargeEff50 As Double,  _
                    ByVal DischargeEff75 As Double,  _
                    ByVal DischargeEff100 As Double,  _
                    ByVal Weight As Double,  _
                    ByVal ChargeEff0 As Double,  _
                    ByVal DischargeEff0 As Double,  _
                    ByVal OpCost As Decimal,  _
                    ByVal VoltageReal As Double,  _
                    ByVal VoltageReactive As Double) As UPSSpecsRow
            Dim rowUPSSpecsRow As UPSSpecsRow = CType(Me.NewRow,UPSSpecsRow)
            Dim columnValuesArray() As Object = New Object() {Id, GUID, StringID, Notes, UnitSystem, MaxChargeRate, MaxDischargeRate, EnergyCapacity, MinStateOfCharge, MaxStateOfCharge, DesiredStateOfCharge, Cost, Volume, ChargeEff25, ChargeEff50, ChargeEff75, ChargeEff100, DischargeEff25, DischargeEff50, DischargeEff75, DischargeEff100, Weight, ChargeEff0, DischargeEff0, OpCost, VoltageReal, VoltageReactive}
            rowUPSSpecsRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowUPSSpecsRow)
            Return rowUPSSpecsRow
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function FindById(ByVal Id As Integer) As UPSSpecsRow
            Return CType(Me.Rows.Find(New Object() {Id}),UPSSpecsRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As UPSSpecsDataTable = CType(MyBase.Clone,UPSSpecsDataTable)
            cln.InitVars
            Return cln
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New UPSSpecsDataTable()
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Friend Sub InitVars()
            Me.columnId = MyBase.Columns("Id")
            Me.columnGUID = MyBase.Columns("GUID")
            Me.columnStringID = MyBase.Columns("StringID")
            Me.columnNotes = MyBase.Columns("Notes")
            Me.columnUnitSystem = MyBase.Columns("UnitSystem")
            Me.columnMaxChargeRate = MyBase.Columns("MaxChargeRate")
            Me.columnMaxDischargeRate = MyBase.Columns("MaxDischargeRate")
            Me.columnEnergyCapacity = MyBase.Columns("EnergyCapacity")
            Me.columnMinStateOfCharge = MyBase.Columns("MinStateOfCharge")
            Me.columnMaxStateOfCharge = MyBase.Columns("MaxStateOfCharge")
            Me.columnDesiredStateOfCharge = MyBase.Columns("DesiredStateOfCharge")
            Me.columnCost = MyBase.Columns("Cost")
            Me.columnVolume = MyBase.Columns("Volume")
            Me.columnChargeEff25 = MyBase.Columns("ChargeEff25")
            Me.columnChargeEff50 = MyBase.Columns("ChargeEff50")
            Me.columnChargeEff75 = MyBase.Columns("ChargeEff75")
            Me.columnChargeEff100 = MyBase.Columns("ChargeEff100")
            Me.columnDischargeEff25 = MyBase.Columns("DischargeEff25")
            Me.columnDischargeEff50 = MyBase.Columns("DischargeEff50")
            Me.columnDischargeEff75 = MyBase.Columns("DischargeEff75")
            Me.columnDischargeEff100 = MyBase.Columns("DischargeEff100")
            Me.columnWeight = MyBase.Columns("Weight")
            Me.columnChargeEff0 = MyBase.Columns("ChargeEff0")
            Me.columnDischargeEff0 = MyBase.Columns("DischargeEff0")
            Me.columnOpCost = MyBase.Columns("OpCost")
            Me.columnVoltageReal = MyBase.Columns("VoltageReal")
            Me.columnVoltageReactive = MyBase.Columns("VoltageReactive")
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Private Sub InitClass()
            Me.columnId = New Global.System.Data.DataColumn("Id", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnId)
            Me.columnGUID = New Global.System.Data.DataColumn("GUID", GetType(Global.System.Guid), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnGUID)
            Me.columnStringID = New Global.System.Data.DataColumn("StringID", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnStringID)
            Me.columnNotes = New Global.System.Data.DataColumn("Notes", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNotes)
            Me.columnUnitSystem = New Global.System.Data.DataColumn("UnitSystem", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnUnitSystem)
            Me.columnMaxChargeRate = New Global.System.Data.DataColumn("MaxChargeRate", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnMaxChargeRate)
            Me.columnMaxDischargeRate = New Global.System.Data.DataColumn("MaxDischargeRate", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnMaxDischargeRate)
            Me.columnEnergyCapacity = New Global.System.Data.DataColumn("EnergyCapacity", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnEnergyCapacity)
            Me.columnMinStateOfCharge = New Global.System.Data.DataColumn("MinStateOfCharge", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnMinStateOfCharge)
            Me.columnMaxStateOfCharge = New Global.System.Data.DataColumn("MaxStateOfCharge", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnMaxStateOfCharge)
            Me.columnDesiredStateOfCharge = New Global.System.Data.DataColumn("DesiredStateOfCharge", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDesiredStateOfCharge)
            Me.columnCost = New Global.System.Data.DataColumn("Cost", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCost)
            Me.columnVolume = New Global.System.Data.DataColumn("Volume", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnVolume)
            Me.columnChargeEff25 = New Global.System.Data.DataColumn("ChargeEff25", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnChargeEff25)
            Me.columnChargeEff50 = New Global.System.Data.DataColumn("ChargeEff50", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnChargeEff50)
            Me.columnChargeEff75 = New Global.System.Data.DataColumn("ChargeEff75", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnChargeEff75)
            Me.columnChargeEff100 = New Global.System.Data.DataColumn("ChargeEff100", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnChargeEff100)
            Me.columnDischargeEff25 = New Global.System.Data.DataColumn("DischargeEff25", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDischargeEff25)
            Me.columnDischargeEff50 = New Global.System.Data.DataColumn("DischargeEff50", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDischargeEff50)
            Me.columnDischargeEff75 = New Global.System.Data.DataColumn("DischargeEff75", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDischargeEff75)
            Me.columnDischargeEff100 = New Global.System.Data.DataColumn("DischargeEff100", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDischargeEff100)
            Me.columnWeight = New Global.System.Data.DataColumn("Weight", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnWeight)
            Me.columnChargeEff0 = New Global.System.Data.DataColumn("ChargeEff0", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnChargeEff0)
            Me.columnDischargeEff0 = New Global.System.Data.DataColumn("DischargeEff0", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDischargeEff0)
            Me.columnOpCost = New Global.System.Data.DataColumn("OpCost", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnOpCost)
            Me.columnVoltageReal = New Global.System.Data.DataColumn("VoltageReal", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnVoltageReal)
            Me.columnVoltageReactive = New Global.System.Data.DataColumn("VoltageReactive", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnVoltageReactive)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnId}, true))
            Me.columnId.AutoIncrement = true
            Me.columnId.AllowDBNull = false
            Me.columnId.Unique = true
            Me.columnGUID.AllowDBNull = false
            Me.columnStringID.AllowDBNull = false
            Me.columnStringID.MaxLength = 2147483647
            Me.columnNotes.MaxLength = 2147483647
            Me.columnUnitSystem.MaxLength = 2147483647
            Me.columnMaxChargeRate.AllowDBNull = false
            Me.columnMaxDischargeRate.AllowDBNull = false
            Me.columnEnergyCapacity.AllowDBNull = false
            Me.columnMinStateOfCharge.AllowDBNull = false
            Me.columnMaxStateOfCharge.AllowDBNull = false
            Me.columnDesiredStateOfCharge.AllowDBNull = false
            Me.columnCost.AllowDBNull = false
            Me.columnVolume.AllowDBNull = false
            Me.columnChargeEff25.AllowDBNull = false
            Me.columnChargeEff50.AllowDBNull = false
            Me.columnChargeEff75.AllowDBNull = false
            Me.columnChargeEff100.AllowDBNull = false
            Me.columnDischargeEff25.AllowDBNull = false
            Me.columnDischargeEff50.AllowDBNull = false
            Me.columnDischargeEff75.AllowDBNull = false
            Me.columnDischargeEff100.AllowDBNull = false
            Me.columnWeight.AllowDBNull = false
            Me.columnChargeEff0.AllowDBNull = false
            Me.columnDischargeEff0.AllowDBNull = false
            Me.columnOpCost.AllowDBNull = false
            Me.columnVoltageReal.AllowDBNull = false
            Me.columnVoltageReactive.AllowDBNull = false
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function NewUPSSpecsRow() As UPSSpecsRow
            Return CType(Me.NewRow,UPSSpecsRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New UPSSpecsRow(builder)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(UPSSpecsRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent UPSSpecsRowChanged(Me, New UPSSpecsRowChangeEvent(CType(e.Row,UPSSpecsRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent UPSSpecsRowChanging(Me, New UPSSpecsRowChangeEvent(CType(e.Row,UPSSpecsRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent UPSSpecsRowDeleted(Me, New UPSSpecsRowChangeEvent(CType(e.Row,UPSSpecsRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent UPSSpecsRowDeleting(Me, New UPSSpecsRowChangeEvent(CType(e.Row,UPSSpecsRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub RemoveUPSSpecsRow(ByVal row As UPSSpecsRow)
            Me.Rows.Remove(row)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Shared Function GetTypedTableSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
            Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType()
            Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence()
            Dim ds As SpecificationDBDataSet = New SpecificationDBDataSet()
            Dim any1 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
            any1.Namespace = "http://www.w3.org/2001/XMLSchema"
            any1.MinOccurs = New Decimal(0)
            any1.MaxOccurs = Decimal.MaxValue
            any1.ProcessContents = Global.System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any1)
            Dim any2 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
            any2.Namespace = "urn:schemas-microsoft-com:xml-diffgram-v1"
            any2.MinOccurs = New Decimal(1)
            any2.ProcessContents = Global.System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any2)
            Dim attribute1 As Global.System.Xml.Schema.XmlSchemaAttribute = New Global.System.Xml.Schema.XmlSchemaAttribute()
            attribute1.Name = "namespace"
            attribute1.FixedValue = ds.Namespace
            type.Attributes.Add(attribute1)
            Dim attribute2 As Global.System.Xml.Schema.XmlSchemaAttribute = New Global.System.Xml.Schema.XmlSchemaAttribute()
            attribute2.Name = "tableTypeName"
            attribute2.FixedValue = "UPSSpecsDataTable"
            type.Attributes.Add(attribute2)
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
    End Class
    
    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable(),  _
     Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")>  _
    Partial Public Class VersionInfoDataTable
        Inherits Global.System.Data.TypedTableBase(Of VersionInfoRow)
        
        
        
        
        
        
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub New()
            MyBase.New
            Me.TableName = "VersionInfo"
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
        Public ReadOnly Property TitleColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTitle
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property MajorColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnMajor
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property MinorColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnMinor
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property BuildColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnBuild
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property RevisionColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnRevision
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
         Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Default ReadOnly Property Item(ByVal index As Integer) As VersionInfoRow
            Get
                Return CType(Me.Rows(index),VersionInfoRow)
            End Get
        End Property
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Event VersionInfoRowChanging As VersionInfoRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Event VersionInfoRowChanged As VersionInfoRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Event VersionInfoRowDeleting As VersionInfoRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Event VersionInfoRowDeleted As VersionInfoRowChangeEventHandler
        
    End Class
    
End Class

Partial Public Class SpecificationDBDataSet
    Inherits Global.System.Data.DataSet
    
    Partial Public Class DieselGeneratorSpecsDataTable
        Inherits Global.System.Data.TypedTableBase(Of DieselGeneratorSpecsRow)
        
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
        Public ReadOnly Property CapacityColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCapacity
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property StartupTimeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnStartupTime
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property StartProbabilitiesColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnStartProbabilities
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property StartFailMTTRDistStrColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnStartFailMTTRDistStr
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
        Public ReadOnly Property Eff25Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnEff25
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Eff50Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnEff50
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Eff75Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnEff75
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Eff100Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnEff100
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property FUse25Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnFUse25
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property FUse50Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnFUse50
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property FUse75Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnFUse75
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property FUse100Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnFUse100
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
        Public ReadOnly Property WeightColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnWeight
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Eff0Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnEff0
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property FUse0Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnFUse0
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property OpCostColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOpCost
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property RecoverableHeatRateColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnRecoverableHeatRate
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property VoltageRealColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnVoltageReal
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property VoltageReactiveColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnVoltageReactive
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
         Global.System.ComponentModel.Browsable(False)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Default ReadOnly Property Item(ByVal index As Integer) As DieselGeneratorSpecsRow
            Get
                Return CType(Me.Rows(index),DieselGeneratorSpecsRow)
            End Get
        End Property
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Event DieselGeneratorSpecsRowChanging As DieselGeneratorSpecsRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Event DieselGeneratorSpecsRowChanged As DieselGeneratorSpecsRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Event DieselGeneratorSpecsRowDeleting As DieselGeneratorSpecsRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Event DieselGeneratorSpecsRowDeleted As DieselGeneratorSpecsRowChangeEventHandler
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Overloads Sub AddDieselGeneratorSpecsRow(ByVal row As DieselGeneratorSpecsRow)
            Me.Rows.Add(row)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Overloads Function AddDieselGeneratorSpecsRow( _
                    ByVal Id As Integer,  _
                    ByVal GUID As System.Guid,  _
                    ByVal StringID As String,  _
                    ByVal Notes As String,  _
                    ByVal UnitSystem As String,  _
                    ByVal Capacity As Double,  _
                    ByVal StartupTime As Double,  _
                    ByVal StartProbabilities As String,  _
                    ByVal StartFailMTTRDistStr As String,  _
                    ByVal Cost As Decimal,  _
                    ByVal Eff25 As Double,  _
                    ByVal Eff50 As Double,  _
                    ByVal Eff75 As Double,  _
                    ByVal Eff100 As Double,  _
                    ByVal FUse25 As Double,  _
                    ByVal FUse50 As Double,  _
                    ByVal FUse75 As Double,  _
                    ByVal FUse100 As Double,  _
                    ByVal Volume As Double,  _
                    ByVal Weight As Double,  _
                    ByVal Eff0 As Double,  _
                    ByVal FUse0 As Double,  _
                    ByVal OpCost As Decimal,  _
                    ByVal RecoverableHeatRate As Double,  _
                    ByVal VoltageReal As Double,  _
                    ByVal VoltageReactive As Double) As DieselGeneratorSpecsRow
            Dim rowDieselGeneratorSpecsRow As DieselGeneratorSpecsRow = CType(Me.NewRow,DieselGeneratorSpecsRow)
            Dim columnValuesArray() As Object = New Object() {Id, GUID, StringID, Notes, UnitSystem, Capacity, StartupTime, StartProbabilities, StartFailMTTRDistStr, Cost, Eff25, Eff50, Eff75, Eff100, FUse25, FUse50, FUse75, FUse100, Volume, Weight, Eff0, FUse0, OpCost, RecoverableHeatRate, VoltageReal, VoltageReactive}
            rowDieselGeneratorSpecsRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowDieselGeneratorSpecsRow)
            Return rowDieselGeneratorSpecsRow
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function FindById(ByVal Id As Integer) As DieselGeneratorSpecsRow
            Return CType(Me.Rows.Find(New Object() {Id}),DieselGeneratorSpecsRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As DieselGeneratorSpecsDataTable = CType(MyBase.Clone,DieselGeneratorSpecsDataTable)
            cln.InitVars
            Return cln
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New DieselGeneratorSpecsDataTable
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Friend Sub InitVars()
            Me.columnId = MyBase.Columns("Id")
            Me.columnGUID = MyBase.Columns("GUID")
            Me.columnStringID = MyBase.Columns("StringID")
            Me.columnNotes = MyBase.Columns("Notes")
            Me.columnUnitSystem = MyBase.Columns("UnitSystem")
            Me.columnCapacity = MyBase.Columns("Capacity")
            Me.columnStartupTime = MyBase.Columns("StartupTime")
            Me.columnStartProbabilities = MyBase.Columns("StartProbabilities")
            Me.columnStartFailMTTRDistStr = MyBase.Columns("StartFailMTTRDistStr")
            Me.columnCost = MyBase.Columns("Cost")
            Me.columnEff25 = MyBase.Columns("Eff25")
            Me.columnEff50 = MyBase.Columns("Eff50")
            Me.columnEff75 = MyBase.Columns("Eff75")
            Me.columnEff100 = MyBase.Columns("Eff100")
            Me.columnFUse25 = MyBase.Columns("FUse25")
            Me.columnFUse50 = MyBase.Columns("FUse50")
            Me.columnFUse75 = MyBase.Columns("FUse75")
            Me.columnFUse100 = MyBase.Columns("FUse100")
            Me.columnVolume = MyBase.Columns("Volume")
            Me.columnWeight = MyBase.Columns("Weight")
            Me.columnEff0 = MyBase.Columns("Eff0")
            Me.columnFUse0 = MyBase.Columns("FUse0")
            Me.columnOpCost = MyBase.Columns("OpCost")
            Me.columnRecoverableHeatRate = MyBase.Columns("RecoverableHeatRate")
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
            Me.columnCapacity = New Global.System.Data.DataColumn("Capacity", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCapacity)
            Me.columnStartupTime = New Global.System.Data.DataColumn("StartupTime", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnStartupTime)
            Me.columnStartProbabilities = New Global.System.Data.DataColumn("StartProbabilities", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnStartProbabilities)
            Me.columnStartFailMTTRDistStr = New Global.System.Data.DataColumn("StartFailMTTRDistStr", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnStartFailMTTRDistStr)
            Me.columnCost = New Global.System.Data.DataColumn("Cost", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCost)
            Me.columnEff25 = New Global.System.Data.DataColumn("Eff25", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnEff25)
            Me.columnEff50 = New Global.System.Data.DataColumn("Eff50", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnEff50)
            Me.columnEff75 = New Global.System.Data.DataColumn("Eff75", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnEff75)
            Me.columnEff100 = New Global.System.Data.DataColumn("Eff100", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnEff100)
            Me.columnFUse25 = New Global.System.Data.DataColumn("FUse25", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFUse25)
            Me.columnFUse50 = New Global.System.Data.DataColumn("FUse50", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFUse50)
            Me.columnFUse75 = New Global.System.Data.DataColumn("FUse75", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFUse75)
            Me.columnFUse100 = New Global.System.Data.DataColumn("FUse100", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFUse100)
            Me.columnVolume = New Global.System.Data.DataColumn("Volume", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnVolume)
            Me.columnWeight = New Global.System.Data.DataColumn("Weight", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnWeight)
            Me.columnEff0 = New Global.System.Data.DataColumn("Eff0", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnEff0)
            Me.columnFUse0 = New Global.System.Data.DataColumn("FUse0", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFUse0)
            Me.columnOpCost = New Global.System.Data.DataColumn("OpCost", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnOpCost)
            Me.columnRecoverableHeatRate = New Global.System.Data.DataColumn("RecoverableHeatRate", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnRecoverableHeatRate)
            Me.columnVoltageReal = New Global.System.Data.DataColumn("VoltageReal", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnVoltageReal)
            Me.columnVoltageReactive = New Global.System.Data.DataColumn("VoltageReactive", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnVoltageReactive)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnId}, True))
            Me.columnId.AutoIncrement = true
            Me.columnId.AllowDBNull = False
            Me.columnId.Unique = True
            Me.columnGUID.AllowDBNull = False
            Me.columnStringID.AllowDBNull = False
            Me.columnStringID.MaxLength = 2147483647
            Me.columnNotes.MaxLength = 2147483647
            Me.columnUnitSystem.MaxLength = 2147483647
            Me.columnStartupTime.AllowDBNull = False
            Me.columnStartProbabilities.AllowDBNull = False
            Me.columnStartProbabilities.MaxLength = 2147483647
            Me.columnStartFailMTTRDistStr.AllowDBNull = False
            Me.columnStartFailMTTRDistStr.MaxLength = 2147483647
            Me.columnCost.AllowDBNull = False
            Me.columnEff25.AllowDBNull = False
            Me.columnEff50.AllowDBNull = False
            Me.columnEff75.AllowDBNull = False
            Me.columnEff100.AllowDBNull = False
            Me.columnFUse25.AllowDBNull = False
            Me.columnFUse50.AllowDBNull = False
            Me.columnFUse75.AllowDBNull = False
            Me.columnFUse100.AllowDBNull = False
            Me.columnVolume.AllowDBNull = False
            Me.columnWeight.AllowDBNull = False
            Me.columnEff0.AllowDBNull = False
            Me.columnFUse0.AllowDBNull = False
            Me.columnOpCost.AllowDBNull = False
            Me.columnRecoverableHeatRate.AllowDBNull = False
            Me.columnVoltageReal.AllowDBNull = False
            Me.columnVoltageReactive.AllowDBNull = False
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Function NewDieselGeneratorSpecsRow() As DieselGeneratorSpecsRow
            Return CType(Me.NewRow,DieselGeneratorSpecsRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New DieselGeneratorSpecsRow(builder)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(DieselGeneratorSpecsRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent DieselGeneratorSpecsRowChanged(Me, New DieselGeneratorSpecsRowChangeEvent(CType(e.Row,DieselGeneratorSpecsRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent DieselGeneratorSpecsRowChanging(Me, New DieselGeneratorSpecsRowChangeEvent(CType(e.Row,DieselGeneratorSpecsRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent DieselGeneratorSpecsRowDeleted(Me, New DieselGeneratorSpecsRowChangeEvent(CType(e.Row,DieselGeneratorSpecsRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent DieselGeneratorSpecsRowDeleting(Me, New DieselGeneratorSpecsRowChangeEvent(CType(e.Row,DieselGeneratorSpecsRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Sub RemoveDieselGeneratorSpecsRow(ByVal row As DieselGeneratorSpecsRow)
            Me.Rows.Remove(row)
        End Sub
        
    End Class
    
End Class

Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up the diagram, toolbar and indicator images.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("MDT.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property AndGate() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AndGate", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property AndGateNoTxt() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AndGateNoTxt", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Battery() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Battery", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Bus() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Bus", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property cap_limited_red() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cap_limited_red", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ClosedSwitch() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ClosedSwitch", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DieselGenerator() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DieselGenerator", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DieselTank() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DieselTank", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property EmptyNode() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("EmptyNode", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property generator_green() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("generator_green", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property graphhs() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("graphhs", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property HydroGenerator() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HydroGenerator", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Inverter() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Inverter", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Junction() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Junction", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Load() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Load", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property load_red() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("load_red", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Mission() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Mission", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MissionAndGate() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("MissionAndGate", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MissionFunction() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("MissionFunction", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MissionFunctionAndGate() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("MissionFunctionAndGate", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MofNGate() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("MofNGate", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MofNGateNoTxt() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("MofNGateNoTxt", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MultiDiagram() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("MultiDiagram", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NaturalGasGen() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NaturalGasGen", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Node() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Node", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NotGate() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NotGate", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NotGateNoTxt() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NotGateNoTxt", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property OpenSwitch() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("OpenSwitch", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property OrGate() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("OrGate", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property OrGateNoTxt() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("OrGateNoTxt", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property performance_green() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("performance_green", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property performance_red() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("performance_red", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property powerflow_green() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("powerflow_green", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PropaneGen() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PropaneGen", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PropaneTank() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PropaneTank", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PV() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PV", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property reliability_red() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("reliability_red", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RepeatHS() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RepeatHS", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Reservoir() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Reservoir", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SpecEditClear() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SpecEditClear", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SpecEditWErrors() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SpecEditWErrors", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SpecEditWInfo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SpecEditWInfo", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SpecEditWWarnings() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SpecEditWWarnings", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TaskHS() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TaskHS", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ThermalLoad() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ThermalLoad", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Transformer() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Transformer", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TreeCollapseAll() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TreeCollapseAll", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TreeExpandAll() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TreeExpandAll", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property UninterruptiblePowerSupply_UPS() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UninterruptiblePowerSupply_UPS", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Valve() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Valve", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property voltage_blue() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("voltage_blue", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property water_demand_blue() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("water_demand_blue", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property water_tank_blue() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("water_tank_blue", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property WaterPump() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("WaterPump", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property WaterTank() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("WaterTank", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property WindGenerator() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("WindGenerator", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Icon() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Icon", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property
    End Module
End Namespace

Imports System.Reflection
Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util

''' <summary>
''' The connection rules of the diagram nodes: whether two nodes may be joined by a link, and
''' what joining them changes in the model once the line is installed. Each typed overload is
''' the rule of this node for one type of other node; the node classes override the ones that
''' differ from these defaults.
''' </summary>
Partial Public MustInherit Class MDTGoNode

#Region "Connection Tests"

    ''' <summary>
    ''' Dispatches on the type of the other node to the typed overload of this node. Overrides
    ''' run their own checks first and call this base for the typed rules.
    ''' </summary>
    Public Overridable Function CanBeConnectedTo(other As MDTGoNode) As Log
        If other Is Nothing Then Return MDT.UtilFuncs.MakeErrorLog("There is no node to connect to.")
        ' The overload taking the other node's type. Node types without one of their own find
        ' this MDTGoNode overload, and then no typed rule applies.
        Dim met As MethodInfo = Me.GetType().GetMethod("CanBeConnectedTo", BindingFlags.Instance Or BindingFlags.Public,
                                                       Nothing, {other.GetType()}, Nothing)
        If met Is Nothing OrElse met.GetParameters()(0).ParameterType Is GetType(MDTGoNode) Then Return EMPTY_LOG
        Return CType(met.Invoke(Me, {other}), Log)
    End Function

    Public Overridable Function CanBeConnectedTo(other As BatteryDiagramNode) As Log
        Return EMPTY_LOG
    End Function

    Public Overridable Function CanBeConnectedTo(other As BusDiagramNode) As Log
        Return EMPTY_LOG
    End Function

    Public Overridable Function CanBeConnectedTo(other As DieselGeneratorDiagramNode) As Log
        Return EMPTY_LOG
    End Function

    Public Overridable Function CanBeConnectedTo(other As HydroGeneratorDiagramNode) As Log
        Return EMPTY_LOG
    End Function

    Public Overridable Function CanBeConnectedTo(other As InverterDiagramNode) As Log
        Return EMPTY_LOG
    End Function

    Public Overridable Function CanBeConnectedTo(other As LoadSectionDiagramNode) As Log
        Return EMPTY_LOG
    End Function

    Public Overridable Function CanBeConnectedTo(other As NaturalGasGeneratorDiagramNode) As Log
        Return EMPTY_LOG
    End Function

    Public Overridable Function CanBeConnectedTo(other As NodeDiagramNode) As Log
        Return EMPTY_LOG
    End Function

    Public Overridable Function CanBeConnectedTo(other As PropaneGeneratorDiagramNode) As Log
        Return EMPTY_LOG
    End Function

    Public Overridable Function CanBeConnectedTo(other As SolarGeneratorDiagramNode) As Log
        Return EMPTY_LOG
    End Function

    Public Overridable Function CanBeConnectedTo(other As SwitchDiagramNode) As Log
        Return EMPTY_LOG
    End Function

    Public Overridable Function CanBeConnectedTo(other As TransformerDiagramNode) As Log
        Return EMPTY_LOG
    End Function

    Public Overridable Function CanBeConnectedTo(other As UPSDiagramNode) As Log
        Return EMPTY_LOG
    End Function

    Public Overridable Function CanBeConnectedTo(other As WindGeneratorDiagramNode) As Log
        Return EMPTY_LOG
    End Function

    ''' <summary>Only the fossil generators, which override this, accept this node type.</summary>
    Public Overridable Function CanBeConnectedTo(other As DieselTankDiagramNode) As Log
        Return GetRejectUnconnectableTypes(Me, other)
    End Function

    ''' <summary>Only the fossil generators, which override this, accept this node type.</summary>
    Public Overridable Function CanBeConnectedTo(other As PropaneTankDiagramNode) As Log
        Return GetRejectUnconnectableTypes(Me, other)
    End Function

    ''' <summary>Only the fossil generators, which override this, accept this node type.</summary>
    Public Overridable Function CanBeConnectedTo(other As ThermalLoadDiagramNode) As Log
        Return GetRejectUnconnectableTypes(Me, other)
    End Function

    ''' <summary>Water nodes join water nodes; other nodes refuse them.</summary>
    Public Overridable Function CanBeConnectedTo(other As WaterJunctionDiagramNode) As Log
        Return If(IsWaterNode, EMPTY_LOG, GetRejectUnconnectableTypes(Me, other))
    End Function

    ''' <summary>Water nodes join water nodes; other nodes refuse them.</summary>
    Public Overridable Function CanBeConnectedTo(other As WaterPumpDiagramNode) As Log
        Return If(IsWaterNode, EMPTY_LOG, GetRejectUnconnectableTypes(Me, other))
    End Function

    ''' <summary>Water nodes join water nodes; other nodes refuse them.</summary>
    Public Overridable Function CanBeConnectedTo(other As WaterReservoirDiagramNode) As Log
        Return If(IsWaterNode, EMPTY_LOG, GetRejectUnconnectableTypes(Me, other))
    End Function

    ''' <summary>Water nodes join water nodes; other nodes refuse them.</summary>
    Public Overridable Function CanBeConnectedTo(other As WaterTankDiagramNode) As Log
        Return If(IsWaterNode, EMPTY_LOG, GetRejectUnconnectableTypes(Me, other))
    End Function

    ''' <summary>Water nodes join water nodes; other nodes refuse them.</summary>
    Public Overridable Function CanBeConnectedTo(other As WaterValveDiagramNode) As Log
        Return If(IsWaterNode, EMPTY_LOG, GetRejectUnconnectableTypes(Me, other))
    End Function

#End Region

#Region "Connection Execution"

    ' Called on the node a new link was drawn to, with the node it was drawn from, after the line
    ' was installed in the model. The base changes nothing more.

    Public Overridable Sub ExecuteConnect(oNode As BatteryDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
    End Sub

    Public Overridable Sub ExecuteConnect(oNode As BusDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
    End Sub

    Public Overridable Sub ExecuteConnect(oNode As DieselGeneratorDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
    End Sub

    Public Overridable Sub ExecuteConnect(oNode As HydroGeneratorDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
    End Sub

    Public Overridable Sub ExecuteConnect(oNode As InverterDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
    End Sub

    Public Overridable Sub ExecuteConnect(oNode As LoadSectionDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
    End Sub

    Public Overridable Sub ExecuteConnect(oNode As NaturalGasGeneratorDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
    End Sub

    Public Overridable Sub ExecuteConnect(oNode As NodeDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
    End Sub

    Public Overridable Sub ExecuteConnect(oNode As PropaneGeneratorDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
    End Sub

    Public Overridable Sub ExecuteConnect(oNode As SolarGeneratorDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
    End Sub

    Public Overridable Sub ExecuteConnect(oNode As SwitchDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
    End Sub

    Public Overridable Sub ExecuteConnect(oNode As TransformerDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
    End Sub

    Public Overridable Sub ExecuteConnect(oNode As UPSDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
    End Sub

    Public Overridable Sub ExecuteConnect(oNode As WindGeneratorDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
    End Sub

    Public Overridable Sub ExecuteConnect(oNode As DieselTankDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
    End Sub

    Public Overridable Sub ExecuteConnect(oNode As PropaneTankDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
    End Sub

    Public Overridable Sub ExecuteConnect(oNode As ThermalLoadDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
    End Sub

    Public Overridable Sub ExecuteConnect(oNode As WaterJunctionDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
    End Sub

    Public Overridable Sub ExecuteConnect(oNode As WaterPumpDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
    End Sub

    Public Overridable Sub ExecuteConnect(oNode As WaterReservoirDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
    End Sub

    Public Overridable Sub ExecuteConnect(oNode As WaterTankDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
    End Sub

    Public Overridable Sub ExecuteConnect(oNode As WaterValveDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
    End Sub

#End Region

End Class

''' <summary>
'''  General config dialog that allows the user to define and set parameters
'''  for a load/generator-bus-based system model.
''' </summary>
Public Class ucConfigLoadGenBusSystem
    ''' <summary>
    '''  Get the number of load sections defined by the user.
    ''' </summary>
    Public ReadOnly Property NumberLoadSections As Integer
        Get
            ' Value is a Decimal, implicitly narrowed to Integer. The designer caps every count at
            ' 100000000 and leaves Minimum at 0, so this cannot overflow and always yields 0 to
            ' 100000000. Zero means none of that kind.
            Return nudNumLoads.Value
        End Get
    End Property

    ''' <summary>
    '''  Get the number of diesel generators defined by the user.
    ''' </summary>
    Public ReadOnly Property NumberDieselGenerators As Integer
        Get
            ' Same 0 to 100000000 range and Decimal to Integer narrowing as NumberLoadSections.
            ' This holds for every generator and battery count below.
            Return nudNumDieselGens.Value
        End Get
    End Property

    ''' <summary>
    '''  Get the number of natural gas generators defined by the user.
    ''' </summary>
    Public ReadOnly Property NumberNaturalGasGenerators As Integer
        Get
            Return nudNumNatGasGens.Value
        End Get
    End Property

    ''' <summary>
    '''  Get the number of propane generators defined by the user.
    ''' </summary>
    Public ReadOnly Property NumberPropaneGenerators As Integer
        Get
            Return nudNumPropaneGens.Value
        End Get
    End Property

    ''' <summary>
    '''  Get the number of solar PV generators defined by the user.
    ''' </summary>
    Public ReadOnly Property NumberSolarGenerators As Integer
        Get
            Return nudNumSolarGens.Value
        End Get
    End Property

    ''' <summary>
    '''  Get the number of wind generators defined by the user.
    ''' </summary>
    Public ReadOnly Property NumberWindGenerators As Integer
        Get
            Return nudNumWindGens.Value
        End Get
    End Property

    ''' <summary>
    '''  Get the number of hydro generators defined by the user.
    ''' </summary>
    Public ReadOnly Property NumberHydroGenerators As Integer
        Get
            Return nudNumHydroGens.Value
        End Get
    End Property

    ''' <summary>
    '''  Get the number of batteries defined by the user.
    ''' </summary>
    Public ReadOnly Property NumberBatteries As Integer
        Get
            Return nudNumBatteries.Value
        End Get
    End Property

    ''' <summary>
    '''  Get whether the user wants to put switches on the load
    '''  paths (between the main bus and loads).
    ''' </summary>
    Public ReadOnly Property PutSwitchesOnLoads As Boolean
        Get
            ' Both switch checkboxes start checked, so switches are placed unless the user clears
            ' them.
            Return ckbSwitchesOnLoadPaths.Checked
        End Get
    End Property

    ''' <summary>
    '''  Get whether the user wants to put switches on the generator
    '''  paths (between the main bus and generators).
    ''' </summary>
    Public ReadOnly Property PutSwitchesOnGenerators As Boolean
        Get
            Return ckbSwitchesOnGenPaths.Checked
        End Get
    End Property

    Public Sub New()
        ' This creates every control the properties read. Without it, each getter would throw a
        ' NullReferenceException.
        Me.InitializeComponent()
    End Sub
End Class ' MDT.GUI.ucConfigLoadGenBusSystem

''' <summary>
''' Allows the user to specify the number of loads to put on a dropped feeder.  Also includes an option to enable/disable
''' switches on loads.
''' </summary>
Public Class ucConfigDroppedFeeder

    Public Property NumberOfLoads As Integer
        Get
            ' CInt rounds, but the control's 1 to 1,000,000 range always fits an Integer.
            Return CInt(nudNumLoads.Value)
        End Get
        Set(value As Integer)
            ' Values outside 1 to 1,000,000 throw ArgumentOutOfRangeException.
            nudNumLoads.Value = value
        End Set
    End Property

    Public Property IncludeSwitchesOnLoads As Boolean
        Get
            Return ckbInclSwitches.Checked
        End Get
        Set(value As Boolean)
            ckbInclSwitches.Checked = value
        End Set
    End Property

End Class

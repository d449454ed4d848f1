''' <summary>
''' Event data that carries one IComplexOption; its Color property is read from that option each
''' time, so it always matches the option's current color.
''' </summary>
Public Class OptionEventArgs
    Inherits EventArgs

    Private _DesignOption As IComplexOption

    Public ReadOnly Property DesignOption As IComplexOption
        Get
            Return _DesignOption
        End Get
    End Property

    Public ReadOnly Property Color As System.Drawing.Color
        Get
            Return DesignOption.Color
        End Get
    End Property

    Public Sub New(desOpt As IComplexOption)
        _DesignOption = desOpt
    End Sub
End Class

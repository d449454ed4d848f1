Namespace My

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.7.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property RealTimeErrorCheck() As Boolean
            Get
                Return CType(Me("RealTimeErrorCheck"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("RealTimeErrorCheck") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property ChangeFormErrorCheck() As Boolean
            Get
                Return CType(Me("ChangeFormErrorCheck"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ChangeFormErrorCheck") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property ShowErrorTags() As Boolean
            Get
                Return CType(Me("ShowErrorTags"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ShowErrorTags") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property ShowInputOnErrorClick() As Boolean
            Get
                Return CType(Me("ShowInputOnErrorClick"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ShowInputOnErrorClick") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property CloseForms() As Boolean
            Get
                Return CType(Me("CloseForms"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("CloseForms") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property ShowPreRunInputWarnings() As Boolean
            Get
                Return CType(Me("ShowPreRunInputWarnings"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ShowPreRunInputWarnings") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property ShowFileLoadErrors() As Boolean
            Get
                Return CType(Me("ShowFileLoadErrors"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ShowFileLoadErrors") = value
            End Set
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("DRANONO.chm")> _
        Public ReadOnly Property HelpFile() As String
            Get
                Return CType(Me("HelpFile"), String)
            End Get
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.DRANONO.GUI.My.MySettings
            Get
                Return Global.DRANONO.GUI.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace

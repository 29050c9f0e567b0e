Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property sUserName() As String
            Get
                Return CType(Me("sUserName"), String)
            End Get
            Set
                Me("sUserName") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property sPassword() As String
            Get
                Return CType(Me("sPassword"), String)
            End Get
            Set
                Me("sPassword") = Value
            End Set
        End Property

        ''' <summary>Base URL of the NextGen2 server, ending with a slash.</summary>
        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("http://localhost:8087/")>
        Public Property sServerURL() As String
            Get
                Return CType(Me("sServerURL"), String)
            End Get
            Set
                Me("sServerURL") = Value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.MasterKeyver2_2017.My.MySettings
            Get
                Return Global.MasterKeyver2_2017.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace

Namespace My

    'The user settings that frmMain reads on load and writes on Exit.
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property WarsFolder() As String
            Get
                Return CType(Me("WarsFolder"), String)
            End Get
            Set(ByVal value As String)
                Me("WarsFolder") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property RootFolder() As String
            Get
                Return CType(Me("RootFolder"), String)
            End Get
            Set(ByVal value As String)
                Me("RootFolder") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property AutoStart() As Boolean
            Get
                Return CType(Me("AutoStart"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("AutoStart") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property Restart() As Boolean
            Get
                Return CType(Me("Restart"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("Restart") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property Falcon() As Boolean
            Get
                Return CType(Me("Falcon"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("Falcon") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property Use64Bit() As Boolean
            Get
                Return CType(Me("Use64Bit"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("Use64Bit") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.Crysis_Wars_Server_Manager.My.MySettings
            Get
                Return Global.Crysis_Wars_Server_Manager.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace

Namespace My

    ''' <summary>
    ''' The server settings that "Save Server Settings" keeps for the next start (Settings.settings).
    ''' </summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property SourceServer() As String
            Get
                Return CType(Me("SourceServer"), String)
            End Get
            Set(ByVal value As String)
                Me("SourceServer") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property SourceDatabase() As String
            Get
                Return CType(Me("SourceDatabase"), String)
            End Get
            Set(ByVal value As String)
                Me("SourceDatabase") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property LogFolder() As String
            Get
                Return CType(Me("LogFolder"), String)
            End Get
            Set(ByVal value As String)
                Me("LogFolder") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property ImageLocation() As String
            Get
                Return CType(Me("ImageLocation"), String)
            End Get
            Set(ByVal value As String)
                Me("ImageLocation") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property DestServer() As String
            Get
                Return CType(Me("DestServer"), String)
            End Get
            Set(ByVal value As String)
                Me("DestServer") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property DestDatabase() As String
            Get
                Return CType(Me("DestDatabase"), String)
            End Get
            Set(ByVal value As String)
                Me("DestDatabase") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.TelnoVel.My.MySettings
            Get
                Return Global.TelnoVel.My.MySettings.Default
            End Get
        End Property
    End Module

End Namespace

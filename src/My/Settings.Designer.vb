Namespace My

    'The program's settings; their defaults stand in the attributes below.
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        'The program's own SQL login, as the user and password part of a connection string.
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("User ID=mehr;Password=Mehr.Pelva.1403")> _
        Public ReadOnly Property MehrUserPass() As String
            Get
                Return CType(Me("MehrUserPass"), String)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.PelvaVel.My.MySettings
            Get
                Return Global.PelvaVel.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace

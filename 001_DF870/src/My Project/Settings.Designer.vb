Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ' Index into Form1's baud list; 2 is 9600bps.
        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("2")>
        Public Property BuadRate() As Integer
            Get
                Return CType(Me("BuadRate"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("BuadRate") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.DF870通信ソフト.My.MySettings
            Get
                Return Global.DF870通信ソフト.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace

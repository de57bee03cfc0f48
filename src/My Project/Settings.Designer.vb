Namespace My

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
        Public Property ExpireDate() As String
            Get
                Return CType(Me("ExpireDate"), String)
            End Get
            Set
                Me("ExpireDate") = Value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.CsvMatching.My.MySettings
            Get
                Return Global.CsvMatching.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace

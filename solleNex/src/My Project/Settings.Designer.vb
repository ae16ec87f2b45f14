Namespace My
    ''' <summary>
    ''' Application settings read from solleNex.exe.config: DataPath is the folder holding
    ''' Register.mdb and the School year databases (ends in the separator); InternetCheckAddress is
    ''' the address the internet probe opens.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("C:\LORRATRA\DATA\")>
        Public ReadOnly Property DataPath() As String
            Get
                Return CType(Me("DataPath"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("http://www.google.com")>
        Public ReadOnly Property InternetCheckAddress() As String
            Get
                Return CType(Me("InternetCheckAddress"), String)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.solleNex.My.MySettings
            Get
                Return Global.solleNex.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace

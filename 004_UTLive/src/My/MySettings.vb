Namespace My
    ''' <summary>
    ''' The program's settings. The welcome page's address is a setting whose default is the address
    ''' the code used, so a run can point it elsewhere (UTLive.exe.config); the connectivity probe
    ''' is the engine's, settings_information.connectivityAddress.
    ''' </summary>
    <Global.System.Configuration.SettingsProvider(GetType(Global.System.Configuration.LocalFileSettingsProvider))>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared ReadOnly defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ''' <summary>
        ''' Start of the online welcome page's address; the language and page size are appended.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSetting(),
         Global.System.Configuration.DefaultSettingValue("http://utlive.tellania.net/welcome_")>
        Public ReadOnly Property welcomePage() As String
            Get
                Return CType(Me("welcomePage"), String)
            End Get
        End Property
    End Class
End Namespace

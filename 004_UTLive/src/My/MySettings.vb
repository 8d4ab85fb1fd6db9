Namespace My
    ''' <summary>
    ''' The program's settings. The network addresses the program opens are settings whose defaults
    ''' are the addresses the code used, so a run can point them elsewhere (UTLive.exe.config).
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
        ''' Opened once at start; any answer counts as being online.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSetting(),
         Global.System.Configuration.DefaultSettingValue("http://www.google.com")>
        Public ReadOnly Property connectivityProbe() As String
            Get
                Return CType(Me("connectivityProbe"), String)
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

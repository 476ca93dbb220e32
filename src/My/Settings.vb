Namespace My

    ''' <summary>
    ''' The program's settings. UserName and Password are saved per user between runs; the cloud
    ''' server address comes from the application's config file.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        ''' <summary>
        ''' Synchronized wraps the single shared instance so reads and writes from different threads
        ''' are serialized; every caller gets this same object.
        ''' </summary>
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ''' <summary>
        ''' User-scoped with an empty default: a value set here outlasts the run only after Save is
        ''' called on the settings.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property UserName() As String
            Get
                ' The indexer returns Object keyed by the property name, so the key must match the
                ' name exactly or the lookup throws.
                Return CType(Me("UserName"), String)
            End Get
            Set
                Me("UserName") = Value
            End Set
        End Property

        ''' <summary>
        ''' Same scope and empty default as UserName.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property Password() As String
            Get
                Return CType(Me("Password"), String)
            End Get
            Set
                Me("Password") = Value
            End Set
        End Property

        ''' <summary>
        ''' Application-scoped, so the value comes from the config file and cannot be changed at run
        ''' time; hence no setter.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("http://localhost:5080/")>
        Public ReadOnly Property ZenleLixCloudURL() As String
            Get
                Return CType(Me("ZenleLixCloudURL"), String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' HideModuleName lets callers write My.Settings without naming this module.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.DorleRix.My.MySettings
            Get
                ' The same object as MySettings.Default, so both paths see the same values.
                Return Global.DorleRix.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace

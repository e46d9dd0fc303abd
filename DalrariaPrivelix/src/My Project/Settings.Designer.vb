Imports System.Configuration

Namespace My
    ''' <summary>
    ''' The application settings; their values are in Web.config's applicationSettings.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits ApplicationSettingsBase

        Public Shared ReadOnly Property [Default] As MySettings = CType(Synchronized(New MySettings()), MySettings)

        <ApplicationScopedSetting(), DefaultSettingValue("10")>
        Public ReadOnly Property PageSize() As Integer
            Get
                Return CType(Me("PageSize"), Integer)
            End Get
        End Property

        <ApplicationScopedSetting(), DefaultSettingValue("Dalraria Privelix")>
        Public ReadOnly Property SiteTitle() As String
            Get
                Return CType(Me("SiteTitle"), String)
            End Get
        End Property

        <ApplicationScopedSetting(), DefaultSettingValue("~/Content/blank.png")>
        Public ReadOnly Property BlankThumbnailUrl() As String
            Get
                Return CType(Me("BlankThumbnailUrl"), String)
            End Get
        End Property
    End Class

    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As MySettings
            Get
                Return MySettings.Default
            End Get
        End Property
    End Module
End Namespace

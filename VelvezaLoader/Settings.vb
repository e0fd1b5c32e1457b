Module Settings
    ''' <summary>
    ''' Each Get calls LoadSettings and each Set calls SaveSettings; nothing is cached here.
    ''' </summary>
    Public Property MainSettings As MainSettings
        Get
            Return CType(SettingsModule.LoadSettings("MainSettings", GetType(MainSettings), -1), MainSettings)
        End Get
        Set(ByVal value As MainSettings)
            SettingsModule.SaveSettings("MainSettings", value, -1)
        End Set
    End Property

    Public Function SaveAllSettings() As Boolean
        MainSettings = MainSetting
        Return True
    End Function

End Module

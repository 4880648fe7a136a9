Namespace My

    ' Handles the settings class's own events, as a Visual Basic project's Settings.vb does.
    Partial Friend NotInheritable Class MySettings

        ''' <summary>
        ''' Mono's settings provider writes an empty value for every user setting that still has its
        ''' default, and reads that empty value back in place of the default. So before each save every
        ''' user setting is given the value it has, and that value is what gets written.
        ''' </summary>
        Private Sub MySettings_SettingsSaving(sender As Object, e As ComponentModel.CancelEventArgs) Handles MyBase.SettingsSaving
            For Each setting As Configuration.SettingsProperty In Properties
                If setting.Attributes.Contains(GetType(Configuration.UserScopedSettingAttribute)) Then Me(setting.Name) = Me(setting.Name)
            Next
        End Sub

    End Class

End Namespace

Namespace My

    Partial Friend NotInheritable Class MySettings

        ' Mono saves the settings that were never read as empty values, which the next start
        ' cannot read back; reading each one before a save keeps its value.
        Private Sub MySettings_SettingsSaving(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            For Each setting As System.Configuration.SettingsProperty In Me.Properties
                Dim value As Object = Me(setting.Name)
            Next
        End Sub
    End Class
End Namespace

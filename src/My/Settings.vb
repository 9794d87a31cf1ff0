Namespace My

    Partial Friend NotInheritable Class MySettings

        ' Mono saves the settings that still hold their default as empty values, which the next
        ' start cannot read back; setting each one to its own value before a save keeps it.
        Private Sub MySettings_SettingsSaving(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            For Each setting As System.Configuration.SettingsProperty In Me.Properties
                Me(setting.Name) = Me(setting.Name)
            Next
        End Sub
    End Class
End Namespace

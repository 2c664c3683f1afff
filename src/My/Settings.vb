Namespace My

    Partial Friend NotInheritable Class MySettings
        ' Mono saves a setting that was never read or set as an empty value, so on the next start
        ' every untouched colour came back black. Touching each value before the save keeps it.
        Private Sub MySettings_SettingsSaving(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            For Each value As System.Configuration.SettingsPropertyValue In Me.PropertyValues
                value.PropertyValue = value.PropertyValue
            Next
        End Sub
    End Class

End Namespace

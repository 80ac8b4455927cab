Namespace My

    ' Mono 6.8 saves a setting not read or set before as an empty value (mono/mono#15227), which then
    ' replaces its default on the next load: every value is set to itself before saving.
    Partial Friend NotInheritable Class MySettings

        Private Sub MySettings_SettingsSaving(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            For Each p As System.Configuration.SettingsPropertyValue In PropertyValues
                p.PropertyValue = p.PropertyValue
            Next
        End Sub
    End Class
End Namespace

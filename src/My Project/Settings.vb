Namespace My

    Partial Friend NotInheritable Class MySettings

        ' Mono's settings provider writes a setting that holds its default value, or that the program
        ' has not read, as an empty value, so under Mono each value is set again before it is saved.
        Private Sub MySettings_SettingsSaving(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            If Type.GetType("Mono.Runtime") Is Nothing Then Exit Sub
            For Each value As System.Configuration.SettingsPropertyValue In PropertyValues
                value.PropertyValue = value.PropertyValue
            Next
        End Sub

    End Class

End Namespace

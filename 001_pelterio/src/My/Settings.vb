Namespace My

    Partial Friend NotInheritable Class MySettings

        ' Mono's settings provider writes a setting that was only read from its default as an empty
        ' value, so String settings (msg, fname, coltim, ...) come back blank at the next start.
        ' Setting each one to its own value before a save makes the provider write it out.
        Private Sub MySettings_SettingsSaving(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            For Each p As Global.System.Configuration.SettingsProperty In Me.Properties
                Me(p.Name) = Me(p.Name)
            Next
        End Sub
    End Class
End Namespace

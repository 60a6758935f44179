Namespace My

    Partial Friend NotInheritable Class MySettings

        ' Mono saves a user setting that still holds its default as an empty value, so each one
        ' is set to itself before a save; the saved file then keeps every value.
        Private Sub MySettings_SettingsSaving(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            For Each PropertyX As Global.System.Configuration.SettingsProperty In Me.Properties
                If PropertyX.Attributes.Contains(GetType(Global.System.Configuration.UserScopedSettingAttribute)) Then
                    Me(PropertyX.Name) = Me(PropertyX.Name)
                End If
            Next
        End Sub

    End Class

End Namespace

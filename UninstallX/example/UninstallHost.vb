' Example host for UninstallX: does the installer host's part, which Mono's installutil can't
' (its /u calls Install, and its AssemblyInstaller.Uninstall calls nothing). It creates the
' installer and calls Uninstall, or Rollback when run with /rollback, with a saved state.
Module UninstallHost

    Sub Main(ByVal args As String())
        Dim InstallerX As New UninstallX.UninstallX
        Dim SavedStateX As New Hashtable
        If args.Length > 0 AndAlso args(0).ToLower = "/rollback" Then
            InstallerX.Rollback(SavedStateX)
            Console.WriteLine("Rollback done.")
        Else
            InstallerX.Uninstall(SavedStateX)
            Console.WriteLine("Uninstall done.")
        End If
    End Sub

End Module

''' <summary>
''' Runs UninstallX's Uninstall and Rollback, once each, and checks that both delete the Xml and
''' Info folders beside its assembly while other files there remain.
''' </summary>
Public Class UninstallTests

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub UninstallAndRollbackRemoveXmlAndInfo(ByVal RollbackX As Boolean)
        Dim FolderX As String = IO.Path.GetDirectoryName(GetType(UninstallX.UninstallX).Assembly.Location) & "/"
        IO.Directory.CreateDirectory(FolderX & "Xml")
        ' Xml gets a file so that removal must cope with a non-empty folder.
        IO.File.WriteAllText(FolderX & "Xml/Old.Xml", "<x/>")
        IO.Directory.CreateDirectory(FolderX & "Info")
        ' Keep.Txt lies outside both folders, must survive, and is deleted by the test afterward.
        IO.File.WriteAllText(FolderX & "Keep.Txt", "kept")
        Dim InstallerX As New UninstallX.UninstallX
        If RollbackX Then InstallerX.Rollback(New Hashtable) Else InstallerX.Uninstall(New Hashtable)
        Assert.False(IO.Directory.Exists(FolderX & "Xml"))
        Assert.False(IO.Directory.Exists(FolderX & "Info"))
        Assert.True(IO.File.Exists(FolderX & "Keep.Txt"))
        IO.File.Delete(FolderX & "Keep.Txt")
    End Sub

End Class

''' <summary>
''' Checks rules held by smaller parts: the navigator control's stepping, paging, clamping and
''' events; the path properties of ConfigFile and the guard on them; what a start does to the Info
''' and Xml folders and their old files; and whether ErrMsgX shows a box or only logs to standard
''' error.
''' </summary>
Public Class RuleTests

    <Fact>
    Public Sub NavigatorStepsAndPagesStopAtTheEnds()
        Dim NavX As New NavControlX
        ' Twenty names, T0 to T19, give indexes 0 to 19.
        NavX.AssignNavX(Enumerable.Range(0, 20).Select(Function(i) "T" & i).ToArray, NavControlX.CommandButtonsX.Move, NavControlX.CommandButtonsX.All, True)
        Dim ClicksX() As String = {"btnNextX", "btnLastX", "btnLastX", "btnNextX", "btnFirstX", "btnPreviousX", "btnFirstX", "btnPreviousX"}
        ' The trace runs: Next 0 to 1. btnLastX pages forward 14, 1 to 15, then stops at 19 rather
        ' than reaching 29. Next stays at 19. btnFirstX pages back 14, 19 to 5. Previous goes to
        ' 4. btnFirstX stops at 0 rather than reaching -10, and Previous stays at 0.
        Dim IndexesX() As Integer = {1, 15, 19, 19, 5, 4, 0, 0}
        For i As Integer = 0 To ClicksX.Length - 1
            CType(NavX.Controls(ClicksX(i)), Button).PerformClick()
            Assert.Equal(IndexesX(i), NavX.CurrentIndex)
        Next
        Assert.Equal(19, NavX.LastIndex)
    End Sub

    <Fact>
    Public Sub NavigatorRaisesItsEvents()
        Dim TableX As New DataTable
        TableX.Columns.Add("Name")
        TableX.Rows.Add("a")
        Dim NavX As New NavControlX
        NavX.AssignNavX(TableX, NavControlX.CommandButtonsX.Move, NavControlX.CommandButtonsX.All, True)
        Dim ChangesX As Integer = 0, TotalsX As Integer = 0
        AddHandler NavX.TextBoxChange, Sub() ChangesX += 1
        AddHandler NavX.TotalRecordsChange, Sub() TotalsX += 1
        ' Assigning the index it already holds must still raise TextBoxChange once.
        NavX.CurrentIndex = NavX.CurrentIndex
        Assert.Equal(1, ChangesX)
        ' Adding a row to the bound table raises TotalRecordsChange once and moves LastIndex from
        ' 0 to 1.
        TableX.Rows.Add("b")
        Assert.Equal(1, TotalsX)
        Assert.Equal(2, NavX.TotalRecords)
        Assert.Equal(1, NavX.LastIndex)
        ' An index past the end is clamped to LastIndex, here 1.
        NavX.CurrentIndex = 5
        Assert.Equal(1, NavX.CurrentIndex)
    End Sub

    <Fact>
    Public Sub ConfigFileJoinsAndGuardsThePaths()
        Dim FolderX As String = NewDatabaseX()
        Assert.Equal(FolderX & "SNL.mdb", ConfigFile.Connection.FullName)
        Assert.Equal("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & FolderX & "SNL.mdb;Persist Security Info=False", ConfigFile.Connection.ConnectionString)
        ' An empty setting stands for the program's folder, so Path reads back as AppPath.
        DatabaseAppX.My.MySettings.Default.DatabasePath = ""
        Assert.Equal(ConfigFile.Application.AppPath, ConfigFile.Connection.Path)
        ' A folder without the database is refused, and Path falls back to AppPath.
        ConfigFile.Connection.Path = FolderX & "Missing/"
        Assert.Equal(ConfigFile.Application.AppPath, ConfigFile.Connection.Path)
        Assert.Equal(ConfigFile.Application.AppPath & "Info/MetaSchema.Txt", ConfigFile.Application.MetaSchemaFileName)
        Assert.Equal(ConfigFile.Application.BackgroundPath & "Blank.Bmp", ConfigFile.Application.StartUpImage)
        ' The program's own folder is stored as the empty setting, which stands for it.
        IO.File.Copy(FolderX & "SNL.mdb", ConfigFile.Application.AppPath & "SNL.mdb", True)
        DatabaseAppX.My.MySettings.Default.DatabasePath = FolderX
        ' The copy above has to exist first, or the guard would refuse AppPath as well. Storing it
        ' then writes the empty setting.
        ConfigFile.Connection.Path = ConfigFile.Application.AppPath
        Assert.Equal("", DatabaseAppX.My.MySettings.Default.DatabasePath)
        IO.File.Delete(ConfigFile.Application.AppPath & "SNL.mdb")
        ' Reset restores the default settings for later tests.
        DatabaseAppX.My.MySettings.Default.Reset()
    End Sub

    <Fact>
    Public Sub StartWithoutDatabaseStillMakesInfoAndXmlFolders()
        NewDatabaseX()
        IO.Directory.Delete(ConfigFile.Application.InfoPath, True)
        IO.Directory.Delete(ConfigFile.Application.XmlPath, True)
        DatabaseAppX.My.MySettings.Default.DatabasePath = IO.Path.GetTempPath() & "NoSNLHere/"
        ' Clearing the default instance makes Main create a fresh Startup.
        DatabaseAppX.My.MyProject.Forms.Startup = Nothing
        ' The start's error box, then the Startup, are closed as their user closes them.
        Dim TimerX As New Timer With {.Interval = 1000}
        AddHandler TimerX.Tick, Sub()
                                    ' ToList copies the collection first, because closing a form
                                    ' changes OpenForms while it is being walked.
                                    For Each FormX As Form In Application.OpenForms.Cast(Of Form).ToList
                                        FormX.Close()
                                    Next
                                End Sub
        TimerX.Start()
        ' Main.Main runs the message loop and returns only after the timer has closed every form.
        Main.Main()
        TimerX.Dispose()
        Assert.True(IO.Directory.Exists(ConfigFile.Application.InfoPath))
        Assert.True(IO.Directory.Exists(ConfigFile.Application.XmlPath))
    End Sub

    <Fact>
    Public Sub StartArchivesNonEmptyReportsAndEmptiesXml()
        NewDatabaseX()
        IO.File.WriteAllText(ConfigFile.Application.MetaSchemaFileName, "old report")
        IO.File.WriteAllText(ConfigFile.Application.OleDBSchemaFileName, "")
        IO.File.WriteAllText(ConfigFile.Application.XmlPath & "Old.Xml", "<x/>")
        ' The second start does the archiving: a non-empty MetaSchema report moves to
        ' MetaSchema.Bak, the empty schema file stays, and the Xml folder is emptied.
        NewDatabaseX()
        Assert.Equal("old report", IO.File.ReadAllText(ConfigFile.Application.InfoPath & "MetaSchema.Bak"))
        Assert.False(IO.File.Exists(ConfigFile.Application.MetaSchemaFileName))
        Assert.True(IO.File.Exists(ConfigFile.Application.OleDBSchemaFileName))
        Assert.Empty(IO.Directory.GetFiles(ConfigFile.Application.XmlPath))
    End Sub

    <Fact>
    Public Sub ErrMsgXShowsOrOnlyLogs()
        MessageControl.MsgX.TimerOn = True
        Dim ErrorsX As New IO.StringWriter
        Dim OldErrorX As IO.TextWriter = Console.Error
        ' Standard error is captured to see what the quiet call logged.
        Console.SetError(ErrorsX)
        Dim ShownX As String = Nothing
        Dim WatchX As New Timer With {.Interval = 300}
        ' The tick records the caption of the newest open form, and ticks still arrive while the
        ' loud call's box is showing.
        AddHandler WatchX.Tick, Sub()
                                    If Application.OpenForms.Count > 0 Then ShownX = Application.OpenForms(Application.OpenForms.Count - 1).Text
                                End Sub
        Try
            MessageControl.ErrMsgX(New Exception("quiet failure"), "", False)
            Assert.Contains("quiet failure", ErrorsX.ToString)
            WatchX.Start()
            ' The call must return with no one clicking the box, since nothing here closes it.
            MessageControl.ErrMsgX(New Exception("loud failure"), "more", True)
            WatchX.Stop()
        Finally
            ' Restoring Console.Error in Finally keeps later tests writing to the real stream even
            ' if an assert fails.
            Console.SetError(OldErrorX)
        End Try
        Assert.Equal(MessageControl.MsgX.MsgBoxTitle, ShownX)
    End Sub

End Class

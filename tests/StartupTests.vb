''' <summary>
''' Drives the Startup form as a user would. Each test builds a fresh database, makes a new default
''' Startup, clicks its buttons and menu items, and checks the files, settings and forms that
''' result. Menu items are found by menu and item name and clicked with PerformClick, and DoEvents
''' follows so the handlers run before the asserts. Work the form starts on the shared worker is
''' awaited with WaitForWorkerX, and the file chosen in a dialog is given in advance with
''' AnswerFileDialogX. Each test closes the forms it opened.
''' </summary>
Public Class StartupTests

    ''' <summary>
    ''' Startup as Main opens it: the default instance, shown on a found database.
    ''' </summary>
    Private Function NewStartupX(Optional ByVal MissingX As Boolean = False) As Startup
        NewDatabaseX()
        ' Clearing the default instance forces My.Forms to build a new Startup. DatabaseMissing is
        ' set before Show so that the form's load sees it.
        DatabaseAppX.My.MyProject.Forms.Startup = Nothing
        Dim StartupX As Startup = DatabaseAppX.My.MyProject.Forms.Startup
        StartupX.DatabaseMissing = MissingX
        StartupX.Show()
        Application.DoEvents()
        Return StartupX
    End Function

    Private Sub MenuClickX(ByVal StartupX As Startup, ByVal MenuX As String, ByVal ItemX As String)
        CType(StartupX.menustripX.Items(MenuX), ToolStripMenuItem).DropDownItems(ItemX).PerformClick()
        Application.DoEvents()
    End Sub

    Private Sub WaitForWorkerX(ByVal StartupX As Startup)
        Dim UntilX As Date = Date.Now.AddSeconds(60)
        ' The wait also covers the status label, which can still read Working after IsBusy drops
        ' until the completion handler has run. The wait gives up after 60 seconds.
        While (AppThreads.workerX.IsBusy Or StartupX.statlblX.Text.Contains("Working")) And Date.Now < UntilX
            Application.DoEvents()
        End While
    End Sub

    <Fact>
    Public Sub GetDatabaseRebuildsTheTableForms()
        ' The second database differs only in its Host value, so the reopened form shows which
        ' file was loaded.
        Dim OtherX As String = NewDatabaseX("UPDATE GuestList SET Host = 'Paul Simon';")
        Dim StartupX As Startup = NewStartupX()
        ClickX(StartupX, "btnShowTable")
        Dim OldGuestX As GuestForm = Main.frmGuest
        AnswerFileDialogX(OtherX & "SNL.mdb")
        MenuClickX(StartupX, "Database", "Get Database")
        Assert.Equal(OtherX, ConfigFile.Connection.Path)
        ' Getting a database disposes the open table forms, so Show Table must build new ones over
        ' the new file.
        Assert.True(OldGuestX.IsDisposed)
        ClickX(StartupX, "btnShowTable")
        Assert.Equal("Paul Simon", Main.frmGuest.Controls("txtHost").Text)
        Assert.Equal(1, Main.frmGuest.NavX.TotalRecords)
        Main.frmGuest.Dispose()
        StartupX.Close()
    End Sub

    <Fact>
    Public Sub NavigatorWalksTablesAndShowTableOpensForms()
        Dim StartupX As Startup = NewStartupX()
        ' The label text has two spaces after the colon.
        Assert.Equal("Current Selection :  GuestList", StartupX.Controls("lblTableNameX").Text)
        CType(StartupX.DataSetNavControl.Controls("btnNextX"), Button).PerformClick()
        Assert.Equal("Current Selection :  SketchList", StartupX.Controls("lblTableNameX").Text)
        ClickX(StartupX, "btnShowTable")
        Assert.True(Main.frmSketch.Visible)
        Dim SketchX As SketchForm = Main.frmSketch
        ' Closing a table form hides it without disposing it, and the next Show Table reuses the
        ' same instance.
        SketchX.Close()
        Assert.False(SketchX.IsDisposed)
        ClickX(StartupX, "btnShowTable")
        Assert.Same(SketchX, Main.frmSketch)
        Assert.True(SketchX.Visible)
        ' Index 4 checks that Show Table also opens a table further down the list without failing.
        StartupX.DataSetNavControl.CurrentIndex = 4
        ClickX(StartupX, "btnShowTable")
        ClickX(StartupX, "btnClose")
        Assert.True(StartupX.IsDisposed Or Not StartupX.Visible)
        SketchX.Dispose()
    End Sub

    <Fact>
    Public Sub MissingDatabaseOpensStartupWithoutNavigator()
        NewDatabaseX()
        ' A setting that points to a folder with no database makes TestConnection fail.
        DatabaseAppX.My.MySettings.Default.DatabasePath = IO.Path.GetTempPath() & "NoSNLHere/"
        Assert.False(ConfigFile.Connection.TestConnection(Nothing))
        Dim StartupX As Startup = NewStartupX(True)
        ' Without a database, no navigator is added and Show Table stays disabled.
        Assert.False(StartupX.Controls.ContainsKey("DataSetNavControl"))
        Assert.False(StartupX.Controls("btnShowTable").Enabled)
        StartupX.Close()
    End Sub

    <Fact>
    Public Sub DataPathAndBackupRefusedWithinTheSameSecond()
        Dim StartupX As Startup = NewStartupX()
        MenuClickX(StartupX, "Database", "Data Path")
        Assert.Equal(ConfigFile.Connection.FullName, StartupX.Controls("txtDataPath").Text)
        Dim CopiesX() As String
        Do
            Dim StartX As String = Date.Now.ToString
            MenuClickX(StartupX, "Database", "Backup")
            ' The second click is made only while the clock still reads the same second as before
            ' the first click, so its file name would match the first backup and the backup must
            ' be refused.
            If Date.Now.ToString = StartX Then
                MenuClickX(StartupX, "Database", "Backup")
                Exit Do
            End If
        Loop
        CopiesX = IO.Directory.GetFiles(ConfigFile.Connection.Path, "SNL - *.mdb")
        Assert.Equal(1, CopiesX.Length)
        ' The one copy must be the full database, equal in size.
        Assert.Equal(New IO.FileInfo(ConfigFile.Connection.FullName).Length, New IO.FileInfo(CopiesX(0)).Length)
        StartupX.Close()
    End Sub

    <Fact>
    Public Sub RestoreReplacesTheFileOnlyAfterItsBackup()
        Dim OtherX As String = NewDatabaseX("UPDATE GuestList SET Host = 'Paul Simon';")
        Dim StartupX As Startup = NewStartupX()
        Dim CopyX As String = ConfigFile.Connection.Path & "SNL - restore.mdb"
        IO.File.Copy(OtherX & "SNL.mdb", CopyX)
        ' Backups already made in each of the next seconds refuse the backup that Restore makes.
        Dim BlockersX As New List(Of String)
        For i As Integer = 0 To 15
            ' The names follow the backup naming: SNL - plus the current time with slashes and
            ' colons turned into dashes. Sixteen files cover now to fifteen seconds ahead.
            BlockersX.Add(ConfigFile.Connection.Path & "SNL - " & Date.Now.AddSeconds(i).ToString.Replace("/", "-").Replace(":", "-") & ".mdb")
            IO.File.WriteAllText(BlockersX(i), "")
        Next
        AnswerFileDialogX(CopyX)
        MenuClickX(StartupX, "Database", "Restore")
        Assert.Contains("Restore error.", StartupX.statlblX.Text)
        ' The refused restore must leave the database as it was.
        Assert.Equal("George Carlin", ReadBackX("SELECT Host FROM GuestList WHERE GuestListID = 1"))
        For Each BlockerX As String In BlockersX
            IO.File.Delete(BlockerX)
        Next
        AnswerFileDialogX(CopyX)
        MenuClickX(StartupX, "Database", "Restore")
        Assert.Equal("Paul Simon", ReadBackX("SELECT Host FROM GuestList WHERE GuestListID = 1"))
        ' The pattern needs a dash after the prefix, so SNL - restore.mdb does not match, and the
        ' only match is the backup Restore made.
        Assert.Single(IO.Directory.GetFiles(ConfigFile.Connection.Path, "SNL - *-*.mdb"))
        StartupX.Close()
    End Sub

    <Fact>
    Public Sub ReportSchemaWritesTheInfoReports()
        Dim StartupX As Startup = NewStartupX()
        MenuClickX(StartupX, "Reports", "Report Schema")
        WaitForWorkerX(StartupX)
        Assert.Contains("Operation complete.", StartupX.statlblX.Text)
        For Each FileX As String In New String() {ConfigFile.Application.MetaSchemaFileName, ConfigFile.Application.OleDBSchemaFileName}
            ' Both report files must have been written with some content.
            Assert.True(New IO.FileInfo(FileX).Length > 0, FileX)
        Next
        StartupX.Close()
    End Sub

    <Fact>
    Public Sub EnableXmlMakesTableLoadsWriteXml()
        Dim StartupX As Startup = NewStartupX()
        MenuClickX(StartupX, "Reports", "Enable XML")
        Assert.True(Main.XMLStatus)
        ClickX(StartupX, "btnShowTable")
        ' Once XML is on, loading GuestList writes the schema file and GuestListContent.Xml.
        Assert.True(IO.File.Exists(ConfigFile.Application.XMLSchemaFileName))
        Assert.True(IO.File.Exists(ConfigFile.Application.XmlPath & "GuestListContent.Xml"))
        Main.frmGuest.Dispose()
        StartupX.Close()
    End Sub

    <Fact>
    Public Sub ApplyRecoloursAndSavesTheColours()
        Dim StartupX As Startup = NewStartupX()
        ClickX(StartupX, "btnShowTable")
        MenuClickX(StartupX, "Options", "Grid & Label Color")
        Assert.True(StartupX.Controls("grpColorPicker").Visible)
        ' Color.Violet.ToString gives Color [Violet], so the radio button looked up is named
        ' radioColor [Violet].
        CType(StartupX.Controls("grpColorPicker").Controls("radio" & Color.Violet.ToString), RadioButton).Checked = True
        StartupX.btnApplyClick(Nothing, EventArgs.Empty)
        Assert.Equal(Color.Violet, DatabaseAppX.My.MySettings.Default.DefaultFontColor_Unchanged)
        Assert.Equal(Color.Violet, StartupX.Controls("lblTableNameX").ForeColor)
        ' The new colour must reach cells already shown on an open table form.
        Assert.Equal(Color.Violet, Main.frmGuest.gridPrimary.Rows(0).Cells("Host").InheritedStyle.ForeColor)
        Main.frmGuest.Dispose()
        DatabaseAppX.My.MySettings.Default.Reload()
        ' Reload rereads the saved settings, so Violet must have been saved. AppIcon keeps its
        ' value.
        Assert.Equal(Color.Violet, DatabaseAppX.My.MySettings.Default.DefaultFontColor_Unchanged)
        Assert.Equal("SNL.ico", DatabaseAppX.My.MySettings.Default.AppIcon)
        DatabaseAppX.My.MySettings.Default.Reset()
        StartupX.Close()
    End Sub

    <Fact>
    Public Sub BackgroundImageChangesOnlyTheTableForms()
        Dim StartupX As Startup = NewStartupX()
        ClickX(StartupX, "btnShowTable")
        Dim ImageX As String = ConfigFile.Application.BackgroundPath & "Other.Bmp"
        ' A 4 by 4 bitmap is enough for a valid image file to choose.
        Using BitmapX As New Bitmap(4, 4)
            BitmapX.Save(ImageX)
        End Using
        AnswerFileDialogX(ImageX)
        MenuClickX(StartupX, "Options", "Background Image")
        Assert.Equal(ImageX, ConfigFile.Application.BackImage)
        Assert.NotNull(Main.frmGuest.BackgroundImage)
        ' Only table forms take the background image; Startup keeps none.
        Assert.Null(StartupX.BackgroundImage)
        DatabaseAppX.My.MySettings.Default.Reset()
        Main.frmGuest.Dispose()
        StartupX.Close()
        IO.File.Delete(ImageX)
    End Sub

    <Fact>
    Public Sub ThreeWrongPasswordsLockThePanel()
        Dim StartupX As Startup = NewStartupX()
        MenuClickX(StartupX, "Options", "Database Key Reorder")
        For i As Integer = 1 To 3
            Assert.True(StartupX.PasswordPanelX.Visible)
            StartupX.PasswordPanelX.Controls("txtPassword").Text = "guess" & i
            StartupX.btnSubmitClick(Nothing, EventArgs.Empty)
            ' Cancelling and reopening the panel keeps the count.
            If i = 2 Then
                StartupX.btnCancelClick(Nothing, EventArgs.Empty)
                MenuClickX(StartupX, "Options", "Database Key Reorder")
            End If
        Next
        Assert.Equal(3, CInt(StartupX.PasswordAttempts))
        Assert.False(StartupX.PasswordPanelX.Visible)
        ' Once locked, the menu item no longer shows the panel.
        MenuClickX(StartupX, "Options", "Database Key Reorder")
        Assert.False(StartupX.PasswordPanelX.Visible)
        StartupX.Close()
    End Sub

    <Fact>
    Public Sub RightPasswordReordersTheKeys()
        Dim StartupX As Startup = NewStartupX()
        MenuClickX(StartupX, "Options", "Database Key Reorder")
        StartupX.PasswordPanelX.Controls("txtPassword").Text = "<password>"
        ' The accepted password starts the key reorder on the worker.
        StartupX.btnSubmitClick(Nothing, EventArgs.Empty)
        WaitForWorkerX(StartupX)
        ' Row 1 of NewSketchList must now point at the renumbered guest key, 101.
        Assert.Equal(101L, ReadBackX("SELECT GuestListID FROM NewSketchList WHERE SketchListID = 1"))
        StartupX.Close()
    End Sub

    <Fact>
    Public Sub ContentsOpensTheHelpWindow()
        Dim StartupX As Startup = NewStartupX()
        MenuClickX(StartupX, "Help", "Contents")
        ' The help window is found by its caption.
        Dim HelpX As Form = Application.OpenForms.Cast(Of Form).First(Function(f) f.Text = "SNL Database Help")
        Assert.NotNull(HelpX.Controls("webX"))
        HelpX.Close()
        StartupX.Close()
    End Sub

End Class

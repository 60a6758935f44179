''' <summary>
''' Drives the four table forms against a fresh copy of the database for each test. Each test builds
''' a form through BuildFormX, or through NewDatabaseX and BuildForm, and optional SQL seeds rows
''' beyond the single seeded record. It then clicks buttons, types through TypeX or sets text
''' directly. Finally it checks the form's boxes, its ButtonStateX, the shared Main.SNLDataSet, and
''' what ReadBackX reads from the database file. Because the forms share Main's data set and form
''' fields, the tests run one at a time and each disposes the forms it made.
''' </summary>
Public Class TableFormTests

    ''' <summary>
    ''' Adds guest row 2 after the seeded key-1 row, giving the navigator somewhere to move; the
    ''' tests that use it expect this row at view position 1.
    ''' </summary>
    Private Const SecondGuestX As String = "INSERT INTO GuestList VALUES (2, '1975-10-18 00:00:00', 'Paul Simon', 'Randy Newman', NULL, 0, 0, 0);"

    <Theory>
    <InlineData(GetType(GuestForm), "txtGuestListID")>
    <InlineData(GetType(SketchForm), "txtSketchListID")>
    <InlineData(GetType(UnknownShowForm), "txtUnknownShowID")>
    <InlineData(GetType(UnknownSketchesForm), "txtUnknownSketchID")>
    Public Sub EachFormShowsItsFirstRecord(ByVal FormTypeX As Type, ByVal KeyBoxX As String)
        ' Only the database is prepared here, because the form type arrives at run time and is
        ' created through Activator rather than BuildFormX's generic constraint.
        NewDatabaseX()
        Dim FormX As ParentFormX = CType(Activator.CreateInstance(FormTypeX), ParentFormX)
        FormX.BuildForm()
        Assert.Equal(1, FormX.NavX.TotalRecords)
        Assert.Equal("1", FormX.Controls(KeyBoxX).Text)
        Assert.True(FormX.gridPrimary.Rows.Count > 0)
        ' A freshly built form must be read-only until Edit is clicked.
        Assert.Equal(ButtonControl.ButtonCollectionState.EditsNotAllowed, FormX.ControlButtons.ButtonStateX)
        FormX.Dispose()
    End Sub

    <Fact>
    Public Sub NavigatorAndGridClickMoveTheRecord()
        Dim FormX As GuestForm = BuildFormX(Of GuestForm)(SecondGuestX)
        CType(FormX.NavX.Controls("btnNextX"), Button).PerformClick()
        Assert.Equal("Paul Simon", FormX.Controls("txtHost").Text)
        Assert.Equal(1, FormX.bindPrimary.Position)
        ' The grid's current cell is moved to row 0, and then gridClick is called directly with no
        ' event args, so the form must take its position from the grid's current row.
        FormX.gridPrimary.CurrentCell = FormX.gridPrimary.Rows(0).Cells("Host")
        FormX.gridClick(FormX.gridPrimary, Nothing)
        Assert.Equal("George Carlin", FormX.Controls("txtHost").Text)
        FormX.Dispose()
    End Sub

    <Fact>
    Public Sub EditSaveIsWrittenToFile()
        Dim FormX As GuestForm = BuildFormX(Of GuestForm)()
        ClickX(FormX, "btnEdit")
        TypeX(FormX, "txtHost", "Paul Simon")
        ' TypeX ends with FocusLost, and this check shows the change was noted there, moving the
        ' buttons to UnCommittedChanges.
        Assert.Equal(ButtonControl.ButtonCollectionState.UnCommittedChanges, FormX.ControlButtons.ButtonStateX)
        ClickX(FormX, "btnSave")
        ' ReadBackX opens its own connection to the file, so this proves the save reached the
        ' database and not just the DataSet.
        Assert.Equal("Paul Simon", ReadBackX("SELECT Host FROM GuestList WHERE GuestListID = 1"))
        Assert.Equal(ButtonControl.ButtonCollectionState.EditsNotAllowed, FormX.ControlButtons.ButtonStateX)
        FormX.Dispose()
    End Sub

    <Fact>
    Public Sub CancelWritesNothing()
        Dim FormX As GuestForm = BuildFormX(Of GuestForm)()
        ClickX(FormX, "btnEdit")
        TypeX(FormX, "txtHost", "Paul Simon")
        ClickX(FormX, "btnCancel")
        Assert.Equal("George Carlin", FormX.Controls("txtHost").Text)
        ' Cancel must reject the pending change in the shared DataSet, not only restore the text
        ' box.
        Assert.False(Main.SNLDataSet.HasChanges)
        Assert.Equal("George Carlin", ReadBackX("SELECT Host FROM GuestList WHERE GuestListID = 1"))
        FormX.Dispose()
    End Sub

    <Fact>
    Public Sub AddSaveTakesTheNextKey()
        Dim FormX As GuestForm = BuildFormX(Of GuestForm)()
        ClickX(FormX, "btnAdd")
        ' While adding, the key box shows "Auto". After the save it shows the new key: with one
        ' seeded row the next is 2.
        Assert.Equal("Auto", FormX.Controls("txtGuestListID").Text)
        FormX.Controls("mskShowDate").Text = "10/18/1975"
        FormX.Controls("txtHost").Text = "Paul Simon"
        FormX.Controls("txtMusicalGuest").Text = "Randy Newman"
        ClickX(FormX, "btnSave")
        Assert.Equal("Paul Simon", ReadBackX("SELECT Host FROM GuestList WHERE GuestListID = 2"))
        Assert.Equal("2", FormX.Controls("txtGuestListID").Text)
        FormX.Dispose()
    End Sub

    <Fact>
    Public Sub NavigatorMoveDuringAddKeepsTheEntry()
        Dim FormX As GuestForm = BuildFormX(Of GuestForm)(SecondGuestX)
        ClickX(FormX, "btnAdd")
        FormX.Controls("mskShowDate").Text = "10/25/1975"
        FormX.Controls("txtHost").Text = "Rob Reiner"
        FormX.Controls("txtMusicalGuest").Text = "Janis Ian"
        ' Moving with the navigator mid-add must keep the typed entry in the boxes. The save then
        ' takes key 3, because two rows exist, and row 2 stays untouched.
        CType(FormX.NavX.Controls("btnNextX"), Button).PerformClick()
        Assert.Equal("Rob Reiner", FormX.Controls("txtHost").Text)
        ClickX(FormX, "btnSave")
        Assert.Equal("Rob Reiner", ReadBackX("SELECT Host FROM GuestList WHERE GuestListID = 3"))
        Assert.Equal("Paul Simon", ReadBackX("SELECT Host FROM GuestList WHERE GuestListID = 2"))
        FormX.Dispose()
    End Sub

    <Fact>
    Public Sub WorkerLeavesOpenGridsPainting()
        Dim ErrorsX As New List(Of Exception)
        ' With a handler attached, unhandled exceptions from UI-thread events land in ErrorsX
        ' instead of the default dialog, so the test can assert none happened.
        Dim HandlerX As Threading.ThreadExceptionEventHandler = Sub(SenderX, EX) ErrorsX.Add(EX.Exception)
        AddHandler Application.ThreadException, HandlerX
        ' Recursive CTEs fill guests up to 400 and sketches up to 1500. Sketch i points at guest 1
        ' + i % 400, so sketch 2 goes to guest 3 and sketch 400 to guest 1, and every parent
        ' exists.
        Main.frmGuest = BuildFormX(Of GuestForm)( _
            "WITH RECURSIVE n(i) AS (SELECT 2 UNION ALL SELECT i + 1 FROM n WHERE i < 400) INSERT INTO GuestList SELECT i, '1976-01-01 00:00:00', 'Host ' || i, 'Guest ' || i, NULL, 0, 0, 0 FROM n;" & _
            "WITH RECURSIVE n(i) AS (SELECT 2 UNION ALL SELECT i + 1 FROM n WHERE i < 1500) INSERT INTO SketchList SELECT i, 1 + i % 400, 'Sketch ' || i, NULL, 5, 'Tape 1', NULL, 1, 1, 1, 0, 0, 0, 0, 0, NULL FROM n;")
        ' Each round opens a new sketch form while the guest form stays open, then edits and saves
        ' a guest.
        For i As Integer = 1 To 3
            Main.frmSketch = New SketchForm
            Main.frmSketch.BuildForm()
            ClickX(Main.frmGuest, "btnEdit")
            TypeX(Main.frmGuest, "txtHost", "Host " & i)
            ClickX(Main.frmGuest, "btnSave")
            ' After each save, both open grids must still show every row of their table's default
            ' view.
            Assert.Equal(Main.SNLDataSet.Tables("GuestList").DefaultView.Count, Main.frmGuest.gridPrimary.Rows.Count)
            Assert.Equal(Main.SNLDataSet.Tables("SketchList").DefaultView.Count, Main.frmSketch.gridPrimary.Rows.Count)
            Main.frmSketch.Dispose()
        Next
        RemoveHandler Application.ThreadException, HandlerX
        Assert.Empty(ErrorsX)
        Main.frmGuest.Dispose()
    End Sub

    <Fact>
    Public Sub SketchAddTakesParentFromGridClick()
        Dim FormX As SketchForm = BuildFormX(Of SketchForm)()
        ClickX(FormX, "btnAdd")
        ' In add mode the sketch form shows the guest grid so a parent can be picked.
        Assert.True(FormX.gridSecondary.Visible)
        FormX.gridSecondary.CurrentCell = FormX.gridSecondary.Rows(0).Cells("Host")
        ' Clicking a guest row copies that guest's host into the sketch form. The save then stores
        ' GuestListID 1 with the next sketch key, 2.
        FormX.gridClick(FormX.gridSecondary, Nothing)
        Assert.Equal("George Carlin", FormX.Controls("txtHost").Text)
        FormX.Controls("txtSketchName").Text = "Weekend Update"
        FormX.Controls("txtLength").Text = "6"
        FormX.Controls("txtMP2Location").Text = "Tape 3"
        ClickX(FormX, "btnSave")
        Assert.Equal("Weekend Update", ReadBackX("SELECT SketchName FROM SketchList WHERE SketchListID = 2 AND GuestListID = 1"))
        ' After the save the form returns to its own grid.
        Assert.True(FormX.gridPrimary.Visible)
        Assert.Equal("2", FormX.Controls("txtSketchListID").Text)
        FormX.Dispose()
    End Sub

    <Fact>
    Public Sub UnknownSketchAddTakesTheNextKey()
        Dim FormX As UnknownSketchesForm = BuildFormX(Of UnknownSketchesForm)()
        ClickX(FormX, "btnAdd")
        ' Unknown sketches pick their parent show by its ShowTitle cell; the save must store
        ' UnknownShowID 1 and key 2.
        FormX.gridSecondary.CurrentCell = FormX.gridSecondary.Rows(0).Cells("ShowTitle")
        FormX.gridClick(FormX.gridSecondary, Nothing)
        FormX.Controls("txtSketchName").Text = "Cold Open"
        FormX.Controls("txtLength").Text = "3"
        FormX.Controls("txtMP2Location").Text = "Tape 4"
        ClickX(FormX, "btnSave")
        Assert.Equal("Cold Open", ReadBackX("SELECT SketchName FROM UnknownSketches WHERE UnknownSketchID = 2 AND UnknownShowID = 1"))
        FormX.Dispose()
    End Sub

    <Fact>
    Public Sub DeleteSaveRemovesTheRow()
        Dim FormX As GuestForm = BuildFormX(Of GuestForm)(SecondGuestX)
        ClickX(FormX, "btnEdit")
        ' Selects the second guest, key 2, by setting the navigator's index directly.
        FormX.NavX.CurrentIndex = 1
        ClickX(FormX, "btnDelete")
        ' The list holds the row's position, 1, not its key, 2.
        Assert.Contains(1UI, FormX.TableStateX.DeletedRowList)
        ClickX(FormX, "btnSave")
        Assert.Equal(1L, ReadBackX("SELECT COUNT(*) FROM GuestList"))
        Assert.Equal(1, FormX.NavX.TotalRecords)
        ' The last row, edited and then deleted, counts once and leaves an empty grid.
        Dim ErrorsX As New IO.StringWriter, OldErrorX As IO.TextWriter = Console.Error
        ' Standard error is redirected to capture anything written while the last row is edited
        ' and deleted; Finally restores it even if a click throws.
        Console.SetError(ErrorsX)
        Try
            ClickX(FormX, "btnEdit")
            TypeX(FormX, "txtHost", "Paul Simon")
            ClickX(FormX, "btnDelete")
            ClickX(FormX, "btnSave")
        Finally
            Console.SetError(OldErrorX)
        End Try
        Assert.Equal(0L, ReadBackX("SELECT COUNT(*) FROM GuestList"))
        Assert.Equal("", ErrorsX.ToString)
        FormX.Dispose()
    End Sub

    <Theory>
    <InlineData("txtHost", "")>
    <InlineData("txtHost", "This host name runs well past the one hundred characters that the Host column of the GuestList table holds")>
    <InlineData("mskShowDate", "01/01/1970")>
    <InlineData("mskShowDate", "13/45/1980")>
    Public Sub GuestValidationRefusesAndWritesNothing(ByVal BoxX As String, ByVal TextX As String)
        Dim FormX As GuestForm = BuildFormX(Of GuestForm)()
        ClickX(FormX, "btnEdit")
        ' Text boxes go through TypeX, while the masked date box has its Text set directly.
        If BoxX.StartsWith("txt") Then TypeX(FormX, BoxX, TextX) Else FormX.Controls(BoxX).Text = TextX
        ' The state is forced so every case reaches Save with pending changes; a refused save must
        ' leave it there and the file unchanged.
        FormX.ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.UnCommittedChanges
        ClickX(FormX, "btnSave")
        Assert.Equal(ButtonControl.ButtonCollectionState.UnCommittedChanges, FormX.ControlButtons.ButtonStateX)
        Assert.Equal("George Carlin", ReadBackX("SELECT Host FROM GuestList WHERE GuestListID = 1"))
        FormX.Dispose()
    End Sub

    <Fact>
    Public Sub AddWithoutShowDateIsRefused()
        Dim FormX As GuestForm = BuildFormX(Of GuestForm)()
        ClickX(FormX, "btnAdd")
        FormX.Controls("txtHost").Text = "Paul Simon"
        FormX.Controls("txtMusicalGuest").Text = "Randy Newman"
        ClickX(FormX, "btnSave")
        ' The refused add stays in Add state, and the file still holds only the seeded row.
        Assert.Equal(ButtonControl.ButtonCollectionState.Add, FormX.ControlButtons.ButtonStateX)
        Assert.Equal(1L, ReadBackX("SELECT COUNT(*) FROM GuestList"))
        FormX.Dispose()
    End Sub

    <Theory>
    <InlineData("five")>
    <InlineData("-3")>
    Public Sub SketchLengthMustBeAPositiveNumber(ByVal LengthX As String)
        Dim FormX As SketchForm = BuildFormX(Of SketchForm)()
        ClickX(FormX, "btnEdit")
        TypeX(FormX, "txtLength", LengthX)
        ClickX(FormX, "btnSave")
        Assert.Equal(5L, ReadBackX("SELECT Length FROM SketchList WHERE SketchListID = 1"))
        FormX.Dispose()
    End Sub

    <Fact>
    Public Sub SearchMovesToHitOrShowsNotFound()
        Dim FormX As GuestForm = BuildFormX(Of GuestForm)(SecondGuestX)
        ClickX(FormX, "btnSearch")
        Dim BoxX As SearchBoxX = FormX.SearchTable
        CType(BoxX.Controls("radioHost"), RadioButton).Checked = True
        ' The lower-case term must still find guest row 2's host, so the match ignores case; a
        ' miss shows lblNotFound instead of moving.
        BoxX.Controls("txtboxSearch").Text = "simon"
        ClickX(BoxX, "btnSearch")
        Assert.Equal(1, FormX.NavX.CurrentIndex)
        Assert.Equal("Paul Simon", FormX.Controls("txtHost").Text)
        Assert.False(BoxX.Controls("lblNotFound").Visible)
        BoxX.Controls("txtboxSearch").Text = "Belushi"
        ClickX(BoxX, "btnSearch")
        Assert.True(BoxX.Controls("lblNotFound").Visible)
        ClickX(FormX, "btnSearch")
        ' A second Search click must reuse the open box rather than make another.
        Assert.Same(BoxX, FormX.SearchTable)
        BoxX.Dispose()
        FormX.Dispose()
    End Sub

    <Fact>
    Public Sub SketchGridSwitchSortAndListClick()
        Dim FormX As SketchForm = BuildFormX(Of SketchForm)()
        Assert.False(FormX.Controls("lstFormat").Visible)
        ClickX(FormX, "btnGrid")
        Assert.True(FormX.gridSecondary.Visible)
        ' btnGrid toggles between the two grids, and its caption reads "Go To Child" while the
        ' parent grid is shown.
        Assert.Equal("Go To Child", FormX.Controls("btnGrid").Text)
        ClickX(FormX, "btnGrid")
        Assert.True(FormX.gridPrimary.Visible)
        ClickX(FormX, "btnChangeSort")
        Assert.Equal(FormX.AlternateDefaultViewSortOrder, Main.SNLDataSet.Tables("SketchList").DefaultView.Sort)
        ' Each btnList click moves to the next list, Format, then Type, then Origin, with the
        ' caption naming the list shown.
        For Each NameX As String In New String() {"Format", "Type", "Origin"}
            ClickX(FormX, "btnList")
            Assert.Equal(NameX, FormX.Controls("btnList").Text)
            Assert.True(FormX.Controls("lst" & NameX).Visible)
        Next
        ClickX(FormX, "btnEdit")
        CType(FormX.Controls("lstOrigin"), ListBox).SelectedIndex = 1
        ' The list handler is called directly with the list box as sender. Index 1 shows "Rerun"
        ' and is saved as OriginID 2, one above the index.
        FormX.HandleListBoxButtonClick(FormX.Controls("lstOrigin"), EventArgs.Empty)
        Assert.Equal("Rerun", FormX.Controls("txtOrigin").Text)
        ClickX(FormX, "btnSave")
        Assert.Equal(2L, ReadBackX("SELECT OriginID FROM SketchList WHERE SketchListID = 1"))
        FormX.Dispose()
    End Sub

    <Fact>
    Public Sub SketchEditSavesTheRecordsOwnListKeys()
        Dim FormX As SketchForm = BuildFormX(Of SketchForm)("INSERT INTO SketchList VALUES (2, 1, 'Goodnights', NULL, 2, 'Tape 1', NULL, 3, 3, 4, 1, 0, 0, 0, 0, NULL);")
        ' The view's sort decides where key 2 lands, so its position among the two rows is looked
        ' up.
        FormX.NavX.CurrentIndex = Enumerable.Range(0, 2).First(Function(i) CInt(Main.SNLDataSet.Tables("SketchList").DefaultView(i)("SketchListID")) = 2)
        Assert.Equal("Syndication", FormX.Controls("txtOrigin").Text)
        ClickX(FormX, "btnEdit")
        TypeX(FormX, "txtLength", "3")
        ClickX(FormX, "btnSave")
        Assert.Equal(3L, ReadBackX("SELECT Length FROM SketchList WHERE SketchListID = 2"))
        ' The record's own list IDs, 3, 3 and 4, must survive a save that changed only its length.
        Assert.Equal("3 3 4", ReadBackX("SELECT OriginID || ' ' || FormatID || ' ' || TypeID FROM SketchList WHERE SketchListID = 2"))
        FormX.Dispose()
    End Sub

    <Fact>
    Public Sub BrowseThenNextImageShowsTheChosenSet()
        ' Every sketch starts with Set-1.jpg as its preview image.
        Dim FormX As SketchForm = BuildFormX(Of SketchForm)("UPDATE SketchList SET PreviewImagePath = 'Set-1.jpg';")
        IO.Directory.CreateDirectory(ConfigFile.Application.ImagePath)
        For Each NameX As String In New String() {"Set-1.jpg", "Set-2.jpg", "Other-1.jpg", "Other-2.jpg"}
            Using BitmapX As New Bitmap(4, 3)
                BitmapX.Save(ConfigFile.Application.ImagePath & NameX, Imaging.ImageFormat.Jpeg)
            End Using
        Next
        ClickX(FormX, "btnEdit")
        ' The timer is armed before the click because the dialog blocks inside PerformClick; about
        ' a second later it fills in the name and presses Open.
        AnswerFileDialogX(ConfigFile.Application.ImagePath & "Other-1.jpg")
        ClickX(FormX, "btnBrowse")
        Assert.Equal("Other-1.jpg", FormX.Controls("txtPreviewImagePath").Text)
        ClickX(FormX, "btnPreview")
        ' The next image must come from the chosen Other set, so Other-1 is followed by Other-2,
        ' read from the box's Tag.
        Assert.Equal("Other-2.jpg", FormX.Controls("txtPreviewImagePath").Tag)
        FormX.Dispose()
        IO.Directory.Delete(ConfigFile.Application.ImagePath, True)
    End Sub

    <Fact>
    Public Sub UnknownShowListToggleAndClick()
        Dim FormX As UnknownShowForm = BuildFormX(Of UnknownShowForm)()
        Assert.Equal("Rerun", FormX.Controls("txtOrigin").Text)
        ' Here the first List click shows Format and the second shows Origin.
        Assert.False(FormX.Controls("lstFormat").Visible)
        ClickX(FormX, "btnList")
        Assert.True(FormX.Controls("lstFormat").Visible)
        ClickX(FormX, "btnList")
        Assert.True(FormX.Controls("lstOrigin").Visible)
        ' Before Edit, a list click must leave the origin box unchanged.
        FormX.HandleListBoxButtonClick(FormX.Controls("lstOrigin"), EventArgs.Empty)
        Assert.Equal("Rerun", FormX.Controls("txtOrigin").Text)
        ClickX(FormX, "btnEdit")
        CType(FormX.Controls("lstOrigin"), ListBox).SelectedIndex = 2
        ' Index 2 gives "Syndication", saved as OriginID 3; the format list's index 2 gives "DVD",
        ' saved as FormatID 3.
        FormX.HandleListBoxButtonClick(FormX.Controls("lstOrigin"), EventArgs.Empty)
        Assert.Equal("Syndication", FormX.Controls("txtOrigin").Text)
        ClickX(FormX, "btnList")
        CType(FormX.Controls("lstFormat"), ListBox).SelectedIndex = 2
        FormX.HandleListBoxButtonClick(FormX.Controls("lstFormat"), EventArgs.Empty)
        Assert.Equal("DVD", FormX.Controls("txtFormat").Text)
        ClickX(FormX, "btnSave")
        Assert.Equal("3 3", ReadBackX("SELECT OriginID || ' ' || FormatID FROM UnknownShow WHERE UnknownShowID = 1"))
        FormX.Dispose()
    End Sub

    <Fact>
    Public Sub ListValueThatCannotBeLocatedIsRefused()
        ' FormatID is cleared and MediaFormat is emptied, so the format box's value matches no
        ' list entry.
        Dim FormX As UnknownShowForm = BuildFormX(Of UnknownShowForm)("UPDATE UnknownShow SET FormatID = NULL; DELETE FROM MediaFormat;")
        ClickX(FormX, "btnEdit")
        TypeX(FormX, "txtShowTitle", "Labelled Tape")
        ClickX(FormX, "btnSave")
        ' The save is refused: the buttons keep their pending state, and neither the title nor
        ' FormatID changes in the file.
        Assert.Equal(ButtonControl.ButtonCollectionState.UnCommittedChanges, FormX.ControlButtons.ButtonStateX)
        Assert.Equal("Unmarked Tape", ReadBackX("SELECT ShowTitle FROM UnknownShow WHERE UnknownShowID = 1"))
        Assert.Equal(DBNull.Value, ReadBackX("SELECT FormatID FROM UnknownShow WHERE UnknownShowID = 1"))
        FormX.Dispose()
    End Sub

    <Fact>
    Public Sub ButtonStatesFollowEditAddAndCancel()
        ' Walks the button states. Edit unlocks the boxes and enables Delete, but Save waits for a
        ' change. Add on top of that edit gives AddWithUnCommittedChanges. The first Cancel drops
        ' only the add, and the second drops the edit and restores the text.
        Dim FormX As GuestForm = BuildFormX(Of GuestForm)()
        Assert.False(FormX.Controls("btnSave").Enabled)
        Assert.True(CType(FormX.Controls("txtHost"), TextBox).ReadOnly)
        ClickX(FormX, "btnEdit")
        Assert.False(CType(FormX.Controls("txtHost"), TextBox).ReadOnly)
        Assert.True(FormX.Controls("btnDelete").Enabled)
        Assert.False(FormX.Controls("btnSave").Enabled)
        TypeX(FormX, "txtHost", "Paul Simon")
        ClickX(FormX, "btnAdd")
        Assert.Equal(ButtonControl.ButtonCollectionState.AddWithUnCommittedChanges, FormX.ControlButtons.ButtonStateX)
        Assert.False(FormX.Controls("btnAdd").Enabled)
        ClickX(FormX, "btnCancel")
        Assert.Equal(ButtonControl.ButtonCollectionState.UnCommittedChanges, FormX.ControlButtons.ButtonStateX)
        ClickX(FormX, "btnCancel")
        Assert.Equal(ButtonControl.ButtonCollectionState.EditsNotAllowed, FormX.ControlButtons.ButtonStateX)
        Assert.True(CType(FormX.Controls("txtHost"), TextBox).ReadOnly)
        Assert.Equal("George Carlin", FormX.Controls("txtHost").Text)
        FormX.Dispose()
    End Sub

End Class

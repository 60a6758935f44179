' Adds a second grid and navigator to a data-entry form, for the parent table of the child rows
' shown in gridPrimary. The user can switch between the two views, and the current records stay
' matched by the SecondaryTablePrimaryKeyName value. SecondaryBuild lays out the extra controls
' and creates ParentNavX. btnGridHandler swaps which grid and navigator are shown and which
' navigator raises NavXTextBoxChange; the btnGridHandledActivated flag tells that handler to skip
' one lookup after a swap. The preview handlers pick an image under the configured image path and
' cycle through its numbered siblings, and AlterModificationList remaps the row indices of added,
' deleted and modified rows when the primary view's sort order changes.
Option Explicit On
Imports NameSpaceX.MessageControl
Imports NameSpaceX
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Text.RegularExpressions
Imports System.IO
Partial Public MustInherit Class ChildformX
    Inherits ParentFormX
#Region " Variables "
    'NavX related
    Public WithEvents ParentNavX As NameSpaceX.NavControlX      'parent NavX to control parent tables associated with child form
    'control logic variables
    Public btnGridHandledActivated As Boolean = False   'flag
    ''' <summary>
    ''' Set when the parent record shown in the secondary grid has no matching child row;
    ''' NavXTextBoxChange then clears and locks the inputs, and btnGridHandler will not switch back
    ''' to the child view while it is set.
    ''' </summary>
    Public ParentWithoutChild As Boolean = False
    ''' <summary>
    ''' The code below looks up btnGrid, btnChangeSort, btnPreview, btnList and btnBrowse by name in
    ''' Me.Controls, so they must exist once BuildButtons has run with these names.
    ''' </summary>
    Public ChildButtonNames As String() = ConfigFile.Application.ChildButtonNames
    'Sort primary tables
    Public DefaultViewSortOrder, AlternateDefaultViewSortOrder As String
#End Region

    ''' <summary>
    ''' Lays out the child form: the secondary grid is built, buttons are placed relative to
    ''' gridPrimary and the preview picture, tooltips are set, and ParentNavX is created last,
    ''' hidden at NavX's location so the two navigators share one spot. DefaultViewSortOrder must
    ''' already be set by the inheriting form, because it becomes the primary view's sort here.
    ''' </summary>
    Public Overrides Sub SecondaryBuild()
        Try
            Dim picPreviewImageLeft, picPreviewImageTop As Int32
            BuildDataGridView(Main.SNLDataSet, bindSecondary, "gridSecondary", SecondaryTableName)
            BuildButtons(Me, ChildButtonNames)
            With gridPrimary
                ' btnGrid is right-aligned to the grid's right edge and sits 5 pixels above its
                ' top, e.g. a grid at X 10 with width 600 and a 75-wide button gives the button X
                ' 535.
                Dim LeftX As Int32 = .Location.X + .Width
                Dim TopY As Int32 = .Location.Y
                With CType(Me.Controls("btnGrid"), Button)
                    .Location = New System.Drawing.Point(LeftX - .Width, TopY - .Height - 5)
                    .Text = "Go To Parent"
                    .Enabled = True
                End With
                With CType(Me.Controls("btnChangeSort"), Button)
                    ' btnChangeSort sits 10 pixels left of btnGrid on the same row, so btnGrid
                    ' must be placed first.
                    .Location = New Point(Me.Controls("btnGrid").Location.X - Me.Controls("btnGrid").Width - 10, Me.Controls("btnGrid").Location.Y)
                    .Text = "Sort"
                    .Enabled = True
                End With
            End With
            With CType(Me.Controls("picPreviewImage"), PictureBox)
                'Default picture location
                picPreviewImageLeft = .Location.X
                ' The picture's original top is kept so btnPreview can be placed from it after the
                ' picture itself is raised by 5 pixels.
                picPreviewImageTop = .Location.Y
                .Location = New System.Drawing.Point(picPreviewImageLeft, picPreviewImageTop - 5)
            End With
            'Preview button
            With CType(Me.Controls("btnPreview"), Button)
                ' Uses the top from before the shift, so the button ends 10 pixels above that
                ' original top, which is 5 pixels above the moved picture.
                .Location = New Point(picPreviewImageLeft, picPreviewImageTop - .Height - 10)
                .Text = "Next Image"
                .Enabled = True
            End With
            ' btnList shares btnGrid's X, at a fixed Y of 95.
            CType(Me.Controls("btnList"), Button).Location = New Point(Me.Controls("btnGrid").Location.X, 95)
            CType(Me.Controls("btnList"), Button).Enabled = True
            BindListBoxes()
            tooltipButtonPreview.IsBalloon = True
            tooltipButtonPreview.ToolTipIcon = ToolTipIcon.Info
            tooltipButtonPreview.AutomaticDelay = 700
            tooltipButtonPreview.SetToolTip(Me.Controls("btnPreview"), "Additional previews for records that have multiple images such as News.")
            tooltipButtonList.IsBalloon = True
            tooltipButtonList.ToolTipIcon = ToolTipIcon.Info
            tooltipButtonList.AutomaticDelay = 700
            tooltipButtonList.SetToolTip(Me.Controls("btnList"), "Toggle between Origin , Format and Type. Button label indicates current selection.")
            tooltipButtonGrid.IsBalloon = True
            tooltipButtonGrid.ToolTipIcon = ToolTipIcon.Info
            tooltipButtonGrid.AutomaticDelay = 700
            tooltipButtonGrid.SetToolTip(Me.Controls("btnGrid"), "Toggle between Parent and Child table." + ControlChars.CrLf + "Button will not work for selected parent record " + ControlChars.CrLf + "that does not have corresponding child record(s).")
            ' btnChangeSort's tip is registered on tooltipButtonGrid, so it shares that
            ' component's balloon, icon and delay settings set just below.
            tooltipButtonGrid.SetToolTip(Me.Controls("btnChangeSort"), "Toggle DefaultView to either sort by primary key or by secondary key first then primary key.")
            tooltipButtonGrid.IsBalloon = True
            tooltipButtonGrid.ToolTipIcon = ToolTipIcon.Info
            tooltipButtonGrid.AutomaticDelay = 700
            ' Only these two forms get the date tip; mskShowDate is looked up by name, so it must
            ' exist on them.
            If Me.Name = "frmGuest" Or Me.Name = "frmSketch" Then
                tooltipInputTextBox.SetToolTip(Me.Controls("mskShowDate"), "When adding records, user can select from items in DataGridView which" + ControlChars.CrLf + " will fill in the appropriate values for date and other non editable items." + ControlChars.CrLf + "User is not allowed to edit dates directly from child form.")
                tooltipInputTextBox.IsBalloon = True
                tooltipInputTextBox.ToolTipIcon = ToolTipIcon.Info
                tooltipInputTextBox.AutomaticDelay = 700
                tooltipInputTextBox.AutoPopDelay = 9000
            End If
            ' Overrides the "Sort" caption set above; this is the text the button ends with.
            CType(Me.Controls("btnChangeSort"), Button).Text = "Change Sort"
            AddHandler CType(Me.Controls("btnBrowse"), Button).Click, AddressOf btnBrowseHandler
            CType(Me.Controls("btnBrowse"), Button).Location = New Point(Me.Controls("btnGrid").Location.X, 10)
            CType(Me.Controls("btnBrowse"), Button).Enabled = True
            ' The browse button is wired and enabled but starts hidden, so its handler only runs
            ' once the button is made visible.
            CType(Me.Controls("btnBrowse"), Button).Visible = False
            ' AlterModificationList relies on this sort being either DefaultViewSortOrder or
            ' AlternateDefaultViewSortOrder and throws otherwise.
            SNLDataSet.Tables(PrimaryTableName).DefaultView.Sort = DefaultViewSortOrder
            ParentNavX = New NameSpaceX.NavControlX
            ' ParentNavX moves through the secondary table's rows; NavXTextBoxChange copies its
            ' CurrentIndex into bindSecondary.Position.
            ParentNavX.AssignNavX(SNLDataSet.Tables(SecondaryTableName), NavControlX.CommandButtonsX.Move, NavControlX.CommandButtonsX.All, True)
            ParentNavX.Visible = False
            ParentNavX.Location = NavX.Location
            Me.Controls.Add(ParentNavX)
            PopulateControls()
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub

#Region " Preview "

#Region " Preview Browse "

    ''' <summary>
    ''' Lets the user pick an image file and accepts it only if its full path contains
    ''' ConfigFile.Application.ImagePath. Once HandlePreviewImage reports success, the path relative
    ''' to that folder is stored in txtPreviewImagePath.
    ''' </summary>
    Public Sub btnBrowseHandler(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim FileDialogX As New OpenFileDialog()
            FileDialogX.Title = "Preview Image Open File Dialog"
            'Change as necessary
            FileDialogX.InitialDirectory = ConfigFile.Application.ImagePath
            FileDialogX.Filter = "Bitmap File|*.Bmp|JPEG File|*.Jpg|All Files|*.*"
            ' FilterIndex is one-based, so 2 preselects the JPEG filter.
            FileDialogX.FilterIndex = 2
            FileDialogX.RestoreDirectory = True
            FileDialogX.CheckPathExists = True
            FileDialogX.CheckFileExists = True
            'Show dialog box with specified properties in code above
            If FileDialogX.ShowDialog() = DialogResult.OK Then
                ' A substring test; Replace then strips every occurrence of the folder text, e.g.
                ' "C:\Img\News\a-1.jpg" with folder "C:\Img\" becomes "News\a-1.jpg".
                If FileDialogX.FileName.Contains(ConfigFile.Application.ImagePath) Then
                    If ControlInputs.HandlePreviewImage(Me, FileDialogX.FileName.Replace(ConfigFile.Application.ImagePath, ""), "picPreviewImage") Then
                        CType(Me.Controls("txtPreviewImagePath"), TextBox).Text = FileDialogX.FileName.Replace(ConfigFile.Application.ImagePath, "")
                        ' In the two Add states EditDetected is not called; otherwise it is
                        ' invoked directly with the text box as sender, as if the text box had
                        ' raised the event.
                        If Not (ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.Add Or ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.AddWithUnCommittedChanges) Then
                            ControlInputs.EditDetected(CType(Me.Controls("txtPreviewImagePath"), TextBox), New EventArgs)
                        End If 'ButtonStateX = ButtonState.Add
                        ' Next Image cycles from the Tag, so it follows the chosen image once the edit is recorded.
                        Me.Controls("txtPreviewImagePath").Tag = Me.Controls("txtPreviewImagePath").Text
                    End If 'HandlePreviewImage
                Else
                    MsgX.Show("Preview images must be located within Preview folder.", MessageBoxIcon.Information)
                End If 'FileDialogX.FileName.Contains(ConfigFile.Application.ImagePath)
            End If 'FileDialogX.ShowDialog
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub

#End Region

#Region " Preview Next Image "

    ''' <summary>
    ''' Counts the consecutively numbered siblings of a preview image by trying
    ''' Path+FileName+"-"+n+"."+Suffix for n = 1, 2, ... until a file is missing. With a-1.jpg and
    ''' a-2.jpg present and a-3.jpg absent, n reaches 3, is decremented, and 2 is returned. It
    ''' returns 0 when the path is shorter than 7 characters, when Count is not numeric, when a-1
    ''' itself is missing, or on any exception.
    ''' </summary>
    Public Function PreviewCount(ByVal FilePathX As String, ByVal matchX As Match) As Byte
        Try
            Dim NextValue As Byte = 0
            If FilePathX.Length >= 7 Then
                Dim BaseFilePath, FullFilePath As String
                Dim FileInfoX As New FileInfo(FilePathX)
                BaseFilePath = String.Format("{0}{1}{2}{3}{4}{5}", matchX.Groups("Path").ToString, matchX.Groups("FileName").ToString, matchX.Groups("Dash").ToString, matchX.Groups("Count").ToString, matchX.Groups("Dot").ToString, matchX.Groups("Suffix").ToString)
                ' A failed match has empty groups, so this also covers a path that is not of the
                ' name-number form.
                If Not String.IsNullOrEmpty(matchX.Groups("Count").ToString) And IsNumeric(matchX.Groups("Count").ToString) Then
                    For NextValue = 1 To Byte.MaxValue
                        FullFilePath = String.Format("{0}{1}{2}{3}{4}{5}", matchX.Groups("Path").ToString, matchX.Groups("FileName").ToString, matchX.Groups("Dash").ToString, NextValue.ToString, matchX.Groups("Dot").ToString, matchX.Groups("Suffix").ToString)
                        FileInfoX = New FileInfo(FullFilePath)
                        If Not FileInfoX.Exists Then
                            ' n is the first missing number, so n - 1 files exist.
                            NextValue -= 1
                            Exit For
                        End If
                    Next
                End If
            End If
            Return NextValue
        Catch ex As Exception
            'No need to report this exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Advances the preview to the next numbered image of the same set, wrapping to 1 after the
    ''' last. The Tag holds the relative path of the image currently shown, so repeated clicks step
    ''' on from it while the text box keeps the stored path; nothing here marks the record as
    ''' edited.
    ''' </summary>
    Public Sub btnPreviewClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim FilePathX As String
            Dim TextBoxX As TextBox = CType(Me.Controls("txtPreviewImagePath"), TextBox)
            ' The folder may end in either separator, and start with one, so Mono's paths parse too.
            Dim RegexMatchString As String = "(?<Path>\W?\w+(\W|\w)+[\\/])(?<FileName>\w+(\W|\w)+)(?<Dash>-)(?<Count>\d+)(?<Dot>.)(?<Suffix>(Jpg|jpg|JPG|BMP|Bmp|bmp))"
            Dim RegexX As New Regex(RegexMatchString, RegexOptions.None)
            If Not String.IsNullOrEmpty(TextBoxX.Text) Then
                ' On the first click the Tag is seeded from the stored path, so cycling starts
                ' from the record's own image.
                If String.IsNullOrEmpty(CStr(TextBoxX.Tag)) Then
                    FilePathX = ConfigFile.Application.ImagePath & TextBoxX.Text
                    TextBoxX.Tag = TextBoxX.Text
                Else
                    FilePathX = ConfigFile.Application.ImagePath & TextBoxX.Tag
                End If
                Dim MatchX = RegexX.Match(FilePathX)
                Dim NumberOfImages As Byte
                NumberOfImages = PreviewCount(FilePathX, MatchX)
                ' With zero or one image there is nothing to cycle to, and the picture is left as
                ' it is.
                If NumberOfImages > 1 Then
                    Dim LastImageNumber As Byte = CByte(MatchX.Groups("Count").ToString)
                    ' Wraps within 1..NumberOfImages: with 3 images, current 2 gives 3, and
                    ' current 3 gives (3 Mod 3) + 1 = 1.
                    Dim NewValue As Byte = CByte((LastImageNumber Mod NumberOfImages) + 1)
                    ' The image folder is stripped from the Path group so the Tag stays relative,
                    ' the same form HandlePreviewImage receives from the browse handler.
                    TextBoxX.Tag = String.Format("{0}{1}{2}{3}{4}{5}", MatchX.Groups("Path").ToString.Replace(ConfigFile.Application.ImagePath, ""), MatchX.Groups("FileName").ToString, MatchX.Groups("Dash").ToString, NewValue.ToString, MatchX.Groups("Dot").ToString, MatchX.Groups("Suffix").ToString)
                    ControlInputs.HandlePreviewImage(Me, TextBoxX.Tag.ToString, "picPreviewImage")
                End If
            End If
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub

#End Region

#End Region

#Region " NavX "

    ''' <summary>
    ''' Runs when the visible navigator raises TextBoxChange and keeps the other side in step. From
    ''' the child view it moves ParentNavX to the parent row with the same secondary key; from the
    ''' parent view it moves NavX to a matching child row or records that none exists. It then sets
    ''' input locks and key, check and list box handlers to suit the button state, and reloads the
    ''' controls.
    ''' </summary>
    Public Overrides Sub NavXTextBoxChange()
        Try
            If NavX.Visible Then
                ' After btnGridHandler switched views it had already positioned the navigators, so
                ' the flag makes this call skip the lookup once and then clears it.
                If Not btnGridHandledActivated And Not ParentNavX Is Nothing Then
                    Dim Index As UInt32
                    ' The current child row's secondary key is looked up in the secondary table,
                    ' and failing to find its parent is treated as an error.
                    If GetGridRow(Index, SNLDataSet.Tables(SecondaryTableName), CType(gridPrimary.CurrentRow.Cells(SecondaryTablePrimaryKeyName).Value, UInt32), SecondaryTablePrimaryKeyName) Then
                        ParentNavX.CurrentIndex = CInt(Index)
                    Else
                        Throw New Exception("Unable to locate parent record")
                    End If 'GetGridRow
                Else
                    btnGridHandledActivated = False
                End If 'Not ParentNavX Is Nothing Then
                ' ResumeBinding is called only when the index equals the current position, that
                ' is, when assigning it would not move the binding.
                If bindPrimary.Position = NavX.CurrentIndex Then bindPrimary.ResumeBinding()
                bindPrimary.Position = NavX.CurrentIndex
            ElseIf Not ParentNavX Is Nothing Then
                If ParentNavX.Visible Then
                    'parent navcontrol visible then
                    bindSecondary.Position = ParentNavX.CurrentIndex
                    If btnGridHandledActivated Then
                        btnGridHandledActivated = False
                    Else
                        Dim Index As UInt32
                        ' If a primary row carries the parent's key it becomes the child position;
                        ' otherwise ParentWithoutChild is set and NavX is left where it was.
                        If GetGridRow(Index, SNLDataSet.Tables(PrimaryTableName), CType(gridSecondary.CurrentRow.Cells(SecondaryTablePrimaryKeyName).Value, UInt32), SecondaryTablePrimaryKeyName) Then
                            NavX.CurrentIndex = CInt(Index)
                            ParentWithoutChild = False
                        Else
                            ParentWithoutChild = True
                        End If
                    End If
                End If 'ParentNavX.Visible
            End If 'NavX.Visible
            ' In the Add states the controls are left as the add operation set them.
            If Not (ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.Add Or ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.AddWithUnCommittedChanges) Then
                ' A parent with no child leaves nothing to show, so inputs are cleared and locked,
                ' handlers removed, and the method exits without PopulateControls.
                If ParentWithoutChild Then
                    ControlInputs.ClearInputControls(Me, SNLDataSet, ConstraintsX, True)
                    ControlInputs.SetControlLocks(Me, True, ConstraintsX)
                    ControlInputs.KeyHandlers(Me, ConstraintsX, "Remove")
                    ControlInputs.CheckHandlers(Me, ConstraintsX, "Remove")
                    ControlInputs.ListBoxHandlers(Me, ConstraintsX, "Remove")
                    Exit Sub
                ElseIf ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.EditsNotAllowed Then
                    ControlInputs.SetControlLocks(Me, True, ConstraintsX)
                    ControlInputs.KeyHandlers(Me, ConstraintsX, "Remove")
                    ControlInputs.CheckHandlers(Me, ConstraintsX, "Remove")
                    ControlInputs.ListBoxHandlers(Me, ConstraintsX, "Remove")
                    PopulateControls()
                Else
                    ' Any other state unlocks the controls and attaches the handlers before
                    ' loading the record.
                    ControlInputs.SetControlLocks(Me, False, ConstraintsX)
                    ControlInputs.KeyHandlers(Me, ConstraintsX, "Add")
                    ControlInputs.CheckHandlers(Me, ConstraintsX, "Add")
                    ControlInputs.ListBoxHandlers(Me, ConstraintsX, "Add")
                    PopulateControls()
                End If 'ParentWithout Child
            End If 'Add button not clicked 
        Catch ex1 As OverflowException
            ErrMsgX(ex1, "", True)
        Catch ex2 As StackOverflowException
            ErrMsgX(ex2, "", True)
        Catch ex As Exception
            'Form contains no bindmanager 
            ErrMsgX(ex, "", True)
        End Try
    End Sub

#End Region

#Region " btnClick Handler "

    ''' <summary>
    ''' Handles clicks from btnGrid and also compares the sender with btnAdd, btnSave and btnCancel.
    ''' It switches between the child view (gridPrimary with NavX) and the parent view
    ''' (gridSecondary with ParentNavX), and moves the NavXTextBoxChange subscription to the
    ''' navigator that becomes visible. It then sets btnGrid's enabled state and btnChangeSort's
    ''' visibility.
    ''' </summary>
    Public Sub btnGridHandler(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            'Code based on the btn.Text
            If Not (sender.Equals(Me.Controls("btnCancel")) Or sender.Equals(Me.Controls("btnSave"))) And (Me.Controls("btnGrid").Text = "Go To Parent" Or sender.Equals(Me.Controls("btnAdd"))) Then
                ' Removing before adding leaves at most one subscription, so repeated switches
                ' never make NavXTextBoxChange run twice per move.
                RemoveHandler NavX.TextBoxChange, AddressOf NavXTextBoxChange
                RemoveHandler ParentNavX.TextBoxChange, AddressOf NavXTextBoxChange
                AddHandler ParentNavX.TextBoxChange, AddressOf NavXTextBoxChange
                gridSecondary.Visible = True
                ParentNavX.Visible = True
                gridPrimary.Visible = False
                NavX.Visible = False
                CType(Me.Controls("btnGrid"), Button).Text = "Go To Child"
                ' Tells the next NavXTextBoxChange call that the navigators were already
                ' positioned here.
                btnGridHandledActivated = True
                Dim UInt32Result As UInt32
                ' The key is read from the primary view row at NavX's index, so it follows the
                ' current sort order; if no parent row is found the method exits before the button
                ' states below are updated.
                If GetGridRow(UInt32Result, SNLDataSet.Tables(SecondaryTableName), CType(SNLDataSet.Tables(PrimaryTableName).DefaultView.Item(NavX.CurrentIndex)(SecondaryTablePrimaryKeyName), UInt32), SecondaryTablePrimaryKeyName) Then
                    Me.ParentNavX.CurrentIndex = CInt(UInt32Result)
                Else
                    Exit Sub
                End If
            ElseIf Me.Controls("btnGrid").Text = "Go To Child" Or sender.Equals(Me.Controls("btnSave")) Or sender.Equals(Me.Controls("btnCancel")) And Not sender.Equals(Me.Controls("btnAdd")) Then
                ' A parent without child rows has nothing to switch to, so the view stays on the
                ' parent grid.
                If Not ParentWithoutChild Then
                    RemoveHandler ParentNavX.TextBoxChange, AddressOf NavXTextBoxChange
                    RemoveHandler NavX.TextBoxChange, AddressOf NavXTextBoxChange
                    AddHandler NavX.TextBoxChange, AddressOf NavXTextBoxChange
                    Me.gridPrimary.Visible = True
                    Me.NavX.Visible = True
                    Me.gridSecondary.Visible = False
                    Me.ParentNavX.Visible = False
                    CType(Me.Controls("btnGrid"), Button).Text = "Go To Parent"
                    btnGridHandledActivated = True
                    Dim UInt32Result As UInt32
                    ' NavX is only moved when the key text box holds a value that differs from the
                    ' key of the current gridPrimary row.
                    If Not String.IsNullOrEmpty(CType(Me.Controls("txt" & SecondaryTablePrimaryKeyName), TextBox).Text) And CType(Me.Controls("txt" & SecondaryTablePrimaryKeyName), TextBox).Text <> CType(gridPrimary.CurrentRow.Cells(SecondaryTablePrimaryKeyName).Value, String) Then
                        If GetGridRow(UInt32Result, SNLDataSet.Tables(PrimaryTableName), CType(gridSecondary.CurrentRow.Cells(SecondaryTablePrimaryKeyName).Value, UInt32), SecondaryTablePrimaryKeyName) Then
                            NavX.CurrentIndex = CInt(UInt32Result)
                        Else
                            Exit Sub
                        End If
                    End If
                Else
                    'if user selects save button and prior grid state not changed then set parent
                    'navXcurrentindex ensure proper secondaryrecord has focus when primary records saved
                    ParentNavX.CurrentIndex = ParentNavX.CurrentIndex
                End If
            End If
            ' While adding, the view cannot be switched or re-sorted; any other sender re-enables
            ' btnGrid and shows the sort button only over the child grid.
            If sender.Equals(Me.Controls("btnAdd")) Then
                CType(Me.Controls("btnGrid"), Button).Enabled = False
                CType(Me.Controls("btnChangeSort"), Button).Visible = False
            Else
                CType(Me.Controls("btnGrid"), Button).Enabled = True
                If gridPrimary.Visible Then
                    CType(Me.Controls("btnChangeSort"), Button).Visible = True
                Else
                    CType(Me.Controls("btnChangeSort"), Button).Visible = False
                End If
            End If
        Catch ex As Exception
            'Form contains no bindmanager
            ErrMsgX(ex, "", True)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' The indices are used directly as gridPrimary row positions, so they must match the current
    ''' sort order; AlterModificationList converts them before calling this.
    ''' </summary>
    Public Sub SetGridColors(ByVal formX As DatabaseAppX.ChildformX, ByRef ListX As List(Of UInt32), ByVal ColorX As Color)
        Try
            Dim Index As UInt32
            For Each Index In ListX
                formX.gridPrimary.Rows(CInt(Index)).DefaultCellStyle.ForeColor = ColorX
            Next
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' Converts each stored row index in ListX in place, from its position under NewSortCriteria to
    ''' the same row's position under the other order. For example, a row at index 4 under one order
    ''' found at 9 under the other gets 9 in the list. Both the view's Sort and bindPrimary's Sort
    ''' are switched on every pass, so the view ends in the other order; any NewSortCriteria besides
    ''' the two orders throws.
    ''' </summary>
    Public Sub ReplaceValues(ByVal formX As DatabaseAppX.ChildformX, ByRef ListX As List(Of UInt32), ByVal NewSortCriteria As String)
        Try
            With formX
                If NewSortCriteria = formX.DefaultViewSortOrder Then
                    'current value = Pk, New Value = SecondaryPK
                    For i As UInt32 = 0 To CType(ListX.Count - 1, UInt32)
                        Dim OldValue
                        SNLDataSet.Tables(.PrimaryTableName).DefaultView.Sort = formX.DefaultViewSortOrder
                        formX.bindPrimary.Sort = formX.DefaultViewSortOrder
                        ' The row's primary key is the single value Find is given once
                        ' AlternateDefaultViewSortOrder is in force.
                        OldValue = SNLDataSet.Tables(.PrimaryTableName).DefaultView.Item(CInt(ListX.Item(CInt(i))))(.PrimaryTablePrimaryKeyName)
                        SNLDataSet.Tables(.PrimaryTableName).DefaultView.Sort = formX.AlternateDefaultViewSortOrder
                        formX.bindPrimary.Sort = formX.AlternateDefaultViewSortOrder
                        ListX(CInt(i)) = CType(SNLDataSet.Tables(.PrimaryTableName).DefaultView.Find(OldValue), UInt32)
                    Next
                ElseIf NewSortCriteria = formX.AlternateDefaultViewSortOrder Then
                    Dim NewValueX(1) 'SecondaryTableKey , Primary Table Key
                    For i As UInt32 = 0 To CType(ListX.Count - 1, UInt32)
                        SNLDataSet.Tables(.PrimaryTableName).DefaultView.Sort = formX.AlternateDefaultViewSortOrder
                        formX.bindPrimary.Sort = formX.AlternateDefaultViewSortOrder
                        ' Both keys are read while the alternate order is in force, then found
                        ' together under the default order.
                        NewValueX(0) = SNLDataSet.Tables(.PrimaryTableName).DefaultView.Item(CInt(ListX.Item(CInt(i))))(.SecondaryTablePrimaryKeyName)
                        NewValueX(1) = SNLDataSet.Tables(.PrimaryTableName).DefaultView.Item(CInt(ListX.Item(CInt(i))))(.PrimaryTablePrimaryKeyName)
                        SNLDataSet.Tables(.PrimaryTableName).DefaultView.Sort = formX.DefaultViewSortOrder
                        formX.bindPrimary.Sort = formX.DefaultViewSortOrder
                        ListX(CInt(i)) = CType(SNLDataSet.Tables(.PrimaryTableName).DefaultView.Find(NewValueX), UInt32)
                    Next
                Else
                    Throw New Exception("ReplaceValues")
                End If
            End With
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the added, deleted and modified row colors on the same records when the primary view's
    ''' sort differs between the two orders. It clears the colors and picks the order opposite to
    ''' the view's present sort as NewSortCriteria. ReplaceValues then converts each non-empty list
    ''' from that order into the present one, so the stored indices are taken to be positions under
    ''' the opposite order, and the grid is recolored from the converted lists.
    ''' </summary>
    Public Sub AlterModificationList(ByVal formX As DatabaseAppX.ChildformX)
        Try
            Dim NewSortCriteria As String
            With formX
                ' Colors are reset using the indices as stored, before they are converted.
                FormControl.ResetDataGridViewColorStatus(.gridPrimary, TableStateX.AddedRowList)
                FormControl.ResetDataGridViewColorStatus(.gridPrimary, TableStateX.DeletedRowList)
                FormControl.ResetDataGridViewColorStatus(.gridPrimary, TableStateX.ModifiedRowList)
                If SNLDataSet.Tables(.PrimaryTableName).DefaultView.Sort = formX.DefaultViewSortOrder Then
                    NewSortCriteria = formX.AlternateDefaultViewSortOrder
                ElseIf SNLDataSet.Tables(.PrimaryTableName).DefaultView.Sort = formX.AlternateDefaultViewSortOrder Then
                    NewSortCriteria = formX.DefaultViewSortOrder
                Else
                    ' The view's sort must be exactly one of the two orders.
                    Throw New Exception("AlterModificationList")
                End If
                If formX.TableStateX.AddedRowList.Count > 0 Then
                    ReplaceValues(formX, formX.TableStateX.AddedRowList, NewSortCriteria)
                End If
                If formX.TableStateX.DeletedRowList.Count > 0 Then
                    ReplaceValues(formX, formX.TableStateX.DeletedRowList, NewSortCriteria)
                End If
                If formX.TableStateX.ModifiedRowList.Count > 0 Then
                    ReplaceValues(formX, formX.TableStateX.ModifiedRowList, NewSortCriteria)
                End If
                ' Recoloring uses the converted indices, in the same added, deleted, modified
                ' order as the reset.
                SetGridColors(formX, formX.TableStateX.AddedRowList, ConfigFile.Application.AddedRecordColor)
                SetGridColors(formX, formX.TableStateX.DeletedRowList, ConfigFile.Application.DeletedRecordColor)
                SetGridColors(formX, formX.TableStateX.ModifiedRowList, ConfigFile.Application.ModifiedRecordColor)
            End With
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub

End Class

' Manages a form's data-entry controls from a list of ConstraintX records. Each record's Type and
' Name pick a control by a prefix ("txt", "chk", "msk", "lst", "pic") followed by the name, and
' these methods reset the controls, lock them and attach or detach edit-tracking handlers. Focus,
' text-change and click handlers all lead to HandleEdit, which writes the form back to the current
' table row and marks that row as modified. Date mask boxes share one date picker on the parent
' form. The picker's Tag holds the target mask box name, and the mask box's Tag records whether
' the drop-down was opened, so DisplayDatePicker must run before the other picker handlers. Most
' failures go to MessageControl.ErrMsgX instead of reaching the caller.
Imports ConfigFile
Imports NameSpaceX
Imports DataValidation

Public Class InputControl

    ''' <summary>
    ''' With ClearAll False, each control gets the DataColumn.DefaultValue of the column in datasetX
    ''' whose table and column names equal the constraint's Table and Name, or is left blank when
    ''' that default is DBNull. With ClearAll True, every control is blanked whatever its default. A
    ''' constraint with no matching control makes the lookup return Nothing, and the property set
    ''' then raises. That exception, like any other, ends the loop, so later constraints are left
    ''' untouched, and the message is shown through ErrMsgX.
    ''' </summary>
    Public Sub ClearInputControls(ByVal formX As Form, ByVal datasetX As DataSet, ByVal FormControlX As List(Of ConstraintX), Optional ByVal ClearAll As Boolean = False)

        Try
            For Each ConstraintX As ConstraintX In FormControlX
                If ConstraintX.Type = FormControlType.TextBox Then

                    ' An auto-filled field shows the literal placeholder "Auto" in a normal reset
                    ' and is blank when ClearAll is set.
                    If ConstraintX.Restriction.Auto = True Then

                        If ClearAll = True Then
                            formX.Controls("txt" & ConstraintX.Name).Text = String.Empty
                        Else
                            formX.Controls("txt" & ConstraintX.Name).Text = "Auto"
                        End If
                    Else
                        ' And evaluates both sides. The default text is trimmed of double-quote
                        ' characters, so a stored default of "abc" in quotes is shown as abc.
                        If Not IsDBNull(datasetX.Tables(ConstraintX.Table).Columns(ConstraintX.Name).DefaultValue) And ClearAll = False Then
                            formX.Controls("txt" & ConstraintX.Name).Text = CStr(datasetX.Tables(ConstraintX.Table).Columns(ConstraintX.Name).DefaultValue.ToString.Trim({CChar(Chr(34))}))
                        Else
                            formX.Controls("txt" & ConstraintX.Name).Text = String.Empty
                        End If

                    End If

                ElseIf ConstraintX.Type = FormControlType.CheckBox Then

                    If Not IsDBNull(datasetX.Tables(ConstraintX.Table).Columns(ConstraintX.Name).DefaultValue) And ClearAll = False Then
                        CType(formX.Controls("chk" & ConstraintX.Name), CheckBox).Checked = CType(datasetX.Tables(ConstraintX.Table).Columns(ConstraintX.Name).DefaultValue, Boolean)
                    Else
                        CType(formX.Controls("chk" & ConstraintX.Name), CheckBox).Checked = False
                    End If

                    ' ClearAll also turns off AutoCheck, so clicks stop toggling the box until
                    ' SetControlLocks is called with ControlLock False.
                    If ClearAll = True Then
                        CType(formX.Controls("chk" & ConstraintX.Name), CheckBox).AutoCheck = False
                    End If

                ElseIf ConstraintX.Type = FormControlType.MaskBox Then

                    If Not IsDBNull(datasetX.Tables(ConstraintX.Table).Columns(ConstraintX.Name).DefaultValue) And ClearAll = False Then
                        formX.Controls("msk" & ConstraintX.Name).Text = CStr(datasetX.Tables(ConstraintX.Table).Columns(ConstraintX.Name).DefaultValue)
                    Else
                        formX.Controls("msk" & ConstraintX.Name).Text = String.Empty
                    End If
                    ' The mask is put back to the plain date pattern on every reset, because
                    ' DatePickerValueChanged may have replaced it through SetTextBoxMask.
                    CType(formX.Controls("msk" & ConstraintX.Name), MaskedTextBox).Mask = "00/00/0000"

                ElseIf ConstraintX.Type = FormControlType.ListBox Then
                    ' A list-box constraint is backed by a "txt" text box here, not by the "lst"
                    ' control, and that box is only blanked when ClearAll is set.
                    If ClearAll = True Then
                        formX.Controls("txt" & ConstraintX.Name).Text = String.Empty
                    End If
                ElseIf ConstraintX.Type = FormControlType.PictureBox Then
                    ' The preview is reloaded from the relative path held in the "txt<Name>Path"
                    ' text box. An empty or short path there gives the not-available placeholder.
                    HandlePreviewImage(formX, formX.Controls("txt" & ConstraintX.Name & "Path").Text, "pic" & ConstraintX.Name)
                Else
                    ' Any other control type ends the whole loop through the catch below.
                    Throw New Exception("Unexpected branch!")
                End If

            Next

        Catch ox As IndexOutOfRangeException
            MessageControl.ErrMsgX(ox, "", True)
        Catch oy As OverflowException
            MessageControl.ErrMsgX(oy, "", True)
        Catch x As Exception
            MessageControl.ErrMsgX(x, "", True)
        End Try

    End Sub

    ''' <summary>
    ''' ControlLock True makes the controls read-only, and False makes them editable. A text box
    ''' whose constraint forbids user edits must already be read-only; if it is not, an exception
    ''' stops the loop and is reported.
    ''' </summary>
    Public Sub SetControlLocks(ByVal formX As Form, ByVal ControlLock As Boolean, ByVal FormControlX As List(Of ConstraintX))

        Try
            For Each ConstraintX As ConstraintX In FormControlX
                If ConstraintX.Type = FormControlType.TextBox Then
                    If ConstraintX.Restriction.UserEdit = True Then
                            CType(formX.Controls("txt" & ConstraintX.Name), TextBox).ReadOnly = ControlLock
                    Else
                        If CType(formX.Controls("txt" & ConstraintX.Name), TextBox).ReadOnly = False Then
                            Throw New Exception("Uneditable user control is in editable state.")
                        End If
                    End If

                    ' Image path fields, meaning names that contain both "Path" and "Image", are
                    ' hidden together with their "lbl" label while locked. The form's btnBrowse
                    ' button is hidden too when the form has one.
                    If ConstraintX.Name.Contains("Path") And ConstraintX.Name.Contains("Image") Then

                        formX.Controls("txt" & ConstraintX.Name).Visible = Not ControlLock
                        formX.Controls("lbl" & ConstraintX.Name).Visible = Not ControlLock
                        If Not formX.Controls("btnBrowse") Is Nothing Then
                            formX.Controls("btnBrowse").Visible = Not ControlLock
                        End If
                    End If

                ElseIf ConstraintX.Type = FormControlType.CheckBox Then

                    CType(formX.Controls("chk" & ConstraintX.Name), CheckBox).AutoCheck = Not ControlLock

                ElseIf ConstraintX.Type = FormControlType.MaskBox Then

                    If ConstraintX.Restriction.UserEdit Then
                        ' The handler is always removed first and is only added back when
                        ' unlocking. Repeated calls therefore leave at most one Click
                        ' subscription, and a locked mask box opens no picker.
                        RemoveHandler CType(formX.Controls("msk" & ConstraintX.Name), MaskedTextBox).Click, AddressOf DisplayDatePicker
                        If ControlLock = False Then
                            ' This cast requires formX to be a ParentFormX, which owns the shared
                            ' datepickerX.
                            CType(formX, ParentFormX).datepickerX.Visible = False
                            AddHandler CType(formX.Controls("msk" & ConstraintX.Name), MaskedTextBox).Click, AddressOf DisplayDatePicker
                        Else
                            CType(formX, ParentFormX).datepickerX.Visible = False
                            ' Locking hides the picker and shows the mask box again, since
                            ' DisplayDatePicker may have hidden the box.
                            CType(formX.Controls("msk" & ConstraintX.Name), MaskedTextBox).Visible = True
                        End If
                    End If

                ElseIf ConstraintX.Type = FormControlType.ListBox Then
                    ' Only a text box that is editable at this point is changed.
                    If CType(formX.Controls("txt" & ConstraintX.Name), TextBox).ReadOnly = False Then
                       CType(formX.Controls("txt" & ConstraintX.Name), TextBox).ReadOnly = ControlLock
                    End If

                ElseIf ConstraintX.Type = FormControlType.PictureBox Then

                Else
                    ' Unknown types stop the loop and are reported through the catch.
                    Throw New Exception("Unknown or unaccounted object")
                End If
            Next

        Catch ox As IndexOutOfRangeException
            MessageControl.ErrMsgX(ox, "", True)
        Catch oy As OverflowException
            MessageControl.ErrMsgX(oy, "", True)
        Catch x As Exception
            MessageControl.ErrMsgX(x, "", True)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when the named image exists and its load has started, and also when the path is
    ''' empty. Returns False when the file is missing or the load setup fails and the "missing"
    ''' placeholder is used instead. If even that placeholder fails, the error is shown and the
    ''' function ends with the default False.
    ''' </summary>
    Public Function HandlePreviewImage(ByVal formX As Form, ByVal PathX As String, ByVal PictureBoxNameX As String) As Boolean

        Dim ImageRatioX As Boolean
        Dim status As Boolean = True
        Dim WidthX As Integer
        Dim HeightX As Integer = 160
        ' The base box is 160 pixels high. The width 160*4/3 = 213.33 is stored as 213 by the
        ' Integer conversion.
        WidthX = HeightX * 4 / 3
        Dim PictureBoxX = CType(formX.Controls(PictureBoxNameX), PictureBox)
        Try
            PictureBoxX.WaitOnLoad = False
            ' Records whether the box is currently wide. The 1.59 cut-off lies between 4:3
            ' (213/160 = 1.33) and 16:9 (284/160 = 1.78).
            If PictureBoxX.Size.Width / PictureBoxX.Size.Height > 1.59 Then
                ImageRatioX = True
            Else
                ImageRatioX = False
            End If

            ' Paths shorter than 5 characters count as empty. Because And evaluates both operands,
            ' a Nothing path throws on Length and ends in the catch, which shows the missing-image
            ' placeholder and returns False.
            If (Not String.IsNullOrEmpty(PathX)) And PathX.Length >= 5 Then
                ' PathX is relative and is appended directly to the configured image folder.
                Dim ImageFileX As IO.FileInfo = New IO.FileInfo(ConfigFile.Application.ImagePath & PathX)

                If ImageFileX.Exists Then
                    Dim ImageX As Image = Image.FromFile(ConfigFile.Application.ImagePath & PathX)

                    ' The box is resized only when the image shape differs from the box shape. A
                    ' wide image in a narrow box gets 160*16/9 = 284 pixels of width. A narrow
                    ' image in a wide box goes back to 213. Both sizes are scaled by Main's resize
                    ' ratios.
                    If (ImageX.Width / ImageX.Height) > 1.59 Then 'set for widescreen
                        WidthX = HeightX * 16 / 9
                        If Not ImageRatioX Then
                            PictureBoxX.Size = New Size(WidthX * Main.FormResizeRatioX, HeightX * Main.FormResizeRatioY)
                        End If
                    Else
                        If ImageRatioX Then
                            PictureBoxX.Size = New Size(WidthX * Main.FormResizeRatioX, HeightX * Main.FormResizeRatioY)
                        End If
                    End If
                    ' Only its size was needed; LoadAsync reads the file again.
                    ImageX.Dispose()
                    ' With WaitOnLoad False, this starts the load and returns before the image
                    ' appears.
                    PictureBoxX.LoadAsync(ConfigFile.Application.ImagePath & PathX)
                Else
                    ' A missing file is turned into an exception so that the catch below shows the
                    ' missing-image placeholder.
                    Throw New Exception
                End If 'ImageFileX/ImageX
            Else
                ' For an empty path, a wide box is returned to the 4:3 size before the placeholder
                ' loads. If ValidImage rejects the placeholder, the box is cleared instead.
                If ImageRatioX Then
                    PictureBoxX.Size = New Size(WidthX * Main.FormResizeRatioX, HeightX * Main.FormResizeRatioY)
                End If
                If ConfigFile.Application.ValidImage((ConfigFile.Application.ImagePath & "Preview Not Available.Bmp")) Then
                    PictureBoxX.LoadAsync(ConfigFile.Application.ImagePath & "Preview Not Available.Bmp")
                Else
                    PictureBoxX.Image = Nothing
                End If
            End If
            Return status
        Catch x As Exception
            Try

                ' Fallback when the named image cannot be shown: the missing-image placeholder, or
                ' an empty box if that placeholder fails ValidImage.
                If ConfigFile.Application.ValidImage((ConfigFile.Application.ImagePath & "Preview Image Missing.Bmp")) Then
                    If ImageRatioX Then
                        PictureBoxX.Size = New Size(WidthX * Main.FormResizeRatioX, HeightX * Main.FormResizeRatioY)
                    End If
                    PictureBoxX.LoadAsync(ConfigFile.Application.ImagePath & "Preview Image Missing.Bmp")
                Else
                    PictureBoxX.Image = Nothing
                End If 'ValidImage
                Return Not status
            Catch ex As Exception
                MessageControl.ErrMsgX(ex, "", True)
            End Try
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Passing "Add" attaches FocusFound to the GotFocus event of the "txt" box of every
    ''' user-editable text or list constraint. Each attach is preceded by a remove, so every box
    ''' holds a single subscription. Passing "Remove" detaches those handlers and also detaches
    ''' FocusFound from editable "msk" boxes. Any other string throws, and the error is reported.
    ''' Check boxes are handled by CheckHandlers instead.
    ''' </summary>
    Public Sub KeyHandlers(ByRef formX As Form, ByVal FormControlX As List(Of ConstraintX), ByVal ConditionX As String)
        Try
            With formX

                If ConditionX = "Add" Then

                    For Each ConstraintX As ConstraintX In FormControlX
                        If ConstraintX.Type = FormControlType.TextBox Or ConstraintX.Type = FormControlType.ListBox Then
                            If ConstraintX.Restriction.UserEdit = True Then
                                RemoveHandler .Controls("txt" & ConstraintX.Name).GotFocus, AddressOf FocusFound
                                AddHandler .Controls("txt" & ConstraintX.Name).GotFocus, AddressOf FocusFound
                            End If
                        End If
                    Next

                ElseIf ConditionX = "Remove" Then

                    For Each ConstraintX As ConstraintX In FormControlX

                        If ConstraintX.Type = FormControlType.TextBox Or ConstraintX.Type = FormControlType.ListBox Then
                            If ConstraintX.Restriction.UserEdit Then
                                RemoveHandler .Controls("txt" & ConstraintX.Name).GotFocus, AddressOf FocusFound
                            End If
                        ElseIf ConstraintX.Type = FormControlType.MaskBox Then
                            If ConstraintX.Restriction.UserEdit Then
                                RemoveHandler .Controls("msk" & ConstraintX.Name).GotFocus, AddressOf FocusFound
                            End If
                        ElseIf ConstraintX.Type = FormControlType.CheckBox Then
                            If ConstraintX.Restriction.UserEdit Then
                            End If
                        Else
                        End If

                    Next 'ConstraintX

                Else
                    Throw New Exception("String parameter misspelled!")
                End If

            End With

        Catch x As Exception
            MessageControl.ErrMsgX(x, "", True)
        End Try

    End Sub

    ''' <summary>
    ''' An edit only counts when the text differs from what the box's Tag holds, so typing the
    ''' original value back does not call HandleEdit. A box with no Tag raises on ToString, and the
    ''' error is reported.
    ''' </summary>
    Public Sub EditDetected(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If CType(sender, TextBox).Text <> CType(sender, TextBox).Tag.ToString Then
                HandleEdit(sender)
            End If
        Catch x As Exception
            MessageControl.ErrMsgX(x, "", True)
        End Try
    End Sub
    ''' <summary>
    ''' Clicks on check boxes and lists are treated as edits without comparing values.
    ''' </summary>
    Public Sub ClickDetected(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            HandleEdit(sender)
        Catch ox As NullReferenceException
            MessageControl.ErrMsgX(ox, "", True)
        Catch x As Exception
            MessageControl.ErrMsgX(x, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' The sender's direct Parent must be a ParentFormX, or the cast fails and the error is
    ''' reported. Nothing happens unless the buttons are in an editing state. On the first edit that
    ''' leaves the current row Modified, the row index is recorded once, taken out of the deleted
    ''' list, coloured in the grid, and the buttons switch to UnCommittedChanges.
    ''' </summary>
    Public Sub HandleEdit(ByVal sender As Object)
        Try

            Dim senderX As ParentFormX = CType(CType(sender, Control).Parent, ParentFormX)

            With senderX
                If (.ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.EditsAllowed Or .ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.UnCommittedChanges) Then
                    ' NavX.CurrentIndex indexes the table's DefaultView here and gridPrimary.Rows
                    ' below, so both must list rows in the same order.
                    UpdateDataTableRow(senderX, senderX.ConstraintsX, Main.SNLDataSet.Tables(senderX.PrimaryTableName), senderX.NavX.CurrentIndex)

                    If Not .TableStateX.ModifiedRowList.Contains(.NavX.CurrentIndex) And Main.SNLDataSet.Tables(senderX.PrimaryTableName).DefaultView(.NavX.CurrentIndex).Row.RowState = DataRowState.Modified Then
                        .TableStateX.ModifiedRowList.Add(.NavX.CurrentIndex)
                        If .TableStateX.DeletedRowList.Contains(.NavX.CurrentIndex) Then
                            .TableStateX.DeletedRowList.Remove(.NavX.CurrentIndex)
                        End If
                        .gridPrimary.Rows(.NavX.CurrentIndex).DefaultCellStyle.ForeColor = ConfigFile.Application.ModifiedRecordColor
                        .ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.UnCommittedChanges
                        .ControlButtons.SetButtonStatuses(senderX)
                    End If
                End If
            End With
        Catch x As Exception
            MessageControl.ErrMsgX(x, "", True)
        End Try

    End Sub

    ''' <summary>
    ''' TextChanged and LostFocus are attached only while the box has focus, so text loaded into an
    ''' unfocused box never reaches EditDetected. Each remove before an add keeps a single
    ''' subscription.
    ''' </summary>
    Public Sub FocusFound(ByVal sender As Object, ByVal e As System.EventArgs)
        RemoveHandler CType(sender, TextBox).TextChanged, AddressOf EditDetected
        AddHandler CType(sender, TextBox).TextChanged, AddressOf EditDetected
        RemoveHandler CType(sender, TextBox).LostFocus, AddressOf FocusLost
        AddHandler CType(sender, TextBox).LostFocus, AddressOf FocusLost
    End Sub
    ''' <summary>
    ''' Hides the clicked mask box and shows the shared picker in its place, with the picker's Tag
    ''' set to the mask box's name. Setting the mask box's Tag to "ValueUnchanged" lets
    ''' DatePickerLostFocus restore the box if the drop-down was never opened. In Add state the
    ''' picker starts at the current date, but a parseable date already in the box takes precedence.
    ''' </summary>
    Public Sub DisplayDatePicker(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim senderX As MaskedTextBox = CType(sender, MaskedTextBox)
            Dim formX As ParentFormX = CType(senderX.Parent, ParentFormX)
            senderX.Visible = False
            senderX.Tag = "ValueUnchanged"
            ' ValueChanged is detached before Value is assigned here so that seeding the picker
            ' does not write a date back into the mask box. It is attached again below.
            RemoveHandler formX.datepickerX.ValueChanged, AddressOf DatePickerValueChanged
            If formX.ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.Add Then
                formX.datepickerX.Value = Date.Now
            End If
            formX.datepickerX.Show()
            ' The calendar colours are copied from the mask box so that the picker blends in where
            ' the box was.
            formX.datepickerX.CalendarTitleBackColor = senderX.BackColor
            formX.datepickerX.CalendarMonthBackground = senderX.BackColor
            formX.datepickerX.Tag = CType(sender, MaskedTextBox).Name

            If IsDate(CType(sender, MaskedTextBox).Text) Then
                formX.datepickerX.Value = CDate(CType(sender, MaskedTextBox).Text)
            End If

            formX.datepickerX.Focus()

            AddHandler formX.datepickerX.ValueChanged, AddressOf DatePickerValueChanged

            RemoveHandler formX.datepickerX.LostFocus, AddressOf DatePickerLostFocus
            AddHandler formX.datepickerX.LostFocus, AddressOf DatePickerLostFocus

            RemoveHandler formX.datepickerX.DropDown, AddressOf DatePickerDropDownActivated
            AddHandler formX.datepickerX.DropDown, AddressOf DatePickerDropDownActivated

        Catch x As Exception
            MessageControl.ErrMsgX(x, "", True)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Writes the picked date into the mask box named by the picker's Tag. The mask comes from
    ''' SetTextBoxMask, applied to the date with its time part removed by the "d" format and CDate
    ''' round trip. The change is recorded as an edit only in editing states. CloseUp is hooked so
    ''' that closing the drop-down detaches this handler.
    ''' </summary>
    Public Sub DatePickerValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim datePickerX As DateTimePicker = CType(sender, DateTimePicker)
            Dim formX As ParentFormX = CType(datePickerX.Parent, ParentFormX)
            formX.datepickerX.Visible = False
            CType(formX.Controls(formX.datepickerX.Tag.ToString), MaskedTextBox).Mask = SetTextBoxMask(CDate(formX.datepickerX.Value.ToString("d")))
            formX.Controls(formX.datepickerX.Tag.ToString).Text = formX.datepickerX.Value.ToString

            If formX.ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.UnCommittedChanges Or formX.ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.EditsAllowed Then
                ' The mask box is passed as the sender so that HandleEdit can reach the form
                ' through its Parent.
                HandleEdit(formX.Controls(formX.datepickerX.Tag.ToString))
            End If

            'add handlers

            RemoveHandler formX.datepickerX.CloseUp, AddressOf DatePickerExit
            AddHandler formX.datepickerX.CloseUp, AddressOf DatePickerExit

            formX.Controls(formX.datepickerX.Tag.ToString).Visible = True

        Catch x As Exception
            MessageControl.ErrMsgX(x, "", True)
        Finally

        End Try

    End Sub
    ''' <summary>
    ''' Detaches ValueChanged and CloseUp, so further picker changes do not write into the mask box
    ''' until DisplayDatePicker attaches them again.
    ''' </summary>
    Public Sub DatePickerExit(ByVal sender As Object, ByVal e As EventArgs)

        Try
            Dim datePickerX As DateTimePicker = CType(sender, DateTimePicker)
            Dim formX As ParentFormX = CType(datePickerX.Parent, ParentFormX)
            RemoveHandler formX.datepickerX.ValueChanged, AddressOf DatePickerValueChanged
            RemoveHandler formX.datepickerX.CloseUp, AddressOf DatePickerExit
        Catch x As Exception
            MessageControl.ErrMsgX(x, "", True)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Acts only if the drop-down was never opened, that is, while the mask box's Tag still reads
    ''' "ValueUnchanged". In that case the mask box comes back, the picker hides, and its handlers
    ''' are detached. After a drop-down the Tag differs, so losing focus to the calendar leaves the
    ''' picker open.
    ''' </summary>
    Public Sub DatePickerLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim datePickerX As DateTimePicker = CType(sender, DateTimePicker)
            Dim formX As ParentFormX = CType(datePickerX.Parent, ParentFormX)
            Dim senderX As MaskedTextBox = CType(formX.Controls.Item(formX.datepickerX.Tag), MaskedTextBox)

            If senderX.Tag = "ValueUnchanged" Then
                RemoveHandler formX.datepickerX.ValueChanged, AddressOf DatePickerValueChanged
                senderX.Visible = True
                datePickerX.Hide()
                DatePickerExit(sender, e)
            End If
        Catch x As Exception
            MessageControl.ErrMsgX(x, "", True)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Changes the mask box's Tag so that the focus loss caused by the calendar does not close the
    ''' picker. This handler then detaches itself until the next DisplayDatePicker call.
    ''' </summary>
    Public Sub DatePickerDropDownActivated(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim datePickerX As DateTimePicker = CType(sender, DateTimePicker)
            Dim formX As ParentFormX = CType(datePickerX.Parent, ParentFormX)
            Dim senderX As MaskedTextBox = CType(formX.Controls.Item(formX.datepickerX.Tag), MaskedTextBox)
            senderX.Tag = "Valuechanged"
            RemoveHandler formX.datepickerX.DropDown, AddressOf DatePickerDropDownActivated
        Catch x As Exception
            MessageControl.ErrMsgX(x, "", True)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Counterpart of FocusFound: edit tracking stops once the box loses focus.
    ''' </summary>
    Public Sub FocusLost(ByVal sender As Object, ByVal e As System.EventArgs)
        RemoveHandler CType(sender, TextBox).TextChanged, AddressOf EditDetected
        RemoveHandler CType(sender, TextBox).LostFocus, AddressOf FocusLost
    End Sub

    ''' <summary>
    ''' Passing "Add" or "Remove" attaches or detaches ClickDetected on every "chk" box. An invalid
    ''' string only throws when the list contains at least one check-box constraint.
    ''' </summary>
    Public Sub CheckHandlers(ByRef formX As Form, ByVal FormControlX As List(Of ConstraintX), ByVal ConditionX As String)
        Try
            With formX
                For Each ConstraintX As ConstraintX In FormControlX
                    If ConstraintX.Type = FormControlType.CheckBox Then
                        If ConditionX = "Add" Then
                            RemoveHandler .Controls("chk" & ConstraintX.Name).Click, AddressOf ClickDetected
                            AddHandler .Controls("chk" & ConstraintX.Name).Click, AddressOf ClickDetected
                        ElseIf ConditionX = "Remove" Then
                            RemoveHandler .Controls("chk" & ConstraintX.Name).Click, AddressOf ClickDetected
                        Else
                            Throw New Exception("String parameter misspelled!")
                        End If
                    End If
                Next
            End With

        Catch x As Exception
            MessageControl.ErrMsgX(x, "", True)
        End Try

    End Sub

    ''' <summary>
    ''' Same as CheckHandlers, applied to "lst" controls. A missing control yields Nothing and a
    ''' NullReferenceException, which is reported. Any other exception, including the one thrown for
    ''' an unknown condition string, ends the loop without a message.
    ''' </summary>
    Public Sub ListBoxHandlers(ByRef formX As Form, ByVal FormControlX As List(Of ConstraintX), ByVal ConditionX As String)
        Try
            With formX
                For Each ConstraintX As ConstraintX In FormControlX
                    If ConstraintX.Type = FormControlType.ListBox Then
                        If ConditionX = "Add" Then
                            RemoveHandler .Controls("lst" & ConstraintX.Name).Click, AddressOf ClickDetected
                            AddHandler .Controls("lst" & ConstraintX.Name).Click, AddressOf ClickDetected
                        ElseIf ConditionX = "Remove" Then
                            RemoveHandler .Controls("lst" & ConstraintX.Name).Click, AddressOf ClickDetected
                        Else
                            Throw New Exception("String parameter misspelled!")
                        End If
                    End If
                Next
            End With
        Catch ox As NullReferenceException
            MessageControl.ErrMsgX(ox, "", True)
        Catch x As Exception

        End Try

    End Sub

End Class

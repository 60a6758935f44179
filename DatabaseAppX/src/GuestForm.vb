' Defines the guest-list screen on top of ParentFormX. It points the base form's primary-table
' fields at the guest-table settings in ConfigFile and starts the worker, then declares one
' constraint per field. It resizes and moves the controls and grid columns, which it finds by
' names built from the table's column names, places the buttons beside the grid and adds a hidden
' date picker over the date box. Clicking the grid has two effects: while adding, it copies that
' row's date, host and musical guest into the entry boxes; otherwise it moves NavX to that row.
Imports System.Windows.Forms
Imports DatabaseAppX.DataValidation
Imports System.Drawing
Imports NameSpaceX

Public Class GuestForm : Inherits ParentFormX
    ''' <summary>
    ''' Column names appended to SearchColumnsX in AdditionalControlAdjustments; the check-box
    ''' columns Have, Incomplete and BadShow are not among them.
    ''' </summary>
    Public SearchColumns() As String = {"GuestListID", "ShowDate", "Host", "MusicalGuest", "Notes"}

    Public Overrides Sub GetTablesAndBuildRelationships()
        Try

            ' The key name GuestListID set here is the same literal used by the constraints, the
            ' grid column setup and SearchColumns.
            PrimaryTableName = ConfigFile.Connection.GuestTableName
            PrimaryTablePrimaryKeyName = "GuestListID"
            PrimaryTableSQLSelect = ConfigFile.Connection.GuestSQLSelect
            NewPrimaryTableSQLSelect = ConfigFile.Connection.NewGuestSQLSelect
            ' The guest table is the only table requested, and it is also listed as
            ' auto-increment, in step with the GuestListID constraint below, which is Auto and not
            ' user-editable.
            TableRequestList.Add(PrimaryTableName, PrimaryTableSQLSelect)
            AutoIncrementList.Add(PrimaryTableName)

            StartWorker()

            ' Both lists are emptied once StartWorker returns, so each call starts from empty
            ' lists; if anything throws first, the clears are skipped and the entries stay.
            TableRequestList.Clear()
            AutoIncrementList.Clear()
        Catch Except As Exception
            MessageControl.ErrMsgX(Except, "GuestList", True)
        End Try

    End Sub

    Public Overrides Sub BuildRestrictions()
        ' One ConstraintX variable is reused for every entry, and a field an entry does not set
        ' keeps the previous entry's value: ShowDate is built with Min still 1 from GuestListID,
        ' and the three check boxes with Min 0 left over from Notes.
        Dim CurrentConstraints As ConstraintX
        Try
            ' A new list on each call, so rebuilding replaces the earlier constraints instead of
            ' appending to them.
            ConstraintsX = New List(Of ConstraintX)
            With CurrentConstraints
                .Name = "GuestListID"
                .Type = DataValidation.FormControlType.TextBox
                .Table = ConfigFile.Connection.GuestTableName
                .Restriction.Min = 1
                .Restriction.UserEdit = False
                .Restriction.Auto = True
                ConstraintsX.Add(CurrentConstraints)

                .Name = "ShowDate"
                .Type = DataValidation.FormControlType.MaskBox
                .Table = ConfigFile.Connection.GuestTableName
                .Restriction.UserEdit = True
                .Restriction.Auto = False
                ConstraintsX.Add(CurrentConstraints)

                .Name = "Host"
                .Type = DataValidation.FormControlType.TextBox
                .Table = ConfigFile.Connection.GuestTableName
                .Restriction.UserEdit = True
                .Restriction.Min = 1
                .Restriction.Auto = False
                ConstraintsX.Add(CurrentConstraints)

                .Name = "MusicalGuest"
                .Type = DataValidation.FormControlType.TextBox
                .Table = ConfigFile.Connection.GuestTableName
                .Restriction.UserEdit = True
                .Restriction.Min = 1
                .Restriction.Auto = False
                ConstraintsX.Add(CurrentConstraints)

                .Name = "Notes"
                .Type = DataValidation.FormControlType.TextBox
                .Table = ConfigFile.Connection.GuestTableName
                .Restriction.UserEdit = True
                ' Notes is the only text field given Min 0; Host and MusicalGuest get 1.
                .Restriction.Min = 0
                .Restriction.Auto = False
                ConstraintsX.Add(CurrentConstraints)

                .Name = "Have"
                .Type = DataValidation.FormControlType.CheckBox
                .Table = ConfigFile.Connection.GuestTableName
                .Restriction.UserEdit = True
                .Restriction.Auto = False
                ConstraintsX.Add(CurrentConstraints)

                .Name = "Incomplete"
                .Type = DataValidation.FormControlType.CheckBox
                .Table = ConfigFile.Connection.GuestTableName
                .Restriction.UserEdit = True
                .Restriction.Auto = False
                ConstraintsX.Add(CurrentConstraints)

                .Name = "BadShow"
                .Type = DataValidation.FormControlType.CheckBox
                .Table = ConfigFile.Connection.GuestTableName
                .Restriction.UserEdit = True
                .Restriction.Auto = False
                ConstraintsX.Add(CurrentConstraints)

            End With
        Catch Except As System.IndexOutOfRangeException
            MessageControl.ErrMsgX(Except, "", True)
        Catch Except As System.OverflowException
            MessageControl.ErrMsgX(Except, "", True)
        Catch Except As Exception
            MessageControl.ErrMsgX(Except, "", True)
        End Try
    End Sub


    ''' <summary>
    ''' Names the form (PrimaryBuild and ChildformX test the name) and sizes it for the grid, the
    ''' buttons right of it, the navigator under it and the legend.
    ''' </summary>
    Public Overrides Sub AdjustForm()
        Me.Name = "frmGuest"
        Me.Text = "Guest List"
        Me.Size = New Size(780, 640)
    End Sub

    Public Overrides Sub AdjustControls()
        ' Each control is looked up by name in Controls; an unknown name returns Nothing, the next
        ' member access throws, and the general handler reports it and skips every adjustment
        ' after that point.
        Try

            ' set textbox controls
            With CType(Controls("txtGuestListID"), TextBox)
                ' Widths here are changed relative to each control's current size, except
                ' mskShowDate, which is set to a fixed 70.
                .Width -= 30
                .TextAlign = HorizontalAlignment.Center
            End With

            ' set maskbox controls
            With CType(Controls("mskShowDate"), MaskedTextBox)
                .Width = 70
                .TextAlign = HorizontalAlignment.Center
            End With

            ' No cast is needed where only Width changes, since Control has it; the TextBox and
            ' MaskedTextBox casts above are needed for TextAlign, Multiline and ScrollBars.
            With Controls("txtHost")
                ' txtHost
                .Width += 150
            End With

            With Controls("txtMusicalGuest")
                ' txtMusicalGuest
                .Width += 245
            End With

            With CType(Controls("txtNotes"), TextBox)
                ' txtNotes
                .Multiline = True
                ' With AcceptsReturn, Enter adds a new line in the notes box instead of triggering
                ' the form's accept button.
                .AcceptsReturn = True
                .Width += 245
                .Height = 60
                .ScrollBars = ScrollBars.Vertical
            End With

            ' Each check box moves 330 right and 25 up, and the +1 and +2 keep the next two one
            ' and two pixels lower: chkHave at (10, 200) goes to (340, 175), chkIncomplete at (10,
            ' 225) to (340, 201).
            Dim CheckBoxDisplacementX As UInt32 = 330
            Dim CheckBoxDisplacementY As UInt32 = 25

            With Controls("chkHave")
                .Location = New Point(.Location.X + CheckBoxDisplacementX, .Location.Y - CheckBoxDisplacementY)
            End With

            With Controls("chkIncomplete")
                .Location = New Point(.Location.X + CheckBoxDisplacementX, .Location.Y - CheckBoxDisplacementY + 1)
            End With

            With Controls("chkBadShow")
                .Location = New Point(.Location.X + CheckBoxDisplacementX, .Location.Y - CheckBoxDisplacementY + 2)
            End With


        Catch Except As System.IndexOutOfRangeException
            MessageControl.ErrMsgX(Except, "", True)
        Catch Except As System.OverflowException
            MessageControl.ErrMsgX(Except, "", True)
        Catch Except As Exception
            MessageControl.ErrMsgX(Except, "", True)
        End Try
    End Sub

    Public Overrides Sub AdjustPrimaryDataGrid()
        Try

            ' adjust gridPrimary column widths
            With gridPrimary
                ' The grid is put on the form here, before its columns are sized.
                Me.Controls.Add(gridPrimary)
                ' Widths are design pixels times Main.FormResizeRatioX, converted to an integer:
                ' with a ratio of 1.25, GuestListID gets 57 x 1.25 = 71.25, stored as 71. An
                ' unknown column name returns Nothing and lands in the general handler.
                .Columns("GuestListID").Width = 57 * Main.FormResizeRatioX
                .Columns("GuestListID").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Columns("ShowDate").Width = 65 * Main.FormResizeRatioX
                .Columns("ShowDate").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Columns("Host").Width = 150 * Main.FormResizeRatioX
                .Columns("MusicalGuest").Width = 200 * Main.FormResizeRatioX
                ' Notes is hidden in the grid; it is shown in the multi-line txtNotes box instead.
                .Columns("Notes").Visible = False
                .Columns("Have").Width = 33 * Main.FormResizeRatioX
                .Columns("Incomplete").Width = 55 * Main.FormResizeRatioX
                .Columns("BadShow").Width = 50 * Main.FormResizeRatioX

            End With

            ' No column can be sorted, so rows stay in their loaded order; gridClick passes the
            ' clicked row's index straight to NavX.CurrentIndex.
            For Each col As DataGridViewColumn In gridPrimary.Columns
                col.SortMode = DataGridViewColumnSortMode.NotSortable
            Next


        Catch Except As System.IndexOutOfRangeException
            MessageControl.ErrMsgX(Except, "", True)
        Catch Except As System.OverflowException
            MessageControl.ErrMsgX(Except, "", True)
        Catch Except As Exception
            MessageControl.ErrMsgX(Except, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' This form requests only the guest table, and this method and BindListBoxes have empty
    ''' bodies; SecondaryBuild only calls PopulateControls.
    ''' </summary>
    Public Overrides Sub AdjustSecondaryDataGrid()
    End Sub

    Public Overrides Sub SecondaryBuild()

        PopulateControls()


    End Sub

    Public Overrides Sub BindListBoxes()

    End Sub

    ''' <summary>
    ''' Each call appends all five SearchColumns names to SearchColumnsX again.
    ''' </summary>
    Public Overrides Sub AdditionalControlAdjustments()

        'add in specific search columns
        SearchColumnsX.AddRange(New List(Of String)(SearchColumns))

        ' find the tab 'control' location so that the 
        ' moveableButtons can be correctly relocated

        With gridPrimary
            ' The button point is 10 pixels right of the grid and 230 above its bottom: a grid at
            ' (10, 40) sized 500 x 400 gives (520, 210). The grid moves down 5 pixels only after
            ' that point is taken from its old location.
            ControlButtons.MoveParentButtons(Me, New Point(.Location.X + .Size.Width + 10, .Location.Y + .Size.Height - 230))
            .Location = New Point(.Location.X, .Location.Y + 5)
        End With

        datepickerX.Name = "datepickerX"
        Me.Controls.Add(datepickerX)
        datepickerX.Visible = False
        ' The picker starts hidden and sits exactly on mskShowDate, so showing it covers the date
        ' box.
        datepickerX.Location = New Point(Controls("mskShowDate").Location.X, Controls("mskShowDate").Location.Y)
        datepickerX.MinDate = New DateTime(1975, 10, 11)
        ' MaxDate is six months after the day this method runs, so a form left open across days
        ' keeps the earlier limit.
        datepickerX.MaxDate = DateTime.Today.AddMonths(6)

    End Sub

    Public Overrides Sub gridClick(sender As Object, e As DataGridViewCellEventArgs)
        ' In either Add state, the clicked row fills the date, host and musical-guest boxes (not
        ' notes or check boxes); in any other state only the navigator moves. The row comes from
        ' gridPrimary.CurrentRow, not from e.
        If ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.Add _
                    Or ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.AddWithUnCommittedChanges Then
            With CType(Controls("mskShowDate"), MaskedTextBox)
                ' CDate needs the ShowDate cell to hold a date string, so an empty cell makes it
                ' throw here. The date text is copied only when SetTextBoxMask returns a non-empty
                ' mask.
                .Mask = DataValidation.SetTextBoxMask(CDate(gridPrimary.CurrentRow.Cells("ShowDate").Value.ToString))
                If .Mask <> String.Empty Then
                    .Text = gridPrimary.CurrentRow.Cells("ShowDate").Value.ToString
                End If


            End With
            With Controls
                .Item("txtHost").Text = gridPrimary.CurrentRow.Cells("Host").Value.ToString
                .Item("txtMusicalGuest").Text = gridPrimary.CurrentRow.Cells("MusicalGuest").Value.ToString
            End With

        Else
            NavX.CurrentIndex = gridPrimary.CurrentRow.Index
        End If
    End Sub

End Class

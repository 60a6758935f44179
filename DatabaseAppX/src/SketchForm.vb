' Sets up a sketch list screen on top of ChildformX. It names the sketch table as the primary
' table and the guest table as the secondary table, and queues three lookup tables for loading. It
' also builds one ConstraintX per input control, moves and resizes the controls and both grids,
' and binds the three lookup list boxes. The list boxes share one slot, and btnList cycles which
' one is shown. Grid clicks either move the navigators or, while a record is being added, copy the
' clicked row's values into the inputs. The list boxes bind to DataSet tables by the literal names
' SketchType, MediaOrigin and MediaFormat.
Imports NameSpaceX
Imports DataValidation
Partial Public Class SketchForm
    Inherits ChildformX
    ''' <summary>
    ''' Created in BindListBoxes. Each one feeds one of the lookup list boxes from SNLDataSet.
    ''' </summary>
    Public bindSketchType, bindMediaOrigin, bindMediaFormat As BindingSource
    ''' <summary>
    ''' Copied into SearchColumnsX by AdditionalControlAdjustments, so searches cover the sketch ID,
    ''' name and notes columns.
    ''' </summary>
    Public SearchColumns() As String = {"SketchListID", "SketchName", "Notes"}
#Region "Data Related Methods"
#Region "Query Related Methods"
    ''' <summary>
    ''' Fills the table names, key names, sort orders and SELECT statements, then queues every table
    ''' this form needs and runs StartWorker over those queues.
    ''' </summary>
    Public Overrides Sub GetTablesAndBuildRelationships()
        Try
            PrimaryTableName = ConfigFile.Connection.SketchTableName
            PrimaryTablePrimaryKeyName = "SketchListID"
            PrimaryTableSQLSelect = ConfigFile.Connection.SketchSQLSelect

            SecondaryTableName = ConfigFile.Connection.GuestTableName
            SecondaryTablePrimaryKeyName = "GuestListID"

            ' With the key names set above this gives "GuestListID ASC, SketchListID ASC ". Rows
            ' are grouped by guest list first and then ordered by sketch ID inside each group. The
            ' alternate order sorts by sketch ID alone.
            DefaultViewSortOrder = SecondaryTablePrimaryKeyName & " ASC, " & PrimaryTablePrimaryKeyName & " ASC "
            AlternateDefaultViewSortOrder = PrimaryTablePrimaryKeyName & " ASC"
            SecondaryTableSQLSelect = ConfigFile.Connection.GuestSQLSelect

            'Add all the data sources necessary to populate this form
            TableRequestList.Add(ConfigFile.Connection.MediaOriginTableName, ConfigFile.Connection.MediaOriginSQLSelect)
            TableRequestList.Add(ConfigFile.Connection.MediaFormatTableName, ConfigFile.Connection.MediaFormatSQLSelect)
            TableRequestList.Add(ConfigFile.Connection.SketchTypeTableName, ConfigFile.Connection.SketchTypeSQLSelect)
            ' The primary and secondary requests read the names and SELECT statements assigned
            ' above, so those assignments must come before these Add calls.
            TableRequestList.Add(PrimaryTableName, PrimaryTableSQLSelect)
            TableRequestList.Add(SecondaryTableName, SecondaryTableSQLSelect)

            'Add all tables to the auto increment array that we will retrieve with key ranges
            'These should preferably be the highest level tables
            AutoIncrementList.Add(PrimaryTableName)
            ' Only the sketch and guest tables are listed for key ranges. The three lookup tables
            ' are loaded but get no auto-increment handling.
            AutoIncrementList.Add(SecondaryTableName)

            ' StartWorker works from the two lists just filled, so both must be complete before
            ' this call.
            StartWorker()

            'Now delete everything from the query lists so they are not in any way used for any processing 
            TableRequestList.Clear()
            ' Emptying the lists after the worker starts means a later call begins from empty
            ' lists rather than adding the same requests again. If StartWorker throws, this step
            ' is skipped.
            AutoIncrementList.Clear()

        Catch Ex As Exception
            ' Any failure above is reported with "SketchList" as its context, and the remaining
            ' steps are skipped.
            MessageControl.ErrMsgX(Ex, "SketchList", True)
        End Try

    End Sub


#End Region ' Query Related Methods
#Region "Constraint and Restriction builders"
    ''' <summary>
    ''' Replaces ConstraintsX with a new list on every call. Each block creates a fresh ConstraintX,
    ''' so every entry is a separate object even though one local variable is reused.
    ''' </summary>
    Public Overrides Sub BuildRestrictions() 'So identifies as we click on objects on the List we can encapsulate the complexity of this object within the object

        ConstraintsX = New List(Of ConstraintX)
        Dim ConstraintX As ConstraintX
        'Load the restrictionsx objects that set guidelines for what is permitted on the screen and what data can be entered
        ConstraintX = New ConstraintX
        ' SketchListID is the only constraint with Auto set to True. Its value is supplied by the
        ' key rather than typed.
        ConstraintX.Name = "SketchListID"
        ConstraintX.Type = FormControlType.TextBox
        ConstraintX.Table = PrimaryTableName
        ConstraintX.Restriction.UserEdit = False
        ConstraintX.Restriction.Auto = True
        ConstraintsX.Add(ConstraintX)

        ConstraintX = New ConstraintX
        ' GuestListID belongs to the secondary table and cannot be typed. In add mode gridClick
        ' fills it from the current guest row, and Min 1 requires it to be non-empty.
        ConstraintX.Name = "GuestListID"
        ConstraintX.Type = FormControlType.TextBox
        ConstraintX.Table = SecondaryTableName
        ConstraintX.Restriction.Min = 1
        ConstraintX.Restriction.UserEdit = False
        ConstraintX.Restriction.Auto = False
        ConstraintsX.Add(ConstraintX)

        ConstraintX = New ConstraintX
        ' ShowDate, Host and MusicalGuest come from the guest table and are tied to it through
        ' KeyName GuestListID. All three are read-only and are filled by gridClick.
        ConstraintX.Name = "ShowDate"
        ConstraintX.Type = FormControlType.MaskBox
        ConstraintX.Table = SecondaryTableName
        ConstraintX.KeyName = "GuestListID"
        ConstraintX.Restriction.UserEdit = False
        ConstraintX.Restriction.Auto = False
        ConstraintsX.Add(ConstraintX)

        ConstraintX = New ConstraintX
        ConstraintX.Name = "Host"
        ConstraintX.Type = FormControlType.TextBox
        ConstraintX.Table = SecondaryTableName
        ConstraintX.KeyName = "GuestListID"
        ConstraintX.Restriction.UserEdit = False
        ConstraintX.Restriction.Min = 1 'this disallows empty strings
        ConstraintX.Restriction.Auto = False
        ConstraintsX.Add(ConstraintX)

        ConstraintX = New ConstraintX
        ConstraintX.Name = "MusicalGuest"
        ConstraintX.Type = FormControlType.TextBox
        ConstraintX.Table = SecondaryTableName
        ConstraintX.KeyName = "GuestListID"
        ConstraintX.Restriction.UserEdit = False
        ConstraintX.Restriction.Min = 1 'this disallows empty strings
        ConstraintX.Restriction.Auto = False
        ConstraintsX.Add(ConstraintX)

        ConstraintX = New ConstraintX
        ' SketchName is the one required free-text field the user types on the primary table.
        ConstraintX.Name = "SketchName"
        ConstraintX.Type = FormControlType.TextBox
        ConstraintX.Table = PrimaryTableName
        ConstraintX.Restriction.Min = 1 'this disallows empty strings
        ConstraintX.Restriction.UserEdit = True
        ConstraintX.Restriction.Auto = False
        ConstraintsX.Add(ConstraintX)

        ConstraintX = New ConstraintX
        ConstraintX.Name = "Notes"
        ConstraintX.Type = FormControlType.TextBox
        ConstraintX.Table = PrimaryTableName
        ConstraintX.Restriction.UserEdit = True
        ConstraintX.Restriction.Min = 0 'I'm not sure if I want this allowing empty strings (0), but if I set it to 1, the parent buttons would disappear, which I don't want
        ConstraintX.Restriction.Auto = False
        ConstraintsX.Add(ConstraintX)

        ConstraintX = New ConstraintX
        ' Length and MP2Location require a value. M2VLocation below sets no Min, so it keeps
        ' whatever ConstraintX starts with.
        ConstraintX.Name = "Length"
        ConstraintX.Type = FormControlType.TextBox
        ConstraintX.Table = PrimaryTableName
        ConstraintX.Restriction.UserEdit = True
        ConstraintX.Restriction.Min = 1 'this disallows empty strings
        ConstraintX.Restriction.Auto = False
        ConstraintsX.Add(ConstraintX)

        ConstraintX = New ConstraintX
        ConstraintX.Name = "MP2Location"
        ConstraintX.Type = FormControlType.TextBox
        ConstraintX.Table = PrimaryTableName
        ConstraintX.Restriction.UserEdit = True
        ConstraintX.Restriction.Min = 1 'this disallows empty strings
        ConstraintX.Restriction.Auto = False
        ConstraintsX.Add(ConstraintX)

        ConstraintX = New ConstraintX
        ConstraintX.Name = "M2VLocation"
        ConstraintX.Type = FormControlType.TextBox
        ConstraintX.Table = PrimaryTableName
        ConstraintX.Restriction.UserEdit = True
        ConstraintX.Restriction.Auto = False
        ConstraintsX.Add(ConstraintX)

        ConstraintX = New ConstraintX
        ' Origin, Format and Type are ListBox constraints on the lookup tables, keyed by their ID
        ' columns. They are not user-editable because HandleListBoxButtonClick writes their text
        ' boxes from the selected list item. Of the three, only Type sets Min 1.
        ConstraintX.Name = "Origin"
        ConstraintX.Type = FormControlType.ListBox
        ConstraintX.Table = "MediaOrigin"
        ConstraintX.KeyName = "OriginID"
        ConstraintX.Restriction.UserEdit = False
        ConstraintX.Restriction.Auto = False
        ConstraintsX.Add(ConstraintX)

        ConstraintX = New ConstraintX
        ConstraintX.Name = "Format"
        ConstraintX.Type = FormControlType.ListBox
        ConstraintX.Table = "MediaFormat"
        ConstraintX.KeyName = "FormatID"
        ConstraintX.Restriction.UserEdit = False
        ConstraintX.Restriction.Auto = False
        ConstraintsX.Add(ConstraintX)

        ConstraintX = New ConstraintX
        ConstraintX.Name = "Type"
        ConstraintX.Type = FormControlType.ListBox
        ConstraintX.Table = "SketchType"
        ConstraintX.KeyName = "TypeID"
        ConstraintX.Restriction.UserEdit = False
        ConstraintX.Restriction.Min = 1 'this disallows empty strings
        ConstraintX.Restriction.Auto = False
        ConstraintsX.Add(ConstraintX)

        ConstraintX = New ConstraintX
        ' The five check boxes are all editable primary-table fields, and none of them sets a Min.
        ConstraintX.Name = "Have"
        ConstraintX.Type = FormControlType.CheckBox
        ConstraintX.Table = PrimaryTableName
        ConstraintX.Restriction.UserEdit = True
        ConstraintX.Restriction.Auto = False
        ConstraintsX.Add(ConstraintX)

        ConstraintX = New ConstraintX
        ConstraintX.Name = "Restored"
        ConstraintX.Type = FormControlType.CheckBox
        ConstraintX.Table = PrimaryTableName
        ConstraintX.Restriction.UserEdit = True
        ConstraintX.Restriction.Auto = False
        ConstraintsX.Add(ConstraintX)

        ConstraintX = New ConstraintX
        ConstraintX.Name = "MultiSketch"
        ConstraintX.Type = FormControlType.CheckBox
        ConstraintX.Table = PrimaryTableName
        ConstraintX.Restriction.UserEdit = True
        ConstraintX.Restriction.Auto = False
        ConstraintsX.Add(ConstraintX)

        ConstraintX = New ConstraintX
        ConstraintX.Name = "Excerpt"
        ConstraintX.Type = FormControlType.CheckBox
        ConstraintX.Table = PrimaryTableName
        ConstraintX.Restriction.UserEdit = True
        ConstraintX.Restriction.Auto = False
        ConstraintsX.Add(ConstraintX)

        ConstraintX = New ConstraintX
        ConstraintX.Name = "Duplicate"
        ConstraintX.Type = FormControlType.CheckBox
        ConstraintX.Table = PrimaryTableName
        ConstraintX.Restriction.UserEdit = True
        ConstraintX.Restriction.Auto = False
        ConstraintsX.Add(ConstraintX)

        ConstraintX = New ConstraintX
        ' Min 0 lets the image path be left empty.
        ConstraintX.Name = "PreviewImagePath"
        ConstraintX.Type = FormControlType.TextBox
        ConstraintX.Table = PrimaryTableName
        ConstraintX.Restriction.Min = 0
        ConstraintX.Restriction.UserEdit = True
        ConstraintX.Restriction.Auto = False
        ConstraintsX.Add(ConstraintX)

        ConstraintX = New ConstraintX
        ' PreviewImage has no Table and no UserEdit setting. Only its type and Auto are given.
        ConstraintX.Name = "PreviewImage"
        ConstraintX.Type = FormControlType.PictureBox
        ConstraintX.Restriction.Auto = False
        ConstraintsX.Add(ConstraintX)

    End Sub
#End Region ' Constraint and restriction related methods
#End Region ' Data Related Methods
#Region "Form Control Placement"
    ''' <summary>
    ''' Names the form (PrimaryBuild and ChildformX test the name) and sizes it for the grid, the
    ''' buttons right of it, the navigator under it and the legend.
    ''' </summary>
    Public Overrides Sub AdjustForm()
        Me.Name = "frmSketch"
        Me.Text = "Sketch List"
        Me.Size = New Size(880, 770)
    End Sub

    ''' <summary>
    ''' Nudges controls that are already placed. Every move adds to the control's current Location
    ''' or Size, so running this twice doubles each offset. Controls are looked up by name, and an
    ''' unknown name gives Nothing. The resulting exception lands in the last Catch, and every
    ''' adjustment after it is skipped.
    ''' </summary>
    Public Overrides Sub AdjustControls()
        Dim PosAdjustment, ReverseAdjustment As Integer

        Try
            ' PosAdjustment and ReverseAdjustment are reset for each group of controls. The first
            ' group moves right by 5. Later groups use (130, -412), (244, 91), (4, 23) and (290,
            ' -10) as X and Y offsets.
            PosAdjustment = 5
            ReverseAdjustment = 0
            With Me
                With .Controls("lblShowDate")
                    .Text = "Show Date"
                    .Location = New Point(.Location.X + PosAdjustment, .Location.Y)
                End With
                With .Controls("mskShowDate")
                    .Location = New Point(.Location.X + PosAdjustment, .Location.Y)
                    .Width = 70
                End With
                With .Controls("lblGuestListID")
                    .Text = "Guest List ID"
                    .Location = New Point(.Location.X + PosAdjustment, .Location.Y)
                End With
                With CType(.Controls("txtGuestListID"), TextBox)
                    .Width -= 30
                    .TextAlign = HorizontalAlignment.Center
                    .Location = New Point(.Location.X + PosAdjustment, .Location.Y)
                End With
                With .Controls("lblSketchListID")
                    .Text = "Sketch List ID"
                    .Location = New Point(.Location.X + PosAdjustment, .Location.Y)
                End With
                With .Controls("txtSketchListID")
                    .Width -= 30
                    ' Together with the next block the net shift is (5 - 5) + 5 = 5 pixels, which
                    ' matches the other controls in this group. The width also shrinks by 30.
                    .Location = New Point(.Location.X + PosAdjustment - 5, .Location.Y)
                End With
                With CType(Me.Controls("txtSketchListID"), TextBox)
                    .TextAlign = HorizontalAlignment.Center
                    .Location = New Point(.Location.X + PosAdjustment, .Location.Y)
                End With
                With .Controls("lblHost")
                    .Location = New Point(.Location.X + PosAdjustment, .Location.Y)
                End With
                With .Controls("txtHost")
                    .Width += 200
                    .Location = New Point(.Location.X + PosAdjustment, .Location.Y)
                End With
                ' The label moves 5 pixels left while its text box moves 5 right, and the label
                ' widens by 10.
                With Me.Controls("lblMusicalGuest")
                    .Width += 10
                    .Text = "Musical Guest"
                    .Location = New Point(.Location.X - PosAdjustment, .Location.Y)
                End With
                With Me.Controls("txtMusicalGuest")
                    .Width += 200
                    .Location = New Point(.Location.X + PosAdjustment, .Location.Y)
                End With
                With .Controls("lblSketchName")
                    .Text = "Sketch Name"
                    .Location = New Point(.Location.X + PosAdjustment, .Location.Y - 2)
                End With
                With CType(Me.Controls("txtSketchName"), TextBox)
                    .Multiline = True
                    .Width += 200
                    .Height += 30
                    .Location = New Point(.Location.X + PosAdjustment, .Location.Y)
                End With
                With .Controls("lblNotes")
                    ' The label moves down 29 and the text box moves down 30, close to the 30
                    ' pixels txtSketchName grew by.
                    .Location = New Point(.Location.X + PosAdjustment, .Location.Y + 29)
                End With
                'Care with string of positive "with" statements that change the same object
                'The second one's x will get transposed to the first one using .Location
                With CType(Me.Controls("txtNotes"), TextBox)
                    ' AcceptsReturn lets Enter insert a new line in the notes instead of going to
                    ' the form's accept button. The vertical scroll bar covers text taller than
                    ' the box.
                    .Multiline = True
                    .AcceptsReturn = True
                    .ScrollBars = ScrollBars.Vertical
                    .Location = New Point(.Location.X + PosAdjustment, .Location.Y + 30)
                    .Width += 200
                    .Height += 60
                End With
                PosAdjustment = 130
                ReverseAdjustment = -412
                With .Controls("lblPreviewImagePath")
                    .Text = "Image Path"
                    .Width += 50
                    ' The label widens by 50, so its net X shift is 130 - 50 = 80 while the text
                    ' box moves the full 130. Both move up 412 pixels.
                    .Location = New Point(.Location.X + PosAdjustment - 50, .Location.Y + ReverseAdjustment)
                End With
                With .Controls("txtPreviewImagePath")
                    .Width += 360
                    .Location = New Point(.Location.X + PosAdjustment, .Location.Y + ReverseAdjustment)
                End With
                PosAdjustment = 244
                ReverseAdjustment = 91
                With .Controls("lblLength")
                    .Width -= 20
                    ' The label shrinks by 20 and moves 264 pixels right, so its right edge moves
                    ' 244, the same as the text boxes in this group.
                    .Location = New Point(.Location.X + PosAdjustment + 20, .Location.Y + ReverseAdjustment)
                End With
                With CType(Me.Controls("txtLength"), TextBox)
                    .TextAlign = HorizontalAlignment.Center
                    .Width -= 40
                    .Location = New Point(.Location.X + PosAdjustment, .Location.Y + ReverseAdjustment)
                End With
                With .Controls("lblMP2Location")
                    .Location = New Point(.Location.X + PosAdjustment, .Location.Y + ReverseAdjustment)
                    .Text = "File Location"
                End With
                With CType(Me.Controls("txtMP2Location"), TextBox)
                    .TextAlign = HorizontalAlignment.Center
                    .Width -= 40
                    .Location = New Point(.Location.X + PosAdjustment, .Location.Y + ReverseAdjustment)
                End With
                With .Controls("lblM2VLocation")
                    .Width = .Width + 40
                    .Text = "Final Disk Location"
                    ' The label widens by 40 and shifts 244 - 40 = 204. Its right edge therefore
                    ' ends up X + W + 244, where a plain 244 shift would put it.
                    .Location = New Point(.Location.X + PosAdjustment - 40, .Location.Y + ReverseAdjustment)
                End With
                With CType(Me.Controls("txtM2VLocation"), TextBox)
                    .TextAlign = HorizontalAlignment.Center
                    .Width -= 40
                    .Location = New Point(.Location.X + PosAdjustment, .Location.Y + ReverseAdjustment)
                End With
                PosAdjustment = 4
                ReverseAdjustment = 23
                With .Controls("lblOrigin")
                    .Text = "Media Origin"
                    .Location = New Point(.Location.X + PosAdjustment, .Location.Y + ReverseAdjustment)
                End With
                With .Controls("txtOrigin")
                    .Width += 75
                    ' Each lookup text box moves one pixel less downward than its label, 22
                    ' instead of 23.
                    .Location = New Point(.Location.X + PosAdjustment, .Location.Y + ReverseAdjustment - 1)
                End With
                With .Controls("lblFormat")
                    .Text = "Media Format"
                    .Location = New Point(.Location.X + PosAdjustment, .Location.Y + ReverseAdjustment)
                End With
                With .Controls("txtFormat")
                    .Width += 0
                    .Location = New Point(.Location.X + PosAdjustment, .Location.Y + ReverseAdjustment - 1)
                End With
                With .Controls("lblType")
                    .Text = "Sketch Type"
                    .Location = New Point(.Location.X + PosAdjustment, .Location.Y + ReverseAdjustment)
                End With
                With .Controls("txtType")
                    .Width += 0
                    .Location = New Point(.Location.X + PosAdjustment, .Location.Y + ReverseAdjustment - 1)
                End With
                ' The three list boxes get different sizes: Type is 20 taller, Origin is 20 taller
                ' and 70 wider, and Format is 20 shorter and 10 wider.
                With .Controls("lstType")
                    .Height += 20
                End With
                With .Controls("lstOrigin")
                    .Height += 20
                End With
                With .Controls("lstOrigin")
                    .Width += 70
                End With
                With .Controls("lstFormat")
                    .Height -= 20
                End With
                With .Controls("lstFormat")
                    .Width += 10
                End With
                PosAdjustment = 290
                ReverseAdjustment = -10
                ' The check boxes move 290 right. Their vertical offsets run -10, -9, -8, -7 and
                ' -6, so each one drops one pixel more than the box above it.
                With .Controls("chkHave")
                    .Text = "Have"
                    .Location = New Point(.Location.X + PosAdjustment, .Location.Y + ReverseAdjustment)
                End With
                With .Controls("chkRestored")
                    .Location = New Point(.Location.X + PosAdjustment, .Location.Y + ReverseAdjustment + 1)
                End With
                With .Controls("chkMultiSketch")
                    .Width += 5
                    .Location = New Point(.Location.X + PosAdjustment, .Location.Y + ReverseAdjustment + 2)
                End With
                With .Controls("chkExcerpt")
                    .Location = New Point(.Location.X + PosAdjustment, .Location.Y + ReverseAdjustment + 3)
                End With
                With .Controls("chkDuplicate")
                    .Location = New Point(.Location.X + PosAdjustment, .Location.Y + ReverseAdjustment + 4)
                End With
            End With
        Catch ex As System.IndexOutOfRangeException
            ' All three Catch blocks report through ErrMsgX in the same way.
            ErrMsgX(ex)
        Catch ex As System.OverflowException
            ErrMsgX(ex)
        Catch ex As System.Exception
            ErrMsgX(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Widens the primary grid by 88 and moves it 5 right and 165 down. Removing and re-adding the
    ''' grid puts it at the end of the form's Controls collection.
    ''' </summary>
    Public Overrides Sub AdjustPrimaryDataGrid()
        Try
            With gridPrimary
                Me.Controls.Remove(gridPrimary)
                .Width += 88 'this is how much more I want the list to stretch to fit the button control
                Me.Controls.Add(gridPrimary)
                .Visible = True
                .Location = New Point(.Location.X + 5, .Location.Y + 165)
            End With
            ' Every column is hidden first, and then only the three below are shown. Their base
            ' widths, 65 + 70 + 563 = 698, are scaled by FormResizeRatioX. CInt rounds half to
            ' even, so at a ratio of 1.25, 70 becomes 87.5 and rounds to 88.
            For index As Integer = 0 To gridPrimary.Columns.Count - 1
                gridPrimary.Columns(index).Visible = False
            Next

            gridPrimary.Columns("GuestListID").Visible = True
            gridPrimary.Columns("GuestListID").Width = CInt(65 * FormResizeRatioX)
            gridPrimary.Columns("GuestListID").HeaderText = "Guest List ID"
            gridPrimary.Columns("GuestListID").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            gridPrimary.Columns("SketchListID").Visible = True
            gridPrimary.Columns("SketchListID").Width = CInt(70 * FormResizeRatioX)
            gridPrimary.Columns("SketchListID").HeaderText = "Sketch List ID"
            gridPrimary.Columns("SketchListID").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            gridPrimary.Columns("SketchName").Visible = True
            gridPrimary.Columns("SketchName").HeaderText = "Sketch Name"
            gridPrimary.Columns("SketchName").Width = CInt(563 * FormResizeRatioX)

            ' Header clicks cannot re-sort either grid, so rows keep the order they are bound in.
            For Each Column As DataGridViewColumn In gridPrimary.Columns
                Column.SortMode = DataGridViewColumnSortMode.NotSortable
            Next
        Catch ex As System.Exception
            ErrMsgX(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Stacks the secondary grid on the primary grid's exact size and position and starts it
    ''' hidden.
    ''' </summary>
    Public Overrides Sub AdjustSecondaryDataGrid()
        Try

            With gridSecondary
                Me.Controls.Remove(Me.Controls("gridSecondary"))
                .Height = gridPrimary.Height
                .Width = gridPrimary.Width
                Me.Controls.Add(gridSecondary)
                .Location = New Point(gridPrimary.Location.X, gridPrimary.Location.Y)
                .Visible = False
            End With
            ' The visible guest columns total 56 + 65 + 235 + 342 = 698 before scaling, the same
            ' as the three visible sketch columns.
            gridSecondary.Columns("GuestListID").Width = CInt(56 * FormResizeRatioX)
            gridSecondary.Columns("GuestListID").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            gridSecondary.Columns("ShowDate").Width = CInt(65 * FormResizeRatioX)
            gridSecondary.Columns("ShowDate").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            gridSecondary.Columns("Host").Width = CInt(235 * FormResizeRatioX)
            gridSecondary.Columns("MusicalGuest").Width = CInt(342 * FormResizeRatioX)
            gridSecondary.Columns("Notes").Visible = False
            gridSecondary.Columns("Have").Visible = False
            gridSecondary.Columns("Incomplete").Visible = False
            gridSecondary.Columns("BadShow").Visible = False
            ' With this set to False, bindSecondary raises no ListChanged events, so bound
            ' controls are not told about list changes through it.
            bindSecondary.RaiseListChangedEvents = False

            For Each Column As DataGridViewColumn In gridSecondary.Columns
                Column.SortMode = DataGridViewColumnSortMode.NotSortable
            Next
        Catch ex As System.Exception
            ErrMsgX(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Handle bindings that make up list boxes at the bottom of the view
    ''' </summary>
    Public Overrides Sub BindListBoxes()
        ' Display and Value use the same column in each list, so SelectedValue is the text shown.
        ' Only lstOrigin starts visible, and btnList's text names the list on show, which is the
        ' state btnListHandler expects.
        Try
            bindSketchType = New BindingSource
            bindSketchType.DataSource = SNLDataSet
            bindSketchType.DataMember = "SketchType"

            CType(Me.Controls("lstType"), ListBox).DataSource = bindSketchType
            CType(Me.Controls("lstType"), ListBox).DisplayMember = "Type"
            CType(Me.Controls("lstType"), ListBox).ValueMember = "Type"
            Me.Controls("lstType").Visible = False

            bindMediaOrigin = New BindingSource
            bindMediaOrigin.DataSource = SNLDataSet
            bindMediaOrigin.DataMember = "MediaOrigin"

            CType(Me.Controls("lstOrigin"), ListBox).DataSource = bindMediaOrigin
            CType(Me.Controls("lstOrigin"), ListBox).DisplayMember = "Origin"
            CType(Me.Controls("lstOrigin"), ListBox).ValueMember = "Origin"
            Me.Controls("lstOrigin").Visible = True
            Me.Controls("btnList").Text = "Origin"

            bindMediaFormat = New BindingSource
            bindMediaFormat.DataSource = SNLDataSet
            bindMediaFormat.DataMember = "MediaFormat"

            CType(Me.Controls("lstFormat"), ListBox).DataSource = bindMediaFormat
            CType(Me.Controls("lstFormat"), ListBox).DisplayMember = "Format"
            CType(Me.Controls("lstFormat"), ListBox).ValueMember = "Format"
            Me.Controls("lstFormat").Visible = False
        Catch ex As System.Exception
            ErrMsgX(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Handlers are added, not replaced, so each call attaches another copy of every handler.
    ''' </summary>
    Public Overrides Sub AdditionalControlAdjustments()
        AddHandler Me.Controls("btnChangeSort").Click, AddressOf btnChangeSortHandler
        AddHandler Me.Controls("btnGrid").Click, AddressOf btnGridHandler
        AddHandler Me.Controls("btnPreview").Click, AddressOf btnPreviewClick
        With Me.Controls("btnList")
            AddHandler .Click, AddressOf btnListHandler
            .Location = New Point(.Location.X + 10, .Location.Y)
        End With
        AddHandler Me.Controls("lstType").Click, AddressOf HandleListBoxButtonClick
        AddHandler Me.Controls("lstOrigin").Click, AddressOf HandleListBoxButtonClick
        AddHandler Me.Controls("lstFormat").Click, AddressOf HandleListBoxButtonClick
        Me.SearchColumnsX.AddRange(New List(Of String)(Me.SearchColumns))
        With gridPrimary
            ' The parent buttons go 10 pixels right of the grid, with their reference point 235
            ' pixels above the grid's bottom edge.
            ControlButtons.MoveParentButtons(Me, New Point(.Location.X + .Size.Width + 10, .Location.Y + .Size.Height - 235))
        End With
    End Sub

    ''' <summary>
    ''' The button text names the list currently shown, and each click advances the cycle Origin to
    ''' Format to Type to Origin. For example, text "Origin" shows lstFormat, hides lstOrigin and
    ''' becomes "Format". Any other text leaves everything unchanged.
    ''' </summary>
    Public Sub btnListHandler(sender As Object, e As EventArgs)
        Try
            Dim Name As String
            Name = Me.Controls("btnList").Text
            Select Case Name
                Case "Type"
                    Me.Controls("btnList").Text = "Origin"
                    Me.Controls("lstOrigin").Visible = True
                    Me.Controls("lstType").Visible = False
                Case "Origin"
                    Me.Controls("btnList").Text = "Format"
                    Me.Controls("lstFormat").Visible = True
                    Me.Controls("lstOrigin").Visible = False
                Case "Format"
                    Me.Controls("btnList").Text = "Type"
                    Me.Controls("lstType").Visible = True
                    Me.Controls("lstFormat").Visible = False
            End Select
        Catch ex As System.Exception
            ErrMsgX(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the selected value of whichever list is visible into its text box, checking Type,
    ''' then Origin, then Format. It does nothing when edits are not allowed.
    ''' </summary>
    Public Sub HandleListBoxButtonClick(sender As Object, e As EventArgs)
        Try
            If ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.EditsNotAllowed Then Exit Sub
            If Me.Controls("lstType").Visible Then
                Me.Controls("txtType").Text = CType(Me.Controls("lstType"), ListBox).SelectedValue.ToString
            ElseIf Me.Controls("lstOrigin").Visible Then
                Me.Controls("txtOrigin").Text = CType(Me.Controls("lstOrigin"), ListBox).SelectedValue.ToString
            ElseIf Me.Controls("lstFormat").Visible Then
                Me.Controls("txtFormat").Text = CType(Me.Controls("lstFormat"), ListBox).SelectedValue.ToString
            Else
                ' This is caught by the Catch below and reported like any other error.
                Throw New Exception("At least one ListBox should be visible!")
            End If
            ' Outside both add states the copy is treated as an edit through HandleEdit. While
            ' adding, the value is just written into the new record's inputs.
            If Not ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.Add And Not ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.AddWithUnCommittedChanges Then
                ControlInputs.HandleEdit(sender)
            End If
        Catch ex As System.Exception
            ErrMsgX(ex)
        End Try
    End Sub

    ''' <summary>
    ''' In either add state, a click copies values from the current rows into the inputs. A primary
    ''' click copies the sketch's name and notes plus the current guest row. A secondary click
    ''' copies only the guest fields. Outside add mode a primary click moves NavX to the clicked
    ''' row.
    ''' </summary>
    Public Overrides Sub gridClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Try
            If sender.Equals(gridPrimary) Then
                If ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.Add Or ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.AddWithUnCommittedChanges Then
                    With Me.Controls
                        .Item("txtSketchName").Text = gridPrimary.CurrentRow.Cells("SketchName").Value.ToString
                        .Item("txtNotes").Text = gridPrimary.CurrentRow.Cells("Notes").Value.ToString
                        .Item("txtGuestListID").Text = gridSecondary.CurrentRow.Cells("GuestListID").Value.ToString
                        ' The date cell's text goes through CDate, so an empty or unparsable cell
                        ' throws and is reported by the general Catch. When SetTextBoxMask returns
                        ' an empty mask, the text is not assigned.
                        CType(.Item("mskShowDate"), MaskedTextBox).Mask = SetTextBoxMask(CDate(gridSecondary.CurrentRow.Cells("ShowDate").Value.ToString))
                        If Not CType(.Item("mskShowDate"), MaskedTextBox).Mask = String.Empty Then .Item("mskShowDate").Text = gridSecondary.CurrentRow.Cells("ShowDate").Value.ToString
                        .Item("txtHost").Text = gridSecondary.CurrentRow.Cells("Host").Value.ToString
                        .Item("txtMusicalGuest").Text = gridSecondary.CurrentRow.Cells("MusicalGuest").Value.ToString
                    End With
                Else
                    NavX.CurrentIndex = gridPrimary.CurrentRow.Index
                End If
            ElseIf sender.Equals(gridSecondary) Then
                If ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.Add Or ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.AddWithUnCommittedChanges Then
                    With Me.Controls
                        .Item("txtGuestListID").Text = gridSecondary.CurrentRow.Cells("GuestListID").Value.ToString
                        CType(.Item("mskShowDate"), MaskedTextBox).Mask = SetTextBoxMask(CDate(gridSecondary.CurrentRow.Cells("ShowDate").Value.ToString))
                        If Not CType(.Item("mskShowDate"), MaskedTextBox).Mask = String.Empty Then .Item("mskShowDate").Text = gridSecondary.CurrentRow.Cells("ShowDate").Value.ToString
                        .Item("txtHost").Text = gridSecondary.CurrentRow.Cells("Host").Value.ToString
                        .Item("txtMusicalGuest").Text = gridSecondary.CurrentRow.Cells("MusicalGuest").Value.ToString
                    End With
                End If
                ' This runs in every state, so a secondary-grid click always moves ParentNavX to
                ' the clicked guest row.
                ParentNavX.CurrentIndex = gridSecondary.CurrentRow.Index
            End If
        Catch ex As System.OverflowException
            ' Both Catch blocks report through ErrMsgX in the same way.
            ErrMsgX(ex)
        Catch ex As System.Exception
            ErrMsgX(ex)
        End Try
    End Sub

#End Region ' Form Control Placement
End Class

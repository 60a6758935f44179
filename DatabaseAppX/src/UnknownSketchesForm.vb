' Configures a child form for editing unknown sketch records, each of which belongs to a show
' record in a secondary table and takes its type from a SketchType lookup list. The overrides of
' ChildformX members fill shared base state. GetTablesAndBuildRelationships fills TableRequestList
' and AutoIncrementList, BuildRestrictions fills ConstraintsX, and the Adjust methods reposition
' the controls found by name in Controls. Those control names are a field name with a txt, lbl,
' chk or lst prefix, matching the constraint names. At run time, HandleListBoxButtonClick copies
' the chosen sketch type into txtType. gridClick either moves a navigator or, while a record is
' being added, copies the clicked grid row into the input boxes.
Partial Public Class UnknownSketchesForm : Inherits ChildformX
    ''' <summary>
    ''' Created in BindListBoxes over the SketchType table of SNLDataSet and used as the DataSource
    ''' of lstType.
    ''' </summary>
    Public bindSketchType As BindingSource
    ''' <summary>
    ''' Primary-table columns that AdditionalControlAdjustments appends to SearchColumnsX.
    ''' </summary>
    Public SearchColumns() As String = {"UnknownSketchID", _
                                        "SketchName", _
                                        "Notes"}
    Public SecondaryButtonNames() As String = {"Preview", _
                                               "Grid"}

    ''' <summary>
    ''' Sets the table names, keys and sort orders, then queues three table requests and starts the
    ''' worker. Both request lists are cleared only after StartWorker returns, so whatever reads
    ''' them must have done so by then. If anything throws first, the Catch reports it and the lists
    ''' keep their entries.
    ''' </summary>
    Public Overrides Sub GetTablesAndBuildRelationships()
        Try
            PrimaryTableName = ConfigFile.Connection.UnknownSketchesTableName
            PrimaryTablePrimaryKeyName = "UnknownSketchID"
            PrimaryTableSQLSelect = ConfigFile.Connection.UnknownSketchesSQLSelect
            SecondaryTableName = ConfigFile.Connection.UnknownShowTableName
            SecondaryTablePrimaryKeyName = "UnknownShowID"
            ' Gives "UnknownShowID ASC, UnknownSketchID ASC ", which groups sketches by show and
            ' orders them by ID within each show. The alternate order below drops the show
            ' grouping.
            DefaultViewSortOrder = SecondaryTablePrimaryKeyName & " ASC, " _
                                   & PrimaryTablePrimaryKeyName & " ASC " 'sort order of primary grid
            AlternateDefaultViewSortOrder = PrimaryTablePrimaryKeyName & " ASC"
            SecondaryTableSQLSelect = ConfigFile.Connection.UnknownShowSQLSelect

            ' The table name comes from the config file, but BindListBoxes binds to the literal
            ' data member SketchType. The configured name therefore has to equal that literal, or
            ' the list binding fails.
            TableRequestList.Add(ConfigFile.Connection.SketchTypeTableName, ConfigFile.Connection.SketchTypeSQLSelect)
            TableRequestList.Add(PrimaryTableName, PrimaryTableSQLSelect)
            TableRequestList.Add(SecondaryTableName, SecondaryTableSQLSelect)
            ' Both the sketch table and the show table are listed for auto-increment handling.
            AutoIncrementList.Add(PrimaryTableName)
            AutoIncrementList.Add(SecondaryTableName)
            StartWorker()
            TableRequestList.Clear()
            AutoIncrementList.Clear()
        Catch ex As Exception
            NameSpaceX.MessageControl.ErrMsgX(ex, "UnknownSketches", True)
        End Try
    End Sub

    ''' <summary>
    ''' Declares one ConstraintX per input field. Name ties the constraint to the control of the
    ''' same suffix and Table to the table owning the column. The Restriction values are set per
    ''' field: UnknownSketchID is the only entry with Auto set to True.
    ''' </summary>
    Public Overrides Sub BuildRestrictions()

        ' A new list replaces any earlier one, so calling this again does not duplicate entries.
        ConstraintsX = New List(Of DataValidation.ConstraintX)
        Dim TempConstraint As New DataValidation.ConstraintX
        With TempConstraint
            .Name = "UnknownShowID"
            .Type = DataValidation.FormControlType.TextBox
            .Table = SecondaryTableName
            .Restriction.Min = 1
            .Restriction.UserEdit = False
            .Restriction.Auto = False
        End With
        ConstraintsX.Add(TempConstraint)

        ' A fresh object is needed for each field. Reusing the previous one would leave every list
        ' entry pointing at the same instance, holding only the last field's settings.
        TempConstraint = New DataValidation.ConstraintX
        With TempConstraint
            .Name = "UnknownSketchID"
            .Type = DataValidation.FormControlType.TextBox
            .Table = PrimaryTableName
            .Restriction.UserEdit = False
            .Restriction.Auto = True
        End With
        ConstraintsX.Add(TempConstraint)

        TempConstraint = New DataValidation.ConstraintX
        With TempConstraint
            ' ShowTitle is a secondary-table column keyed by UnknownShowID. It is not
            ' user-editable and is filled by gridClick from the show grid.
            .Name = "ShowTitle"
            .Type = DataValidation.FormControlType.TextBox
            .Table = SecondaryTableName
            .KeyName = "UnknownShowID"
            .Restriction.UserEdit = False
            .Restriction.Auto = False
        End With
        ConstraintsX.Add(TempConstraint)

        TempConstraint = New DataValidation.ConstraintX
        With TempConstraint
            .Name = "SketchName"
            .Type = DataValidation.FormControlType.TextBox
            .Table = PrimaryTableName
            .Restriction.Min = 1
            .Restriction.UserEdit = True
            .Restriction.Auto = False
        End With
        ConstraintsX.Add(TempConstraint)

        TempConstraint = New DataValidation.ConstraintX
        With TempConstraint
            .Name = "Notes"
            .Type = DataValidation.FormControlType.TextBox
            .Table = PrimaryTableName
            .Restriction.UserEdit = True
            .Restriction.Min = 0
            .Restriction.Auto = False
        End With
        ConstraintsX.Add(TempConstraint)

        TempConstraint = New DataValidation.ConstraintX
        With TempConstraint
            .Name = "Length"
            .Type = DataValidation.FormControlType.TextBox
            .Table = PrimaryTableName
            .Restriction.UserEdit = True
            .Restriction.Min = 1
            .Restriction.Auto = False
        End With
        ConstraintsX.Add(TempConstraint)

        TempConstraint = New DataValidation.ConstraintX
        With TempConstraint
            .Name = "MP2Location"
            .Type = DataValidation.FormControlType.TextBox
            .Table = PrimaryTableName
            .Restriction.UserEdit = True
            .Restriction.Min = 1
            .Restriction.Auto = False
        End With
        ConstraintsX.Add(TempConstraint)

        TempConstraint = New DataValidation.ConstraintX
        With TempConstraint
            .Name = "M2VLocation"
            .Type = DataValidation.FormControlType.TextBox
            .Table = PrimaryTableName
            .Restriction.UserEdit = True
            .Restriction.Auto = False
        End With
        ConstraintsX.Add(TempConstraint)

        ' Type is a ListBox field on the literal SketchType table keyed by TypeID. Because
        ' UserEdit is False, its text is set only through HandleListBoxButtonClick.
        TempConstraint = New DataValidation.ConstraintX
        With TempConstraint
            .Name = "Type"
            .Type = DataValidation.FormControlType.ListBox
            .Table = "SketchType"
            .KeyName = "TypeID"
            .Restriction.UserEdit = False
            .Restriction.Min = 1
            .Restriction.Auto = False
        End With
        ConstraintsX.Add(TempConstraint)

        ' Have, Restored, MultiSketch, Excerpt and Duplicate are plain user-editable checkbox
        ' columns of the sketch table.
        TempConstraint = New DataValidation.ConstraintX
        With TempConstraint
            .Name = "Have"
            .Type = DataValidation.FormControlType.CheckBox
            .Table = PrimaryTableName
            .Restriction.UserEdit = True
            .Restriction.Auto = False
        End With
        ConstraintsX.Add(TempConstraint)

        TempConstraint = New DataValidation.ConstraintX
        With TempConstraint
            .Name = "Restored"
            .Type = DataValidation.FormControlType.CheckBox
            .Table = PrimaryTableName
            .Restriction.UserEdit = True
            .Restriction.Auto = False
        End With
        ConstraintsX.Add(TempConstraint)

        TempConstraint = New DataValidation.ConstraintX
        With TempConstraint
            .Name = "MultiSketch"
            .Type = DataValidation.FormControlType.CheckBox
            .Table = PrimaryTableName
            .Restriction.UserEdit = True
            .Restriction.Auto = False
        End With
        ConstraintsX.Add(TempConstraint)

        TempConstraint = New DataValidation.ConstraintX
        With TempConstraint
            .Name = "Excerpt"
            .Type = DataValidation.FormControlType.CheckBox
            .Table = PrimaryTableName
            .Restriction.UserEdit = True
            .Restriction.Auto = False
        End With
        ConstraintsX.Add(TempConstraint)
        TempConstraint = New DataValidation.ConstraintX
        With TempConstraint
            .Name = "Duplicate"
            .Type = DataValidation.FormControlType.CheckBox
            .Table = PrimaryTableName
            .Restriction.UserEdit = True
            .Restriction.Auto = False
        End With
        ConstraintsX.Add(TempConstraint)

        TempConstraint = New DataValidation.ConstraintX
        With TempConstraint
            .Name = "PreviewImagePath"
            .Type = DataValidation.FormControlType.TextBox
            .Table = PrimaryTableName
            .Restriction.Min = 0
            .Restriction.UserEdit = True
            .Restriction.Auto = False
        End With
        ConstraintsX.Add(TempConstraint)

        ' Unlike every other entry, the picture box gets no Table, KeyName, UserEdit or Min.
        TempConstraint = New DataValidation.ConstraintX
        With TempConstraint
            .Name = "PreviewImage"
            .Type = DataValidation.FormControlType.PictureBox
            .Restriction.Auto = False
        End With
        ConstraintsX.Add(TempConstraint)
    End Sub

    ''' <summary>
    ''' Names the form (PrimaryBuild and ChildformX test the name) and sizes it for the grid, the
    ''' buttons right of it, the navigator under it and the legend.
    ''' </summary>
    Public Overrides Sub AdjustForm()
        Me.Name = "frmUnknownSketches"
        Me.Text = "Unknown Sketches"
        Me.Size = New Size(880, 760)
    End Sub

    ''' <summary>
    ''' Moves, resizes and relabels controls that already exist on the form, group by group.
    ''' InpValHorzAmt and InpValVertAmt are reassigned before each group and hold that group's
    ''' offset. In the first group InpValHorzAmt is 0, so only the text, widths and the Notes
    ''' offsets change anything there.
    ''' </summary>
    Public Overrides Sub AdjustControls()
        Try
            Dim InpValHorzAmt As Integer = 0
            Dim InpValVertAmt As Integer = -368
            With Controls.Item("lblUnknownShowID")
                .Text = "Show ID"
                .Location = New Point(.Location.X - InpValHorzAmt, .Location.Y)
            End With
            ' Controls.Item returns a Control, which has no TextAlign, hence the cast to TextBox.
            CType(Controls.Item("txtUnknownShowID"), TextBox).TextAlign = HorizontalAlignment.Center
            With Controls.Item("txtUnknownShowID")
                .Width -= 30
                .Location = New Point(.Location.X - InpValHorzAmt, .Location.Y)
            End With
            With Controls.Item("lblUnknownSketchID")
                .Text = "Sketch ID"
                .Location = New Point(.Location.X - InpValHorzAmt, .Location.Y)
            End With
            With Controls.Item("txtUnknownSketchID")
                .Width -= 30
                .Location = New Point(.Location.X - InpValHorzAmt, .Location.Y)
                CType(Controls.Item("txtUnknownSketchID"), TextBox).TextAlign = HorizontalAlignment.Center
            End With
            With Controls.Item("lblShowTitle")
                .Text = "Show Title"
                .Location = New Point(.Location.X - InpValHorzAmt, .Location.Y)
            End With
            With Controls.Item("txtShowTitle")
                .Width += 200
                .Location = New Point(.Location.X - InpValHorzAmt, .Location.Y)
            End With
            With Controls.Item("lblSketchName")
                .Text = "Sketch Name"
                .Location = New Point(.Location.X - InpValHorzAmt, .Location.Y)
            End With
            ' txtSketchName grows by 30 pixels in height. That is why txtNotes and lblNotes are
            ' pushed down by about 30 below.
            With Controls.Item("txtSketchName")
                .Width += 200
                .Height += 30
                .Location = New Point(.Location.X - InpValHorzAmt, .Location.Y)
                CType(Controls.Item("txtSketchName"), TextBox).Multiline = True
            End With
            ' Notes textbox
            With CType(Controls.Item("txtNotes"), TextBox)
                .Multiline = True
                .AcceptsReturn = True
                .ScrollBars = ScrollBars.Vertical
                .Location = New Point(.Location.X - InpValHorzAmt, .Location.Y + 31)
                .Width += 200
                .Height += 60
            End With
            With Controls.Item("lblNotes")
                .Location = New Point(.Location.X - InpValHorzAmt, .Location.Y + 29)
            End With

            'Preview Image Path
            InpValHorzAmt = 110
            InpValVertAmt = -323
            With Controls.Item("lblPreviewImagePath")
                .Text = "Image Path"
                .Width += 50
                .Location = New Point(.Location.X + InpValHorzAmt - 50, .Location.Y + InpValVertAmt)
            End With
            With Controls.Item("txtPreviewImagePath")
                .Width += 360
                .Location = New Point(.Location.X + InpValHorzAmt, .Location.Y + InpValVertAmt)
            End With

            'Length
            InpValHorzAmt = 240
            InpValVertAmt = 92
            With Controls.Item("txtLength")
                CType(Controls.Item("txtLength"), TextBox).TextAlign = HorizontalAlignment.Center
                .Width -= 40
                .Location = New Point(.Location.X + InpValHorzAmt, .Location.Y + InpValVertAmt)
            End With
            With Controls.Item("lblLength")
                .Location = New Point(.Location.X + InpValHorzAmt, .Location.Y + InpValVertAmt)
            End With

            'MP2Location
            With Controls.Item("txtMP2Location")
                CType(Controls.Item("txtMP2Location"), TextBox).TextAlign = HorizontalAlignment.Center
                .Width -= 40
                .Location = New Point(.Location.X + InpValHorzAmt, .Location.Y + InpValVertAmt)
            End With
            With Controls.Item("lblMP2Location")
                .Text = "MP2 Location"
                .Location = New Point(.Location.X + InpValHorzAmt, .Location.Y + InpValVertAmt)
            End With

            'VideoLocation
            With Controls.Item("lblM2VLocation")
                .Text = "DVD Location"
                .Location = New Point(.Location.X + InpValHorzAmt, .Location.Y + InpValVertAmt)
            End With
            With Controls.Item("txtM2VLocation")
                CType(Controls.Item("txtM2VLocation"), TextBox).TextAlign = HorizontalAlignment.Center
                .Width -= 40
                .Location = New Point(.Location.X + InpValHorzAmt, .Location.Y + InpValVertAmt)
            End With

            'Sketch Type combobox
            InpValHorzAmt = -1
            InpValVertAmt = 38
            With Controls.Item("lblType")
                .Text = "Sketch Type"
                .Location = New Point(.Location.X + InpValHorzAmt, .Location.Y + InpValVertAmt - 13)
            End With
            With Controls.Item("txtType")
                .Width += 20
                .Location = New Point(.Location.X + InpValHorzAmt, .Location.Y + InpValVertAmt - 15)
            End With

            'checkboxes
            InpValHorzAmt = 3
            InpValVertAmt = 40
            With Controls.Item("chkHave")
                .Text = "Have"
                .Location = New Point(.Location.X + InpValHorzAmt, .Location.Y + InpValVertAmt)
            End With
            With Controls.Item("chkRestored")
                .Location = New Point(.Location.X + InpValHorzAmt, .Location.Y + InpValVertAmt + 1)
            End With
            With Controls.Item("chkMultiSketch")
                .Width += 5
                .Location = New Point(.Location.X + InpValHorzAmt, .Location.Y + InpValVertAmt + 2)
            End With
            With Controls.Item("chkExcerpt")
                .Location = New Point(.Location.X + InpValHorzAmt, .Location.Y + InpValVertAmt + 3)
            End With
            With Controls.Item("chkDuplicate")
                .Location = New Point(.Location.X + InpValHorzAmt, .Location.Y + InpValVertAmt + 4)
            End With
        Catch exIOR As IndexOutOfRangeException
            NameSpaceX.MessageControl.ErrMsgX(exIOR, "", True)
        Catch exOF As OverflowException
            NameSpaceX.MessageControl.ErrMsgX(exOF, "", True)
        Catch ex As Exception
            NameSpaceX.MessageControl.ErrMsgX(ex, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' Hides every column, then shows only the show ID, sketch ID and sketch name. Widths are
    ''' scaled by FormResizeRatioX: at a ratio of 1.25 the ID columns get CInt(68.75) = 69 and the
    ''' name column 650.
    ''' </summary>
    Public Overrides Sub AdjustPrimaryDataGrid()
        Try
            With gridPrimary
                .Width += 20
                Controls.Add(gridPrimary)
                .Visible = True
                ' The grid is moved 5 pixels right and 155 down from its current spot. The
                ' secondary grid and the parent buttons are then placed relative to this position.
                .Location = New Point(.Location.X + 5, .Location.Y + 155)
                For i As Integer = 0 To .Columns.Count - 1
                    .Columns(i).Visible = False
                Next
                .Columns("UnknownShowID").Visible = True
                .Columns("UnknownShowID").Width = CInt(55 * FormResizeRatioX)
                .Columns("UnknownShowID").HeaderText = "Show ID"
                .Columns("UnknownShowID").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Columns("UnknownSketchID").Visible = True
                .Columns("UnknownSketchID").Width = CInt(55 * FormResizeRatioX)
                .Columns("UnknownSketchID").HeaderText = "Sketch ID"
                .Columns("UnknownSketchID").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Columns("SketchName").Visible = True
                .Columns("SketchName").HeaderText = "Sketch Name"
                .Columns("SketchName").Width = CInt(520 * FormResizeRatioX)
            End With
            ' With sorting off, a header click cannot reorder rows. gridClick relies on that,
            ' because it uses the row's index as the navigator position.
            For Each column As DataGridViewColumn In gridPrimary.Columns
                column.SortMode = DataGridViewColumnSortMode.NotSortable
            Next
        Catch ex As Exception
            NameSpaceX.MessageControl.ErrMsgX(ex, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the secondary grid and adds it back, sized to the primary grid and placed at the
    ''' primary grid's position. It starts hidden, so only the primary grid shows at first.
    ''' </summary>
    Public Overrides Sub AdjustSecondaryDataGrid()
        Try
            With gridSecondary
                Controls.Remove(Controls.Item("gridSecondary"))
                .Height = gridPrimary.Height
                .Width = gridPrimary.Width
                Controls.Add(gridSecondary)
                .Location = New Point(gridPrimary.Location.X, gridPrimary.Location.Y)
                .Visible = False

                .Columns("UnknownShowID").Width = CInt(55 * FormResizeRatioX)
                .Columns("UnknownShowID").HeaderText = "Show ID"
                .Columns("UnknownShowID").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Columns("OriginID").HeaderText = "Origin ID"
                .Columns("OriginID").Width = CInt(55 * FormResizeRatioX)
                .Columns("OriginID").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Columns("FormatID").HeaderText = "Format ID"
                .Columns("FormatID").Width = CInt(55 * FormResizeRatioX)
                .Columns("FormatID").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Columns("ShowTitle").Width = CInt(265 * FormResizeRatioX)
                .Columns("ShowTitle").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Columns("Notes").Width = CInt(201 * FormResizeRatioX)
            End With
            ' bindSecondary stops raising ListChanged events, so controls bound to it are not told
            ' about changes to the show list.
            bindSecondary.RaiseListChangedEvents = False
            For Each column As DataGridViewColumn In gridSecondary.Columns
                column.SortMode = DataGridViewColumnSortMode.NotSortable
            Next
        Catch ex As Exception
            NameSpaceX.MessageControl.ErrMsgX(ex, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' AddHandler adds a new subscription each time it runs. This method must run only once per
    ''' form, or each click would fire its handler more than once.
    ''' </summary>
    Public Overrides Sub AdditionalControlAdjustments()
        AddHandler Controls("btnChangeSort").Click, AddressOf btnChangeSortHandler
        AddHandler Controls("btnGrid").Click, AddressOf btnGridHandler
        AddHandler Controls("btnPreview").Click, AddressOf btnPreviewClick

        With Controls.Item("picPreviewImage")
            .Location = _
                New Point(.Location.X - 2, .Location.Y + 10)
        End With

        With Controls.Item("btnPreview")
            .Location = _
                New Point(.Location.X - 2, .Location.Y + 10)
        End With

        ' btnBrowse shifts 32 pixels left and 22 down, further than the preview button and picture
        ' box, which move 2 left and 10 down.
        With Controls.Item("btnBrowse")
            .Location = _
                New Point(.Location.X - 32, .Location.Y + 22)
        End With

        'Setup the name of the list button
        With Controls.Item("btnList")
            .Text = "Type"
            .Location = _
                New Point(.Location.X + 85, .Location.Y)
            .Enabled = False
        End With

        'Setup the EventHandler for each list box that needs it
        With Controls.Item("lstType")
            AddHandler .Click, AddressOf HandleListBoxButtonClick
            .Height += 10
            .Location = New Point(.Location.X + 75, .Location.Y)
        End With

        ' AddRange appends to SearchColumnsX, so a second call would list each search column
        ' twice.
        SearchColumnsX.AddRange(New List(Of String)(SearchColumns))
        ' Anchors the parent buttons 10 pixels right of the primary grid and 235 pixels above its
        ' bottom edge. For example, a grid at (12, 200) sized 820 by 400 puts them at (842, 365).
        ControlButtons.MoveParentButtons(Me, New Point(gridPrimary.Location.X + gridPrimary.Size.Width + 10, gridPrimary.Location.Y + gridPrimary.Size.Height - 235))
    End Sub

    ''' <summary>
    ''' ValueMember is the Type column rather than TypeID. SelectedValue is therefore the type's
    ''' display text, and that text is what HandleListBoxButtonClick writes into txtType.
    ''' </summary>
    Public Overrides Sub BindListBoxes()
        Try
            bindSketchType = New BindingSource
            bindSketchType.DataSource = SNLDataSet
            bindSketchType.DataMember = "SketchType"

            CType(Controls.Item("lstType"), ListBox).DataSource = bindSketchType
            CType(Controls.Item("lstType"), ListBox).DisplayMember = "Type"
            CType(Controls.Item("lstType"), ListBox).ValueMember = "Type"
            Controls.Item("lstType").Visible = True
        Catch ex As Exception
            NameSpaceX.MessageControl.ErrMsgX(ex, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing while edits are not allowed. Otherwise it copies the selected type text into
    ''' txtType, then, unless a record is being added, passes the list box to
    ''' ControlInputs.HandleEdit to mark an edit. With no selection, SelectedValue is Nothing, and
    ''' the resulting exception is reported by the Catch.
    ''' </summary>
    Public Sub HandleListBoxButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            'First test to see if this control method is called in error
            If ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.EditsNotAllowed Then
                Exit Sub
            End If

            'Set the appropriate label and text field to the selected value of the listbox
            If Controls.Item("lstType").Visible Then
                Controls.Item("txtType").Text = CType(Controls.Item("lstType"), ListBox).SelectedValue.ToString
            Else
                ' lstType is the only list box on this form, so a hidden lstType cannot supply a
                ' value. That state is reported as an error instead of being ignored.
                Throw New Exception("At least one ListBox should be visible!")
            End If

            ' In the two Add states the record is already being added, so no edit transition is
            ' requested.
            If ControlButtons.ButtonStateX <> ButtonControl.ButtonCollectionState.Add And _
               ControlButtons.ButtonStateX <> ButtonControl.ButtonCollectionState.AddWithUnCommittedChanges Then
                ControlInputs.HandleEdit(sender)
            End If
        Catch ex As Exception
            NameSpaceX.MessageControl.ErrMsgX(ex, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' Routes a click by which grid sent it. On the sketch grid, while adding, the clicked sketch's
    ''' name and IDs are copied into the inputs as starting values; in any other state the navigator
    ''' just moves to the clicked row. On the show grid, while adding, the show ID and title are
    ''' copied, and the parent navigator follows the clicked row whatever the state.
    ''' </summary>
    Public Overrides Sub gridClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        Try
            If sender.Equals(gridPrimary) Then
                If ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.Add Or _
                   ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.AddWithUnCommittedChanges Then

                    With Controls
                        ' A DBNull cell yields an empty string through ToString, but a cell whose
                        ' Value is Nothing throws, and the Catch reports it. The same applies if
                        ' CurrentRow is Nothing on an empty grid.
                        .Item("txtSketchName").Text = gridPrimary.CurrentRow.Cells("SketchName").Value.ToString
                        .Item("txtUnknownSketchID").Text = gridPrimary.CurrentRow.Cells("UnknownSketchID").Value.ToString
                        .Item("txtUnknownShowID").Text = gridPrimary.CurrentRow.Cells("UnknownShowID").Value.ToString
                    End With
                Else : NavX.CurrentIndex = gridPrimary.CurrentRow.Index
                End If
            ElseIf sender.Equals(gridSecondary) Then
                If ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.Add Or _
                   ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.AddWithUnCommittedChanges Then

                    With Controls
                        .Item("txtUnknownShowID").Text = gridSecondary.CurrentRow.Cells("UnknownShowID").Value.ToString
                        .Item("txtShowTitle").Text = gridSecondary.CurrentRow.Cells("ShowTitle").Value.ToString
                    End With
                End If
                ' Unlike the sketch grid, the show grid always moves its navigator, even while
                ' adding. This keeps the parent position on the show whose ID was just copied.
                ParentNavX.CurrentIndex = gridSecondary.CurrentRow.Index
            End If
        Catch exOF As OverflowException
            NameSpaceX.MessageControl.ErrMsgX(exOF, "", True)
        Catch ex As Exception
            NameSpaceX.MessageControl.ErrMsgX(ex, "", True)
        End Try
    End Sub

End Class

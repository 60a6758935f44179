Imports NameSpaceX

''' <summary>
''' Maintenance form for unknown shows, with Origin and Format chosen from two list boxes that share
''' one spot.
''' </summary>
Public Class UnknownShowForm
    Inherits ParentFormX

#Region " Properties and Member Variables "


    ''' <summary>
    ''' These must match the grid column names; AdditionalControlAdjustments adds them to
    ''' SearchColumnsX.
    ''' </summary>
    Public SearchColumns() As String = New String() {"UnknownShowID", "ShowTitle", "Notes"}

    Public bindMediaOrigin As BindingSource
    Public bindMediaFormat As BindingSource

    ''' <summary>
    ''' BuildButtons turns "List" into the control looked up everywhere as "btnList".
    ''' </summary>
    Public SecondaryButtonNames() As String = {"List"}
#End Region

#Region " Control Building and Adjustment and Form Level Functions "

    ''' <summary>
    ''' Requests the primary table and the two list box source tables, then fills the DataSet.
    ''' </summary>
    Public Overrides Sub GetTablesAndBuildRelationships()
        Try

            '--- define tables

            PrimaryTableName = ConfigFile.Connection.UnknownShowTableName
            PrimaryTablePrimaryKeyName = "UnknownShowID"
            PrimaryTableSQLSelect = ConfigFile.Connection.UnknownShowSQLSelect

            '--- add tables to the request list

            '--- dependent tables
            '--- we don't need MediaOrigin and MediaFormat as relations but for the listboxes
            TableRequestList.Add(ConfigFile.Connection.MediaOriginTableName, ConfigFile.Connection.MediaOriginSQLSelect)
            TableRequestList.Add(ConfigFile.Connection.MediaFormatTableName, ConfigFile.Connection.MediaFormatSQLSelect)
            '--- primary table
            TableRequestList.Add(PrimaryTableName, ConfigFile.Connection.UnknownShowSQLSelect)

            '--- identify all auto increment fields 
            AutoIncrementList.Add(PrimaryTableName)

            '--- Fill the DataSet

            StartWorker()

            ' The lists are cleared after StartWorker so a later load starts with empty request
            ' lists.
            TableRequestList.Clear()
            AutoIncrementList.Clear()

        Catch Ex As Exception
            MessageControl.ErrMsgX(Ex, "UnknownShow", True)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the field rules for the three primary fields and the two list box fields.
    ''' </summary>
    Public Overrides Sub BuildRestrictions()
        Dim Constraint As New DataValidation.ConstraintX
        Try
            ' A new list on each call keeps repeated builds from adding duplicate constraints.
            ConstraintsX = New List(Of DataValidation.ConstraintX)

            '--- primary table

            Constraint.Name = "UnknownShowID"
            Constraint.Type = DataValidation.FormControlType.TextBox
            Constraint.Table = ConfigFile.Connection.UnknownShowTableName
            Constraint.Restriction.Min = 1
            Constraint.Restriction.UserEdit = False
            ' Auto matches AutoIncrementList.Add(PrimaryTableName), so the ID is generated rather
            ' than typed.
            Constraint.Restriction.Auto = True
            ConstraintsX.Add(Constraint)

            Constraint.Name = "ShowTitle"
            Constraint.Type = DataValidation.FormControlType.TextBox
            Constraint.Table = ConfigFile.Connection.UnknownShowTableName
            Constraint.Restriction.UserEdit = True
            Constraint.Restriction.Auto = False
            ConstraintsX.Add(Constraint)

            Constraint.Name = "Notes"
            Constraint.Type = DataValidation.FormControlType.TextBox
            Constraint.Table = ConfigFile.Connection.UnknownShowTableName
            Constraint.Restriction.UserEdit = True
            Constraint.Restriction.Min = 0
            Constraint.Restriction.Auto = False
            ConstraintsX.Add(Constraint)

            '--- dependent tables 

            '--- MediaOrigin

            Constraint = New DataValidation.ConstraintX
            Constraint.Name = "Origin"
            Constraint.Type = DataValidation.FormControlType.ListBox
            Constraint.Table = ConfigFile.Connection.MediaOriginTableName
            Constraint.KeyName = "OriginID"
            ' List box values are not typed; HandleListBoxButtonClick copies the selection into
            ' the text box.
            Constraint.Restriction.UserEdit = False
            Constraint.Restriction.Auto = False
            ConstraintsX.Add(Constraint)

            '--- MediaFormat

            Constraint = New DataValidation.ConstraintX
            Constraint.Name = "Format"
            Constraint.Type = DataValidation.FormControlType.ListBox
            Constraint.Table = ConfigFile.Connection.MediaFormatTableName
            Constraint.KeyName = "FormatID"
            Constraint.Restriction.UserEdit = False
            Constraint.Restriction.Auto = False
            ConstraintsX.Add(Constraint)

        Catch ex As IndexOutOfRangeException
            MessageControl.ErrMsgX(ex, "", True)
        Catch ex As OverflowException
            MessageControl.ErrMsgX(ex, "", True)
        Catch ex As Exception
            MessageControl.ErrMsgX(ex, "", True)
        End Try
    End Sub


    ''' <summary>
    ''' Names the form (PrimaryBuild and ChildformX test the name) and sizes it for the grid, the
    ''' buttons right of it, the navigator under it and the legend.
    ''' </summary>
    Public Overrides Sub AdjustForm()
        Me.Name = "frmUnknownShow"
        Me.Text = "Unknown Show"
        Me.Size = New Size(780, 640)
    End Sub

    ''' <summary>
    ''' Moves and sizes the labels, text boxes and list boxes relative to where they start.
    ''' </summary>
    Public Overrides Sub AdjustControls()

        Dim TextBoxX As Integer
        Dim ListBoxY As Integer
        Dim shift As Integer = 15

        Try

            With Me

                '----------------
                '--- Labels
                '----------------

                '--- lblUnknownShowID
                With .Controls("lblUnknownShowID")
                    .Width += 20
                    ' Width grows by 20 while X moves by shift - 20, so the right edge ends 15
                    ' further right, e.g. X 100, width 80 becomes X 95, width 100, right edge 195
                    ' instead of 180, in line with the other labels moved by shift.
                    .Location = New Point(.Location.X + shift - 20, .Location.Y)

                End With

                '--- lblShowTitle
                With .Controls("lblShowTitle")
                    .Location = New Point(.Location.X + shift, .Location.Y)
                End With

                '--- lblNotes
                With .Controls("lblNotes")
                    .Location = New Point(.Location.X + shift, .Location.Y)
                End With

                '--- lblOrigin 
                With .Controls("lblOrigin")
                    .Location = New Point(.Location.X + shift, .Location.Y + 44)
                End With

                '--- lblFormat
                With .Controls("lblFormat")
                    .Location = New Point(.Location.X + shift, .Location.Y + 44)
                End With

                '----------------
                '--- Text Boxes
                '----------------

                '--- txtUnknownShowID
                With .Controls("txtUnknownShowID")
                    ' This X is reused as the left edge of every text box so they line up in one
                    ' column.
                    TextBoxX = .Location.X + 15
                    .Width -= 30 ' Make width smaller as average digit is longer
                    .Location = New Point(TextBoxX, .Location.Y)
                    CType(Me.Controls("txtUnknownShowID"), TextBox).TextAlign = HorizontalAlignment.Center
                End With

                '--- txtShowTitle
                With .Controls("txtShowTitle")
                    .Width = 240
                    .Location = New Point(TextBoxX, .Location.Y)
                End With

                With .Controls("txtShowTitle")
                    .Location = New Point(TextBoxX, .Location.Y)
                    CType(Me.Controls("txtShowTitle"), TextBox).TextAlign = HorizontalAlignment.Left
                End With

                '--- txtNotes
                With CType(.Controls("txtNotes"), TextBox)
                    .Multiline = True
                    .AcceptsReturn = True
                    .Width += 166
                    .Height = 60
                    .ScrollBars = ScrollBars.Vertical
                    .Location = New Point(TextBoxX, .Location.Y)
                End With

                '--- txtFormat
                .Controls("txtFormat").Location = New Point(TextBoxX, .Controls("txtFormat").Location.Y + 41)
                .Controls("txtFormat").Width += 20

                '--- txtOrigin
                .Controls("txtOrigin").Location = New Point(TextBoxX, .Controls("txtOrigin").Location.Y + 41)
                .Controls("txtOrigin").Width += 80


                '----------------
                '--- List Boxes
                '----------------

                TextBoxX = .Controls("lstOrigin").Location.X - 110
                ' TextBoxX is reused as the list box left edge; both lists get the same location
                ' and btnList keeps only one of them visible.
                ListBoxY = .Controls("lstOrigin").Location.Y - 90

                '--- lstOrigin
                .Controls("lstOrigin").Location = New Point(TextBoxX + 13, ListBoxY)
                .Controls("lstOrigin").Width += 70
                .Controls("lstOrigin").Height += 10

                '--- lstFormat
                .Controls("lstFormat").Location = New Point(TextBoxX + 13, ListBoxY)
                .Controls("lstFormat").Width += 10
                .Controls("lstFormat").Height -= 20

            End With

        Catch ex As IndexOutOfRangeException
            MessageControl.ErrMsgX(ex, "", True)
        Catch ex As OverflowException
            MessageControl.ErrMsgX(ex, "", True)
        Catch ex As Exception
            MessageControl.ErrMsgX(ex, "", True)
        End Try
    End Sub

    Public Overrides Sub AdjustPrimaryDataGrid()

        Dim col As DataGridViewColumn

        Try

            '--- control column width and sorting

            With Me.gridPrimary
                '--- Necessary due to windows bug where it fails the Enable

                Me.Controls.Remove(Me.gridPrimary)
                .Width -= 1
                Me.Controls.Add(Me.gridPrimary)
                .Location = New Point(.Location.X, .Location.Y + 30)

                ' Widths scale with the form, e.g. a ratio of 1.25 gives 60 * 1.25 = 75 px.
                .Columns("UnknownShowID").Width = CInt(60 * Main.FormResizeRatioX)
                .Columns("UnknownShowID").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Columns("UnknownShowID").HeaderText = "Show ID"
                .Columns("ShowTitle").Width = CInt(349 * Main.FormResizeRatioX)
                .Columns("Notes").Width = CInt(200 * Main.FormResizeRatioX)
                ' OriginID and FormatID are the list box constraint keys and stay in the data
                ' while hidden.
                .Columns("OriginID").Visible = False
                .Columns("FormatID").Visible = False

            End With

            '--- disable sorting

            For Each col In Me.gridPrimary.Columns
                ' gridClick hands CurrentRow.Index to NavX.CurrentIndex, and sorting would let the
                ' row order differ from the bound data order.
                col.SortMode = DataGridViewColumnSortMode.NotSortable
            Next

        Catch ex As IndexOutOfRangeException
            MessageControl.ErrMsgX(ex, "", True)
        Catch ex As OverflowException
            MessageControl.ErrMsgX(ex, "", True)
        Catch ex As Exception
            MessageControl.ErrMsgX(ex, "", True)
        End Try
    End Sub

    Public Overrides Sub AdjustSecondaryDataGrid()

    End Sub


    ''' <summary>
    ''' Adds the List toggle button, binds the list boxes, then fills the controls.
    ''' </summary>
    Public Overrides Sub SecondaryBuild()

        '--- build a Origin/Format toggle button so space on the Main form taken up by the ListBoxes is greatly reduced

        '--- button: List
        FormControl.BuildButtons(Me, SecondaryButtonNames)
        '--- Position button
        Me.Controls("btnList").Location = New Point(466, 5)
        Me.Controls("btnList").Enabled = True
        AddHandler Me.Controls("btnList").Click, AddressOf btnListHandler
        tooltipButtonList.IsBalloon = True
        tooltipButtonList.ToolTipIcon = ToolTipIcon.Info
        tooltipButtonList.AutomaticDelay = 700

        tooltipButtonList.SetToolTip(Me.Controls("btnList"), _
            "Toggle between Origin and Format. Button label indicates current selection.")

        ' BindListBoxes sets btnList's text, so it must run after BuildButtons has created
        ' btnList.
        BindListBoxes()

        PopulateControls()

    End Sub


    ''' <summary>
    ''' Adds the search columns, places the parent buttons beside the grid and hooks the two lists'
    ''' Click.
    ''' </summary>
    Public Overrides Sub AdditionalControlAdjustments()

        '--- allow search on UnknownShowID, ShowTitle and Notes

        SearchColumnsX.AddRange(New List(Of String)(SearchColumns))

        '--- move parent buttons beside the grid

        With gridPrimary
            ' Buttons are placed from the grid's final location and size, 10 px right of it and
            ' 235 px above its bottom edge, so any later move or resize of the grid leaves them
            ' where they were.
            ControlButtons.MoveParentButtons(Me, New System.Drawing.Point(.Location.X + .Size.Width + 10, .Location.Y + .Size.Height - 235))
        End With

        '--- Origin and Format list box clicks

        AddHandler Me.Controls("lstOrigin").Click, AddressOf HandleListBoxButtonClick
        AddHandler Me.Controls("lstFormat").Click, AddressOf HandleListBoxButtonClick

    End Sub

    Public Sub btnListHandler(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Only the exact labels "Origin" and "Format" are handled; any other text leaves both
            ' lists as they are. The label names the list that becomes visible.
            Select Case Me.Controls("btnList").Text

                Case Is = "Origin"
                    Me.Controls("btnList").Text = "Format"
                    Me.Controls("lstFormat").Visible = True
                    Me.Controls("lstOrigin").Visible = False

                Case Is = "Format"
                    Me.Controls("btnList").Text = "Origin"
                    Me.Controls("lstOrigin").Visible = True
                    Me.Controls("lstFormat").Visible = False

            End Select

        Catch ex As Exception

            MessageControl.ErrMsgX(ex, "", True)
        End Try
    End Sub

    Public Overrides Sub BindListBoxes()
        Try

            bindMediaOrigin = New BindingSource
            bindMediaOrigin.DataSource = Main.SNLDataSet
            ' These literal member names must match the configured MediaOrigin and MediaFormat
            ' table names loaded in GetTablesAndBuildRelationships.
            bindMediaOrigin.DataMember = "MediaOrigin"

            With CType(Me.Controls("lstOrigin"), ListBox)
                .DataSource = bindMediaOrigin
                .DisplayMember = "Origin"
                ' ValueMember is the Origin text, not OriginID, so SelectedValue puts the origin
                ' name into txtOrigin.
                .ValueMember = "Origin"
            End With

            ' Start with lstOrigin showing and the label set to match, so the first btnList click
            ' switches to Format.
            Me.Controls("lstOrigin").Visible = True
            Me.Controls("btnList").Text = "Origin"

            bindMediaFormat = New BindingSource
            bindMediaFormat.DataSource = Main.SNLDataSet
            bindMediaFormat.DataMember = "MediaFormat"

            With CType(Me.Controls("lstFormat"), ListBox)
                .DataSource = bindMediaFormat
                .DisplayMember = "Format"
                .ValueMember = "Format"
            End With
            Me.Controls("lstFormat").Visible = False

        Catch ex As Exception
            MessageControl.ErrMsgX(ex, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the Click of lstOrigin or lstFormat and fills the visible one's field; nothing is
    ''' copied while edits are not allowed.
    ''' </summary>
    Public Sub HandleListBoxButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            '--- control putting data into txtOrigin or txtFormat

            If ControlButtons.ButtonStateX <> ButtonControl.ButtonCollectionState.EditsNotAllowed Then

                ' If nothing is selected, SelectedValue is Nothing and ToString throws, which the
                ' Catch below reports.
                If Me.Controls("lstOrigin").Visible Then
                    '--- get Origin code
                    Me.Controls("txtOrigin").Text = CType(Me.Controls("lstOrigin"), ListBox).SelectedValue.ToString
                ElseIf Me.Controls("lstFormat").Visible Then
                    Me.Controls("txtFormat").Text = CType(Me.Controls("lstFormat"), ListBox).SelectedValue.ToString
                Else
                    '--- raise exception as neither ListBox is visible
                    Throw New Exception("At least one ListBox should be visible!")
                End If

                '--- invoke the Edit handler if ButtonState is not Add
                If Not (ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.Add) And Not (ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.AddWithUnCommittedChanges) Then
                    ' HandleEdit is skipped in both Add states so a record being added is not
                    ' switched into edit mode.
                    ControlInputs.HandleEdit(sender)
                End If

            End If

        Catch ex As Exception
            MessageControl.ErrMsgX(ex, "", True)
        End Try

    End Sub

    ''' <summary>
    ''' Add states copy the clicked row into the edit boxes; other states only move NavX to that
    ''' row.
    ''' </summary>
    Public Overrides Sub gridClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)


        ' We are only overriding the gridClick event because we only want this to work in the Main form
        ' Unlike other modules, where the data scrolls as the NavControl buttons are clicked through the data, 
        ' In this form the Search/Edit panels hide the data, except for the small section that fits within 
        ' the datagrid area.  So, in this form, we must populate the search/edit controls based on TEXT entry
        ' and call upon the grid (clicking on it, generally) to scroll through the data and set the txt values.
        ' When this happens, we should NOT fill in the search text boxes with the values from the grid.

        If ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.Add _
        Or ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.AddWithUnCommittedChanges Then
            ' In Add or AddWithUnCommittedChanges mode, we should be editing the search/edit panels
            ' based on what we are viewing in the grid
            With Me.Controls
                ' A DBNull cell's ToString gives an empty string, so an empty Notes value clears
                ' the box.
                .Item("txtUnknownShowID").Text = Me.gridPrimary.CurrentRow.Cells("UnknownShowID").Value.ToString
                .Item("txtShowTitle").Text = Me.gridPrimary.CurrentRow.Cells("ShowTitle").Value.ToString
                .Item("txtNotes").Text = Me.gridPrimary.CurrentRow.Cells("Notes").Value.ToString
            End With
        Else
            ' In all other modes, we will reverse things, scrolling the data through the search/edit
            ' based on what value is typed in the search/edit text boxes
            NavX.CurrentIndex = Me.gridPrimary.CurrentRow.Index

        End If
    End Sub

#End Region ' Control Building...

End Class

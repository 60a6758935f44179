Imports NameSpaceX.MessageControl
Imports NameSpaceX
Imports DatabaseAppX.FormResize
Imports DatabaseAppX.FormControl
Imports DatabaseAppX.AppThreads
Imports DatabaseAppX.DataValidation

Partial Public MustInherit Class ParentFormX
    Inherits System.Windows.Forms.Form


    ' Define any new procedures in child form. 
    Public MustOverride Sub GetTablesAndBuildRelationships()
    Public MustOverride Sub SecondaryBuild()
    Public MustOverride Sub AdjustForm()
    Public MustOverride Sub AdjustControls()
    Public MustOverride Sub AdditionalControlAdjustments()
    Public MustOverride Sub gridClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs)
    Public MustOverride Sub AdjustPrimaryDataGrid()
    Public MustOverride Sub AdjustSecondaryDataGrid()
    Public MustOverride Sub BindListBoxes()
    Public MustOverride Sub BuildRestrictions()

    Public WithEvents gridPrimary As DataGridView
    Public WithEvents gridSecondary As DataGridView
    Public ControlInputs As InputControl = New InputControl
    Public ParentButtonNames As String() = ConfigFile.Application.ParentButtonNames

    Public ControlButtons As ButtonControl = New ButtonControl
    Public ConstraintsX As List(Of ConstraintX)
    Public SearchColumnsX As List(Of String) = New List(Of String)
    Public TableStateX As TableState

    Public TableRequestList As Dictionary(Of String, String) = New Dictionary(Of String, String)
    Public AutoIncrementList As List(Of String) = New List(Of String)

    Public bindPrimary As BindingSource = New BindingSource
    Public bindSecondary As BindingSource = New BindingSource

    Public SearchTable As SearchBoxX

    Public PrimaryTableName As String
    Public NewPrimaryTableName As String
    Public PrimaryTablePrimaryKeyName As String

    Public PrimaryTableSQLSelect As String
    Public NewPrimaryTableSQLSelect As String

    Public SecondaryTableName As String
    Public SecondaryTablePrimaryKeyName As String
    Public SecondaryTableSQLSelect As String

    Public WithEvents NavX As NavControlX

    Public tooltipButtonPreview As New ToolTip
    Public tooltipButtonList As New ToolTip
    Public tooltipButtonGrid As New ToolTip
    Public tooltipInputTextBox As New ToolTip
    Public ErrorProviderX As New ErrorProvider
    Public WithEvents datepickerX As New DateTimePicker
    Public WithEvents TimerX As New Timer

    Public Sub New()
        MyBase.New()
        ' Add any initialization after the MyBase.New() call.
        Try
            ' This protects the form from being made larger than the opening size by distorted sizing frame
            ' The form can be made smaller, but not larger
            Me.MaximizeBox = False
            ' Make sure icon configured correctly. Check 4 illegal icon format less likely, still can occur.
            If ConfigFile.Application.ValidIcon(ConfigFile.Application.AppIcon) Then
                Me.Icon = New System.Drawing.Icon(ConfigFile.Application.AppIcon)
            Else
                ' An icon that fails validation leaves the form with no custom icon instead of
                ' throwing.
                Me.Icon = Nothing
            End If
            Me.BackColor = Color.Black
        Catch ex As NotSupportedException
            ErrMsgX(ex, "", True)
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub

    Public Sub BuildForm()
        Try
            ' The order matters here. Primary controls must exist before the secondary build and
            ' the final adjustments.
            PrimaryBuild()
            SecondaryBuild()
            AdditionalControlAdjustments()

            ' TableState is built only after both build stages, so it sees the finished controls.
            TableStateX = New TableState(Me, PrimaryTableName)

            Me.StartPosition = FormStartPosition.CenterScreen
            ' Resizing happens before Show, so the window first appears at its scaled size.
            ResizeForm(Me, Main.FormResizeRatioX, Main.FormResizeRatioY)
            Me.Refresh()
            Me.Show()
            ' Load background images if they are configured and directories exist
            If ConfigFile.Application.BackImage <> ConfigFile.Application.BackgroundPath + My.Settings.BlankImage Then
                ' The timer starts only when a non-blank background is configured.
                TimerX.Interval = My.Settings.BackgroundLoadDelay
                TimerX.Start()
            End If
        Catch ex As OverflowException
            ErrMsgX(ex, "", True)
        Catch ex As Exception
            ErrMsgX(ex, vbCrLf + "Unable to retrieve database table at this time." +
            vbCrLf + "It may be locked by another user or process." +
            vbCrLf + "Try again when table is unlocked" + vbCrLf, True)
        End Try
    End Sub

    Public Sub StartWorker()
        Try
            If workerX.IsBusy Then
                While (workerX.IsBusy)
                    System.Windows.Forms.Application.DoEvents()
                End While
            End If
            ' The worker reads this list by position, so the dataset, table name, SQL commands,
            ' request list and auto-increment list must stay in this order.
            Dim argumentList As ArrayList = New ArrayList
            argumentList.Add(Main.SNLDataSet)
            argumentList.Add(PrimaryTableName)
            argumentList.Add(Main.TableNameSQLCommands)
            argumentList.Add(TableRequestList)
            argumentList.Add(AutoIncrementList)

            workerX.WorkerReportsProgress = True
            workerX.WorkerSupportsCancellation = True

            Startup.progbarX.Value = 0
            Startup.progbarX.Visible = True
            ' The progress bar must count every table request plus seven further steps. For
            ' example, 3 requests give a maximum of 10.
            Startup.progbarX.Maximum = TableRequestList.Count + 7
            ' RunWorkerAsync must be last in order to work properly
            RemoveHandler workerX.DoWork, AddressOf DoWorkUpdateDatabase
            ' RemoveHandler on a handler that is not attached does nothing, so clearing all four
            ' DoWork handlers first leaves only DoWorkGetTables attached however often this runs.
            ' Without it, repeated calls would stack handlers and run the table load more than
            ' once.
            RemoveHandler workerX.DoWork, AddressOf DoWorkReportCompleteSchema
            RemoveHandler workerX.DoWork, AddressOf DoWorkReorderKeys
            RemoveHandler workerX.DoWork, AddressOf DoWorkGetTables
            AddHandler workerX.DoWork, AddressOf DoWorkGetTables
            HoldBindings(True)
            workerX.RunWorkerAsync(argumentList)

            ' Wait for database table schema to load
            While (workerX.IsBusy)
                System.Windows.Forms.Application.DoEvents()
            End While
            ' Note The constraints file should exist or error is thrown
            If Main.ReportAdditionalInformation Then
                ' This runs only when ReportAdditionalInformation is set. A FileNotFoundException
                ' is reported with the constraints file name.
                Shell("Notepad.exe F:\" + ConfigFile.Application.DbConstraintsFileName, AppWinStyle.NormalFocus)
            End If
        Catch ex As System.IO.FileNotFoundException
            ErrMsgX(ex, ConfigFile.Application.DbConstraintsFileName, True)
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub

    Public Sub PrimaryBuild()
        Try
            GetTablesAndBuildRelationships()

            BuildRestrictions()

            AdjustForm()

            BuildLegend(Me)

            BuildFormControlBoxes(Me, ConstraintsX)

            AdjustControls()
            ' Set input control locks. Must do here to over ride PopulateControls, o/w zero input values never lock.
            ControlInputs.SetControlLocks(Me, True, ConstraintsX)

            ' Build primary datagrid
            BuildDataGridView(Main.SNLDataSet, bindPrimary, "gridPrimary", PrimaryTableName)

            ' Build control buttons ( Add, Save, Cancel, Delete, Re-add) 
            BuildButtons(Me, ParentButtonNames)

            ' Add handlers for control buttons
            ControlButtons.AddButtonHandlers(Me)

            ' Set control button states false except allowed adds, cancel
            ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.EditsNotAllowed
            ControlButtons.SetButtonStatuses(Me)
            ' Reset control 
            SearchColumnsX = New List(Of String)

            ' Build navigator control
            NavX = New NavControlX
            NavX.AssignNavX(Main.SNLDataSet.Tables(PrimaryTableName), NavControlX.CommandButtonsX.Move, NavControlX.CommandButtonsX.All, True)
            AddHandler NavX.TotalRecordsChange, AddressOf UpdateRecordTotals
            AddHandler NavX.TextBoxChange, AddressOf NavXTextBoxChange
            ' NavX is centred 70 pixels left of the middle and placed 50 pixels above the bottom
            ' edge. For example, a 800x600 form with a 300x30 navigator gives (215, 520).
            NavX.Location = New System.Drawing.Point(CInt((Me.Width - NavX.Width - 70) / 2), CInt(Me.Height - NavX.Height - 50))
            Me.Controls.Add(NavX)

            ' The guest entry date is read-only so its tooltip should be added from here, not the configuration file.
            If Me.Name = "frmGuest" Or Me.Name = "frmSketch" Then
                tooltipInputTextBox.SetToolTip(Me.Controls("mskShowDate"), "When clicked, drop down appears to allow input of correct date from calendar." + vbCrLf +
                                                  "User is not allowed to select a date more than 6 months into the future for" + vbCrLf +
                                                  "new records. Calendar disappears when date is selected.")
                tooltipInputTextBox.IsBalloon = True
                tooltipInputTextBox.ToolTipIcon = ToolTipIcon.Info
                tooltipInputTextBox.AutomaticDelay = 700
                tooltipInputTextBox.AutoPopDelay = 18000
            End If
        Catch ex As OverflowException
            ErrMsgX(ex, "", True)
        Catch ex As Exception
            ErrMsgX(ex, vbCrLf + "Unable to retrieve database table at this time." +
            vbCrLf + "It may be locked by another user or process." +
            vbCrLf + "Try again when table is unlocked" + vbCrLf, True)
        End Try
    End Sub

    Public Sub BuildDataGridView(ByVal DataSetX As DataSet, ByRef bindX As BindingSource, ByVal GridNameX As String, ByVal TableNameX As String)
        Try
            ' The BindingSource is matched by reference. Any source other than bindPrimary or
            ' bindSecondary builds no grid.
            If bindX Is bindPrimary Then
                gridPrimary = BuildAndBindDataGridView(Me, DataSetX, TableNameX, bindX, GridNameX)

                ' Adjust primary datagrid width column widths and draw contents
                AdjustPrimaryDataGrid()

                ' Add handler after autosize forces the grid to draw (required to draw first entry)
                AddHandler gridPrimary.CellClick, AddressOf gridClick

            ElseIf bindX Is bindSecondary Then
                gridSecondary = BuildAndBindDataGridView(Me, DataSetX, TableNameX, bindX, GridNameX)

                ' Adjust secondary datagrid width column widths and draw contents
                AdjustSecondaryDataGrid()

                ' Add handler after force autosize forces the grid to draw (required to draw first entry)
                AddHandler gridSecondary.CellClick, AddressOf gridClick
            End If
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub

    Public Sub btnChangeSortHandler(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' This code supports alpha sort of search text when invoked from SearchBoxChange routine
            ' Determine if search control box or NavX triggered the text box change
            If TypeOf CType(sender, Button).Parent Is ChildformX Then
                Dim formX As ChildformX = CType(CType(sender, Control).Parent, ChildformX)
                ' save pointer to current list value pair
                With formX
                    Dim KeyValues(1) As Object
                    ' hard coding of columns allows primary table currentindex to be found
                    ' The first value is the key the second the find value
                    If CType(sender, Button).Name = "btnSave" Then
                        ' The DataView and bindPrimary are given the same sort so that a view
                        ' index and a binding position refer to the same row.
                        Main.SNLDataSet.Tables(.PrimaryTableName).DefaultView.Sort = .AlternateDefaultViewSortOrder
                        .bindPrimary.Sort = .AlternateDefaultViewSortOrder
                        ' Under the alternate order, the secondary and primary key pair is read
                        ' from NavX.LastIndex. The view then returns to the default order and
                        ' finds that pair, so the default sort must be exactly those two columns
                        ' in that order.
                        KeyValues(0) = Main.SNLDataSet.Tables(.PrimaryTableName).DefaultView(.NavX.LastIndex)(.SecondaryTablePrimaryKeyName)
                        KeyValues(1) = Main.SNLDataSet.Tables(.PrimaryTableName).DefaultView(.NavX.LastIndex)(.PrimaryTablePrimaryKeyName)
                        Main.SNLDataSet.Tables(.PrimaryTableName).DefaultView.Sort = .DefaultViewSortOrder
                        .bindPrimary.Sort = .DefaultViewSortOrder
                        .NavX.CurrentIndex = Main.SNLDataSet.Tables(.PrimaryTableName).DefaultView.Find(KeyValues)
                    ElseIf Main.SNLDataSet.Tables(.PrimaryTableName).DefaultView.Sort = .DefaultViewSortOrder Then
                        ' Find with a single key only works while the alternate sort has exactly
                        ' one column. It returns -1 when no row matches, and that value goes on to
                        ' NavX.CurrentIndex and bindPrimary.Position.
                        Dim Key As Object = Main.SNLDataSet.Tables(.PrimaryTableName).DefaultView(.NavX.CurrentIndex)(.PrimaryTablePrimaryKeyName)
                        Main.SNLDataSet.Tables(.PrimaryTableName).DefaultView.Sort = .AlternateDefaultViewSortOrder
                        .bindPrimary.Sort = .AlternateDefaultViewSortOrder
                        .NavX.CurrentIndex = Main.SNLDataSet.Tables(.PrimaryTableName).DefaultView.Find(Key)
                    ElseIf Main.SNLDataSet.Tables(.PrimaryTableName).DefaultView.Sort = .AlternateDefaultViewSortOrder Then
                        KeyValues(0) = Main.SNLDataSet.Tables(.PrimaryTableName).DefaultView(NavX.CurrentIndex)(.SecondaryTablePrimaryKeyName)
                        KeyValues(1) = Main.SNLDataSet.Tables(.PrimaryTableName).DefaultView(.NavX.CurrentIndex)(.PrimaryTablePrimaryKeyName)
                        Main.SNLDataSet.Tables(.PrimaryTableName).DefaultView.Sort = .DefaultViewSortOrder
                        .bindPrimary.Sort = .DefaultViewSortOrder
                        .NavX.CurrentIndex = Main.SNLDataSet.Tables(.PrimaryTableName).DefaultView.Find(KeyValues)
                    Else
                        ' If the view is in neither known sort order, this throws and ErrMsgX
                        ' reports it, so the position is left unchanged.
                        Throw New Exception("btnChangeHandler")
                    End If
                    ' Update formX with changes
                    .bindPrimary.Position = .NavX.CurrentIndex
                    .AlterModificationList(formX)
                End With
            End If
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub

    Public Overridable Sub NavXTextBoxChange()
        ' This procedure responds to modification of the Navigation control's
        ' internal text box. Refreshes current item, moves binding source index
        ' to that record, and populates the display text boxes with the current record's value.
        Try
            ' Key and check rules are applied only while edits are allowed.
            If ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.EditsAllowed Then
                ' Test any other entries within this form that limit the access
                ControlInputs.KeyHandlers(Me, ConstraintsX, "Add")
                ControlInputs.CheckHandlers(Me, ConstraintsX, "Add")
            End If
            bindPrimary.ResetCurrentItem()
            bindPrimary.Position = NavX.CurrentIndex
        Catch ex As OverflowException
            ErrMsgX(ex, "", True)
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        Finally
            ' The controls are repopulated in Finally, so they are refreshed even when moving the
            ' position fails. An Add in progress keeps its entry, as in ChildformX.
            If Not (ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.Add Or ControlButtons.ButtonStateX = ButtonControl.ButtonCollectionState.AddWithUnCommittedChanges) Then PopulateControls()
        End Try
    End Sub

    ''' <summary>
    ''' Shows the record at NavX.CurrentIndex of the primary table's DefaultView in the input controls.
    ''' </summary>
    Public Sub PopulateControls()
        Try
            If NavX Is Nothing OrElse NavX.TotalRecords = 0 Then Exit Sub
            Dim RowX As DataRowView = Main.SNLDataSet.Tables(PrimaryTableName).DefaultView(NavX.CurrentIndex)
            For Each ItemX As ConstraintX In ConstraintsX
                If ItemX.Type = FormControlType.PictureBox Then
                    ControlInputs.HandlePreviewImage(Me, Me.Controls("txt" & ItemX.Name & "Path").Text, "pic" & ItemX.Name)
                    Continue For
                End If
                Dim ValueX As Object
                If ItemX.KeyName Is Nothing Then
                    ValueX = RowX(ItemX.Name)
                Else
                    ' A key field shows the value its own table holds for the row's key.
                    ValueX = Data.LocateTableValue(Main.SNLDataSet.Tables(ItemX.Table), _
                                If(IsDBNull(RowX(ItemX.KeyName)), Nothing, RowX(ItemX.KeyName).ToString), ItemX.Name)
                End If
                If ItemX.Type = FormControlType.CheckBox Then
                    CType(Me.Controls("chk" & ItemX.Name), CheckBox).Checked = (Not IsDBNull(ValueX)) AndAlso CBool(ValueX)
                ElseIf ItemX.Type = FormControlType.MaskBox Then
                    If IsDBNull(ValueX) OrElse ValueX.ToString = String.Empty Then
                        Me.Controls("msk" & ItemX.Name).Text = String.Empty
                    Else
                        CType(Me.Controls("msk" & ItemX.Name), MaskedTextBox).Mask = SetTextBoxMask(CDate(ValueX))
                        Me.Controls("msk" & ItemX.Name).Text = CDate(ValueX).ToString("d")
                    End If
                Else
                    ' Tag keeps the shown text, so EditDetected sees only real edits.
                    Me.Controls("txt" & ItemX.Name).Text = ValueX.ToString
                    Me.Controls("txt" & ItemX.Name).Tag = Me.Controls("txt" & ItemX.Name).Text
                End If
            Next
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub

    ' A table form that its user closes is hidden, so Show Table can bring it back.
    Public Sub FormClosingX(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub

    Public Sub UpdateRecordTotals()
        Try
            If Not NavX Is Nothing Then
                ' CUInt throws OverflowException for a negative total. TableStateX is only
                ' assigned in BuildForm after PrimaryBuild returns.
                TableStateX.TotalRecords = CUInt(NavX.TotalRecords)
            Else
                Throw New Exception("Navigation control is missing")
            End If
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub

    Public Sub ClearErrorProviderIcons(ByVal formX As ParentFormX, ByVal FormControlX As List(Of ConstraintX))
        Try
            For Each itemX As ConstraintX In FormControlX
                If itemX.Type = FormControlType.MaskBox Then
                    ' Controls are found by a type prefix plus the constraint name. Types other
                    ' than these three are skipped.
                    formX.ErrorProviderX.SetError(formX.Controls("msk" + itemX.Name), "")
                ElseIf itemX.Type = FormControlType.TextBox Then
                    formX.ErrorProviderX.SetError(formX.Controls("txt" + itemX.Name), "")
                ElseIf itemX.Type = FormControlType.ListBox Then
                    formX.ErrorProviderX.SetError(formX.Controls("lst" + itemX.Name), "")
                End If
                ' Clear removes every error on the provider, not just the one for this control.
                formX.ErrorProviderX.Clear()
            Next
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub

    Public Sub TimerHandler(sender As Object, e As EventArgs) Handles TimerX.Tick
        Try
            Me.BackgroundImageLayout = ImageLayout.Stretch
            If ConfigFile.Application.BackImage <> ConfigFile.Application.BackgroundPath + My.Settings.BlankImage Then
                ' Image.FromFile keeps the file open for as long as the image is in use.
                Me.BackgroundImage = Image.FromFile(ConfigFile.Application.BackImage)
            End If
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        Finally
            ' Stopping the timer in Finally makes it fire once, even when the image fails to load.
            TimerX.Stop()
        End Try
    End Sub

    Public Sub FindSearchBox(ByVal sender As Object, e As System.EventArgs) Handles Me.Resize
        ' This is an odd place to put a form resize, but this cleans up any search box left over from a
        ' previous form when exiting the form during a NavX change.
        If SearchTable Is Nothing OrElse SearchTable.IsDisposed Then
            Return
        End If
        ' This tag is a one-shot marker. Whichever of Activated or Deactivate fires next resets it
        ' and skips its own work, so the resize does not undo the TopMost state set here.
        SearchTable.Tag = "Supress Form Event Deactivated"
        ' A maximized window matches neither branch, so the box's visibility is left as it was.
        If Me.WindowState = FormWindowState.Normal Then
            SearchTable.Visible = True
            SearchTable.TopMost = True
            ' The box sits about 59% of the way across the form and 15 pixels below its top. For
            ' example, X=100 and width 850 give 100 + 500 - 40 = 560.
            SearchTable.Location = New Drawing.Point(CInt(Me.Location.X + (Me.Size.Width / 1.7) - 40), Me.Location.Y + 15)

        ElseIf Me.WindowState = FormWindowState.Minimized Then
            SearchTable.Visible = False
            SearchTable.TopMost = False
        End If
        SearchTable.Refresh()
    End Sub

    Public Sub FormActivated(sender As Object, e As System.EventArgs) Handles Me.Activated
        If SearchTable Is Nothing OrElse SearchTable.IsDisposed Then
            Return
        End If
        If SearchTable.Tag = "Supress Form Event Deactivated" Then
            SearchTable.Tag = "Allow Event Deactivated"
            Return
        End If
        If SearchTable.TopMost = False Then
            SearchTable.TopMost = True
            SearchTable.Visible = True
            SearchTable.Refresh()
        End If
    End Sub

    Public Sub FormDeactivated(sender As Object, e As System.EventArgs) Handles Me.Deactivate
        If SearchTable Is Nothing OrElse SearchTable.IsDisposed Then
            Return
        End If
        If SearchTable.Tag = "Supress Form Event Deactivated" Then
            SearchTable.Tag = "Allow Event Deactivated"
            Return
        End If
        SearchTable.TopMost = False
        SearchTable.Refresh()
    End Sub
End Class

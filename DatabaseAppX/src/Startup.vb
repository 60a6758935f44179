' Builds and runs the start window that picks the database file, lets the user move between its
' tables and open a form for each, and offers backup, restore, report viewing, image, icon, color
' and key-reorder actions. Startup_Load lays out every control in code, then HandleDatabase
' attaches the navigation control once DatabaseMissing is False. Long database work runs on the
' shared AppThreads.workerX. Before each run the code removes all four known DoWork handlers and
' adds only the one it needs, then waits on IsBusy while pumping messages. The table forms live in
' Main's fields and are disposed and set to Nothing whenever the database file changes.
Imports NameSpaceX.MessageControl
Imports System.IO
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports System.Text
Imports System.Xml
Imports System.Threading
Imports NameSpaceX
Imports System.Security.Cryptography

Partial Public Class Startup
    Inherits System.Windows.Forms.Form
#Region "-------------------------------Declarations-------------------------------------------"
    ''' <summary>
    ''' Navigation control over Main.TableList; HandleDatabase adds it to the form, and its
    ''' TextBoxChange event keeps lblTableNameX showing the selected table.
    ''' </summary>
    Public WithEvents DataSetNavControl As New NavControlX
    Public Event FoundDatabase()
    Public Event SystemColorChanged()
    ''' <summary>
    ''' FormControl.BuildButtons turns these names into buttons that are then looked up with a "btn"
    ''' prefix, such as btnShowTable and btnClose.
    ''' </summary>
    Public StartUpButtonNames() As String = {"ShowTable", "Close"}
    ''' <summary>
    ''' Starts True, so HandleDatabase does nothing until a successful schema read, or other code,
    ''' sets DatabaseMissing to False.
    ''' </summary>
    Private mDatabaseMissing As Boolean = True
    Public menustripX As New MenuStrip
    Public PasswordPanelX As New System.Windows.Forms.Panel
    Public statusstripX As New StatusStrip
    Public statlblX As New ToolStripStatusLabel
    Public progbarX As New ToolStripProgressBar
    ''' <summary>
    ''' Colors offered by the color picker group box; a color's position in this list picks the
    ''' record-state color band in btnApplyClick.
    ''' </summary>
    Public TextColorOptions As New List(Of Color)
    Public pictureX As New PictureBox
    ''' <summary>
    ''' Maps a table name to its SQL select; ReorderKeys fills it and StartWorker passes this same
    ''' instance to the worker.
    ''' </summary>
    Public TableRequestList As New Dictionary(Of String, String)
    ''' <summary>
    ''' Table names passed to the worker in the same way as TableRequestList; ReorderKeys clears
    ''' both once the load ends.
    ''' </summary>
    Public AutoIncrementList As New List(Of String)
    ''' <summary>
    ''' Count of failed password entries; at 3 the password panel stays closed until the application
    ''' restarts, because nothing resets it except a correct password.
    ''' </summary>
    Public PasswordAttempts As Byte
    ''' <summary>
    ''' One-shot timer that delays loading the startup background image; TimerHandler stops it after
    ''' its first tick.
    ''' </summary>
    Public WithEvents timerX As New System.Windows.Forms.Timer
#End Region
#Region "-------------------------------Properties----------------------------------------------"
    ''' <summary>
    ''' Read and written by the database change and restore handlers after the schema is read again;
    ''' HandleDatabase checks it before building the navigation.
    ''' </summary>
    Public Property DatabaseMissing() As Boolean
        Get
            Return mDatabaseMissing
        End Get
        Set(ByVal value As Boolean)
            mDatabaseMissing = value
        End Set
    End Property
#End Region
#Region "-------------------------------Methods-------------------------------------------------"
#Region "-----------------------------Form Level Methods--------------------------------------"
    ''' <summary>
    ''' Declares the form's input boxes as constraints; FormControl.BuildFormControlBoxes creates
    ''' them, and Startup_Load then looks up lblDataPath and txtDataPath, so this must run before
    ''' those lookups.
    ''' </summary>
    Sub BuildRestrictions()
        Try
            'build each of the form expected constraints as custom object
            'Name and Tablename have to be valid references.
            'Name - object name
            'Type TextBox-Date-Numeric-DropDownList
            'Add to the list of objects
            Dim ConstraintList As New List(Of DataValidation.ConstraintX)
            ' Only one constraint is built: a text box for the data path, shown and hidden by
            ' btnDataPathClick.
            Dim NewConstraint As New DataValidation.ConstraintX
                NewConstraint.Name = "DataPath"
                NewConstraint.Type = DataValidation.FormControlType.TextBox
                ConstraintList.Add(NewConstraint)

            FormControl.BuildFormControlBoxes(Me, ConstraintList)

        Catch EX As System.IndexOutOfRangeException
            ErrMsgX(EX, "", True)
        Catch EX As System.OverflowException
            ErrMsgX(EX, "", True)
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub
#End Region
#End Region
#Region "-------------------------------Events--------------------------------------------------"
#Region "-----------------------------Form Level Events---------------------------------------"
    ''' <summary>
    ''' Builds the window in a set order: DPI ratios, fixed size and images, status strip, input
    ''' boxes, buttons, menu, password panel, table label, navigation, and scaling last, so that
    ''' each step can find the controls the earlier ones made.
    ''' </summary>
    Private Sub Startup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            'Build the graphical parts of the form that need to pop in early 
            'Set up common elements of the UI and some dropdowns
            'Handle Database Selection and Data Loads
            Main.DetermineFormLocation(Me)
            ' The scaling ratio is set here, before FormResize.ResizeForm and the help form use
            ' it.
            Using g As Graphics = Me.CreateGraphics()
                Dim dpiX As Integer = CInt(g.DpiX)
                ' Each 24 dpi above 96 adds one third: 96 dpi gives 1, 120 gives 1 + (24 / 24) *
                ' 0.33333333 ≈ 1.333, and 144 gives about 1.667.
                Main.FormResizeRatioX = 1 + ((dpiX - 96) / 24) * 0.33333333
                Main.FormResizeRatioY = Main.FormResizeRatioX
            End Using
            Me.MaximizeBox = False
            ' Equal minimum and maximum sizes fix the window at 700 by 650 before ResizeForm
            ' scales it.
            Me.MaximumSize = New Point(700, 650)
            Me.MinimumSize = New Point(700, 650)
            Me.Text = "SNL Database"
            If ConfigFile.Application.ValidIcon(ConfigFile.Application.AppIcon) Then
                Me.Icon = New Icon(ConfigFile.Application.AppIcon)
            Else
                Me.Icon = Nothing
            End If
            Me.BackColor = Color.Black
            ' The title picture is shown only when the configured title image is not the blank
            ' image in the background folder.
            With pictureX
                .Visible = False
                .BackColor = Color.Transparent
                .SizeMode = PictureBoxSizeMode.StretchImage
                .Size = New Size(Me.Size.Width - 40, 100)
                .Location = New Point(10, 60)
                .ErrorImage = Nothing
                .BorderStyle = BorderStyle.None
                ' With WaitOnLoad True, the LoadAsync call below loads the image synchronously, so
                ' the picture is complete when the form appears.
                .WaitOnLoad = True
                Me.Controls.Add(pictureX)
                If ConfigFile.Application.TitleImage <> ConfigFile.Application.BackgroundPath & My.Settings.BlankImage Then
                    .LoadAsync(ConfigFile.Application.TitleImage)
                    .Visible = True
                End If
            End With
            ' The status label and progress bar built here are the ones every later handler writes
            ' to.
            FormControl.BuildStatusStrip(Me, statusstripX, statlblX, progbarX)
            BuildRestrictions()
            'Build this form 
            With Me.Controls("lblDataPath")
                .Location = New Point(0, 30)
                Me.Controls("txtDataPath").Location = New Point(.Location.X + .Width + 10, .Location.Y)
                .Visible = False
            End With
            Me.Controls("txtDataPath").Visible = False
            FormControl.BuildButtons(Me, StartUpButtonNames)
            ' Only Close starts enabled; HandleDatabase enables btnShowTable once a database has
            ' loaded.
            Me.Controls("btnClose").Enabled = True
            AddHandler Me.Controls("btnClose").Click, New EventHandler(AddressOf btnCloseClick)
            AddHandler Me.Controls("btnShowTable").Click, New EventHandler(AddressOf btnShowTableClick)
            AddHandler Me.FormClosing, AddressOf HandleStartUpClosing
            FormControl.BuildMenuStrip(Me, menustripX)
            FormControl.BuildPasswordPanel(Me, PasswordPanelX, "Database Key Reorder", "Password", "Submit", "Cancel")
            AddHandler Me.Controls("panelPassword").Controls("btnSubmit").MouseClick, New MouseEventHandler(AddressOf btnSubmitClick)
            AddHandler Me.Controls("panelPassword").Controls("btnCancel").MouseClick, New MouseEventHandler(AddressOf btnCancelClick)
            ' btnApplyClick raises SystemColorChanged after changing the record colors, and this
            ' handler reapplies them.
            AddHandler SystemColorChanged, AddressOf FormControl.HandleSystemColorChange

            'label with navigation information above the navigation control
            Dim lblTableName As New Label
            With lblTableName
                .Name = "lblTableNameX"
                .Font = New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                .TextAlign = ContentAlignment.MiddleCenter
                .AutoSize = True
                .BackColor = Color.Transparent
                .ForeColor = ConfigFile.Application.UnchangedRecordColor
            End With
            ' The label must exist before HandleDatabase, which places it above the navigation
            ' control.
            Me.Controls.Add(lblTableName)
            HandleDatabase()
            ' Scaling runs after HandleDatabase so the navigation control, if present, is scaled
            ' along with everything else.
            FormResize.ResizeForm(Me, Main.FormResizeRatioX, Main.FormResizeRatioY)

            ' The table label is placed again after scaling: centered over the navigation control
            ' and 5 pixels above it.
            With DataSetNavControl
                Me.Controls("lblTableNameX").Location = New Point(.Location.X + (.Width - Me.Controls("lblTableNameX").Width) / 2, .Location.Y - Me.Controls("lblTableNameX").Height - 5)
            End With
            FormControl.BuildColorSelectorGrpBox(Me, TextColorOptions, "ColorPicker" _
                        , "Grid && Label Color Select", "Apply", "Hide")
            'The buttons included in the group box are direct children of the group box.
            AddHandler Me.Controls("grpColorPicker").Controls("btnApply").MouseClick, New MouseEventHandler(AddressOf btnApplyClick)
            AddHandler Me.Controls("grpColorPicker").Controls("btnHide").MouseClick, New MouseEventHandler(AddressOf btnHideClick)
            ' The startup background image is loaded only after BackgroundLoadDelay, and only if
            ' one other than the blank image is configured.
            Me.Visible = True
            If ConfigFile.Application.StartUpImage <> ConfigFile.Application.BackgroundPath & My.Settings.BlankImage Then
                timerX.Interval = My.Settings.BackgroundLoadDelay
                timerX.Start()
            End If
            PasswordAttempts = 0
        Catch ex As Exception
            ErrMsgX(ex, MsgX.MsgBoxTitle & MsgX.TimerOn.ToString, True)
        End Try
    End Sub
#Region "------------------------Form Level Button Click Events and Handlers---------------"
    ''' <summary>
    ''' Toggles the display of the database path. The box width is estimated from the path length: 7
    ''' px per character below 11 characters, otherwise 6. A 30-character path gives 180 px, capped
    ''' at the form width less the label width and 10.
    ''' </summary>
    Sub btnDataPathClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim CurrentDataPath As String = ConfigFile.Connection.FullName
        Try
            If Not Me.Controls("txtDataPath").Visible Then
                If CurrentDataPath.Length < 11 Then
                    Me.Controls("txtDataPath").Width = CInt(CurrentDataPath.Length * 7)
                Else
                    Me.Controls("txtDataPath").Width = CInt(CurrentDataPath.Length * 6)
                End If
                ' MaxWidth is a Short, so the form width minus the label width is narrowed to that
                ' type here.
                Dim MaxWidth As Short = Me.Width - Me.Controls("lblDataPath").Width - 10
                If Me.Controls("txtDataPath").Width > MaxWidth Then
                    Me.Controls("txtDataPath").Width = MaxWidth
                End If
                Me.Controls("txtDataPath").Text = CurrentDataPath
                Me.Controls("lblDataPath").Visible = True
                Me.Controls("txtDataPath").Visible = True
            Else
                Me.Controls("lblDataPath").Visible = False
                Me.Controls("txtDataPath").Visible = False
            End If
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub
    ''' <summary>
    ''' Lets the user pick a different database file, then reloads the schema and navigation.
    ''' Picking the file already in use is refused with an ApplicationException that the Catch below
    ''' reports.
    ''' </summary>
    Sub btnGetDatabaseClick(ByVal sender As Object, ByVal e As EventArgs)
        Try 'Path, file and connection string objects currently stored in the property file.
            Dim BrowseDatabasesDialogX As New OpenFileDialog()
            Me.Controls("lblDataPath").Visible = False
            Me.Controls("txtDataPath").Visible = False
            BrowseDatabasesDialogX.Title = "SNLDatabase Open File Dialog"
            ' The dialog opens in the folder of the current database.
            BrowseDatabasesDialogX.InitialDirectory = ConfigFile.Connection.Path
            BrowseDatabasesDialogX.Filter = "SNL MS Access File |SNL.mdb"
            BrowseDatabasesDialogX.FilterIndex = 2
            BrowseDatabasesDialogX.RestoreDirectory = True
            BrowseDatabasesDialogX.CheckPathExists = True
            BrowseDatabasesDialogX.CheckFileExists = True
            If BrowseDatabasesDialogX.ShowDialog() = DialogResult.OK Then
                If BrowseDatabasesDialogX.FileName <> ConfigFile.Connection.FullName Then
                    ConfigFile.Connection.Path = FormControl.ReturnPath(BrowseDatabasesDialogX)
                    ' The schema read empties the tables the table forms are built on, so those
                    ' forms are disposed first.
                    DisposeTableForms()
                    ' GetSchemaCollection returns False when it cannot read the schema; that is
                    ' turned into an exception so the user sees an error instead of a silent stop.
                    If DataValidation.GetSchemaCollection(ConfigFile.Connection.ConnectionString, Main.SNLDataSet) Then
                        FormControl.SetStatusMessage(statlblX, "Database changed.")
                        DatabaseMissing = False
                        HandleDatabase()
                    Else
                        Throw New Exception("Unable to get schema information from found database")
                    End If
                Else
                    Throw New ApplicationException("Must select file other than one which is in use. No changes made.")
                End If
            End If
        Catch EX As FileNotFoundException
            ErrMsgX(EX, "", True)
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the database in use to a time-stamped file beside it. The result shows only in the
    ''' status label, which btnRestoreClick reads to decide whether to go on.
    ''' </summary>
    Sub btnBackupClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim NewName As New StringBuilder
        Dim NewPath As New StringBuilder
        Try
            ' The last four characters of the configured name are dropped so a new suffix and the
            ' .mdb extension can follow.
            NewName.Append(My.Settings.DatabaseName)
            NewName.Remove((NewName.Length - 4), 4)
            NewName.Append(" - " & Date.Now.ToString & ".mdb")
            ' Slashes and colons in the date and time text are replaced with dashes so the result
            ' is a valid file name.
            NewName.Replace("/", "-")
            NewName.Replace(":", "-")
            FormControl.SetStatusMessage(statlblX, "Working ...")
            ' The timestamp has no part smaller than a second, so a second backup within the same
            ' second maps to an existing name and is refused here.
            If File.Exists(ConfigFile.Connection.Path & NewName.ToString) Then
                Throw New Exception("Minimum of one second is required between backups.")
            Else
                File.Copy(ConfigFile.Connection.FullName, ConfigFile.Connection.Path & NewName.ToString)
            End If
            ' The copy is confirmed by checking the target file before the status reports success.
            If File.Exists(ConfigFile.Connection.Path & NewName.ToString) Then
                FormControl.SetStatusMessage(statlblX, "Backup complete.")
            Else
                Throw New FileNotFoundException("File does not exist.")
            End If
        Catch ex As NotSupportedException
            FormControl.SetStatusMessage(statlblX, "Backup error.")
            ErrMsgX(ex, "", True)
        Catch ex As FileNotFoundException
            FormControl.SetStatusMessage(statlblX, "Backup error.")
            ErrMsgX(ex, "", True)
        Catch ex As Exception
            FormControl.SetStatusMessage(statlblX, "Backup error.")
            ErrMsgX(ex, "", True)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the database in use with a chosen backup file. The current file is backed up first,
    ''' then deleted and overwritten, and the schema and navigation are reloaded.
    ''' </summary>
    Sub btnRestoreClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim RestoreFileDialogX As New OpenFileDialog()
        Try
            RestoreFileDialogX.Title = "SNLDatabase Open File Dialog"
            RestoreFileDialogX.InitialDirectory = ConfigFile.Connection.Path
            ' The filter lists only files whose names start with the "SNL - " prefix, which fits
            ' names produced when the configured name is trimmed and " - " plus a timestamp is
            ' appended.
            RestoreFileDialogX.Filter = " SNL MS Access File|SNL - *.mdb"
            RestoreFileDialogX.FilterIndex = 3
            RestoreFileDialogX.RestoreDirectory = True
            RestoreFileDialogX.CheckPathExists = True
            RestoreFileDialogX.CheckFileExists = True
            RestoreFileDialogX.Multiselect = False
            If RestoreFileDialogX.ShowDialog() = DialogResult.OK Then
                ' Restoring the file onto itself is refused, as in btnGetDatabaseClick.
                If RestoreFileDialogX.FileName <> ConfigFile.Connection.FullName Then
                    btnBackupClick(sender, e)
                    ' A failed backup reports itself in the status; the file in use then stays.
                    If Not statlblX.Text.Contains("Backup complete.") Then Throw New ApplicationException("Backup failed. No changes made.")
                    ' The database file is deleted and the chosen backup is copied in its place
                    ' under the same full name, so the connection string stays valid.
                    File.Delete(ConfigFile.Connection.FullName)
                    File.Copy(RestoreFileDialogX.FileName, ConfigFile.Connection.FullName)
                    FormControl.SetStatusMessage(statlblX, "Restore complete.")
                    ' The restored file has new contents, so the open table forms are disposed
                    ' before the schema is read again.
                    DisposeTableForms()
                    If DataValidation.GetSchemaCollection(ConfigFile.Connection.ConnectionString, Main.SNLDataSet) Then
                        DatabaseMissing = False
                        HandleDatabase()
                    Else
                        Throw New Exception("Unable to get schema information from database.")
                    End If
                Else
                    Throw New ApplicationException("Must select file other than one which is in use. No changes made.")
                End If
            End If
        Catch EX As FileNotFoundException
            FormControl.SetStatusMessage(statlblX, "Restore error.")
            ErrMsgX(EX, "", True)
        Catch ex As Exception
            FormControl.SetStatusMessage(statlblX, "Restore error.")
            ErrMsgX(ex, "", True)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Applies the checked color picker choice. It sets the unchanged-record color to the chosen
    ''' color and the added, deleted and modified colors by the choice's band in TextColorOptions,
    ''' then raises SystemColorChanged.
    ''' </summary>
    Sub btnApplyClick(ByVal sender As Object, ByVal e As EventArgs)
        For Each FormColor As Color In TextColorOptions
            ' Each radio button is found by "radio" plus Color.ToString, for example "radioColor
            ' [Red]".
            If CType(Me.Controls("grpColorPicker").Controls("radio" & FormColor.ToString), RadioButton).Checked Then
                ' IndexOf returns the first match. Bands run 0–3, 4–7, 8–11 and 12–15: index 5
                ' gives added ForestGreen, deleted Red and modified LightSkyBlue. An index of 16
                ' or more matches no case, so those three colors stay as they were.
                Select Case TextColorOptions.IndexOf(FormColor)
                    Case Is < 4
                        ConfigFile.Application.AddedRecordColor = Color.ForestGreen
                        ConfigFile.Application.DeletedRecordColor = Color.Gold
                        ConfigFile.Application.ModifiedRecordColor = Color.LightSkyBlue
                    Case Is < 8
                        ConfigFile.Application.AddedRecordColor = Color.ForestGreen
                        ConfigFile.Application.DeletedRecordColor = Color.Red
                        ConfigFile.Application.ModifiedRecordColor = Color.LightSkyBlue
                    Case Is < 12
                        ConfigFile.Application.AddedRecordColor = Color.Gold
                        ConfigFile.Application.DeletedRecordColor = Color.Red
                        ConfigFile.Application.ModifiedRecordColor = Color.LightSkyBlue
                    Case Is < 16
                        ConfigFile.Application.AddedRecordColor = Color.ForestGreen
                        ConfigFile.Application.DeletedRecordColor = Color.Red
                        ConfigFile.Application.ModifiedRecordColor = Color.Gold
                End Select
                ConfigFile.Application.UnchangedRecordColor = FormColor
                ' Only the first checked option is applied; Exit For stops the loop after it.
                RaiseEvent SystemColorChanged()
                Exit For
            End If
        Next FormColor
    End Sub
    ''' <summary>
    ''' Runs the complete schema report on the shared worker with the connection string as its
    ''' argument; the progress bar and status show work in progress.
    ''' </summary>
    Sub btnReportSchemaClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            progbarX.Value = 0
            progbarX.Visible = True
            FormControl.SetStatusMessage(statlblX, "Working ...")
            ' RemoveHandler on a handler that is not attached does nothing, so removing all four
            ' before adding one leaves exactly one DoWork handler. RunWorkerAsync throws if the
            ' worker is still busy, and that is caught below.
            RemoveHandler AppThreads.workerX.DoWork, AddressOf AppThreads.DoWorkGetTables
            RemoveHandler AppThreads.workerX.DoWork, AddressOf AppThreads.DoWorkReorderKeys
            RemoveHandler AppThreads.workerX.DoWork, AddressOf AppThreads.DoWorkUpdateDatabase
            RemoveHandler AppThreads.workerX.DoWork, AddressOf AppThreads.DoWorkReportCompleteSchema
            AddHandler AppThreads.workerX.DoWork, AddressOf AppThreads.DoWorkReportCompleteSchema
            'Pass the current datasource
            AppThreads.workerX.WorkerReportsProgress = True
            AppThreads.workerX.WorkerSupportsCancellation = True
            AppThreads.workerX.RunWorkerAsync(ConfigFile.Connection.ConnectionString)
            'end of threaded database processing
        Catch EX As Exception
            ErrMsgX(EX, "", True)
        End Try
    End Sub
    ''' <summary>
    ''' Lets the user choose the background image for either the table forms or this window. The
    ''' sender menu item's name decides which: "Background Image" means the table forms; any other
    ''' sender means this window.
    ''' </summary>
    Sub btnBackgroundImageClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim FileDialogX As New OpenFileDialog()
        Dim BackNotForm As Boolean
        Dim ImageFileName As String
        Try
            If CType(sender, ToolStripMenuItem).Name = "Background Image" Then
                FileDialogX.Title = "Form Background Image Open File Dialog"
                ImageFileName = ConfigFile.Application.BackImage
                BackNotForm = False
            Else
                FileDialogX.Title = "StartUp Form Background Image Open File Dialog"
                ImageFileName = ConfigFile.Application.StartUpImage
                BackNotForm = True
            End If
            ' The filter has two entries, so FilterIndex 2 selects JPEG first.
            FileDialogX.InitialDirectory = ConfigFile.Application.BackgroundPath
            FileDialogX.Filter = " Bitmap File | *.Bmp | JPEG File | *.Jpg"
            FileDialogX.FilterIndex = 2
            FileDialogX.RestoreDirectory = True
            FileDialogX.CheckPathExists = True
            FileDialogX.CheckFileExists = True
            ' And evaluates both operands from the left, so the dialog is shown before FileName is
            ' compared with the current image; picking the same image changes nothing.
            If FileDialogX.ShowDialog() = DialogResult.OK And FileDialogX.FileName <> ImageFileName Then
                If BackNotForm Then
                    ' The stored name is compared with the blank image in the background folder to
                    ' decide between clearing the image and loading a new one.
                    ConfigFile.Application.StartUpImage = FileDialogX.SafeFileName
                    If ConfigFile.Application.StartUpImage = ConfigFile.Application.BackgroundPath & My.Settings.BlankImage Then
                        Me.BackgroundImage = Nothing
                    Else
                        Me.BackgroundImage = Image.FromFile(ConfigFile.Application.StartUpImage)
                    End If
                Else
                    ConfigFile.Application.BackImage = FileDialogX.SafeFileName
                    ' Applies the new image to every open table form at once, not only to forms
                    ' opened later.
                    For Each frmX As Form In Application.OpenForms
                        ' Only the table forms take this image; the Startup keeps its own.
                        If Not TypeOf frmX Is ParentFormX Then
                            Continue For
                        ElseIf ConfigFile.Application.BackImage = ConfigFile.Application.BackgroundPath & My.Settings.BlankImage Then
                            frmX.BackgroundImage = Nothing
                        Else
                            frmX.BackgroundImage = Image.FromFile(ConfigFile.Application.BackImage)
                        End If
                    Next frmX
                End If
            End If
        Catch EX As Exception
            ErrMsgX(EX, "", True)
        End Try
    End Sub
    ''' <summary>
    ''' Lets the user choose a new application icon and applies it to every open form. A file that
    ''' fails ValidIcon is ignored without a message.
    ''' </summary>
    Sub btnFormIconClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim BrowseIconsDialogX As New OpenFileDialog()
        Try
            BrowseIconsDialogX.Title = "Form Icon Open File Dialog"
            BrowseIconsDialogX.InitialDirectory = ConfigFile.Application.IconPath
            BrowseIconsDialogX.Filter = " Icon File |*.ico"
            BrowseIconsDialogX.FilterIndex = 2
            BrowseIconsDialogX.RestoreDirectory = True
            BrowseIconsDialogX.CheckPathExists = True
            BrowseIconsDialogX.CheckFileExists = True
            ' The same short choice as in the background image dialog: choosing the icon already
            ' in use changes nothing.
            If BrowseIconsDialogX.ShowDialog() = DialogResult.OK And BrowseIconsDialogX.FileName <> ConfigFile.Application.AppIcon Then
                If ConfigFile.Application.ValidIcon(BrowseIconsDialogX.FileName) Then
                    ConfigFile.Application.AppIcon = BrowseIconsDialogX.SafeFileName
                    For Each frmX As Form In Application.OpenForms
                        frmX.Icon = New Icon(ConfigFile.Application.AppIcon)
                    Next frmX
                End If
            End If
        Catch EX As Exception
            ErrMsgX(EX, "", True)
        End Try
    End Sub
    ''' <summary>
    ''' Toggles the color picker; the group box's own Hide button is wired here in Startup_Load.
    ''' </summary>
    Sub btnHideClick(ByVal sender As Object, ByVal e As EventArgs)
        If Me.Controls("grpColorPicker").Visible Then
            Me.Controls("grpColorPicker").Visible = False
        Else
            Me.Controls("grpColorPicker").Visible = True
        End If
    End Sub
    ''' <summary>
    ''' This handler serves both as Cancel and as the opener of the password panel. When the panel
    ''' is visible it clears the entry and hides the panel; the count stays, so closing and
    ''' reopening the panel does not buy more tries. When the panel is hidden it shows it only
    ''' while fewer than three failures are recorded.
    ''' </summary>
    Sub btnCancelClick(ByVal sender As Object, ByVal e As EventArgs)
        If Me.Controls("panelPassword").Visible Then
            Me.Controls("panelPassword").Controls("txtPassword").Text = String.Empty
            Me.Controls("panelPassword").Visible = False
            Return
        End If
        ' Reached only when the panel is hidden. With 0 to 2 failures it opens; at 3 it shows the
        ' lockout message.
        If PasswordAttempts < 3 Then
            Me.Controls("panelPassword").Visible = True
        Else
            MsgX.Show("Password lockout until application restart.", MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' Array Equality Function for Array Comparisons.
    ''' </summary>
    ''' <param name="first">Byte(), Array of Bytes to be compared</param>
    ''' <param name="second">Byte(), Array of Bytes to be compared</param>
    ''' <remarks></remarks>
    Public Shared Function ArraysEqual(ByVal first() As Byte, ByVal second() As Byte) As Boolean
        ' Same reference, including two Nothing values, is equal; exactly one Nothing is unequal.
        ' After that, arrays must match in length and then byte for byte.
        If (first Is second) Then Return True
        If (first Is Nothing OrElse second Is Nothing) Then Return False
        If (first.Length <> second.Length) Then Return False
        ' The loop returns at the first differing byte, so it ends early on a mismatch.
        For index As Integer = 0 To first.Length - 1
            If (first(index) <> second(index)) Then Return False
        Next
        Return True
    End Function


    ''' <summary>
    ''' Hashes the entry and the expected value held in sPass with SHA-256 over their UTF-8 bytes
    ''' and compares the two digests with ArraysEqual.
    ''' </summary>
    Public Function VerifyPassword(ByVal PasswordX As String) As Boolean
        Try
            Dim sPass As String = "<password>" 'Enter your password
            Dim objEncoding As New System.Text.UTF8Encoding 'Encoding for text
            Dim objHasher As New SHA256Managed
            ' ComputeHash on the same hasher twice is fine, since each call hashes a complete
            ' buffer and resets state.
            Dim oneHash() As Byte = objHasher.ComputeHash(objEncoding.GetBytes(PasswordX))
            Dim twoHash() As Byte = objHasher.ComputeHash(objEncoding.GetBytes(sPass))
            'secure password check method
            If ArraysEqual(oneHash, twoHash) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ErrMsgX(ex, "VerifyPassword", True)
        End Try
    End Function
    ''' <summary>
    ''' Checks the entered password. A match resets the count, hides the panel through
    ''' btnCancelClick and runs ReorderKeys. A miss adds one failure, and the third miss in a row (0
    ''' → 1 → 2 → 3) locks the panel.
    ''' </summary>
    Sub btnSubmitClick(ByVal sender As Object, ByVal e As EventArgs)
        ' On success the panel is visible, so btnCancelClick takes its hide branch rather than its
        ' open branch.
        If VerifyPassword(Me.Controls("panelPassword").Controls("txtPassword").Text) Then
            PasswordAttempts = 0
            btnCancelClick(sender, e)
            ReorderKeys()
        Else
            MsgX.Show("Password incorrect", MessageBoxIcon.Error)
            PasswordAttempts += 1
        End If
        ' After a success the count is 0, so this check runs only when this miss made the count
        ' exactly 3.
        If PasswordAttempts = 3 Then
            'password lockout after three bad attempts.
            MsgX.Show("Password lockout until application restart.", MessageBoxIcon.Error)
            btnCancelClick(sender, e)
            ' btnCancelClick above hid the panel and kept the count at 3, which keeps the panel
            ' from reopening until the application restarts.
            PasswordAttempts = 3
        End If
        ' The entry box is cleared on every outcome, so no text is left for a later open.
        Me.Controls("panelPassword").Controls("txtPassword").Text = String.Empty
    End Sub
#End Region
#Region "---------------------------------Form General Methods-----------------------------"
    ''' <summary>
    ''' Attaches the navigation control to the loaded table list, places it near the bottom center
    ''' above the status strip, and enables Show Table; it does nothing while DatabaseMissing is
    ''' True.
    ''' </summary>
    Sub HandleDatabase()
        Try
            If Not DatabaseMissing Then
                With DataSetNavControl
                    .AssignNavX(Main.TableList, NavControlX.CommandButtonsX.Move, NavControlX.CommandButtonsX.All, True)
                    'Add the handler to all input collections 
                    AddHandler .TextBoxChange, AddressOf DataSetNavControlTextBoxChange
                    ' X is (form width − control width − 50) / 2; a 700 px form and a 400 px
                    ' control give 125. Y leaves the status strip height plus 50 px below the
                    ' control.
                    .Location = New Point((Me.Width - .Width - 50) / 2, Me.Height - .Height - statusstripX.Height - 50)
                    .Visible = True
                    .Name = "DataSetNavControl"
                    ' Controls.Add on a control that is already on this form does not add it a
                    ' second time, so calling this again after a database change keeps one
                    ' navigation control.
                    Me.Controls.Add(DataSetNavControl)
                    .CurrentIndex = .CurrentIndex

                    Me.Controls("lblTableNameX").Location = New Point(.Location.X + (.Width - Me.Controls("lblTableNameX").Width) / 2, .Location.Y - Me.Controls("lblTableNameX").Height - 5)
                    ' Show Table is enabled only here, that is, once a database has loaded.
                    Me.Controls("btnShowTable").Enabled = True
                End With
            End If
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub
    ''' <summary>
    ''' Shows the selected table name after a fixed prefix and stores the prefix length in Tag so
    ''' btnShowTableClick can strip it off.
    ''' </summary>
    Sub DataSetNavControlTextBoxChange()
        Dim FrontChars As String
        Try
            FrontChars = "Current Selection :  "
            With Me.Controls("lblTableNameX")
                .Visible = False
                ' The prefix "Current Selection :  " is 21 characters, so Tag holds 21.
                .Tag = FrontChars.Length
                .Text = FrontChars & Main.TableList(DataSetNavControl.CurrentIndex)
                ' The label is centered after the text changes, because AutoSize has by then given
                ' it its new width.
                .Location = New Point(DataSetNavControl.Location.X + (DataSetNavControl.Width - .Width) / 2, DataSetNavControl.Location.Y - .Height - 5)
                .Visible = True
            End With
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub
    ''' <summary>
    ''' Reloads the four guest and sketch tables with auto-increment handling through StartWorker,
    ''' then runs DoWorkReorderKeys on the worker and waits for it. Each wait pumps messages with
    ''' DoEvents because the worker's completion, which clears IsBusy, runs on this UI thread.
    ''' </summary>
    Sub ReorderKeys()
        'ensure the last task has completed so initial build of the display
        'dataset has occured.
        Try
            ' Waits for any running job, such as the first table load, to finish; RunWorkerAsync
            ' would throw if the worker were still busy.
            While AppThreads.workerX.IsBusy
                Application.DoEvents()
            End While
            'Load the AutoIncrementlist and the TableRequestList with those tables which will be restored with new keys...
            TableRequestList.Add(ConfigFile.Connection.GuestTableName, ConfigFile.Connection.GuestSQLSelect)
            ' Dictionary.Add throws on a duplicate key, so the four table names must differ and
            ' the list must be empty on entry; the Clear after the load keeps it empty for the
            ' next call.
            TableRequestList.Add(ConfigFile.Connection.SketchTableName, ConfigFile.Connection.SketchSQLSelect)
            AutoIncrementList.Add(ConfigFile.Connection.GuestTableName)
            AutoIncrementList.Add(ConfigFile.Connection.SketchTableName)
            TableRequestList.Add(ConfigFile.Connection.NewGuestTableName, ConfigFile.Connection.NewGuestSQLSelect)
            TableRequestList.Add(ConfigFile.Connection.NewSketchTableName, ConfigFile.Connection.NewSketchSQLSelect)
            AutoIncrementList.Add(ConfigFile.Connection.NewGuestTableName)
            AutoIncrementList.Add(ConfigFile.Connection.NewSketchTableName)
            'Use the application build start worker method to stage the workerX for the cache data load.
            StartWorker()
            'Ensure that the workerX is not busy to prevent exceptions.
            While AppThreads.workerX.IsBusy
                ' Without DoEvents this loop would never end, since the completion that clears
                ' IsBusy is raised on this UI thread.
                Application.DoEvents()
            End While
            ' The lists are cleared only after the load has finished, since the worker read these
            ' very lists through ArgumentList.
            TableRequestList.Clear()
            ' Cleared together with TableRequestList, since the worker read both through the same
            ' ArgumentList.
            AutoIncrementList.Clear()
            Dim UpdateKeysParameters As New ArrayList
            Dim ReorderList As New Dictionary(Of String, String)
            'populate the reorderParameterlist
            UpdateKeysParameters.Add(Main.SNLDataSet)
            ' Nothing in the ArrayList names its items, so the order here (dataset, four table
            ' names, two select statements) is what identifies them for the receiving handler.
            UpdateKeysParameters.Add(Main.SNLDataSet.Tables("GuestList").TableName)
            UpdateKeysParameters.Add(Main.SNLDataSet.Tables("SketchList").TableName)
            UpdateKeysParameters.Add(Main.SNLDataSet.Tables("NewGuestList").TableName)
            UpdateKeysParameters.Add(Main.SNLDataSet.Tables("NewSketchList").TableName)
            UpdateKeysParameters.Add(ConfigFile.Connection.NewGuestSQLSelect)
            UpdateKeysParameters.Add(ConfigFile.Connection.NewSketchSQLSelect)
            AppThreads.workerX.WorkerReportsProgress = True
            AppThreads.workerX.WorkerSupportsCancellation = True
            progbarX.Value = 0
            progbarX.Visible = True
            ' The bar's range is the sketch row count plus 10; 200 sketch rows give a maximum of
            ' 210.
            progbarX.Maximum = Main.SNLDataSet.Tables("SketchList").Rows.Count + 10
            'Remove prior thread procedures before adding, so that no handler
            'is attached, and fired, twice.
            RemoveHandler AppThreads.workerX.DoWork, AddressOf AppThreads.DoWorkUpdateDatabase
            RemoveHandler AppThreads.workerX.DoWork, AddressOf AppThreads.DoWorkReportCompleteSchema
            RemoveHandler AppThreads.workerX.DoWork, AddressOf AppThreads.DoWorkGetTables
            RemoveHandler AppThreads.workerX.DoWork, AddressOf AppThreads.DoWorkReorderKeys
            AddHandler AppThreads.workerX.DoWork, AddressOf AppThreads.DoWorkReorderKeys
            AppThreads.HoldBindings(True)
            ' The blocking loop below keeps ReorderKeys from returning until the key reorder has
            ' finished.
            AppThreads.workerX.RunWorkerAsync(UpdateKeysParameters)
            While AppThreads.workerX.IsBusy
                Application.DoEvents()
            End While
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub
    ''' <summary>
    ''' Runs DoWorkGetTables on the shared worker to load the tables named in TableRequestList into
    ''' Main.SNLDataSet, and blocks with DoEvents until it ends.
    ''' </summary>
    Sub StartWorker()
        Dim ArgumentList As New ArrayList
        Try
            'ensure the last task has completed so initial build of the display
            'dataset has occured.
            While AppThreads.workerX.IsBusy
                ' Messages are pumped so the previous job's completion can run and clear IsBusy.
                Application.DoEvents()
            End While
            'set this as a request for all tables to be returned. Even with no names in list. 
            ArgumentList.Add(Main.SNLDataSet)
            ' ArgumentList is positional: dataset, the "NewSketchList" name, the SQL command
            ' table, then the two request lists.
            ArgumentList.Add("NewSketchList")
            ArgumentList.Add(Main.TableNameSQLCommands)
            ' These are the form's own list instances, not copies, so callers must not clear them
            ' until the worker is done.
            ArgumentList.Add(TableRequestList)
            ArgumentList.Add(AutoIncrementList)
            AppThreads.workerX.WorkerReportsProgress = True
            AppThreads.workerX.WorkerSupportsCancellation = True
            progbarX.Value = 0
            progbarX.Visible = True
            ' The bar's range is the requested table count plus 7; from ReorderKeys, 4 tables give
            ' 11.
            progbarX.Maximum = (TableRequestList.Count + 7)
            'Remove prior thread procedures (update requires most prior functionality so all four removed as precaution
            'should a method not need one prior it will not hang.
            RemoveHandler AppThreads.workerX.DoWork, AddressOf AppThreads.DoWorkUpdateDatabase
            RemoveHandler AppThreads.workerX.DoWork, AddressOf AppThreads.DoWorkReorderKeys
            RemoveHandler AppThreads.workerX.DoWork, AddressOf AppThreads.DoWorkReportCompleteSchema
            RemoveHandler AppThreads.workerX.DoWork, AddressOf AppThreads.DoWorkGetTables
            AddHandler AppThreads.workerX.DoWork, AddressOf AppThreads.DoWorkGetTables
            AppThreads.HoldBindings(True)
            AppThreads.workerX.RunWorkerAsync(ArgumentList)
            ' StartWorker returns only after the load, which ReorderKeys relies on before it
            ' clears the lists and reads the tables.
            While AppThreads.workerX.IsBusy
                Application.DoEvents()
            End While
        Catch EX As FileNotFoundException
            ErrMsgX(EX, ConfigFile.Application.DbConstraintsFileName, True)
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub
    ''' <summary>
    ''' Opens a chosen text report in Notepad, but only if it is one of the three configured report
    ''' files.
    ''' </summary>
    Sub btnViewTextReportsClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim BrowseReportsDialogX As New OpenFileDialog()
        Try
            BrowseReportsDialogX.Title = "Form Background Image Open File Dialog"
            BrowseReportsDialogX.InitialDirectory = ConfigFile.Application.InfoPath
            BrowseReportsDialogX.Filter = "Text File|*.Txt|Backup File|*.Bak"
            BrowseReportsDialogX.FilterIndex = 1
            BrowseReportsDialogX.RestoreDirectory = True
            BrowseReportsDialogX.CheckPathExists = True
            BrowseReportsDialogX.CheckFileExists = True
            If BrowseReportsDialogX.ShowDialog() = DialogResult.OK Then
                ' The last four characters, the extension with its dot, are dropped:
                ' "…\Report.Txt" becomes "…\Report".
                Dim ReportNameX As String = BrowseReportsDialogX.FileName.Remove(BrowseReportsDialogX.FileName.Length - 4, 4)
                ' The trimmed full path must occur within one of the configured report file names,
                ' so a same-named file in another folder is not opened.
                If ConfigFile.Application.DbConstraintsFileName.Contains(ReportNameX) Or _
                   ConfigFile.Application.OleDBSchemaFileName.Contains(ReportNameX) Or _
                   ConfigFile.Application.MetaSchemaFileName.Contains(ReportNameX) Then
                    ' The path is wrapped in quotes so a path with spaces reaches Notepad as one
                    ' argument.
                    Shell("Notepad.exe """ & BrowseReportsDialogX.FileName & """", AppWinStyle.NormalFocus)
                End If
            End If
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub
    ''' <summary>
    ''' Opens a chosen XML report in Notepad, but only if its path contains the configured XML
    ''' folder; the match is case-sensitive.
    ''' </summary>
    Sub btnViewXMLReportsClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim BrowseReportsDialogX As New OpenFileDialog()
        Try
            BrowseReportsDialogX.Title = "Form Background Image Open File Dialog"
            BrowseReportsDialogX.InitialDirectory = ConfigFile.Application.XmlPath
            BrowseReportsDialogX.Filter = "XML File|*.XML"
            BrowseReportsDialogX.FilterIndex = 1
            BrowseReportsDialogX.RestoreDirectory = True
            BrowseReportsDialogX.CheckPathExists = True
            BrowseReportsDialogX.CheckFileExists = True
            If BrowseReportsDialogX.ShowDialog() = DialogResult.OK Then
                If BrowseReportsDialogX.FileName.Contains(ConfigFile.Application.XmlPath) Then
                    Shell("Notepad.exe """ & BrowseReportsDialogX.FileName & """", AppWinStyle.NormalFocus)
                End If
            End If
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub
    ''' <summary>
    ''' Mirrors the menu item's check state into Main.XMLStatus.
    ''' </summary>
    Sub btnEnableXMLClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim item As ToolStripMenuItem = CType(CType(menustripX.Items("Reports"), ToolStripMenuItem).DropDown.Items("Enable XML"), ToolStripMenuItem)
            If item.Checked Then
                Main.XMLStatus = True
            Else
                Main.XMLStatus = False
            End If
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub
    ''' <summary>
    ''' Builds a fixed-width help window and shows the help file in a browser control, or an inline
    ''' note when the file is missing.
    ''' </summary>
    Sub btnContentsClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim BrowserX As New WebBrowser
            Dim HelpFormX As New Form
            HelpFormX.Icon = New Icon(ConfigFile.Application.AppIcon)
            HelpFormX.Text = "SNL Database Help"
            HelpFormX.Width = 670
            HelpFormX.Height = 750
            HelpFormX.MaximizeBox = False
            HelpFormX.MinimizeBox = False
            HelpFormX.MinimumSize = New Size(670, 700)
            HelpFormX.MaximumSize = New Size(670, 900)
            ' With Dock Fill the browser takes the form's client area, so the Width set below has
            ' no lasting effect.
            BrowserX.Dock = DockStyle.Fill
            BrowserX.Width = HelpFormX.Width
            BrowserX.Name = "webX"
            BrowserX.ScrollBarsEnabled = True
            HelpFormX.Controls.Add(BrowserX)
            ' The help window is scaled with the same DPI ratios as this window.
            FormResize.ResizeForm(HelpFormX, Main.FormResizeRatioX, Main.FormResizeRatioY)
            If File.Exists(ConfigFile.Application.HelpFileName) Then
                BrowserX.Navigate(ConfigFile.Application.HelpFileName)
                HelpFormX.Show()
            Else
                BrowserX.DocumentText = "Help File is missing."
                HelpFormX.Show()
            End If
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the about text from the assembly title, Main.BuildVersion and the assembly version,
    ''' with Chr(13) &amp; Chr(10) as line breaks.
    ''' </summary>
    Sub btnAboutClick(ByVal sender As Object, ByVal e As EventArgs)
        MsgX.Show(Me, My.Application.Info.Title & " " & Main.BuildVersion & " Version " & My.Application.Info.Version.ToString & Chr(13) & Chr(10) _
                & Chr(13) & Chr(10) & "Support Contact : support@helpdesk.example" _
                & Chr(13) & Chr(10) & Chr(13) & Chr(10) & "Web : http://www.helpdesk.example", MessageBoxIcon.Information)
    End Sub
    Sub btnShowTableClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim FrontChars As Short
        Try
            'remember that the name needs to be the same as those entered in the list transfered...
            FrontChars = CInt(Me.Controls("lblTableNameX").Tag)
            ' Removes the prefix by the length stored in Tag. When Tag was never set,
            ' CInt(Nothing) is 0, the whole text is compared, and it falls to Case Else.
            Select Case Me.Controls("lblTableNameX").Text.Substring(FrontChars)
                Case "GuestList"
                    ' Each table form is built on its first request; afterwards it is restored if
                    ' minimized, otherwise shown again, since a closed table form is only hidden.
                    If Main.frmGuest Is Nothing Then
                        Main.frmGuest = New GuestForm()
                        Main.frmGuest.BuildForm()
                    Else
                        If Main.frmGuest.WindowState = FormWindowState.Minimized Then
                            Main.frmGuest.WindowState = FormWindowState.Normal
                        Else
                            Main.frmGuest.Show()
                        End If
                    End If
                Case "SketchList"
                    If Main.frmSketch Is Nothing Then
                        Main.frmSketch = New SketchForm()
                        Main.frmSketch.BuildForm()
                    Else
                        If Main.frmSketch.WindowState = FormWindowState.Minimized Then
                            Main.frmSketch.WindowState = FormWindowState.Normal
                        Else
                            Main.frmSketch.Show()
                        End If
                    End If
                Case "UnknownShow"
                    If Main.frmUnknownShow Is Nothing Then
                        Main.frmUnknownShow = New UnknownShowForm()
                        Main.frmUnknownShow.BuildForm()
                    Else
                        If Main.frmUnknownShow.WindowState = FormWindowState.Minimized Then
                            Main.frmUnknownShow.WindowState = FormWindowState.Normal
                        Else
                            Main.frmUnknownShow.Show()
                        End If
                    End If
                Case "UnknownSketches"
                    If Main.frmUnknownSketches Is Nothing Then
                        Main.frmUnknownSketches = New UnknownSketchesForm()
                        Main.frmUnknownSketches.BuildForm()
                    Else
                        If Main.frmUnknownSketches.WindowState = FormWindowState.Minimized Then
                            Main.frmUnknownSketches.WindowState = FormWindowState.Normal
                        Else
                            Main.frmUnknownSketches.Show()
                        End If
                    End If
                ' Any table without a dedicated form, including an empty selection, only gets a
                ' message.
                Case Else
                    MsgX.Show("Form for table not available.", MessageBoxIcon.Information)
            End Select
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub
    ''' <summary>
    ''' Closes each table form that exists, and its search form, then disposes the shared dataset
    ''' and closes this window.
    ''' </summary>
    Sub btnCloseClick(ByVal sender As Object, ByVal e As EventArgs)
        If Not Main.frmGuest Is Nothing Then
            If Not Main.frmGuest.SearchTable Is Nothing Then Main.frmGuest.SearchTable.Close()
            Main.frmGuest.Close()
        End If
        If Not Main.frmSketch Is Nothing Then
            If Not Main.frmSketch.SearchTable Is Nothing Then Main.frmSketch.SearchTable.Close()
            Main.frmSketch.Close()
        End If
        If Not Main.frmUnknownShow Is Nothing Then
            If Not Main.frmUnknownShow.SearchTable Is Nothing Then Main.frmUnknownShow.SearchTable.Close()
            Main.frmUnknownShow.Close()
        End If
        If Not Main.frmUnknownSketches Is Nothing Then
            If Not Main.frmUnknownSketches.SearchTable Is Nothing Then Main.frmUnknownSketches.SearchTable.Close()
            Main.frmUnknownSketches.Close()
        End If
        ' The dataset is disposed after the table forms close, since they are built on its tables.
        If Not Main.SNLDataSet Is Nothing Then Main.SNLDataSet.Dispose()
        Me.Close()
    End Sub
    ''' <summary>
    ''' The schema re-read empties the tables the table forms are built on, so they and their search
    ''' boxes go (a closed table form is only hidden) and Show Table builds them anew.
    ''' </summary>
    Sub DisposeTableForms()
        ' The array holds copies of the four references, so Nothing is assigned to Main's fields
        ' after the loop; setting the loop variable would not clear them.
        For Each formX As ParentFormX In New ParentFormX() {Main.frmGuest, Main.frmSketch, Main.frmUnknownShow, Main.frmUnknownSketches}
            If Not formX Is Nothing Then
                If Not formX.SearchTable Is Nothing Then formX.SearchTable.Dispose()
                formX.Dispose()
            End If
        Next
        ' With these set to Nothing, btnShowTableClick creates and builds a new form on the next
        ' request.
        Main.frmGuest = Nothing
        Main.frmSketch = Nothing
        Main.frmUnknownShow = Nothing
        Main.frmUnknownSketches = Nothing
    End Sub
    Sub HandleStartUpClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs)
        Try
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub
    ''' <summary>
    ''' Shows the startup background image once, after the timer delay set in Startup_Load.
    ''' </summary>
    Sub TimerHandler(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerX.Tick
        Try
            Me.BackgroundImageLayout = ImageLayout.Stretch
            ' The blank image is checked again, since the image setting may have changed while the
            ' timer ran.
            If ConfigFile.Application.StartUpImage <> ConfigFile.Application.BackgroundPath & My.Settings.BlankImage Then Me.BackgroundImage = Image.FromFile(ConfigFile.Application.StartUpImage)
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        Finally
            'stop the timer
            timerX.Stop()
        End Try
    End Sub
#End Region
#End Region
#End Region
#Region "-------------------------------New---------------------------------------------------"
    ''' <summary>
    ''' Only the designer setup runs here; the rest of the window is built in Startup_Load.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
#End Region
End Class

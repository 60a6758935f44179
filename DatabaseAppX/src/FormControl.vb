' Builds Windows Forms controls in code on a form passed in, and recolours them from the
' record-status colours in ConfigFile.Application. Each builder names its controls with a prefix
' ("lbl", "txt", "msk", "lst", "chk", "pic", "btn", "grp", "panel") followed by a caller-given
' name. HandleSystemColorChange relies on those prefixes and on the fixed names "grpLegend",
' "panelPassword", "lblTitle" and "lblPassword" to decide what to recolour, so renaming in a
' builder changes recolouring. Most sizes and positions are scaled by FormResizeRatioX and
' FormResizeRatioY. Most methods report exceptions through MessageControl.ErrMsgX instead of
' rethrowing them. SaveColorChange writes the four colours to My.Settings at the end of every
' recolour pass.
Imports System.Text
Imports System.Windows.Forms
Imports MessageBox = System.Windows.Forms.MessageBox
Imports DatabaseAppX.NameSpaceX
Imports DatabaseAppX.DataValidation
Imports Microsoft.Win32
Imports System.Drawing

Public Class FormControl

    ''' <summary>
    ''' Adds a black 90x80 group box named "grpLegend" near the form's top-right corner, holding
    ''' four labels that show a colour swatch for each record status. The label names "lblAdded",
    ''' "lblDeleted", "lblModified" and "lblUnchanged" come from LabelName. Both this method and
    ''' HandleSystemColorChange look the labels up by those names, so LabelName must keep these four
    ''' words.
    ''' </summary>
    Public Shared Sub BuildLegend(ByRef formX As Form)
        Dim grpbox As New GroupBox
        Dim lblX As Label
        Dim i As UInteger
        Dim LabelName() As String = {"Added", "Deleted", "Modified", "Unchanged"}

        grpbox.BackColor = Color.Black
        grpbox.Size = New Size(90, 80)
        ' x = form width - box width - 5 - 15 * FormResizeRatioX. For example, a form 660 wide
        ' with a ratio of 1 gives 660 - 90 - 5 - 15 = 550, and the top stays fixed at 5.
        grpbox.Location = New Point(CInt(formX.Width - grpbox.Width - 5 - (15 * FormResizeRatioX)), 5)
        grpbox.FlatStyle = FlatStyle.Popup

        grpbox.Name = "grpLegend"
        grpbox.Text = "Grid Status"

        ' Runs once per LabelName entry. The bound 3 is tied to the array's four items.
        For i = 0 To 3
            lblX = New Label
            lblX.Name = "lbl" & LabelName(CInt(i))
            lblX.Text = LabelName(CInt(i))
            ' Stacks the labels 15 px apart from y = 18, giving 18, 33, 48 and 63, which all fit
            ' inside the 80 px box height.
            lblX.Location = New Point(5, CInt((i * 15) + 18))
            lblX.Font = New Font("Arial", 7, FontStyle.Regular, GraphicsUnit.Point, 0)
            lblX.TextAlign = ContentAlignment.MiddleCenter
            lblX.AutoSize = True
            lblX.BackColor = Color.Black
            grpbox.Controls.Add(lblX)
        Next

        grpbox.ForeColor = Color.AliceBlue
        grpbox.Font = New Font("Arial Narrow", 9, FontStyle.Bold, GraphicsUnit.Point, 0)

        ' The loop set plain texts. Here each label gets its status colour and a leading
        ' full-block character (U+2588), so the block is drawn as a swatch in that colour.
        grpbox.Controls("lblAdded").ForeColor = ConfigFile.Application.AddedRecordColor
        grpbox.Controls("lblAdded").Text = ChrW(&H2588) & "  Added"

        grpbox.Controls("lblDeleted").ForeColor = ConfigFile.Application.DeletedRecordColor
        grpbox.Controls("lblDeleted").Text = ChrW(&H2588) & "  Deleted"

        grpbox.Controls("lblModified").ForeColor = ConfigFile.Application.ModifiedRecordColor
        grpbox.Controls("lblModified").Text = ChrW(&H2588) & "  Modified"

        grpbox.Controls("lblUnchanged").ForeColor = ConfigFile.Application.UnchangedRecordColor
        grpbox.Controls("lblUnchanged").Text = ChrW(&H2588) & "  Unchanged"

        formX.Controls.Add(grpbox)

    End Sub

    ''' <summary>
    ''' For each ConstraintX, adds a read-only field chosen by item.Type, usually with a
    ''' right-aligned 75 px caption label before it. Row placement uses the counter n, and every
    ''' handled type advances it, so a check box or picture box still pushes later text rows down.
    ''' Types not matched by the Select add nothing and leave n unchanged. Failures are reported and
    ''' stop building the rest of the list.
    ''' </summary>
    Public Shared Sub BuildFormControlBoxes(ByRef formX As Form, ByVal FormControlX As List(Of ConstraintX))
        Try

            Dim lbl As Label
            Dim mskBox As MaskedTextBox
            Dim lblEdit As Label
            Dim editBox As TextBox
            Dim lblList As Label
            Dim listbox As ListBox
            Dim txtBox As TextBox
            Dim chkX As CheckBox
            Dim picBox As PictureBox
            Dim iWidth As Integer
            Dim iHeight As Integer
            ' n is a Byte, so counting a 256th handled item throws OverflowException. The matching
            ' handler below reports it and stops the loop.
            Dim n As Byte = 0
            Dim ControlHeight As Integer = 23

            For Each item In FormControlX
                Select Case item.Type
                    Case FormControlType.MaskBox
                        lbl = New Label
                        ' The label sits at y = n*23 + 8 and its field at n*23 + 10, so on the
                        ' third row (n = 2) they land at 54 and 56.
                        lbl.Location = New Point(1, (n * ControlHeight) + 8)
                        lbl.ForeColor = ConfigFile.Application.UnchangedRecordColor
                        lbl.Text = item.Name
                        lbl.Name = "lbl" & item.Name
                        lbl.TextAlign = ContentAlignment.MiddleRight
                        lbl.BackColor = Color.Transparent
                        lbl.Width = 75
                        formX.Controls.Add(lbl)

                        mskBox = New MaskedTextBox
                        ' The field starts just right of the 75 px label, at x = 77.
                        mskBox.Location = New Point(lbl.Width + 2, (n * ControlHeight) + 10)
                        mskBox.Name = "msk" & item.Name
                        mskBox.Width = 70
                        mskBox.BackColor = Color.AntiqueWhite
                        mskBox.TextAlign = HorizontalAlignment.Center
                        ' Displays a two-digit, two-digit, four-digit pattern separated by
                        ' slashes. It is read-only, so it only shows values set from code.
                        mskBox.Mask = "00/00/0000"
                        mskBox.ReadOnly = True
                        formX.Controls.Add(mskBox)

                        n += 1

                    Case FormControlType.TextBox

                        lblEdit = New Label
                        lblEdit.Location = New Point(1, (n * ControlHeight) + 8)
                        lblEdit.ForeColor = ConfigFile.Application.UnchangedRecordColor
                        lblEdit.Text = item.Name
                        lblEdit.Name = "lbl" & item.Name
                        lblEdit.TextAlign = ContentAlignment.MiddleRight
                        lblEdit.BackColor = Color.Transparent
                        lblEdit.Width = 75
                        formX.Controls.Add(lblEdit)

                        editBox = New TextBox
                        editBox.Name = "txt" & item.Name
                        ' Same row layout as the masked box: 77 px across, 2 px below the label's
                        ' top.
                        editBox.Location = New Point(lblEdit.Width + 2, (n * ControlHeight) + 10)
                        editBox.Width = 75
                        editBox.ReadOnly = True
                        editBox.BackColor = Color.AntiqueWhite
                        formX.Controls.Add(editBox)

                        n += 1

                    Case FormControlType.ListBox

                        lblList = New Label
                        ' This caption sits 3 px higher than the other label types (offset 5
                        ' instead of 8).
                        lblList.Location = New Point(1, (n * ControlHeight) + 5)
                        lblList.ForeColor = ConfigFile.Application.UnchangedRecordColor
                        lblList.Text = item.Name
                        lblList.Name = "lbl" & item.Name
                        lblList.TextAlign = ContentAlignment.MiddleRight
                        lblList.BackColor = Color.Transparent
                        lblList.Width = 75
                        formX.Controls.Add(lblList)

                        txtBox = New TextBox
                        txtBox.Name = "txt" & item.Name
                        ' x = label X (1) + label width (75) + 2 = 78, for a 100 px read-only box
                        ' that sits beside the list.
                        txtBox.Location = New Point(lblList.Location.X + lblList.Width + 2, (n * ControlHeight) + 10)
                        txtBox.Width = 100
                        txtBox.ReadOnly = True
                        txtBox.BackColor = Color.AntiqueWhite
                        formX.Controls.Add(txtBox)

                        listbox = New ListBox
                        listbox.Name = "lst" & item.Name
                        ' The list box ignores n. It is pinned 198 px left of the form's right
                        ' edge at y = 125, 150 px tall.
                        listbox.Location = New Point(formX.Width - 198, 125)
                        listbox.Width = 100
                        listbox.Height = 150
                        listbox.BackColor = Color.AntiqueWhite
                        formX.Controls.Add(lblList)
                        formX.Controls.Add(listbox)

                        n += 1

                    Case FormControlType.CheckBox

                        chkX = New CheckBox
                        chkX.Name = "chk" & item.Name
                        chkX.Text = item.Name
                        chkX.ForeColor = ConfigFile.Application.UnchangedRecordColor
                        ' Check boxes use their own 15 px stride starting at y = 67 and x = 75,
                        ' but share n with the other types. For example, after two text rows (n =
                        ' 2), the first check box lands at y = 97.
                        chkX.Location = New Point(75, (n * 15) + 67)
                        chkX.Width = 80
                        chkX.Height = 15
                        chkX.BackColor = Color.Transparent
                        ' AutoCheck off means a click does not toggle the box, so its state
                        ' changes only from code.
                        chkX.AutoCheck = False
                        chkX.TextAlign = ContentAlignment.MiddleLeft
                        formX.Controls.Add(chkX)

                        n += 1

                    Case FormControlType.PictureBox
                        picBox = New PictureBox
                        picBox.Name = "pic" & item.Name
                        iHeight = 160
                        ' Keeps a 4:3 shape: 160 * 4 / 3 = 213.33, which CInt rounds to 213,
                        ' giving a 213x160 box.
                        iWidth = CInt(iHeight * 4 / 3)
                        picBox.Size = New Size(iWidth, iHeight)
                        ' Fixed position, independent of n. StretchImage scales any image to the
                        ' 213x160 box.
                        picBox.Location = New Point(365, 85)
                        picBox.BorderStyle = BorderStyle.Fixed3D
                        picBox.SizeMode = PictureBoxSizeMode.StretchImage
                        formX.Controls.Add(picBox)

                        n += 1

                End Select
            Next

        Catch ex As IndexOutOfRangeException
            ' All three handlers report the same way. Controls added before the failure stay on
            ' the form.
            MessageControl.ErrMsgX(ex)
        Catch ex As OverflowException
            MessageControl.ErrMsgX(ex)
        Catch ex As Exception
            MessageControl.ErrMsgX(ex)
        End Try


    End Sub

    ''' <summary>
    ''' Walks every open form's top-level controls and reapplies the current ConfigFile.Application
    ''' colours. Nested controls are reached only for the legend and password panel, by fixed child
    ''' names. Any exception ends the whole pass, but the Finally block still saves the colours.
    ''' </summary>
    Public Shared Sub HandleSystemColorChange()
        Try
            Dim ff As Form, cntrl As Control, mitem As ToolStripMenuItem, subitem As ToolStripItem, statuslabel As Object

            For Each ff In System.Windows.Forms.Application.OpenForms

                For Each cntrl In ff.Controls

                    ' This branch is empty on purpose. Any control whose name contains "txt",
                    ' "btn", "msk" or "lst" anywhere keeps its own colours, for example
                    ' "txtPassword" or "btnBackup".
                    If cntrl.Name.Contains("txt") Or cntrl.Name.Contains("btn") Or cntrl.Name.Contains("msk") Or cntrl.Name.Contains("lst") Then

                    ElseIf cntrl.Name = "lblNotFound" Then
                        ' Only the exact name "lblNotFound" gets the deleted-record colour.
                        cntrl.ForeColor = ConfigFile.Application.DeletedRecordColor

                    ElseIf cntrl.Name.Contains("grpLegend") Then
                        ' Sets each legend label to its own status colour, matching BuildLegend.
                        ' If a label name is missing, the lookup yields Nothing and the
                        ' NullReferenceException ends the pass through the handler below.
                        ff.Controls("grpLegend").Controls("lblAdded").ForeColor = ConfigFile.Application.AddedRecordColor
                        ff.Controls("grpLegend").Controls("lblDeleted").ForeColor = ConfigFile.Application.DeletedRecordColor
                        ff.Controls("grpLegend").Controls("lblModified").ForeColor = ConfigFile.Application.ModifiedRecordColor
                        ff.Controls("grpLegend").Controls("lblUnchanged").ForeColor = ConfigFile.Application.UnchangedRecordColor
                    ElseIf cntrl.Name.Contains("panelPassword") Then
                        ' Reaches the two labels BuildPasswordPanel creates when it is given the
                        ' panel name "Password".
                        ff.Controls("panelPassword").Controls("lblPassword").ForeColor = ConfigFile.Application.UnchangedRecordColor
                        ff.Controls("panelPassword").Controls("lblTitle").ForeColor = ConfigFile.Application.UnchangedRecordColor

                    Else
                        ' Compares full type-name strings, so only an exact MenuStrip matches, not
                        ' a subclass of it.
                        If cntrl.GetType().ToString() = GetType(MenuStrip).ToString() Then

                            ' Recolours top-level menu items and their first-level drop-down
                            ' items. Anything nested deeper is left as is.
                            For Each mitem In CType(cntrl, MenuStrip).Items
                                mitem.ForeColor = ConfigFile.Application.UnchangedRecordColor
                                For Each subitem In mitem.DropDownItems
                                    subitem.ForeColor = ConfigFile.Application.UnchangedRecordColor
                                Next
                            Next

                        ElseIf cntrl.GetType().ToString() = GetType(StatusStrip).ToString() Then

                            ' statuslabel is declared Object, so ForeColor is set late-bound. Only
                            ' exact ToolStripStatusLabel items are recoloured, so the progress bar
                            ' keeps its GreenYellow.
                            For Each statuslabel In CType(cntrl, StatusStrip).Items
                                If statuslabel.GetType() Is GetType(ToolStripStatusLabel) Then

                                    statuslabel.ForeColor = ConfigFile.Application.UnchangedRecordColor
                                End If
                            Next

                        Else
                            ' Every other control, such as labels, check boxes, group boxes and
                            ' grids, takes the unchanged-record colour.
                            cntrl.ForeColor = ConfigFile.Application.UnchangedRecordColor
                            ' Mono's cells do not take the grid's ForeColor.
                            If TypeOf cntrl Is DataGridView Then CType(cntrl, DataGridView).DefaultCellStyle.ForeColor = ConfigFile.Application.UnchangedRecordColor
                        End If
                    End If

                Next

            Next

        Catch ex As Exception
            MessageControl.ErrMsgX(ex)
        Finally
            ' Runs even after a failed pass, so the colours in ConfigFile.Application are
            ' persisted either way.
            SaveColorChange()
        End Try


    End Sub

    ''' <summary>
    ''' Copies the four record-status colours into the matching My.Settings entries, then saves them
    ''' so the next run can load them. Failures are reported, not thrown.
    ''' </summary>
    Public Shared Sub SaveColorChange()
        Try
            My.Settings.DefaultFontColor_Added = ConfigFile.Application.AddedRecordColor
            My.Settings.DefaultFontColor_Deleted = ConfigFile.Application.DeletedRecordColor
            My.Settings.DefaultFontColor_Modified = ConfigFile.Application.ModifiedRecordColor
            My.Settings.DefaultFontColor_Unchanged = ConfigFile.Application.UnchangedRecordColor
            My.Settings.Save()
        Catch ex As Exception

            MessageControl.ErrMsgX(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the chosen file's folder, keeping the trailing separator, by cutting SafeFileName's
    ''' length off the end of FileName. For example, "C:\data\app.mdb" with SafeFileName "app.mdb"
    ''' (7 characters) becomes "C:\data\". On any error it reports and returns Nothing.
    ''' </summary>
    Public Shared Function ReturnPath(ByVal DialogX As OpenFileDialog) As String
        Try
            Dim newFilePath As StringBuilder = New StringBuilder()
            newFilePath.Append(DialogX.FileName)
            newFilePath.Remove(newFilePath.Length - DialogX.SafeFileName.Length, DialogX.SafeFileName.Length)
            Return (newFilePath.ToString)
        Catch ex As Exception
            MessageControl.ErrMsgX(ex)
            Return (Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Replaces the caller's variable with a new list of 18 fixed colours. Because the parameter is
    ''' ByRef, the caller ends up holding the new list, and whatever list it passed in is not
    ''' modified.
    ''' </summary>
    Private Shared Sub SetColorOptions(ByRef listX As List(Of Color))
        Try

            listX = New List(Of Color)

            listX.Add(Color.Magenta)
            listX.Add(Color.DeepPink)
            listX.Add(Color.Red)
            listX.Add(Color.MediumVioletRed)
            listX.Add(Color.Yellow)
            listX.Add(Color.Gold)
            listX.Add(Color.Orange)
            listX.Add(Color.Coral)
            listX.Add(Color.Chartreuse)
            listX.Add(Color.Aquamarine)
            listX.Add(Color.LightSeaGreen)
            listX.Add(Color.ForestGreen)
            listX.Add(Color.LightSkyBlue)
            listX.Add(Color.DeepSkyBlue)
            listX.Add(Color.DodgerBlue)
            listX.Add(Color.CornflowerBlue)
            listX.Add(Color.Violet)
            listX.Add(Color.BlueViolet)

        Catch ex As Exception
            MessageControl.ErrMsgX(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a hidden group box with one radio button per palette colour and two buttons, then
    ''' adds it to the form. OptionX is first overwritten by SetColorOptions, so its incoming
    ''' contents never matter, and afterwards it holds the colours in radio order. Radio names and
    ''' texts come from Color.ToString, for example "radioColor [Magenta]".
    ''' </summary>
    Public Shared Sub BuildColorSelectorGrpBox(ByRef formX As Form, ByRef OptionX As List(Of Color), _
                                                 ByVal GroupBoxNameX As String, ByVal DisplayTitleX As String, _
                                                    ByVal ActionButtonX As String, ByVal HideButtonX As String)

        Try
            Dim i As UInteger
            Dim grp As New GroupBox
            Dim radio As RadioButton
            Dim btnX As Button
            Dim width As UShort = 150
            Dim height As UShort = 18
            Dim btnWidth As UShort = 70
            Dim btnHeight As UShort = 25
            Dim GroupSpacer As UShort = 10

            SetColorOptions(OptionX)

            grp.BackColor = Color.Black
            ' Width is (150 + 10*2.4) * FormResizeRatioX = 174 * ratio. Height is 18 colours * 18
            ' + 25 + 60 = 409, which leaves room for the radio column, the buttons and the
            ' spacing.
            grp.Size = New Size(CInt((width + GroupSpacer * 2.4) * FormResizeRatioX), _
                                (OptionX.Count * height) + btnHeight + (6 * GroupSpacer))
            ' Vertical position is (form height - box height) / 1.4. For example, a 600-high form
            ' gives (600 - 409) / 1.4 = 136.4, so y = 136.
            grp.Location = New Point(CInt(GroupSpacer), CInt((formX.Size.Height - grp.Size.Height) / 1.4))

            grp.FlatStyle = FlatStyle.Popup
            grp.Name = "grp" & GroupBoxNameX
            grp.Font = New Font("Arial Narrow", 12)
            grp.Text = DisplayTitleX
            grp.ForeColor = ConfigFile.Application.UnchangedRecordColor

            For i = 0 To OptionX.Count - 1

                radio = New RadioButton
                radio.Name = "radio" & OptionX(CInt(i)).ToString
                radio.Text = OptionX(CInt(i)).ToString
                radio.Font = New Font("Arial Bold", 9)
                radio.ForeColor = OptionX(CInt(i))
                radio.BackColor = Color.Transparent
                ' Radios start at y = 40 and step by 18, so the 18th one sits at 40 + 17*18 = 346.
                radio.Location = New Point(GroupSpacer, CInt((i * height) + (GroupSpacer * 4)))
                radio.Size = New Size(CInt(width * FormResizeRatioX), CInt(height * FormResizeRatioY))
                grp.Controls.Add(radio)

            Next

            btnX = New Button
            ' btnX.Height here is still the new Button's default height, because Size is only set
            ' on the next line. The button's bottom edge is placed relative to that default, 7 px
            ' above the box bottom.
            btnX.Location = New Point(10, CInt(grp.Height - btnX.Height - (GroupSpacer * 0.7)))
            btnX.Size = New Point(btnWidth, btnHeight)
            btnX.Name = "btn" & ActionButtonX
            btnX.Text = ActionButtonX
            btnX.Font = New Font("Arial", 9)
            btnX.BackColor = Control.DefaultBackColor
            btnX.ForeColor = Control.DefaultForeColor
            btnX.Visible = True
            btnX.Enabled = True
            grp.Controls.Add(btnX)

            btnX = New Button
            ' The second button is placed against the box's right edge, 5 px in, again using the
            ' default width before Size is applied. The "btn" names keep both buttons out of the
            ' recolour pass.
            btnX.Location = New Point(CInt(grp.Width - btnX.Width - (GroupSpacer * 0.5)), CInt(grp.Height - btnX.Height - (GroupSpacer * 0.7)))
            btnX.Size = New Point(btnWidth, btnHeight)
            btnX.Name = "btn" & HideButtonX
            btnX.Text = HideButtonX
            btnX.Font = New Font("Arial", 9)
            btnX.BackColor = Control.DefaultBackColor
            btnX.ForeColor = Control.DefaultForeColor
            btnX.Visible = True
            btnX.Enabled = True
            grp.Controls.Add(btnX)

            ' The box starts hidden, so something else has to make it visible.
            grp.Visible = False

            formX.Controls.Add(grp)

        Catch ex As Exception
            MessageControl.ErrMsgX(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Configures a status strip, label and progress bar that the caller has already created, then
    ''' adds them to the form. Widths follow the form width: the label gets 40% and the bar 53%,
    ''' each times FormResizeRatioX. For example, a 660-wide form with a ratio of 1 gives 264 and
    ''' 350. The bar runs from 0 to 60 and starts hidden.
    ''' </summary>
    Public Shared Sub BuildStatusStrip(ByRef formX As Form, ByRef stripX As StatusStrip, ByRef lblX As ToolStripStatusLabel, ByRef progbarX As ToolStripProgressBar)
        Try

            stripX.Stretch = True
            stripX.Name = "stripX"
            stripX.AutoSize = True
            stripX.BackColor = Color.Transparent
            stripX.SizingGrip = False
            stripX.RenderMode = ToolStripRenderMode.System
            stripX.LayoutStyle = ToolStripLayoutStyle.Flow
            formX.Controls.Add(stripX)

            lblX.Name = "statlblX"
            lblX.AutoSize = False
            ' AutoSize is off so the fixed width holds, and the padded text from SetStatusMessage
            ' cannot resize the label.
            lblX.Size = New Size(CInt(formX.Width * 0.4 * FormResizeRatioX), 20)
            lblX.TextAlign = ContentAlignment.MiddleLeft
            lblX.ForeColor = ConfigFile.Application.UnchangedRecordColor
            stripX.Items.Add(lblX)

            progbarX.Name = "progbarX"
            progbarX.AutoSize = False
            progbarX.Size = New Size(CInt(formX.Width * 0.53 * FormResizeRatioX), 17)
            progbarX.Value = 0
            progbarX.Maximum = 60
            progbarX.Minimum = 0
            progbarX.BackColor = Color.Black
            progbarX.ForeColor = Color.GreenYellow
            progbarX.Style = ProgressBarStyle.Continuous
            progbarX.Dock = DockStyle.Right
            progbarX.Visible = False
            stripX.Items.Add(progbarX)

            ' Sets the first message through SetStatusMessage, which applies the "Status :" prefix
            ' and padding.
            SetStatusMessage(lblX, "Ready.")

        Catch ex As Exception
            MessageControl.ErrMsgX(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Builds a hidden panel with a stretched background image, a masked password box, title and
    ''' caption labels, and two buttons, then adds it to the form. Image.FromFile throws if
    ''' ConfigFile.Application.BackImage cannot be loaded as an image. That failure is reported and
    ''' the panel is never added to the form.
    ''' </summary>
    Public Shared Sub BuildPasswordPanel(ByRef formX As Form, ByRef PanelX As Panel, ByVal DisplayTitleX As String, ByVal PanelXName As String, _
                                         ByVal ActionButtonX As String, ByVal CloseButtonX As String)
        Try
            Dim btnX As Button
            Dim btnWidth As UShort = 70
            Dim btnHeight As UShort = 25
            Dim GroupSpacer As UShort = 10

            PanelX.BorderStyle = BorderStyle.Fixed3D
            PanelX.BackgroundImage = Image.FromFile(ConfigFile.Application.BackImage)
            PanelX.BackgroundImageLayout = ImageLayout.Stretch
            PanelX.BackColor = Color.Transparent

            ' A 250x150 panel, scaled by both resize ratios.
            PanelX.Size = New Size(CInt(250 * FormResizeRatioX), CInt(150 * FormResizeRatioY))

            ' x = (form width - panel width) / 1.4 and y = (form height - panel height) / 2.2. For
            ' a 660x600 form with ratios of 1, that gives 410 / 1.4 = 293 and 450 / 2.2 = 205.
            PanelX.Location = New Point(CInt((formX.Size.Width - PanelX.Size.Width) / 1.4), CInt((formX.Size.Height - PanelX.Size.Height) / 2.2))
            PanelX.Name = "panel" & PanelXName
            PanelX.Text = DisplayTitleX
            PanelX.ForeColor = ConfigFile.Application.UnchangedRecordColor

            Dim txtPassword As New TextBox()
            ' Typed characters show as '*', and MaxLength caps the entry at 20 characters.
            txtPassword.PasswordChar = "*"c
            txtPassword.MaxLength = 20
            txtPassword.Name = "txtPassword"
            txtPassword.Width = CInt(70 * FormResizeRatioX)
            txtPassword.Height = CInt(60 * FormResizeRatioY)
            ' Centres the box vertically and places it at (panel width - box width) / 1.5 across,
            ' right of centre, which leaves room for the caption on its left.
            txtPassword.Location = New Point(CInt((PanelX.Size.Width - txtPassword.Size.Width) / 1.5), CInt((PanelX.Size.Height - txtPassword.Size.Height) / 2))
            PanelX.Controls.Add(txtPassword)

            Dim lblTitle As New Label
            lblTitle.Name = "lblTitle"
            lblTitle.Text = "Database Key Reorder"
            lblTitle.Font = New Font("Arial", 16)
            lblTitle.Tag = lblTitle.Text

            lblTitle.Location = New Point(10, 10)
            lblTitle.AutoSize = True
            lblTitle.BackColor = Color.Transparent
            lblTitle.ForeColor = ConfigFile.Application.UnchangedRecordColor
            lblTitle.Visible = True

            PanelX.Controls.Add(lblTitle)

            Dim lblPassword As New Label
            lblPassword.Name = "lblPassword"
            lblPassword.Text = "Password"
            lblPassword.Tag = lblPassword.Text
            lblPassword.Font = New Font("Arial", 10)

            ' The caption sits 65 px (scaled) left of the password box, on the same y.
            lblPassword.Location = New Point(CInt(txtPassword.Location.X - (65 * FormResizeRatioX)), txtPassword.Location.Y)
            lblPassword.AutoSize = True
            lblPassword.BackColor = Color.Transparent
            lblPassword.ForeColor = ConfigFile.Application.UnchangedRecordColor
            lblPassword.Visible = True

            PanelX.Controls.Add(lblPassword)

            btnX = New Button
            ' The y offset uses the new Button's default height, since Size is set afterwards. The
            ' action button sits 40 px in from the left.
            btnX.Location = New Point(40, CInt(PanelX.Height - btnX.Height - (GroupSpacer * 1.2)))
            btnX.Size = New Point(btnWidth, btnHeight)
            btnX.Name = "btn" & ActionButtonX
            btnX.Text = ActionButtonX
            btnX.BackColor = Control.DefaultBackColor
            btnX.ForeColor = Control.DefaultForeColor
            btnX.Visible = True
            btnX.Enabled = True
            PanelX.Controls.Add(btnX)

            btnX = New Button
            ' Mirrors the action button: panel width minus the default button width minus 40, on
            ' the same row.
            btnX.Location = New Point(PanelX.Width - btnX.Width - 40, CInt(PanelX.Height - btnX.Height - (GroupSpacer * 1.2)))
            btnX.Size = New Point(btnWidth, btnHeight)
            btnX.Name = "btn" & CloseButtonX
            btnX.Text = CloseButtonX
            btnX.BackColor = Control.DefaultBackColor
            btnX.ForeColor = Control.DefaultForeColor
            btnX.Visible = True
            btnX.Enabled = True
            PanelX.Controls.Add(btnX)

            PanelX.Visible = False
            formX.Controls.Add(PanelX)


        Catch ex As Exception
            MessageControl.ErrMsgX(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the Startup menu, drawn by RenderX, and joins each item to its Startup handler. Item names
    ''' equal their texts, since handlers look items up by name.
    ''' </summary>
    Public Shared Sub BuildMenuStrip(ByRef formX As Form, ByRef menuX As MenuStrip)
        Try
            ' Throws InvalidCastException unless formX is a Startup. The handler reports it and no
            ' menu is added.
            Dim StartupX As Startup = CType(formX, Startup)
            Dim MenuItemX As ToolStripMenuItem

            MenuItemX = New ToolStripMenuItem("Database") With {.Name = "Database"}
            ' The arguments are text, image (none), click handler and item name. The name repeats
            ' the text so handlers can find items by name.
            MenuItemX.DropDownItems.Add(New ToolStripMenuItem("Data Path", Nothing, AddressOf StartupX.btnDataPathClick, "Data Path"))
            MenuItemX.DropDownItems.Add(New ToolStripMenuItem("Get Database", Nothing, AddressOf StartupX.btnGetDatabaseClick, "Get Database"))
            MenuItemX.DropDownItems.Add(New ToolStripMenuItem("Backup", Nothing, AddressOf StartupX.btnBackupClick, "Backup"))
            MenuItemX.DropDownItems.Add(New ToolStripMenuItem("Restore", Nothing, AddressOf StartupX.btnRestoreClick, "Restore"))
            menuX.Items.Add(MenuItemX)

            MenuItemX = New ToolStripMenuItem("Reports") With {.Name = "Reports"}
            MenuItemX.DropDownItems.Add(New ToolStripMenuItem("Report Schema", Nothing, AddressOf StartupX.btnReportSchemaClick, "Report Schema"))
            MenuItemX.DropDownItems.Add(New ToolStripMenuItem("View Text Reports", Nothing, AddressOf StartupX.btnViewTextReportsClick, "View Text Reports"))
            MenuItemX.DropDownItems.Add(New ToolStripMenuItem("View XML Reports", Nothing, AddressOf StartupX.btnViewXMLReportsClick, "View XML Reports"))
            ' CheckOnClick makes each click flip the item's Checked state.
            MenuItemX.DropDownItems.Add(New ToolStripMenuItem("Enable XML", Nothing, AddressOf StartupX.btnEnableXMLClick, "Enable XML") With {.CheckOnClick = True})
            menuX.Items.Add(MenuItemX)

            MenuItemX = New ToolStripMenuItem("Options") With {.Name = "Options"}
            MenuItemX.DropDownItems.Add(New ToolStripMenuItem("Background Image", Nothing, AddressOf StartupX.btnBackgroundImageClick, "Background Image"))
            ' "Background Image" and "Startup Image" share one handler and differ only in their
            ' text and name.
            MenuItemX.DropDownItems.Add(New ToolStripMenuItem("Startup Image", Nothing, AddressOf StartupX.btnBackgroundImageClick, "Startup Image"))
            MenuItemX.DropDownItems.Add(New ToolStripMenuItem("Form Icon", Nothing, AddressOf StartupX.btnFormIconClick, "Form Icon"))
            ' "&&" shows a literal ampersand in the text, while the item name keeps a single "&".
            MenuItemX.DropDownItems.Add(New ToolStripMenuItem("Grid && Label Color", Nothing, AddressOf StartupX.btnHideClick, "Grid & Label Color"))
            MenuItemX.DropDownItems.Add(New ToolStripMenuItem("Database Key Reorder", Nothing, AddressOf StartupX.btnCancelClick, "Database Key Reorder"))
            menuX.Items.Add(MenuItemX)

            MenuItemX = New ToolStripMenuItem("Help") With {.Name = "Help"}
            MenuItemX.DropDownItems.Add(New ToolStripMenuItem("Contents", Nothing, AddressOf StartupX.btnContentsClick, "Contents"))
            MenuItemX.DropDownItems.Add(New ToolStripMenuItem("About", Nothing, AddressOf StartupX.btnAboutClick, "About"))
            menuX.Items.Add(MenuItemX)

            menuX.Name = "menustripX"
            menuX.Renderer = New RenderX
            menuX.BackColor = Color.Black
            ' Only the top-level items are coloured here. HandleSystemColorChange later also
            ' recolours their drop-down items.
            For Each MenuItemX In menuX.Items
                MenuItemX.ForeColor = ConfigFile.Application.UnchangedRecordColor
            Next
            ' Setting MainMenuStrip makes this strip the form's main menu before it is added as a
            ' control.
            formX.MainMenuStrip = menuX
            formX.Controls.Add(menuX)
        Catch ex As Exception
            MessageControl.ErrMsgX(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the label text to "Status :  " plus the message, right-padded with spaces to at least
    ''' 40 characters. For example, "Ready." gives 10 + 6 = 16 characters plus 24 spaces. Longer
    ''' messages get no padding because Math.Max floors the count at 0.
    ''' </summary>
    Public Shared Sub SetStatusMessage(ByRef lblX As ToolStripStatusLabel, ByVal stringX As String)
        Dim strX As New StringBuilder
        strX.Append("Status :  ")
        strX.Append(stringX)
        lblX.Text = strX.Append(Microsoft.VisualBasic.ChrW(32), Math.Max(0, 40 - strX.Length)).ToString
    End Sub

    ''' <summary>
    ''' Returns the longest string length, capped at 15. For example, {"Save", "Refresh Records
    ''' Now"} gives 4, then 15, because 19 exceeds the cap. An empty list returns 0. Once the cap is
    ''' reached, later shorter strings do not lower it.
    ''' </summary>
    Private Shared Function GetButtonWidth(ByVal ParamArray ButtonAssignment() As String) As Byte
        Try
            Dim stringX As String
            Dim WidthX As Byte = 0

            For Each stringX In ButtonAssignment
                If stringX.Length > 15 Then
                    WidthX = 15
                ElseIf stringX.Length > WidthX Then : WidthX = CByte(stringX.Length)
                End If
            Next

            Return WidthX

        Catch ex As Exception
            MessageControl.ErrMsgX(ex)
        End Try
    End Function

    ''' <summary>
    ''' Maps a length to a button width: below 11 gives 85, 11 to 15 gives 105, and 16 or more gives
    ''' 115. With GetButtonWidth capping lengths at 15, BuildButtons gets 85 or 105.
    ''' </summary>
    Private Shared Function SetButtonWidth(ByVal LengthX As Byte) As SByte
        Try
            If LengthX < 11 Then : Return CSByte(85)
            ElseIf LengthX < 16 Then
                Return CSByte(105)
            End If
            Return CSByte(115)
        Catch ex As Exception
            MessageControl.ErrMsgX(ex)
        End Try
    End Function

    ''' <summary>
    ''' Adds a right-aligned column of equal-width buttons near the form's bottom, 30 px apart, all
    ''' disabled. One width, chosen from the longest name, fits every button. For example, a 660x600
    ''' form with three short names gives width 85, left = 660 - 85 - 22 = 553, top = 600 - (3*30 +
    ''' 79) = 431, and buttons at y = 431, 461 and 491.
    ''' </summary>
    Public Shared Sub BuildButtons(ByVal formX As Form, ByVal ButtonNames As String())
        Try
            Dim btn As Button
            Dim ButtonSpace As Integer = 0
            Dim BtnLeft As Integer
            Dim BtnTop As Integer
            Dim BtnWidth As SByte
            BtnWidth = SetButtonWidth(GetButtonWidth(ButtonNames))

            BtnLeft = formX.Width - BtnWidth - 22
            ' The block's top moves up 30 px for each extra button, so the last button's position
            ' stays fixed relative to the form's bottom.
            BtnTop = formX.Height - ((ButtonNames.Length * 30) + 79)

            For Each item As String In ButtonNames
                btn = New Button
                btn.Location = New Point(BtnLeft, BtnTop + (ButtonSpace * 30))
                btn.Size = New Size(BtnWidth, 25)
                btn.Name = "btn" & item
                btn.Text = item
                btn.BackColor = Control.DefaultBackColor
                btn.ForeColor = Control.DefaultForeColor
                btn.Visible = True
                ' Buttons start disabled, so they stay inert until other code enables them.
                btn.Enabled = False
                formX.Controls.Add(btn)
                ButtonSpace += 1
            Next
        Catch ex As IndexOutOfRangeException
            MessageControl.ErrMsgX(ex)
        Catch ex As OverflowException
            MessageControl.ErrMsgX(ex)
        Catch ex As Exception
            MessageControl.ErrMsgX(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Creates a read-only, full-row-select grid of fixed size at (10, 176) and binds it through a
    ''' new BindingSource to one table of the DataSet. That new source replaces the caller's
    ''' BindingX variable. Any failure is reported and Nothing is returned, so callers must handle a
    ''' missing grid.
    ''' </summary>
    Public Shared Function BuildAndBindDataGridView(ByRef formX As ParentFormX, ByVal DatasetX As DataSet, ByVal TableNameX As String, ByRef BindingX As BindingSource, ByVal GridNameX As String) As DataGridView
        Try
            Dim GridX As DataGridView
            GridX = New DataGridView
            With GridX
                .Name = GridNameX
                .Width = 630
                .Height = 325
                .Location = New Point(10, 176)

                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .AllowUserToOrderColumns = False
                .AllowUserToResizeColumns = False
                .AllowUserToResizeRows = False
                ' AutoGenerateColumns creates one column per table column when the data source is
                ' set at the end of this method.
                .AutoGenerateColumns = True
                .ScrollBars = ScrollBars.Vertical

                .BorderStyle = BorderStyle.Fixed3D

                .ColumnHeadersHeight = CInt(18 * FormResizeRatioY)
                .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
                .DefaultCellStyle.BackColor = Color.Black
                .DefaultCellStyle.SelectionForeColor = Color.Black
                .DefaultCellStyle.SelectionBackColor = Color.AntiqueWhite

                .DefaultCellStyle.Font = New Font("Arial Narrow", 10, FontStyle.Regular, GraphicsUnit.Point, 0)
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                ' Cells can be edited only from code, and ReadOnly below blocks even that unless
                ' it is lifted.
                .EditMode = DataGridViewEditMode.EditProgrammatically
                Try
                    .EditingPanel.Enabled = False
                Catch ex As NotImplementedException
                    ' Mono's DataGridView has no editing panel; the grid is read-only either way.
                End Try
                .EnableHeadersVisualStyles = False
                .ForeColor = ConfigFile.Application.UnchangedRecordColor
                ' Mono's cells do not take the grid's ForeColor.
                .DefaultCellStyle.ForeColor = ConfigFile.Application.UnchangedRecordColor
                .GridColor = Color.Black
                .MultiSelect = False
                .ShowEditingIcon = False
                .ReadOnly = True

                .RowTemplate.Height = CInt(20 * FormResizeRatioY)
                .RowHeadersVisible = False
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect

                .CellBorderStyle = DataGridViewCellBorderStyle.SunkenVertical
                .ColumnHeadersDefaultCellStyle.Font = New Font("Arial Narrow", 8, FontStyle.Regular, GraphicsUnit.Point, 0)

                ' Because BindingX is ByRef, the caller receives this new source and can use it to
                ' navigate or sort the grid.
                BindingX = New BindingSource
                BindingX.DataSource = DatasetX
                BindingX.DataMember = TableNameX
                ' The sort applies only when binding the form's primary table while a secondary
                ' binding exists and is not this source. And evaluates every operand here.
                If TableNameX = formX.PrimaryTableName And Not formX.bindSecondary Is Nothing And formX.bindSecondary IsNot BindingX Then

                    If TypeOf formX Is ChildformX Then
                        ' Only a ChildformX supplies a default sort order. Other ParentFormX forms
                        ' keep the view's natural order.
                        BindingX.Sort = CType(formX, ChildformX).DefaultViewSortOrder
                    End If

                End If

                ' Mono fills a grid's columns only once it has a BindingContext; this is the form's.
                .BindingContext = formX.BindingContext
                ' The DataSource is set last, after the BindingContext, so the generated columns
                ' and rows pick up the styles set above.
                .DataSource = BindingX
            End With

            Return (GridX)
        Catch ex As IndexOutOfRangeException
            MessageControl.ErrMsgX(ex)
            Return (Nothing)
        Catch ex As OverflowException
            MessageControl.ErrMsgX(ex)
            Return (Nothing)
        Catch ex As Exception
            MessageControl.ErrMsgX(ex)
            Return (Nothing)
        End Try

    End Function

    ''' <summary>
    ''' Searches the table's DefaultView, so rows are in view order, for the first row whose
    ''' ColumnNameX value equals KeyValueX. On a match it returns True and leaves that view index in
    ''' RowX, which the caller can use to select the grid row. With no match, RowX ends past the
    ''' last index. Any exception, such as a DBNull or non-numeric value, returns False without a
    ''' message, and an empty table also gives False.
    ''' </summary>
    Public Shared Function GetGridRow(ByRef RowX As UInteger, ByVal TableX As DataTable, ByVal KeyValueX As UInteger, ByVal ColumnNameX As String) As Boolean
        GetGridRow = False
        Try
            For RowX = 0 To TableX.Rows.Count - 1
                ' CUInt converts the cell value for the comparison, so a negative or non-numeric
                ' key throws and becomes a False result.
                If KeyValueX = CUInt(TableX.DefaultView(CInt(RowX))(ColumnNameX)) Then
                    Return (True)
                End If
            Next
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Sub ResetDataGridViewColorStatus(ByRef gridX As DataGridView, ByVal RowListX As List(Of UInteger))
        'changes all grid text colors to the Unchanged record color to signify an Unchanged record
        Try
            For i As Integer = 0 To gridX.Rows.Count - 1
                ' A row's DefaultCellStyle takes precedence over the grid's DefaultCellStyle, so
                ' clearing each row to the unchanged colour removes any added, deleted or modified
                ' colour set on it earlier.
                gridX.Rows(i).DefaultCellStyle.ForeColor = ConfigFile.Application.UnchangedRecordColor
            Next
        Catch ex As IndexOutOfRangeException
            MessageControl.ErrMsgX(ex)
        Catch ex As OverflowException
            MessageControl.ErrMsgX(ex)
        Catch ex As Exception
            MessageControl.ErrMsgX(ex)
        End Try
    End Sub

End Class

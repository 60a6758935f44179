' Provides a search dialog over a DataTable's DefaultView for a navigator control. The constructor
' stores the owner form, navigator, table and column names, adds the buttons, then calls
' BuildSearchBox to add a text box, a hidden not-found label, one radio button per column name and
' two option check boxes. Clicking Search passes the navigator's current index to Search and
' writes the returned row index back to NavX.CurrentIndex. A miss shows the label, and
' BlinkingTextTimer toggles its text between empty and the text kept in its Tag until a later hit
' or a click on the label. A second timer loads the configured background image once, after a
' delay.
Partial Public Class SearchBoxX
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' The constructor later looks up controls named btnSearch and btnClose, which it expects
	''' FormControl.BuildButtons to create from these names.
	''' </summary>
	Public SearchBoxButtonNames() As String = {"Search", "Close"}
	''' <summary>
	''' Search refills this on each run with the columns whose radio button is checked. All radio
	''' buttons share this form as their container, so at most one is checked and the list holds
	''' zero or one name.
	''' </summary>
	Public SearchColumnsChecked As New List(Of String)
	Public CriteriaX As String
	Public SearchX As List(Of String)
	Public formX As Form
	Public TableX As DataTable
	Public NavX As NameSpaceX.NavControlX
	Public WithEvents BlinkingTextTimer As Timer
	Public WithEvents TimerX As New Timer()

	Public Sub New(ByRef formX As Form, ByVal NavX As NameSpaceX.NavControlX, ByVal TableX As DataTable, ByVal SearchX As List(Of String))

		Me.formX = formX
		Me.NavX = NavX
		Me.TableX = TableX
		Me.SearchX = SearchX
		Me.TopMost = True
		Me.Visible = False
		Me.MaximizeBox = False
		Me.MinimumSize = New System.Drawing.Point(240, 200)
		Me.Text = formX.Name & " Search"
		Me.Icon = New System.Drawing.Icon(ConfigFile.Application.AppIcon)
		Me.Size = New System.Drawing.Size(260, 200)
		Me.BackColor = Color.Black
		Me.Name = "frm" & TableX.TableName & "Search"
		Me.Text = TableX.TableName & " Search"
		Me.ForeColor = ConfigFile.Application.UnchangedRecordColor
		'form add buttons
		FormControl.BuildButtons(Me, SearchBoxButtonNames)
		Me.Controls("btnClose").Enabled = True
		' Shifts the button 10 pixels right and 20 pixels up from where BuildButtons placed it.
		Me.Controls("btnClose").Location = New System.Drawing.Point(Me.Controls("btnClose").Location.X + 10, Me.Controls("btnClose").Location.Y - 20) 'move button
		Me.CancelButton = Me.Controls("btnClose")

		Me.Controls("btnSearch").Enabled = True
		Me.Controls("btnSearch").Location = New System.Drawing.Point(Me.Controls("btnSearch").Location.X + 10, Me.Controls("btnSearch").Location.Y - 20) 'move button

		'handlers
		AddHandler Me.Controls("btnSearch").Click, AddressOf Me.btnSearchClick
		AddHandler Me.Controls("btnClose").Click, AddressOf Me.btnCloseClick

		'Blinking Error Message
		Me.BlinkingTextTimer = New Timer
		Me.BlinkingTextTimer.Interval = 400
		AddHandler Me.BlinkingTextTimer.Tick, AddressOf BlinkingTextTimer_Tick

		' Must run before the next handler is attached, because lblNotFound exists only after
		' BuildSearchBox adds it. Without it, Controls("lblNotFound") is Nothing and AddHandler
		' throws.
		BuildSearchBox(formX, SearchX)

		AddHandler Me.Controls("lblNotFound").Click, AddressOf StopBlinkingTextTimer 'dismisses message timer

		Me.BackgroundImageLayout = Windows.Forms.ImageLayout.Stretch
		Me.Visible = True

		' The image loads only when one other than the blank image is configured, and only after
		' BackgroundLoadDelay milliseconds, so the form shows first.
		If ConfigFile.Application.BackImage <> ConfigFile.Application.BackgroundPath & My.Settings.BlankImage Then
			TimerX.Interval = My.Settings.BackgroundLoadDelay
			TimerX.Start()
		End If

		FormResize.ResizeForm(Me, Main.FormResizeRatioX, Main.FormResizeRatioX)

	End Sub

	''' <summary>
	''' Restores the full text from the label's Tag so a click never leaves it blank mid-blink; the
	''' label itself stays visible.
	''' </summary>
	Private Sub StopBlinkingTextTimer(ByVal sender As Object, ByVal e As EventArgs)
		If Me.Controls("lblNotFound") IsNot Nothing Then
			BlinkingTextTimer.Stop()
			Me.Controls("lblNotFound").Text = Me.Controls("lblNotFound").Tag
		End If
	End Sub

	''' <summary>
	''' The timer's Tag starts as Nothing, which compares as not True, so the first tick blanks the
	''' text. At a 400 ms interval the label is blank for 400 ms and shown for 400 ms.
	''' </summary>
	Private Sub BlinkingTextTimer_Tick(ByVal sender As Object, ByVal e As EventArgs)		'message blinking timer
		If Me.Controls("lblNotFound") IsNot Nothing Then
			If BlinkingTextTimer.Tag = True Then
				Me.Controls("lblNotFound").Text = Me.Controls("lblNotFound").Tag
				BlinkingTextTimer.Tag = False
			Else
				Me.Controls("lblNotFound").Text = String.Empty
				BlinkingTextTimer.Tag = True
			End If
		End If
	End Sub

	Public Sub BuildSearchBox(ByRef formX As Form, ByVal SearchX As List(Of String))
		Const SearchX_TextOffsetX As Byte = 10
		Const SearchX_TextOffsetY As Byte = 10
		Try
			Dim NewTextBox As New TextBox
			NewTextBox.Name = "txtboxSearch"
			NewTextBox.Location = New System.Drawing.Point(SearchX_TextOffsetX, SearchX_TextOffsetY)
			NewTextBox.Width = 237
			NewTextBox.Height = 60
			Me.Controls.Add(NewTextBox)

			Dim NewLabelNotFound As New Label
			NewLabelNotFound.Name = "lblNotFound"
			NewLabelNotFound.Text = "Record Not Found!"
			NewLabelNotFound.Tag = NewLabelNotFound.Text
			' With offsets of 10, the label sits at (130, 110), below the first few radio buttons.
			NewLabelNotFound.Location = New System.Drawing.Point(SearchX_TextOffsetX + 120, SearchX_TextOffsetY + 100)
			NewLabelNotFound.AutoSize = True
			NewLabelNotFound.BackColor = Color.Transparent
			NewLabelNotFound.ForeColor = ConfigFile.Application.DeletedRecordColor
			NewLabelNotFound.Visible = False
			Me.Controls.Add(NewLabelNotFound)

			' With an empty column list the bound -1 cannot convert to UInt32, so the loop throws
			' and the Catch skips the check boxes and form settings below.
			For I As UInt32 = 0 To SearchX.Count - 1
				Dim NewRadioButton As New RadioButton
				NewRadioButton.BackColor = Color.Transparent
				NewRadioButton.Name = "radio" & SearchX(I)
				NewRadioButton.Text = SearchX(I)
				NewRadioButton.AutoSize = True
				' Each button sits 19 pixels below the previous one; for example, the third (I =
				' 2) is at y = 10 + 30 + 38 = 78.
				NewRadioButton.Location = New System.Drawing.Point(SearchX_TextOffsetX, SearchX_TextOffsetY + 30 + (19 * I))
				Me.Controls.Add(NewRadioButton)
			Next

			Dim chkExactMatchOnly As New CheckBox
			' Placed from the form's bottom-right corner, 20 pixels above Search From Current.
			chkExactMatchOnly.Location = New System.Drawing.Point(Me.Width - chkExactMatchOnly.Width - 40, Me.Height - chkExactMatchOnly.Height - 45)
			chkExactMatchOnly.Size = New System.Drawing.Point(130, 18)
			chkExactMatchOnly.Name = "chkExactMatchOnly"
			chkExactMatchOnly.Text = "Exact Match Only"
			chkExactMatchOnly.BackColor = Color.Transparent
			chkExactMatchOnly.ForeColor = ConfigFile.Application.UnchangedRecordColor
			chkExactMatchOnly.Visible = True
			chkExactMatchOnly.Enabled = True
			Me.Controls.Add(chkExactMatchOnly)

			Dim chkSearchFromCurrent As New CheckBox
			chkSearchFromCurrent.Location = New System.Drawing.Point(Me.Width - chkSearchFromCurrent.Width - 40, Me.Height - chkSearchFromCurrent.Height - 25)
			chkSearchFromCurrent.Size = New System.Drawing.Point(130, 18)
			chkSearchFromCurrent.Name = "chkSearchFromCurrent"
			chkSearchFromCurrent.Text = "Search From Current"
			chkSearchFromCurrent.BackColor = Color.Transparent
			chkSearchFromCurrent.ForeColor = ConfigFile.Application.UnchangedRecordColor
			chkSearchFromCurrent.Visible = True
			chkSearchFromCurrent.Enabled = True
			Me.Controls.Add(chkSearchFromCurrent)

			'form resets
			Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle
			Me.StartPosition = FormStartPosition.Manual
			Me.MinimizeBox = False
			Me.MaximizeBox = False
			' Escape keeps closing the form through btnClose, as the constructor set.
			Me.CancelButton = Me.Controls("btnClose")
			' For example, an owner at x = 100 with width 850 puts this form at x = 100 + 500 - 40
			' = 560, and 15 pixels below the owner's top.
			Me.Location = New System.Drawing.Point(formX.Location.X + formX.Size.Width / 1.7 - 40, formX.Location.Y + 15)

		Catch ex As Exception
			NameSpaceX.MessageControl.ErrMsgX(ex, "", True)
		End Try
	End Sub

	''' <summary>
	''' Scans DefaultView rows in order and returns the index of the first row where a checked
	''' column matches the text. Both sides are lowercased, so matching ignores case.
	''' </summary>
	Public Function Search(ByVal TableX As DataTable, ByVal searchX As List(Of String), ByVal CurrentIndex As UInt32) As UInt32
		Try
			Dim RecordIndexX As UInt32
			CriteriaX = Me.Controls("txtboxSearch").Text
			SearchColumnsChecked.Clear()
			For Each stringX As String In searchX
				If CType(Me.Controls("radio" & stringX), RadioButton).Checked = True Then SearchColumnsChecked.Add(stringX)
			Next

			RecordIndexX = 0
			' Starting one past the current row lets repeated searches step to the next match.
			' There is no wraparound, so rows before the current one are skipped.
			If CType(Me.Controls("chkSearchFromCurrent"), CheckBox).Checked = True Then RecordIndexX = CurrentIndex + 1

			Dim RecordFoundX As Boolean = False
			' If no radio button is checked, the inner loop never runs and every row counts as a
			' miss. For a substring match, criteria "ann" hits a value of "Joanne".
			While RecordIndexX < TableX.DefaultView.Count And RecordFoundX = False
				For Each ColumnX As String In SearchColumnsChecked
					If CType(Me.Controls("chkExactMatchOnly"), CheckBox).Checked = True Then
						If TableX.DefaultView.Item(RecordIndexX)(ColumnX).ToString.ToLower = CriteriaX.ToLower Then RecordFoundX = True
					Else
						If TableX.DefaultView.Item(RecordIndexX)(ColumnX).ToString.ToLower.Contains(CriteriaX.ToLower) Then RecordFoundX = True
					End If
					If RecordFoundX = True Then Exit For
				Next
				' The index advances only on a miss, so after the loop it still points at the
				' matching row.
				If RecordFoundX = False Then RecordIndexX += 1
			End While

			' On a miss the last row's index is returned; for example, 5 rows gives 4, and
			' btnSearchClick moves the navigator there.
			If RecordFoundX = False Then
				Me.Controls("lblNotFound").Visible = True
				BlinkingTextTimer.Enabled = True
				BlinkingTextTimer.Start()
				' An empty view gives -1 here, which overflows UInt32; the Catch then keeps the
				' current record.
				Return TableX.DefaultView.Count - 1
			Else
				Me.Controls("lblNotFound").Visible = False
				BlinkingTextTimer.Stop()
				BlinkingTextTimer.Enabled = False
				Return RecordIndexX
			End If

		Catch ex As Exception
			NameSpaceX.MessageControl.ErrMsgX(ex, "", True)
			' An error leaves the navigator on the current record.
			Return CurrentIndex
		End Try
	End Function

	'Main back Image
	Public Sub TimerHandler(ByVal sender As Object, ByVal e As EventArgs) Handles TimerX.Tick
		' Finally stops the one-shot timer even when loading the image fails, so the load is tried
		' only once.
		Try
			Me.BackgroundImageLayout = Windows.Forms.ImageLayout.Stretch
			If ConfigFile.Application.BackImage <> ConfigFile.Application.BackgroundPath & My.Settings.BlankImage Then Me.BackgroundImage = Image.FromFile(ConfigFile.Application.BackImage)
		Catch ex As Exception
			NameSpaceX.MessageControl.ErrMsgX(ex, "", True)
		Finally
			TimerX.Stop()
		End Try
	End Sub

	' An enabled timer outlives its form, so both stop when the form closes.
	Private Sub SearchBoxX_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
		BlinkingTextTimer.Stop()
		TimerX.Stop()
	End Sub

	'button handler - closes Form
	Public Sub btnCloseClick(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			' Detaches the blink handler before Close and Dispose, so a pending tick does not
			' reach the disposed label.
			RemoveHandler BlinkingTextTimer.Tick, AddressOf BlinkingTextTimer_Tick
			Me.Close()
			Me.Dispose()
		Catch ex As Exception
			NameSpaceX.MessageControl.ErrMsgX(ex, "", True)
		End Try
	End Sub

	Public Sub btnSearchClick(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			' The returned index goes straight to the navigator, whether it is a match, the last
			' row after a miss, or the unchanged index after an error.
			NavX.CurrentIndex = Search(TableX, SearchX, NavX.CurrentIndex)
		Catch ex As Exception
			NameSpaceX.MessageControl.ErrMsgX(ex, "", True)
		End Try
	End Sub

End Class

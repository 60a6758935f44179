Namespace NameSpaceX

    ''' <summary>
    ''' Record navigator: first, previous, position box with the total, next and last. It walks a
    ''' String() or the DefaultView of a DataTable, so positions follow the view's sort.
    ''' </summary>
    Public Class NavControlX
        Inherits UserControl

        ''' <summary>
        ''' Move and All give the step sizes that AssignNavX stores: 1 record for Previous and Next,
        ''' and 14 for the outer buttons by default.
        ''' </summary>
        Public Enum CommandButtonsX
            Move = 1
            All = 14
        End Enum

        ''' <summary>
        ''' Raised on every CurrentIndex assignment. That includes AssignNavX and an Enter on text
        ''' that is not a number.
        ''' </summary>
        Public Event TextBoxChange()
        ''' <summary>
        ''' Raised only from ViewListChanged, so a String() source never raises it.
        ''' </summary>
        Public Event TotalRecordsChange()

        Private SourceX As Object
        Private StepX As Integer = 1
        Private PageX As Integer = 14
        Private mCurrentIndex As Integer = 0
        Private mTotalRecords As Integer = 0
        ''' <summary>
        ''' This is Nothing for a String() source, so an array's count stays as it was read in
        ''' AssignNavX.
        ''' </summary>
        Private WithEvents ViewX As DataView
        Private WithEvents btnFirstX As New Button With {.Text = "<<", .Name = "btnFirstX"}
        Private WithEvents btnPreviousX As New Button With {.Text = "<", .Name = "btnPreviousX"}
        Private WithEvents txtPositionX As New TextBox With {.Name = "txtPositionX", .TextAlign = HorizontalAlignment.Center}
        Private lblTotalX As New Label With {.Name = "lblTotalX", .TextAlign = ContentAlignment.MiddleLeft}
        Private WithEvents btnNextX As New Button With {.Text = ">", .Name = "btnNextX"}
        Private WithEvents btnLastX As New Button With {.Text = ">>", .Name = "btnLastX"}

        Public Sub New()
            Me.Size = New Size(300, 30)
            Me.BackColor = Color.Transparent
            ' The controls are laid out left to right with a 2 px gap: 40 wide buttons at 0, 42,
            ' 208 and 250, the box at 84 and the label at 146. The last one ends at 290, inside
            ' the 300 width.
            Dim LeftX As Integer = 0
            For Each ControlX As Control In New Control() {btnFirstX, btnPreviousX, txtPositionX, lblTotalX, btnNextX, btnLastX}
                ControlX.Size = New Size(If(TypeOf ControlX Is Button, 40, 60), 24)
                If TypeOf ControlX Is Button Then ControlX.BackColor = Control.DefaultBackColor
                ControlX.Location = New Point(LeftX, 3)
                LeftX += ControlX.Width + 2
                Me.Controls.Add(ControlX)
            Next
            lblTotalX.ForeColor = ConfigFile.Application.UnchangedRecordColor
        End Sub

        ''' <summary>
        ''' sourceX is a String() or a DataTable. stepX moves Previous and Next, pageX the outer
        ''' buttons; typedX lets the user type a position.
        ''' </summary>
        Public Sub AssignNavX(ByVal sourceX As Object, ByVal stepX As CommandButtonsX, ByVal pageX As CommandButtonsX, ByVal typedX As Boolean)
            Try
                Me.SourceX = sourceX
                Me.StepX = stepX
                Me.PageX = pageX
                ' Assigning the WithEvents field moves the ListChanged handler to the new view.
                ' Count and order then follow DefaultView's filter and sort.
                ViewX = If(TypeOf sourceX Is DataTable, CType(sourceX, DataTable).DefaultView, Nothing)
                txtPositionX.ReadOnly = Not typedX
                ' The total must be set before CurrentIndex, because the setter clamps against
                ' LastIndex.
                mTotalRecords = CountX()
                CurrentIndex = 0
            Catch ex As Exception
                MessageControl.ErrMsgX(ex, "", True)
            End Try
        End Sub

        Private Function CountX() As Integer
            If ViewX IsNot Nothing Then Return ViewX.Count
            If TypeOf SourceX Is String() Then Return CType(SourceX, String()).Length
            Return 0
        End Function

        Public ReadOnly Property TotalRecords As Integer
            Get
                Return mTotalRecords
            End Get
        End Property

        ''' <summary>
        ''' Gives 0 when there are no records, so clamping on an empty source always lands on index
        ''' 0.
        ''' </summary>
        Public ReadOnly Property LastIndex As Integer
            Get
                Return Math.Max(0, mTotalRecords - 1)
            End Get
        End Property

        ''' <summary>
        ''' Kept within the source; every assignment raises TextBoxChange, also to the same value.
        ''' </summary>
        Public Property CurrentIndex As Integer
            Get
                Return mCurrentIndex
            End Get
            Set(ByVal value As Integer)
                ' With 5 records, 7 clamps to 4 and shows "5", and -3 clamps to 0. With 0 records
                ' the box shows "0".
                mCurrentIndex = Math.Max(0, Math.Min(value, LastIndex))
                txtPositionX.Text = If(mTotalRecords = 0, "0", CStr(mCurrentIndex + 1))
                lblTotalX.Text = "of " & mTotalRecords
                RaiseEvent TextBoxChange()
            End Set
        End Property

        Private Sub btnFirstClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnFirstX.Click
            ' With 20 as the index and PageX 14 this gives 6. So the outer buttons reach the ends
            ' only when they are within PageX.
            CurrentIndex -= PageX
        End Sub

        Private Sub btnPreviousClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnPreviousX.Click
            CurrentIndex -= StepX
        End Sub

        Private Sub btnNextClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnNextX.Click
            CurrentIndex += StepX
        End Sub

        Private Sub btnLastClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnLastX.Click
            CurrentIndex += PageX
        End Sub

        ' A typed position is taken on Enter; anything that is not a position is put back.
        Private Sub txtPositionKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtPositionX.KeyDown
            If e.KeyCode <> Keys.Enter Then Return
            ' The key is handled here, so the text box itself never receives the Enter.
            e.SuppressKeyPress = True
            If IsNumeric(txtPositionX.Text) Then
                ' IsNumeric accepts text such as "2.6", which CInt rounds to 3, giving index 2.
                ' Out-of-range numbers are clamped by the setter.
                CurrentIndex = CInt(txtPositionX.Text) - 1
            Else
                ' Assigning the current value rewrites the box with the real position and still
                ' raises TextBoxChange.
                CurrentIndex = CurrentIndex
            End If
        End Sub

        Private Sub ViewListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles ViewX.ListChanged
            ' ListChanged also fires for edits and sorts. Only a change in the count is acted on.
            If CountX() = mTotalRecords Then Return
            mTotalRecords = CountX()
            ' The field is set directly, so the position box keeps its old text and TextBoxChange
            ' is not raised. For example, 10 records at index 9 with one deleted gives 9 records
            ' at index 8.
            If mCurrentIndex > LastIndex Then mCurrentIndex = LastIndex
            lblTotalX.Text = "of " & mTotalRecords
            RaiseEvent TotalRecordsChange()
        End Sub

    End Class

End Namespace

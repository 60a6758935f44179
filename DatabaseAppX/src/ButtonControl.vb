Imports NameSpaceX.MessageControl

''' <summary>
''' The parent buttons of a table form (the PrimaryButtons setting: Edit, Add, Delete, Save,
''' Cancel, Search), their handlers and which of them can act in each state.
''' </summary>
Public Class ButtonControl

    Public Enum ButtonCollectionState
        EditsNotAllowed
        EditsAllowed
        UnCommittedChanges
        Add
        AddWithUnCommittedChanges
    End Enum

    ''' <summary>
    ''' The Edit, Add, Delete, Save and Cancel handlers set this value on their normal path and then
    ''' call SetButtonStatuses, so the enabled buttons follow it.
    ''' </summary>
    Public ButtonStateX As ButtonCollectionState = ButtonCollectionState.EditsNotAllowed
    ' The state an Add started from, so Cancel can return to it.
    Private StateBeforeAddX As ButtonCollectionState = ButtonCollectionState.EditsNotAllowed

    ''' <summary>
    ''' Each button is found by its name; if one is missing, the lookup gives Nothing and the
    ''' handlers attached before it stay attached.
    ''' </summary>
    Public Sub AddButtonHandlers(ByVal formX As ParentFormX)
        Try
            AddHandler formX.Controls("btnEdit").Click, AddressOf btnEditClick
            AddHandler formX.Controls("btnAdd").Click, AddressOf btnAddClick
            AddHandler formX.Controls("btnDelete").Click, AddressOf btnDeleteClick
            AddHandler formX.Controls("btnSave").Click, AddressOf btnSaveClick
            AddHandler formX.Controls("btnCancel").Click, AddressOf btnCancelClick
            AddHandler formX.Controls("btnSearch").Click, AddressOf btnSearchClick
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub

    Public Sub SetButtonStatuses(ByVal formX As ParentFormX)
        Try
            ' For example, UnCommittedChanges enables Add, Delete, Save, Cancel and Search, while
            ' Add enables only Save, Cancel and Search.
            Dim Adding As Boolean = (ButtonStateX = ButtonCollectionState.Add Or ButtonStateX = ButtonCollectionState.AddWithUnCommittedChanges)
            formX.Controls("btnEdit").Enabled = (ButtonStateX = ButtonCollectionState.EditsNotAllowed Or ButtonStateX = ButtonCollectionState.EditsAllowed)
            formX.Controls("btnAdd").Enabled = Not Adding
            formX.Controls("btnDelete").Enabled = (ButtonStateX = ButtonCollectionState.EditsAllowed Or ButtonStateX = ButtonCollectionState.UnCommittedChanges)
            ' Save and Cancel only while something waits to be saved or added.
            formX.Controls("btnSave").Enabled = (ButtonStateX = ButtonCollectionState.UnCommittedChanges Or Adding)
            ' Cancel copies Save's result, so this line must come after Save is set.
            formX.Controls("btnCancel").Enabled = formX.Controls("btnSave").Enabled
            formX.Controls("btnSearch").Enabled = True
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' Stacks the parent buttons from PointX downward, 30 pixels apart as BuildButtons spaces them.
    ''' </summary>
    Public Sub MoveParentButtons(ByVal formX As ParentFormX, ByVal PointX As Point)
        Try
            ' Each button is named "btn" plus its entry, and entry i sits 30 × i below PointX; for
            ' example, the third entry (i = 2) sits at PointX.Y + 60.
            For i As Integer = 0 To formX.ParentButtonNames.Length - 1
                formX.Controls("btn" & formX.ParentButtonNames(i)).Location = New Point(PointX.X, PointX.Y + (i * 30))
            Next
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub

    ' Unlocks or locks the inputs with the handlers that record edits.
    Private Sub LockInputs(ByVal formX As ParentFormX, ByVal LockX As Boolean)
        ' Locking removes the edit-recording handlers and unlocking adds them. The choice is
        ' passed as the text "Remove" or "Add".
        Dim ConditionX As String = If(LockX, "Remove", "Add")
        formX.ControlInputs.SetControlLocks(formX, LockX, formX.ConstraintsX)
        formX.ControlInputs.KeyHandlers(formX, formX.ConstraintsX, ConditionX)
        formX.ControlInputs.CheckHandlers(formX, formX.ConstraintsX, ConditionX)
        formX.ControlInputs.ListBoxHandlers(formX, formX.ConstraintsX, ConditionX)
    End Sub

    Public Sub btnEditClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim formX As ParentFormX = CType(CType(sender, Control).FindForm, ParentFormX)
            ' Edit is enabled only in EditsNotAllowed and EditsAllowed, so a click switches
            ' between those two states.
            If ButtonStateX = ButtonCollectionState.EditsNotAllowed Then
                ButtonStateX = ButtonCollectionState.EditsAllowed
                LockInputs(formX, False)
            Else
                ButtonStateX = ButtonCollectionState.EditsNotAllowed
                LockInputs(formX, True)
            End If
            SetButtonStatuses(formX)
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub

    Public Sub btnAddClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim formX As ParentFormX = CType(CType(sender, Control).FindForm, ParentFormX)
            ' Add is disabled in both Add states, so the state saved here comes from outside an
            ' Add.
            StateBeforeAddX = ButtonStateX
            ' For example, pending edits (UnCommittedChanges) lead to AddWithUnCommittedChanges,
            ' and either edit state leads to Add.
            ButtonStateX = If(ButtonStateX = ButtonCollectionState.UnCommittedChanges, ButtonCollectionState.AddWithUnCommittedChanges, ButtonCollectionState.Add)
            ' The inputs are cleared and unlocked directly, without LockInputs, so no
            ' edit-recording handlers are attached for the new record.
            formX.ControlInputs.ClearInputControls(formX, Main.SNLDataSet, formX.ConstraintsX)
            formX.ControlInputs.SetControlLocks(formX, False, formX.ConstraintsX)
            ' A child form shows its parent grid, whose click copies the parent's values.
            If TypeOf formX Is ChildformX Then CType(formX, ChildformX).btnGridHandler(sender, e)
            SetButtonStatuses(formX)
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub

    Public Sub btnDeleteClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim formX As ParentFormX = CType(CType(sender, Control).FindForm, ParentFormX)
            ' Rows are recorded by their position in the navigator. A second Delete on the same
            ' row adds nothing, but it still sets the state below.
            If Not formX.TableStateX.DeletedRowList.Contains(CUInt(formX.NavX.CurrentIndex)) Then
                formX.TableStateX.DeletedRowList.Add(CUInt(formX.NavX.CurrentIndex))
                ' An edited row that is then deleted counts once, as deleted.
                formX.TableStateX.ModifiedRowList.Remove(CUInt(formX.NavX.CurrentIndex))
                ' The grid row at the same index is colored, which takes grid order to match the
                ' navigator's index.
                formX.gridPrimary.Rows(formX.NavX.CurrentIndex).DefaultCellStyle.ForeColor = ConfigFile.Application.DeletedRecordColor
            End If
            ButtonStateX = ButtonCollectionState.UnCommittedChanges
            SetButtonStatuses(formX)
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub

    Public Sub btnSaveClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim formX As ParentFormX = CType(CType(sender, Control).FindForm, ParentFormX)
            Dim TableX As DataTable = Main.SNLDataSet.Tables(formX.PrimaryTableName)
            ' This is read before validation and before the state changes, because the state is
            ' reset later and the navigation after saving depends on this value.
            Dim Added As Boolean = (ButtonStateX = ButtonCollectionState.Add Or ButtonStateX = ButtonCollectionState.AddWithUnCommittedChanges)
            ' On failed validation the state and the inputs stay as they are, so the user can
            ' correct them and save again.
            If Not DataValidation.ValidateUserInput(formX, formX.ConstraintsX, TableX) Then Exit Sub
            If Added Then
                If Not Data.AddDataTableRow(TableX, formX.PrimaryTablePrimaryKeyName, formX.TableStateX, formX, formX.ConstraintsX) Then Exit Sub
                ' The new row is last in Rows but may sit elsewhere in a sorted view. It is found
                ' by reference; for example, if it lands at view position 3, then 3 is recorded.
                Dim NewRowX As DataRow = TableX.Rows(TableX.Rows.Count - 1)
                For i As Integer = 0 To TableX.DefaultView.Count - 1
                    If TableX.DefaultView(i).Row Is NewRowX Then formX.TableStateX.AddedRowList.Add(CUInt(i))
                Next
            End If
            ' Rows are taken first, since each Delete moves the positions after it.
            Dim DeletedRowsX As New List(Of DataRow)
            ' The recorded positions are resolved through the current DefaultView, so they name
            ' the rows that stand at those positions now.
            For Each IndexX As UInt32 In formX.TableStateX.DeletedRowList
                DeletedRowsX.Add(TableX.DefaultView(CInt(IndexX)).Row)
            Next
            For Each RowX As DataRow In DeletedRowsX
                RowX.Delete()
            Next
            formX.TableStateX.DisplayState()
            ' Written on the worker, waited for as ParentFormX.StartWorker waits.
            While AppThreads.workerX.IsBusy
                Application.DoEvents()
            End While
            ' The arguments are in the same order as the parameters of Data.UpdateDatabase.
            Dim ArgsX As New ArrayList From {ConfigFile.Connection.ConnectionString, Main.SNLDataSet, formX.PrimaryTableName, formX.PrimaryTableSQLSelect}
            ' Each known job handler is removed, which does nothing if it was not attached, and
            ' then only the database update is attached, so exactly one job runs.
            RemoveHandler AppThreads.workerX.DoWork, AddressOf AppThreads.DoWorkGetTables
            RemoveHandler AppThreads.workerX.DoWork, AddressOf AppThreads.DoWorkReportCompleteSchema
            RemoveHandler AppThreads.workerX.DoWork, AddressOf AppThreads.DoWorkReorderKeys
            RemoveHandler AppThreads.workerX.DoWork, AddressOf AppThreads.DoWorkUpdateDatabase
            AddHandler AppThreads.workerX.DoWork, AddressOf AppThreads.DoWorkUpdateDatabase
            AppThreads.HoldBindings(True)
            AppThreads.workerX.RunWorkerAsync(ArgsX)
            ' The steps after this loop need the write to be finished; DoEvents keeps the form
            ' responsive while it waits.
            While AppThreads.workerX.IsBusy
                Application.DoEvents()
            End While
            FormControl.ResetDataGridViewColorStatus(formX.gridPrimary, Nothing)
            ' After a save the form returns to read-only: the state is reset, the inputs are
            ' locked and the handlers are removed.
            ButtonStateX = ButtonCollectionState.EditsNotAllowed
            LockInputs(formX, True)
            SetButtonStatuses(formX)
            If TypeOf formX Is ChildformX Then
                ' They look for btnSave: the first finds the saved record, the second its grid.
                If Added Then formX.btnChangeSortHandler(sender, e)
                CType(formX, ChildformX).btnGridHandler(sender, e)
            ElseIf Added Then
                ' A plain form selects the last navigator position after an Add.
                formX.NavX.CurrentIndex = formX.NavX.LastIndex
            End If
            ' The controls show the saved record.
            formX.NavX.CurrentIndex = formX.NavX.CurrentIndex
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub

    Public Sub btnCancelClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim formX As ParentFormX = CType(CType(sender, Control).FindForm, ParentFormX)
            ' Cancelling an Add only restores the earlier state. Pending edits and deletes from
            ' before the Add stay listed.
            If ButtonStateX = ButtonCollectionState.Add Or ButtonStateX = ButtonCollectionState.AddWithUnCommittedChanges Then
                ButtonStateX = StateBeforeAddX
            Else
                ' Delete only lists rows, and DataRow.Delete runs only on Save, so clearing the
                ' list undoes deletes. Modified rows are rejected back to their loaded values.
                Data.RejectTableChanges(Main.SNLDataSet.Tables(formX.PrimaryTableName), DataRowState.Modified)
                formX.TableStateX.ModifiedRowList.Clear()
                formX.TableStateX.DeletedRowList.Clear()
                FormControl.ResetDataGridViewColorStatus(formX.gridPrimary, Nothing)
                ButtonStateX = ButtonCollectionState.EditsNotAllowed
            End If
            ' The inputs unlock if the state is not EditsNotAllowed. For example, cancelling an
            ' Add started from EditsAllowed leaves them editable.
            LockInputs(formX, ButtonStateX = ButtonCollectionState.EditsNotAllowed)
            SetButtonStatuses(formX)
            If TypeOf formX Is ChildformX Then CType(formX, ChildformX).btnGridHandler(sender, e)
            ' The controls show the record again.
            formX.NavX.CurrentIndex = formX.NavX.CurrentIndex
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub

    Public Sub btnSearchClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim formX As ParentFormX = CType(CType(sender, Control).FindForm, ParentFormX)
            ' A closed search form is disposed, so a new one is built. Otherwise the existing one
            ' is shown again with its state kept.
            If formX.SearchTable Is Nothing OrElse formX.SearchTable.IsDisposed Then
                formX.SearchTable = New SearchBoxX(formX, formX.NavX, Main.SNLDataSet.Tables(formX.PrimaryTableName), formX.SearchColumnsX)
            Else
                formX.SearchTable.Visible = True
                formX.SearchTable.BringToFront()
            End If
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub

End Class

Option Explicit On
Imports System.Data.OleDb
Imports NameSpaceX
Imports NameSpaceX.MessageControl
Imports DatabaseAppX.AppThreads
Imports DatabaseAppX.Reporting
Imports DatabaseAppX.DataValidation
Imports DatabaseAppX.Main


Public Class Data
    ''' <summary>
    ''' This flag spans calls. The first empty required text field found in UpdateDataTableRow only
    ''' sets it, and the next one throws ConstraintException. It is cleared after every
    ''' UpdateDatabase attempt and after RejectTableChanges.
    ''' </summary>
    Private Shared NullFieldFound As Boolean = False

    Public Sub CopyFile(ByVal SrcPath As String, ByVal SrcName As String, _
        ByVal DestPath As String, ByVal DestName As String, ByVal progbarX As ToolStripProgressBar)
        Dim mySource As IO.FileStream = Nothing
        Dim myDestination As IO.FileStream = Nothing
        Dim SourceName As String
        Dim DestinationName As String
        Dim i As Int64
        Dim counterX As Int64
        Try
            ' The names are joined by plain concatenation, so each path must end with a separator.
            SourceName = SrcPath & SrcName
            DestinationName = DestPath & DestName
            ' FileMode.Open requires the source file to exist. FileMode.Create overwrites an
            ' existing destination.
            mySource = New IO.FileStream(SourceName, IO.FileMode.Open)
            myDestination = New IO.FileStream(DestinationName, _
                IO.FileMode.Create)

            'Copy the file one byte at a time
            counterX = mySource.Length - 1

            For i = 0 To counterX
                myDestination.WriteByte(CByte(mySource.ReadByte))
                'update the progressbar and doevents every 1024 counts
                If i Mod 1024 = 0 Then
                    ' Percent of bytes copied. For example, with 10,241 bytes, counterX is 10,240,
                    ' and i = 5,120 gives 50. The bar updates only on multiples of 1024, so it may
                    ' stop short of 100.
                    progbarX.Value = Math.Round(CDbl(i * 100 / counterX))
                    ' DoEvents lets the form repaint the bar while the copy runs in this loop.
                    Application.DoEvents()
                End If
            Next

        Catch ex As Exception
            ErrMsgX(ex, "", True)
        Finally
            If mySource IsNot Nothing Then mySource.Close()
            If myDestination IsNot Nothing Then myDestination.Close()
        End Try

    End Sub
    Public Shared Sub GetTablesAndMetaData(ByRef datasetX As DataSet, ByVal PrimaryTableName As String, _
            ByRef TableNameSQLCommands As Dictionary(Of String, String), ByVal RequestList As Dictionary(Of String, String), _
            ByVal AutoIncrementList As List(Of String))
        Dim GettingRequest As Boolean = False
        Try
            'erases the list of used table names in previous dataset
            CounterX = 0
            ' TableNameSQLCommands is passed ByRef. After this call the caller sees only the
            ' tables loaded by this call.
            TableNameSQLCommands.Clear()

            'fill the list field with requested table names
            For Each pair In RequestList
                'if the table isn't in our dataset, then add it to the list
                If datasetX.Tables(pair.Key.ToString) Is Nothing Then
                    'for each table in request, add its name
                    'and select command
                    TableNameSQLCommands.Add(pair.Key.ToString, pair.Value.ToString)
                    ' When every requested table is already loaded, loading, relations and
                    ' constraint output are skipped. The XML schema is still written.
                    GettingRequest = True
                Else
                    'if the table is in the dataset, don't add add it the list
                    'this could langerly happen to the primary table.
                    TableNameSQLCommands.Remove(pair.Key)
                End If
            Next

            If GettingRequest Then
                'fill the dataset tables according to the
                'putting the datatables in the class dataset for our use
                GetDataTables(ConfigFile.Connection.ConnectionString, datasetX, _
                    TableNameSQLCommands)

                'build data relations
                BuildDataSetConstraints()
                CounterX += 1
                workerX.ReportProgress(CounterX)

                'fill the dataset schema
                FillDataSetSchema(ConfigFile.Connection.ConnectionString, _
                    datasetX, TableNameSQLCommands)
                CounterX += 1
                workerX.ReportProgress(CounterX)

                For Each item In AutoIncrementList
                    SetAutoIncrement(datasetX.Tables(item), False)
                    CounterX += 1
                    workerX.ReportProgress(CounterX)
                Next

                'display dataset table relations
                DisplayTableRelations(datasetX, ConfigFile.Application.DbConstraintsFileName)
                CounterX += 1
                workerX.ReportProgress(CounterX)

                'display dataset table constraints
                For Each pair In RequestList
                    DisplayTableConstraints(datasetX.Tables( _
                        pair.Key.ToString), ConfigFile.Application.DbConstraintsFileName)
                    CounterX += 1
                    workerX.ReportProgress(CounterX)
                Next
            End If

            DisplayXMLSchema(datasetX, ConfigFile.Application.XMLSchemaFileName)
            CounterX += 1
            workerX.ReportProgress(CounterX)

        Catch ex As Exception
            ErrMsgX(ex, "", True)
        Finally

        End Try
    End Sub
    Public Shared Sub GetDataTables(ByVal ConnectionStringX As String, ByRef DatasetX As DataSet, _
                                    ByVal TableNameCollectionX As Dictionary(Of String, String))
        Try
            Using DbConnection As New OleDbConnection(ConnectionStringX)
                DbConnection.Open()
                For Each pair In TableNameCollectionX
                    'check if this table has been setup
                    'except for primary table, other tables should not exist
                    If DatasetX.Tables.Contains(pair.Key) = False Then
                        Dim Adapter As New OleDbDataAdapter(pair.Value, DbConnection)
                        'fill data set with table
                        Adapter.Fill(DatasetX, pair.Key)
                        Adapter.Dispose()
                    End If
                    ' Progress advances even for tables that were skipped.
                    CounterX += 1
                    workerX.ReportProgress(CounterX)
                Next

            End Using
        Catch ex As IndexOutOfRangeException
            ErrMsgX(ex, "GetDataTable IndexOutOfRangeException : ", True)
        Catch ex As OleDbException
            ' An exclusive-lock error is rethrown so that it leaves this method and is reported by
            ' the caller's handler.
            If ex.Message.Contains("already opened exclusively by another user") Then
                Throw New System.Exception(ex.Message)
            Else
                ErrMsgX(ex, "", True)
            End If
        Catch ex As OverflowException
            ErrMsgX(ex, "", True)
        Catch ex As Exception
            ErrMsgX(ex, "", True)

        Finally

        End Try

    End Sub

    Public Shared Sub UpdateDatabase(ByVal ConnStringX As String, ByRef datasetX As DataSet, _
                                     ByVal TableNameX As String, ByVal CommandStringX As String)

        'Database connection and adapter objects
        Dim DbConnection As New OleDbConnection
        Dim DbAdapter As New OleDbDataAdapter
        Dim DbCmdBuilder As New OleDbCommandBuilder(DbAdapter)

        Dim RowsAffectedCounter As Integer = 0
        Dim RowsChangedCounter As Integer = 0
        Dim ChangesTable As DataTable = Nothing

        'Database transactional object
        Dim trx As OleDbTransaction = Nothing

        'Database transaction command objects
        Dim DeleteCommand As New OleDbCommand
        Dim InsertCommand As New OleDbCommand
        Dim UpdateCommand As New OleDbCommand

        Try

            If datasetX.Tables(TableNameX).HasErrors Then
                'table has errors. do something
                'build message
                Dim MessageSB As New Text.StringBuilder
                MessageSB.Insert(0, TableNameX & " has errors!" & vbNewLine)
                Dim datarowArray() = datasetX.Tables(TableNameX).GetErrors
                For Each item In datarowArray
                    MessageSB.AppendLine("DataRow(" & item(0).ToString & _
                        ") has unhandled errors!" & vbNewLine)
                Next
                MessageSB.AppendLine("Correct errors and retry or back out and quit.")
                Throw New System.Exception(MessageSB.ToString)
            End If

            'checkout if the dataset has changes
            If datasetX.HasChanges = False Then
                Throw New System.Exception("DataSet does not have changes as it should. No action taken.")
            End If

            'create connection
            'the connection object must be proactively created
            'as the adapter will not create it
            DbConnection = New OleDbConnection(ConnStringX)

            'create a database adapter according to what
            'a particular usage.
            'this creates the database adapter for the entire table
            DbAdapter = New OleDbDataAdapter(CommandStringX, ConnStringX)

            'assign a selectcommand
            DbAdapter.SelectCommand = New OleDbCommand(CommandStringX, DbConnection)

            'build additional database adapter commands using adapter
            'schemas and data relations
            'reset the database command builder
            'to prevent setting all values in where clause
            'all changed values will be set with the commands 
            'generated by the command builder
            DbCmdBuilder = New OleDbCommandBuilder(DbAdapter)
            ' With SetAllValues off, the generated update command sets only the columns that
            ' changed. The builder also needs a primary key or unique column in the select result
            ' to build update and delete commands. Without one it throws InvalidOperationException
            ' before trx exists, which the first handler reports without a rollback.
            DbCmdBuilder.SetAllValues = False
            DbAdapter.InsertCommand = DbCmdBuilder.GetInsertCommand
            DbAdapter.UpdateCommand = DbCmdBuilder.GetUpdateCommand
            DbAdapter.DeleteCommand = DbCmdBuilder.GetDeleteCommand

            'checkout to see if any of the adapter commands are nothing
            If DbAdapter.InsertCommand Is Nothing Or _
                DbAdapter.UpdateCommand Is Nothing Or _
                DbAdapter.DeleteCommand Is Nothing Then
                'one of more adapter commands are nothing
                'This is very scary. Do not allow.

                Dim MessageSB As New Text.StringBuilder
                MessageSB.AppendLine("At least one adapter command is nothing. Undetermined whether database will accept changes." & vbNewLine)
                MessageSB.AppendFormat("Insert Command  :   {0}{1}{1}", DbAdapter.InsertCommand.CommandText, vbNewLine)
                MessageSB.AppendFormat("Update Command  :   {0}{1}{1}", DbAdapter.UpdateCommand.CommandText, vbNewLine)
                MessageSB.AppendFormat("Delete Command  :   {0}{1}{1}", DbAdapter.DeleteCommand.CommandText, vbNewLine)
                Throw New System.Exception(MessageSB.ToString)
            End If

            'declare all locals with database connections and transactions 
            'inside the using block.
            Using DbConnection
                'Open the connection
                DbConnection.Open()
                'get changes
                ChangesTable = datasetX.Tables(TableNameX).GetChanges

                ' This table itself must hold changes, because GetChanges returns Nothing when it
                ' has none. The HasChanges check above looks at the whole dataset, not at this
                ' table.
                RowsChangedCounter = ChangesTable.Rows.Count

                'begin transaction for updating databases
                trx = DbConnection.BeginTransaction()

                'define the transaction database commands
                'with tranactions
                DeleteCommand = DbCmdBuilder.GetDeleteCommand
                InsertCommand = DbCmdBuilder.GetInsertCommand
                UpdateCommand = DbCmdBuilder.GetUpdateCommand

                'inject the transaction trx into the
                'command objects so the database knows
                'the commands are part of the same
                'transaction
                DeleteCommand.Transaction = trx
                InsertCommand.Transaction = trx
                UpdateCommand.Transaction = trx

                'Update the commands
                'make sure that our number of listed rows affected
                'is the same as the number of rows changed.
                RowsAffectedCounter = DbAdapter.Update(ChangesTable)
                ' Every changed row must be matched by exactly one affected database row. Any
                ' other count goes to the InvalidOperationException handler, which rolls back the
                ' transaction and rejects the local edits.
                If RowsAffectedCounter = RowsChangedCounter Then
                    'commit the transactional commands
                    trx.Commit()
                    'accept the changes in our dataset table
                    datasetX.Tables(TableNameX).AcceptChanges()
                Else
                    'numbers don't match and can result
                    'in unpredictable data and conditions
                    Throw New System.InvalidOperationException( _
                        "Number of records updated is not equal to number of changed records.")
                End If
            End Using
        Catch ex As InvalidOperationException
            'exception should be raised from the code
            'we just wrote above.
            'or
            'Lets check to see if a dataset exception was raised
            If trx Is Nothing Then
                ErrMsgX(ex, "Transaction error has ocurred and unable to correct.", True)
            Else
                ' Both the database and the local table are returned to their last saved state.
                ' The user's unsaved edits in this table are discarded. End Using has already
                ' closed the connection, and closing it rolled the transaction back.
                If DbConnection.State = ConnectionState.Open Then trx.Rollback()
                datasetX.Tables(TableNameX).RejectChanges()
                ErrMsgX(ex, "Transaction error has ocurred and no changes have been made.", True)
            End If
        Catch ex As System.Data.DBConcurrencyException
            ErrMsgX(ex, "", True)
        Catch ex As IndexOutOfRangeException
            ErrMsgX(ex, "", True)
        Catch ex As OleDbException
            ErrMsgX(ex, "", True)
        Catch ex As OverflowException
            ErrMsgX(ex, "", True)
        Catch ex As Exception
            ErrMsgX(ex, "", False)

        Finally
            DbAdapter.Dispose()
            DbCmdBuilder.Dispose()
            If trx IsNot Nothing Then trx.Dispose()

            NullFieldFound = False
        End Try
    End Sub

    Public Shared Function AddDataTableRow(ByRef tableX As DataTable, ByVal KeyNameX As String, _
            ByVal TableStateX As TableState, ByVal formX As Form, _
            ByVal FormControlX As List(Of ConstraintX)) As Boolean

        Dim datarowx As DataRow

        Try
            ' The function returns True unless one of the handlers runs. When a handler runs, the
            ' row has not been added.
            AddDataTableRow = True


            'add row to datatable
            datarowx = tableX.NewRow

            'loops through the list with 
            'the information we need from all
            'table related fields in the form
            For Each constraintx In FormControlX
                'we are only looking for controls in the form 
                'with values and that have relationships to columns 
                'in the table
                If constraintx.KeyName Is Nothing And tableX.Columns.Contains(constraintx.Name) Then

                    'For all table, .Adds values whose keys are The Primary key
                    'must be excluded, wherever the key stands in the list,
                    'as this will trigger violations as Dataset table
                    'PK will already be figured out in other parts of the dataset
                    If constraintx.Name = KeyNameX Then
                        'Do nothing. skip Primary key
                    ElseIf constraintx.Type = FormControlType.MaskBox And _
                        tableX.Columns(constraintx.Name).DataType.Name = "DateTime" Then
                        ' An empty or unparsable date text fails the conversion to DateTime. That
                        ' lands in the ArgumentException handler and the function returns False.
                        datarowx(constraintx.Name) = Trim(formX.Controls("msk" & constraintx.Name).Text)
                    ElseIf constraintx.Type = FormControlType.TextBox Then

                        'only non empty values are added
                        If Not Trim(formX.Controls("txt" & constraintx.Name).Text) = String.Empty Then
                            datarowx(constraintx.Name) = Trim(formX.Controls("txt" & constraintx.Name).Text)
                        End If

                    ElseIf constraintx.Type = FormControlType.CheckBox Then

                        datarowx(constraintx.Name) = CType(formX.Controls("chk" & constraintx.Name), CheckBox).Checked

                    ElseIf constraintx.Type = FormControlType.ListBox Then
                        ' A list box with no table and Key name is the same as the 
                        ' Forms' name
                        If Not Trim(formX.Controls("lst" & constraintx.Name).Text) = String.Empty Then
                            datarowx(constraintx.Name) = Trim(formX.Controls("lst" & constraintx.Name).Text)
                        End If
                    ElseIf constraintx.Type = FormControlType.PictureBox Then
                        'Do nothing
                        'pictures are not directly attached to the 
                        'data table
                    Else
                        'Throw an error as filter should have been applied
                        Throw New System.Exception("Unexpected and unhandled control!")

                    End If
                ElseIf constraintx.Type = FormControlType.ListBox Then

                    'in this case, listboxes are listboxes
                    '(must have a key name in order to show previous
                    'value and allow changes within the current 
                    'table or table/form/control)

                    'pictures are not attached to tables directly
                    'we only worry about text boxes and listboxes 
                    'here                

                    datarowx(constraintx.KeyName) = _
                        FindForeignKey(SNLDataSet.Tables(constraintx.Table), _
                        formX.Controls("txt" & constraintx.Name).Text, _
                        constraintx.Name, constraintx.KeyName)

                Else
                    'Throw an error as filter should have been applied
                    If constraintx.Restriction.UserEdit Then
                        Throw New System.Exception("Control is user editable." & vbNewLine & _
                            "Unhandled " & constraintx.Name & " control!")

                    End If
                End If
            Next

            'add datarow to datatable
            tableX.Rows.Add(datarowx)

        Catch ex As ArgumentException
            ErrMsgX(ex, "", True)
            AddDataTableRow = False
            Return AddDataTableRow
        Catch ex As System.Data.ConstraintException
            ErrMsgX(ex, "", True)
            AddDataTableRow = False
            Return AddDataTableRow
        Catch ex As System.Data.DataException
            ErrMsgX(ex, "", True)
            AddDataTableRow = False
            Return AddDataTableRow
        Catch ex As IndexOutOfRangeException
            ErrMsgX(ex, "", True)
            AddDataTableRow = False
            Return AddDataTableRow
        Catch ex As OverflowException
            ErrMsgX(ex, "", True)
            AddDataTableRow = False
            Return AddDataTableRow
        Catch ex As Exception
            ErrMsgX(ex, "", True)
            AddDataTableRow = False
            Return AddDataTableRow
        Finally

        End Try
    End Function

    Public Shared Sub UpdateDataTableRow(ByVal formX As Form, _
         ByVal FormControlX As List(Of ConstraintX), ByRef tableX As DataTable, ByVal RowX As Integer)

        Try
            'updates this row. regardless. exceptions will be thrown in the sub 
            'when errors occur
            For Each constraintx In FormControlX
                'we are only looking for controls in the form 
                'with values and that have relationships to columns 
                'in the table
                If constraintx.KeyName Is Nothing Then
                    If constraintx.Type = FormControlType.MaskBox Then
                        ' An empty mask leaves the stored value unchanged.
                        If String.IsNullOrEmpty(formX.Controls("msk" & constraintx.Name).Text) Then
                            'do nothing
                            'we will not make changes that are behind the scenes
                        Else
                            tableX.DefaultView(RowX)(constraintx.Name) = _
                                formX.Controls("msk" & constraintx.Name).Text
                        End If
                    ElseIf constraintx.Type = FormControlType.TextBox Then

                        'if its added automatically, don't update it.
                        If Not constraintx.Restriction.Auto Then
                            ' A Min of 0 marks an optional field, so empty text clears the cell to
                            ' DBNull.
                            If (constraintx.Restriction.Min = 0) And String.IsNullOrEmpty(formX.Controls("txt" & constraintx.Name).Text) Then
                                'this field may be empty.
                                'Not accounting for nullable condition but do not have to 
                                'because if its not nullable, cell should have a value
                                tableX.DefaultView(RowX)(constraintx.Name) = System.DBNull.Value

                            ElseIf tableX.Columns(constraintx.Name).DataType.ToString = "System.Int32" And _
                                Not String.IsNullOrEmpty(formX.Controls("txt" & constraintx.Name).Text) Then
                                ' Val parses only the leading number. For example, "12abc" stores
                                ' 12 and "abc" stores 0.
                                tableX.DefaultView(RowX)(constraintx.Name) = Val(formX.Controls("txt" & constraintx.Name).Text)
                            ElseIf tableX.Columns(constraintx.Name).DataType.ToString = "System.String" And _
                                Not String.IsNullOrEmpty(formX.Controls("txt" & constraintx.Name).Text) Then
                                tableX.DefaultView(RowX)(constraintx.Name) = formX.Controls("txt" & constraintx.Name).Text
                            Else

                                ' A second strike: this branch is reached for an empty field with
                                ' a nonzero Min, or for a column that is neither Int32 nor String.
                                ' The stored value is copied back into the control before the
                                ' exception.
                                If NullFieldFound Then
                                    'in this case, the null field is a required field
                                    formX.Controls("txt" & constraintx.Name).Text = CStr(tableX.DefaultView(RowX)(constraintx.Name))
                                    'reset null field
                                    NullFieldFound = False
                                    Throw New System.Data.ConstraintException( _
                                        "Txt field has a requirement not to be empty.")
                                End If
                                'mark the null field
                                NullFieldFound = True

                            End If
                        End If
                    ElseIf constraintx.Type = FormControlType.CheckBox Then

                        tableX.DefaultView(RowX)(constraintx.Name) = CType(formX.Controls("chk" & constraintx.Name), CheckBox).Checked
                    End If
                ElseIf constraintx.Type = FormControlType.ListBox Then
                    'in this case, listboxes are listboxes
                    '(must have a key name in order to show previous
                    'value and allow changes within the current 
                    'table or table/form/control)

                    'pictures are not attached to tables directly
                    'we only worry about text boxes and listboxes 
                    'here                

                    'every row of a table must
                    'have a value if it is a key.
                    If String.IsNullOrEmpty(tableX.DefaultView(RowX)(constraintx.KeyName).ToString) Then
                        Throw New System.Exception( _
                            "Local data table has unexpected null value!")

                    End If
                    tableX.DefaultView(RowX)(constraintx.KeyName) = _
                        FindForeignKey(SNLDataSet.Tables(constraintx.Table), _
                        formX.Controls("txt" & constraintx.Name).Text, _
                        constraintx.Name, constraintx.KeyName)

                End If
            Next
        Catch ex As IndexOutOfRangeException
            ErrMsgX(ex, "", True)

        Catch ex As OleDbException
            ErrMsgX(ex, "", True)
        Catch ex As ConstraintException
            ErrMsgX(ex, "", True)
        Catch ex As OverflowException
            ErrMsgX(ex, "", True)

        Catch ex As Exception
            ErrMsgX(ex, "", True)
        Finally

        End Try

    End Sub

    Public Shared Function FindForeignKey(ByVal tableX As DataTable, ByVal ValueX As String, _
            ByVal ValueXColumnName As String, ByVal KeyColumnNameX As String) As UInteger
        'Finds the foreign key of the ValueX
        'by iterating through the datatable according to the 
        'Kind of provided table, value and valuelistcolumnname
        'Then gets the keycolumname value from the matched row
        'and returns it as a uinteger value
        Dim i As Integer

        Try
            'Check to see if the value to be controlled is a foreign key value 
            'by setting the corresponding foreign key value to the foreign id or uinteger
            For i = 0 To tableX.DefaultView.Count - 1
                'cycle through all rows until we find a match
                If ValueX = tableX.DefaultView(i)(ValueXColumnName).ToString Then
                    'extract the foreign key value
                    FindForeignKey = CUInt(tableX.DefaultView(i)(KeyColumnNameX))
                    Exit Function
                End If
            Next
            'no match found
            Return 0

        Catch ex As Exception
            ErrMsgX(ex, "", True)
            Return 0
        Finally

        End Try

    End Function

    Public Shared Function LocateTableValue(ByVal tableX As DataTable, _
                                        ByVal KeyValueX As String, _
                                        ByVal ColumnNameX As String) As String
        'Locates the 2nd value of a datarow using the
        'key value provided to filter the row and uses the
        'KeyValueX column name to extract a value from
        ' the valuecolumnname
        Dim ReturnedValue As String = String.Empty
        Try
            If KeyValueX Is Nothing Then
                'No key to extract the value of the second cell
                'of the table
                Return ReturnedValue
            ElseIf Not IsNumeric(KeyValueX) Then
                Throw New System.Exception("Unexpected non number or number with other characters found!")
            Else

                'Locate the second value to the key (1st) value
                'Work around as the datatable,FindByX method does not exist
                For Each datarowX As DataRow In tableX.Rows

                    ' The key is always looked up in the first column, compared as text.
                    If datarowX(0).ToString = KeyValueX Then

                        ' A DBNull cell cannot be cast to String, so the handler reports it and
                        ' the function returns an empty string.
                        ReturnedValue = CType(datarowX.Item(ColumnNameX), String)

                        Exit For
                    End If

                Next

            End If

            'Return to sender
            'out of the game so to speak                
            If Not String.IsNullOrEmpty(ReturnedValue) Then
                'locates a value and doesn't print a message box if
                'no value was found.
                Return ReturnedValue
            Else
                'Only if a value does not exist or has not been
                'located.
                'Allowable condition
                If tableX.Columns(ColumnNameX).AllowDBNull Then
                    ' An empty result is acceptable only for a nullable column. Otherwise the
                    ' exception below is reported, and the function still returns an empty string.
                    Return String.Empty
                Else
                    'Non allowed condition
                    'If we can't stop and fix it, get out.
                    'out of the game so to speak 
                    Throw New System.Exception( _
                        "Unallowable null or empty value found in local datatable!")
                End If

            End If

        Catch ex As OverflowException
            ErrMsgX(ex, "", True)
            'Out of the game, womb to tomb
            Return String.Empty

        Catch ex As Exception
            ErrMsgX(ex, "", True)
            'Out of the game, womb to tomb
            Return String.Empty

        Finally

        End Try

    End Function

    Public Shared Sub ReorderKeys(ByRef DatasetX As DataSet, ByVal OldParentTableName As String, _
                                      ByVal OldChildTableName As String, _
                                      ByVal NewParentTableName As String, _
                                      ByVal NewChildTableName As String, _
                                      ByVal NewParentSQLSelect As String, _
                                      ByVal NewChildSQLSelect As String)

        'Inputs
        'Olddataset
        'Oldparent tablename
        'oldchildtablename
        'newparenttablename
        'newchildtablename
        'newparentsqlselect
        'newchildsqlselect

        'this function will prepare new key values for the new parent table and invariably, the 
        'new child table.
        'It will map all parent table records to the old parent table
        'and match all child table records to the new parent when its parent record dates match


        Dim ShowDateX As DateTime
        Dim NewParentKey As Integer = 0
        Dim NewParent_ChildRecordChangedCounter As Integer = 0
        Dim OldParentDataTable As DataTable
        Dim OldChildDataTable As DataTable
        Dim NewChildDataTable As DataTable
        Dim NewParentDataTable As DataTable
        Dim OldParentMatches As Integer = 0
        Dim NewParentMatches As Integer = 0
        Dim ControlCounter As Integer = 0
        Dim ResultMessage As String
        Try
            OldParentDataTable = DatasetX.Tables(OldParentTableName)
            OldChildDataTable = DatasetX.Tables(OldChildTableName)

            NewParentDataTable = DatasetX.Tables(NewParentTableName)
            NewChildDataTable = DatasetX.Tables(NewChildTableName)

            'these can be used to check if all records
            'have been accounted for after the reordering
            'tasks are complete
            ControlCounter += 1
            workerX.ReportProgress(ControlCounter)

            'Map all old parent table records to 
            'new child table records that match the datetime
            'of a new parent record
            For Each Row As DataRow In NewChildDataTable.Rows

                'get date time from row that matches PK
                'in old parent table
                ShowDateX = Date.MaxValue
                ' Rows.Find needs a primary key on the old parent table. If no parent row matches,
                ' the exception stops the remap, and child rows changed so far stay modified in
                ' memory without being saved.
                ShowDateX = CDate(OldParentDataTable.Rows.Find(Row("GuestListID"))("ShowDate"))
                If ShowDateX <> Date.MaxValue And IsDate(ShowDateX) Then
                    OldParentMatches += 1
                End If

                ' Parents are matched by the show date as text. This requires the same date
                ' formatting here and in FindForeignKey, and requires show dates to be unique in
                ' the new parent table, because the first match wins.
                NewParentKey = CInt(FindForeignKey(NewParentDataTable, ShowDateX.ToString, "ShowDate", "GuestListID"))

                ' A zero result means no match, so a parent key of 0 cannot be told apart from a
                ' miss.
                If NewParentKey <> 0 Then
                    Row("GuestListID") = NewParentKey
                    'reset match switch to 0
                    NewParentKey = 0

                    NewParentMatches += 1
                    NewParent_ChildRecordChangedCounter += 1
                Else
                    ' A single unmatched child aborts the remap before anything is saved.
                    Throw New System.Exception("Record match not found.")
                End If
                ControlCounter += 1
                workerX.ReportProgress(ControlCounter)
            Next
            ' Progress for this remap counts 1, plus one per child row, plus 2. For example, 40
            ' child rows end with a report of 43.
            ControlCounter += 1
            workerX.ReportProgress(ControlCounter)

            'accept changes of the parent table.
            UpdateDatabase(ConfigFile.Connection.ConnectionString, SNLDataSet, _
                            NewChildDataTable.TableName, NewChildSQLSelect)
            ControlCounter += 1
            workerX.ReportProgress(ControlCounter)

            'check completeness of the reorder tasks and show results
            If (NewParent_ChildRecordChangedCounter = OldParentMatches) And _
                (NewParent_ChildRecordChangedCounter = NewParentMatches) Then
                ResultMessage = "Operation success."
            Else
                ResultMessage = "Operation failure."
            End If
            ResultMessage &= vbLf & vbLf
            MsgX.Show(ResultMessage & _
                "Number of Changes Made = " & NewParent_ChildRecordChangedCounter & _
              vbLf & "Old ParentList Matches = " & OldParentMatches & vbLf & _
              "New ParentList Matches = " & NewParentMatches & vbLf, MessageBoxIcon.Information)

        Catch ex As IndexOutOfRangeException
            ErrMsgX(ex, "", True)
        Catch ex As OverflowException
            ErrMsgX(ex, "", True)
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        Finally

        End Try

    End Sub

    Public Shared Sub RejectTableChanges(ByRef datatableX As DataTable, _
        ByVal datarowstateX As DataRowState)

        Dim phantomstartindex As UInteger
        Dim phantoms As UInteger

        Try
            If datarowstateX = DataRowState.Added Then
                phantoms = 0
                For i As Integer = 0 To datatableX.Rows.Count - 1
                    'we are only concerned about datarows with added state
                    If datatableX.Rows.Item(i).RowState = datarowstateX Then
                        'the first datarowstate value is an unwanted datarow
                        'All other values thereafter are unwanted.
                        If phantoms = 0 Then
                            'we have our first phantom datarow and its index.
                            phantomstartindex = CUInt(i)
                        End If
                        'record the number of phantom datarows
                        phantoms += CUInt(1)
                    End If
                Next

                'True if there are any phantome datarows
                If phantoms > 0 Then
                    ' Rejecting an Added row removes it from the table, and the next row moves
                    ' into the same index. So the same index is rejected once per counted row.
                    ' This relies on the Added rows sitting together from the first one onward;
                    ' for rows 5, 6 and 7 Added, index 5 is rejected three times.
                    For i As Integer = 1 To phantoms
                        'we are going to reject changes for only the first datarow
                        datatableX.Rows.Item(CInt(phantomstartindex)).RejectChanges()
                        'The first datarow no longer exists!
                        'and the next should immediately replace it in the index
                    Next

                End If

            Else

                If datarowstateX = DataRowState.Modified Then
                    ' Rejecting a Modified row keeps the row in the table, so the For Each
                    ' enumeration stays valid.
                    For Each datarowX As DataRow In datatableX.Rows
                        If datarowX.RowState = datarowstateX Then
                            datarowX.RejectChanges()
                        End If
                    Next
                Else
                    ' Only the Added and Modified states are supported.
                    Throw New System.Exception(datarowstateX.ToString & " has not been handled.")
                End If

            End If

            NullFieldFound = False

        Catch ex As IndexOutOfRangeException
            ErrMsgX(ex, "", True)
        Catch ex As OverflowException
            ErrMsgX(ex, "", True)
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        Finally

        End Try

    End Sub
End Class

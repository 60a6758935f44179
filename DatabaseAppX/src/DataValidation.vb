' Reads the database schema over OLE DB into shared tables on Main, then uses it to set relations,
' nullability, lengths and defaults on Main.SNLDataSet, and later checks form input against those
' settings. GetSchemaCollection must run first: it fills Main.TableCollectionX,
' Main.ForeignKeyCollectionX and Main.ColumnCollectionX, which BuildDataSetConstraints queries.
' BuildDataSetConstraints then relies on the target tables already existing in Main.SNLDataSet,
' for example through FillDataSetSchema. ValidateUserInput walks a form's ConstraintX list and
' sends each control to key, date or text checks. Errors gather in one dictionary keyed by column
' name and are shown together, and most failures are reported through MessageControl instead of
' being thrown.
Imports System.IO
Imports System.Data
Imports System.Data.OleDb
Imports System.Text
Imports NameSpaceX


Public Class DataValidation

    ''' <summary>
    ''' Selects the validation path in ValidateUserInput; only ListBox, MaskBox and TextBox have a
    ''' path of their own there.
    ''' </summary>
    Public Enum FormControlType
        TextBox
        CheckBox
        MaskBox
        ListBox
        PictureBox
    End Enum

    Structure DataRestriction
        Public UserEdit As Boolean
        Public Auto As Boolean
        Public Min As UInt32
    End Structure

    ''' <summary>
    ''' Describes one form field. Name is both the column name in the table and the control name
    ''' suffix after the "txt", "lst" or "msk" prefix, Type picks the checks, and KeyName names the
    ''' key column used in list-box comparisons.
    ''' </summary>
    Structure ConstraintX
        Public Name As String
        Public Type As FormControlType
        Public Table As String
        Public KeyName As String
        Public Restriction As DataRestriction
    End Structure

    'configure the mask box value
    Public Shared Function SetTextBoxMask(ByVal DateX As Date) As String
        ' The mask follows the length of the short date string in the current culture, so the same
        ' date can give a different mask on a machine with other regional settings.
        Try
            'use the datetime format style for locality compatibility
            Select Case DateX.ToString("d").Length
                ' Example: 1/5/2024 is 8 characters, so both month and day are single digits and
                ' the mask uses 9, the optional-digit mask character.
                Case 8
                    'the format ->  m/d/yyyy
                    Return "9/9/9999"
                ' Examples: "3/15/2024" starts with 3, and "1/15/2024" has a slash in the second
                ' position, so both give "0/00/0000". "12/5/2024" starts with 1 followed by 2, so
                ' it gives "00/0/0000".
                Case 9
                    'the formats ->  m/dd/yyyy or mm/d/yyyy
                    '... requires testing to attempt to figure out which format
                    If (DateX.ToString("d").Substring(0, 1) <> "1") Or (DateX.ToString("d").Substring(1, 1) = "/") Then
                        'the format is 'm/dd/yyyy', month is in the first position
                        Return "0/00/0000"
                    Else
                        'the format is 'mm/d/yyyy', month takes the first two positions
                        Return "00/0/0000"
                    End If
                ' Two-digit month and day, for example 12/15/2024, which uses 0, the
                ' required-digit mask character, in every place.
                Case 10
                    'the format is mm/dd/yyyy
                    Return "00/00/0000"
                Case Else
                    ' Any other length, such as a culture that writes the year first or pads
                    ' differently, goes to the handler below, which shows the length and returns
                    ' an empty mask.
                    Throw New Exception("Unhandled input mask!")
            End Select
        Catch ex As Exception
            MessageControl.MsgX.Show(DateX.ToString & " is length " & DateX.ToString("d").Length.ToString, MessageBoxIcon.Information)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when all three schema tables were read and added. Any failure is reported
    ''' to the user and gives False, and the dataset may then hold only the tables added before the
    ''' failure.
    ''' </summary>
    Public Shared Function GetSchemaCollection(ByVal ConnectionStringX As String, ByVal datasetX As DataSet) As Boolean

        Try
            ' Clearing the dataset first lets it take the newly read schema tables again without
            ' clashing with those from an earlier call.
            datasetX.Reset()

            ' One connection serves all three schema reads and is closed when the Using block
            ' ends, even on an early return or exception.
            Using CN As New OleDbConnection(ConnectionStringX)

                CN.Open()

                'Get table data
                If TryTable(CN, OleDbSchemaGuid.Tables, Main.TableCollectionX, Nothing, Nothing, Nothing, "TABLE") Then
                    ' The lookup by the name "Tables" expects the schema table to come back under
                    ' that name. It is then renamed so later code can find it as TableCollectionX.
                    datasetX.Tables.Add(Main.TableCollectionX)
                    datasetX.Tables.Item("Tables").TableName = "TableCollectionX"
                    Main.TableCollectionX.TableName = "TableCollectionX"
                Else
                    Throw New Exception("Error retrieving schema table Tables.")
                End If


                'Get foreign key data
                If TryTable(CN, OleDbSchemaGuid.Foreign_Keys, Main.ForeignKeyCollectionX, Nothing, Nothing, Nothing, Nothing) Then
                    ' The foreign key schema has no restrictions, so every relation in the
                    ' database is read. BuildDataSetConstraints filters them afterward.
                    datasetX.Tables.Add(Main.ForeignKeyCollectionX)
                    datasetX.Tables.Item("Foreign_Keys").TableName = "ForeignKeyTableX"
                    Main.ForeignKeyCollectionX.TableName = "ForeignKeyTableX"
                Else
                    Throw New Exception("Error retrieving schema table Foreign_Keys.")
                End If

                ' Columns of every table are read here. BuildDataSetConstraints later keeps only
                ' those whose table appears in TableCollectionX.
                If TryTable(CN, OleDbSchemaGuid.Columns, Main.ColumnCollectionX, Nothing, Nothing, Nothing, Nothing) Then
                    datasetX.Tables.Add(Main.ColumnCollectionX)
                    datasetX.Tables.Item("Columns").TableName = "ColumnCollectionX"
                    Main.ColumnCollectionX.TableName = "ColumnCollectionX"
                Else
                    Throw New Exception("Error retrieving schema table Columns.")
                End If

                Return True
            End Using

        Catch ioex As IndexOutOfRangeException
            ' Each handler shows the exception through MessageControl and returns False. Only the
            ' OleDbException handler adds advice about locating the database file.
            MessageControl.ErrMsgX(ioex, "", True)
            Return False
        Catch dbex As OleDbException
            MessageControl.ErrMsgX(dbex, "Check to make sure database is available, if not locate it on settings page.", True)
            Return False
        Catch ocx As OverflowException
            MessageControl.ErrMsgX(ocx, "", True)
            Return False
        Catch ex As Exception
            MessageControl.ErrMsgX(ex, "", True)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Keys are the table names to create in DatasetX and values are the SQL select text whose
    ''' result shape defines each table. FillSchema with SchemaType.Mapped adds columns and keys but
    ''' no rows.
    ''' </summary>
    Public Shared Sub FillDataSetSchema(ByVal ConnectionStringX As String, ByRef DatasetX As DataSet, _
                                        ByVal TableNameCollectionX As Dictionary(Of String, String))
        Try
            Using CN As New OleDbConnection(ConnectionStringX)
                CN.Open()
                ' All pairs share the one open connection. An exception on any pair is reported
                ' and skips every remaining pair.
                For Each Pair As KeyValuePair(Of String, String) In TableNameCollectionX
                    ' A new adapter is made for each query and disposed right after its schema is
                    ' loaded.
                    Dim DataAdapter As New OleDbDataAdapter(Pair.Value, CN)
                    DataAdapter.FillSchema(DatasetX, SchemaType.Mapped, Pair.Key)
                    DataAdapter.Dispose()
                Next
            End Using
        Catch dbex As OleDbException
            MessageControl.ErrMsgX(dbex, "", True)
        Catch ocx As OverflowException
            MessageControl.ErrMsgX(ocx, "", True)
        Catch ex As Exception
            MessageControl.ErrMsgX(ex, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' Fills tableX through ByRef, so callers pass the Main field that should receive the schema
    ''' table. ParamX is the OLE DB restriction array, in catalog, schema, table and table type
    ''' order; Nothing leaves that part unrestricted.
    ''' </summary>
    Public Shared Function TryTable(ByRef connX As OleDbConnection, ByVal guidX As Guid, _
                                    ByRef tableX As System.Data.DataTable, ByVal ParamArray ParamX() As Object) As Boolean

        Try
            ' On any failure tableX keeps its previous value, and the caller decides what a False
            ' result means.
            tableX = connX.GetOleDbSchemaTable(guidX, ParamX)
            Return True
        Catch exa As ArgumentException
            ' Argument problems, such as an unsupported restriction, are silent here; the caller
            ' turns the False result into its own error.
            Return False
        Catch dbex As OleDbException
            ' An exclusive lock held by another user is raised again as a plain Exception so the
            ' caller's general handler reports it. Other OLE DB errors only give False.
            If dbex.Message.Contains("already opened exclusively by another user") Then
                Throw New Exception(dbex.Message)
            End If
            Return False
        Catch ex As Exception
            MessageControl.ErrMsgX(ex, "", True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Needs GetSchemaCollection to have filled the Main schema tables and Main.SNLDataSet to
    ''' already hold the data tables, because only tables found there are changed. Relations are
    ''' built before column rules are applied.
    ''' </summary>
    Public Shared Sub BuildDataSetConstraints()

        Try

            'Get only foreign keys where foreign table and primary table foreign key are the same
            Dim FkCollection = (From rowX In Main.ForeignKeyCollectionX
                            Where rowX("PK_COLUMN_NAME").ToString = rowX("FK_COLUMN_NAME").ToString And _
                                                      rowX("PK_TABLE_NAME").ToString <> "CompiledTitles" And _
                                                      rowX("FK_TABLE_NAME").ToString <> "CompiledSketches" And _
                                                      rowX("FK_TABLE_NAME").ToString <> "CompiledTitles" _
                            Select rowX)

            ' Collects the foreign key rows that were actually turned into relations, so they can
            ' be written out for inspection.
            Dim DerivedForeignKeys As New DataTable
            CreateTableFromQuery(DerivedForeignKeys, "DerivedForeignKeys", New String() {"PK_TABLE_NAME", "FK_TABLE_NAME", "FK_COLUMN_NAME"})

            ' A schema row is skipped when either its parent or child table is absent from
            ' Main.SNLDataSet. DataTableCollection.Item returns Nothing for an unknown name rather
            ' than throwing.
            For Each rowX As DataRow In FkCollection
                If Main.SNLDataSet.Tables.Item(rowX("PK_TABLE_NAME").ToString) Is Nothing = False And _
                   Main.SNLDataSet.Tables.Item(rowX("FK_TABLE_NAME").ToString) Is Nothing = False Then

                    ' Because the filter kept only keys whose column name is the same on both
                    ' sides, one column name is enough to name both ends of the relation.
                    Call CreateRelationShip(Main.SNLDataSet, rowX("PK_TABLE_NAME").ToString, _
                                            rowX("FK_TABLE_NAME").ToString, _
                                            rowX("FK_COLUMN_NAME").ToString)

                    DerivedForeignKeys.ImportRow(rowX)
                End If
            Next

            'Display ForeignKeys for debug purposes 
            Reporting.DisplayTable(DerivedForeignKeys, ConfigFile.Application.DbConstraintsFileName)


            'Create query that extracts column data of the tables in the table collection
            Dim ColumnCollection = (From rowX In Main.TableCollectionX, rowY In Main.ColumnCollectionX _
                                    Where rowX("TABLE_NAME").ToString = rowY("TABLE_NAME").ToString _
                                    Select rowY)

            ' Lists the column rules that were applied, with the schema fields the next step
            ' reads.
            Dim DerivedConstraints As New DataTable
            CreateTableFromQuery(DerivedConstraints, "DerivedConstraints", New String() {"TABLE_NAME", "COLUMN_NAME", "COLUMN_HASDEFAULT", "COLUMN_DEFAULT", "IS_NULLABLE", "CHARACTER_MAXIMUM_LENGTH"})

            ' The join repeats each column row once for each TableCollectionX row with the same
            ' TABLE_NAME, and only tables present in Main.SNLDataSet get their columns changed.
            For Each rowX As DataRow In ColumnCollection
                If Main.SNLDataSet.Tables.Item(rowX("TABLE_NAME").ToString) Is Nothing = False Then

                    ' An error on one column is reported inside ApplyColumnConstraints, and the
                    ' loop goes on with the next column.
                    Call ApplyColumnConstraints(Main.SNLDataSet, rowX("TABLE_NAME").ToString, rowX("COLUMN_NAME").ToString, rowX)

                    DerivedConstraints.ImportRow(rowX)
                End If
            Next

            ' Both derived tables are passed to Reporting.DisplayTable with the same configured
            ' file name.
            Reporting.DisplayTable(DerivedConstraints, ConfigFile.Application.DbConstraintsFileName)


        Catch ex As Exception
            MessageControl.ErrMsgX(ex, "", True)
        End Try

    End Sub

    ''' <summary>
    ''' ConstraintRowX is one row of the OLE DB Columns schema. Its IS_NULLABLE,
    ''' CHARACTER_MAXIMUM_LENGTH, DATA_TYPE, COLUMN_HASDEFAULT and COLUMN_DEFAULT fields set the
    ''' matching DataColumn properties.
    ''' </summary>
    Public Shared Sub ApplyColumnConstraints(ByRef datasetX As DataSet, ByVal TableNameX As String, ByVal ColumnNameX As String, ByVal ConstraintRowX As DataRow)

        Try
            ' The column must already exist in the dataset table. A missing column makes Item
            ' return Nothing, and the handler below reports it with the table and column names.
            With datasetX.Tables.Item(TableNameX).Columns.Item(ColumnNameX)
                .AllowDBNull = CBool(ConstraintRowX("IS_NULLABLE"))

                ' A DBNull length turns into an empty string, so numeric and date columns keep
                ' their default MaxLength. For example, a text column with
                ' CHARACTER_MAXIMUM_LENGTH 50 gets MaxLength 50, which ValidateTextBox later
                ' enforces.
                If ConstraintRowX("CHARACTER_MAXIMUM_LENGTH").ToString.Length > 0 And _
                    ConstraintRowX("DATA_TYPE").ToString <> "11" Then
                    .MaxLength = CInt(ConstraintRowX("CHARACTER_MAXIMUM_LENGTH"))
                End If

                'DATA TYPE 11 IS BOOL
                If CBool(ConstraintRowX("COLUMN_HASDEFAULT")) Then
                    ' A boolean default arrives as the text Yes or No and must be turned into a
                    ' real Boolean. Any other text is reported through the handler, and the column
                    ' keeps no default.
                    If ConstraintRowX("DATA_TYPE").ToString = "11" Then
                        If ConstraintRowX("COLUMN_DEFAULT").ToString = "Yes" Then
                            .DefaultValue = True
                        ElseIf ConstraintRowX("COLUMN_DEFAULT").ToString = "No" Then
                            .DefaultValue = False
                        Else
                            Throw New Exception("Unhandled boolean value conversion!")
                        End If
                    Else
                        ' Other defaults are copied as the provider returns them, so their text
                        ' must be convertible to the column's data type.
                        .DefaultValue = ConstraintRowX("COLUMN_DEFAULT")
                    End If
                End If
            End With
        Catch ex As Exception
            MessageControl.ErrMsgX(ex, "ApplyColumnConstraints Exception : " & Environment.NewLine & _
                    "TableName : " & TableNameX & Environment.NewLine & _
                    "ColumnName : " & ColumnNameX, True)
        End Try

    End Sub

    ''' <summary>
    ''' Adds a relation from ParentTableNameX to ChildTableNameX joined on a column of the same name
    ''' in both tables, named "Parent-Child-Column". For example, A, B and Id give "A-B-Id".
    ''' </summary>
    Public Shared Sub CreateRelationShip(ByRef datasetX As DataSet, ByVal ParentTableNameX As String, _
                                         ByVal ChildTableNameX As String, ByVal ColumnNameX As String)

        Dim sb As New StringBuilder
        Dim DataRelationshipX As DataRelation

        Try

            sb.Append(ParentTableNameX & "-" & ChildTableNameX & "-" & ColumnNameX)
            ' The relation is built before the name check, so both tables and both columns must
            ' exist even when a relation of that name is already present. Otherwise the handler
            ' reports the lookup failure.
            DataRelationshipX = New DataRelation(sb.ToString, _
                                                datasetX.Tables.Item(ParentTableNameX).Columns.Item(ColumnNameX), _
                                                datasetX.Tables.Item(ChildTableNameX).Columns.Item(ColumnNameX))

            ' Checking the name first keeps repeated runs of BuildDataSetConstraints from adding
            ' the same relation twice.
            If datasetX.Relations.Contains(sb.ToString) = False Then
                ' Only for the GuestList parent are pending row changes accepted before the
                ' relation is added.
                If ParentTableNameX = "GuestList" And datasetX.Relations.IsSynchronized = False Then
                    datasetX.Tables.Item(ParentTableNameX).AcceptChanges()
                End If
                ' Adding the relation also adds the matching key constraints, so existing rows
                ' whose child values have no parent row make the add fail, and the handler reports
                ' it.
                datasetX.Relations.Add(DataRelationshipX)
            End If
        Catch ex As Exception
            MessageControl.ErrMsgX(ex, "", True)
        End Try

    End Sub

    'Accepts a table and attempts to set auto increment field
    Public Shared Sub SetAutoIncrement(ByRef tableX As DataTable, Optional ByVal Reset As Boolean = False)

        Try
            ' Only the first primary key column is used. A table with no primary key throws here
            ' and is reported.
            Dim PrimaryKey As String = tableX.PrimaryKey(0).ColumnName
            Dim ColumnX As String = "MAX(" & PrimaryKey & ")"

            tableX.Columns(PrimaryKey).AutoIncrement = True
            If Reset = True Then
                tableX.Columns(PrimaryKey).AutoIncrementStep = 1
            End If
            ' The seed is the current maximum plus one, so new rows continue after the existing
            ' keys. Example: a largest key of 41 gives seed 42. An empty table gives DBNull from
            ' Compute, which fails the cast and is reported.
            tableX.Columns(PrimaryKey). _
                AutoIncrementSeed = (DirectCast(tableX.Compute(ColumnX, String.Empty), Integer) + 1)

            'Release increment constraint to allow table to build
            tableX.Columns(PrimaryKey).AutoIncrementStep = 1

        Catch ex As Exception
            MessageControl.ErrMsgX(ex, "", True)
        End Try

    End Sub

    ''' <summary>
    ''' Adds one untyped column for each name to an existing table and gives the table a name. A
    ''' duplicate column name stops the loop at that name and is reported.
    ''' </summary>
    Public Shared Sub CreateTableFromQuery(ByRef TableX As DataTable, ByVal TableNameX As String, _
                                           ByVal ColumnListX() As String)

        Try
            Dim ColumnX As DataColumn

            TableX.TableName = TableNameX

            For Each member As String In ColumnListX
                ColumnX = New DataColumn
                ColumnX.ColumnName = member
                TableX.Columns.Add(ColumnX)
            Next
        Catch ex As Exception
            MessageControl.ErrMsgX(ex, "", True)
        End Try

    End Sub

    ''' <summary>
    ''' Only the first primary key column is compared, so the second column of a composite key
    ''' returns False. A table with no key also returns False.
    ''' </summary>
    Friend Shared Function IsColumnPrimaryKey(ByVal TableX As DataTable, ByVal ColumnNameX As String) As Boolean

        Try

            If TableX.PrimaryKey.Length > 0 Then
                If TableX.PrimaryKey(0).ColumnName = ColumnNameX Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            MessageControl.ErrMsgX(ex, "", True)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Looks the table up by name in Main.SNLDataSet rather than using TableX directly. Relations
    ''' made by CreateRelationShip use the same column name on both sides, so a match on a parent
    ''' column name marks this table's column as a foreign key.
    ''' </summary>
    Friend Shared Function IsColumnForeignKey(ByVal TableX As DataTable, ByVal ColumnNameX As String) As Boolean

        Try

            If Main.SNLDataSet.Tables.Item(TableX.TableName).ParentRelations.Count > 0 Then
                For Each relationX As DataRelation In Main.SNLDataSet.Tables.Item(TableX.TableName).ParentRelations
                    For Each ColumnX As DataColumn In relationX.ParentColumns
                        If ColumnX.ColumnName = ColumnNameX Then
                            'Is a foreign key
                            Return True
                        End If
                    Next
                Next
            End If

            Return False

        Catch ex As Exception
            MessageControl.ErrMsgX(ex, "", True)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns the parent table whose key column name contains ColumnNameX as a substring, or
    ''' Nothing when none does. For example, "Name" would match a parent column "Category1Name". The
    ''' first match in relation order wins.
    ''' </summary>
    Friend Function ExistsParentRelation(ByVal TableX As DataTable, ByVal ColumnNameX As String) As String

        Try

            If Main.SNLDataSet.Tables.Item(TableX.TableName).ParentRelations.Count > 0 Then
                For Each relationX As DataRelation In Main.SNLDataSet.Tables.Item(TableX.TableName).ParentRelations
                    For Each ColumnX As DataColumn In relationX.ParentColumns
                        'This sub is for checking to see if a column is in the name of another table
                        'ie: GuestList table has a column of Category1Name, is Category1Name a foreign key?
                        If ColumnX.ColumnName.Contains(ColumnNameX) = True Then
                            Return ColumnX.Table.TableName
                        End If
                    Next
                Next
            End If

            Return Nothing

        Catch ex As Exception
            MessageControl.ErrMsgX(ex, "", True)
            Return Nothing
        End Try

    End Function

    Friend Shared Function ExistsColumnInTable(ByVal TableX As DataTable, ByVal ColumnNameX As String) As Boolean

        Try

            ' Checks the table of the same name in Main.SNLDataSet, so a table outside that
            ' dataset is reported as an error and gives False.
            If Main.SNLDataSet.Tables.Item(TableX.TableName).Columns.Contains(ColumnNameX) Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            MessageControl.ErrMsgX(ex, "", True)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' True only when some parent relation of ChildTableX is keyed on ColumnNameX and its parent
    ''' table has at least one row matching ValueX.
    ''' </summary>
    Friend Shared Function VerifyForeignValue(ByVal ChildTableX As DataTable, ByVal ColumnNameX As String, ByVal ValueX As String) As Boolean
        Try

            If ChildTableX.ParentRelations.Count > 0 Then
                For Each RelationX As DataRelation In ChildTableX.ParentRelations
                    For Each ColumnX As DataColumn In RelationX.ParentColumns
                        If ColumnNameX = ColumnX.ColumnName Then

                            ' ValueX is placed in the filter without quotes, so it is compared as
                            ' a number. Example: column Id with text 12 gives the filter "Id =
                            ' 12". A filter the expression parser rejects raises an exception that
                            ' the handler reports, and the result is False.
                            Dim rowresults As DataRow() = _
                                RelationX.ParentTable.Select(ColumnNameX & " = " & ValueX)

                            If rowresults.Length > 0 Then
                                Return True
                            End If
                        End If
                    Next
                Next
            End If

            Return False

        Catch ex As Exception
            MessageControl.ErrMsgX(ex, "", True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True when no field produced an error. Otherwise it shows every collected error in
    ''' one message box and returns False, leaving the form's ErrorProvider marks on the failing
    ''' controls.
    ''' </summary>
    Public Shared Function ValidateUserInput(ByVal formX As Form, ByVal FormControlX As List(Of ConstraintX), ByVal tableX As DataTable) As Boolean


        ' Maps a column name, or a file path for image fields, to a message that starts with a
        ' space. Key and message joined make a sentence, such as "Age is numeric only. Other
        ' characters not allowed."
        Dim CollectionX As New Dictionary(Of String, String)
        Dim KeyIssue As Boolean = False

        Try
            For Each controlX As ConstraintX In FormControlX
                'Verify keys first, key functions are executed in the if clause
                If controlX.Type = FormControlType.ListBox Then
                    ' List-box fields are found by the "lst" prefix, and every other field type is
                    ' checked for keys through its "txt" control.
                    ValidateKeys(formX, tableX, formX.Controls.Item("lst" & controlX.Name), controlX, CollectionX)
                Else
                    KeyIssue = ValidateKeys(formX, tableX, formX.Controls.Item("txt" & controlX.Name), controlX, CollectionX)
                End If

                ' A field that ValidateKeys handled as a key skips the format checks below,
                ' because its value was already checked against the parent table.
                If KeyIssue = False Then
                    'Not a key column. Verify field data
                    If controlX.Type = FormControlType.MaskBox Then
                        ' Date fields are read from the "msk" masked box, not from the "txt"
                        ' control that the key check used.
                        ValidateDate(formX, tableX, formX.Controls.Item("msk" & controlX.Name), controlX, CollectionX)
                    ElseIf controlX.Type = FormControlType.TextBox Then
                        ValidateTextBox(formX, tableX, formX.Controls.Item("txt" & controlX.Name), controlX, CollectionX)
                    End If
                End If

            Next


            ' An empty dictionary means that no check added an error.
            If CollectionX.Count = 0 Then
                Return True
            Else
                Dim sb As New StringBuilder
                sb.AppendLine("Error(s) in datarow!")
                sb.AppendLine()
                For Each pair As KeyValuePair(Of String, String) In CollectionX
                    sb.AppendLine(pair.Key.ToString & pair.Value.ToString)
                    sb.AppendLine()
                Next
                sb.AppendLine("Correct error(s) and try again.")
                MessageControl.MsgX.Show(sb.ToString, MessageBoxIcon.Error)
                Return False
            End If

        Catch ex As Exception
            MessageControl.ErrMsgX(ex, "", True)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Adds at most one entry to ErrorListX for this field and also marks the control through the
    ''' form's ErrorProviderX.
    ''' </summary>
    Public Shared Function ValidateKeys(ByVal formX As ParentFormX, ByVal tableX As DataTable, ByVal controlX As Control, ByVal ConstraintX As ConstraintX, ByVal ErrorListX As Dictionary(Of String, String)) As Boolean

        Dim NullMsgX As String = " cannot be null and must have visible characters."
        Dim ForeignMsgX As String = " value is foreign key and cannot be located in parent table."
        ' True means the column was handled here as a key: primary, foreign, or a list-box
        ' comparison column absent from tableX. The caller then skips the date and text checks.
        ' Any exception is listed as this field's error, so the row is refused, and returns
        ' whatever value was set so far.
        ValidateKeys = False  'Init

        Try

            ' Primary keys are not checked against user input, because the value is assigned
            ' automatically.
            If IsColumnPrimaryKey(tableX, ConstraintX.Name) Then
                'Primary key is currently auto filled and a non-issue.
                ValidateKeys = True
            ElseIf IsColumnForeignKey(tableX, ConstraintX.Name) Then
                ValidateKeys = True
                'Foreign key is not empty. Verify correct data
                If String.IsNullOrEmpty(controlX.Text) = False Then
                    If VerifyForeignValue(tableX, ConstraintX.Name, controlX.Text) = False Then
                        ErrorListX.Add(tableX.Columns.Item(ConstraintX.Name).ColumnName, ForeignMsgX)
                        formX.ErrorProviderX.SetError(controlX, ConstraintX.Name & ForeignMsgX)
                    End If
                ElseIf tableX.Columns(ConstraintX.Name).AllowDBNull = False Then
                    ErrorListX.Add(tableX.Columns.Item(ConstraintX.Name).ColumnName, NullMsgX)
                    formX.ErrorProviderX.SetError(controlX, ConstraintX.Name & NullMsgX)
                End If
            ElseIf ExistsColumnInTable(tableX, ConstraintX.Name) = False Then
                'Compares two tables to create new relationship
                'Comparision table data must have a primary key and a descriptor name
                'whatever is being compared MUST BE a primary key so a key can be obtained
                'Also, only on the same data must be compared.
                ValidateKeys = True
                ' Only list boxes are checked in this branch; other controls for a column that is
                ' not in the table pass with no error.
                If ConstraintX.Type = FormControlType.ListBox Then

                    ' The list box must be bound through a BindingSource whose DataMember names a
                    ' table in Main.SNLDataSet; DisplayMember and SelectedValue give the lookup
                    ' column and value. When nothing is selected, SelectedValue.ToString throws,
                    ' and the handler lists the message for this field.
                    Dim CompareKeyX As UInt32
                    Dim CompareTableX As String = CType(CType(controlX,
                                            ListBox).DataSource, BindingSource).DataMember
                    Dim CompareDisplayX As String = CType(controlX,
                                            ListBox).DisplayMember
                    Dim ComparisonX As String = CType(controlX, ListBox).SelectedValue.ToString

                    CompareKeyX = Data.FindForeignKey(Main.SNLDataSet.Tables.Item(CompareTableX), _
                                                ComparisonX, _
                                                CompareDisplayX, _
                                                ConstraintX.KeyName)

                    ' A result of 0 is handled as no match. A non-zero result is accepted only
                    ' when KeyName is the first primary key column of the comparison table.
                    If CompareKeyX <> 0 AndAlso IsColumnPrimaryKey(Main.SNLDataSet.Tables.Item(CompareTableX), _
                                                                    ConstraintX.KeyName) = False Then
                        formX.ErrorProviderX.SetError(controlX, "Table key mismatch comparison failed!")
                        ' The handler below lists this as the field's error.
                        Throw New Exception("Table key mismatch comparison failed!")
                    ElseIf CompareKeyX = 0 Then
                        'add to error reporting
                        ErrorListX.Add(ConstraintX.Name, ForeignMsgX)
                        formX.ErrorProviderX.SetError(controlX, ConstraintX.Name & ForeignMsgX)
                    End If

                End If
            End If
            Return ValidateKeys

        Catch ex As Exception
            ErrorListX(ConstraintX.Name) = " " & ex.Message
            Return ValidateKeys
        End Try

    End Function

    ''' <summary>
    ''' Runs its checks only for DateTime columns. They go in order of format, then calendar
    ''' validity, then range, and stop at the first failure, so each field gets at most one date
    ''' message.
    ''' </summary>
    Public Shared Sub ValidateDate(ByVal formX As ParentFormX, ByVal tableX As DataTable, _
                                   ByVal controlX As Control, ByVal ConstraintX As ConstraintX, _
                                   ByVal ErrorListX As Dictionary(Of String, String))
        Dim DateMsgX As String = " date field must be of a valid format :" & _
            Environment.NewLine & "mm/dd/yyyy or m/dd/yyyy or mm/d/yyyy or m/d/yyyy."
        Dim RangeMsgX As String
        Dim InvalidMsgX As String = " format is correct, but date is not valid."
        RangeMsgX = " is out of range of expected dates."
        Try
            ' Clearing the control's error first means a field that now passes loses the mark from
            ' an earlier attempt.
            formX.ErrorProviderX.SetError(controlX, "")

            If tableX.Columns.Item(ConstraintX.Name).DataType.Name = "DateTime" Then
                ' Format is checked before parsing so that text with wrong characters or slash
                ' positions gets the format message and not a parse error.
                If VerifyDateFormat(controlX.Text) = False Then
                    ErrorListX.Add(tableX.Columns.Item(ConstraintX.Name).ColumnName, DateMsgX)
                    formX.ErrorProviderX.SetError(controlX, ConstraintX.Name & DateMsgX)
                ElseIf VerifyDate(controlX.Text) = False Then
                    ErrorListX.Add(tableX.Columns.Item(ConstraintX.Name).ColumnName, InvalidMsgX)
                    formX.ErrorProviderX.SetError(controlX, ConstraintX.Name & InvalidMsgX)
                ElseIf VerifyDateRange(controlX.Text) = False Then
                    ErrorListX.Add(tableX.Columns.Item(ConstraintX.Name).ColumnName, RangeMsgX)
                    formX.ErrorProviderX.SetError(controlX, ConstraintX.Name & RangeMsgX)
                End If
            End If

        Catch ex As Exception
            MessageControl.ErrMsgX(ex, "", True)
        End Try

    End Sub

    ''' <summary>
    ''' Checks one text box against its column: first emptiness, then length and image file
    ''' existence for string columns, or numeric sign for Int16 and Int32 columns. Other column
    ''' types only get the empty check.
    ''' </summary>
    Public Shared Sub ValidateTextBox(ByVal formX As ParentFormX, ByVal DataTableX As DataTable, _
                                      ByVal ControlX As Control, ByVal ConstraintX As ConstraintX, _
                                      ByVal ErrorListX As Dictionary(Of String, String))

        Dim NullErrorMsgX As String = " cannot be null and must have visible characters."
        Dim ExceedMsgX As String = "255 is the maximum."
        Dim NumericMsgX As String = " is numeric only. Other characters not allowed."
        Dim NegativeMsgX As String = " cannot contain a negative number."
        Dim DirectoryMsgX As String = ". File path does not exist."
        Dim FileMsgX As String = ". File path exists, but file does not."

        Try
            formX.ErrorProviderX.SetError(ControlX, "")

            ' Empty text ends the checks here. It is an error only when the column does not accept
            ' DBNull, so a nullable numeric field may be left blank.
            If String.IsNullOrEmpty(ControlX.Text) Then
                If DataTableX.Columns.Item(ConstraintX.Name).AllowDBNull = False Then
                    ErrorListX.Add(DataTableX.Columns(ConstraintX.Name).ColumnName, NullErrorMsgX)
                    formX.ErrorProviderX.SetError(ControlX, ConstraintX.Name & NullErrorMsgX)
                End If
                Exit Sub
            End If

            ' Columns are told apart by the CLR type name of their DataType, so "String", "Int32"
            ' and "Int16" must match exactly.
            If DataTableX.Columns.Item(ConstraintX.Name).DataType.Name = "String" Then

                'Verify max length and don't write past limits of database
                If DataTableX.Columns.Item(ConstraintX.Name).MaxLength <> 0 And _
                    DataTableX.Columns.Item(ConstraintX.Name).MaxLength > 0 Then
                    ' MaxLength is only positive when ApplyColumnConstraints copied a length from
                    ' the schema; the default of -1 skips this check.
                    If ControlX.Text.Length > DataTableX.Columns.Item(ConstraintX.Name).MaxLength Then
                        ErrorListX.Add(DataTableX.Columns.Item(ConstraintX.Name).ColumnName, " length is " & _
                                       CStr(ControlX.Text.Length) & " and " & ExceedMsgX)
                        formX.ErrorProviderX.SetError(ControlX, CStr(ControlX.Text.Length) & " and " & _
                                                    ExceedMsgX)
                    End If
                End If

                'Check file and path existence for image box
                If ConstraintX.Name.Contains("Image") = True Then
                    ' The image path is joined by plain text concatenation, so ImagePath needs its
                    ' own trailing separator. The directory is checked before the file so the
                    ' message tells which part is missing.
                    Dim FileExistCheck As New FileInfo(ConfigFile.Application.ImagePath & ControlX.Text)
                    Dim DirectoryCheck As New DirectoryInfo(FileExistCheck.DirectoryName)
                    If DirectoryCheck.Exists = False Then
                        ' For image fields the error key is the full path, not the column name.
                        ErrorListX.Add(DirectoryCheck.FullName, DirectoryMsgX)
                        formX.ErrorProviderX.SetError(ControlX, ConstraintX.Name & DirectoryMsgX)
                    ElseIf FileExistCheck.Exists = False Then
                        ErrorListX.Add(FileExistCheck.FullName, FileMsgX)
                        formX.ErrorProviderX.SetError(ControlX, ConstraintX.Name & FileMsgX)
                    End If
                End If

            Else
                'validate weather a proper value is populated instead of a string
                '... ie: Int32, Int16
                If DataTableX.Columns.Item(ConstraintX.Name).DataType.Name = "Int32" Or _
                    DataTableX.Columns.Item(ConstraintX.Name).DataType.Name = "Int16" Then
                    ' IsNumeric is checked first so that CInt only runs on text that converts. A
                    ' value such as -3 then gets the negative message.
                    If Not IsNumeric(ControlX.Text) Then
                        ErrorListX.Add(DataTableX.Columns.Item(ConstraintX.Name).ColumnName, NumericMsgX)
                        formX.ErrorProviderX.SetError(ControlX, ConstraintX.Name & NumericMsgX)
                    ElseIf CInt(ControlX.Text) < 0 Then
                        ErrorListX.Add(DataTableX.Columns.Item(ConstraintX.Name).ColumnName, NegativeMsgX)
                        formX.ErrorProviderX.SetError(ControlX, ConstraintX.Name & NegativeMsgX)
                    End If
                End If
            End If

        Catch ex As Exception
            MessageControl.ErrMsgX(ex, "", True)
        End Try

    End Sub

    ''' <summary>
    ''' In effect True whenever DateValue can parse the text in the current culture. For example,
    ''' "02/30/2024" passes VerifyDateFormat but fails here, because DateValue throws and the
    ''' handler returns False.
    ''' </summary>
    Public Shared Function VerifyDate(ByVal StringX As String) As Boolean
        Try

            VerifyDate = False

            If IsDate(DateValue(StringX)) = True Then
                VerifyDate = True
            Else
                VerifyDate = False
            End If

            Return VerifyDate
        Catch ex As Exception
            MessageControl.MsgX.Show("Invalid date is throwing exception!", MessageBoxIcon.Information)
            Return False
        End Try
    End Function

    'Checks to see if date is not before 10/11/1975 and not more than 6 months into the future
    Public Shared Function VerifyDateRange(ByVal StringX As String) As Boolean
        ' Both bounds are inclusive, and the upper bound moves with the clock: it is six months
        ' after the moment of the call.
        Try

            Dim MinTime As Date = DateValue("10/11/1975")
            Dim MaxTime As Date = Now.AddMonths(6)

            VerifyDateRange = False

            ' Each side parses StringX again, so a text that does not parse goes to the handler
            ' and gives False rather than a range message.
            If Date.Compare(DateValue(StringX), MinTime) >= 0 And _
               Date.Compare(DateValue(StringX), MaxTime) <= 0 Then
                Return True
            Else
                ' This one message is shown whenever the date is outside either bound.
                MessageControl.MsgX.Show("Date cannot be more than 6 months into the future", MessageBoxIcon.Information)
            End If

            Return VerifyDateRange
        Catch ex As Exception
            MessageControl.MsgX.Show("Invalid date is throwing exception!", MessageBoxIcon.Information)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Only the shape of the text is checked here: allowed characters, exactly two slashes, a
    ''' length of 8 to 10 after spaces are removed, and the slash positions for that length. Whether
    ''' the numbers form a real date is left to VerifyDate.
    ''' </summary>
    Public Shared Function VerifyDateFormat(ByVal stringDate As String) As Boolean
        'mm/dd/yyyy

        Try

            'loop through entire string and verify only allowed characters exist
            'verify proper length
            'verify proper format using slash for delimiter
            'Set up default counter to keep track of delimiters
            Dim AllowedChar As String = "0123456789/"
            ' Byte is enough to count slashes, because any count other than 2 fails.
            Dim counterX As Byte = 0
            Dim i As UInt32

            VerifyDateFormat = True

            'remove spaces from the string, spaces mess with the algorithm
            stringDate = System.Text.RegularExpressions.Regex.Replace(stringDate, " ", String.Empty, System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            'loop through all characters and check to make sure they are allowed characters
            For i = 0 To stringDate.Length - 1
                ' A disallowed character sets the result to False, but the loop keeps going so the
                ' slash count stays complete.
                If AllowedChar.Contains(stringDate.Chars(i)) = False Then
                    VerifyDateFormat = False
                End If

                'track the slash '/' delimiter character, needs to be present twice and no more!
                If stringDate.Chars(i) = "/" Then
                    counterX += CByte(1)
                End If
            Next

            ' The slash count is checked before the length, and the position checks below assume
            ' both tests have passed.
            If counterX <> 2 Then
                VerifyDateFormat = False
            ElseIf stringDate.Length > 10 Or stringDate.Length < 8 Then
                VerifyDateFormat = False
            Else
                'verify the delimiter positions for each length
                Select Case stringDate.Length
                    ' Example: "12/15/2024" has slashes at positions 2 and 5, so it passes.
                    Case 10
                        'verify front and back slash
                        If stringDate.Substring(2, 1) <> "/" Or _
                            stringDate.Substring(5, 1) <> "/" Then
                            VerifyDateFormat = False
                        End If
                    ' The second slash must be at position 4 and the first at 1 or 2. For example,
                    ' "3/15/2024" (slashes at 1 and 4) and "12/5/2024" (slashes at 2 and 4) both
                    ' pass.
                    Case 9
                        'verify variations
                        If stringDate.Substring(4, 1) <> "/" Then
                            VerifyDateFormat = False
                        ElseIf stringDate.Substring(2, 1) <> "/" And _
                            stringDate.Substring(1, 1) <> "/" Then
                            VerifyDateFormat = False
                        End If
                    ' Example: "1/5/2024" has slashes at positions 1 and 3, so it passes.
                    Case 8
                        'verify format matches, m/d/yyyy
                        If stringDate.Substring(1, 1) <> "/" Or _
                            stringDate.Substring(3, 1) <> "/" Then
                            VerifyDateFormat = False
                        End If
                End Select
            End If

            Return VerifyDateFormat
        Catch ex As Exception
            MessageControl.MsgX.Show("The format is correct, but the date entered is throwing an exception.", MessageBoxIcon.Information)
            Return False
        End Try

    End Function

End Class

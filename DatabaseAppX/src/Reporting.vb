' Writes text and XML reports about an OLE DB data source's schema and about a DataSet's tables,
' relations and constraints. ReportCompleteSchema opens the connection and walks every collection
' that GetSchema lists. It then tries every OleDbSchemaGuid field, appending each readable result
' through DisplayTable and collecting the rest for DisplayUnSupportedList. Progress and
' cancellation go through the shared AppThreads.CounterX and AppThreads.workerX, so the counter is
' reset once and then raised once per item across these methods. DisplayTable takes its column
' widths from WidestColumnValue and pads cells with TabularFormat; the text reports append to
' their file while the XML output overwrites.
Imports System.IO
Imports System.Text
Imports NameSpaceX

Public Class Reporting


    ''' <summary>
    ''' Returns True only when both schema passes and the unsupported list all finish. It returns
    ''' False on cancellation, on a False result from DisplayUnSupportedList, or on any caught
    ''' exception.
    ''' </summary>
    Public Shared Function ReportCompleteSchema(ByVal ConnectionStringX As String) As Boolean
        Dim OleDbConnectionX As OleDb.OleDbConnection = New System.Data.OleDb.OleDbConnection(ConnectionStringX)
        Dim FieldInfoX() As System.Reflection.FieldInfo
        Dim SchemaItemListX As Generic.Dictionary(Of Guid, String)
        Dim DataTableX As DataTable = New DataTable
        Dim UnSupportedList As Generic.Dictionary(Of Guid, String) = New Generic.Dictionary(Of Guid, String)
        SchemaItemListX = New Generic.Dictionary(Of Guid, String)
        ' Gets the public fields of OleDbSchemaGuid, each a shared Guid naming one schema rowset,
        ' so the second pass covers every such Guid.
        FieldInfoX = GetType(OleDb.OleDbSchemaGuid).GetFields
        Try
            For Each FieldItem As System.Reflection.FieldInfo In FieldInfoX
                ' For a shared field the argument to GetValue is ignored, so passing the name
                ' still yields the Guid. A duplicate Guid would make Add throw, and the general
                ' Catch turns that into False.
                SchemaItemListX.Add(CType(FieldItem.GetValue(FieldItem.Name), Guid), FieldItem.Name)
            Next
            ' Resets the shared counter so this run's progress values start at 1 and keep rising
            ' through DisplayUnSupportedList.
            AppThreads.CounterX = 0

            ' *****get metadata
            Using OleDbConnectionX
                OleDbConnectionX.Open()
                ' With no argument, GetSchema returns the list of metadata collections; column 0
                ' of each row holds a collection name that is fed back into GetSchema.
                DataTableX = OleDbConnectionX.GetSchema()
                For Each DataRowX As DataRow In DataTableX.Rows
                    ' Reassigning DataTableX does not disturb the loop, because For Each evaluated
                    ' DataTableX.Rows once and keeps enumerating the first list.
                    DataTableX = OleDbConnectionX.GetSchema(DataRowX.Item(0).ToString)
                    AppThreads.CounterX += 1
                    ' Cancellation is checked before each write; returning here leaves the Using
                    ' block, which closes the connection.
                    If AppThreads.workerX.CancellationPending = False Then
                        DisplayTable(DataTableX, ConfigFile.Application.MetaSchemaFileName)
                        AppThreads.workerX.ReportProgress(AppThreads.CounterX)
                    Else
                        Return False
                    End If
                Next
                For Each itemX As KeyValuePair(Of Guid, String) In SchemaItemListX
                    AppThreads.CounterX += 1
                    If AppThreads.workerX.CancellationPending = False Then
                        ' Four Nothing restrictions leave each rowset unfiltered. On False the
                        ' Guid and field name are kept for the unsupported section rather than
                        ' stopping the run.
                        If DataValidation.TryTable(OleDbConnectionX, itemX.Key, DataTableX, New Object() {Nothing, Nothing, Nothing, Nothing}) = True Then
                            DisplayTable(DataTableX, ConfigFile.Application.OleDBSchemaFileName)
                        Else
                            UnSupportedList.Add(itemX.Key, itemX.Value)
                        End If
                        AppThreads.workerX.ReportProgress(AppThreads.CounterX)
                    Else
                        Return False
                    End If
                Next
            End Using
            ' One more step for the closing stage. If cancellation is seen here, the If is skipped
            ' and the function ends with the default False.
            AppThreads.CounterX += 1
            If AppThreads.workerX.CancellationPending = False Then
                AppThreads.workerX.ReportProgress(AppThreads.CounterX)
                If DisplayUnSupportedList(UnSupportedList, ConfigFile.Application.OleDBSchemaFileName) = True Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As System.IndexOutOfRangeException
            MessageControl.ErrMsgX(ex, "", True)
            Return False
        Catch ex As OleDb.OleDbException
            MessageControl.ErrMsgX(ex, "", True)
            Return False
        Catch ex As OverflowException
            MessageControl.ErrMsgX(ex, "", True)
            Return False
        Catch ex As System.Exception
            MessageControl.ErrMsgX(ex, "", True)
            Return False
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Appends one relations section per call. Parent relations list their parent columns and child
    ''' relations list their child columns, each with its owning table. A table with neither kind
    ''' writes nothing, not even a separator.
    ''' </summary>
    Friend Shared Sub DisplayTableRelations(ByVal datasetX As DataSet, ByVal FileNameX As String)
        Try
            Dim FileStreamX As IO.FileStream = New IO.FileStream(FileNameX, IO.FileMode.Append, IO.FileAccess.Write)
            Dim StreamWriterX As IO.StreamWriter = New System.IO.StreamWriter(FileStreamX)
            Dim SB As New System.Text.StringBuilder
            SB.AppendLine(BuildRepeatString("_"c, 60))
            SB.AppendLine()
            For Each tablex As DataTable In datasetX.Tables
                If datasetX.Tables.Item(tablex.TableName).ParentRelations.Count > 0 Then
                    SB.AppendLine("Table Name : " & tablex.TableName & " Parent Relations")
                End If
                For Each dataRelationx As DataRelation In datasetX.Tables.Item(tablex.TableName).ParentRelations
                    For Each dataColumnx As DataColumn In dataRelationx.ParentColumns
                        SB.AppendLine("Parent Table : " & dataColumnx.Table.TableName & "   Parent Column : " & dataColumnx.ColumnName)
                    Next
                Next
                If datasetX.Tables.Item(tablex.TableName).ChildRelations.Count > 0 Then
                    SB.AppendLine("Table Name : " & tablex.TableName & " Child Relations")
                End If
                For Each dataRelationx As DataRelation In datasetX.Tables.Item(tablex.TableName).ChildRelations
                    For Each dataColumnx As DataColumn In dataRelationx.ChildColumns
                        SB.AppendLine("Child Table : " & dataColumnx.Table.TableName & "   Child Column : " & dataColumnx.ColumnName)
                    Next
                Next
                ' The separator is written only after tables that produced relation lines, so
                ' empty tables leave no blank blocks.
                If datasetX.Tables.Item(tablex.TableName).ParentRelations.Count > 0 Or datasetX.Tables.Item(tablex.TableName).ChildRelations.Count > 0 Then
                    SB.AppendLine(BuildRepeatString("_"c, 60))
                    SB.AppendLine()
                End If
            Next
            StreamWriterX.Write(SB.ToString)
            StreamWriterX.Close()
            StreamWriterX.Dispose()
            FileStreamX.Close()
            FileStreamX.Dispose()
        Catch ex As System.Exception
            MessageControl.ErrMsgX(ex, "", True)
        Finally
        End Try
    End Sub

    ' displays a tabular listing for a datatable
    Friend Shared Function DisplayTable(ByVal tableX As DataTable, ByVal FileNameX As String) As Boolean
        Dim pos As UShort  ' to hold the width of the current column
        Dim LineLength As UShort = 0 ' to track line length for border line
        Dim WidthQueue, WidthQueueCopy As Queue 'to store width value for enque and deque
        Dim writerx As StreamWriter 'to write tabular listing to file
        Try
            WidthQueue = New Queue
            WidthQueueCopy = New Queue
            ' Append mode means every call adds a block to the end of the file, so repeated runs
            ' accumulate rather than replace.
            Dim fsx As IO.FileStream = New IO.FileStream(FileNameX, IO.FileMode.Append, IO.FileAccess.Write)
            writerx = New IO.StreamWriter(fsx)
            For Each columnx As DataColumn In tableX.Columns
                ' Widths are queued in column order. Every row pass must dequeue exactly one width
                ' per column to stay aligned.
                ' Values over 45 characters are cut and written 50 wide, so such a column is 50
                ' wide throughout.
                WidthQueue.Enqueue(If(WidestColumnValue(tableX, columnx.ColumnName) > 45, CByte(50), WidestColumnValue(tableX, columnx.ColumnName)))
            Next
            ' Works on a clone so the original queue survives to be cloned again for the header
            ' and for each row.
            WidthQueueCopy = CType(WidthQueue.Clone, Queue)
            Do Until WidthQueueCopy.Count = 0
                pos = CUShort(WidthQueueCopy.Dequeue)
                If pos > 50 Then
                    LineLength += 50

                Else
                    LineLength += pos
                End If
                LineLength += 3
            Loop
            ' Each column takes its width plus 3, and 3 more are added at the end. Example: widths
            ' 10 and 50 give 13 + 53 + 3 = 69, and a data row is 66 wide, so the border runs 3
            ' characters past the cells.
            LineLength += 3
            'print line with table name written
            writerx.WriteLine(tableX.TableName & "   " & Date.Now.ToString)
            writerx.WriteLine(BuildRepeatString("="c, LineLength))
            'print header
            WidthQueueCopy = CType(WidthQueue.Clone, Queue)
            For Each columnx As DataColumn In tableX.Columns
                ' A column's width is never smaller than its name's length. A name longer than 45
                ' characters still gets width 50 and is written uncut, so that header cell runs
                ' wider than the cells below it.
                TabularFormat(writerx, columnx.ColumnName, CUShort(WidthQueueCopy.Dequeue))
            Next

            writerx.WriteLine()
            writerx.WriteLine(BuildRepeatString("="c, LineLength))

            'print data

            For Each rowx As DataRow In tableX.Rows
                ' Each row consumes one width per column, so a fresh clone is needed for every
                ' row.
                WidthQueueCopy = CType(WidthQueue.Clone, Queue)
                For Each columnx As DataColumn In tableX.Columns
                    ' Carriage returns are removed so a value cannot break the row across lines; a
                    ' DBNull value becomes an empty, fully padded cell.
                    Dim ValueX As String = rowx.Item(columnx).ToString.Replace(ControlChars.Cr, String.Empty)
                    If ValueX.Length > 45 Then
                        ' The width is discarded only to keep the queue aligned with the columns.
                        ' The value is cut to 45 characters and written 50 wide, matching the
                        ' width queued for any column whose widest value exceeds 45.
                        WidthQueueCopy.Dequeue()
                        TabularFormat(writerx, ValueX.Substring(0, 45), 50)
                    Else
                        TabularFormat(writerx, ValueX, CUShort(WidthQueueCopy.Dequeue))
                    End If
                Next
                writerx.WriteLine()
            Next

            writerx.WriteLine(BuildRepeatString("="c, LineLength))
            writerx.WriteLine()
            writerx.WriteLine()
            writerx.Close()
            writerx.Dispose()
            fsx.Close()
            fsx.Dispose()
            Return True
        Catch ex As System.Exception
            MessageControl.ErrMsgX(ex, "", True)
            Return False
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Appends a titled list with one line per Guid and field name. Each entry raises the shared
    ''' counter and reports progress, continuing the numbering from ReportCompleteSchema. An empty
    ''' dictionary writes only the title and borders and returns True.
    ''' </summary>
    Friend Shared Function DisplayUnSupportedList(ByVal CollectionX As Generic.Dictionary(Of Guid, String), ByVal FileNameX As String) As Boolean
        Dim LineLength As UShort = 40
        Try
            Dim fssx As New IO.FileStream(FileNameX, IO.FileMode.Append, IO.FileAccess.Write)
            Dim writerx As New IO.StreamWriter(fssx)
            writerx.WriteLine()
            writerx.WriteLine("UnSupportedSystemGUID List   " & Date.Now.ToString)
            writerx.WriteLine(BuildRepeatString("="c, LineLength))
            writerx.WriteLine()
            For Each itemX As Generic.KeyValuePair(Of Guid, String) In CollectionX
                AppThreads.CounterX += 1
                If AppThreads.workerX.CancellationPending = False Then
                    writerx.WriteLine(itemX.Key.ToString & "  " & itemX.Value.ToString)
                    AppThreads.workerX.ReportProgress(AppThreads.CounterX)
                Else
                    ' Closing the writer flushes what was written and closes the file.
                    writerx.Close()
                    Return False
                End If
            Next
            writerx.WriteLine()
            writerx.WriteLine(BuildRepeatString("="c, LineLength))
            writerx.WriteLine()
            writerx.Close()
            writerx.Dispose()
            fssx.Close()
            fssx.Dispose()
            Return True
        Catch ex As System.Exception
            MessageControl.ErrMsgX(ex, "", True)
            Return False
        Finally
        End Try
    End Function

    Public Shared Sub DisplayTableConstraints(ByVal tableX As DataTable, ByVal FileNameX As String)
        Try
            Dim FileStreamX As IO.FileStream = New IO.FileStream(FileNameX, IO.FileMode.Append, IO.FileAccess.Write)
            Dim StreamWriterX As IO.StreamWriter = New System.IO.StreamWriter(FileStreamX)
            Dim ConstraintX As Constraint
            StreamWriterX.WriteLine(BuildRepeatString("="c, 50))
            StreamWriterX.WriteLine()
            StreamWriterX.WriteLine()
            StreamWriterX.WriteLine("-----------Constraints----------   " & Date.Now.ToString)
            StreamWriterX.WriteLine()
            With tableX
                ' Nothing compared with an Integer means 0, so the summary needs at least one
                ' constraint and at least one primary key column. And does not short-circuit, so
                ' both counts are always read.
                If .Constraints.Count <> Nothing And .PrimaryKey.GetLength(0) <> Nothing Then
                    ' Only the first primary key column is named, even for a composite key.
                    StreamWriterX.WriteLine("Table Name : " & .TableName & "   Table Constraints Count : " & .Constraints.Count.ToString & "   Parent Relations : " & .ParentRelations.Count.ToString & "   Child Relations : " & .ChildRelations.Count.ToString & "   Primary Key : " & .PrimaryKey(0).ToString)
                    StreamWriterX.WriteLine()
                    StreamWriterX.WriteLine()
                    StreamWriterX.WriteLine()
                    For Each ConstraintX In .Constraints
                        StreamWriterX.WriteLine("Constraint Name : " & ConstraintX.ConstraintName & "    Constraint Type : " & ConstraintX.GetType.Name & "    Table Source Name : " & ConstraintX.Table.TableName)
                    Next
                    StreamWriterX.WriteLine(BuildRepeatString("="c, 50))
                    StreamWriterX.WriteLine()
                End If
                ' The per-column sections below are written for every table, whether or not the
                ' summary above was.
                StreamWriterX.WriteLine("-----------AllowDBNull----------" & ControlChars.NewLine)
                For i As Integer = 0 To .Columns.Count - 1
                    StreamWriterX.WriteLine(.Columns(i).ColumnName.ToString & "   " & .Columns(i).AllowDBNull.ToString & "   ")
                Next
                StreamWriterX.WriteLine(BuildRepeatString("="c, 50))
                StreamWriterX.WriteLine()
                StreamWriterX.WriteLine()

                StreamWriterX.WriteLine("-----------Maxlength----------" & ControlChars.NewLine)
                For i As Integer = 0 To .Columns.Count - 1
                    ' MaxLength is -1 for columns with no length limit, such as non-string
                    ' columns.
                    StreamWriterX.WriteLine(.Columns(i).ColumnName.ToString & "   " & .Columns(i).MaxLength.ToString & "   ")
                Next
                StreamWriterX.WriteLine(BuildRepeatString("="c, 50))
                StreamWriterX.WriteLine()
                StreamWriterX.WriteLine()

                StreamWriterX.WriteLine("-----------Unique----------" & ControlChars.NewLine)
                For i As Integer = 0 To .Columns.Count - 1
                    StreamWriterX.WriteLine(.Columns(i).ColumnName.ToString & "   " & .Columns(i).Unique.ToString & "   ")
                Next
                StreamWriterX.WriteLine(BuildRepeatString("="c, 50))
                StreamWriterX.WriteLine()
                StreamWriterX.WriteLine()

                StreamWriterX.WriteLine("-----------DefaultValue----------" & ControlChars.NewLine)
                For i As Integer = 0 To .Columns.Count - 1
                    ' A column without a default has DBNull as its DefaultValue, which prints as
                    ' an empty string.
                    StreamWriterX.WriteLine(.Columns(i).ColumnName.ToString & "   " & .Columns(i).DefaultValue.ToString & ControlChars.NewLine)
                Next
                StreamWriterX.WriteLine(BuildRepeatString("="c, 50))
                StreamWriterX.WriteLine()
                StreamWriterX.WriteLine()

                StreamWriterX.WriteLine("-----------DataType----------" & ControlChars.NewLine)
                For i As Integer = 0 To .Columns.Count - 1
                    StreamWriterX.WriteLine(.Columns(i).ColumnName.ToString & "   " & .Columns(i).DataType.Name & ControlChars.NewLine)
                Next
            End With
            StreamWriterX.WriteLine(BuildRepeatString("="c, 50))
            StreamWriterX.WriteLine()
            StreamWriterX.Close()
            StreamWriterX.Dispose()
            FileStreamX.Close()
            FileStreamX.Dispose()
        Catch ex As System.Exception
            MessageControl.ErrMsgX(ex, "", True)
        Finally
        End Try
    End Sub

    Friend Shared Sub DisplayXMLSchema(ByVal datasetX As DataSet, ByVal FileNameX As String)
        Dim FileStreamX As FileStream
        Dim FileStreamXMLContent As FileStream
        Dim FileStreamXMLSchema As FileStream
        Dim FileNameXMLContent, FileNameXMLSchema As String
        Try
            ' Nothing is written unless the shared XMLStatus flag is True.
            If Main.XMLStatus = True Then
                ' generate XML schema files
                FileStreamX = New IO.FileStream(FileNameX, IO.FileMode.Create, IO.FileAccess.Write)
                datasetX.WriteXmlSchema(FileStreamX)
                FileStreamX.Close()
                FileStreamX.Dispose()

                For Each tableX As DataTable In datasetX.Tables
                    ' generate XML content files
                    FileNameXMLContent = ConfigFile.Application.XmlPath & tableX.TableName & "Content.Xml"
                    FileStreamXMLContent = New IO.FileStream(FileNameXMLContent, IO.FileMode.Create, IO.FileAccess.Write)
                    tableX.WriteXml(FileStreamXMLContent)
                    FileStreamXMLContent.Close()
                    FileStreamXMLContent.Dispose()

                    'generate XMLschema files for each table
                    FileNameXMLSchema = ConfigFile.Application.XmlPath & tableX.TableName & "Schema.Xml"
                    FileStreamXMLSchema = New IO.FileStream(FileNameXMLSchema, IO.FileMode.Create, IO.FileAccess.Write)
                    tableX.WriteXmlSchema(FileStreamXMLSchema)
                    FileStreamXMLSchema.Close()
                    FileStreamXMLSchema.Dispose()
                Next
            End If
        Catch ex As System.Exception
            MessageControl.ErrMsgX(ex, "", True)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The width starts at the column name's length, so the header always fits, and it is capped at
    ''' 255 to fit a Byte. Example: a 300-character value gives 255. If anything throws, including a
    ''' column name over 255 characters, the error is reported and the default 0 is returned.
    ''' </summary>
    Private Shared Function WidestColumnValue(ByVal datatableX As DataTable, ByVal ColumnNameX As String) As Byte
        'returns the length of the longest column value
        Dim WidestValue As Byte
        Try
            WidestValue = CType(datatableX.Columns(ColumnNameX).ColumnName.Length, Byte)
            For Each RowX As DataRow In datatableX.Rows
                If RowX.Item(ColumnNameX).ToString.Length > WidestValue Then
                    If RowX.Item(ColumnNameX).ToString.Length >= 255 Then
                        WidestValue = 255
                    Else
                        WidestValue = CType(RowX.Item(ColumnNameX).ToString.Length, Byte)
                    End If

                End If
            Next
            Return WidestValue
        Catch ex As System.Exception
            MessageControl.ErrMsgX(ex, "", True)
        End Try
    End Function

    Private Shared Sub TabularFormat(ByRef WriterX As StreamWriter, ByVal StringX As String, ByVal WidthX As UShort)
        ' to write tabular data
        Dim formatString As String
        Try
            ' The format aligns the cell right within WidthX + 3 characters.
            formatString = "{0," & (WidthX + 3).ToString & "}"
            ' Padding first and then aligning right puts three spaces before left-justified text.
            ' Example: "abc" at width 5 becomes "abc  " and then "   abc  ". A string as long as
            ' the width or longer is not cut, so it pushes the rest of the row right.
            If StringX.Length < WidthX Then
                StringX += BuildRepeatString(" "c, CType(WidthX - StringX.Length, Short))
            End If
            WriterX.Write(formatString, StringX)
        Catch ex As System.Exception
            MessageControl.ErrMsgX(ex, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' Repeats CharX LengthX times; a length of 0 or less gives an empty string. On an error it
    ''' reports the problem and returns the text "False" rather than the repeated string.
    ''' </summary>
    Public Shared Function BuildRepeatString(ByVal CharX As Char, ByVal LengthX As Short) As String
        Dim SB As New System.Text.StringBuilder
        Try
            For i As Short = 1 To LengthX
                SB.Append(CharX)
            Next
            Return SB.ToString
        Catch ex As System.Exception
            MessageControl.ErrMsgX(ex, "Unable to build repeating string without error.", True)
            Return CStr(False)
        End Try
    End Function

End Class

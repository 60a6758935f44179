''' <summary>
''' Loads tables the way a table form does, through the shared background worker into
''' Main.SNLDataSet. The tests then check what the schema gave the data set and how
''' Data.UpdateDatabase writes changes back. LoadTablesX calls NewDatabaseX first, so each test
''' starts from its own copy of the data, and ReadBackX checks the database itself rather than the
''' data set.
''' </summary>
Public Class DataTests

    ''' <summary>
    ''' Loads tables on the worker as a table form does.
    ''' </summary>
    Private Function LoadTablesX(ByVal ParamArray NamesX() As String) As DataSet
        NewDatabaseX()
        Dim SelectsX As New Dictionary(Of String, String)
        For Each NameX As String In NamesX
            SelectsX.Add(NameX, "SELECT * FROM " & NameX)
        Next
        ' Removing before adding keeps exactly one handler attached when several tests run this
        ' helper; two handlers would run DoWorkGetTables twice per start.
        RemoveHandler AppThreads.workerX.DoWork, AddressOf AppThreads.DoWorkGetTables
        AddHandler AppThreads.workerX.DoWork, AddressOf AppThreads.DoWorkGetTables
        AppThreads.workerX.WorkerReportsProgress = True
        ' The worker's argument is a positional list: the data set, the first table name, the SQL
        ' command table, the name-to-SELECT map and an empty list.
        AppThreads.workerX.RunWorkerAsync(New ArrayList From {Main.SNLDataSet, NamesX(0), Main.TableNameSQLCommands, SelectsX, New List(Of String)})
        ' DoEvents keeps the message loop turning, so the worker's progress and completion events,
        ' which are raised on the UI thread, can run while the test waits.
        While AppThreads.workerX.IsBusy
            Application.DoEvents()
        End While
        Return Main.SNLDataSet
    End Function

    <Fact>
    Public Sub SchemaGivesTablesRelationsAndColumnRules()
        Dim SetX As DataSet = LoadTablesX("GuestList", "SketchList", "MediaOrigin")
        Assert.Equal(9, Main.TableCollectionX.Select("TABLE_TYPE = 'TABLE'").Length)
        ' Relation names run parent-child-column, as in GuestList-SketchList-GuestListID.
        Assert.True(SetX.Relations.Contains("GuestList-SketchList-GuestListID"))
        Assert.True(SetX.Relations.Contains("MediaOrigin-SketchList-OriginID"))
        Assert.Equal(100, SetX.Tables("GuestList").Columns("Host").MaxLength)
        Assert.False(SetX.Tables("GuestList").Columns("Host").AllowDBNull)
        ' A zero default on a BIT column reaches the schema as No, and it must become the Boolean
        ' default False on the DataColumn.
        Assert.Equal(False, SetX.Tables("GuestList").Columns("Have").DefaultValue)
        Assert.Equal(GetType(Integer), SetX.Tables("GuestList").Columns("GuestListID").DataType)
        Assert.Equal(GetType(Date), SetX.Tables("GuestList").Columns("ShowDate").DataType)
    End Sub

    <Fact>
    Public Sub UpdateDatabaseWritesEditedAddedAndDeletedRows()
        Dim SetX As DataSet = LoadTablesX("MediaOrigin")
        Dim TableX As DataTable = SetX.Tables("MediaOrigin")
        ' Rows.Find works only if the load gave the table a primary key. One edit, one delete and
        ' one add make UpdateDatabase issue an UPDATE, a DELETE and an INSERT in a single call.
        TableX.Rows.Find(1)("Origin") = "Live"
        TableX.Rows.Find(3).Delete()
        TableX.Rows.Add(4, "Cable")
        Data.UpdateDatabase(ConfigFile.Connection.ConnectionString, SetX, "MediaOrigin", "SELECT * FROM MediaOrigin")
        Assert.Equal("Live", ReadBackX("SELECT Origin FROM MediaOrigin WHERE OriginID = 1"))
        Assert.Equal("Cable", ReadBackX("SELECT Origin FROM MediaOrigin WHERE OriginID = 4"))
        ' SQLite returns COUNT(*) as a Long, so the expected value must be 0L; an Integer 0 would
        ' not compare equal.
        Assert.Equal(0L, ReadBackX("SELECT COUNT(*) FROM MediaOrigin WHERE OriginID = 3"))
        ' A successful write accepts the changes, leaving nothing pending.
        Assert.False(SetX.HasChanges)
    End Sub

    <Fact>
    Public Sub UpdateDatabaseRefusesRowErrorsAndNoChanges()
        Dim SetX As DataSet = LoadTablesX("MediaOrigin")
        Dim TableX As DataTable = SetX.Tables("MediaOrigin")
        ' The first call has no changes to write and must return quietly.
        Data.UpdateDatabase(ConfigFile.Connection.ConnectionString, SetX, "MediaOrigin", "SELECT * FROM MediaOrigin")
        TableX.Rows.Find(1)("Origin") = "Live"
        TableX.Rows.Find(1).RowError = "bad row"
        ' A row that carries a RowError blocks the write, so the database keeps the original value
        ' and the change stays pending.
        Data.UpdateDatabase(ConfigFile.Connection.ConnectionString, SetX, "MediaOrigin", "SELECT * FROM MediaOrigin")
        Assert.Equal("Broadcast", ReadBackX("SELECT Origin FROM MediaOrigin WHERE OriginID = 1"))
        Assert.NotNull(TableX.GetChanges)
    End Sub

End Class

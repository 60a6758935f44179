' Stand-in for System.Data.OleDb.OleDbConnection (the Jet OLE DB provider, which Mono lacks).
' It opens the file named by the connection string's Data Source as an SQLite database through
' Mono.Data.Sqlite, and answers the three OLE DB schema rowsets the program asks for from
' SQLite's own schema.
Imports System.Data.Common
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Inherits DbConnection

        Friend InnerX As New SqliteConnection
        Private mConnectionString As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal ConnectionStringX As String)
            ConnectionString = ConnectionStringX
        End Sub

        Public Overrides Property ConnectionString As String
            Get
                Return mConnectionString
            End Get
            Set(ByVal value As String)
                mConnectionString = value
                Dim BuilderX As New DbConnectionStringBuilder With {.ConnectionString = value}
                Dim FileX As Object = Nothing
                BuilderX.TryGetValue("Data Source", FileX)
                ' As with Jet, a missing file fails to open; it is never created.
                InnerX.ConnectionString = "Data Source=" & CStr(FileX) & ";FailIfMissing=True"
            End Set
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return InnerX.Database
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return InnerX.DataSource
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return InnerX.ServerVersion
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return InnerX.State
            End Get
        End Property

        Public Overrides Sub Open()
            Try
                InnerX.Open()
            Catch ex As SqliteException
                Throw New OleDbException(ex.Message, ex)
            End Try
        End Sub

        Public Overrides Sub Close()
            InnerX.Close()
        End Sub

        Public Overrides Sub ChangeDatabase(ByVal databaseName As String)
            Throw New NotSupportedException()
        End Sub

        ''' <summary>
        ''' The isolationLevel argument is ignored here, whereas the real OleDbConnection passes it
        ''' on to the provider.
        ''' </summary>
        Protected Overrides Function BeginDbTransaction(ByVal isolationLevel As IsolationLevel) As DbTransaction
            Return New OleDbTransaction(Me, InnerX.BeginTransaction())
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New OleDbCommand("", Me)
        End Function

        Public Overrides Function GetSchema() As DataTable
            Return InnerX.GetSchema()
        End Function

        Public Overrides Function GetSchema(ByVal collectionName As String) As DataTable
            Return InnerX.GetSchema(collectionName)
        End Function

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then InnerX.Dispose()
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Tables (restricted by table name and type), Foreign_Keys and Columns, with the columns
        ''' the OLE DB rowsets give; any other schema is refused with an ArgumentException.
        ''' </summary>
        Public Function GetOleDbSchemaTable(ByVal schema As Guid, ByVal restrictions As Object()) As DataTable
            Dim TableX As DataTable
            If schema = OleDbSchemaGuid.Tables Then
                TableX = NewSchemaTable("Tables", "TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "TABLE_TYPE")
                For Each NameX As String In TableNames(True)
                    Dim TypeX As String = If(NameX.StartsWith("sqlite_"), "SYSTEM TABLE", "TABLE")
                    ' Only the name and type restrictions (indexes 2 and 3) apply here, and
                    ' catalog and schema restrictions are ignored. The OLE DB Tables rowset
                    ' honours all four, and it also carries more columns, such as TABLE_GUID and
                    ' DESCRIPTION.
                    If Restricted(restrictions, 2, NameX) AndAlso Restricted(restrictions, 3, TypeX) Then
                        TableX.Rows.Add(DBNull.Value, DBNull.Value, NameX, TypeX)
                    End If
                Next
            ElseIf schema = OleDbSchemaGuid.Foreign_Keys Then
                TableX = NewSchemaTable("Foreign_Keys", "PK_TABLE_NAME", "PK_COLUMN_NAME", "FK_TABLE_NAME", "FK_COLUMN_NAME")
                ' Restrictions are ignored for Foreign_Keys and Columns, unlike the real rowsets,
                ' which can be limited by table.
                For Each NameX As String In TableNames(False)
                    For Each RowX As DataRow In Pragma("foreign_key_list", NameX).Rows
                        TableX.Rows.Add(RowX("table"), RowX("to"), NameX, RowX("from"))
                    Next
                Next
            ElseIf schema = OleDbSchemaGuid.Columns Then
                TableX = NewSchemaTable("Columns", "TABLE_NAME", "COLUMN_NAME", "COLUMN_DEFAULT")
                TableX.Columns.Add("COLUMN_HASDEFAULT", GetType(Boolean))
                TableX.Columns.Add("IS_NULLABLE", GetType(Boolean))
                TableX.Columns.Add("DATA_TYPE", GetType(Integer))
                TableX.Columns.Add("CHARACTER_MAXIMUM_LENGTH", GetType(Long))
                For Each NameX As String In TableNames(False)
                    For Each RowX As DataRow In Pragma("table_info", NameX).Rows
                        Dim TypeX As String = RowX("type").ToString.ToUpperInvariant
                        Dim DataTypeX As Integer = 130 ' text
                        If TypeX.StartsWith("INT") Then DataTypeX = 3
                        If TypeX = "BIT" Then DataTypeX = 11
                        If TypeX.StartsWith("DATE") Then DataTypeX = 7
                        Dim DefaultX As Object = RowX("dflt_value")
                        ' Jet reports a Yes/No default as Yes or No.
                        If DataTypeX = 11 AndAlso Not IsDBNull(DefaultX) Then DefaultX = If(CStr(DefaultX) = "0", "No", "Yes")
                        Dim LengthX As Object = DBNull.Value
                        If DataTypeX = 130 AndAlso TypeX.Contains("(") Then LengthX = CLng(TypeX.Split("("c, ")"c)(1))
                        TableX.Rows.Add(NameX, RowX("name"), DefaultX, Not IsDBNull(DefaultX), _
                                        CLng(RowX("notnull")) = 0 And CLng(RowX("pk")) = 0, DataTypeX, LengthX)
                    Next
                Next
            Else
                Throw New ArgumentException("Schema not supported: " & schema.ToString)
            End If
            TableX.AcceptChanges()
            Return TableX
        End Function

        Private Shared Function NewSchemaTable(ByVal NameX As String, ByVal ParamArray ColumnsX() As String) As DataTable
            Dim TableX As New DataTable(NameX)
            For Each ColumnX As String In ColumnsX
                TableX.Columns.Add(ColumnX, GetType(String))
            Next
            Return TableX
        End Function

        Private Shared Function Restricted(ByVal restrictions As Object(), ByVal IndexX As Integer, ByVal ValueX As String) As Boolean
            If restrictions Is Nothing OrElse restrictions.Length <= IndexX OrElse restrictions(IndexX) Is Nothing Then Return True
            Return CStr(restrictions(IndexX)) = ValueX
        End Function

        Private Function TableNames(ByVal SystemX As Boolean) As List(Of String)
            Dim NamesX As New List(Of String)
            Using CommandX As New SqliteCommand("SELECT name FROM sqlite_master WHERE type = 'table' ORDER BY name", InnerX)
                Using ReaderX As SqliteDataReader = CommandX.ExecuteReader()
                    While ReaderX.Read()
                        If SystemX OrElse Not ReaderX.GetString(0).StartsWith("sqlite_") Then NamesX.Add(ReaderX.GetString(0))
                    End While
                End Using
            End Using
            Return NamesX
        End Function

        Private Function Pragma(ByVal PragmaX As String, ByVal TableNameX As String) As DataTable
            Dim TableX As New DataTable
            Using AdapterX As New SqliteDataAdapter("PRAGMA " & PragmaX & "([" & TableNameX & "])", InnerX)
                AdapterX.Fill(TableX)
            End Using
            Return TableX
        End Function

    End Class

End Namespace

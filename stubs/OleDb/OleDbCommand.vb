' Stand-in for System.Data.OleDb.OleDbCommand: a thin DbCommand over Mono.Data.Sqlite's command.
Imports System.Data.Common
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbCommand
        Inherits DbCommand

        Friend InnerX As New SqliteCommand
        Private mConnection As OleDbConnection
        Private mTransaction As OleDbTransaction

        Public Sub New()
        End Sub

        Public Sub New(ByVal CommandTextX As String, ByVal ConnectionX As OleDbConnection)
            CommandText = CommandTextX
            DbConnection = ConnectionX
        End Sub

        Public Overrides Property CommandText As String
            Get
                Return InnerX.CommandText
            End Get
            Set(ByVal value As String)
                InnerX.CommandText = value
            End Set
        End Property

        Public Overrides Property CommandTimeout As Integer
            Get
                Return InnerX.CommandTimeout
            End Get
            Set(ByVal value As Integer)
                InnerX.CommandTimeout = value
            End Set
        End Property

        Public Overrides Property CommandType As CommandType
            Get
                Return InnerX.CommandType
            End Get
            Set(ByVal value As CommandType)
                InnerX.CommandType = value
            End Set
        End Property

        ''' <summary>
        ''' In this stub DesignTimeVisible starts False, unlike OleDbCommand, where it defaults to
        ''' True.
        ''' </summary>
        Public Overrides Property DesignTimeVisible As Boolean

        Public Overrides Property UpdatedRowSource As UpdateRowSource
            Get
                Return InnerX.UpdatedRowSource
            End Get
            Set(ByVal value As UpdateRowSource)
                InnerX.UpdatedRowSource = value
            End Set
        End Property

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return mConnection
            End Get
            Set(ByVal value As DbConnection)
                mConnection = CType(value, OleDbConnection)
                InnerX.Connection = If(mConnection Is Nothing, Nothing, mConnection.InnerX)
            End Set
        End Property

        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return mTransaction
            End Get
            Set(ByVal value As DbTransaction)
                mTransaction = CType(value, OleDbTransaction)
                InnerX.Transaction = If(mTransaction Is Nothing, Nothing, mTransaction.InnerX)
            End Set
        End Property

        ''' <summary>
        ''' Parameters here is the Sqlite command's collection, not the OleDbParameterCollection
        ''' that OleDbCommand gives.
        ''' </summary>
        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return InnerX.Parameters
            End Get
        End Property

        Public Overrides Sub Cancel()
            InnerX.Cancel()
        End Sub

        Public Overrides Sub Prepare()
            InnerX.Prepare()
        End Sub

        ''' <summary>
        ''' This returns a Sqlite parameter, unlike OleDbCommand, which creates an OleDbParameter.
        ''' </summary>
        Protected Overrides Function CreateDbParameter() As DbParameter
            Return InnerX.CreateParameter()
        End Function

        Protected Overrides Function ExecuteDbDataReader(ByVal behavior As CommandBehavior) As DbDataReader
            Return InnerX.ExecuteReader(behavior)
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Return InnerX.ExecuteNonQuery()
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Return InnerX.ExecuteScalar()
        End Function

    End Class

End Namespace

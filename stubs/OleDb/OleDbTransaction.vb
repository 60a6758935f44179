' Stand-in for System.Data.OleDb.OleDbTransaction, over Mono.Data.Sqlite's transaction.
Imports System.Data.Common
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbTransaction
        Inherits DbTransaction

        Friend InnerX As SqliteTransaction
        Private mConnection As OleDbConnection

        Friend Sub New(ByVal ConnectionX As OleDbConnection, ByVal TransactionX As SqliteTransaction)
            mConnection = ConnectionX
            InnerX = TransactionX
        End Sub

        ''' <summary>
        ''' Unlike OleDb's transaction, whose Connection gives null once committed or rolled back,
        ''' this stub always returns its connection.
        ''' </summary>
        Protected Overrides ReadOnly Property DbConnection As DbConnection
            Get
                Return mConnection
            End Get
        End Property

        Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
            Get
                Return InnerX.IsolationLevel
            End Get
        End Property

        Public Overrides Sub Commit()
            InnerX.Commit()
        End Sub

        Public Overrides Sub Rollback()
            InnerX.Rollback()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then InnerX.Dispose()
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace

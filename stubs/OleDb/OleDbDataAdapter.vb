' Stand-in for System.Data.OleDb.OleDbDataAdapter: DbDataAdapter does the work through the
' OleDbCommand stand-in.
Imports System.Data.Common

Namespace Global.System.Data.OleDb

    Public Class OleDbDataAdapter
        Inherits DbDataAdapter

        Public Sub New()
        End Sub

        Public Sub New(ByVal SelectCommandTextX As String, ByVal ConnectionX As OleDbConnection)
            SelectCommand = New OleDbCommand(SelectCommandTextX, ConnectionX)
        End Sub

        Public Sub New(ByVal SelectCommandTextX As String, ByVal ConnectionStringX As String)
            Me.New(SelectCommandTextX, New OleDbConnection(ConnectionStringX))
        End Sub

    End Class

End Namespace

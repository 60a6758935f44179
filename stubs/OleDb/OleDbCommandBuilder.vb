' Stand-in for System.Data.OleDb.OleDbCommandBuilder: DbCommandBuilder writes the commands,
' with SQLite's named parameters.
Imports System.Data.Common

Namespace Global.System.Data.OleDb

    Public Class OleDbCommandBuilder
        Inherits DbCommandBuilder

        Public Sub New(ByVal AdapterX As OleDbDataAdapter)
            QuotePrefix = "["
            QuoteSuffix = "]"
            DataAdapter = AdapterX
        End Sub

        Protected Overrides Sub ApplyParameterInfo(ByVal parameter As DbParameter, ByVal row As DataRow, ByVal statementType As StatementType, ByVal whereClause As Boolean)
        End Sub

        Protected Overrides Function GetParameterName(ByVal parameterOrdinal As Integer) As String
            Return "@p" & parameterOrdinal
        End Function

        Protected Overrides Function GetParameterName(ByVal parameterName As String) As String
            Return "@" & parameterName
        End Function

        Protected Overrides Function GetParameterPlaceholder(ByVal parameterOrdinal As Integer) As String
            Return "@p" & parameterOrdinal
        End Function

        ' The program hands the built commands to the adapter itself, so no row-updating hook is
        ' needed.
        Protected Overrides Sub SetRowUpdatingHandler(ByVal adapter As DbDataAdapter)
        End Sub

    End Class

End Namespace

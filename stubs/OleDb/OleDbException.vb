' Stand-in for System.Data.OleDb.OleDbException (the provider's error), and
' System.Data.OleDb.OleDbSchemaGuid, the schema rowsets the stand-in connection answers.
Imports System.Data.Common

Namespace Global.System.Data.OleDb

    Public Class OleDbException
        Inherits DbException

        Public Sub New(ByVal MessageX As String, ByVal InnerExceptionX As Exception)
            MyBase.New(MessageX, InnerExceptionX)
        End Sub

    End Class

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As New Guid("6f1d0b1e-2a4c-4e35-9a51-1c0e7d2b3a01")
        Public Shared ReadOnly Foreign_Keys As New Guid("6f1d0b1e-2a4c-4e35-9a51-1c0e7d2b3a02")
        Public Shared ReadOnly Columns As New Guid("6f1d0b1e-2a4c-4e35-9a51-1c0e7d2b3a03")
    End Class

End Namespace

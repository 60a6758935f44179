''' <summary>
''' Implementers must supply all four properties as read-write, since none is declared ReadOnly or
''' WriteOnly.
''' </summary>
Public Interface SearchInterface
    Property formXName() As String
    Property TableXName() As String
    Property SearchX() As List(Of String)
    Property NavXName() As String
End Interface

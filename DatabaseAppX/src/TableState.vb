Imports NameSpaceX.MessageControl

Public Class TableState

    Private mOwnerForm As Form
    Private mTableName As String
    Private mTotalRecords As UInt32

    ' Row / Column positions
    Public DeletedRowList, AddedRowList, ModifiedRowList, DetachedRowList As List(Of UInt32)

    Public Sub New(formX As ParentFormX, TableNameX As String)
        DeletedRowList = New List(Of UInteger)
        AddedRowList = New List(Of UInteger)
        ModifiedRowList = New List(Of UInteger)
        DetachedRowList = New List(Of UInteger)
        TableName = TableNameX
        ' Snapshot of the navigator's total at construction; DisplayState counts the table anew.
        TotalRecords = formX.NavX.TotalRecords
        mOwnerForm = formX
    End Sub

    Public ReadOnly Property UnchangedRowCount As UInt32
        Get
            ' Counts are Integer, so this subtraction runs in Long and is then narrowed to UInt32.
            ' For example, 10 total with 12 listed gives -2, which throws OverflowException.
            Return (mTotalRecords - AddedRowList.Count - DeletedRowList.Count - ModifiedRowList.Count -
                    DetachedRowList.Count)
        End Get
    End Property

    Public Property TableName As String
        Get
            Return mTableName
        End Get
        Set(value As String)
            mTableName = value
        End Set
    End Property

    Public Property OwnerForm As ParentFormX
        Get
            Return mOwnerForm
        End Get
        Set(value As ParentFormX)
            mOwnerForm = value
        End Set
    End Property

    Public Property TotalRecords As UInt32
        Get
            Return mTotalRecords
        End Get
        Set(value As UInt32)
            mTotalRecords = value
        End Set
    End Property

    Public Sub DisplayState()

        Dim maxLength As Integer = 0

        ' Rows added, deleted or edited since the form was built change the total, and the
        ' table's rows still hold the deleted ones until the save, so it is counted now.
        TotalRecords = Main.SNLDataSet.Tables(TableName).Rows.Count
        ' The "0" format prints a zero count as 0.
        Dim textRowsAdded = "Rows Added         :  " & String.Format("{0:0}", AddedRowList.Count)
        Dim textRowsDeleted = "Rows Deleted       :  " & String.Format("{0:0}", DeletedRowList.Count)
        Dim textRowsModified = "Rows Modified      :  " & String.Format("{0:0}", ModifiedRowList.Count)
        Dim textRowsDetached = "Rows Detached    :  " & String.Format("{0:0}", DetachedRowList.Count)
        Dim textUnusedRows = "Rows Unchanged  :  " & String.Format("{0:0}", UnchangedRowCount)

        Try
            ' With all four lists empty there is nothing to clear, so returning early leaves the
            ' state unchanged.
            If AddedRowList.Count = 0 And DeletedRowList.Count = 0 And ModifiedRowList.Count = 0 And _
                DetachedRowList.Count = 0 Then
                MsgX.Show(OwnerForm, TableName & " Table is current and no connection to database is needed.",
                            MessageBoxIcon.Information)

                Return ' nothing to report so get out of here
            End If

            ' can report something so compute text lengths
            maxLength = textRowsAdded.Length
            If maxLength < textRowsModified.Length Then maxLength = textRowsModified.Length

            MsgX.Show(OwnerForm, TableName & " Table" & vbCrLf & vbCrLf & textRowsAdded & vbCrLf & textRowsDeleted & vbCrLf & _
                       textRowsModified & vbCrLf & textRowsDetached & vbCrLf & textUnusedRows,
                       MessageBoxIcon.Exclamation)

            ' Lists are cleared only after the summary is shown, so each change is reported once.
            AddedRowList.Clear()
            DeletedRowList.Clear()
            ModifiedRowList.Clear()
            DetachedRowList.Clear()

        Catch ex As IndexOutOfRangeException
            ' array index is out of range - programming bug
            Dim errortext As String = ""
            ErrMsgX(ex, errortext, True) ' errortext not used
        Catch ex As OverflowException
            Dim errorText As String = "" ' errortext not used
            ErrMsgX(ex, errorText, True)
        Catch ex As Exception
            Dim errorText As String = "" ' errortext not used
            ErrMsgX(ex, errorText, True)
        End Try

    End Sub


End Class

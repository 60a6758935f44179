' Runs long database and report jobs on a shared BackgroundWorker and reports their progress and
' outcome on the Startup form. Each DoWork handler unpacks its inputs from e.Argument and calls
' into Data or Reporting on the worker thread. ProgressChanged moves the progress bar.
' RunWorkerCompleted turns change notifications back on for the open table forms, posts the
' outcome and starts a two-second timer. The timer's Tick then hides the bar and resets the status
' to "Ready.".
Imports NameSpaceX

Module AppThreads

    Public WithEvents TimerX As New Timer()
    Public CounterX As Byte = 0
    Public WithEvents workerX As New System.ComponentModel.BackgroundWorker

    Sub DoWorkReportCompleteSchema(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)

        Try

            ' A False result sets e.Cancel, so RunWorkerCompleted sees e.Cancelled and shows
            ' "Operation cancelled." rather than "Operation complete.".
            If Reporting.ReportCompleteSchema(DirectCast(e.Argument, String)) = False Then
                e.Cancel = True
            End If

        Catch ex As Exception

            ' Exceptions are caught here, so they never reach RunWorkerCompleted through e.Error.
            MessageControl.ErrMsgX(ex, "", True)

        End Try

    End Sub

    Sub DoWorkGetTables(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)

        Try

            ' The caller must pack the ArrayList in this order: DataSet, primary table name, SQL
            ' commands, request list, auto-increment list. A wrong type throws here and is caught
            ' below.
            Dim args As ArrayList = CType(e.Argument, ArrayList)
            Dim dsX As DataSet = CType(args(0), DataSet)
            Dim PrimaryTableName As String = DirectCast(args(1), String)
            Dim TableNameSQLCommands As Dictionary(Of String, String) = CType(args(2), Dictionary(Of String, String))
            Dim RequestList As Dictionary(Of String, String) = CType(args(3), Dictionary(Of String, String))
            Dim AutoIncrementList As List(Of String) = CType(args(4), List(Of String))
            ' The DataSet is passed by reference, so the tables it fills are the same objects the
            ' forms' bindings point at.
            Data.GetTablesAndMetaData(dsX, PrimaryTableName, TableNameSQLCommands, RequestList, AutoIncrementList)

        Catch ex As Exception

            MessageControl.ErrMsgX(ex, "", True)

        End Try

    End Sub

    Sub DoWorkUpdateDatabase(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)

        Try

            ' The expected order is connection string, DataSet, table name, select command.
            Dim ArgsList As ArrayList = CType(e.Argument, ArrayList)
            Dim ConnectionStringX As String = DirectCast(ArgsList(0), String)
            Dim dsX As DataSet = CType(ArgsList(1), DataSet)
            Dim TableNameX As String = DirectCast(ArgsList(2), String)
            Dim CommandStringX As String = DirectCast(ArgsList(3), String)
            Data.UpdateDatabase(ConnectionStringX, dsX, TableNameX, CommandStringX)

        Catch ex As Exception

            MessageControl.ErrMsgX(ex, "", True)

        End Try

    End Sub

    Sub DoWorkReorderKeys(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)

        Try

            ' The expected order is DataSet, old parent table, old child table, new parent table,
            ' new child table, new parent select, new child select.
            Dim FuncArgs As ArrayList = CType(e.Argument, ArrayList)
            Dim dsX As DataSet = CType(FuncArgs(0), DataSet)
            Dim OldParentTableName As String = DirectCast(FuncArgs(1), String)
            Dim OldChildTableName As String = DirectCast(FuncArgs(2), String)
            Dim NewParentTableName As String = DirectCast(FuncArgs(3), String)
            Dim NewChildTableName As String = DirectCast(FuncArgs(4), String)
            Dim NewParentSQLSelect As String = DirectCast(FuncArgs(5), String)
            Dim NewChildSQLSelect As String = DirectCast(FuncArgs(6), String)
            Data.ReorderKeys(dsX, OldParentTableName, OldChildTableName, NewParentTableName, NewChildTableName, NewParentSQLSelect, NewChildSQLSelect)

        Catch ex As Exception

            MessageControl.ErrMsgX(ex, "", True)

        End Try

    End Sub

    ''' <summary>
    ''' The worker changes the tables that the open table forms' grids are bound to, so their bindings
    ''' hear nothing from its thread while it runs and show the tables as they are once it has finished.
    ''' </summary>
    Sub HoldBindings(ByVal HoldX As Boolean)
        ' Forms that have not been created are Nothing and disposed ones are skipped, so any
        ' subset of the four may be open.
        For Each formX As ParentFormX In New ParentFormX() {Main.frmGuest, Main.frmSketch, Main.frmUnknownShow, Main.frmUnknownSketches}
            If Not formX Is Nothing AndAlso Not formX.IsDisposed Then
                ' While held, edits the worker makes to the bound tables raise no ListChanged
                ' events on the binding.
                formX.bindPrimary.RaiseListChangedEvents = Not HoldX
                ' Releasing calls ResetBindings(False), which tells bound controls to reread every
                ' row; the False means the table layout is treated as unchanged.
                If Not HoldX Then formX.bindPrimary.ResetBindings(False)
            End If
        Next
    End Sub

    Sub ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles workerX.ProgressChanged

        Try

            If My.Forms.Startup IsNot Nothing AndAlso Not My.Forms.Startup.Disposing Then
                ' Once cancellation has been requested, progress values are ignored and only the
                ' pending message is shown.
                If workerX.CancellationPending Then
                    FormControl.SetStatusMessage(My.Forms.Startup.statlblX, "Cancellation pending.")
                Else
                    ' Updates stop after the bar reaches Maximum. If the report is above Maximum,
                    ' setting Value throws, and the Catch below handles it.
                    If My.Forms.Startup.progbarX.Value < My.Forms.Startup.progbarX.Maximum Then
                        My.Forms.Startup.progbarX.Value = e.ProgressPercentage
                        ' The percentage is scaled by the bar's Maximum, not by 100. For example,
                        ' a report of 50 with Maximum 200 shows "Working ... 25% ".
                        FormControl.SetStatusMessage(My.Forms.Startup.statlblX, "Working ... " & Math.Round(e.ProgressPercentage / My.Forms.Startup.progbarX.Maximum * 100, 0) & "% ")
                    End If
                End If
            End If

        Catch ex As Exception

            MessageControl.ErrMsgX(ex, "", True)

        End Try

    End Sub

    Sub RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles workerX.RunWorkerCompleted

        Try

            ' Bindings are released before the form checks, so the table forms refresh even if the
            ' Startup form is gone.
            HoldBindings(False)
            If My.Forms.Startup IsNot Nothing Then
                If Not (My.Forms.Startup.Disposing Or My.Forms.Startup.IsDisposed) Then
                    ' Error takes precedence over Cancelled, and a run with neither is reported as
                    ' complete.
                    If e.Error IsNot Nothing Then
                        FormControl.SetStatusMessage(My.Forms.Startup.statlblX, "Error condition encountered.")
                        MessageControl.ErrMsgX(e.Error, "", True)
                    ElseIf e.Cancelled Then
                        FormControl.SetStatusMessage(My.Forms.Startup.statlblX, "Operation cancelled.")
                    Else
                        FormControl.SetStatusMessage(My.Forms.Startup.statlblX, "Operation complete.")
                    End If
                End If
            End If

            ' The interval of 2000 ms keeps the outcome message visible for two seconds before
            ' TimerHandler replaces it.
            TimerX.Interval = 2000
            TimerX.Start()

        Catch ex As Exception

            MessageControl.ErrMsgX(ex, "", True)

        End Try

    End Sub

    Sub TimerHandler(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerX.Tick
        Try

            ' Stopping first makes the reset run once per completion instead of repeating every
            ' two seconds.
            TimerX.Stop()
            My.Forms.Startup.progbarX.Visible = False
            FormControl.SetStatusMessage(My.Forms.Startup.statlblX, "Ready.")

        Catch ex As Exception

            MessageControl.ErrMsgX(ex, "", True)

        End Try
    End Sub

End Module

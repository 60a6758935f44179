Namespace NameSpaceX

    ''' <summary>
    ''' Error and message boxes for the whole program, all titled MsgX.MsgBoxTitle.
    ''' </summary>
    Public Module MessageControl

        Public Sub ErrMsgX(ByVal ex As Exception, Optional ByVal TextX As String = "", Optional ByVal ShowX As Boolean = True)
            Try
                Dim MessageX As String = ex.Message
                If Not String.IsNullOrEmpty(TextX) Then MessageX &= vbCrLf & vbCrLf & TextX
                ' Every error is logged; only a shown one stops the user.
                Console.Error.WriteLine(MsgX.MsgBoxTitle & " : " & ex.ToString & vbCrLf & TextX)
                If ShowX Then MsgX.Show(MessageX, MessageBoxIcon.Error)
            Catch exX As Exception
                Console.Error.WriteLine(exX.Message)
            End Try
        End Sub

        Public Class MsgX

            Public Shared MsgBoxTitle As String = "SNL Database"
            ''' <summary>
            ''' True closes each shown box after a few seconds, so tests and unattended runs go on.
            ''' </summary>
            Public Shared TimerOn As Boolean = False

            Public Shared Function Show(ByVal TextX As String, ByVal IconX As MessageBoxIcon) As DialogResult
                Return Show(Nothing, TextX, IconX)
            End Function

            Public Shared Function Show(ByVal OwnerX As IWin32Window, ByVal TextX As String, ByVal IconX As MessageBoxIcon) As DialogResult
                Dim TimerX As Timer = Nothing
                If TimerOn Then
                    ' The box is the form that opens after this point; the timer closes it.
                    Dim FormsBefore As New List(Of Form)(Application.OpenForms.Cast(Of Form))
                    TimerX = New Timer With {.Interval = 3000}
                    AddHandler TimerX.Tick, Sub()
                                                TimerX.Stop()
                                                For Each FormX As Form In Application.OpenForms.Cast(Of Form).ToList
                                                    If Not FormsBefore.Contains(FormX) Then FormX.Close()
                                                Next
                                            End Sub
                    TimerX.Start()
                End If
                Try
                    Return MessageBox.Show(OwnerX, TextX, MsgBoxTitle, MessageBoxButtons.OK, IconX)
                Finally
                    If TimerX IsNot Nothing Then TimerX.Dispose()
                End Try
            End Function

        End Class

    End Module

End Namespace

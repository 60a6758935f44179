' Starts the program as a single Windows Forms instance. Main routes both unhandled-exception
' events to ErrMsgX, then either runs the Startup form or, when another process with the same name
' is already running, brings that process's window forward and returns. Before Startup runs,
' ResetInfoFolders clears the XML folder and backs up the schema files. Only after that are the
' connection test and schema load done, and their result sets Startup.DatabaseMissing. The
' DataSet, the schema DataTables, the form references and the table names are module fields so the
' other forms can share them.
Imports System.Reflection
Imports System.Threading
Imports System.IO
Imports System.Text
Imports System.Runtime.InteropServices
Imports NameSpaceX.MessageControl

Module Main

    ''' <summary>
    ''' Returned as Object, so callers get the string boxed and must convert it themselves.
    ''' </summary>
    Public ReadOnly Property BuildVersion() As Object
        Get
            Return "Release"
        End Get
    End Property

    Public FormResizeRatioX As Double, FormResizeRatioY As Double
    Public TableList() As String = New String() {"GuestList", "SketchList", "UnknownShow", "UnknownSketches", "MediaOrigin", "MediaFormat", "SketchType"}

    Public frmGuest As GuestForm
    Public frmSketch As SketchForm
    Public frmUnknownShow As UnknownShowForm
    Public frmUnknownSketches As UnknownSketchesForm

    ''' <summary>
    ''' EnforceConstraints is switched on in Main before GetSchemaCollection fills this set, so
    ''' constraint rules apply from the first load.
    ''' </summary>
    Public WithEvents SNLDataSet As New System.Data.DataSet
    Public TableCollectionX As New DataTable
    Public ForeignKeyCollectionX As New DataTable
    Public ColumnCollectionX As New DataTable
    Public TableNameSQLCommands As New Dictionary(Of String, String)


    Public ReportAdditionalInformation As Boolean = False
    Public XMLStatus As Boolean = False

    ''' <summary>
    ''' The body stays empty because the Windows API function is called through platform invoke. The
    ''' call posts the show command to the target window and does not wait for it to be processed.
    ''' </summary>
    <DllImport("User32.dll", EntryPoint:="ShowWindowAsync")> _
    Public Function ShowWindowAsync(ByVal hWnd As IntPtr, ByVal swCommand As Integer) As Integer
    End Function

    ''' <summary>
    ''' Catches exceptions on any thread that nothing else handled. The thrown object is cast to
    ''' Exception so its stack trace can be passed on.
    ''' </summary>
    Public Sub UnhandledExceptionX(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        Dim ExceptionX As Exception = CType(e.ExceptionObject, Exception)
        ErrMsgX(ExceptionX, ExceptionX.StackTrace, True)
    End Sub

    ''' <summary>
    ''' Windows Forms raises this instead of the AppDomain event for exceptions thrown inside its
    ''' own message loop, so both handlers are needed.
    ''' </summary>
    Public Sub ThreadHandlerX(ByVal sender As Object, ByVal e As Threading.ThreadExceptionEventArgs)
        ErrMsgX(e.Exception, e.Exception.StackTrace, True)
    End Sub

    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment for things such as the clipboard and
    ''' drag-and-drop.
    ''' </summary>
    <STAThread()> Public Sub Main()

        Dim DomainX As AppDomain
        DomainX = AppDomain.CurrentDomain
        AddHandler DomainX.UnhandledException, AddressOf UnhandledExceptionX
        AddHandler Windows.Forms.Application.ThreadException, AddressOf ThreadHandlerX

        'Get all running processes with this program's name.
        Dim procList() As System.Diagnostics.Process = _
        System.Diagnostics.Process.GetProcessesByName("SNLDatabase")


        Try
            MsgX.TimerOn = False
            MsgX.MsgBoxTitle = "SNL Database"

            ' The process list includes this process itself, so a count of 1 is the normal first
            ' start; a count of 0 is treated the same way.
            If procList.Length = 0 Or procList.Length = 1 Then

                ' This runs before GetSchemaCollection, so the old schema files are archived
                ' before the schema is read; the folders are made whatever the connection test
                ' gives, since a database chosen later writes there too.
                ResetInfoFolders(ConfigFile.Application.OleDBSchemaFileName, _
                                                ConfigFile.Application.MetaSchemaFileName, _
                                                ConfigFile.Application.DbConstraintsFileName)
                If ConfigFile.Connection.TestConnection(Nothing) Then

                    ' Set before the schema load so the constraints it builds are checked as rows
                    ' arrive.
                    SNLDataSet.EnforceConstraints = True

                    ' Every branch runs Startup, and only DatabaseMissing differs. The flag is set
                    ' before Application.Run so the form can read it during its load.
                    If DataValidation.GetSchemaCollection(ConfigFile.Connection.ConnectionString, SNLDataSet) Then
                        Startup.DatabaseMissing = False
                        Application.Run(Startup)
                    Else
                        Startup.DatabaseMissing = True
                        Application.Run(Startup)
                    End If
                Else
                    Startup.DatabaseMissing = True
                    Application.Run(Startup)
                End If

            ElseIf procList.Length > 0 Then
                ' Minimize and then restore the window of the running instance
                ' to bring it to the foreground.
                Dim currentId As Integer = System.Diagnostics.Process.GetCurrentProcess.Id
                ' Only the first process whose Id differs from this one is restored; Exit For
                ' leaves any others untouched.
                For Each procX As System.Diagnostics.Process In procList
                    If procX.Id <> currentId Then
                        ShowWindowAsync(procX.MainWindowHandle, _
                             ShowWindowConstants.SW_SHOWMINIMIZED)
                        ShowWindowAsync(procX.MainWindowHandle, _
                             ShowWindowConstants.SW_RESTORE)
                        Exit For
                    End If
                Next
            End If
        Catch exTarget As Reflection.TargetInvocationException
            ' Listed before the general Exception catch because a more specific catch must come
            ' first to be reached.
            ErrMsgX(exTarget, "Threading Error in main module.", True)

        Catch ex As Exception
            ErrMsgX(ex, "", True)

        End Try




    End Sub

    '========================================================================
    Sub DetermineFormLocation(ByVal formX As Form)
        '========================================================================


        'Adjust the properties of each form so that it is appears on the screen without being inadvertently
        ' moved off screen due to screen resolution limitations. 

        Try
            Dim sBuilder As New StringBuilder
            sBuilder.Append("Minimum resolution is 1024x768 and you are running ")


            With Screen.PrimaryScreen

                Dim screenWidth As Int32 = .Bounds.Width
                Dim screenHeight As Int32 = .Bounds.Height

                sBuilder.AppendLine(screenWidth.ToString & "x" & screenHeight.ToString & ".")

                sBuilder.Append("Working area is ")
                sBuilder.Append(.WorkingArea.ToString & ".")



                ' The message box appears only below 800x600. Every smaller size, up to the
                ' 1920x1080 test, centres the form.
                If screenWidth < 800 Or screenHeight < 600 Then
                    MessageBox.Show(formX, sBuilder.ToString)
                    formX.StartPosition = FormStartPosition.CenterScreen 'Alert user to the resolution and remind them what the minimum res is.
                ElseIf screenWidth < 1024 Or screenHeight < 768 Then
                    formX.StartPosition = FormStartPosition.CenterScreen
                ElseIf screenWidth < 1280 Or screenHeight < 1024 Then
                    formX.StartPosition = FormStartPosition.CenterScreen
                ElseIf screenWidth < 1400 Or screenHeight < 1050 Then
                    formX.StartPosition = FormStartPosition.CenterScreen
                ElseIf screenWidth < 1600 Or screenHeight < 1200 Then
                    formX.StartPosition = FormStartPosition.CenterScreen
                ElseIf screenWidth < 1920 Or screenHeight < 1080 Then
                    formX.StartPosition = FormStartPosition.CenterScreen

                ElseIf formX.Name = "Startup" Then
                    formX.StartPosition = FormStartPosition.CenterScreen
                ElseIf formX.Name = "xfrmSketch" Then
                    formX.StartPosition = FormStartPosition.Manual
                    ' A fixed place in screen coordinates, which fits only on the large screens
                    ' that reach this branch.
                    formX.Location = New Point(250, 780)

                ElseIf formX.Name = "xfrmGuest" Then
                    formX.StartPosition = FormStartPosition.Manual
                    formX.Location = New Point(250, 780)
                Else
                    formX.StartPosition = FormStartPosition.CenterScreen

                End If

            End With
        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try
    End Sub


    ''' <summary>
    ''' Values follow the Windows show-window commands. Some names share a value, such as SW_NORMAL
    ''' with SW_SHOWNORMAL and SW_MAX with SW_FORCEMINIMIZE.
    ''' </summary>
    Enum ShowWindowConstants As Integer
        SW_HIDE = &H0
        SW_SHOWNORMAL = &H1
        SW_NORMAL = &H1
        SW_SHOWMINIMIZED = &H2
        SW_SHOWMAXIMIZED = &H3
        SW_MAXIMIZE = &H3
        SW_SHOWNOACTIVATE = &H4
        SW_SHOW = &H5
        SW_MINIMIZE = &H6
        SW_SHOWMINNOACTIVE = &H7
        SW_SHOWNA = &H8
        SW_RESTORE = &H9
        SW_SHOWDEFAULT = &HA
        SW_FORCEMINIMIZE = &HB
        SW_MAX = &HB
    End Enum

    Private Sub ResetInfoFolders(ByVal ParamArray FileGroupX() As String)

        Try
            Const SchemaBakExt As String = ".Bak"
            Dim SchemaFileX As FileInfo
            Dim SchemaFileNameX As String
            Dim InfoFolderX As DirectoryInfo
            Dim XmlFolderX As DirectoryInfo

            XmlFolderX = New DirectoryInfo(ConfigFile.Application.XmlPath)
            If Not XmlFolderX.Exists Then
                XmlFolderX.Create()
            Else
                ' Deletes only the top-level files of the folder. GetFiles does not go into
                ' subfolders.
                For Each SchemaFileX In XmlFolderX.GetFiles
                    SchemaFileX.Delete()
                Next
            End If

            InfoFolderX = New DirectoryInfo(ConfigFile.Application.InfoPath)
            If Not InfoFolderX.Exists Then
                InfoFolderX.Create()
            Else
                ' Each name is a path to a schema file. A missing file and an empty file are both
                ' left alone, so an earlier backup survives an empty result.
                For Each SchemaFileNameX In FileGroupX
                    SchemaFileX = New System.IO.FileInfo(SchemaFileNameX)
                    ' Replace with start 1 and count 1 changes only the first ".Txt",
                    ' case-sensitively, so "Schema.Txt" becomes "Schema.Bak".
                    Dim BakFileX As String = Replace(SchemaFileNameX, ".Txt", SchemaBakExt, 1, 1)

                    If SchemaFileX.Exists Then
                        If SchemaFileX.Length > 0 Then
                            ' CopyTo without an overwrite flag throws when the target exists, so
                            ' the old backup is removed first.
                            If File.Exists(BakFileX) Then
                                File.Delete(BakFileX)
                            End If
                            SchemaFileX.CopyTo(BakFileX)
                            ' Removing the original after copying leaves the file name free for
                            ' the schema that is written next.
                            SchemaFileX.Delete()
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            ErrMsgX(ex, "", True)
        End Try

    End Sub


End Module

Imports Mono.Data.Sqlite

' The program keeps its data in shared state, so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A fresh copy of the shipped database for each test, read as Main reads it at start.
''' </summary>
Public Module TestDataX

    Public Function NewDatabaseX(Optional ByVal ExtraSqlX As String = "") As String
        Dim FolderX As String = IO.Path.Combine(IO.Path.GetTempPath(), "SNLTest" & Guid.NewGuid.ToString("N")) & "/"
        IO.Directory.CreateDirectory(FolderX)
        Using ConnX As New SqliteConnection("Data Source=" & FolderX & "SNL.mdb")
            ConnX.Open()
            Using CommandX As New SqliteCommand(IO.File.ReadAllText(AppDomain.CurrentDomain.BaseDirectory & "SNL.sql") & ExtraSqlX, ConnX)
                CommandX.ExecuteNonQuery()
            End Using
        End Using
        MessageControl.MsgX.TimerOn = True
        ' Mono posts a BackgroundWorker's completion through one control, made on the first thread
        ' that built a form, and xunit may run this test on another thread: the control is made here.
        Dim PostControlX As New Control
        PostControlX.CreateControl()
        GetType(WindowsFormsSynchronizationContext).GetField("invoke_control", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, PostControlX)
        DatabaseAppX.My.MySettings.Default.DatabasePath = FolderX
        Main.SNLDataSet = New DataSet
        Main.XMLStatus = False
        Main.FormResizeRatioX = 1 : Main.FormResizeRatioY = 1 ' as Startup_Load sets them at 96 dpi
        Main.frmGuest = Nothing : Main.frmSketch = Nothing : Main.frmUnknownShow = Nothing : Main.frmUnknownSketches = Nothing
        ' Main archives the Info reports and empties the Xml folder before reading the schema.
        GetType(Main).GetMethod("ResetInfoFolders", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, _
            New Object() {New String() {ConfigFile.Application.OleDBSchemaFileName, ConfigFile.Application.MetaSchemaFileName, ConfigFile.Application.DbConstraintsFileName}})
        Assert.True(DataValidation.GetSchemaCollection(ConfigFile.Connection.ConnectionString, Main.SNLDataSet))
        Return FolderX
    End Function

    ''' <summary>
    ''' One value read back from the database file.
    ''' </summary>
    Public Function ReadBackX(ByVal SqlX As String) As Object
        Using ConnX As New SqliteConnection("Data Source=" & ConfigFile.Connection.FullName)
            ConnX.Open()
            Using CommandX As New SqliteCommand(SqlX, ConnX)
                Return CommandX.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Builds a table form as Startup's Show Table does.
    ''' </summary>
    Public Function BuildFormX(Of T As {ParentFormX, New})(Optional ByVal ExtraSqlX As String = "") As T
        NewDatabaseX(ExtraSqlX)
        Dim FormX As New T
        FormX.BuildForm()
        Application.DoEvents()
        Return FormX
    End Function

    ''' <summary>
    ''' Types into a text box as a user does, so the edit is recorded.
    ''' </summary>
    Public Sub TypeX(ByVal FormX As ParentFormX, ByVal BoxNameX As String, ByVal TextX As String)
        FormX.ControlInputs.FocusFound(FormX.Controls(BoxNameX), EventArgs.Empty)
        FormX.Controls(BoxNameX).Text = TextX
        FormX.ControlInputs.FocusLost(FormX.Controls(BoxNameX), EventArgs.Empty)
    End Sub

    Public Sub ClickX(ByVal FormX As Form, ByVal ButtonNameX As String)
        CType(FormX.Controls(ButtonNameX), Button).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Answers the next file dialog as its user does: types the file's full name and presses Open.
    ''' </summary>
    Public Sub AnswerFileDialogX(ByVal FileX As String)
        Dim TimerX As New Timer With {.Interval = 1000}
        AddHandler TimerX.Tick, Sub()
                                    TimerX.Stop()
                                    Dim DialogX As Form = Application.OpenForms.Cast(Of Form).Last
                                    DialogX.Controls.OfType(Of ComboBox).First(Function(BoxX) BoxX.DropDownStyle = ComboBoxStyle.DropDown).Text = FileX
                                    DialogX.AcceptButton.PerformClick()
                                End Sub
        TimerX.Start()
    End Sub

End Module

''' <summary>
''' Gathers the program's stored settings into two groups of shared properties: Connection builds
''' the OleDb connection string and database folder and hands out each table's SQL select text and
''' table name, while Application derives folder and file paths from the program's base directory
''' and holds record colors, button name lists and image and icon choices. Most values are read from
''' My.Settings on every access, so nothing is cached and a changed setting shows up on the next
''' read. Setters that choose a folder or file check it first and write and save the setting only if
''' the check passes. Connection.Path falls back to Application.AppPath when its setting is empty,
''' and many Application paths are built by joining AppPath, a folder setting and a file setting.
''' </summary>
Public Class ConfigFile

    Class Connection
        Public Shared ReadOnly Property ConnectionString() As String
            Get
                ' The pieces are joined with no separator, so Path must end with one. For example,
                ' a Path of C:\Data\ and a DatabaseName of guests.mdb put C:\Data\guests.mdb
                ' between the start and end strings.
                Return My.Settings.ConnStartString & Path & My.Settings.DatabaseName & My.Settings.ConnEndString
            End Get
        End Property
        ''' <summary>
        ''' Builds the same string as ConnectionString, but uses the given folder in place of Path.
        ''' The Path setter calls it to vet a folder before saving. Any exception, from building the
        ''' connection or from opening it, is passed to ErrMsgX, and the result is False.
        ''' </summary>
        Shared Function TestConnection(Optional ByVal PathX As String = Nothing) As Boolean
            Try
                ' Only Nothing falls back to the current Path; an empty string is used as given,
                ' which leaves no folder before the database name.
                If PathX Is Nothing Then PathX = Path
                Dim DB As New OleDb.OleDbConnection(My.Settings.ConnStartString & PathX & My.Settings.DatabaseName & My.Settings.ConnEndString)
                With DB
                    .Open()
                    ' Only the open is tested; the connection is not kept.
                    .Close()
                End With
                Return True
            Catch ex As Exception
                ' The exception is passed with an empty message text.
                NameSpaceX.MessageControl.ErrMsgX(ex, "", True)
                Return False
            End Try
        End Function

        Public Shared Property Path() As String
            Get
                ' In Visual Basic, comparing a Nothing string with String.Empty gives True, so an
                ' unset value also falls back to AppPath.
                If My.Settings.DatabasePath = String.Empty Then
                    Return ConfigFile.Application.AppPath
                Else
                    Return My.Settings.DatabasePath
                End If
            End Get
            Set(ByVal Value As String)
                ' AndAlso stops at the first failing check, so a missing folder is rejected
                ' without a connection attempt or an error message. A folder equal to AppPath is
                ' stored as the empty setting, which stands for it. A rejected value
                ' leaves the old setting in place and reports nothing to the caller.
                If IO.Directory.Exists(Value) AndAlso TestConnection(Value) Then
                    ' Storing AppPath as the empty setting means the getter follows BaseDirectory
                    ' at read time instead of keeping a fixed copy of the folder.
                    My.Settings.DatabasePath = If(Value = ConfigFile.Application.AppPath, String.Empty, Value)
                    My.Settings.Save()
                End If
            End Set
        End Property

        Public Shared ReadOnly Property Name() As String
            Get
                Return My.Settings.DatabaseName
            End Get
        End Property

        Public Shared ReadOnly Property FullName() As String
            Get
                ' Plain concatenation, so this relies on the same trailing separator as
                ' ConnectionString.
                Return Path & Name
            End Get
        End Property

        ''' <summary>
        ''' Each of these SQL and table-name properties returns its setting unchanged, with no check
        ''' that the text or the table is valid.
        ''' </summary>
        Public Shared ReadOnly Property GuestSQLSelect() As String
            Get
                Return My.Settings.GuestSQLSelect
            End Get
        End Property
        Public Shared ReadOnly Property GuestTableName() As String
            Get
                Return My.Settings.GuestTableName
            End Get
        End Property

        Public Shared ReadOnly Property NewGuestSQLSelect() As String
            Get
                Return My.Settings.NewGuestSQLSelect
            End Get
        End Property
        Public Shared ReadOnly Property NewGuestTableName() As String
            Get
                Return My.Settings.NewGuestTableName
            End Get
        End Property

        Public Shared ReadOnly Property SketchSQLSelect() As String
            Get
                Return My.Settings.SketchSQLSelect
            End Get
        End Property
        Public Shared ReadOnly Property SketchTableName() As String
            Get
                Return My.Settings.SketchTableName
            End Get
        End Property

        Public Shared ReadOnly Property NewSketchSQLSelect() As String
            Get
                Return My.Settings.NewSketchSQLSelect
            End Get
        End Property
        Public Shared ReadOnly Property NewSketchTableName() As String
            Get
                Return My.Settings.NewSketchTablename
            End Get
        End Property

        Public Shared ReadOnly Property UnknownShowSQLSelect() As String
            Get
                Return My.Settings.UnknownShowSQLSelect
            End Get
        End Property
        Public Shared ReadOnly Property UnknownShowTableName() As String
            Get
                Return My.Settings.UnknownShowTableName
            End Get
        End Property

        Public Shared ReadOnly Property UnknownSketchesSQLSelect() As String
            Get
                Return My.Settings.UnknownSketchesSQLSelect
            End Get
        End Property
        Public Shared ReadOnly Property UnknownSketchesTableName() As String
            Get
                Return My.Settings.UnknownSketchesTableName
            End Get
        End Property
        Public Shared ReadOnly Property MediaFormatSQLSelect() As String
            Get
                Return My.Settings.MediaFormatSQLSelect
            End Get
        End Property
        Public Shared ReadOnly Property MediaFormatTableName() As String
            Get
                Return My.Settings.MediaFormatTableName
            End Get
        End Property
        Public Shared ReadOnly Property MediaOriginSQLSelect() As String
            Get
                Return My.Settings.MediaOriginSQLSelect
            End Get
        End Property
        Public Shared ReadOnly Property MediaOriginTableName() As String
            Get
                Return My.Settings.MediaOriginTableName
            End Get
        End Property
        Public Shared ReadOnly Property SketchTypeSQLSelect() As String
            Get
                Return My.Settings.SketchTypeSQLSelect
            End Get
        End Property
        Public Shared ReadOnly Property SketchTypeTableName() As String
            Get
                Return My.Settings.SketchTypeTableName
            End Get
        End Property


    End Class

    Class Application
        Public Shared ReadOnly Property ParentButtonNames() As String()
            Get
                Try
                    ' Replace with a start of 1 and a count of -1 removes every space, and Split
                    ' then cuts on each comma. For example, "Guests, Sketches ,Media" gives
                    ' {"Guests", "Sketches", "Media"}. A trailing comma adds a final empty entry,
                    ' and an empty setting gives a one-element array holding "". If an exception
                    ' is caught, the result is Nothing, so callers must check for it.
                    Return Split(Replace(My.Settings.PrimaryButtons, " ", "", 1, -1, CompareMethod.Text), ",", -1, CompareMethod.Text)
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

        Public Shared ReadOnly Property ChildButtonNames() As String()
            Get
                Try
                    ' Same parsing as ParentButtonNames, but applied to SecondaryButtons.
                    Return Split(Replace(My.Settings.SecondaryButtons, " ", "", 1, -1, CompareMethod.Text), ",", -1, CompareMethod.Text)
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Unlike the image and icon setters below, the color setters change the setting without
        ''' calling Save.
        ''' </summary>
        Public Shared Property AddedRecordColor() As Color
            Get
                Return My.Settings.DefaultFontColor_Added
            End Get
            Set(ByVal value As Color)
                My.Settings.DefaultFontColor_Added = value
            End Set
        End Property
        Public Shared Property DeletedRecordColor() As Color
            Get
                Return My.Settings.DefaultFontColor_Deleted
            End Get
            Set(ByVal value As Color)
                My.Settings.DefaultFontColor_Deleted = value
            End Set
        End Property
        Public Shared Property ModifiedRecordColor() As Color
            Get
                Return My.Settings.DefaultFontColor_Modified
            End Get
            Set(ByVal value As Color)
                My.Settings.DefaultFontColor_Modified = value
            End Set
        End Property
        Public Shared Property UnchangedRecordColor() As Color
            Get
                Return My.Settings.DefaultFontColor_Unchanged
            End Get
            Set(ByVal value As Color)
                My.Settings.DefaultFontColor_Unchanged = value
            End Set
        End Property
        Public Shared ReadOnly Property AppPath() As String
            Get
                ' Every path below is built by direct concatenation onto this value. So each
                ' folder setting must also end with a separator before a file name is appended to
                ' it.
                Return System.AppDomain.CurrentDomain.BaseDirectory
            End Get
        End Property

        Public Shared ReadOnly Property ImagePath() As String
            Get
                ' For example, a PreviewFolder of Previews\ gives the base directory followed by
                ' Previews\.
                Return AppPath & My.Settings.PreviewFolder
            End Get
        End Property

        Public Shared ReadOnly Property InfoPath() As String
            Get
                Return AppPath & My.Settings.InfoFolder
            End Get
        End Property

        Public Shared ReadOnly Property XmlPath() As String
            Get
                Return AppPath & My.Settings.XmlFolder
            End Get
        End Property

        Public Shared ReadOnly Property BackgroundPath() As String
            Get
                Return AppPath & My.Settings.BackgroundFolder
            End Get
        End Property

        Public Shared ReadOnly Property IconPath() As String
            Get
                Return AppPath & My.Settings.IconFolder
            End Get
        End Property

        Public Shared ReadOnly Property HelpPath() As String
            Get
                Return AppPath & My.Settings.HelpFolder
            End Get
        End Property

        Public Shared ReadOnly Property OleDBSchemaFileName() As String
            Get
                ' The file name is appended to InfoPath, which is AppPath followed by InfoFolder.
                Return InfoPath & My.Settings.OleDBSchemaFileName
            End Get
        End Property

        Public Shared ReadOnly Property MetaSchemaFileName() As String
            Get
                Return InfoPath & My.Settings.MetaSchemaFileName
            End Get
        End Property

        Public Shared ReadOnly Property DbConstraintsFileName() As String
            Get
                Return InfoPath & My.Settings.DbConstraintsFileName
            End Get
        End Property

        Public Shared ReadOnly Property XMLSchemaFileName() As String
            Get
                Return XmlPath & My.Settings.XMLSchemaFileName
            End Get
        End Property


        Public Shared Property AppIcon() As String
            Get
                Return IconPath & My.Settings.AppIcon
            End Get
            Set(ByVal Value As String)
                Try
                    ' Loading the icon proves the file exists in the icon folder and can be read
                    ' as an icon. Only the bare file name is stored, never the full path. If the
                    ' load fails, the setting stays unchanged and the exception goes to ErrMsgX
                    ' with the given text.
                    Dim testIcon As New Icon(IconPath & Value)
                    testIcon.Dispose()
                    My.Settings.AppIcon = Value.ToString
                    My.Settings.Save()
                Catch ex As Exception
                    NameSpaceX.MessageControl.ErrMsgX(ex, "Unable to set icon. Either file is malformed or location is not icon folder.", True)
                End Try
            End Set
        End Property

        Public Shared Property StartUpImage() As String
            Get
                ' Each read loads the whole image to check it. If it can't be loaded, the path to
                ' BlankImage is returned instead, and that file is not checked.
                If ValidImage(BackgroundPath & My.Settings.StartUpBackgroundImage) Then
                    Return BackgroundPath & My.Settings.StartUpBackgroundImage
                Else
                    Return BackgroundPath & My.Settings.BlankImage
                End If
            End Get
            Set(ByVal value As String)
                Try
                    ' ValidImage catches its own errors, so an unreadable file just skips the save
                    ' without a message. This Catch only sees exceptions from assigning or saving
                    ' the setting.
                    If ValidImage(BackgroundPath & value) Then
                        My.Settings.StartUpBackgroundImage = value
                        My.Settings.Save()
                    End If
                Catch ex As Exception
                    NameSpaceX.MessageControl.ErrMsgX(ex, "Unable to set background image. Either file is malformed or location is not background folder.", True)
                End Try
            End Set
        End Property

        Public Shared Property BackImage() As String
            Get
                ' Same fallback as StartUpImage, but it reads FormBackgroundImage.
                If ValidImage(BackgroundPath & My.Settings.FormBackgroundImage) Then
                    Return BackgroundPath & My.Settings.FormBackgroundImage
                Else
                    Return BackgroundPath & My.Settings.BlankImage
                End If
            End Get
            Set(ByVal value As String)
                Try
                    ' As in the StartUpImage setter, a file that fails the check leaves the
                    ' setting unchanged and produces no message.
                    If ValidImage(BackgroundPath & value) Then
                        My.Settings.FormBackgroundImage = value
                        My.Settings.Save()
                    End If
                Catch ex As Exception
                    NameSpaceX.MessageControl.ErrMsgX(ex, "Unable to set background image. Either file is malformed or location is not background folder.", True)
                End Try
            End Set
        End Property

        Public Shared ReadOnly Property TitleImage() As String
            Get
                ' Read-only, so the stored TitleImage can't be changed here. A missing or
                ' unreadable file falls back to BlankImage.
                If ValidImage(BackgroundPath & My.Settings.TitleImage) Then
                    Return BackgroundPath & My.Settings.TitleImage
                Else
                    Return BackgroundPath & My.Settings.BlankImage
                End If
            End Get
        End Property


        Public Shared ReadOnly Property HelpFileName() As String
            Get
                ' The help file name is appended to HelpPath, with no check that the file exists.
                Return HelpPath & My.Settings.HelpFile
            End Get
        End Property

        ''' <summary>
        ''' Returns False for any exception from Image.FromFile, such as a missing file, an empty
        ''' name or content that isn't an image.
        ''' </summary>
        Public Shared Function ValidImage(ByVal FileNameX As String) As Boolean

            Try
                Dim ImageX As Image
                ImageX = Image.FromFile(FileNameX)
                ' Image.FromFile holds the file until the image is disposed.
                ImageX.Dispose()
                Return True
            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Uses the same load-then-dispose test as the AppIcon setter, but takes a full path and
        ''' returns False instead of reporting the error.
        ''' </summary>
        Public Shared Function ValidIcon(ByVal FileNameX As String) As Boolean
            Try
                Dim IconX As New Icon(FileNameX)
                IconX.Dispose()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

End Class

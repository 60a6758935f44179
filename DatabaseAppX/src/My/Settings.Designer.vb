Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' The program's settings (Settings.settings): user scope for those the program saves.
    ''' </summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property DatabasePath() As String
            Get
                Return CType(Me("DatabasePath"), String)
            End Get
            Set(ByVal value As String)
                Me("DatabasePath") = value
            End Set
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("SNL.mdb")> _
        Public ReadOnly Property DatabaseName() As String
            Get
                Return CType(Me("DatabaseName"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=")> _
        Public ReadOnly Property ConnStartString() As String
            Get
                Return CType(Me("ConnStartString"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute(";Persist Security Info=False")> _
        Public ReadOnly Property ConnEndString() As String
            Get
                Return CType(Me("ConnEndString"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("GuestList")> _
        Public ReadOnly Property GuestTableName() As String
            Get
                Return CType(Me("GuestTableName"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("SELECT * FROM GuestList")> _
        Public ReadOnly Property GuestSQLSelect() As String
            Get
                Return CType(Me("GuestSQLSelect"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("SketchList")> _
        Public ReadOnly Property SketchTableName() As String
            Get
                Return CType(Me("SketchTableName"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("SELECT * FROM SketchList")> _
        Public ReadOnly Property SketchSQLSelect() As String
            Get
                Return CType(Me("SketchSQLSelect"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("UnknownShow")> _
        Public ReadOnly Property UnknownShowTableName() As String
            Get
                Return CType(Me("UnknownShowTableName"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("SELECT * FROM UnknownShow")> _
        Public ReadOnly Property UnknownShowSQLSelect() As String
            Get
                Return CType(Me("UnknownShowSQLSelect"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("UnknownSketches")> _
        Public ReadOnly Property UnknownSketchesTableName() As String
            Get
                Return CType(Me("UnknownSketchesTableName"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("SELECT * FROM UnknownSketches")> _
        Public ReadOnly Property UnknownSketchesSQLSelect() As String
            Get
                Return CType(Me("UnknownSketchesSQLSelect"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("MediaOrigin")> _
        Public ReadOnly Property MediaOriginTableName() As String
            Get
                Return CType(Me("MediaOriginTableName"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("SELECT * FROM MediaOrigin")> _
        Public ReadOnly Property MediaOriginSQLSelect() As String
            Get
                Return CType(Me("MediaOriginSQLSelect"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("MediaFormat")> _
        Public ReadOnly Property MediaFormatTableName() As String
            Get
                Return CType(Me("MediaFormatTableName"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("SELECT * FROM MediaFormat")> _
        Public ReadOnly Property MediaFormatSQLSelect() As String
            Get
                Return CType(Me("MediaFormatSQLSelect"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("SketchType")> _
        Public ReadOnly Property SketchTypeTableName() As String
            Get
                Return CType(Me("SketchTypeTableName"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("SELECT * FROM SketchType")> _
        Public ReadOnly Property SketchTypeSQLSelect() As String
            Get
                Return CType(Me("SketchTypeSQLSelect"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("NewGuestList")> _
        Public ReadOnly Property NewGuestTableName() As String
            Get
                Return CType(Me("NewGuestTableName"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("SELECT * FROM NewGuestList")> _
        Public ReadOnly Property NewGuestSQLSelect() As String
            Get
                Return CType(Me("NewGuestSQLSelect"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("NewSketchList")> _
        Public ReadOnly Property NewSketchTablename() As String
            Get
                Return CType(Me("NewSketchTablename"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("SELECT * FROM NewSketchList")> _
        Public ReadOnly Property NewSketchSQLSelect() As String
            Get
                Return CType(Me("NewSketchSQLSelect"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Edit, Add, Delete, Save, Cancel, Search")> _
        Public ReadOnly Property PrimaryButtons() As String
            Get
                Return CType(Me("PrimaryButtons"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Grid, ChangeSort, List, Preview, Browse")> _
        Public ReadOnly Property SecondaryButtons() As String
            Get
                Return CType(Me("SecondaryButtons"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Preview/")> _
        Public ReadOnly Property PreviewFolder() As String
            Get
                Return CType(Me("PreviewFolder"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Info/")> _
        Public ReadOnly Property InfoFolder() As String
            Get
                Return CType(Me("InfoFolder"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Xml/")> _
        Public ReadOnly Property XmlFolder() As String
            Get
                Return CType(Me("XmlFolder"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Backgrounds/")> _
        Public ReadOnly Property BackgroundFolder() As String
            Get
                Return CType(Me("BackgroundFolder"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Icons/")> _
        Public ReadOnly Property IconFolder() As String
            Get
                Return CType(Me("IconFolder"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Help/")> _
        Public ReadOnly Property HelpFolder() As String
            Get
                Return CType(Me("HelpFolder"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("SNLHelp.htm")> _
        Public ReadOnly Property HelpFile() As String
            Get
                Return CType(Me("HelpFile"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("OleDbSchema.Txt")> _
        Public ReadOnly Property OleDBSchemaFileName() As String
            Get
                Return CType(Me("OleDBSchemaFileName"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("MetaSchema.Txt")> _
        Public ReadOnly Property MetaSchemaFileName() As String
            Get
                Return CType(Me("MetaSchemaFileName"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("DbConstraints.Txt")> _
        Public ReadOnly Property DbConstraintsFileName() As String
            Get
                Return CType(Me("DbConstraintsFileName"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("SNLSchema.Xml")> _
        Public ReadOnly Property XMLSchemaFileName() As String
            Get
                Return CType(Me("XMLSchemaFileName"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Blank.Bmp")> _
        Public ReadOnly Property BlankImage() As String
            Get
                Return CType(Me("BlankImage"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Blank.Bmp")> _
        Public ReadOnly Property TitleImage() As String
            Get
                Return CType(Me("TitleImage"), String)
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("SNL.ico")> _
        Public Property AppIcon() As String
            Get
                Return CType(Me("AppIcon"), String)
            End Get
            Set(ByVal value As String)
                Me("AppIcon") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Blank.Bmp")> _
        Public Property StartUpBackgroundImage() As String
            Get
                Return CType(Me("StartUpBackgroundImage"), String)
            End Get
            Set(ByVal value As String)
                Me("StartUpBackgroundImage") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Blank.Bmp")> _
        Public Property FormBackgroundImage() As String
            Get
                Return CType(Me("FormBackgroundImage"), String)
            End Get
            Set(ByVal value As String)
                Me("FormBackgroundImage") = value
            End Set
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("500")> _
        Public ReadOnly Property BackgroundLoadDelay() As Integer
            Get
                Return CType(Me("BackgroundLoadDelay"), Integer)
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("ForestGreen")> _
        Public Property DefaultFontColor_Added() As Global.System.Drawing.Color
            Get
                Return CType(Me("DefaultFontColor_Added"), Global.System.Drawing.Color)
            End Get
            Set(ByVal value As Global.System.Drawing.Color)
                Me("DefaultFontColor_Added") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Red")> _
        Public Property DefaultFontColor_Deleted() As Global.System.Drawing.Color
            Get
                Return CType(Me("DefaultFontColor_Deleted"), Global.System.Drawing.Color)
            End Get
            Set(ByVal value As Global.System.Drawing.Color)
                Me("DefaultFontColor_Deleted") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("LightSkyBlue")> _
        Public Property DefaultFontColor_Modified() As Global.System.Drawing.Color
            Get
                Return CType(Me("DefaultFontColor_Modified"), Global.System.Drawing.Color)
            End Get
            Set(ByVal value As Global.System.Drawing.Color)
                Me("DefaultFontColor_Modified") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Gold")> _
        Public Property DefaultFontColor_Unchanged() As Global.System.Drawing.Color
            Get
                Return CType(Me("DefaultFontColor_Unchanged"), Global.System.Drawing.Color)
            End Get
            Set(ByVal value As Global.System.Drawing.Color)
                Me("DefaultFontColor_Unchanged") = value
            End Set
        End Property

    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.DatabaseAppX.My.MySettings
            Get
                Return Global.DatabaseAppX.My.MySettings.Default
            End Get
        End Property

    End Module

End Namespace

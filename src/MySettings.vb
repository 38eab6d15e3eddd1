Namespace MAP
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "10.0.0.0"), _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    ''' <summary>
    ''' Settings are user-scoped and persist through ApplicationSettingsBase. Default is a
    ''' synchronized wrapper shared by the whole process.
    ''' </summary>
    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

    ''' <summary>
    ''' Every caller gets this one shared instance, including My.Settings. A value assigned anywhere
    ''' in the process is therefore seen by all other readers at once, even before it is saved.
    ''' </summary>
    Public Shared ReadOnly Property [Default]() As MySettings
        Get
            ' The wrapper that Synchronized returns serialises each indexer call. Reads and writes
            ' from several threads therefore never interleave within one get or set, but a read
            ' followed by a write is not atomic.
            Return defaultInstance
        End Get
    End Property

    ''' <summary>
    ''' When no saved value exists, the settings infrastructure converts the attribute's "0" string
    ''' to Integer. The getter below only unboxes the result and does no parsing of its own.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property ExecutionMode() As Integer
        Get
            ' Each key string must equal its property name. Renaming a property changes the stored
            ' key, so previously saved values stop loading.
            Return CType(Me("ExecutionMode"), Integer)
        End Get
        Set(ByVal value As Integer)
            ' Assigned values reach the user's file only after Save is called on the settings.
            Me("ExecutionMode") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property MapKind() As Integer
        Get
            ' The first indexer access on the instance loads the whole settings group from the
            ' provider. Later reads of any property return the in-memory values.
            Return CType(Me("MapKind"), Integer)
        End Get
        Set(ByVal value As Integer)
            ' Writing through the indexer raises SettingChanging before storing. If a handler sets
            ' Cancel, the old value stays in place.
            Me("MapKind") = value
        End Set
    End Property

    ''' <summary>
    ''' This defaults to empty, so no connection exists until one is configured.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property ConnectionString() As String
        Get
            ' Until a value is assigned, this returns the empty default. String.IsNullOrEmpty
            ' covers both that default and an explicitly assigned Nothing.
            Return CStr(Me("ConnectionString"))
        End Get
        Set(ByVal value As String)
            Me("ConnectionString") = value
        End Set
    End Property

    ''' <summary>
    ''' The default map centre latitude and the longitude below are used until the user moves the
    ''' map.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("47.7383689")> _
    Public Property CenterPointLatitude() As Double
        Get
            ' CType only unboxes here, because the declared Double type already drives the
            ' conversion of the stored text on load.
            Return CType(Me("CenterPointLatitude"), Double)
        End Get
        Set(ByVal value As Double)
            ' Latitude and longitude are separate settings. A caller that moves the centre should
            ' assign both before Save, or a later load can pair a new latitude with an old
            ' longitude.
            Me("CenterPointLatitude") = value
        End Set
    End Property

    ''' <summary>
    ''' The key keeps the spelling "Longtitude". Changing it loses saved values.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("29.550393")> _
    Public Property CenterPointLongtitude() As Double
        Get
            Return CType(Me("CenterPointLongtitude"), Double)
        End Get
        Set(ByVal value As Double)
            Me("CenterPointLongtitude") = value
        End Set
    End Property

    ''' <summary>
    ''' This is the default map zoom.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("15")> _
    Public Property ZoomLevel() As Double
        Get
            ' ZoomLevel is a Double, so fractional zoom values round-trip. For example, the "15"
            ' default is read back as 15.0.
            Return CType(Me("ZoomLevel"), Double)
        End Get
        Set(ByVal value As Double)
            Me("ZoomLevel") = value
        End Set
    End Property

    ''' <summary>
    ''' The value is a System.Drawing.Size, so the "800, 600" default is parsed by that type's
    ''' converter as width and height.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("800, 600")> _
    Public Property MainWindowSize() As Global.System.Drawing.Size
        Get
            Return CType(Me("MainWindowSize"), Global.System.Drawing.Size)
        End Get
        Set(ByVal value As Global.System.Drawing.Size)
            ' Size is a structure, so the getter hands back a copy. To change one dimension, read
            ' the Size, change Width or Height on that copy, and assign the whole value back here.
            Me("MainWindowSize") = value
        End Set
    End Property

    ''' <summary>
    ''' The default is 2. The getter applies no range check, so any saved integer comes back
    ''' unchanged, and the caller must map it to a window state.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("2")> _
    Public Property MainWindowState() As Integer
        Get
            Return CType(Me("MainWindowState"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("MainWindowState") = value
        End Set
    End Property

    ''' <summary>
    ''' This defaults to True for a new user settings file.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property ShouldUpgrade() As Boolean
        Get
            Return CType(Me("ShouldUpgrade"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("ShouldUpgrade") = value
        End Set
    End Property

    ''' <summary>
    ''' When nothing has been saved, the Date type converter turns the default string into a Date.
    ''' The getter then only unboxes it.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("1980-01-01")> _
    Public Property DateEndPeriod() As Date
        Get
            Return CType(Me("DateEndPeriod"), Date)
        End Get
        Set(ByVal value As Date)
            Me("DateEndPeriod") = value
        End Set
    End Property

    ''' <summary>
    ''' The default is False.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property PeriodExpired() As Boolean
        Get
            ' PeriodExpired and DateEndPeriod are stored independently, and nothing here keeps
            ' them consistent. Code that updates one must set the other itself.
            Return CType(Me("PeriodExpired"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("PeriodExpired") = value
        End Set
    End Property

    ''' <summary>
    ''' Like every setting in this class, LicenseOwner is user-scoped. Each Windows user account
    ''' therefore keeps its own value in its own settings file.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property LicenseOwner() As String
        Get
            Return CStr(Me("LicenseOwner"))
        End Get
        Set(ByVal value As String)
            Me("LicenseOwner") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property AnswerKey() As String
        Get
            ' As with LicenseOwner, this returns the empty default until a value is assigned.
            Return CStr(Me("AnswerKey"))
        End Get
        Set(ByVal value As String)
            Me("AnswerKey") = value
        End Set
    End Property

    ''' <summary>
    ''' The default is 32.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("32")> _
    Public Property Accuracy() As Integer
        Get
            ' No bounds are enforced on Accuracy. Any integer that is assigned is stored and
            ' returned as is.
            Return CType(Me("Accuracy"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("Accuracy") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property ShowCheckPoints() As Boolean
        Get
            ' ShowCheckPoints and ShowTrace both default to True, so checkpoints and trace start
            ' visible for a new user.
            Return CType(Me("ShowCheckPoints"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("ShowCheckPoints") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property ShowTrace() As Boolean
        Get
            Return CType(Me("ShowTrace"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("ShowTrace") = value
        End Set
    End Property

    ''' <summary>
    ''' The default theme name must match a theme known to the UI library.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Office2013")> _
    Public Property ThemeName() As String
        Get
            ' The stored name is returned without validation. A name the UI library does not
            ' recognise reaches the caller unchanged.
            Return CStr(Me("ThemeName"))
        End Get
        Set(ByVal value As String)
            Me("ThemeName") = value
        End Set
    End Property
End Class
End Namespace

Namespace My
    ''' <summary>
    ''' HideModuleName lets code write My.Settings without naming MySettingsProperty.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty
        ''' <summary>
        ''' Because the property is Friend, the shortcut is reachable only inside this assembly.
        ''' </summary>
        Friend ReadOnly Property Settings() As Global.MAP.MySettings
            Get
                ' This returns MySettings.Default, so My.Settings and MAP.MySettings.Default are
                ' the same synchronized object and share any unsaved changes.
                Return Global.MAP.MySettings.Default
            End Get
        End Property
    End Module
End Namespace

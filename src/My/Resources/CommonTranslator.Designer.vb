Option Strict On
Option Explicit On

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Class CommonTranslator
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("MAP.CommonTranslator", GetType(CommonTranslator).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Public Shared ReadOnly Property Accuracy() As String
            Get
                Return ResourceManager.GetString("Accuracy", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AccuracyCaption() As String
            Get
                Return ResourceManager.GetString("AccuracyCaption", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Address() As String
            Get
                Return ResourceManager.GetString("Address", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AddressCaption() As String
            Get
                Return ResourceManager.GetString("AddressCaption", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AgentName() As String
            Get
                Return ResourceManager.GetString("AgentName", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Agents() As String
            Get
                Return ResourceManager.GetString("Agents", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property DrasaNoSite() As String
            Get
                Return ResourceManager.GetString("DrasaNoSite", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Area() As String
            Get
                Return ResourceManager.GetString("Area", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Build() As String
            Get
                Return ResourceManager.GetString("Build", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Cancel() As String
            Get
                Return ResourceManager.GetString("Cancel", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CarTracks() As String
            Get
                Return ResourceManager.GetString("CarTracks", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CenterOnMap() As String
            Get
                Return ResourceManager.GetString("CenterOnMap", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CloseApplication() As String
            Get
                Return ResourceManager.GetString("CloseApplication", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Connection() As String
            Get
                Return ResourceManager.GetString("Connection", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CurrentSpeed() As String
            Get
                Return ResourceManager.GetString("CurrentSpeed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property DemoMode() As String
            Get
                Return ResourceManager.GetString("DemoMode", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Distance() As String
            Get
                Return ResourceManager.GetString("Distance", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property GetRegistrationKey() As String
            Get
                Return ResourceManager.GetString("GetRegistrationKey", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Help() As String
            Get
                Return ResourceManager.GetString("Help", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Hybrid() As String
            Get
                Return ResourceManager.GetString("Hybrid", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Km() As String
            Get
                Return ResourceManager.GetString("Km", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property KmH() As String
            Get
                Return ResourceManager.GetString("KmH", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LicenseOwner() As String
            Get
                Return ResourceManager.GetString("LicenseOwner", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Main() As String
            Get
                Return ResourceManager.GetString("Main", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property MapKind() As String
            Get
                Return ResourceManager.GetString("MapKind", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Mode() As String
            Get
                Return ResourceManager.GetString("Mode", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property msgConnectionNotSet() As String
            Get
                Return ResourceManager.GetString("msgConnectionNotSet", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property msgInvalidLicenseOwnerName() As String
            Get
                Return ResourceManager.GetString("msgInvalidLicenseOwnerName", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property msgPeriodExpired() As String
            Get
                Return ResourceManager.GetString("msgPeriodExpired", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property msgRegistered() As String
            Get
                Return ResourceManager.GetString("msgRegistered", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property msgRegistrationFail() As String
            Get
                Return ResourceManager.GetString("msgRegistrationFail", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property PlayMode() As String
            Get
                Return ResourceManager.GetString("PlayMode", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property PlayModeDate() As String
            Get
                Return ResourceManager.GetString("PlayModeDate", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProductKey() As String
            Get
                Return ResourceManager.GetString("ProductKey", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Provider() As String
            Get
                Return ResourceManager.GetString("Provider", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property RealTimeMode() As String
            Get
                Return ResourceManager.GetString("RealTimeMode", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Register() As String
            Get
                Return ResourceManager.GetString("Register", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Registration() As String
            Get
                Return ResourceManager.GetString("Registration", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property RegistrationKey() As String
            Get
                Return ResourceManager.GetString("RegistrationKey", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Road() As String
            Get
                Return ResourceManager.GetString("Road", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Settings() As String
            Get
                Return ResourceManager.GetString("Settings", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ShowCheckPoints() As String
            Get
                Return ResourceManager.GetString("ShowCheckPoints", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ShowTrace() As String
            Get
                Return ResourceManager.GetString("ShowTrace", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Speed() As String
            Get
                Return ResourceManager.GetString("Speed", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Starting() As String
            Get
                Return ResourceManager.GetString("Starting", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Themes() As String
            Get
                Return ResourceManager.GetString("Themes", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Time() As String
            Get
                Return ResourceManager.GetString("Time", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property View() As String
            Get
                Return ResourceManager.GetString("View", resourceCulture)
            End Get
        End Property
    End Class
End Namespace

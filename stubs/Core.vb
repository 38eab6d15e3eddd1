' Stand-in for the DevExpress WPF UI library's core, theme and MVVM parts, which no registry here serves:
' only the members that MAP's XAML and code use. A host part with no look of its own.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/core", "DevExpress.Xpf.Core")>
<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/bars", "DevExpress.Xpf.Bars")>
<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/ribbon", "DevExpress.Xpf.Ribbon")>
<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/editors", "DevExpress.Xpf.Editors.Settings")>
<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/docking", "DevExpress.Xpf.Docking")>
<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/map", "DevExpress.Xpf.Map")>
<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/gauges", "DevExpress.Xpf.Gauges")>

Namespace DevExpress.Xpf.Core
    Public Class DXWindow
        Inherits Window
        Public Property IsMinimizeButtonVisible As Boolean
        Public Property IsRestoreButtonVisible As Boolean
    End Class

    Public NotInheritable Class DXMessageBox
        Public Shared Sub Show(messageBoxText As String)
            MessageBox.Show(messageBoxText)
        End Sub
    End Class

    Public Class ThemeChangedRoutedEventArgs
        Inherits RoutedEventArgs
    End Class

    Public Delegate Sub ThemeChangedRoutedEventHandler(sender As Object, e As ThemeChangedRoutedEventArgs)

    ''' <summary>Keeps the application's theme name and tells the registered handlers when it changes.</summary>
    Public NotInheritable Class ThemeManager
        Private Shared applicationThemeNameField As String
        Private Shared ReadOnly handlers As New List(Of KeyValuePair(Of DependencyObject, ThemeChangedRoutedEventHandler))

        Public Shared Property ApplicationThemeName As String
            Get
                Return applicationThemeNameField
            End Get
            Set(value As String)
                If value = applicationThemeNameField Then Return
                applicationThemeNameField = value
                For Each handler In handlers.ToArray()
                    handler.Value.Invoke(handler.Key, New ThemeChangedRoutedEventArgs())
                Next
            End Set
        End Property

        Public Shared Sub AddThemeChangedHandler(d As DependencyObject, handler As ThemeChangedRoutedEventHandler)
            handlers.Add(New KeyValuePair(Of DependencyObject, ThemeChangedRoutedEventHandler)(d, handler))
        End Sub
    End Class

    ''' <summary>A theme the gallery offers.</summary>
    Public Class Theme
        Public Sub New(name As String, category As String)
            Me.Name = name
            Me.Category = category
        End Sub
        Public ReadOnly Property Name As String
        Public ReadOnly Property Category As String

        ''' <summary>
        ''' The library's list holds every theme it ships; this stub offers only these seven, so any
        ''' other theme name appears nowhere in it.
        ''' </summary>
        Public Shared ReadOnly Property Themes As IList(Of Theme) = New List(Of Theme) From {
            New Theme("Office2013", "Office 2013"),
            New Theme("Office2010Blue", "Office 2010"),
            New Theme("Office2010Black", "Office 2010"),
            New Theme("Office2010Silver", "Office 2010"),
            New Theme("MetropolisLight", "Metropolis"),
            New Theme("MetropolisDark", "Metropolis"),
            New Theme("Seven", "Standard")}
    End Class
End Namespace

Namespace DevExpress.Xpf.Utils.Themes
    Public Enum FloatingContainerThemeKey
        Background
    End Enum

    Public Class FloatingContainerThemeKeyExtension
        Public Property ResourceKey As FloatingContainerThemeKey
        Public Property ThemeName As String
    End Class
End Namespace

Namespace DevExpress.Utils
    Public Enum DefaultBoolean
        [True]
        [False]
        [Default]
    End Enum
End Namespace

Namespace DevExpress.Xpf.Mvvm
    ''' <summary>A view model base that stores a property's value and tells of a change.</summary>
    Public MustInherit Class BindableBase
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Protected Function SetProperty(Of T)(ByRef storage As T, value As T, propertyName As String, changedCallback As Action) As Boolean
            If EqualityComparer(Of T).Default.Equals(storage, value) Then Return False
            storage = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            changedCallback?.Invoke()
            Return True
        End Function
    End Class
End Namespace

' MainWindow imports the next two namespaces and takes nothing from them: each holds an empty type so that
' the namespace exists.
Namespace DevExpress.Xpf.Controls
    Public NotInheritable Class NamespaceMarker
    End Class
End Namespace

Namespace DevExpress.Mvvm.DataAnnotations
    Public NotInheritable Class NamespaceMarker
    End Class
End Namespace

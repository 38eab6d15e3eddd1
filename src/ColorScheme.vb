' Supplies a background brush resolved from the main window's resources for the current DevExpress
' application theme. ThemeChanged lets callers signal a theme switch so bindings re-read the
' brush.
Imports System.ComponentModel
Imports System.Windows.Media
Namespace MAP
Public Class ColorScheme
    Implements INotifyPropertyChanged

    Private form As MainWindow
    Public Sub New(ByVal form As MainWindow)
        Me.form = form
    End Sub
    Public ReadOnly Property BackgroundBrush() As Brush
        Get
            ' The theme name is read on every get, so the lookup follows whichever theme is
            ' current. FindResource throws if no matching resource exists.
            Return form.FindResource(New DevExpress.Xpf.Utils.Themes.FloatingContainerThemeKeyExtension With {.ResourceKey = DevExpress.Xpf.Utils.Themes.FloatingContainerThemeKey.Background, .ThemeName = DevExpress.Xpf.Core.ThemeManager.ApplicationThemeName})
        End Get
    End Property
    ''' <summary>
    ''' Call this after a theme switch: the brush is computed on demand, and nothing else here
    ''' raises a change notification for it.
    ''' </summary>
    Public Sub ThemeChanged()
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("TextColorBrush"))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("BackgroundBrush"))
    End Sub

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
End Class
End Namespace

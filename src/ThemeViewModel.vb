' Wraps a DevExpress theme as a selectable item that applies itself application-wide when
' selected. The IsSelected setter goes through SetProperty with OnIsSelectedChanged as its change
' callback. That callback switches ThemeManager.ApplicationThemeName only when the value is true,
' so deselecting leaves the current theme in place.
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Mvvm
Namespace MAP
Public Class ThemeViewModel
    Inherits BindableBase

    Private _IsSelected As Boolean
    Public Sub New(ByVal _theme As Theme)
        ' Rejecting a null theme here lets OnIsSelectedChanged read Theme.Name without a check.
        If _theme Is Nothing Then
            Throw New System.ArgumentNullException()
        End If

        Theme = _theme
    End Sub

    Private privateTheme As Theme
    Public Property Theme() As Theme
        Get
            Return privateTheme
        End Get
        Private Set(value As Theme)
            privateTheme = value
        End Set
    End Property

    Public Property IsSelected() As Boolean
        Get
            Return _IsSelected
        End Get
        Set(value As Boolean)
            SetProperty(Of Boolean)(_IsSelected, value, "IsSelected", New Action(AddressOf OnIsSelectedChanged))
        End Set
    End Property

    Private Sub OnIsSelectedChanged()
        If Me.IsSelected Then
            ThemeManager.ApplicationThemeName = Theme.Name
        End If
    End Sub
End Class
End Namespace

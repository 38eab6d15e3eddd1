' Stand-in for the DevExpress WPF UI library's bars and ribbon, which no registry here serves: plain WPF
' elements that hold what is set on them and the children they are given, and raise the events MAP handles.
Imports System.Collections
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Controls

Namespace DevExpress.Xpf.Bars
    Public Class BarManager
        Inherits ContentControl
        Public ReadOnly Property Items As New List(Of BarItem)
    End Class

    Public Class ItemClickEventArgs
        Inherits EventArgs
    End Class

    Public Delegate Sub ItemClickEventHandler(sender As Object, e As ItemClickEventArgs)

    Public Class BarItem
        Inherits FrameworkElement
        Public Property Content As Object
        ''' <summary>
        ''' Nothing in this class raises ItemClick, so a click never reaches its handlers. In
        ''' DevExpress, clicking a link to the item raises it.
        ''' </summary>
        Public Event ItemClick As ItemClickEventHandler
    End Class

    Public Class BarButtonItem
        Inherits BarItem
    End Class

    Public Class BarCheckItem
        Inherits BarItem
        Public Property IsChecked As Boolean
    End Class

    Public Class BarEditItem
        Inherits BarItem
        Private editValueField As Object
        Public Property EditWidth As Double
        Public Property EditSettings As Object
        Public Event EditValueChanged As RoutedEventHandler

        Public Property EditValue As Object
            Get
                Return editValueField
            End Get
            Set(value As Object)
                If Equals(value, editValueField) Then Return
                editValueField = value
                RaiseEvent EditValueChanged(Me, New RoutedEventArgs())
            End Set
        End Property
    End Class

    Public Class BarItemLink
        Inherits FrameworkElement
        Public Property BarItemName As String
    End Class

    Public Class BarButtonItemLink
        Inherits BarItemLink
    End Class

    Public Class BarCheckItemLink
        Inherits BarItemLink
    End Class

    Public Class BarEditItemLink
        Inherits BarItemLink
    End Class

    Public Enum GalleryItemCheckMode
        None
        [Single]
    End Enum

    Public Class Gallery
        Inherits DependencyObject
        Public Shared ReadOnly GroupsSourceProperty As DependencyProperty = DependencyProperty.Register("GroupsSource", GetType(IEnumerable), GetType(Gallery))
        Public Property GroupsSource As IEnumerable
            Get
                Return CType(GetValue(GroupsSourceProperty), IEnumerable)
            End Get
            Set(value As IEnumerable)
                SetValue(GroupsSourceProperty, value)
            End Set
        End Property
        Public Property GroupTemplate As DataTemplate
        Public Property ItemCheckMode As GalleryItemCheckMode
        Public Property AllowHoverImages As Boolean
        Public Property IsItemCaptionVisible As Boolean
        Public Property ItemGlyphLocation As Dock
        Public Property IsGroupCaptionVisible As DevExpress.Utils.DefaultBoolean
    End Class

    Public Class GalleryItemGroup
        Inherits DependencyObject
        Public Shared ReadOnly CaptionProperty As DependencyProperty = DependencyProperty.Register("Caption", GetType(Object), GetType(GalleryItemGroup))
        Public Shared ReadOnly ItemsSourceProperty As DependencyProperty = DependencyProperty.Register("ItemsSource", GetType(IEnumerable), GetType(GalleryItemGroup))
        Public Property Caption As Object
            Get
                Return GetValue(CaptionProperty)
            End Get
            Set(value As Object)
                SetValue(CaptionProperty, value)
            End Set
        End Property
        Public Property ItemsSource As IEnumerable
            Get
                Return CType(GetValue(ItemsSourceProperty), IEnumerable)
            End Get
            Set(value As IEnumerable)
                SetValue(ItemsSourceProperty, value)
            End Set
        End Property
        Public Property ItemTemplate As DataTemplate
    End Class

    Public Class GalleryItem
        Inherits DependencyObject
        Public Shared ReadOnly CaptionProperty As DependencyProperty = DependencyProperty.Register("Caption", GetType(Object), GetType(GalleryItem))
        Public Shared ReadOnly IsCheckedProperty As DependencyProperty = DependencyProperty.Register("IsChecked", GetType(Boolean), GetType(GalleryItem))
        Public Property Caption As Object
            Get
                Return GetValue(CaptionProperty)
            End Get
            Set(value As Object)
                SetValue(CaptionProperty, value)
            End Set
        End Property
        Public Property IsChecked As Boolean
            Get
                Return CBool(GetValue(IsCheckedProperty))
            End Get
            Set(value As Boolean)
                SetValue(IsCheckedProperty, value)
            End Set
        End Property
    End Class

    Public Class DropDownGallery
        Public ReadOnly Property Gallery As New Gallery
    End Class

    Public Class DropDownGalleryEventArgs
        Inherits EventArgs
        Public ReadOnly Property DropDownGallery As New DropDownGallery
    End Class

    Public Delegate Sub DropDownGalleryEventHandler(sender As Object, e As DropDownGalleryEventArgs)
End Namespace

Namespace DevExpress.Xpf.Ribbon
    Public Class DXRibbonWindow
        Inherits DevExpress.Xpf.Core.DXWindow
    End Class

    Public Class RibbonControl
        Inherits ItemsControl
        Public Property RibbonStyle As String
        Public ReadOnly Property ToolbarItemLinks As New List(Of DevExpress.Xpf.Bars.BarItemLink)
    End Class

    Public Class RibbonDefaultPageCategory
        Inherits ItemsControl
    End Class

    Public Class RibbonPage
        Inherits ItemsControl
        Public Property Caption As String
    End Class

    Public Class RibbonPageGroup
        Inherits ItemsControl
        Public Property Caption As String
    End Class

    Public Class RibbonGalleryBarItem
        Inherits DevExpress.Xpf.Bars.BarItem
        Public Property Gallery As DevExpress.Xpf.Bars.Gallery
        ''' <summary>
        ''' DropDownGalleryInit is declared but never raised here. DevExpress raises it when the
        ''' item's drop-down gallery is about to open.
        ''' </summary>
        Public Event DropDownGalleryInit As DevExpress.Xpf.Bars.DropDownGalleryEventHandler
    End Class

    Public Class RibbonGalleryBarItemLink
        Inherits DevExpress.Xpf.Bars.BarItemLink
    End Class
End Namespace

Namespace DevExpress.Xpf.Editors.Settings
    Public Class DateEditSettings
        Inherits FrameworkElement
    End Class

    Public Class SpinEditSettings
        Inherits FrameworkElement
        Public Property IsFloatValue As Boolean
    End Class
End Namespace

Namespace DevExpress.Xpf.Docking
    Public Class DockLayoutManager
        Inherits ContentControl
    End Class

    Public Class LayoutGroup
        Inherits ItemsControl
        Public Property Orientation As Orientation
    End Class

    Public Class LayoutPanel
        Inherits ContentControl
        Public Property Caption As String
        Public Property ItemWidth As Double
        Public Property AllowClose As Boolean
        Public Property ShowCaption As Boolean
    End Class
End Namespace

Namespace DevExpress.Xpf.Gauges
    Public Class CircularGaugeControl
        Inherits FrameworkElement
        Public ReadOnly Property Scales As New List(Of ArcScale)
    End Class

    Public Class ArcScale
        Inherits FrameworkElement
        Public Property StartValue As Double
        Public Property EndValue As Double
        Public ReadOnly Property Needles As New List(Of ArcScaleNeedle)
    End Class

    Public Class ArcScaleNeedle
        Inherits FrameworkElement
        Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(Double), GetType(ArcScaleNeedle))
        Public Property Value As Double
            Get
                Return CDbl(GetValue(ValueProperty))
            End Get
            Set(value As Double)
                SetValue(ValueProperty, value)
            End Set
        End Property
    End Class
End Namespace

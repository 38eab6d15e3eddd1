' Stand-in for the DevExpress WPF map control, its tile and geocoding providers, which no registry here
' serves: the map draws nothing and the providers fetch nothing. GeoPoint and the spherical projection do
' the real work that the car-track map's distances and speeds rest on.
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Namespace DevExpress.Xpf.Map
    Public Class GeoPoint
        Public Sub New()
        End Sub
        Public Sub New(latitude As Double, longitude As Double)
            Me.Latitude = latitude
            Me.Longitude = longitude
        End Sub
        Public Property Latitude As Double
        Public Property Longitude As Double
    End Class

    Public Interface IProjection
        ''' <summary>Turns a size in degrees (width: longitude, height: latitude) at a point into kilometres.</summary>
        Function GeoToKilometersSize(anchorPoint As GeoPoint, size As Size) As Size
    End Interface

    ''' <summary>The projection onto a sphere of the Earth's equatorial radius.</summary>
    Public Class SphericalMercatorProjection
        Implements IProjection

        Private Const EarthRadiusKilometers As Double = 6378.137

        Public Function GeoToKilometersSize(anchorPoint As GeoPoint, size As Size) As Size Implements IProjection.GeoToKilometersSize
            Dim kilometersPerDegree = EarthRadiusKilometers * Math.PI / 180
            Return New Size(size.Width * kilometersPerDegree * Math.Cos(anchorPoint.Latitude * Math.PI / 180), size.Height * kilometersPerDegree)
        End Function
    End Class

    Public Class MapControl
        Inherits ItemsControl
        Public Property CenterPoint As New GeoPoint
        Public Property ZoomLevel As Double
    End Class

    Public MustInherit Class MapDataProviderBase
    End Class

    Public Class OpenStreetMapDataProvider
        Inherits MapDataProviderBase
    End Class

    Public Enum BingMapKind
        Road = 0
        Area = 1
        Hybrid = 2
    End Enum

    Public Class BingMapDataProvider
        Inherits MapDataProviderBase
        Public Property BingKey As String
        Public Property Kind As BingMapKind
    End Class

    Public Class ImageTilesLayer
        Inherits FrameworkElement
        Public Property DataProvider As MapDataProviderBase
    End Class

    Public Class VectorLayer
        Inherits FrameworkElement
        Public Shared ReadOnly SelectedItemProperty As DependencyProperty = DependencyProperty.Register("SelectedItem", GetType(Object), GetType(VectorLayer))
        Public ReadOnly Property Items As New List(Of Object)
        Public Property Data As ListSourceDataAdapter
        Public Property SelectedItem As Object
            Get
                Return GetValue(SelectedItemProperty)
            End Get
            Set(value As Object)
                SetValue(SelectedItemProperty, value)
            End Set
        End Property
    End Class

    Public Class MapItemMappingInfo
        Public Property Latitude As String
        Public Property Longitude As String
    End Class

    Public Class MapCustomElementSettings
        Public Property ContentTemplate As DataTemplate
    End Class

    ''' <summary>Holds the list that the layer's items would be made from; the stand-in makes none.</summary>
    Public Class ListSourceDataAdapter
        Inherits DependencyObject
        Public Shared ReadOnly DataSourceProperty As DependencyProperty = DependencyProperty.Register("DataSource", GetType(Object), GetType(ListSourceDataAdapter))
        Public Property DataSource As Object
            Get
                Return GetValue(DataSourceProperty)
            End Get
            Set(value As Object)
                SetValue(DataSourceProperty, value)
            End Set
        End Property
        Public Property Mappings As MapItemMappingInfo
        Public Property ItemSettings As MapCustomElementSettings
    End Class

    Public Class StrokeStyle
        Public Property Thickness As Double
    End Class

    Public Class MapLine
        Public Property Point1 As GeoPoint
        Public Property Point2 As GeoPoint
        Public Property Fill As Brush
        Public Property Stroke As Brush
        Public Property StrokeStyle As StrokeStyle
    End Class

    Public Class MapCustomElement
        Public Property Location As GeoPoint
        Public Property ContentTemplate As DataTemplate
    End Class

    Public Class LocationInformation
        Public Property DisplayName As String
    End Class

    Public Enum RequestResultCode
        Success
        ServerError
    End Enum

    Public Class LocationInformationResult
        Public Property ResultCode As RequestResultCode
        Public Property Locations As New List(Of LocationInformation)
    End Class

    Public Class LocationInformationReceivedEventArgs
        Inherits EventArgs
        Public Property Result As New LocationInformationResult
    End Class

    Public Delegate Sub LocationInformationReceivedEventHandler(sender As Object, e As LocationInformationReceivedEventArgs)

    ''' <summary>The geocoding service needs its key and its server, neither of which is here: every request
    ''' is answered as a server error with no location.</summary>
    Public Class BingGeocodeDataProvider
        Public Property BingKey As String
        Public Property GenerateLayerItems As Boolean
        Public Property MaxVisibleResultCount As Integer
        Public Property ProcessMouseEvents As Boolean
        Public Event LocationInformationReceived As LocationInformationReceivedEventHandler

        Public Sub RequestLocationInformation(location As GeoPoint, userState As Object)
            Dim e As New LocationInformationReceivedEventArgs
            e.Result.ResultCode = RequestResultCode.ServerError
            RaiseEvent LocationInformationReceived(Me, e)
        End Sub
    End Class
End Namespace

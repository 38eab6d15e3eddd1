' Models one map segment between two consecutive car points. The constructor works out the
' distance, elapsed time, speed and heading once from the two points and a map projection, and the
' read-only properties expose them in several units. The item also tracks whether it is selected
' on the track and reports a speed-based colour for drawing.
Imports DevExpress.Xpf.Map
Imports System.Windows
Imports System.ComponentModel
Imports System.Windows.Media
Imports My.Resources

Namespace MAP
    Public Class TrajectoryPart
        Inherits InfoBase
        Implements INotifyPropertyChanged
        Public Sub New(ByVal projection As IProjection, ByVal startPoint As CarPoint, ByVal endPoint As CarPoint)

            ' Positions this item at the segment's start point.
            Me.startPointField = startPoint
            Me.endPointField = endPoint
            Me.Longitude = startPoint.Longitude
            Me.Latitude = startPoint.Latitude
            ' The latitude and longitude deltas are turned into a kilometre size at the start
            ' point. Their diagonal, times 1000, gives a straight-line length in metres.
            Dim kilometersSize As Size = projection.GeoToKilometersSize(startPoint.GeoPoint, New Size(Math.Abs(startPoint.Longitude - endPoint.Longitude), Math.Abs(startPoint.Latitude - endPoint.Latitude)))
            Me.distanceField = Math.Sqrt(kilometersSize.Width * kilometersSize.Width + kilometersSize.Height * kilometersSize.Height) * 1000
            ' Equal DeviceTimes make this zero. The next division then gives Infinity, or NaN when
            ' the distance is also zero.
            Me.flightTimeField = (endPoint.DeviceTime - startPoint.DeviceTime).TotalSeconds
            Me.speedField = Me.distanceField / Me.flightTimeField
            ' Atan2 of the longitude delta over the latitude delta gives a heading where 0 is
            ' north and 90 is east, in the range −180 to 180. For example, moving due east gives
            ' 90.
            Me.courseField = Math.Atan2(endPoint.Longitude - startPoint.Longitude, endPoint.Latitude - startPoint.Latitude) * 180 / Math.PI
        End Sub

        Public Function GetPointByCurrentFlightTime(ByVal currentFlightTime As Double, ByVal projection As IProjection) As GeoPoint
            ' Times beyond the segment return the end point. Negative times are not clamped and
            ' extrapolate back past the start.
            If currentFlightTime > Me.FlightTime Then
                Return Me.endPointField.GeoPoint
            End If
            ' The time ratio linearly interpolates latitude and longitude. For example, half the
            ' flight time gives the midpoint in degrees.
            Dim time As Double = currentFlightTime / Me.FlightTime
            Return New GeoPoint(Me.startPointField.Latitude + (time * (Me.endPointField.Latitude - Me.startPointField.Latitude)), Me.startPointField.Longitude + (time * (Me.endPointField.Longitude - Me.startPointField.Longitude)))
        End Function


        Public ReadOnly Property StartPoint() As CarPoint
            Get
                Return Me.startPointField
            End Get
        End Property
        Public ReadOnly Property EndPoint() As CarPoint
            Get
                Return Me.endPointField
            End Get
        End Property
        Public ReadOnly Property FlightTime() As Double
            Get
                Return Me.flightTimeField
            End Get
        End Property
        Public ReadOnly Property Course() As Double
            Get
                Return Me.courseField
            End Get
        End Property
        Public ReadOnly Property SpeedMS() As Double
            Get
                Return Me.speedField
            End Get
        End Property

        Public ReadOnly Property SpeedKmH() As Double
            Get
                ' Metres per second times 3.6, e.g. 10 m/s gives 36 km/h.
                Return Me.speedField * 3600 / 1000.0
            End Get
        End Property

        Public ReadOnly Property SpeedFormatted() As String
            Get
                ' The rounded value is joined to the localized unit text from the resources.
                Return Math.Round(SpeedKmH).ToString() & " " & CommonTranslator.KmH
            End Get
        End Property

        Public ReadOnly Property DistanceInMeters() As Double
            Get
                Return Me.distanceField
            End Get
        End Property

        Public ReadOnly Property DistanceInKilometers() As Double
            Get
                Return Me.distanceField / 1000
            End Get
        End Property

        ''' <summary>
        ''' Set only in the constructor, so the derived values never change after creation.
        ''' </summary>
        Private ReadOnly startPointField As CarPoint
        Private ReadOnly endPointField As CarPoint
        Private ReadOnly flightTimeField As Double
        Private ReadOnly speedField As Double
        Private ReadOnly courseField As Double
        Private ReadOnly distanceField As Double
#Region "INotifyPropertyChanged Members"

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Private _IsSelectedOnTrack As Boolean
        Property IsSelectedOnTrack As Boolean
            Get
                Return _IsSelectedOnTrack
            End Get
            Set(value As Boolean)
                _IsSelectedOnTrack = value
                ' Only the visibility property is announced, so bindings that read
                ' IsSelectedOnTrack directly are not told of the change.
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("IsSelectedOnTrackVisibility"))
            End Set
        End Property


        ReadOnly Property IsSelectedOnTrackVisibility As Visibility
            Get
                If Me.IsSelectedOnTrack = True Then Return Windows.Visibility.Visible
                ' Hidden rather than Collapsed, so an unselected item keeps its layout space.
                Return Windows.Visibility.Hidden
            End Get
        End Property
        Public ReadOnly Property CurrentSpeedColor() As Color
            Get
                ' Speed in km/h is used directly as the hue in degrees, with full saturation and
                ' 0.4 lightness. So 0 km/h gives red (204, 0, 0) and 120 km/h gives green (0, 204,
                ' 0).
                Return ColorSpaceConversions.HSLtoRGB(SpeedKmH, 1, 0.4).RGBColor
            End Get
        End Property

        Public ReadOnly Property CurrentSpeedBrush() As Brush
            Get
                ' A new brush is created on every read.
                Return New SolidColorBrush(CurrentSpeedColor)
            End Get
        End Property
#End Region
    End Class
End Namespace

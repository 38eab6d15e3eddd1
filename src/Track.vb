' Records a vehicle's position fixes and derives route, speed, heading and street addresses from
' them. Track accepts each new CarPoint, skips duplicates, and passes it to its CarTrajectory.
' CarTrajectory chains consecutive points into TrajectoryPart segments and sums them for distance
' and speed. Selecting a segment starts an asynchronous OpenStreetMap reverse lookup whose reply
' writes a display name into that segment's end point. A Bing-based lookup through the DevExpress
' geocode provider does the same job, and Address and RootObject are the shapes the OpenStreetMap
' JSON reply is read into.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media
Imports DevExpress.Xpf.Map

Namespace MAP
''' <summary>
''' Holds a start point and an ordered list of parts in which each part begins where the previous
''' one ends, so part i's EndPoint is part i+1's start.
''' </summary>
Public Class CarTrajectory
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' For n points this builds n-1 parts from neighbouring pairs, so 3 points give (0,1) and
    ''' (1,2). A single point only sets StartPoint, and Nothing or an empty list leaves both empty.
    ''' No events are raised here. The projection field is usable because VB runs field initialisers
    ''' right after MyBase.New.
    ''' </summary>
    Public Sub New(ByVal points As List(Of CarPoint))
        MyBase.New()
        If points IsNot Nothing Then
            If points.Count > 1 Then
                For i As Integer = 0 To points.Count - 2
                    Me.TrajectoryPartList.Add(New TrajectoryPart(projection, points(i), points(i + 1)))
                Next
            End If
            If points.Count > 0 Then
                Me._StartPoint = points(0)
            End If
        End If
    End Sub

    Private _StartPoint As CarPoint
    Public ReadOnly Property StartPoint() As CarPoint
        Get
            Return Me._StartPoint
        End Get
    End Property

    Private ReadOnly _TrajectoryPartList As List(Of TrajectoryPart) = New List(Of TrajectoryPart)
    Public ReadOnly Property TrajectoryPartList() As List(Of TrajectoryPart)
        Get
            Return Me._TrajectoryPartList
        End Get
    End Property

    ''' <summary>
    ''' Raised after every assignment to SelectedTrajectoryPart, even when the same part is assigned
    ''' again.
    ''' </summary>
    Public Event SelectedTrajectoryPartChanged(ByVal sender As CarTrajectory, ByVal trajectoryPart As TrajectoryPart)

    Private _SelectedTrajectoryPart As TrajectoryPart
    Public Property SelectedTrajectoryPart() As TrajectoryPart
        Get
            Return Me._SelectedTrajectoryPart
        End Get
        Set(ByVal value As TrajectoryPart)
            ' Any assignment, including the current part again, restarts the address lookup and
            ' raises both change notifications.
            Me._SelectedTrajectoryPart = value
            If _SelectedTrajectoryPart IsNot Nothing AndAlso _SelectedTrajectoryPart.EndPoint IsNot Nothing Then
                ' A new lookup object is made per selection. The request is asynchronous, so the
                ' end point's Address is filled in some time after this setter returns.
                Dim G As New ReturnGeoTargetingFromOpenStreet(_SelectedTrajectoryPart.EndPoint)
                G.WriteLocationInformationIntoCarPoint()
            End If
            If TrajectoryPartList IsNot Nothing Then
                ' After this loop, only the selected part has IsSelectedOnTrack set. Assigning
                ' Nothing clears the flag on every part.
                For Each item As TrajectoryPart In TrajectoryPartList
                    If item.IsSelectedOnTrack AndAlso item IsNot _SelectedTrajectoryPart Then
                        item.IsSelectedOnTrack = False
                    End If
                    If item Is _SelectedTrajectoryPart Then
                        item.IsSelectedOnTrack = True
                    End If
                Next
            End If
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("SelectedTrajectoryPart"))

            RaiseEvent SelectedTrajectoryPartChanged(Me, SelectedTrajectoryPart)
        End Set
    End Property


    ''' <summary>
    ''' One projection instance is shared by every part this trajectory creates.
    ''' </summary>
    Dim projection As New SphericalMercatorProjection

    Public Event TrajectoryPartAdded(ByVal sender As CarTrajectory, ByVal trajectoryPart As TrajectoryPart)

    ''' <summary>
    ''' The first point only becomes StartPoint and raises no event. The second creates the part
    ''' StartPoint to point. Later points chain from the last part's EndPoint. Feeding A, B, C gives
    ''' parts A-B and B-C, raising TrajectoryPartAdded twice.
    ''' </summary>
    Public Sub AddPoint(ByVal point As CarPoint)
        If Me.TrajectoryPartList.Count <= 0 Then
            If Me.StartPoint Is Nothing Then
                Me._StartPoint = point
            Else
                Dim newPart As New TrajectoryPart(projection, Me.StartPoint, point)
                Me.TrajectoryPartList.Add(newPart)
                RaiseEvent TrajectoryPartAdded(Me, newPart)
            End If
        Else
            ' Starting from the last part's EndPoint rather than StartPoint keeps the chain
            ' contiguous.
            Dim newPart As New TrajectoryPart(projection, Me.TrajectoryPartList(Me.TrajectoryPartList.Count - 1).EndPoint, point)
            Me.TrajectoryPartList.Add(newPart)
            RaiseEvent TrajectoryPartAdded(Me, newPart)
        End If
    End Sub

    ''' <summary>
    ''' Sums the per-part distances and returns 0 when there are no parts yet, which includes the
    ''' single-point case.
    ''' </summary>
    Public ReadOnly Property DistanceInMeters() As Double
        Get
            If Me.TrajectoryPartList IsNot Nothing AndAlso Me.TrajectoryPartList.Count > 0 Then
                Return Me.TrajectoryPartList.Sum(Function(s) s.DistanceInMeters)
            End If
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' For example, 2500 m gives 2.5.
    ''' </summary>
    Public ReadOnly Property DistanceInKilometers() As Double
        Get
            Return Me.DistanceInMeters / 1000
        End Get
    End Property

    Public ReadOnly Property LastTrajectoryPart() As TrajectoryPart
        Get
            If Me.TrajectoryPartList IsNot Nothing AndAlso Me.TrajectoryPartList.Count > 0 Then
                Return Me.TrajectoryPartList.LastOrDefault
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Reports the speed of the most recent segment only, not an average. It is 0 until at least
    ''' two points have been added.
    ''' </summary>
    Public ReadOnly Property CurrentSpeedKmH() As Double
        Get
            If Me.LastTrajectoryPart IsNot Nothing Then
                Return Me.LastTrajectoryPart.SpeedKmH
            End If
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Divides total distance by total FlightTime across all parts, so 1200 m over 100 gives 12.
    ''' The time &gt; 0 check returns 0 instead of dividing by zero.
    ''' </summary>
    Public ReadOnly Property AverageSpeedMS() As Double
        Get
            If Me.TrajectoryPartList IsNot Nothing AndAlso Me.TrajectoryPartList.Count > 0 Then
                Dim distance As Double = Me.TrajectoryPartList.Sum(Function(s) s.DistanceInMeters)
                Dim time As Double = Me.TrajectoryPartList.Sum(Function(s) s.FlightTime)
                If time > 0 Then
                    Return distance / time
                End If
                Return 0
            End If
            Return 0
        End Get
    End Property

    Public ReadOnly Property CurrentSpeedColor() As Color
        Get
            ' The speed value is passed straight in as the hue with fixed saturation 1 and
            ' lightness 0.4, so only the hue follows the speed.
            Return ColorSpaceConversions.HSLtoRGB(CurrentSpeedKmH, 1, 0.4).RGBColor
        End Get
    End Property

    Public ReadOnly Property AverageSpeedKmH() As Double
        Get
            ' Converts from m/s. For example, 12 m/s * 3600 / 1000 = 43.2 km/h.
            Return AverageSpeedMS * 3600 / 1000
        End Get
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
End Class
''' <summary>
''' A one-shot reverse geocoder for a single CarPoint. Construct it, call
''' WriteLocationInformationIntoCarPoint once, and the completion handler writes the result back.
''' </summary>
Public Class ReturnGeoTargetingFromOpenStreet


    Private webClient As New Net.WebClient
    Private _carPoint As CarPoint
    Public Sub New(ByVal carPoint As CarPoint)
        Me._carPoint = carPoint
        AddHandler webClient.DownloadDataCompleted, AddressOf webClient_DownloadDataCompleted
    End Sub

    Public Sub WriteLocationInformationIntoCarPoint()

        ' A custom NumberFormatInfo makes the coordinates use '.' and no grouping whatever the
        ' current culture. For example, 12.5 never becomes "12,5", which would break the query
        ' string.
        Dim ni As New Globalization.NumberFormatInfo
        ni.NumberDecimalSeparator = "."
        ni.NumberGroupSeparator = ""
        Dim ResultUri As New Uri(String.Format("http://nominatim.openstreetmap.org/reverse?format=json&lat={0}&lon={1}", _carPoint.Latitude.ToString(ni), _carPoint.Longitude.ToString(ni)))
        ' Returns immediately, and the reply is handled in webClient_DownloadDataCompleted.
        webClient.DownloadDataAsync(ResultUri)
    End Sub

    ''' <summary>
    ''' Only a reply with no error is parsed. Its display_name is stored in Address, which raises
    ''' the CarPoint's change events. A reply that fails to parse leaves Address unchanged, and the
    ''' handler is detached after the parse attempt.
    ''' </summary>
    Private Sub webClient_DownloadDataCompleted(ByVal sender As Object, ByVal e As System.Net.DownloadDataCompletedEventArgs)
        If e.Error Is Nothing Then
            Try
                Dim ser As New System.Runtime.Serialization.Json.DataContractJsonSerializer(GetType(RootObject))
                Dim Root As RootObject = ser.ReadObject(New System.IO.MemoryStream(e.Result))
                _carPoint.Address = Root.display_name
            Catch ex As Exception

            Finally
                RemoveHandler webClient.DownloadDataCompleted, AddressOf webClient_DownloadDataCompleted
            End Try
        End If
    End Sub
End Class


''' <summary>
''' A single agent's track, holding the raw list of fixes and the trajectory built from them.
''' AddNewPoint keeps the two in step.
''' </summary>
Public Class Track
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Both the list and an empty trajectory are created up front so AddNewPoint can call
    ''' Trajectory.AddPoint at once.
    ''' </summary>
    Public Sub new()
        _PointsOnTrack = new List(Of CarPoint)
         _Trajectory = new CarTrajectory(Nothing)
    End Sub
    
     Private _AgentId As Integer
     Public Property AgentId() As Integer
          Get
               Return _AgentId
          End Get
          Set
               Me._AgentId = Value
          End Set
     End Property
     
     Private _AgentName As String
     Public Property AgentName() As String
          Get
               Return _AgentName
          End Get
          Set
               Me._AgentName = Value
          End Set
     End Property
     
     ''' <summary>
     ''' Points added to this list directly bypass the duplicate checks and the trajectory, so route
     ''' them through AddNewPoint.
     ''' </summary>
     Private _PointsOnTrack As List(Of CarPoint)
     Public ReadOnly Property PointsOnTrack() As List(Of CarPoint)
          Get
               Return Me._PointsOnTrack
          End Get
     End Property
     
    Private WithEvents _Trajectory As CarTrajectory
    Public Property Trajectory As CarTrajectory
        Get
            Return _Trajectory
        End Get
        Set(value As CarTrajectory)
            ' Assigning a new trajectory does not rebuild it from PointsOnTrack, so the list and
            ' the trajectory can then disagree.
            _Trajectory = value
        End Set
    End Property
    ''' <summary>
    ''' Read from PointsOnTrack rather than from Trajectory.StartPoint.
    ''' </summary>
    Public ReadOnly Property StartPoint() As CarPoint
      Get
            If Me.PointsOnTrack IsNot Nothing AndAlso Me.PointsOnTrack.Count > 0 Then
			Return Me.PointsOnTrack(0)
		End If
		Return Nothing
      End Get
    End Property
    
    ''' <summary>
    ''' The second-to-last fix, or Nothing with fewer than two. CurrentCourse pairs it with
    ''' LastPoint.
    ''' </summary>
    Public ReadOnly Property PreviousPoint() As CarPoint
      Get
            If Me.PointsOnTrack IsNot Nothing AndAlso Me.PointsOnTrack.Count > 1 Then
			Return Me.PointsOnTrack(Me.PointsOnTrack.Count - 2)
		End If
		Return Nothing
      End Get
    End Property
    
    Public ReadOnly Property LastPoint() As CarPoint
      Get
            If Me.PointsOnTrack IsNot Nothing AndAlso Me.PointsOnTrack.Count > 0 Then
			Return Me.PointsOnTrack(Me.PointsOnTrack.Count - 1)
		End If
		Return Nothing
      End Get
    End Property
    
    
    Public ReadOnly Property Latitude() As Double
      Get
            ' With no fixes, Latitude and Longitude return fixed fallback values instead of
            ' failing.
            If LastPoint IsNot Nothing Then
            Return LastPoint.Latitude
        End If
        Return 47
      End Get
    End Property
    
    Public ReadOnly Property Longitude() As Double
      Get
            If LastPoint IsNot Nothing Then
                Return LastPoint.Longitude
            End If
            Return 29
      End Get
    End Property
    
     Private _IsSelected As Boolean
     Public Property IsSelected() As Boolean
          Get
               Return _IsSelected
          End Get
          Set
               ' The two visibility properties derive from IsSelected, so their names are
               ' announced as well to refresh bindings.
               Me._IsSelected = Value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("IsSelected"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("IsSelectedVisibility"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("IsNotSelectedVisibility"))
          End Set
     End Property
     
    ''' <summary>
    ''' Hidden rather than Collapsed keeps the element's layout space while it is invisible.
    ''' </summary>
    Public ReadOnly Property IsSelectedVisibility() As Visibility
      Get
            If IsSelected Then
                Return Visibility.Visible
            End If
            Return Visibility.Hidden
      End Get
    End Property
    
    Public ReadOnly Property IsNotSelectedVisibility() As Visibility
      Get
            If Not IsSelected Then
                Return Visibility.Visible
            End If
            Return Visibility.Hidden
      End Get
    End Property
    
    Public Event NewPointAdded( ByVal sender As Track,  ByVal NewPoint As CarPoint)
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' Recreates the list if it is Nothing. Ignores Nothing and an instance already present. It
    ''' also ignores a different object with the same ServerTime and matching coordinates. Only an
    ''' accepted point reaches the trajectory and raises events.
    ''' </summary>
    Public Sub AddNewPoint( ByVal NewPoint As CarPoint)
          If Me.PointsOnTrack Is Nothing Then
                _PointsOnTrack = New List(Of CarPoint)
            End If
          If Not (NewPoint Is Nothing) AndAlso Not (Me.PointsOnTrack.Contains(NewPoint)) Then
                ' Matching on time and position catches a resent fix that arrives as a new object,
                ' which Contains alone would miss.
                Dim oldpoint As CarPoint = Me._PointsOnTrack.Where(Function(qr) qr.ServerTime = NewPoint.ServerTime AndAlso qr.Latitude.isEqual(NewPoint.Latitude) AndAlso qr.Longitude.isEqual(NewPoint.Longitude)).FirstOrDefault()
                If oldpoint Is Nothing Then
                    Me._PointsOnTrack.Add(NewPoint)
                    Trajectory.AddPoint(NewPoint)
                    RaiseEvent NewPointAdded(Me, NewPoint)
                    ' Only these four names are announced, so bindings to other derived values
                    ' such as CurrentCourse, PictureAngle or Latitude are not refreshed by this
                    ' call.
                    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("DistanceFormated"))
                    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("CurrentSpeedKmH"))
                    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("AverageSpeedKmH"))
                    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("LastPoint"))
                End If
            End If
      End Sub
      
    ''' <summary>
    ''' Initial bearing from PreviousPoint to LastPoint, computed as atan2(X, Y) and converted back
    ''' to degrees. Negative results are shifted into 0-360. At the equator, heading east gives
    ''' X&gt;0 and Y=0, so 90. Heading west gives -90, which becomes 270. Returns 90 with fewer than
    ''' two fixes.
    ''' </summary>
    Public ReadOnly Property CurrentCourse() As Double
      Get
            If LastPoint IsNot Nothing AndAlso PreviousPoint IsNot Nothing Then
                Dim lat1 As Double = CarDataSource.DegreesToRadians(PreviousPoint.Latitude)
                Dim lat2 As Double = CarDataSource.DegreesToRadians(LastPoint.Latitude)
                Dim lon1 As Double = CarDataSource.DegreesToRadians(PreviousPoint.Longitude)
                Dim lon2 As Double = CarDataSource.DegreesToRadians(LastPoint.Longitude)
                Dim dLon As Double = lon2 - lon1
                Dim X As Double = System.Math.Sin(dLon) * Math.Cos(lat2)
                Dim Y As Double = Math.Cos(lat1) * System.Math.Sin(lat2) - Math.Sin(lat1) * System.Math.Cos(lat2) * System.Math.Cos(dLon)
                Dim A As Double = System.Math.Atan2(X, Y)
                A = CarDataSource.RadiansToDegrees(A)
                If A < 0 Then
                    A = 360 + A
                End If
                Return A
            End If
            Return 90
      End Get
    End Property
    
    Public ReadOnly Property PictureAngle() As Double
      Get
            ' Together with FlipHorizontal this keeps the icon upright. A course of 90 gives flip
            ' 1 and angle 0, 270 gives flip -1 and angle 0, and 200 gives flip -1 and angle -70.
            If FlipHorizontal = 1 Then
                Return CurrentCourse - 90
            Else
                Return CurrentCourse - 270
            End If
      End Get
    End Property
    
    Public ReadOnly Property FlipHorizontal() As Double
      Get
            ' Exactly 180 still counts as not flipped.
            If CurrentCourse > 180 Then
                Return -1
            Else
                    Return 1
            End If
      End Get
    End Property
    
    Public ReadOnly Property ImageSource() As String
      Get
            Return "Image/Truck48.png"
      End Get
    End Property

    Public ReadOnly Property CurrentSpeedColor() As Color 
      Get
            ' With no trajectory the colour uses hue 0, which matches a speed of 0.
            If Trajectory IsNot Nothing Then
                Return ColorSpaceConversions.HSLtoRGB(Trajectory.CurrentSpeedKmH, 1, 0.4).RGBColor
            End If
          Return ColorSpaceConversions.HSLtoRGB(0, 1, 0.4).RGBColor
      End Get
    End Property
    
    Public ReadOnly Property CurrentSpeedBrush() As System.Windows.Media.Brush
      Get
            ' A new brush is created on every read.
            Return new Media.SolidColorBrush(CurrentSpeedColor)
      End Get
    End Property
    
    Public ReadOnly Property CurrentSpeedKmH() As Double
      Get
            If Trajectory IsNot Nothing Then
                Return Trajectory.CurrentSpeedKmH
            End If
            Return 0
      End Get
    End Property
    
    Public ReadOnly Property CurrentSpeedKmHFormated() As String
      Get
            ' The "0" format rounds to a whole number, so 43.2 shows as "43" followed by the unit
            ' text from resources.
            Return Format(CurrentSpeedKmH, "0") & " " & My.Resources.CommonTranslator.KmH
      End Get
    End Property
    
    
    Public ReadOnly Property Distance() As Double
      Get
            If Trajectory IsNot Nothing Then
                Return Trajectory.DistanceInKilometers
            End If
            Return 0
      End Get
    End Property
    
    Public ReadOnly Property DistanceFormated() As String
      Get
            ' Shows one decimal, so 2.46 km becomes "2.5" in the current culture's number format.
            Return Format(Distance, "0.0") & " " & My.Resources.CommonTranslator.Km
      End Get
    End Property
    
    Public ReadOnly Property AverageSpeedKmH() As Double
      Get
            If Trajectory IsNot Nothing Then
                Return Trajectory.AverageSpeedKmH
            End If
            Return 0
      End Get
    End Property
      
End Class

''' <summary>
''' One position fix. Latitude and Longitude come from InfoBase. Only Address raises change
''' notifications; the other properties change silently.
''' </summary>
Public Class CarPoint
    Inherits InfoBase
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' The owning track is fixed at construction and exposed read-only.
    ''' </summary>
    Public Sub New(ByVal track As Track)
        MyBase.New()
        Me._Track = track
    End Sub

    Private _ServerTime As Date
    Public Property ServerTime() As Date
        Get
            Return Me._ServerTime
        End Get
        Set(ByVal Value As Date)
            Me._ServerTime = Value
        End Set
    End Property

    Private _DeviceTime As Date
    Public Property DeviceTime() As Date
        Get
            Return Me._DeviceTime
        End Get
        Set(ByVal Value As Date)
            Me._DeviceTime = Value
        End Set
    End Property

    Private _Accuracy As Double
    Public Property Accuracy() As Double
        Get
            Return Me._Accuracy
        End Get
        Set(ByVal Value As Double)
            Me._Accuracy = Value
        End Set
    End Property

    Private _Provider As String
    Public Property Provider() As String
        Get
            Return Me._Provider
        End Get
        Set(ByVal Value As String)
            Me._Provider = Value
        End Set
    End Property

    Public ReadOnly Property ServerTimeCorrectedFormatted() As String
        Get
            ' Formats ServerTime as-is with the current culture's default format, with no
            ' adjustment applied.
            Return ServerTime.ToString()
        End Get
    End Property

    Public ReadOnly Property DeviceTimeFormatted() As String
        Get
            Return DeviceTime.ToString()
        End Get
    End Property

    ''' <summary>
    ''' A new GeoPoint is built on each read, so changing it does not move this point. Use
    ''' SetLocationByGeoPoint for that.
    ''' </summary>
    Public ReadOnly Property GeoPoint() As GeoPoint
        Get
            Return New GeoPoint() With { _
            .Latitude = Me.Latitude, _
            .Longitude = Me.Longitude _
            }
        End Get
    End Property


    Public Sub SetLocationByGeoPoint(ByVal Point As GeoPoint)
        Me.Latitude = Point.Latitude
        Me.Longitude = Point.Longitude
    End Sub

    Private _Address As String
    Public Property Address() As String
        Get
            Return Me._Address
        End Get
        Set(ByVal Value As String)
            Me._Address = Value
            ' Announcing AddressProgressVisibility too lets a progress indicator hide as soon as
            ' an address arrives.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Address"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("AddressProgressVisibility"))
        End Set
    End Property

    Public ReadOnly Property AddressIsEmpty() As Boolean
        Get
            Return ProxyExtentions.IsNullOrEmpty(Me.Address)
        End Get
    End Property

    Public ReadOnly Property AddressProgressVisibility() As System.Windows.Visibility
        Get
            ' Visible while no address is known, Hidden once one has been set.
            If AddressIsEmpty Then
                Return System.Windows.Visibility.Visible
            Else
                Return System.Windows.Visibility.Hidden
            End If
        End Get
    End Property

    Private _Track As Track
    Public ReadOnly Property Track() As Track
        Get
            Return _Track
        End Get
    End Property
    
    
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    
End Class

''' <summary>
''' The same one-shot lookup done through the DevExpress Bing geocode provider. It is limited to one
''' result and ignores mouse events. The selection setter in CarTrajectory uses the OpenStreetMap
''' class, not this one.
''' </summary>
Public Class ReturnGeoTargetingFromMS
    Private geoDataProvider As New BingGeocodeDataProvider() With {.BingKey = "YOUR_BING_MAPS_KEY", .GenerateLayerItems = True, .MaxVisibleResultCount = 1, .ProcessMouseEvents = False}
    Private _carPoint As CarPoint

    Public Sub New(ByVal carPoint As CarPoint)
        Me._carPoint = carPoint
        AddHandler geoDataProvider.LocationInformationReceived, AddressOf geoDataProvider_LocationInformationReceived
    End Sub

    Public Sub WriteLocationInformationIntoCarPoint()
        ' Sends the point's current coordinates, taken from a fresh GeoPoint, and the result
        ' arrives in the handler below.
        geoDataProvider.RequestLocationInformation(_carPoint.GeoPoint, 0)
    End Sub

    ''' <summary>
    ''' Takes the first location's display name only on success with at least one result. The
    ''' handler is removed whatever the outcome, so each instance handles one reply.
    ''' </summary>
    Private Sub geoDataProvider_LocationInformationReceived(ByVal sender As Object, ByVal e As LocationInformationReceivedEventArgs)
        If e.Result.ResultCode = RequestResultCode.Success AndAlso e.Result.Locations.Count > 0 Then
            _carPoint.Address = e.Result.Locations(0).DisplayName
        End If
        RemoveHandler geoDataProvider.LocationInformationReceived, AddressOf geoDataProvider_LocationInformationReceived
    End Sub
End Class

''' <summary>
''' Plain coordinate storage shared by point types, with no change notifications.
''' </summary>
Public MustInherit Class InfoBase
    Private _Latitude As Double
	Public Property Latitude() As Double
		Get
			Return _Latitude
		End Get
		Set(ByVal value As Double)
			_Latitude = value
		End Set
	End Property
    Private _Longitude As Double
	Public Property Longitude() As Double
		Get
			Return _Longitude
		End Get
		Set(ByVal value As Double)
			_Longitude = value
		End Set
	End Property
End Class
''' <summary>
''' Nested address object of the reverse-geocoding JSON. DataContractJsonSerializer matches public
''' properties by exact name, so these lowercase, underscored names must stay as they are.
''' </summary>
Public Class Address
     
    Public Property road() As String
        Get
            Return _road
        End Get
        Set(ByVal value As String)
            _road = value
        End Set
    End Property
    Private _road As String
    Public Property suburb() As String
        Get
            Return _suburb
        End Get
        Set(ByVal value As String)
            _suburb = value
        End Set
    End Property
    Private _suburb As String
    Public Property city() As String
        Get
            Return _city
        End Get
        Set(ByVal value As String)
            _city = value
        End Set
    End Property
    Private _city As String
    Public Property state_district() As String
        Get
            Return _state_district
        End Get
        Set(ByVal value As String)
            _state_district = value
        End Set
    End Property
    Private _state_district As String
    Public Property state() As String
        Get
            Return _state
        End Get
        Set(ByVal value As String)
            _state = value
        End Set
    End Property
    Private _state As String
    Public Property postcode() As String
        Get
            Return _postcode
        End Get
        Set(ByVal value As String)
            _postcode = value
        End Set
    End Property
    Private _postcode As String
    Public Property country() As String
        Get
            Return _country
        End Get
        Set(ByVal value As String)
            _country = value
        End Set
    End Property
    Private _country As String
    Public Property country_code() As String
        Get
            Return _country_code
        End Get
        Set(ByVal value As String)
            _country_code = value
        End Set
    End Property
    Private _country_code As String
End Class
''' <summary>
''' Top-level shape of the reverse-geocoding JSON. Only display_name is read by the code above, and
''' the nested address object maps onto the Address class.
''' </summary>
Public Class RootObject
    Public Property place_id() As String
        Get
            Return _place_id
        End Get
        Set(ByVal value As String)
            _place_id = value
        End Set
    End Property
    Private _place_id As String
    Public Property licence() As String
        Get
            Return _licence
        End Get
        Set(ByVal value As String)
            _licence = value
        End Set
    End Property
    Private _licence As String
    Public Property osm_type() As String
        Get
            Return _osm_type
        End Get
        Set(ByVal value As String)
            _osm_type = value
        End Set
    End Property
    Private _osm_type As String
    Public Property osm_id() As String
        Get
            Return _osm_id
        End Get
        Set(ByVal value As String)
            _osm_id = value
        End Set
    End Property
    Private _osm_id As String
    Public Property lat() As String
        Get
            Return _lat
        End Get
        Set(ByVal value As String)
            _lat = value
        End Set
    End Property
    Private _lat As String
    Public Property lon() As String
        Get
            Return _lon
        End Get
        Set(ByVal value As String)
            _lon = value
        End Set
    End Property
    Private _lon As String
    Public Property display_name() As String
        Get
            Return _display_name
        End Get
        Set(ByVal value As String)
            _display_name = value
        End Set
    End Property
    Private _display_name As String
    Public Property address() As Address
        Get
            Return _address
        End Get
        Set(ByVal value As Address)
            _address = value
        End Set
    End Property
    Private _address As Address
End Class
End Namespace

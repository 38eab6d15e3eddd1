Imports DevExpress.Xpf.Map
Imports MAP
Imports Xunit

Public Class TrackTests
    Private Shared ReadOnly Start As New Date(2026, 5, 1, 12, 0, 0)

    Private Shared Function PointAt(track As Track, location As GeoPoint, seconds As Integer) As CarPoint
        Dim point As New CarPoint(track) With {.ServerTime = Start.AddSeconds(seconds), .DeviceTime = Start.AddSeconds(seconds)}
        point.SetLocationByGeoPoint(location)
        Return point
    End Function

    <Fact>
    Public Sub ATrackFedPointsBuildsItsTrajectory()
        Dim track As New Track With {.AgentId = 7, .AgentName = "Agent"}
        Dim first = PointAt(track, New GeoPoint(47.0, 29.0), 0)
        Dim east = PointAt(track, CarDataSource.FindPointAtDistanceFrom(first.GeoPoint, 90, 1000), 100)
        Dim north = PointAt(track, CarDataSource.FindPointAtDistanceFrom(east.GeoPoint, 0, 500), 150)

        track.AddNewPoint(first)
        Assert.Same(first, track.Trajectory.StartPoint)
        Assert.Empty(track.Trajectory.TrajectoryPartList)

        track.AddNewPoint(east)
        track.AddNewPoint(east)
        track.AddNewPoint(PointAt(track, east.GeoPoint, 100))
        track.AddNewPoint(north)

        Assert.Equal(3, track.PointsOnTrack.Count)
        Dim parts = track.Trajectory.TrajectoryPartList
        Assert.Equal(2, parts.Count)
        Assert.Same(east, parts(0).EndPoint)
        Assert.Same(east, parts(1).StartPoint)
        ' The projection's sphere is the equatorial one, a little larger than the mean one the points were laid on.
        Assert.InRange(parts(0).DistanceInMeters, 1000, 1002)
        Assert.Equal(90, parts(0).Course, 1)
        Assert.Equal(36, parts(1).SpeedKmH, 0)
        Assert.Equal(1.5, track.Distance, 2)
        Assert.Equal(36, track.AverageSpeedKmH, 0)
        Assert.Equal(36, track.CurrentSpeedKmH, 0)
        Assert.Equal(0, track.CurrentCourse, 1)
        Assert.Equal("1.5 km", track.DistanceFormated)
    End Sub

    <Fact>
    Public Sub FindPointAtDistanceFromGoesAlongTheGreatCircle()
        Dim north = CarDataSource.FindPointAtDistanceFrom(New GeoPoint(0, 10), 0, 1000)
        Dim oneKilometerInDegrees = 1 / 6371.01 * 180 / Math.PI
        Assert.Equal(oneKilometerInDegrees, north.Latitude, 9)
        Assert.Equal(10, north.Longitude, 9)

        ' At 60 degrees north a kilometre east spans twice the longitude it spans at the equator.
        Dim east = CarDataSource.FindPointAtDistanceFrom(New GeoPoint(60, 10), 90, 1000)
        Assert.Equal(2 * oneKilometerInDegrees, east.Longitude - 10, 6)
        Assert.Equal(60, east.Latitude, 4)
    End Sub

    <Fact>
    Public Sub TheFirstTrackAddedIsSelectedAndIsSelectedFollowsTheSelection()
        Dim source As New CarDataSource
        ' Mono has no PresentationCore: the list's item-changed notice reads every property type of Track,
        ' Visibility among them, so the list's notices are turned off; the selection runs as in the program.
        source.TrackList.RaiseListChangedEvents = False
        Dim first As New Track With {.AgentId = 1}
        Dim second As New Track With {.AgentId = 2}

        source.AddNewTrack(first)
        source.AddNewTrack(second)
        Assert.Same(first, source.SelectedTrack)
        Assert.True(first.IsSelected)
        Assert.False(second.IsSelected)

        Dim changed As New List(Of String)
        AddHandler second.PropertyChanged, Sub(sender, e) changed.Add(e.PropertyName)
        source.SelectedTrack = second
        Assert.False(first.IsSelected)
        Assert.True(second.IsSelected)
        Assert.Contains("IsSelectedVisibility", changed)
        Assert.Contains("IsNotSelectedVisibility", changed)

        ' Only the selected track's new parts reach SelectedTrajectory.
        Dim origin As New GeoPoint(47, 29)
        first.AddNewPoint(PointAt(first, origin, 0))
        first.AddNewPoint(PointAt(first, CarDataSource.FindPointAtDistanceFrom(origin, 0, 100), 10))
        second.AddNewPoint(PointAt(second, origin, 0))
        second.AddNewPoint(PointAt(second, CarDataSource.FindPointAtDistanceFrom(origin, 90, 100), 10))
        Assert.Single(source.SelectedTrajectory)
        Assert.Same(second.Trajectory.LastTrajectoryPart, source.SelectedTrajectory(0))

        ' The map's layer writes its selection back even while no track is selected.
        source.SelectedTrack = Nothing
        source.SelectedTrajectoryItem = Nothing
        Assert.Null(source.SelectedTrajectoryItem)
    End Sub
End Class

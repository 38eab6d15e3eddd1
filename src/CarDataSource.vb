' Supplies the map with vehicle tracks in one of three modes and holds the selection state that
' views bind to. LoadData stores the mode, connection string, day and accuracy limit, then
' _LoadData rebuilds everything. Demo replays points read from a bundled Access file, moving them
' into the present and revealing one per five-second tick. RealTime loads today's points and then
' polls the database on the same tick. Play loads one chosen day once. Every track enters
' TrackList through AddNewTrack, the first one added becomes SelectedTrack, and the SelectedTrack
' setter mirrors that track's trajectory parts into SelectedTrajectory.
Imports System.Data.OleDb
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports DevExpress.Xpf.Map


Namespace MAP
Public Class CarDataSource
    Implements INotifyPropertyChanged
#Region "Private variable"
    ''' <summary>
    ''' Drives the periodic refresh; _LoadData swaps which handler it calls. A DispatcherTimer ticks
    ''' on its dispatcher's thread, so database reads and geocoding in the handlers run
    ''' synchronously there.
    ''' </summary>
    Private ReadOnly tmrReadDatabase As New System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' One-shot delay used by the Accuracy setter, so several changes in quick succession cause
    ''' only one reload.
    ''' </summary>
    Private ReadOnly tmrAccuracy As New System.Windows.Threading.DispatcherTimer
#End Region

#Region "Track"
    ''' <summary>
    ''' WithEvents so that _TrackList_ListChanged receives this list's ListChanged notifications.
    ''' </summary>
    Private WithEvents _TrackList As New BindingList(Of Track)
    Public ReadOnly Property TrackList As BindingList(Of Track)
        Get
            Return _TrackList
        End Get
    End Property
    Public Event SelectedTrackChanged(sender As CarDataSource, track As Track)
    Private _SelectedTrack As Track
    ''' <summary>
    ''' One collection instance for the life of the object, so bindings to SelectedTrajectory stay
    ''' valid. Only its contents are replaced when the selection changes.
    ''' </summary>
    Private _SelectedTrajectory As New ObservableCollection(Of TrajectoryPart)
    Public Property SelectedTrack() As Track
        Get
            Return _SelectedTrack
        End Get
        Set(ByVal value As Track)
            ' Detaches TrajectoryPartAdded from every track's trajectory and clears each one's
            ' SelectedTrajectoryPart. After this, only the newly selected track's additions can
            ' reach _SelectedTrajectory.
            If TrackList IsNot Nothing Then
                For Each t In TrackList
                    If t.Trajectory IsNot Nothing Then
                        RemoveHandler t.Trajectory.TrajectoryPartAdded, AddressOf TrajectoryPartAdded
                        If t.Trajectory.TrajectoryPartList IsNot Nothing Then
                            For Each p In t.Trajectory.TrajectoryPartList
                                t.Trajectory.SelectedTrajectoryPart = Nothing
                            Next
                        End If
                    End If
                Next
            End If
            _SelectedTrack = value
            If TrackList IsNot Nothing Then
                For Each t In TrackList
                    ' Keeps the IsSelected flags consistent, true only on the track that is now
                    ' selected. Assigning Nothing clears the flag on every track.
                    If t.IsSelected AndAlso (t IsNot _SelectedTrack) Then t.IsSelected = False
                    If t Is _SelectedTrack Then t.IsSelected = True
                Next
            End If
            If _SelectedTrack IsNot Nothing AndAlso _SelectedTrack.Trajectory IsNot Nothing Then
                AddHandler _SelectedTrack.Trajectory.TrajectoryPartAdded, AddressOf TrajectoryPartAdded
            End If
            ' Rebuilds the mirror from scratch. From then on, parts appended later arrive one by
            ' one through TrajectoryPartAdded. Assigning the same track again reruns all of this,
            ' which ReadFromDataExample uses to refresh the view after a replay restarts.
            _SelectedTrajectory.Clear()
            If _SelectedTrack IsNot Nothing AndAlso _SelectedTrack.Trajectory IsNot Nothing AndAlso _SelectedTrack.Trajectory.TrajectoryPartList IsNot Nothing Then
                For Each p In _SelectedTrack.Trajectory.TrajectoryPartList
                    _SelectedTrajectory.Add(p)
                Next
            End If
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("SelectedTrack"))
            RaiseEvent SelectedTrackChanged(Me, _SelectedTrack)
        End Set
    End Property
    ''' <summary>
    ''' Appends each part the selected trajectory reports, keeping SelectedTrajectory in step with
    ''' the live track between selection changes.
    ''' </summary>
    Private Sub TrajectoryPartAdded(ByVal sender As CarTrajectory, ByVal addedPart As TrajectoryPart)
        _SelectedTrajectory.Add(addedPart)
    End Sub
    Public ReadOnly Property SelectedTrajectory() As ObservableCollection(Of TrajectoryPart)
        Get
            Return _SelectedTrajectory
        End Get
    End Property

    ''' <summary>
    ''' Stores nothing itself; it reads and writes the selected track's own SelectedTrajectoryPart.
    ''' With no track or trajectory selected, the getter gives Nothing and a set value is dropped,
    ''' although the change notification is still raised.
    ''' </summary>
    Public Property SelectedTrajectoryItem() As TrajectoryPart
        Get
            If SelectedTrack IsNot Nothing AndAlso SelectedTrack.Trajectory IsNot Nothing Then
                Return SelectedTrack.Trajectory.SelectedTrajectoryPart
            End If
            Return Nothing
        End Get
        Set(ByVal value As TrajectoryPart)
            If SelectedTrack IsNot Nothing AndAlso SelectedTrack.Trajectory IsNot Nothing Then SelectedTrack.Trajectory.SelectedTrajectoryPart = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("SelectedTrajectoryItem"))
        End Set
    End Property

#End Region
    Private _DemoData As New List(Of Track)
    ''' <summary>
    ''' Demo replays recorded points in simulated real time, Play loads a single chosen day once,
    ''' and RealTime loads today and then keeps polling.
    ''' </summary>
    Public Enum ExecutionModeEnum
        Demo
        Play
        RealTime
    End Enum
    Private _ExecutionMode As ExecutionModeEnum
    Private _ConnectionString As String
    Private _QueryDate As Date
    Private _Accuracy As Integer
    Public StartReadingOn As Boolean = True
    Public ReadOnly Property ExecutionMode As ExecutionModeEnum
        Get
            Return _ExecutionMode
        End Get
    End Property
    ''' <summary>
    ''' Stores the arguments in fields, not through the Accuracy property, so the one-second reload
    ''' delay is bypassed and the reload happens at once.
    ''' </summary>
    Public Sub LoadData(ExecutionMode As ExecutionModeEnum, ConnectionString As String, QueryDate As Date, Accuracy As Integer)
        _ExecutionMode = ExecutionMode
        _ConnectionString = ConnectionString
        _QueryDate = QueryDate
        _Accuracy = Accuracy

        _LoadData()
    End Sub
    Private Sub _LoadData()
        ' Stops the timer and detaches both tick handlers before anything is cleared, so no tick
        ' can run against half-emptied lists. Removing a handler that is not attached has no
        ' effect.
        tmrReadDatabase.Stop()
        RemoveHandler tmrReadDatabase.Tick, AddressOf ReadFromDataExample
        RemoveHandler tmrReadDatabase.Tick, AddressOf ReadFromDatabase
        DemoData.Clear()
        TrackList.Clear()
        SelectedTrack = Nothing
        ' Only Demo and RealTime start the five-second timer. Play loads once and leaves the timer
        ' stopped.
        If _ExecutionMode = ExecutionModeEnum.Demo OrElse _ExecutionMode = ExecutionModeEnum.RealTime Then
            If _ExecutionMode = ExecutionModeEnum.Demo Then
                GenerateDataFromMDB()
                ' Runs one tick immediately so tracks appear without waiting five seconds. Points
                ' are timed from Now + 5 s, so this first pass usually finds none and the first
                ' tick adds them.
                ReadFromDataExample(Nothing, Nothing)
                AddHandler tmrReadDatabase.Tick, AddressOf ReadFromDataExample
            End If
            If _ExecutionMode = ExecutionModeEnum.RealTime Then
                ' RealTime ignores _QueryDate and always loads the current day.
                LoadDataOnDateFromDatabase(_ConnectionString, Date.Now, Accuracy)
                AddHandler tmrReadDatabase.Tick, AddressOf ReadFromDatabase
            End If
            tmrReadDatabase.Interval = New TimeSpan(0, 0, 5)
            tmrReadDatabase.Start()
        End If
        If _ExecutionMode = ExecutionModeEnum.Play Then
            LoadDataOnDateFromDatabase(_ConnectionString, _QueryDate, Accuracy)
        End If
    End Sub
    ''' <summary>
    ''' Each assignment restarts a one-second countdown, and the handler is removed before it is
    ''' added so it is attached only once. Three changes within a second therefore trigger one
    ''' _LoadData, one second after the last change.
    ''' </summary>
    Public Property Accuracy() As Integer
        Get
            Return _Accuracy
        End Get
        Set(ByVal value As Integer)
            _Accuracy = value
            tmrAccuracy.Stop()
            RemoveHandler tmrAccuracy.Tick, AddressOf setAccuracy
            AddHandler tmrAccuracy.Tick, AddressOf setAccuracy
            tmrAccuracy.Interval = New TimeSpan(0, 0, 1)
            tmrAccuracy.Start()
        End Set
    End Property
    ''' <summary>
    ''' Detaches itself and stops the timer first, so the reload runs once per countdown and not
    ''' every second.
    ''' </summary>
    Private Sub setAccuracy(ByVal source As Object, ByVal e As EventArgs)
        RemoveHandler tmrAccuracy.Tick, AddressOf setAccuracy
        tmrAccuracy.Stop()
        _LoadData()
    End Sub
    ''' <summary>
    ''' Each tick reveals, for every demo track, its latest point whose ServerTime is not in the
    ''' future, creating the visible track on first use. Because the demo points are five seconds
    ''' apart, like the timer, normally one new point appears per tick.
    ''' </summary>
    Private Sub ReadFromDataExample(ByVal source As Object, ByVal e As EventArgs)
        For Each CurrentDemoTrack In DemoData
            ' Ordering by ServerTime and taking the last item picks the most recent due point.
            ' Nothing is due yet when every point lies in the future, and the track is then
            ' skipped.
            Dim PointOnDemoTrack = (From qr In CurrentDemoTrack.PointsOnTrack Where qr.ServerTime <= Date.Now Order By qr.ServerTime).LastOrDefault
            If PointOnDemoTrack IsNot Nothing Then
                'Достаем трек из списка по идентификатору
                Dim CurrentTrackInList = (From qr In TrackList Where qr.AgentId = CurrentDemoTrack.AgentId).FirstOrDefault
                'Если трек не создан, то создаем его
                If CurrentTrackInList Is Nothing Then
                    CurrentTrackInList = CopyTrackWithoutPoints(CurrentDemoTrack.AgentId)
                    'Добавляем в трек первую точку, т.к. трек только что создали, так к нему никакие точки не привязаны
                    CurrentTrackInList.AddNewPoint(PointOnDemoTrack)
                    'Добавляем трек в список треков
                    AddNewTrack(CurrentTrackInList)
                Else
                    'Добавляем точку к треку
                    CurrentTrackInList.AddNewPoint(PointOnDemoTrack)
                End If
                'Опознаем месторасположение
                'примечание: вызываем отдельно, т.к. при одновременном открытии запросов к серверу, он может начать отвечать неправильно
                Dim Geotarget = New ReturnGeoTargetingFromOpenStreet(PointOnDemoTrack)
                Geotarget.WriteLocationInformationIntoCarPoint()
                ' Compares by reference: the replay is finished when the visible track's newest
                ' point is the demo track's final point object.
                If CurrentTrackInList.PointsOnTrack.Last Is CurrentDemoTrack.PointsOnTrack.Last Then
                    'Если серия точек Демо-трека закончена, то чистим трек и начинаем сначала
                    'Переносим время точек Демо-трека на текущее время
                    RemoveHandler tmrReadDatabase.Tick, AddressOf ReadFromDataExample
                    Dim DeltaTime As TimeSpan
                    ' Shifts the whole recorded series so that its first point falls at the
                    ' current time. For example, if the start point is at 10:00:05 and it is now
                    ' 10:06:00, every point moves by 5 min 55 s and the series replays from now.
                    DeltaTime = Date.Now - CurrentDemoTrack.StartPoint.ServerTime
                    For Each Point In CurrentDemoTrack.PointsOnTrack
                        Point.ServerTime += DeltaTime
                    Next
                    ' Empties the visible track and its trajectory so the replay draws from the
                    ' beginning again.
                    CurrentTrackInList.PointsOnTrack.Clear()
                    CurrentTrackInList.Trajectory.TrajectoryPartList.Clear()
                    GC.Collect()
                    AddHandler tmrReadDatabase.Tick, AddressOf ReadFromDataExample
                    ' For the selected track, the start point is re-added and the selection is
                    ' reassigned. This rebuilds SelectedTrajectory from the emptied trajectory and
                    ' notifies listeners.
                    If SelectedTrack Is CurrentTrackInList Then
                        CurrentTrackInList.AddNewPoint(CurrentDemoTrack.StartPoint)
                        SelectedTrack = SelectedTrack
                    End If
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' In RealTime mode each tick appends the newest rows for today, filtered by Accuracy.
    ''' </summary>
    Private Sub ReadFromDatabase(ByVal source As Object, ByVal e As EventArgs)
        LoadLastDataFromDatabase(_ConnectionString, Accuracy)
    End Sub
#Region "NewPointAdded"
    Public Event NewPointAdded(sender As CarDataSource, Track As Track, Point As CarPoint)
    ''' <summary>
    ''' Any ItemChanged from the list is reported as a new point on that track, using its LastPoint.
    ''' </summary>
    Private Sub _TrackList_ListChanged(sender As Object, e As System.ComponentModel.ListChangedEventArgs) Handles _TrackList.ListChanged
        If e.ListChangedType = ListChangedType.ItemChanged Then
            RaiseEvent NewPointAdded(Me, Me.TrackList(e.NewIndex), Me.TrackList(e.NewIndex).LastPoint)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("TrackList"))
        End If
        ' Reset, which Clear raises, tells bindings to reread the selection and trajectory data.
        If e.ListChangedType = ListChangedType.Reset Then
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("TrajectoryPartList"))
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("SelectedTrack"))
        End If
    End Sub
#End Region

#Region "NewTrackAdded"
    Public Event NewTrackAdded(sender As CarDataSource, NewTrack As Track)
    ''' <summary>
    ''' Ignores Nothing. The NewTrackAdded event fires after the track is already in TrackList, and
    ''' only the first track in an empty list is selected automatically.
    ''' </summary>
    Public Sub AddNewTrack(NewTrack As Track)
        If NewTrack IsNot Nothing Then
            TrackList.Add(NewTrack)
            RaiseEvent NewTrackAdded(Me, NewTrack)
            If TrackList.Count = 1 Then SelectedTrack = TrackList(0)
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Gives a new empty Track with the demo track's id and name, or Nothing when DemoData has no
    ''' such id. ReadFromDataExample only passes ids taken from DemoData.
    ''' </summary>
    Private Function CopyTrackWithoutPoints(AgentId As Integer) As Track
        Dim SourceTrack = (From qr In DemoData Where qr.AgentId = AgentId).FirstOrDefault
        If SourceTrack IsNot Nothing Then
            Dim DestTrack As New Track
            DestTrack.AgentId = SourceTrack.AgentId
            DestTrack.AgentName = SourceTrack.AgentName
            Return DestTrack
        Else
            Return Nothing
        End If
    End Function
    Public ReadOnly Property DemoData As List(Of Track)
        Get
            Return _DemoData
        End Get
    End Property
    Private Sub GenerateDataFromMDB()
        DemoData.Clear()
        TrackList.Clear()
        ' The Access file is expected beside the running executable.
        Dim DbPath = System.IO.Path.GetDirectoryName(System.Diagnostics.Process.GetCurrentProcess().MainModule.FileName)
        Dim ConnectionString = String.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0}\MapDemo.MDB;Persist Security Info=False", DbPath)
        Using con As New OleDbConnection(ConnectionString)
            con.Open()
            Dim DateQuery = Date.Now
            'Достаем список всех рекламных агентов
            Using cmd As New OleDbCommand("select point_number as agent_number, name_point as agent_name from point order by name_point", con)
                Dim rdr = cmd.ExecuteReader(CommandBehavior.Default)
                While rdr.Read
                    ' Reset for each agent, so every demo track starts at the same moment. Each
                    ' point gets a time five seconds after the previous one: the first three rows
                    ' get Now + 5 s, + 10 s and + 15 s.
                    Dim Date1 = DateQuery
                    'Добавляем в список новый трек
                    Dim NewTrack As New Track
                    NewTrack.AgentId = ToInteger(rdr("agent_number"))
                    NewTrack.AgentName = ToStr(rdr("agent_name"))

                    'Начинаем выгружать в трек точки из базы
                    Using cmdLocation = New OleDbCommand(String.Format("select * from location_list where agent_number={0} order by location_list_number", NewTrack.AgentId), con)
                        Using rdrLocation = cmdLocation.ExecuteReader(CommandBehavior.Default)
                        While rdrLocation.Read
                            Dim NewPoint = New CarPoint(NewTrack)
                            NewPoint.Address = ""
                            NewPoint.Latitude = ToDouble(rdrLocation("latitude"))
                            NewPoint.Longitude = ToDouble(rdrLocation("longitude"))
                            Date1 = Date1.AddSeconds(5)
                            NewPoint.ServerTime = Date1
                            NewPoint.DeviceTime = Date1
                            NewPoint.Accuracy = ToDouble(rdrLocation("accuracy"))
                            NewPoint.Provider = ToStr(rdrLocation("provider"))
                            NewTrack.AddNewPoint(NewPoint)
                        End While
                        End Using
                    End Using
                    DemoData.Add(NewTrack)
                End While
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Builds two synthetic tracks from one shared start point, as legs given by compass bearing,
    ''' speed in km/h, distance in metres and seconds between points.
    ''' </summary>
    Private Sub GenerateDataByVectors()
        DemoData.Clear()
        TrackList.Clear()
        GenerateTrack1(New Track With {.AgentId = 1, .AgentName = "Иванов Пётр"})
        GenerateTrack2(New Track With {.AgentId = 2, .AgentName = "Петров Олег"})
    End Sub
    Private Sub GenerateTrack1(NewTrack As Track)
        ' The first call plants the start point with the current time. Each later call continues
        ' from the track's last point and time.
        Go(NewTrack, New GeoPoint With {.Longitude = 29.550475, .Latitude = 47.7383689}, 205, 10, 120, Date.Now, 3)
        Go(NewTrack, 219, 12, 101, 3)
        Go(NewTrack, 138, 20, 70, 3)
        Go(NewTrack, 247, 30, 30, 3)
        Go(NewTrack, 247, 40, 30, 3)
        Go(NewTrack, 247, 50, 30, 3)
        Go(NewTrack, 247, 60, 532, 3)
        Go(NewTrack, 336, 20, 50, 3)
        Go(NewTrack, 336, 20, 50, 3)
        Go(NewTrack, 336, 30, 70, 3)
        Go(NewTrack, 336, 40, 80, 3)
        Go(NewTrack, 336, 50, 90, 3)
        Go(NewTrack, 336, 60, 100, 3)
        Go(NewTrack, 336, 70, 120, 3)
        Go(NewTrack, 336, 80, 150, 3)
        Go(NewTrack, 336, 90, 200, 3)
        Go(NewTrack, 336, 100, 1150, 3)
        Go(NewTrack, 348, 60, 1400, 3)
        Go(NewTrack, 350, 70, 800, 3)

        DemoData.Add(NewTrack)
    End Sub
    Private Sub GenerateTrack2(NewTrack As Track)
        Go(NewTrack, New GeoPoint With {.Longitude = 29.550475, .Latitude = 47.7383689}, 25, 10, 107, Date.Now, 3)
        Go(NewTrack, 115, 20, 74, 3)
        Go(NewTrack, 205, 40, 310, 3)
        Go(NewTrack, 247, 59, 620, 3)
        Go(NewTrack, 156, 20, 50, 3)
        Go(NewTrack, 156, 40, 50, 3)
        Go(NewTrack, 156, 60, 510, 3)
        Go(NewTrack, 138, 40, 230, 3)
        Go(NewTrack, 162, 40, 300, 3)

        DemoData.Add(NewTrack)
    End Sub
#Region "Демо-трек"
    ''' <summary>
    ''' Adds the start point, then walks the first leg from it.
    ''' </summary>
    Private Sub Go(track As Track, StartPosition As GeoPoint, Direction As Double, Speed As Double, Distance As Double, StartTime As Date, TimeInterval As Integer)
        track.AddNewPoint(New CarPoint(track) With {.DeviceTime = StartTime, .Latitude = StartPosition.Latitude, .Longitude = StartPosition.Longitude, .ServerTime = StartTime})
        Go(track, Direction, Speed, Distance, TimeInterval)
    End Sub
    Private Sub Go(track As Track, Direction As Double, Speed As Double, Distance As Double, TimeInterval As Integer)
        'Получаем расстояние, которое проезжает автомобиль за секунду
        Dim SpeedByMsec As Double = Speed * 1000 / 3600
        'Расстояние, которое проезжает автомобиль между точками
        Dim PointDistance = SpeedByMsec * TimeInterval
        'Получаем количество точек,расчитываем интервал между ними
        Dim Cnt As Integer = CInt(Int(Distance / PointDistance))
        ' Spreads the leg evenly over Cnt whole steps, so the leg ends exactly at Distance. For 10
        ' km/h every 3 s, a step is 8.33 m, so 120 m gives Cnt = 14 steps of 8.57 m. When Distance
        ' is shorter than one step, Cnt is 0, the division gives a non-finite double, and the loop
        ' adds no points.
        Dim SubDistance = Distance / Cnt
        Dim Summa As Double = 0
        ' Each new point is TimeInterval seconds after the previous one, counted from the track's
        ' current last point.
        Dim dtm = track.LastPoint.ServerTime
        For i = 1 To Cnt
            Summa += SubDistance
            dtm = dtm.AddSeconds(TimeInterval)
            Dim point = GetNewPointByDirection(track, Direction, SubDistance, dtm)
            track.AddNewPoint(point)
        Next
    End Sub
    ''' <summary>
    ''' Projects from the track's current last point, so consecutive calls chain the points along
    ''' the bearing. Synthetic points always get provider gps and accuracy 8.
    ''' </summary>
    Private Function GetNewPointByDirection(track As Track, Direction As Double, Distanse As Double, TimeOfPoint As Date) As CarPoint
        Dim NewPoint = New CarPoint(track) With {.DeviceTime = TimeOfPoint, .ServerTime = TimeOfPoint}
        With NewPoint
            .SetLocationByGeoPoint(FindPointAtDistanceFrom(track.LastPoint.GeoPoint, Direction, Distanse))
            .Provider = "gps"
            .Accuracy = 8
        End With
        Return NewPoint
    End Function

    ''' <summary>
    ''' Great-circle destination on a sphere of radius 6371.01 km. Distance is in metres and
    ''' Direction is a bearing in degrees clockwise from north. For example, 1000 m at bearing 0
    ''' gives an angular distance of 0.000157 rad, so latitude rises by about 0.00899° and longitude
    ''' stays the same. The resulting longitude is not wrapped back into ±180°.
    ''' </summary>
    Public Shared Function FindPointAtDistanceFrom(StartPoint As GeoPoint, Direction As Double, Distance As Double) As GeoPoint
        Dim dr = Distance / 1000
        Dim brng = DegreesToRadians(Direction)
        Dim d = dr / 6371.01
        Dim lat2, lon2, lat1, lon1, sinLat1, cosLat1, sinD, cosD As Double
        lat1 = DegreesToRadians(StartPoint.Latitude)
        lon1 = DegreesToRadians(StartPoint.Longitude)
        sinLat1 = Math.Sin(lat1)
        cosLat1 = Math.Cos(lat1)
        sinD = Math.Sin(d)
        cosD = Math.Cos(d)

        lat2 = Math.Asin(sinLat1 * cosD + cosLat1 * sinD * Math.Cos(brng))
        lon2 = lon1 + Math.Atan2(Math.Sin(brng) * sinD * cosLat1, cosD - sinLat1 * Math.Sin(lat2))
        Return New GeoPoint With {.Latitude = RadiansToDegrees(lat2), .Longitude = RadiansToDegrees(lon2)}
    End Function
    Public Shared Function DegreesToRadians(degrees As Double) As Double
        Return degrees * (Math.PI / 180)
    End Function
    Public Shared Function RadiansToDegrees(radians As Double) As Double
        Return radians * (180 / Math.PI)
    End Function
#End Region
    ''' <summary>
    ''' The query text comes from resources. {0} is today's midnight and {1} is the accuracy limit.
    ''' Each returned row becomes a new point on its agent's track, and the track is created and
    ''' added on first sight.
    ''' </summary>
    Private Sub LoadLastDataFromDatabase(ConnectionString As String, Accuracy As Integer)
        Using con = ConnectToTCUDatabase(ConnectionString)
            Dim LastPlacesSQL As String
            If con.ConnnectionType = ConnectionTypeEnum.SqlServer Then
                ' The ISO-style text works as a SQL Server date literal regardless of the current
                ' culture.
                Dim DateTimeString = Format(Date.Now.Date, "yyyy-MM-dd HH:mm:ss")
                LastPlacesSQL = String.Format(My.Resources.SQLQueries.LastPlacesSQL, DateTimeString, Accuracy)
            Else
                Dim CP = System.Threading.Thread.CurrentThread.CurrentCulture
                ' In .NET format strings, "/" and ":" are replaced by the current culture's
                ' separators. Switching to en-US for the Format call yields the MM/dd/yyyy form
                ' that Access date literals expect. The original culture is restored immediately
                ' afterwards.
                System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
                Dim DateTimeString = Format(Date.Now.Date, "MM/dd/yyyy HH:mm:ss")
                System.Threading.Thread.CurrentThread.CurrentCulture = CP
                LastPlacesSQL = String.Format(My.Resources.SQLQueries.LastPlacesMsAccess, DateTimeString, Accuracy)
            End If
            Using cmd As New OleDbCommand(LastPlacesSQL, con)
                cmd.CommandTimeout = 600
                Dim rdr = cmd.ExecuteReader(CommandBehavior.Default)

                While rdr.Read

                    Dim Track = (From qr In TrackList Where qr.AgentId = ToInteger(rdr("agent_number"))).FirstOrDefault
                    If Track Is Nothing Then
                        ' A new track is announced through AddNewTrack, so the first one is
                        ' selected if the list was empty.
                        Track = New Track With {.AgentId = ToInteger(rdr("agent_number")), .AgentName = ToStr(rdr("name_point"))}
                        AddNewTrack(Track)
                    End If
                    Dim NewPoint = New CarPoint(Track) With {.Latitude = ToDouble(rdr("latitude")), _
                                                             .Longitude = ToDouble(rdr("longitude")), _
                                                             .DeviceTime = ToDate(rdr("device_time")), _
                                                             .ServerTime = ToDate(rdr("max_device_time")), _
                                                             .Accuracy = ToDouble(rdr("accuracy")), _
                                                             .Provider = ToStr(rdr("provider"))
                                                            }
                    Track.AddNewPoint(NewPoint)

                    Dim Geotarget = New ReturnGeoTargetingFromOpenStreet(NewPoint)
                    Geotarget.WriteLocationInformationIntoCarPoint()
                End While

            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Loads all points of one calendar day. The start is the day's midnight and the end is the
    ''' next midnight, exclusive, so a QueryDate at any hour covers the same day.
    ''' </summary>
    Private Sub LoadDataOnDateFromDatabase(ConnectionString As String, QueryDate As Date, Accuracy As Integer)
        DemoData.Clear()
        TrackList.Clear()
        Dim QueryTextLocationList As String
        Using con = ConnectToTCUDatabase(ConnectionString)
            Dim DateTime1, DateTime2 As String
            Dim LastPlacesSQL As String

            If con.ConnnectionType = ConnectionTypeEnum.SqlServer Then
                DateTime1 = Format(QueryDate.Date, "yyyy-MM-dd HH:mm:ss")
                DateTime2 = Format(QueryDate.Date.AddDays(1).Date, "yyyy-MM-dd HH:mm:ss")
                LastPlacesSQL = String.Format("select agent_number, name_point as agent_name from location_list inner join point on location_list.agent_number=point.point_number " & _
                                              "where device_time >= '{0}' and device_time < '{1}' " & _
                                              "group by agent_number, name_point order by name_point", DateTime1, DateTime2)
                ' The placeholders are agent, day start, day end and maximum allowed accuracy.
                ' Points are ordered by device_time, so each track is chronological.
                QueryTextLocationList = "select * from location_list where agent_number={0} and device_time >= '{1}' and device_time < '{2}' and accuracy<={3} order by device_time"
            Else
                Dim Now_CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
                System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

                DateTime1 = Format(QueryDate.Date, "MM/dd/yyyy HH:mm:ss")
                DateTime2 = Format(QueryDate.Date.AddDays(1).Date, "MM/dd/yyyy HH:mm:ss")
                System.Threading.Thread.CurrentThread.CurrentCulture = Now_CultureInfo
                LastPlacesSQL = String.Format("select agent_number, name_point as agent_name from location_list inner join point on location_list.agent_number=point.point_number " & _
                                              "where device_time >= #{0}# and device_time < #{1}# " & _
                                              "group by agent_number, name_point order by name_point", DateTime1, DateTime2)
                QueryTextLocationList = "select * from location_list where agent_number={0} and device_time >= #{1}# and device_time < #{2}# and accuracy<={3} order by device_time"
            End If

            ' First lists the agents that have any point on that day, then reads each agent's
            ' points on the same open connection.
            Using cmd As New OleDbCommand(LastPlacesSQL, con)
                cmd.CommandTimeout = 600
                Dim rdr = cmd.ExecuteReader(CommandBehavior.Default)
                While rdr.Read
                    'Добавляем в список новый трек
                    Dim NewTrack As Track
                    NewTrack = New Track
                    NewTrack.AgentId = ToInteger(rdr("agent_number"))
                    NewTrack.AgentName = ToStr(rdr("agent_name"))

                    'Начинаем выгружать в трек точки из базы

                    Using cmdLocation = New OleDbCommand(String.Format(QueryTextLocationList, NewTrack.AgentId, DateTime1, DateTime2, Accuracy), con)
                        Using rdrLocation = cmdLocation.ExecuteReader(CommandBehavior.Default)

                        While rdrLocation.Read
                            Dim NewPoint = New CarPoint(NewTrack)
                            NewPoint.Address = ""
                            NewPoint.Latitude = ToDouble(rdrLocation("latitude"))
                            NewPoint.Longitude = ToDouble(rdrLocation("longitude"))
                            NewPoint.ServerTime = ToDate(rdrLocation("server_time"))
                            NewPoint.DeviceTime = ToDate(rdrLocation("device_time"))
                            NewPoint.Accuracy = ToDouble(rdrLocation("accuracy"))
                            NewPoint.Provider = ToStr(rdrLocation("provider"))
                            NewTrack.AddNewPoint(NewPoint)
                        End While
                        End Using
                    End Using
                    DemoData.Add(NewTrack)
                End While
            End Using
        End Using

        ' Tracks are added to TrackList only after the connection has been closed and every track
        ' is fully loaded. AddNewTrack then fires NewTrackAdded for each one.
        For Each CurrentTrack In DemoData
            AddNewTrack(CurrentTrack)
        Next
        ' Reassigning the first track reruns the setter, rebuilding SelectedTrajectory from the
        ' fully loaded trajectory and raising the selection notifications again.
        If TrackList IsNot Nothing AndAlso TrackList.Count > 0 Then SelectedTrack = TrackList(0)
    End Sub

    ''' <summary>
    ''' The connection is returned already open, and the caller owns it and must dispose it.
    ''' </summary>
    Public Shared Function ConnectToTCUDatabase(ConnectionString As String) As OleDbConnection
        Dim con As New OleDbConnection
        con.ConnectionString = ConnectionString
        con.Open()
        Return con
    End Function
    ''' <summary>
    ''' Raised with the names SelectedTrack, SelectedTrajectoryItem, TrackList and
    ''' TrajectoryPartList by the members above.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
End Class
End Namespace

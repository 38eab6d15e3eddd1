' Hosts a DevExpress ribbon window that draws car tracks on a map. Tracks come from a
' CarDataSource, which raises events when points, tracks or the selected track change. The window
' is restored from My.Settings at construction and saved back on closing. Setting ExecutionMode
' (Demo, Play or RealTime) is the central step: it checks the database connection where needed,
' clears the map layers and reloads the data. The selected track is drawn on PathsLayer as
' coloured line segments, with its start point on StartPointLayer, and new points extend that path
' one segment at a time.
Imports System.ComponentModel
Imports DevExpress.Xpf.Ribbon

Imports DevExpress.Xpf.Map
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Gauges
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.Controls
Imports DevExpress.Xpf.Core
Imports DevExpress.Mvvm
Imports DevExpress.Mvvm.DataAnnotations
Imports System.Windows.Data
Imports System.Linq.Enumerable
Imports System.Windows
Imports System.Data.OleDb

Namespace MAP
Partial Public Class MainWindow
    Inherits DevExpress.Xpf.Ribbon.DXRibbonWindow


#Region "Car Data"
    ''' <summary>
    ''' Declared WithEvents so the CarData.* handlers below attach as soon as the constructor
    ''' assigns it.
    ''' </summary>
    Public WithEvents CarData As CarDataSource
#End Region

    ''' <summary>
    ''' Order matters here: settings are upgraded before anything reads them, InitializeComponent
    ''' runs before controls are touched, and CarData is created before any handler that uses it can
    ''' fire.
    ''' </summary>
    Public Sub New()
        ' Runs the settings upgrade once, then clears the flag so later starts skip it.
        If My.Settings.ShouldUpgrade Then
            My.Settings.Upgrade()
            My.Settings.ShouldUpgrade = False
        End If

        InitializeComponent()

        ThemeManager.ApplicationThemeName = My.Settings.ThemeName
        ' The theme handler keeps ThemeColorScheme in step with theme changes made at run time.
        ThemeManager.AddThemeChangedHandler(Me, New ThemeChangedRoutedEventHandler(AddressOf Theme_Changed))
        ThemeColorScheme = New ColorScheme(Me)

        Me.Height = My.Settings.MainWindowSize.Height
        Me.Width = My.Settings.MainWindowSize.Width
        ' A window saved as minimized is reopened as Normal, so the application never starts out
        ' of sight.
        If My.Settings.MainWindowState = Windows.WindowState.Minimized Then
            Me.WindowState = Windows.WindowState.Normal
        Else
            Me.WindowState = CType(My.Settings.MainWindowState, Windows.WindowState)
        End If

        editAccuracy.EditValue = My.Settings.Accuracy
        ' The handler is attached only after the initial value is set, because it writes to
        ' CarData, which is still Nothing until a few lines below.
        AddHandler editAccuracy.EditValueChanged, AddressOf editAccuracy_EditValueChanged
        chkShowCheckPoints.IsChecked = My.Settings.ShowCheckPoints
        chkShowTrace.IsChecked = My.Settings.ShowTrace

        CarData = New CarDataSource()
        ' Bindings on the window resolve against its own public properties, such as CarData and
        ' ThemesCollection.
        Me.DataContext = Me

        MapControl1.CenterPoint = New GeoPoint(My.Settings.CenterPointLatitude, My.Settings.CenterPointLongtitude)
        MapControl1.ZoomLevel = My.Settings.ZoomLevel
    End Sub

#Region "Execution Mode: Demo/Real Time/Play"
    ''' <summary>
    ''' Starts as Demo, and the Loaded handler later replaces it with the saved mode.
    ''' </summary>
    Dim _ExecutionMode As CarDataSource.ExecutionModeEnum = CarDataSource.ExecutionModeEnum.Demo
    ''' <summary>
    ''' Every assignment reloads the data, even when the value is the same as before;
    ''' editPlayDate_EditValueChanged relies on this to refresh Play mode.
    ''' </summary>
    Public Property ExecutionMode() As CarDataSource.ExecutionModeEnum
        Get
            Return _ExecutionMode
        End Get
        Set(ByVal value As CarDataSource.ExecutionModeEnum)

            ' Non-demo modes need the database, so a connection is opened and disposed at once,
            ' purely as a test.
            If value <> CarDataSource.ExecutionModeEnum.Demo Then
                Try
                    CarDataSource.ConnectToTCUDatabase(My.Settings.ConnectionString).Dispose()
                Catch ex As Exception
                    Try
                        ' When the test fails, the user gets the connection dialog and the test is
                        ' repeated with the string it saves.
                        EstablishConnection()
                        CarDataSource.ConnectToTCUDatabase(My.Settings.ConnectionString).Dispose()

                    Catch ex1 As Exception
                        DXMessageBox.Show(My.Resources.CommonTranslator.msgConnectionNotSet)
                        ' If the second test also fails, the setter falls back to Demo by calling
                        ' itself, which loads demo data. If Demo is already the current mode, it
                        ' only resets the menu checks that the click may have changed.
                        If Me.ExecutionMode <> CarDataSource.ExecutionModeEnum.Demo Then
                            Me.ExecutionMode = CarDataSource.ExecutionModeEnum.Demo
                        Else
                            setSelectionForExecutionModeMenuItems(Me.ExecutionMode)
                        End If

                        ' Leaves the setter so that neither the field nor the data change for the
                        ' requested mode.
                        Exit Property
                    End Try
                End Try
            Else
                ' In Demo mode the map returns to the saved zoom level.
                MapControl1.ZoomLevel = My.Settings.ZoomLevel
            End If

            Me._ExecutionMode = value
            ' Both layers are cleared so drawings from the previous mode do not remain on the map.
            Me.PathsLayer.Items.Clear()
            Me.StartPointLayer.Items.Clear()
            Me.setSelectionForExecutionModeMenuItems(Me._ExecutionMode)
            ' The play date can only be edited in Play mode, but its value is passed to LoadData
            ' in every mode.
            Me.editPlayDate.IsEnabled = Me._ExecutionMode = CarDataSource.ExecutionModeEnum.Play
            Dim PlayDate As Date = Me.editPlayDate.EditValue

            Me.CarData.LoadData(Me._ExecutionMode, My.Settings.ConnectionString, PlayDate, Me.editAccuracy.EditValue)
        End Set
    End Property

    ''' <summary>
    ''' The checks are taken from the ExecutionMode property, so they reflect whatever mode is
    ''' current when this is called.
    ''' </summary>
    Private Sub setSelectionForExecutionModeMenuItems(ByVal mode As CarDataSource.ExecutionModeEnum)
        Me.chkDemoMode.IsChecked = (Me.ExecutionMode = CarDataSource.ExecutionModeEnum.Demo)
        Me.chkPlayMode.IsChecked = (Me.ExecutionMode = CarDataSource.ExecutionModeEnum.Play)
        Me.chkRealTimeMode.IsChecked = (Me.ExecutionMode = CarDataSource.ExecutionModeEnum.RealTime)

    End Sub
#End Region

#Region "Map type: Road/Hybrid/Area"

    ''' <summary>
    ''' No explicit initial value, so the field starts at 0, which is Road, until the Loaded handler
    ''' applies the saved kind.
    ''' </summary>
    Private _MapType As MapKindEnum
    Public Property MapType() As MapKindEnum
        Get
            Return _MapType
        End Get
        Set(ByVal value As MapKindEnum)
            ' The four check items act as a radio group: only the one that matches the new value
            ' stays checked.
            _MapType = value
            chkArea.IsChecked = (_MapType = MapKindEnum.Area)
            chkHybrid.IsChecked = (_MapType = MapKindEnum.Hybrid)
            chkRoad.IsChecked = (_MapType = MapKindEnum.Road)
            chkOpenStreet.IsChecked = (_MapType = MapKindEnum.OpenStreet)
            Dim provider As MapDataProviderBase
            If _MapType = MapKindEnum.OpenStreet Then
                provider = New OpenStreetMapDataProvider()
            Else
                ' The value is passed as a BingMapKind through an implicit numeric conversion.
                provider = CreateBingDataProvider(_MapType)
            End If
            UpdateDataProvider(provider)
        End Set
    End Property

    ''' <summary>
    ''' Road, Area and Hybrid reach the Bing provider by their numeric values, so these numbers must
    ''' match BingMapKind. OpenStreet uses its own provider instead. The value is also stored in
    ''' My.Settings.MapKind.
    ''' </summary>
    Public Enum MapKindEnum
        Area = 1
        Hybrid = 2
        Road = 0
        OpenStreet = 3
    End Enum

#Region "Bing Maps"
    ''' <summary>
    ''' Changing the tile layer's DataProvider is all it takes to switch the map imagery.
    ''' </summary>
    Private Sub UpdateDataProvider(ByVal provider As MapDataProviderBase)
        Me.ImageTilesLayer.DataProvider = provider

    End Sub

    ''' <summary>
    ''' Builds a fresh provider on each map-type change, with the key taken from DevexpressBingKey.
    ''' </summary>
    Protected Function CreateBingDataProvider(ByVal kind As BingMapKind) As BingMapDataProvider
        Dim result As New BingMapDataProvider()
        result.BingKey = Me.DevexpressBingKey()
        result.Kind = kind
        Return result
    End Function

    Public ReadOnly Property DevexpressBingKey() As String
        Get
            Return "YOUR_BING_MAPS_KEY"
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Each handler serves both a check item and a button, so the two controls always set the same
    ''' map type.
    ''' </summary>
    Private Sub chkArea_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs) Handles chkArea.ItemClick, btnArea.ItemClick
        MapType = MapKindEnum.Area

    End Sub

    Private Sub chkHybrid_ItemClick(ByVal sender As Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs) Handles chkHybrid.ItemClick, btnHybrid.ItemClick
        MapType = MapKindEnum.Hybrid

    End Sub

    Private Sub chkRoad_ItemClick(ByVal sender As Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs) Handles chkRoad.ItemClick, btnRoad.ItemClick
        MapType = MapKindEnum.Road
    End Sub


    Private Sub chkOpenStreet_ItemClick(ByVal sender As Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs) Handles chkOpenStreet.ItemClick, btnOpenStreet.ItemClick
        MapType = MapKindEnum.OpenStreet
    End Sub

#End Region

#Region "Properties of the Main Form"
    ''' <summary>
    ''' Saves map position, zoom, theme, window geometry, map kind and execution mode, so the
    ''' constructor and the Loaded handler can restore them next time.
    ''' </summary>
    Private Sub MainWindow_Closing(sender As System.Object, e As CancelEventArgs) Handles Me.Closing
        My.Settings.CenterPointLatitude = MapControl1.CenterPoint.Latitude
        My.Settings.CenterPointLongtitude = MapControl1.CenterPoint.Longitude
        My.Settings.ZoomLevel = MapControl1.ZoomLevel

        My.Settings.ThemeName = ThemeManager.ApplicationThemeName

        ' Width and Height are doubles and are rounded into a System.Drawing.Size.
        Dim size As System.Drawing.Size = New System.Drawing.Size(CInt(Me.Width), CInt(Me.Height))
        ' The size is stored only from the Normal state, so a maximized window does not overwrite
        ' the restored size.
        If Me.WindowState = Windows.WindowState.Normal Then
            My.Settings.MainWindowSize = size
        End If
        My.Settings.MainWindowState = Me.WindowState
        My.Settings.MapKind = Me.MapType
        My.Settings.ExecutionMode = Me.ExecutionMode

        My.Settings.Save()
    End Sub

    Private Sub Theme_Changed(ByVal sender As Object, ByVal e As DevExpress.Xpf.Core.ThemeChangedRoutedEventArgs)
        ThemeColorScheme.ThemeChanged()

    End Sub

    Public Property ThemeColorScheme As ColorScheme

#End Region

    ''' <summary>
    ''' Startup tasks that need loaded controls: the registration prompt, the saved map type, layer
    ''' visibility, today's play date and finally the saved mode, which triggers the first data
    ''' load. Any exception is shown with its stack trace instead of being raised.
    ''' </summary>
    Private Sub MainWindow_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            If Not Defence.data_demo Then
                DXMessageBox.Show(My.Resources.CommonTranslator.msgPeriodExpired)
                Dim frm = New frmRegistration
                frm.ShowDialog()


            End If

            MapType = My.Settings.MapKind
            ' Calling the click handlers directly applies the checkbox states restored in the
            ' constructor to the layers. As a side effect, they also save the settings again.
            chkShowCheckPoints_ItemClick(Nothing, Nothing)
            chkShowTrace_ItemClick(Nothing, Nothing)
            ' The play date is set before ExecutionMode, so a saved Play mode loads today's data.
            editPlayDate.EditValue = DateTime.Now.Date

            ExecutionMode = My.Settings.ExecutionMode

        Catch ex As Exception
            DXMessageBox.Show(ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Draws one segment for each trajectory part, then a start-point marker built from the
    ''' StartPointTemplate resource. With clearOtherTracks, both layers are emptied first, so only
    ''' this track remains. A Nothing track only clears.
    ''' </summary>
    Private Sub DrawPath(ByVal track As Track, ByVal clearOtherTracks As Boolean)
        If clearOtherTracks Then
            PathsLayer.Items.Clear()
            StartPointLayer.Items.Clear()
            GC.Collect()

        End If
        If Not track Is Nothing Then
            For Each tpart As TrajectoryPart In track.Trajectory.TrajectoryPartList

                AddLineToPath(tpart)
            Next
            If Not track.StartPoint Is Nothing Then
                Dim startPoint As New MapCustomElement()
                startPoint.Location = track.StartPoint.GeoPoint
                startPoint.ContentTemplate = TryCast(Resources("StartPointTemplate"), DataTemplate)


                StartPointLayer.Items.Add(startPoint)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Skips Nothing parts. Each segment is 4 units thick and transparent-filled, and its stroke
    ''' colour comes from ColorSpaceConversions.HSLtoRGB with the part's speed in km/h as the first
    ''' argument, so segments driven at different speeds get different colours.
    ''' </summary>
    Private Sub AddLineToPath(ByVal trajectoryPart As TrajectoryPart)
        If Not trajectoryPart Is Nothing Then
            Dim line As New MapLine()
            line.Point1 = trajectoryPart.StartPoint.GeoPoint
            line.Point2 = trajectoryPart.EndPoint.GeoPoint
            line.Fill = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Transparent)
            line.StrokeStyle = New StrokeStyle() With {.Thickness = 4.0}
            line.Stroke = New System.Windows.Media.SolidColorBrush(ColorSpaceConversions.HSLtoRGB(trajectoryPart.SpeedKmH, 1, 0.4).RGBColor)
            PathsLayer.Items.Add(line)
        End If
    End Sub

#Region "CarData Events"

    ''' <summary>
    ''' Points added to tracks that are not selected are ignored. For the selected track only the
    ''' newest segment is appended, so the path grows without a full redraw.
    ''' </summary>
    Private Sub CarData_NewPointAdded(sender As CarDataSource, Track As Track, Point As CarPoint) Handles CarData.NewPointAdded
        If CarData.SelectedTrack Is Track Then
            AddLineToPath(Track.Trajectory.LastTrajectoryPart)
        End If
    End Sub

    Private Sub CarData_NewTrackAdded(sender As CarDataSource, NewTrack As Track) Handles CarData.NewTrackAdded
        ' Only in Demo mode, and only when the first track arrives, is the map centred on that
        ' track's start.
        If Me.ExecutionMode = CarDataSource.ExecutionModeEnum.Demo AndAlso Me.CarData.TrackList.Count = 1 Then
            Me.MapControl1.CenterPoint = NewTrack.StartPoint.GeoPoint

        End If
    End Sub

    ''' <summary>
    ''' Declared WithEvents, so reassigning it moves the SelectedTrajectoryPartChanged handler to
    ''' the newly selected trajectory.
    ''' </summary>
    Private WithEvents selectedTrajectory As CarTrajectory

    Private testListPoint As New List(Of LocationInformation)

    Private Sub CarData_SelectedTrackChanged(sender As CarDataSource, Track As Track) Handles CarData.SelectedTrackChanged

        If CarData.SelectedTrack Is Nothing Then
            Me.selectedTrajectory = Nothing
        Else
            Me.selectedTrajectory = CarData.SelectedTrack.Trajectory
        End If

        ' A new selection always starts by showing the speed grid.
        SpeedGrid.Visibility = Windows.Visibility.Visible
        CheckPointGrid.Visibility = Windows.Visibility.Hidden

        ' Reapplies the check-point layer visibility and the start-layer visibility, then redraws
        ' only the newly selected track.
        chkShowCheckPoints_ItemClick(Nothing, Nothing)
        DrawPath(Track, True)


    End Sub


#End Region

#Region "Menu With Accuracy, Execution Mode items"
    ''' <summary>
    ''' Mode changes go through the ExecutionMode setter, and any exception it raises from loading
    ''' is shown as a message.
    ''' </summary>
    Private Sub chkPlayMode_ItemClick(ByVal sender As Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs) Handles chkPlayMode.ItemClick
        Try
            Me.ExecutionMode = CarDataSource.ExecutionModeEnum.Play
        Catch ex As Exception
            DXMessageBox.Show(ex.Message)
        End Try

    End Sub

    Private Sub chkRealTimeMode_ItemClick(ByVal sender As Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs) Handles chkRealTimeMode.ItemClick
        Try
            Me.ExecutionMode = CarDataSource.ExecutionModeEnum.RealTime
        Catch ex As Exception
            DXMessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub chkDemoMode_ItemClick(ByVal sender As Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs) Handles chkDemoMode.ItemClick
        Try
            Me.ExecutionMode = CarDataSource.ExecutionModeEnum.Demo
        Catch ex As Exception
            DXMessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Assigning Play again reloads the data for the new date. In other modes the change is
    ''' ignored.
    ''' </summary>
    Private Sub editPlayDate_EditValueChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles editPlayDate.EditValueChanged
        Try
            If Me.ExecutionMode = CarDataSource.ExecutionModeEnum.Play Then
                Me.ExecutionMode = [CarDataSource].ExecutionModeEnum.Play
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message)
        End Try

    End Sub
#End Region

#Region "Connection, Center on Map, Registration buttons"
    Private Sub btnConnection_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs) Handles btnConnection.ItemClick
        Try
            EstablishConnection()
        Catch ex As Exception
            DXMessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the string only when the dialog produced an open connection. The Using block closes
    ''' that connection afterwards, because the caller only needs the string.
    ''' </summary>
    Private Sub EstablishConnection()
        Dim ConnectionString As String = My.Settings.ConnectionString
        Using resultConnection As OleDbConnection = OpenConnectionDialog(ConnectionString)
        If Not resultConnection Is Nothing AndAlso resultConnection.State = ConnectionState.Open Then
            My.Settings.ConnectionString = ConnectionString
            My.Settings.Save()

        End If
        End Using
    End Sub

    ''' <summary>
    ''' Returns Nothing when the dialog is cancelled. Otherwise it returns an opened OleDbConnection
    ''' and writes the edited string back through the ByRef argument. A failed Open throws to the
    ''' caller.
    ''' </summary>
    Function OpenConnectionDialog(ByRef ConnectionString As String) As OleDbConnection
        ' The Data Link dialog edits an ADODB connection preloaded with the current string.
        Dim DataLinks = New MSDASC.DataLinks
        Dim connection = New ADODB.Connection
        connection.ConnectionString = ConnectionString
        If Not DataLinks.PromptEdit(connection) Then
            Return Nothing
        End If
        ' The dialog's string is handed back as it was given: once open, the connection's own
        ' string holds no password unless Persist Security Info is set.
        ConnectionString = connection.ConnectionString
        Dim result = New OleDbConnection
        result.ConnectionString = ConnectionString
        result.Open()
        Return result
    End Function

#Region "Displaying information about the current point"


    Private Sub StartPointLayer_ToolTipOpening(sender As Object, e As System.Windows.Controls.ToolTipEventArgs) Handles StartPointLayer.ToolTipOpening
        Console.WriteLine("StartPointLayer_ToolTipOpening")
    End Sub
#End Region

    ''' <summary>
    ''' Centres on the last point of the selected track at zoom level 18. Without a selected track
    ''' or a last point, nothing changes.
    ''' </summary>
    Private Sub btnCenterOnMap_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs) Handles btnCenterOnMap.ItemClick
        TrackCenterOnMap(18)
    End Sub

    Private Sub TrackCenterOnMap(zoomLevel As Double)
        Try
            If Not CarData.SelectedTrack Is Nothing Then
                If Not CarData.SelectedTrack.LastPoint Is Nothing Then
                    MapControl1.CenterPoint = CarData.SelectedTrack.LastPoint.GeoPoint
                    MapControl1.ZoomLevel = zoomLevel
                End If
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message)
        End Try
    End Sub
    Private Sub btnRegistration_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs) Handles btnRegistration.ItemClick
        ' Shows a wait cursor while the registration dialog is open, and restores the arrow once
        ' the dialog closes.
        Me.Cursor = System.Windows.Input.Cursors.Wait
        Dim frm = New frmRegistration
        frm.Owner = Me
        frm.ShowDialog()
        Me.Cursor = System.Windows.Input.Cursors.Arrow
    End Sub
#End Region

#Region "Help button"
    Private Sub bHelp_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs) Handles bHelp.ItemClick
        System.Diagnostics.Process.Start("http://help.vendor.example/help/map_help.aspx")
    End Sub
#End Region


    ''' <summary>
    ''' EditValue is converted with CInt before CarData.Accuracy is updated.
    ''' </summary>
    Private Sub editAccuracy_EditValueChanged(sender As Object, e As RoutedEventArgs)
        CarData.Accuracy = CInt(editAccuracy.EditValue)

    End Sub

    Private Sub chkShowTrace_ItemClick(sender As Object, e As ItemClickEventArgs) Handles chkShowTrace.ItemClick
        ' Turning the trace on redraws the whole selected track, because the layer is emptied
        ' whenever it is switched off.
        If chkShowTrace.IsChecked Then
            PathsLayer.Visibility = Windows.Visibility.Visible
            If Not CarData.SelectedTrack Is Nothing Then
                DrawPath(CarData.SelectedTrack, True)
            Else
                PathsLayer.Items.Clear()
            End If
        Else
            PathsLayer.Items.Clear()
            PathsLayer.Visibility = Windows.Visibility.Hidden
        End If
        startPointLayerVisibility()

        ' IsChecked is nullable, and CBool turns it into the stored Boolean.
        My.Settings.ShowTrace = CBool(chkShowTrace.IsChecked)
        My.Settings.Save()
    End Sub

    Private Sub chkShowCheckPoints_ItemClick(sender As Object, e As ItemClickEventArgs) Handles chkShowCheckPoints.ItemClick
        If chkShowCheckPoints.IsChecked Then
            CheckPointsLayer.Visibility = Windows.Visibility.Visible
        Else
            CheckPointsLayer.Visibility = Windows.Visibility.Hidden
        End If

        startPointLayerVisibility()
        My.Settings.ShowCheckPoints = CBool(chkShowCheckPoints.IsChecked)
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' The start marker stays visible while either the check-point layer or the path layer is
    ''' visible, and is hidden only when both are hidden.
    ''' </summary>
    Private Sub startPointLayerVisibility()
        If CheckPointsLayer.Visibility = Windows.Visibility.Visible Or PathsLayer.Visibility = Windows.Visibility.Visible Then
            StartPointLayer.Visibility = Windows.Visibility.Visible
        Else
            StartPointLayer.Visibility = Windows.Visibility.Hidden
        End If
    End Sub

#Region "Themes list"
    Private _ThemesCollection As ICollectionView
    ''' <summary>
    ''' Wraps every available theme in a ThemeViewModel, groups and sorts them by category in
    ''' descending order, and marks the current application theme as selected, ignoring case.
    ''' </summary>
    Private Function CreateThemesCollectionView() As ICollectionView
        Dim result As ICollectionView = CollectionViewSource.GetDefaultView(Theme.Themes.Select(Function(t) (New ThemeViewModel(t))).ToArray())
        result.GroupDescriptions.Add(New PropertyGroupDescription("Theme.Category"))
        result.SortDescriptions.Add(New SortDescription("Theme.Category", ListSortDirection.Descending))
        For Each themeViewModel As ThemeViewModel In result
            themeViewModel.IsSelected = themeViewModel.Theme.Name.Equals(ThemeManager.ApplicationThemeName, StringComparison.OrdinalIgnoreCase)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Built lazily on first read and then cached, so selection flags set at creation are not
    ''' refreshed later by this property.
    ''' </summary>
    Public ReadOnly Property ThemesCollection() As ICollectionView
        Get
            If _ThemesCollection Is Nothing Then
                _ThemesCollection = CreateThemesCollectionView()
            End If
            Return _ThemesCollection
        End Get
    End Property

    ''' <summary>
    ''' Gallery settings: captions on items and groups, glyphs above captions, no hover images.
    ''' </summary>
    Private Sub gTheme_DropDownGalleryInit(sender As Object, e As DropDownGalleryEventArgs)
        Dim gallery As DevExpress.Xpf.Bars.Gallery = e.DropDownGallery.Gallery
        gallery.AllowHoverImages = False
        gallery.IsItemCaptionVisible = True
        gallery.ItemGlyphLocation = System.Windows.Controls.Dock.Top
        gallery.IsGroupCaptionVisible = DevExpress.Utils.DefaultBoolean.True
    End Sub
#End Region

    Private Sub btnClose_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs) Handles btnClose.ItemClick
        Me.Close()
    End Sub

    Private Sub lstTrackList_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles lstTrackList.MouseDoubleClick
        TrackCenterOnMap(18)
    End Sub


    ''' <summary>
    ''' The speed grid is shown when the selected part is the last one in the trajectory; any other
    ''' part shows the check-point grid.
    ''' </summary>
    Private Sub selectedTrajectory_SelectedTrajectoryPartChanged(sender As CarTrajectory, trajectoryPart As TrajectoryPart) Handles selectedTrajectory.SelectedTrajectoryPartChanged
        If Not selectedTrajectory Is Nothing AndAlso Not selectedTrajectory.TrajectoryPartList Is Nothing Then
            If selectedTrajectory.SelectedTrajectoryPart IsNot selectedTrajectory.TrajectoryPartList.Last Then
                SpeedGrid.Visibility = Windows.Visibility.Hidden
                CheckPointGrid.Visibility = Windows.Visibility.Visible

            Else
                SpeedGrid.Visibility = Windows.Visibility.Visible
                CheckPointGrid.Visibility = Windows.Visibility.Hidden
            End If

        End If

    End Sub
End Class

End Namespace

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading
Imports PublicKioskGui.WayfindingApi

''' <summary>
''' The kiosk screen: the map panel with the directions list, the destination grid with the on-screen keyboard that
''' searches it, a banner strip, and the kiosk-location, busy and message overlays. On Loaded it reads the stored
''' settings and loads the project; the service's answers come back through ApiHelper.
''' </summary>
Public Class KioskGUI

    Public Shared Instance As KioskGUI

    Public Event CloseRequested()

    Private Const IdleSeconds As Integer = 90
    Private Const BannerSeconds As Integer = 8
    Private Const ConnectionTestSeconds As Integer = 30

    Private WithEvents tmrConnMon As New Timers.Timer(ConnectionTestSeconds * 1000)
    Private WithEvents tmrIdle As New DispatcherTimer With {.Interval = TimeSpan.FromSeconds(IdleSeconds)}
    Private WithEvents tmrBanner As New DispatcherTimer With {.Interval = TimeSpan.FromSeconds(BannerSeconds)}
    Private WithEvents tmrMessage As New DispatcherTimer

    Private BannerImages As New List(Of BitmapImage)
    Private BannerIndex As Integer = 0
    Private IsChangingProject As Boolean = False
    Private MessageDefaultResult As MessageBoxResult
    Private MessageClosed As Action(Of MessageBoxResult)
    Private _IsIdle As Boolean = True

    Public Sub New()
        InitializeComponent()
        Instance = Me
        AddHandler ApiHelper.Api.ConnectionTestCompleted, AddressOf Api_ConnectionTestCompleted
        AddHandler ApiHelper.Api.GetPoiImagesCompleted, AddressOf Api_GetPoiImagesCompleted
        AddHandler ApiHelper.Api.GetMapImageUrlsCompleted, AddressOf Api_GetMapImageUrlsCompleted
        AddHandler ApiHelper.Api.GetGroupedDestinationsAndPoiCompleted, AddressOf Api_GetGroupedDestinationsAndPoiCompleted
    End Sub

    ''' <summary>
    ''' True until the screen is touched, and again once nobody touched it for IdleSeconds.
    ''' </summary>
    Public ReadOnly Property IsIdle As Boolean
        Get
            Return _IsIdle
        End Get
    End Property

    Public Function GetTmrConnMon() As Timers.Timer
        Return tmrConnMon
    End Function

    Private Sub KioskGUI_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then Exit Sub
        GraphPanel1.txtStartName.Text = "You Are Here"
        ApiVars.ProjectUniqueId = My.Settings.ProjectUniqueId
        ApiVars.StartingDestName = My.Settings.KioskLocation
        ApiVars.StartingDestNameOverride = My.Settings.StartingDestNameOverride
        tmrIdle.Start()
        tmrConnMon.Start()
        GraphPanel1.Focus()
        If String.IsNullOrEmpty(ApiVars.ProjectUniqueId) Then
            ForceChangeProject()
        Else
            LoadProject()
        End If
    End Sub

    ''' <summary>
    ''' Asks the service for the project's destinations, floor maps and banner images.
    ''' </summary>
    Private Sub LoadProject()
        ShowBusy()
        ApiVars.StartingDest = Nothing
        ApiVars.StartingDestCoords = ""
        ApiHelper.Api.GetGroupedDestinationsAndPoiAsync(ApiVars.ProjectUniqueId, My.Settings.BuildingId, True)
        ApiHelper.Api.GetMapImageUrlsAsync(ApiVars.ProjectUniqueId)
        ApiHelper.Api.GetPoiImagesAsync(ApiVars.ProjectUniqueId)
    End Sub

    Public Sub StopAllTimers()
        tmrConnMon.Stop()
        tmrIdle.Stop()
        tmrBanner.Stop()
        tmrMessage.Stop()
    End Sub

#Region "Search and routes"
    ''' <summary>
    ''' Fills the grid with the destinations whose name or description holds the query, ignoring case and accents.
    ''' An empty query shows them all.
    ''' </summary>
    Public Sub UpdateDestList(ByVal Query As String)
        Dim q As String = GlobalVars.RemoveDiacritics(Query).Trim.ToLower
        GlobalVars.Destinations = GlobalVars.Destinations_Full.Where(Function(di) q.Length = 0 OrElse di.SearchName.ToLower.Contains(q) OrElse di.SearchDescription.ToLower.Contains(q)).ToList()
        DestList.DataGrid1.Items.Clear()
        For Each di As DestinationInfo In GlobalVars.Destinations
            DestList.DataGrid1.Items.Add(di)
        Next
    End Sub

    ''' <summary>
    ''' The keyboard's Return searches, or, while a project is asked for, stores the project id and reloads; the
    ''' prompt stays until that project's destinations have loaded.
    ''' </summary>
    Private Sub Osk_OnSubmit(Query As String) Handles Osk.OnSubmit
        If Not IsChangingProject Then
            UpdateDestList(Query)
            Exit Sub
        End If
        If Query.Trim.Length = 0 Then Exit Sub
        Osk.Reset()
        ' A new project's kiosk location is picked anew.
        My.Settings.ProjectUniqueId = Query.Trim
        My.Settings.KioskLocation = ""
        My.Settings.Save()
        ApiVars.ProjectUniqueId = Query.Trim
        ApiVars.StartingDestName = ""
        LoadProject()
    End Sub

    ''' <summary>
    ''' Asks for the route from the kiosk's location to the destination. Until that location is set, the operator
    ''' is asked for it first.
    ''' </summary>
    Public Sub GetPath(ByVal di As DestinationInfo)
        If Not GlobalVars.IsKioskSettingSet() OrElse IsNothing(ApiVars.StartingDest) Then
            GlobalVars.setKiosk()
            Exit Sub
        End If
        ApiVars.EndingDest = di
        GraphPanel1.txtEndName.Text = di.CleanName
        ShowBusy()
        ApiHelper.Api.GetPathAsync(ApiHelper.AuthHeader, ApiVars.ProjectUniqueId, My.Settings.BuildingId, CInt(ApiVars.StartingDest.FloorNumber),
                                   ApiVars.StartingDestCoords, CInt(di.FloorNumber), di.x & "," & di.y, False)
    End Sub

    Public Sub DirectionsLoaded()
        DirectionsPanel.Visibility = Visibility.Visible
    End Sub

    Private Sub btnPageUp_Click(sender As Object, e As RoutedEventArgs) Handles btnPageUp.Click
        DestList.ScrollUp()
    End Sub

    Private Sub btnPageDown_Click(sender As Object, e As RoutedEventArgs) Handles btnPageDown.Click
        DestList.ScrollDown()
    End Sub
#End Region

#Region "Project and kiosk location"
    ''' <summary>
    ''' Asks the operator, through the on-screen keyboard, for another project id.
    ''' </summary>
    Public Sub ForceChangeProject()
        HideBusy()
        IsChangingProject = True
        Osk.Reset()
        txtPrompt.Text = "Enter a project id:"
        Osk.EnterBtnText = "Set Project"
    End Sub

    ''' <summary>
    ''' ApiHelper's handler runs first: once it has filled the groups, the project has loaded and the keyboard searches.
    ''' </summary>
    Private Sub Api_GetGroupedDestinationsAndPoiCompleted(sender As Object, e As GetGroupedDestinationsAndPoiCompletedEventArgs)
        If Not IsChangingProject OrElse Not IsNothing(e.Error) OrElse ApiVars.Groups.Count = 0 Then Exit Sub
        IsChangingProject = False
        txtPrompt.Text = "Search:"
        Osk.EnterBtnText = "Search"
    End Sub

    ''' <summary>
    ''' Rows made before the map list arrived show their floor names once it has.
    ''' </summary>
    Private Sub Api_GetMapImageUrlsCompleted(sender As Object, e As GetMapImageUrlsCompletedEventArgs)
        If Not IsNothing(e.Error) Then Exit Sub
        DestList.DataGrid1.Items.Refresh()
        lstKioskSelector.Items.Refresh()
    End Sub

    ''' <summary>
    ''' Shows the kiosk destinations; the one picked is stored as the kiosk's location and the project reloads.
    ''' </summary>
    Public Sub ShowKioskSelector(ByVal Kiosks As List(Of DestinationInfo))
        HideBusy()
        lstKioskSelector.ItemsSource = Kiosks
        KioskSelectorPanel.Visibility = Visibility.Visible
    End Sub

    Private Sub lstKioskSelector_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lstKioskSelector.SelectionChanged
        Dim di As DestinationInfo = TryCast(lstKioskSelector.SelectedItem, DestinationInfo)
        If IsNothing(di) Then Exit Sub
        KioskSelectorPanel.Visibility = Visibility.Collapsed
        lstKioskSelector.ItemsSource = Nothing
        My.Settings.KioskLocation = di.name
        My.Settings.Save()
        ApiVars.StartingDestName = di.name
        LoadProject()
    End Sub
#End Region

#Region "Connection monitor"
    Private Sub tmrConnMon_Elapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles tmrConnMon.Elapsed
        ' The call is started on the UI thread, so its Completed event is raised there.
        Dispatcher.BeginInvoke(New Action(Sub() ApiHelper.Api.ConnectionTestAsync()))
    End Sub

    ''' <summary>
    ''' A failed test marks the service broken; the first good one after that reloads the project.
    ''' </summary>
    Private Sub Api_ConnectionTestCompleted(sender As Object, e As ConnectionTestCompletedEventArgs)
        If Not IsNothing(e.Error) OrElse Not e.Result Then
            ApiHelper.IsApiBroken = True
        ElseIf ApiHelper.IsApiBroken Then
            ApiHelper.IsApiBroken = False
            If Not IsChangingProject AndAlso ApiVars.ProjectUniqueId.Length > 0 Then LoadProject()
        End If
    End Sub
#End Region

#Region "Banners"
    Private Sub Api_GetPoiImagesCompleted(sender As Object, e As GetPoiImagesCompletedEventArgs)
        BannerImages.Clear()
        If IsNothing(e.Error) AndAlso Not IsNothing(e.Result) Then
            For Each img As ImageEx In e.Result
                Try
                    Dim bi As New BitmapImage()
                    bi.BeginInit()
                    bi.CacheOption = BitmapCacheOption.OnLoad
                    bi.StreamSource = New IO.MemoryStream(img.ImageData)
                    bi.EndInit()
                    BannerImages.Add(bi)
                Catch ex As Exception
                    ' An image that doesn't decode is left out.
                End Try
            Next
        End If
        SetRotatingBanners()
    End Sub

    ''' <summary>
    ''' Shows the project's images one after another in the banner strip; with none, the strip is hidden.
    ''' </summary>
    Public Sub SetRotatingBanners()
        tmrBanner.Stop()
        If BannerImages.Count = 0 Then
            BannerStrip.Visibility = Visibility.Collapsed
            Exit Sub
        End If
        BannerIndex = 0
        imgBanner.Source = BannerImages(0)
        BannerStrip.Visibility = Visibility.Visible
        If BannerImages.Count > 1 Then tmrBanner.Start()
    End Sub

    Private Sub tmrBanner_Tick(sender As Object, e As EventArgs) Handles tmrBanner.Tick
        BannerIndex = (BannerIndex + 1) Mod BannerImages.Count
        imgBanner.Source = BannerImages(BannerIndex)
    End Sub
#End Region

#Region "Idle, keys, busy and messages"
    Private Sub KioskGUI_Touched(sender As Object, e As EventArgs) Handles Me.PreviewMouseDown, Me.PreviewTouchDown, Me.PreviewKeyDown
        _IsIdle = False
        tmrIdle.Stop()
        tmrIdle.Start()
    End Sub

    ''' <summary>
    ''' After a spell with no touch the screen goes back to its start: keyboard, grid and path reset.
    ''' </summary>
    Private Sub tmrIdle_Tick(sender As Object, e As EventArgs) Handles tmrIdle.Tick
        tmrIdle.Stop()
        Osk.Reset()
        DestList.Reset()
        UpdateDestList("")
        ListBox_Directions.ItemsSource = Nothing
        DirectionsPanel.Visibility = Visibility.Collapsed
        GraphPanel1.HidePath()
        _IsIdle = True
    End Sub

    Private Sub KioskGUI_PreviewKeyUp(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyUp
        If e.Key = Key.Escape Then
            RaiseEvent CloseRequested()
        ElseIf e.Key = Key.F8 Then
            Imaging.SaveScreenShot(Me, 96, 96)
        End If
    End Sub

    Private Sub ShowBusy()
        BusyOverlay.Visibility = Visibility.Visible
    End Sub

    Public Sub HideBusy()
        BusyOverlay.Visibility = Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' Shows a message that closes itself after Seconds with DefaultResult; OnClosed, if given, gets the result.
    ''' </summary>
    Public Sub ShowTimedMessageBox(ByVal Text As String, ByVal Icon As MessageBoxImage, ByVal Buttons As MessageBoxButton, ByVal DefaultResult As MessageBoxResult,
                                   ByVal Seconds As Integer, ByVal OnClosed As Action(Of MessageBoxResult), ByVal Caption As String)
        HideBusy()   ' after an error answer nothing else may hide it
        txtMessageCaption.Text = Caption
        txtMessageCaption.Foreground = If(Icon = MessageBoxImage.Error, Brushes.DarkRed, Brushes.Black)
        txtMessage.Text = Text
        MessageButtons.Children.Clear()
        If Buttons = MessageBoxButton.YesNo Then
            AddMessageButton("Yes", MessageBoxResult.Yes)
            AddMessageButton("No", MessageBoxResult.No)
        Else
            AddMessageButton("OK", MessageBoxResult.OK)
        End If
        MessageDefaultResult = DefaultResult
        MessageClosed = OnClosed
        MessageOverlay.Visibility = Visibility.Visible
        tmrMessage.Stop()
        tmrMessage.Interval = TimeSpan.FromSeconds(Seconds)
        tmrMessage.Start()
    End Sub

    Private Sub AddMessageButton(ByVal Content As String, ByVal Result As MessageBoxResult)
        Dim b As New Button With {.Content = Content, .MinWidth = 100, .Margin = New Thickness(5), .FontSize = 20}
        AddHandler b.Click, Sub() CloseMessage(Result)
        MessageButtons.Children.Add(b)
    End Sub

    Private Sub tmrMessage_Tick(sender As Object, e As EventArgs) Handles tmrMessage.Tick
        CloseMessage(MessageDefaultResult)
    End Sub

    Private Sub CloseMessage(ByVal Result As MessageBoxResult)
        tmrMessage.Stop()
        MessageOverlay.Visibility = Visibility.Collapsed
        Dim closed As Action(Of MessageBoxResult) = MessageClosed
        MessageClosed = Nothing
        If Not IsNothing(closed) Then closed(Result)
    End Sub
#End Region
End Class

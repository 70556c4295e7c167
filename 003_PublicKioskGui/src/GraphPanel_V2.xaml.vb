' Displays the floor-map images stacked in an Ab2d ZoomPanel and draws a route over them as a
' polyline, with start and end flags and callout balloons. Map bitmaps arrive through MapImages
' and become Image children of AllMaps, tagged with their floor numbers. ShowPath turns coordinate
' strings into polyline points. The balloon code then pins the flags and callouts to the first and
' last points, and SetPathRectSizeAndPosition_v3 fits PathRect, BlnSRect and BlnERect around them.
' Those rectangles, the floor images and AllMaps are what ZoomToObject frames, whether from
' keyboard shortcuts or public calls. Floor Y offsets and the start point come from GlobalVars and
' ApiVars, and viewbox changes are clamped to a zoom range of 0.1 to 6.
Imports Ab2d.Controls

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Microsoft.Expression.Controls
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows.Input
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading
Imports System.Windows.Shapes

Public Class GraphPanel_V2
    Inherits UserControl
    Public Shared BubbleScaleProperty As DependencyProperty = DependencyProperty.Register("BubbleScale", GetType(Double), GetType(GraphPanel_V2), New UIPropertyMetadata(1.0))
    Public Shared MapImagesProperty As DependencyProperty = DependencyProperty.Register("MapImages", GetType(BitmapSource()), GetType(GraphPanel_V2))
    ''' <summary>
    ''' Changes run ZoomPanelNavigatorOrientation_Changed, but WPF does not call it for the default
    ''' Horizontal, so the navigator keeps its markup layout until the value is actually set.
    ''' </summary>
    Public Shared ZoomPanelNavigatorOrientationProperty As DependencyProperty = DependencyProperty.Register("ZoomPanelNavigatorOrientation", GetType(Orientation), GetType(GraphPanel_V2), New UIPropertyMetadata(Orientation.Horizontal, New PropertyChangedCallback(AddressOf ZoomPanelNavigatorOrientation_Changed)))
    ''' <summary>
    ''' As with orientation, the callback only runs on a real change, so the default BesideMap does
    ''' not by itself move the navigator.
    ''' </summary>
    Public Shared ZoomPanelNavigatorDisplayOptionProperty As DependencyProperty = DependencyProperty.Register("ZoomPanelNavigatorDisplayOption", GetType(NavigatorDisplayOption), GetType(GraphPanel_V2), New UIPropertyMetadata(NavigatorDisplayOption.BesideMap, New PropertyChangedCallback(AddressOf ZoomPanelNavigatorDisplayOption_Changed)))

    Public Sub New()


        ' Cet appel est requis par le concepteur.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' One-shot fail-safe started by the MapImages setter; 1.5 s later it hides the kiosk busy
    ''' indicator and shows all floors.
    ''' </summary>
    Private WithEvents tmrHideBusyFailSafe As New DispatcherTimer
    ''' <summary>
    ''' Worker used only as a 50 ms delay for retrying SetBalloonPositions; the field is replaced
    ''' with a new worker on each retry.
    ''' </summary>
    Private WithEvents bw_SetBalloonPositions As New BackgroundWorker

    Private Sub UserControl_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Me.txtEndName.Text = "Ending Point"
        SetBalloonPositions()
        ZoomToObject(AllMaps)

        ' Keeps the navigator's circle, buttons and slider from taking keyboard focus; any
        ' exception here is swallowed and Loaded carries on.
        Try
            CType(Me.ZoomPanelNavigator1.UsedNavigationCircle, System.Windows.UIElement).Focusable = False
            Me.ZoomPanelNavigator1.UsedNavigationCircle.CenterButton.Focusable = False
            Me.ZoomPanelNavigator1.UsedNavigationCircle.UpButton.Focusable = False
            Me.ZoomPanelNavigator1.UsedNavigationCircle.DownButton.Focusable = False
            Me.ZoomPanelNavigator1.UsedNavigationCircle.LeftButton.Focusable = False
            Me.ZoomPanelNavigator1.UsedNavigationCircle.RightButton.Focusable = False
            CType(Me.ZoomPanelNavigator1.UsedNavigationSlider, System.Windows.UIElement).Focusable = False
        Catch ex As Exception

        End Try

        Try
            ' Only the down button is hooked, and CenterButton_PreviewMouseDown turns its press
            ' into a zoom to all maps.
            AddHandler Me.ZoomPanelNavigator1.UsedNavigationCircle.DownButton.PreviewMouseDown, AddressOf CenterButton_PreviewMouseDown

        Catch ex As Exception

        End Try

    End Sub

    Private Sub txtStartName_SizeChanged(sender As Object, e As System.Windows.SizeChangedEventArgs) Handles txtStartName.SizeChanged
        ' A start name taller than 55 px is left-aligned, a shorter one centred; txtEndName
        ' follows the same rule.
        If Me.txtStartName.ActualHeight > 55 Then
            Me.txtStartName.TextAlignment = TextAlignment.Left
        Else
            Me.txtStartName.TextAlignment = TextAlignment.Center
        End If
    End Sub

    Private Sub txtEndName_SizeChanged(sender As Object, e As System.Windows.SizeChangedEventArgs) Handles txtEndName.SizeChanged
        If Me.txtEndName.ActualHeight > 55 Then
            Me.txtEndName.TextAlignment = TextAlignment.Left
        Else
            Me.txtEndName.TextAlignment = TextAlignment.Center
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the end callout around the same TextBlock: a new Callout copies the listed visual
    ''' properties, any others fall back to defaults, and it takes the old one's place in
    ''' BalloonCanvas.
    ''' </summary>
    Private Sub txtEndName_TextChanged() Handles txtEndName.TextChanged

        Dim OldCallout As Callout = Me.MapBalloonEnd
        Dim newC As New Callout
        newC.Fill = OldCallout.Fill
        newC.AnchorPoint = OldCallout.AnchorPoint
        newC.CalloutStyle = OldCallout.CalloutStyle
        newC.FontSize = OldCallout.FontSize
        newC.Stroke = OldCallout.Stroke
        newC.HorizontalAlignment = OldCallout.HorizontalAlignment
        newC.VerticalAlignment = OldCallout.VerticalAlignment
        newC.MinHeight = OldCallout.MinHeight
        newC.Opacity = OldCallout.Opacity

        ' The TextBlock must leave the old callout's Content before joining the new one, since a
        ' WPF element can have only one logical parent.
        Me.MapBalloonEnd.Content = Nothing
        newC.Content = Me.txtEndName

        Me.BalloonCanvas.Children.Remove(Me.MapBalloonEnd)
        Me.MapBalloonEnd = newC
        Me.BalloonCanvas.Children.Add(Me.MapBalloonEnd)


        ' The new callout is not loaded yet at this point, so this call takes the 50 ms retry path
        ' until it renders.
        SetBalloonPositions()
    End Sub

   

    Private Sub GraphPanel_V2_PreviewGotKeyboardFocus(sender As Object, e As System.Windows.Input.KeyboardFocusChangedEventArgs) Handles Me.PreviewGotKeyboardFocus
        Dim oldF As String = "NULL"
        If Not IsNothing(e.OldFocus) Then
            oldF = e.OldFocus.GetType.ToString & " {" & CObj(e.OldFocus).Name & "}"
        End If

        Dim newF As String = "NULL"
        If Not IsNothing(e.NewFocus) Then
            newF = e.NewFocus.GetType.ToString & " {" & CObj(e.NewFocus).Name & "}"
        End If

     
    End Sub
    Private Sub GraphPanel_V2_PreviewKeyUp(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyUp
        ' Number-pad and top-row digits act alike: 1 and 2 zoom to that floor, 5, 7 and 9 refit
        ' the rectangles and zoom to the path, start balloon or end balloon, 0 shows all maps, and
        ' the period key resets the ZoomPanel.
        If e.Key = Key.NumPad1 OrElse e.Key = Key.D1 Then
            ZoomToFloor(1)
        ElseIf e.Key = Key.NumPad2 OrElse e.Key = Key.D2 Then
            ZoomToFloor(2)
        ElseIf e.Key = Key.NumPad5 OrElse e.Key = Key.D5 Then
            SetPathRectSizeAndPosition_v3()
            ZoomToObject(PathRect)
        ElseIf e.Key = Key.NumPad7 OrElse e.Key = Key.D7 Then
            SetPathRectSizeAndPosition_v3()
            ZoomToObject(BlnSRect)
        ElseIf e.Key = Key.NumPad9 OrElse e.Key = Key.D9 Then
            SetPathRectSizeAndPosition_v3()
            ZoomToObject(BlnERect)
        ElseIf e.Key = Key.NumPad0 OrElse e.Key = Key.D0 Then
            ZoomToObject(AllMaps)
        ElseIf e.Key = Key.OemPeriod OrElse e.Key = Key.Decimal Then
            ZoomPanel1.Reset()
        ElseIf e.Key = Key.Z Then
        ElseIf e.Key = Key.Add Then
            ' Plus and minus step the zoom by 0.01; the minus guard keeps the factor above zero,
            ' so at 0.01 it no longer changes.
            Me.ZoomPanel1.ZoomFactor += 0.01
        ElseIf e.Key = Key.Subtract Then
            If Me.ZoomPanel1.ZoomFactor - 0.01 > 0 Then Me.ZoomPanel1.ZoomFactor -= 0.01
        End If
    End Sub

#Region "Set Balloon Positions"
    ''' <summary>
    ''' Runs only once both callouts are loaded and have rendered geometry.
    ''' Otherwise it schedules itself again through a fresh worker and returns, and this repeats
    ''' every 50 ms until the callouts are ready.
    ''' </summary>
    Private Sub SetBalloonPositions()
        'do this if we can, if not now, start a pending call in a thread to keep retrying
        If Not Me.MapBalloonStart.IsLoaded OrElse IsNothing(Me.MapBalloonStart.RenderedGeometry) OrElse Not Me.MapBalloonEnd.IsLoaded OrElse IsNothing(Me.MapBalloonEnd.RenderedGeometry) Then
            ' Assigning a WithEvents field moves its Handles-bound handlers to the new worker, so
            ' this worker's DoWork sleeps and its completion calls back here.
            bw_SetBalloonPositions = New BackgroundWorker
            bw_SetBalloonPositions.RunWorkerAsync()
            Exit Sub
        End If

        ' First and Last need at least one point in PathLine; with a single point both flags and
        ' both balloons share it.
        Dim PointS As Point = Me.PathLine.Points.First
        Dim PointE As Point = Me.PathLine.Points.Last

        ' Flags are centred on the end points, while each balloon's left edge sits at the point
        ' and its bottom edge rests on it, e.g. a 60 px tall balloon for point (400, 300) gets
        ' Left 400 and Top 240.
        Canvas.SetLeft(Me.eFlag, PointE.X - Me.eFlag.ActualWidth / 2)
        Canvas.SetTop(Me.eFlag, PointE.Y - Me.eFlag.ActualHeight / 2)

        Canvas.SetLeft(Me.sFlag, PointS.X - Me.sFlag.ActualWidth / 2)
        Canvas.SetTop(Me.sFlag, PointS.Y - Me.sFlag.ActualHeight / 2)

        Canvas.SetLeft(Me.MapBalloonStart, PointS.X)
        Canvas.SetTop(Me.MapBalloonStart, PointS.Y - Me.MapBalloonStart.RenderedGeometry.Bounds.Height)

        Canvas.SetLeft(Me.MapBalloonEnd, PointE.X)
        Canvas.SetTop(Me.MapBalloonEnd, PointE.Y - Me.MapBalloonEnd.RenderedGeometry.Bounds.Height)

        ' The balloons have moved, so the zoom rectangles are refitted around them.
        Me.SetPathRectSizeAndPosition_v3()
    End Sub

    ''' <summary>
    ''' Moves one balloon and its own flag to an arbitrary point; unlike SetBalloonPositions it
    ''' simply returns when the balloon has not rendered, with no retry.
    ''' </summary>
    Private Sub SetBalloonPosition(Balloon As Callout, pnt As Point)
        If Not Balloon.IsLoaded OrElse IsNothing(Balloon.RenderedGeometry) Then Return
        If Balloon Is Me.MapBalloonStart Then
            Canvas.SetLeft(Me.sFlag, pnt.X - Me.sFlag.ActualWidth / 2)
            Canvas.SetTop(Me.sFlag, pnt.Y - Me.sFlag.ActualHeight / 2)
        Else
            Canvas.SetLeft(Me.eFlag, pnt.X - Me.eFlag.ActualWidth / 2)
            Canvas.SetTop(Me.eFlag, pnt.Y - Me.eFlag.ActualHeight / 2)
        End If
        Canvas.SetLeft(Balloon, pnt.X)
        Canvas.SetTop(Balloon, pnt.Y - Balloon.RenderedGeometry.Bounds.Height)
        Me.SetPathRectSizeAndPosition_v3()
        Return
    End Sub

    ''' <summary>
    ''' Runs off the UI thread purely as a 50 ms delay.
    ''' </summary>
    Private Sub bw_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bw_SetBalloonPositions.DoWork
        Thread.Sleep(50)
    End Sub

    ''' <summary>
    ''' A worker created on the UI thread raises this event back on that thread, so
    ''' SetBalloonPositions can touch the controls here.
    ''' </summary>
    Private Sub bw_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bw_SetBalloonPositions.RunWorkerCompleted
        SetBalloonPositions()
    End Sub

    Private Sub SetPathRectSizeAndPosition()


    End Sub
    Private Sub SetPathRectSizeAndPosition_v2()

    End Sub
    ''' <summary>
    ''' Fits three zoom-target rectangles: PathRect around every polyline in PathCanvas plus both
    ''' balloons, and BlnSRect and BlnERect around each balloon, each grown by 10 px overall (5 px
    ''' per side).
    ''' </summary>
    Private Sub SetPathRectSizeAndPosition_v3()

        ' PathCanvas must hold at least one Polyline, since First supplies the seed bounds for the
        ' union.
        Dim PathLineList As List(Of Polyline) = Me.PathCanvas.Children.OfType(Of Polyline).ToList
        Dim PLBounds As Rect = PathLineList.First.RenderedGeometry.Bounds

        PathLineList.RemoveAt(0) 'removed because first thing re-added as union
        For Each pl As Polyline In PathLineList
            PLBounds.Union(pl.RenderedGeometry.Bounds)
        Next

        Dim addMargin As Double = 10.0

        ' RenderedGeometry gives the balloon's size in its own space, and its position is swapped
        ' for the Canvas.Left and Top set when placing balloons; e.g. a 120x60 balloon at (300,
        ' 200) gives BlnERect 130x70 at (295, 195).
        Dim eFlagBounds As Rect = Me.MapBalloonEnd.RenderedGeometry.Bounds

        eFlagBounds.X = Canvas.GetLeft(Me.MapBalloonEnd)

        eFlagBounds.Y = Canvas.GetTop(Me.MapBalloonEnd)


        Me.BlnERect.Width = eFlagBounds.Width + addMargin
        Me.BlnERect.Height = eFlagBounds.Height + addMargin
        Canvas.SetLeft(Me.BlnERect, eFlagBounds.Left - addMargin / 2)
        Canvas.SetTop(Me.BlnERect, eFlagBounds.Top - addMargin / 2)
        PLBounds.Union(eFlagBounds) ' // with e.rect  

        Dim sFlagBounds As Rect = Me.MapBalloonStart.RenderedGeometry.Bounds

        sFlagBounds.X = Canvas.GetLeft(Me.MapBalloonStart)

        sFlagBounds.Y = Canvas.GetTop(Me.MapBalloonStart)

        Me.BlnSRect.Width = sFlagBounds.Width + addMargin
        Me.BlnSRect.Height = sFlagBounds.Height + addMargin
        Canvas.SetLeft(Me.BlnSRect, sFlagBounds.Left - addMargin / 2)
        Canvas.SetTop(Me.BlnSRect, sFlagBounds.Top - addMargin / 2)
        PLBounds.Union(sFlagBounds)

        ' When the two balloons overlap, the start balloon is made transparent so only the end one
        ' shows; ShowPath and showStartInfo set it back to 1.
        If sFlagBounds.IntersectsWith(eFlagBounds) Then
            Me.MapBalloonStart.Opacity = 0
        Else
            Me.MapBalloonStart.Opacity = 1
        End If

        Me.PathRect.Width = PLBounds.Width + addMargin
        Me.PathRect.Height = PLBounds.Height + addMargin
        Canvas.SetLeft(Me.PathRect, PLBounds.Left - addMargin / 2)
        Canvas.SetTop(Me.PathRect, PLBounds.Top - addMargin / 2)

        GlobalVars.DoEvents()

    End Sub


#End Region

    ''' <summary>
    ''' Centres the ZoomPanel on the target and zooms so the target plus 20 px fills AllMaps' parent
    ''' along the tighter axis. The target's origin is mapped into that parent's coordinates, so the
    ''' target must lie inside it. E.g. parent 800x600, target 380x180: ScaleX 800/400 = 2, ScaleY
    ''' 600/200 = 3, zoom 2.
    ''' </summary>
    Public Sub ZoomToObject(targetObject As FrameworkElement)

        Dim parent As Object = AllMaps.Parent
        Dim ctlBounds As System.Windows.Point = CType(targetObject.TransformToAncestor(parent), GeneralTransform).Transform(New System.Windows.Point(0, 0))
        Dim ctlActualSize As New System.Windows.Size(targetObject.ActualWidth, targetObject.ActualHeight)

        Dim CenterX As Double = ctlBounds.X + (ctlActualSize.Width / 2)
        Dim CenterY As Double = ctlBounds.Y + (ctlActualSize.Height / 2)

        Dim margins = 20.0
        Dim ScaleX As Double = parent.ActualWidth / (ctlActualSize.Width + margins)
        Dim ScaleY As Double = parent.ActualHeight / (ctlActualSize.Height + margins)
        Dim zoom = Math.Min(ScaleX, ScaleY)
        ZoomPanel1.SetZoom(New Point(CenterX, CenterY), Ab2d.Controls.ZoomPanel.CenterPositionUnitsType.ContentPixels, zoom)
        Return
    End Sub

    ''' <summary>
    ''' Returns the scale at which the target plus 20 px fits rootGrid; when the panel is relatively
    ''' wider than the target, height limits the fit. E.g. panel 1000x500, target 380x380 becomes
    ''' 400x400, ratio 2 &gt; 1, so 500/400 = 1.25.
    ''' </summary>
    Public Function GetFillZoom(targetObject As Windows.FrameworkElement) As Double

        GetFillZoom = 1
        Dim Width = targetObject.ActualWidth + 20
        Dim Height = targetObject.ActualHeight + 20

        Dim panelWidth As Double = rootGrid.ActualWidth
        Dim panelHeight As Double = rootGrid.ActualHeight

        ' Compute scaling factors for both axes
        Dim scaleWidth As Double = panelWidth / Width
        Dim scaleHeight As Double = panelHeight / Height

        Return If(panelWidth / panelHeight > Width / Height, scaleHeight, scaleWidth)
    End Function

    ''' <summary>
    ''' Keeps zooming within 0.1 to 6: a proposed viewbox outside that range is replaced by a
    ''' fixed-size one (10x10 when too far out, 0.2x0.2 when too far in), centred where the old
    ''' viewbox was centred.
    ''' </summary>
    Private Sub ZoomPanel1_PreviewViewboxChanged(sender As Object, e As Ab2d.Controls.ViewboxChangedRoutedEventArgs) Handles ZoomPanel1.PreviewViewboxChanged
        Dim newZoom As Double = ZoomPanel1.GetZoomFactor(e.NewViewboxValue)
        Dim orgZoom As Double = ZoomPanel1.ZoomFactor

        If newZoom < 0.1 OrElse newZoom > 6 Then
            ' If the old viewbox already has that fixed width, the change is dropped by marking
            ' the event handled.
            If newZoom > 6 AndAlso e.OldViewboxValue.Width = 0.2 Then
                e.Handled = True
                Exit Sub
            ElseIf newZoom < 0.1 AndAlso e.OldViewboxValue.Width = 10 Then
                e.Handled = True
                Exit Sub
            End If
            ' E.g. old viewbox (0, 0, 1, 1) and a proposed zoom of 8 give centre (0.5, 0.5) and a
            ' new viewbox of (0.4, 0.4, 0.2, 0.2).
            Dim xCenter As Double = e.OldViewboxValue.X + e.OldViewboxValue.Width / 2
            Dim yCenter As Double = e.OldViewboxValue.Y + e.OldViewboxValue.Height / 2
            Dim W As Double
            Dim H As Double
            If newZoom < 0.1 Then
                W = 10
                H = 10
            Else
                W = 0.2
                H = 0.2
            End If

            e.NewViewboxValue = New System.Windows.Rect(xCenter - W / 2, yCenter - H / 2, W, H)

        End If

    End Sub

    ''' <summary>
    ''' Hooked only to the navigator's down button in Loaded; a press there is consumed and zooms
    ''' out to all maps instead. The other part names fall through with no effect.
    ''' </summary>
    Private Sub CenterButton_PreviewMouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        If sender.Name = "PART_UpButton" Then
        ElseIf sender.Name = "PART_DownButton" Then
            e.Handled = True
            ZoomToObject(AllMaps)
        ElseIf sender.Name = "PART_LeftButton" Then
        ElseIf sender.Name = "PART_RightButton" Then
        ElseIf sender.Name = "PART_CenterButton" Then
        End If
    End Sub

    Private Sub tmrHideBusyFailSafe_Tick(sender As Object, e As EventArgs) Handles tmrHideBusyFailSafe.Tick
        ' Stops first, so the fail-safe fires once per MapImages assignment.
        tmrHideBusyFailSafe.Stop()
        If Not IsNothing(KioskGUI.Instance) Then KioskGUI.Instance.HideBusy()
        ShowAllFloors()
    End Sub

    Public Property BubbleScale As Double
        Get
            Return CType(GetValue(BubbleScaleProperty), Double)
        End Get
        Set(value As Double)
            SetValue(BubbleScaleProperty, value)
        End Set

    End Property


    ''' <summary>
    ''' Only code that sets the CLR property reaches this setter; WPF bindings and markup call
    ''' SetValue directly and skip the image rebuild below.
    ''' </summary>
    Public Property MapImages() As BitmapSource()
        Get
            Return CType(GetValue(MapImagesProperty), BitmapSource())
        End Get
        Set([value] As BitmapSource())
            SetValue(MapImagesProperty, [value])
            Me.AllMaps.Children.Clear()
            ' Each bitmap becomes a left-aligned Image whose Tag is the floor number of the
            ' GlobalVars.MapImages entry holding that same bitmap object, matched by reference;
            ' ZoomToFloor looks for this Tag.
            If [value].Length > 0 Then
                For i As Integer = 0 To [value].Length - 1
                    Dim im As New Controls.Image
                    im.Source = [value](i)
                    Dim bitImg As BitmapImage = [value](i)
                    Dim MapImage As MapImage = GlobalVars.MapImages.Where(Function(m) m.bitImg Is bitImg).FirstOrDefault
                    If Not IsNothing(MapImage) Then
                        im.Tag = MapImage.FloorNumber
                    End If
                    im.HorizontalAlignment = Windows.HorizontalAlignment.Left
                    Me.AllMaps.Children.Add(im)
                Next
                ShowAllFloors()
            End If

            ' The fail-safe timer starts even when the array is empty.
            tmrHideBusyFailSafe.Interval = System.TimeSpan.FromSeconds(1.5)
            tmrHideBusyFailSafe.Start()
        End Set
    End Property

    <Category("Common")>
    Public Property ZoomPanelNavigatorOrientation() As Orientation
        Get
            Return CType(GetValue(ZoomPanelNavigatorOrientationProperty), Orientation)
        End Get
        Set([value] As Orientation)
            SetValue(ZoomPanelNavigatorOrientationProperty, [value])
        End Set
    End Property

    ''' <summary>
    ''' Horizontal docks the navigator stretched along the bottom; Vertical docks it stretched down
    ''' the right side.
    ''' </summary>
    Private Shared Sub ZoomPanelNavigatorOrientation_Changed(o As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim myControl As GraphPanel_V2 = CType(o, GraphPanel_V2)
        myControl.ZoomPanelNavigator1.Orientation = CType(e.NewValue, Orientation)
        If e.NewValue = Orientation.Horizontal Then
            myControl.ZoomPanelNavigator1.HorizontalAlignment = HorizontalAlignment.Stretch
            myControl.ZoomPanelNavigator1.VerticalAlignment = VerticalAlignment.Bottom
        Else
            myControl.ZoomPanelNavigator1.HorizontalAlignment = HorizontalAlignment.Right
            myControl.ZoomPanelNavigator1.VerticalAlignment = VerticalAlignment.Stretch
        End If


    End Sub

    <Category("Common")>
    Public Property ZoomPanelNavigatorDisplayOption() As NavigatorDisplayOption
        Get
            Return CType(GetValue(ZoomPanelNavigatorDisplayOptionProperty), NavigatorDisplayOption)
        End Get
        Set([value] As NavigatorDisplayOption)
            SetValue(ZoomPanelNavigatorDisplayOptionProperty, [value])
        End Set
    End Property

    Public Enum NavigatorDisplayOption
        Hidden = 0
        OverMap = 1
        BesideMap = 2
    End Enum

    ''' <summary>
    ''' BesideMap and OverMap move the navigator out of its current Grid into cell (1, 1) of
    ''' BaseGrid or rootGrid; Hidden only collapses it where it is. The cast needs the current
    ''' parent to be a Grid.
    ''' </summary>
    Private Shared Sub ZoomPanelNavigatorDisplayOption_Changed(o As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim myControl As GraphPanel_V2 = CType(o, GraphPanel_V2)
        If e.NewValue = NavigatorDisplayOption.BesideMap Then
            CType(myControl.ZoomPanelNavigator1.Parent, Grid).Children.Remove(myControl.ZoomPanelNavigator1)
            myControl.BaseGrid.Children.Add(myControl.ZoomPanelNavigator1)
            Grid.SetColumn(myControl.ZoomPanelNavigator1, 1)
            Grid.SetRow(myControl.ZoomPanelNavigator1, 1)
            myControl.ZoomPanelNavigator1.Visibility = Visibility.Visible
        ElseIf e.NewValue = NavigatorDisplayOption.OverMap Then
            CType(myControl.ZoomPanelNavigator1.Parent, Grid).Children.Remove(myControl.ZoomPanelNavigator1)
            myControl.rootGrid.Children.Add(myControl.ZoomPanelNavigator1)
            Grid.SetColumn(myControl.ZoomPanelNavigator1, 1)
            Grid.SetRow(myControl.ZoomPanelNavigator1, 1)
            myControl.ZoomPanelNavigator1.Visibility = Visibility.Visible
        ElseIf e.NewValue = NavigatorDisplayOption.Hidden Then
            myControl.ZoomPanelNavigator1.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Restores the start flag, the start balloon and the control's opacity, repositions the start
    ''' balloon (hiding the busy indicator), then frames all maps.
    ''' </summary>
    Public Sub ShowAllFloors()
        Me.sFlag.Visibility = Visibility.Visible 'should be at start, so always make it visible
        Me.MapBalloonStart.Visibility = Visibility.Visible
        Me.Opacity = 1
        showStartInfo(True)

        ZoomToObject(AllMaps)
    End Sub

    Public Sub ZoomToFloor(FloorNumber As Integer)
        ' Zooms to the first AllMaps child whose Tag equals the floor number; with no match the
        ' view is left as it is.
        For Each im As Object In AllMaps.Children
            If im.Tag = FloorNumber Then
                Me.ZoomToObject(im)
                Exit For
            End If
        Next
    End Sub

    Public Sub ZoomToPath()
        'ensures pathRect is at exact location
        Me.SetPathRectSizeAndPosition_v3()
        Me.ZoomToObject(PathRect)
    End Sub

    ''' <summary>
    ''' Places the start balloon at ApiVars.StartingDest plus its floor's Y offset. With no floor
    ''' offsets loaded it returns right after resetting opacity and also skips the busy hide. First
    ''' needs an offset entry for the starting floor.
    ''' </summary>
    Public Sub showStartInfo(Optional ByVal DoHideBusy As Boolean = True)
        Me.MapBalloonStart.Opacity = 1 'was hidden from beginning line
        If GlobalVars.FloorYOffsets.Count = 0 Then Exit Sub
        If ApiVars.StartingDestCoords.Length > 0 Then

            Dim pnt As New Point(ApiVars.StartingDest.x, ApiVars.StartingDest.y + GlobalVars.FloorYOffsets.Where(Function(fo) fo.FloorNumber = ApiVars.StartingDest.FloorNumber).First.offset)
            SetBalloonPosition(Me.MapBalloonStart, pnt)
        Else
            sFlag.Visibility = Visibility.Hidden
            Me.MapBalloonStart.Visibility = Visibility.Hidden
        End If
        If DoHideBusy Then KioskGUI.Instance.HideBusy()
    End Sub
    ''' <summary>
    ''' Accepts "x,y" or "x;y" (commas become semicolons) and uses the first two parts as canvas
    ''' coordinates, read by CDbl in the current culture with no floor offset; e.g. "310;455" gives
    ''' (310, 455). An empty string hides the end flag and balloon.
    ''' </summary>
    Public Sub showEndInfo(EndingDestCoords As String)

        If EndingDestCoords.Length > 0 Then
            Dim pntStr As String() = EndingDestCoords.Replace(",", ";").Split(";")

            Dim pnt As New Point(CDbl(pntStr(0)), CDbl(pntStr(1)))

            SetBalloonPosition(Me.MapBalloonEnd, pnt)
        Else
            eFlag.Visibility = Visibility.Hidden
            Me.MapBalloonEnd.Visibility = Visibility.Hidden
        End If

    End Sub
    ''' <summary>
    ''' Hides the path line and the whole flags canvas, so both flags disappear; HidePathLinesOnly
    ''' below keeps the start flag.
    ''' </summary>
    Public Sub HidePath(Optional ByVal DoZoomToFill As Boolean = True)
        Me.PathLine.Visibility = Visibility.Hidden
        Me.FlagsCanvas.Visibility = Visibility.Hidden
        Me.MapBalloonEnd.Opacity = 0
        If DoZoomToFill Then ShowAllFloors()
    End Sub
    ''' <summary>
    ''' Leaves FlagsCanvas visible and hides only the end flag, so the start flag stays on the map.
    ''' </summary>
    Public Sub HidePathLinesOnly(Optional ByVal DoZoomToFill As Boolean = True)
        Me.PathLine.Visibility = Visibility.Hidden
        Me.MapBalloonEnd.Opacity = 0

        Me.eFlag.Visibility = Visibility.Hidden


        If DoZoomToFill Then ShowAllFloors()
    End Sub

    Public ReadOnly Property IsPathShown As Boolean
        Get
            ' True only when the line is visible and has at least one point.
            If Me.PathLine.Visibility = Windows.Visibility.Visible AndAlso Me.PathLine.Points.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Function Get_txtEndName_Text() As String
        Get_txtEndName_Text = Me.txtEndName.Text
    End Function

    Public Sub UpdatePathLineColors()

        ' Fresh brushes from the GlobalVars colours: the outer line uses PathLineStroke and the
        ' stripe uses PathLineFill.
        Me.PathLine.Stroke = New SolidColorBrush(GlobalVars.PathLineStroke)
        Me.PathLineStripe.Stroke = New SolidColorBrush(GlobalVars.PathLineFill)

    End Sub
    ''' <summary>
    ''' Each entry has the form "{x;y;floor}", and entries with fewer than three parts are skipped.
    ''' The floor's Y offset is added only when FloorYOffsets has exactly one entry for it, otherwise
    ''' 0. "{250;80;2}" with an offset of 1200 becomes (250, 1280).
    ''' </summary>
    Public Sub ShowPath(Chemin As String(), Optional doShowPath As Boolean = True)
        UpdatePathLineColors()
        Me.PathLine.StrokeThickness = 14

        Me.PathLine.Visibility = Visibility.Visible
        Me.FlagsCanvas.Visibility = Visibility.Visible
        ' Both balloons are made opaque here, but SetPathRectSizeAndPosition_v3 may make the start
        ' one transparent again if they overlap.
        Me.MapBalloonEnd.Opacity = 1 'was hidden from beginning line
        Me.MapBalloonStart.Opacity = 1 'was hidden from beginning line
        eFlag.Visibility = Visibility.Visible

        ' Skipped entries add no point, so the first and last valid entries become the start and
        ' end used by SetBalloonPositions.
        Dim pointsList As New Media.PointCollection
        Dim sPoint As System.Windows.Point = Nothing, ePoint As System.Windows.Point = Nothing

        For i As Integer = 0 To Chemin.Length - 1
            Dim pntStr As String() = Chemin(i).Replace("{", "").Replace("}", "").Split(";")

            If pntStr.Length >= 3 Then

                Dim offset As Double = 0

                If GlobalVars.FloorYOffsets.Where(Function(fo) fo.FloorNumber = pntStr(2)).Count = 1 Then
                    offset = GlobalVars.FloorYOffsets.Where(Function(fo) fo.FloorNumber = pntStr(2)).First.offset
                End If

                ' The points come and go in invariant form, as Point.Parse reads them.
                Dim offYPoint As String = (Double.Parse(pntStr(1), Globalization.CultureInfo.InvariantCulture) + offset).ToString(Globalization.CultureInfo.InvariantCulture)
                pointsList.Add(Point.Parse(pntStr(0) & "," & offYPoint))
                If i = 0 Then
                    sPoint = Point.Parse(pntStr(0) & "," & offYPoint)
                ElseIf i = Chemin.Length - 1 Then
                    ePoint = Point.Parse(pntStr(0) & "," & offYPoint)
                End If
            End If
        Next

        ' Assigning Points replaces the whole collection; the balloons then move to its first and
        ' last points, and the view zooms to the refitted PathRect.
        Me.PathLine.Points = pointsList

        SetBalloonPositions()
        ZoomToPath()

    End Sub

    Public Sub ShowStartFloor()
        ' Zooms to the floor of ApiVars.StartingDest only when it is set.
        If Not IsNothing(ApiVars.StartingDest) Then
            ZoomToFloor(ApiVars.StartingDest.FloorNumber)
        End If

    End Sub
    Public Sub DebugPrintCurrentZoomFactor()

    End Sub


End Class

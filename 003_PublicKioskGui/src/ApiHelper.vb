' Handles the completion events of the shared asynchronous SOAP client for three requests: grouped
' destinations, map image URLs and paths. Destination results are parsed from JSON into named
' groups plus a deduplicated "All Destinations" group, then copied into the global destination
' lists and the kiosk UI is refreshed. Map image results start one bitmap download per floor
' image. Two shared counters make the last finished download trigger FixBitMap for every image,
' and the last fix hands the bitmaps to the graph panel. Path results become direction lines and
' path points shown on the panel.
Imports System.Windows.Threading
Imports PublicKioskGui.WayfindingApi
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging
Imports Ab2d.Controls
Imports Xceed.Wpf.Toolkit
Imports System.Windows

Public Class ApiHelper

    ''' <summary>
    ''' Every completion handler below is wired to this one shared client through Handles, so its
    ''' calls report back here.
    ''' </summary>
    Public Shared WithEvents Api As New PublicKioskGui.WayfindingApi.WebsiteApiSoapClient("WebsiteApiSoap")

    Public Shared AuthHeader As New AuthHeader With {.isKiosk = True, .LimitToAccessibleRoutes = False}

    Private Shared MapImageDownloadFinishedCount As Integer = 0

    Public Shared IsApiBroken As Boolean = False
    ''' <summary>
    ''' Holds the trimmed text of the last error shown, so the destinations handler can drop a
    ''' repeat of the same failure.
    ''' </summary>
    Private Shared LastApiErrorMessage As String = ""

    Private Shared Sub Api_GetGroupedDestinationsAndPoiCompleted(sender As Object, e As GetGroupedDestinationsAndPoiCompletedEventArgs) Handles Api.GetGroupedDestinationsAndPoiCompleted
        If (Not IsNothing(e.Error)) Then
            ' A new error whose message contains the last one shown is ignored, so the same
            ' failure doesn't show another box or force another project change.
            If LastApiErrorMessage.Length > 0 AndAlso e.Error.Message.Contains(LastApiErrorMessage) Then
                Exit Sub
            End If
            If e.Error.Message.ToLower.Contains("failed to load project data") Then
                LastApiErrorMessage = "failed to load project data"
                KioskGUI.Instance.ShowTimedMessageBox("No destinations were found for this project." + New String(vbCr, 2) + "Please Select A Different Project.", MessageBoxImage.Error, MessageBoxButton.OK, MessageBoxResult.OK, 6, Nothing, "Get Destinations Error")
                KioskGUI.Instance.ForceChangeProject()
            ElseIf e.Error.Message.Contains("project is not active") Then
                ' Strips the SOAP wrapper prefix and cuts off the server stack trace. For example,
                ' "...System.Exception: Project is not active at MidetorAPI.WebsiteApi.Get..."
                ' reduces to "Project is not active". The -1 drops the character before "at", and
                ' Trim removes any remaining whitespace.
                Dim s As String = e.Error.Message.Replace("System.Web.Services.Protocols.SoapException: Server was unable to process request. ---> System.Exception: ", "")
                If s.IndexOf("at MidetorAPI.WebsiteApi") >= 0 Then
                    s = s.Substring(0, s.IndexOf("at MidetorAPI.WebsiteApi") - 1).Trim()
                End If
                LastApiErrorMessage = s
                KioskGUI.Instance.ShowTimedMessageBox("ERROR.  This project is not active." + New String(vbCr, 2) + "Please log into your account at http://www.synoria.com for further details.", MessageBoxImage.Error, MessageBoxButton.OK, MessageBoxResult.OK, 6, Nothing, "Get Destinations Error")
                KioskGUI.Instance.ForceChangeProject()
            Else
                Dim s As String = e.Error.Message.Replace("System.Web.Services.Protocols.SoapException: Server was unable to process request. ---> System.Exception: ", "")
                If s.IndexOf("at MidetorAPI.WebsiteApi") >= 0 Then
                    s = s.Substring(0, s.IndexOf("at MidetorAPI.WebsiteApi") - 1).Trim()
                End If
                LastApiErrorMessage = s
                KioskGUI.Instance.ShowTimedMessageBox(s, MessageBoxImage.Error, MessageBoxButton.OK, MessageBoxResult.OK, 6, Nothing, "Get Destinations Error")
            End If
            KioskGUI.Instance.SetRotatingBanners()
            Exit Sub
        End If
        ' The lists are cleared before parsing, so a reload replaces the previous project's
        ' destinations instead of appending to them.
        GlobalVars.Destinations_Full.Clear()
        GlobalVars.Destinations.Clear()
        ApiVars.Groups.Clear()

        ' The expected shape is a "Destinations" object with "Groups" and "Other" sections, each
        ' mapping a group name to an array of destinations.
        Dim jsonObject As JObject = JsonConvert.DeserializeObject(e.Result)
        Dim tmpDestObject As JObject = jsonObject.Item("Destinations").Item("Groups")
        Dim jProps As JEnumerable(Of JToken) = tmpDestObject.Children()
        For Each tmpProp As JProperty In jProps
            Dim groupName As String = tmpProp.Name
            Dim tmpDests As List(Of DestinationInfo) = JsonConvert.DeserializeObject(Of List(Of DestinationInfo))(tmpProp.Value.ToString())
            If Not IsNothing(tmpDests) AndAlso tmpDests.Count > 0 Then
                tmpDests.ForEach(Sub(di)
                                     ' A blank name falls back to the category. For example, name
                                     ' "" with category "Restroom" becomes "Restroom".
                                     di.name = IIf(di.name.Trim.Length = 0 AndAlso di.Category.Trim.Length > 0, di.Category, di.name)
                                 End Sub)

                tmpDests.ForEach(AddressOf SetDestName)
                ' After SetDestName, only names made of whitespace are still blank. For example, "
                ' " with an empty category stays "  " and is dropped here.
                tmpDests = tmpDests.Where(Function(di) (di.name.Trim.Length > 0)).ToList()
                ' Sorted by name, then description, then category, so equal names still have a
                ' stable display order.
                tmpDests = tmpDests.OrderBy(Function(di) (di.name)). _
                    ThenBy(Function(di) (di.Description)) _
                    .ThenBy(Function(di) (di.Category)).ToList()

                ApiVars.Groups.Add(New DestinationGroup(groupName, tmpDests))
            End If
        Next

        ' The "Other" section goes through the same pipeline, and its groups are appended after
        ' those from "Groups".
        tmpDestObject = jsonObject.Item("Destinations").Item("Other")
        jProps = tmpDestObject.Children()
        For Each tmpProp As JProperty In jProps
            Dim groupName As String = tmpProp.Name
            Dim tmpDests As List(Of DestinationInfo) = JsonConvert.DeserializeObject(Of List(Of DestinationInfo))(tmpProp.Value.ToString())
            If Not IsNothing(tmpDests) AndAlso tmpDests.Count > 0 Then
                tmpDests.ForEach(Sub(di)
                                     di.name = IIf(di.name.Trim.Length = 0 AndAlso di.Category.Trim.Length > 0, di.Category, di.name)
                                 End Sub)

                tmpDests.ForEach(AddressOf SetDestName)

                tmpDests = tmpDests.Where(Function(di) (di.name.Trim.Length > 0)).ToList()
                tmpDests = tmpDests.OrderBy(Function(di) (di.name)). _
                    ThenBy(Function(di) (di.Description)) _
                    .ThenBy(Function(di) (di.Category)).ToList()
                ApiVars.Groups.Add(New DestinationGroup(groupName, tmpDests))
            End If
        Next

        ' Each destination is stamped with its source group before "All Destinations" is built, so
        ' entries in that group keep their original group name.
        For Each dg As DestinationGroup In ApiVars.Groups
            Dim tmpGroupName As String = dg.Name
            dg.Dests.ForEach(Sub(di) di.GroupName = tmpGroupName)
        Next


        ' With no destinations in any group, the user must pick another project. A modal message
        ' box is used here rather than the timed one.
        If ApiVars.Groups.SelectMany(Function(dg) dg.Dests).Count = 0 Then
            Xceed.Wpf.Toolkit.MessageBox.Show("No destinations were found for this project." + New String(vbCr, 2) + "Please Select A Different Project.", "Get Destinations Error", MessageBoxButton.OK, MessageBoxImage.Error)
            KioskGUI.Instance.ForceChangeProject()
            KioskGUI.Instance.SetRotatingBanners()
            Exit Sub
        End If

        ' Distinct with the custom comparer removes destinations that appear in more than one
        ' group, keeping the first occurrence.
        Dim tmpAllDests As List(Of DestinationInfo) = ApiVars.Groups.SelectMany(Function(dg) dg.Dests).Distinct(New DestinationInfoEqualityComparer).ToList()
        tmpAllDests = tmpAllDests.OrderBy(Function(di) (di.name)).ThenBy(Function(di) (di.Description)) _
            .ThenBy(Function(di) (di.Category)).ToList()
        ApiVars.Groups.Add(New DestinationGroup("All Destinations", tmpAllDests))

        ' "NoGroupOrDepartment" is removed from the selectable groups only after its members have
        ' been merged into "All Destinations".
        Dim noGroupDG As DestinationGroup = ApiVars.Groups.Where(Function(dg) (dg.Name = "NoGroupOrDepartment")).FirstOrDefault()
        If Not IsNothing(noGroupDG) Then
            ApiVars.Groups.Remove(noGroupDG)
        End If

        ' The override name takes precedence over StartingDestName. Matching is a case-insensitive
        ' substring test: "lobby" matches "Main Lobby". Every match becomes the starting point, so
        ' the last match wins, and matches are left out of both destination lists. The global
        ' lists are refilled only when one of the two names is set.
        If Not String.IsNullOrEmpty(ApiVars.StartingDestNameOverride) Then
            For i As Integer = 0 To tmpAllDests.Count - 1
                If tmpAllDests(i).name.ToLower.Contains(ApiVars.StartingDestNameOverride.ToLower) Then
                    ApiVars.StartingDest = tmpAllDests(i)
                    ApiVars.StartingDestCoords = tmpAllDests(i).x & "," & tmpAllDests(i).y
                Else
                    GlobalVars.Destinations_Full.Add(tmpAllDests(i))
                    GlobalVars.Destinations.Add(tmpAllDests(i))
                End If
            Next
        ElseIf Not String.IsNullOrEmpty(ApiVars.StartingDestName) Then
            For i As Integer = 0 To tmpAllDests.Count - 1
                If tmpAllDests(i).name.ToLower.Contains(ApiVars.StartingDestName.ToLower) Then
                    ApiVars.StartingDest = tmpAllDests(i)
                    ApiVars.StartingDestCoords = tmpAllDests(i).x & "," & tmpAllDests(i).y
                Else
                    GlobalVars.Destinations_Full.Add(tmpAllDests(i))
                    GlobalVars.Destinations.Add(tmpAllDests(i))
                End If
            Next
        End If

        KioskGUI.Instance.GraphPanel1.showStartInfo(False)
        KioskGUI.Instance.UpdateDestList("")

        KioskGUI.Instance.SetRotatingBanners()

        ' Kiosk settings are applied only on the first load that finds them unset.
        If Not GlobalVars.IsKioskSettingSet() Then
            GlobalVars.setKiosk()
        End If
    End Sub

    ''' <summary>
    ''' Gives a nameless destination a coordinate label. For example, x=12 and y=30 give "WayPoint
    ''' {12,30}".
    ''' </summary>
    Private Shared Sub SetDestName(di As DestinationInfo)
        If String.IsNullOrEmpty(di.name) Then
            di.name = "WayPoint {" & di.x & "," & di.y & "}"
        End If
    End Sub

    Private Shared Sub Api_GetMapImageUrlsCompleted(sender As Object, e As GetMapImageUrlsCompletedEventArgs) Handles Api.GetMapImageUrlsCompleted
        If (Not IsNothing(e.Error)) Then
            ' Uses the same trimming as the destinations handler, but without the repeat check, so
            ' each failure here shows a box.
            If e.Error.Message.Contains("project is not active") Then
                Dim s As String = e.Error.Message.Replace("System.Web.Services.Protocols.SoapException: Server was unable to process request. ---> System.Exception: ", "")
                If s.IndexOf("at MidetorAPI.WebsiteApi") >= 0 Then
                    s = s.Substring(0, s.IndexOf("at MidetorAPI.WebsiteApi") - 1).Trim()
                End If
                LastApiErrorMessage = s
                KioskGUI.Instance.ShowTimedMessageBox("ERROR.  This project is not active." + New String(vbCr, 2) + "Please log into your account at http://www.synoria.com for further details.", MessageBoxImage.Error, MessageBoxButton.OK, MessageBoxResult.OK, 6, Nothing, "Get Map Images Error")
                KioskGUI.Instance.ForceChangeProject()
            Else
                Dim s As String = e.Error.Message.Replace("System.Web.Services.Protocols.SoapException: Server was unable to process request. ---> System.Exception: ", "")
                If s.IndexOf("at MidetorAPI.WebsiteApi") >= 0 Then
                    s = s.Substring(0, s.IndexOf("at MidetorAPI.WebsiteApi") - 1).Trim()
                End If
                LastApiErrorMessage = s
                KioskGUI.Instance.ShowTimedMessageBox("GetPath Error:" + New String(vbCr, 2) + s, MessageBoxImage.Error, MessageBoxButton.OK, MessageBoxResult.OK, 6, Nothing, "Get Map Images Error")
            End If
            Exit Sub
        End If

        GlobalVars.MapImages = JsonConvert.DeserializeObject(Of List(Of MapImage))(e.Result)

        ' Highest floor first: floors 1, 3, 2 become 3, 2, 1. The bitmaps are handed to the graph
        ' panel in this order.
        GlobalVars.MapImages = GlobalVars.MapImages.OrderByDescending(Function(mi) (mi.FloorNumber)).ToList()
        ' Both counts are reset per load, so completions and fixes count only the images requested in this batch.
        MapImageDownloadFinishedCount = 0
        FixedMapCount = 0
        For Each mi As MapImage In GlobalVars.MapImages
            Dim bitImg As New BitmapImage()
            bitImg.BeginInit()
            bitImg.CacheOption = BitmapCacheOption.None
            ' BypassCache makes each request go to the server, so a changed map image is fetched
            ' fresh.
            bitImg.UriCachePolicy = New System.Net.Cache.RequestCachePolicy(System.Net.Cache.RequestCacheLevel.BypassCache)

            bitImg.CacheOption = BitmapCacheOption.OnLoad ' avoid locking the file
            bitImg.CreateOptions = BitmapCreateOptions.IgnoreImageCache ' skip all cache

            ' mi.Url is appended to the configured map-image host, so it is expected to be a host-relative path.
            Dim tmpPath As String = My.Settings.MapImageHost & mi.Url
            bitImg.UriSource = New Uri(tmpPath)
            bitImg.EndInit()
            mi.bitImg = bitImg
            ' Only completed downloads advance the counter that triggers FixBitMap.
            AddHandler bitImg.DownloadCompleted, AddressOf BitmapImage_DownloadCompleted
            AddHandler bitImg.DownloadFailed, AddressOf BitmapImage_DownloadFailed
        Next
    End Sub

    ''' <summary>
    ''' Keeps the nodes of the last successful path. A failed request leaves the previous value in
    ''' place.
    ''' </summary>
    Public Shared PrevPathPoints As List(Of String) = Nothing

    Private Shared Sub Api_GetPathCompleted(sender As Object, e As GetPathCompletedEventArgs) Handles Api.GetPathCompleted
        If (Not IsNothing(e.Error)) Then
            ' The busy indicator is hidden on the error path here and at the end of the success
            ' path.
            KioskGUI.Instance.HideBusy()
            If e.Error.Message.ToLower.Contains("path not found") Then
                KioskGUI.Instance.ShowTimedMessageBox("Path Not Found!", MessageBoxImage.Asterisk, MessageBoxButton.OK, MessageBoxResult.OK, 6, Nothing, "SynoRia Kiosk Application")
            Else
                Dim s As String = e.Error.Message.Replace("System.Web.Services.Protocols.SoapException: Server was unable to process request. ---> System.Exception: ", "")
                If s.Contains("at MidetorAPI.WebsiteApi.GetPath(") Then
                    s = s.Substring(0, s.IndexOf("at MidetorAPI.WebsiteApi") - 1).Trim()
                End If
                KioskGUI.Instance.ShowTimedMessageBox("GetPath Error:" + New String(vbCr, 2) + s, MessageBoxImage.Asterisk, MessageBoxButton.OK, MessageBoxResult.OK, 6, Nothing, "SynoRia Kiosk Application")
            End If

            ' Marks only the destination. The y value is shifted by that floor's offset from
            ' FloorYOffsets. For example, y=100 with offset 500 on floor 2 gives "x,600,2".
            KioskGUI.Instance.GraphPanel1.showEndInfo(ApiVars.EndingDest.x & "," & CStr(CDbl(ApiVars.EndingDest.y) + GlobalVars.FloorYOffsets.Where(Function(fo) (fo.FloorNumber = CDbl(ApiVars.EndingDest.FloorNumber))).First.offset) & "," & ApiVars.EndingDest.FloorNumber)
            KioskGUI.Instance.ListBox_Directions.ItemsSource = New String() {"1)  Path Not Found!"}
            Exit Sub
        End If

        KioskGUI.Instance.DirectionsLoaded()

        Dim tmpPathPoints As New List(Of String)
        Dim tmpDirStrs As New List(Of DirectionTextLine)
        Dim tmpResults = e.Result
        ' The result array mixes types. String arrays are skipped, Directions add text lines, and
        ' FloorPathInfo adds path nodes. Array order decides the order of both the lines and the
        ' nodes.
        For i As Integer = 0 To tmpResults.Length - 1
            If TypeOf (tmpResults(i)) Is String() Then
                Continue For
            ElseIf TypeOf (tmpResults(i)) Is PublicKioskGui.WayfindingApi.Directions Then
                Dim tmpText As String()
                ' Floor transition lines are not listed. Other text is split on ";", so "Turn
                ' left;Walk 20 ft" becomes two lines.
                If Not tmpResults(i).Text.StartsWith("Arrive at floor") AndAlso Not tmpResults(i).Text.StartsWith("Departing floor") Then
                    tmpText = tmpResults(i).Text.Split(";")
                    For j As Integer = 0 To tmpText.Length - 1
                        Dim NumPrefix As String = "" & tmpDirStrs.Count + 1
                        If NumPrefix.Length = 1 Then
                            NumPrefix += ")   "
                        Else
                            NumPrefix += ")  "
                        End If
                        NumPrefix = ""
                        tmpDirStrs.Add(NumPrefix + tmpText(j))
                    Next
                End If
            ElseIf TypeOf (tmpResults(i)) Is PublicKioskGui.WayfindingApi.FloorPathInfo Then
                ' Nodes from every floor segment are joined into one list, which ShowPath receives
                ' as a single array.
                Dim pathNodes As String() = tmpResults(i).PathNodes
                For j As Integer = 0 To pathNodes.Length - 1
                    tmpPathPoints.Add(pathNodes(j))
                Next
            End If
        Next
        PrevPathPoints = tmpPathPoints


        KioskGUI.Instance.ListBox_Directions.ItemsSource = tmpDirStrs

        ' The old path is hidden before the new one is drawn.
        KioskGUI.Instance.GraphPanel1.HidePath(False)
        KioskGUI.Instance.GraphPanel1.ShowPath(tmpPathPoints.ToArray(), True)

        KioskGUI.Instance.HideBusy()

    End Sub



    ''' <summary>
    ''' When the number of finished downloads reaches the image count, every image is passed through
    ''' FixBitMap.
    ''' </summary>
    Private Shared Sub BitmapImage_DownloadCompleted(sender As Object, e As EventArgs)
        MapImageDownloadFinishedCount = MapImageDownloadFinishedCount + 1
        If MapImageDownloadFinishedCount >= GlobalVars.MapImages.Count Then
            GlobalVars.MapImages.ForEach(AddressOf FixBitMap)
        End If
    End Sub

    Private Shared FixedMapCount As Integer = 0
    ''' <summary>
    ''' Replaces each image's bitmap with the result of Imaging.FixBitMap. Once the fixed count
    ''' reaches the image count, it publishes all bitmaps to the panel, rebuilds the floor offsets
    ''' and redraws the start marker.
    ''' </summary>
    Public Shared Sub FixBitMap(mi As MapImage)
        Dim fixedImg As BitmapImage = Imaging.FixBitMap(mi.bitImg)
        mi.bitImg = fixedImg
        FixedMapCount = FixedMapCount + 1
        If FixedMapCount >= GlobalVars.MapImages.Count Then
            Dim tmpBitmaps As New List(Of BitmapSource)
            For i As Integer = 0 To GlobalVars.MapImages.Count - 1
                tmpBitmaps.Add(GlobalVars.MapImages(i).bitImg)
            Next
            KioskGUI.Instance.GraphPanel1.MapImages = tmpBitmaps.ToArray()
            ' Offsets are rebuilt only after the panel has the new images. Path and end-marker
            ' drawing read FloorYOffsets.
            GlobalVars.GetOffsetsList()

            KioskGUI.Instance.GraphPanel1.showStartInfo(False)

        End If
    End Sub


    ''' <summary>
    ''' When a download fails, one host name in the image URI is swapped for an alternative host
    ''' name.
    ''' </summary>
    Private Shared Sub BitmapImage_DownloadFailed(sender As Object, e As ExceptionEventArgs)
        Dim bi As BitmapImage = sender
        If bi.UriSource.ToString.Contains("synoria.net") Then
            bi.UriSource = New Uri(bi.UriSource.ToString.Replace("synoria.net", "talrotia.com"))
        End If
    End Sub
End Class

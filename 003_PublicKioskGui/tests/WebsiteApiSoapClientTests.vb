Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.ServiceModel
Imports System.Threading
Imports System.Threading.Tasks
Imports KioskServices
Imports Newtonsoft.Json.Linq
Imports PublicKioskGui.WayfindingApi

''' <summary>
''' The kiosk's SOAP client against the stand-in server on this machine. (ApiHelper's handlers name WPF types, which
''' Mono lacks. Mono can't make the client from its endpoint name either: it looks the contract up through every type of
''' the library, WPF ones too. So the tests hand it the binding that the program's App.config names.)
''' </summary>
Public Class WebsiteApiSoapClientTests
    Implements IClassFixture(Of ServerFixture)

    Private ReadOnly Client As WebsiteApiSoapClient

    Public Sub New(ByVal fixture As ServerFixture)
        ' Completed events are then raised on pool threads rather than on the test runner's context.
        SynchronizationContext.SetSynchronizationContext(Nothing)
        Client = New WebsiteApiSoapClient(New BasicHttpBinding With {.MaxReceivedMessageSize = 20000000}, New EndpointAddress(fixture.Server.BaseUrl & "WebsiteApi.asmx"))
        ' Mono's formatter takes an operation's known types only where the contract has no synchronous form of it; the
        ' calls here are the asynchronous ones, so GetPath's synchronous form is set aside to let its result types through.
        Client.Endpoint.Contract.Operations.Find("GetPath").SyncMethod = Nothing
    End Sub

    <Fact>
    Public Sub DestinationsArriveGroupedWithTheKiosks()
        Dim done As New TaskCompletionSource(Of GetGroupedDestinationsAndPoiCompletedEventArgs)
        AddHandler Client.GetGroupedDestinationsAndPoiCompleted, Sub(s, e) done.SetResult(e)
        Client.GetGroupedDestinationsAndPoiAsync("demo", "1", True)

        Dim json As JObject = JObject.Parse(Completed(done).Result)
        Dim groups As JObject = json("Destinations")("Groups")
        Assert.Equal({"Departments", "Food", "Offices", "Services"}, groups.Properties.Select(Function(p) p.Name).OrderBy(Function(n) n))
        Assert.Contains("Storage Room", json("Destinations")("Other")("NoGroupOrDepartment").Select(Function(d) CStr(d("name"))))
        Assert.Contains("Information Desk", groups("Services").Where(Function(d) CBool(d("IsKiosk"))).Select(Function(d) CStr(d("name"))))
    End Sub

    <Fact>
    Public Sub BannerImagesArriveWithTheirPngData()
        Dim done As New TaskCompletionSource(Of GetPoiImagesCompletedEventArgs)
        AddHandler Client.GetPoiImagesCompleted, Sub(s, e) done.SetResult(e)
        Client.GetPoiImagesAsync("demo")

        Dim images As ImageEx() = Completed(done).Result
        Assert.Equal({"banner1", "banner2"}, images.Select(Function(i) i.Name))
        ' Each one a PNG, as the banner strip decodes it.
        Assert.All(images, Sub(i) Assert.Equal(New Byte() {&H89, &H50, &H4E, &H47}, i.ImageData.Take(4)))
    End Sub

    <Fact>
    Public Sub APathAcrossFloorsRunsFromStartToEndThroughTheLift()
        Dim done As New TaskCompletionSource(Of GetPathCompletedEventArgs)
        AddHandler Client.GetPathCompleted, Sub(s, e) done.SetResult(e)
        ' From the Main Entrance (floor 1) to Administration (floor 3).
        Client.GetPathAsync(New AuthHeader With {.isKiosk = True}, "demo", "1", 1, "100,300", 3, "900,300", False)

        Dim result As Object() = Completed(done).Result
        Dim nodes As List(Of String) = result.OfType(Of FloorPathInfo).SelectMany(Function(fp) fp.PathNodes).ToList()
        Assert.Equal("{100;300;1}", nodes.First)
        Assert.Equal("{900;300;3}", nodes.Last)
        Assert.Equal({1, 3}, result.OfType(Of FloorPathInfo).Select(Function(fp) fp.FloorNumber))
        Dim texts As List(Of String) = result.OfType(Of Directions).Select(Function(d) d.Text).ToList()
        Assert.Contains("Departing floor 1", texts)
        Assert.Contains("Arrive at floor 3", texts)
        Assert.Contains(texts, Function(t) t.Split(";"c).Contains("Take the Main Elevator to the Third Floor"))
        Assert.Equal(3, result.OfType(Of CheminFloorLiftType).Single.eFloorNum)
    End Sub

    <Fact>
    Public Sub AnUnknownProjectAndAnUnreachableEndComeBackAsErrors()
        Dim destinations As New TaskCompletionSource(Of GetGroupedDestinationsAndPoiCompletedEventArgs)
        AddHandler Client.GetGroupedDestinationsAndPoiCompleted, Sub(s, e) destinations.SetResult(e)
        Client.GetGroupedDestinationsAndPoiAsync("no-such-project", "1", True)
        Assert.Contains("failed to load project data", Completed(destinations).Error.Message.ToLower)

        Dim path As New TaskCompletionSource(Of GetPathCompletedEventArgs)
        AddHandler Client.GetPathCompleted, Sub(s, e) path.SetResult(e)
        ' The Storage Room has no walkway to it.
        Client.GetPathAsync(New AuthHeader, "demo", "1", 1, "100,300", 1, "900,550", False)
        Assert.Contains("path not found", Completed(path).Error.Message.ToLower)
    End Sub

    Private Shared Function Completed(Of T As AsyncCompletedEventArgs)(ByVal done As TaskCompletionSource(Of T)) As T
        Assert.True(done.Task.Wait(TimeSpan.FromSeconds(30)), "no answer")
        Return done.Task.Result
    End Function
End Class

''' <summary>
''' The stand-in server on a free port of this machine, with the data file it ships.
''' </summary>
Public Class ServerFixture
    Implements IDisposable

    Public ReadOnly Server As KioskServer

    Public Sub New()
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Server = New KioskServer(port, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data"), Path.Combine(Path.GetTempPath(), "kiosk-crash-reports"))
        Server.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Dispose()
    End Sub
End Class

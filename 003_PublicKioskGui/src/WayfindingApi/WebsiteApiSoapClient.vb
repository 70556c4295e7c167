Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.ServiceModel

Namespace WayfindingApi
    
    ''' <summary>
    ''' The client of the wayfinding web service, built from an endpoint configuration such as "WebsiteApiSoap". Each
    ''' call the kiosk makes has an event-based form: NameAsync starts it, and NameCompleted is raised with the result or
    ''' the error on the synchronization context that started it.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Partial Public Class WebsiteApiSoapClient
        Inherits System.ServiceModel.ClientBase(Of WayfindingApi.WebsiteApiSoap)
        
        ''' <summary>
        ''' Each operation has three delegates (begin, end, completed); each Async method creates
        ''' them on its first call and reuses them afterwards.
        ''' </summary>
        Private onBeginConnectionTestDelegate As BeginOperationDelegate
        
        Private onEndConnectionTestDelegate As EndOperationDelegate
        
        ''' <summary>
        ''' The completed callback is posted by ClientBase.InvokeAsync to the synchronization
        ''' context captured when the call started, which is why the Completed events run on the
        ''' thread that started the call.
        ''' </summary>
        Private onConnectionTestCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetGroupedDestinationsAndPoiDelegate As BeginOperationDelegate
        
        Private onEndGetGroupedDestinationsAndPoiDelegate As EndOperationDelegate
        
        Private onGetGroupedDestinationsAndPoiCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetMapImageUrlsDelegate As BeginOperationDelegate
        
        Private onEndGetMapImageUrlsDelegate As EndOperationDelegate
        
        Private onGetMapImageUrlsCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetPoiImagesDelegate As BeginOperationDelegate
        
        Private onEndGetPoiImagesDelegate As EndOperationDelegate
        
        Private onGetPoiImagesCompletedDelegate As System.Threading.SendOrPostCallback
        
        Private onBeginGetPathDelegate As BeginOperationDelegate
        
        Private onEndGetPathDelegate As EndOperationDelegate
        
        Private onGetPathCompletedDelegate As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' The binding and address are read from the named endpoint in the application's
        ''' configuration.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' The binding and address are given in code, with no configuration entry needed.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Each event is raised only from its matching On...Completed method; a call made while no
        ''' handler is attached completes with its result dropped.
        ''' </summary>
        Public Event ConnectionTestCompleted As System.EventHandler(Of ConnectionTestCompletedEventArgs)
        
        Public Event GetGroupedDestinationsAndPoiCompleted As System.EventHandler(Of GetGroupedDestinationsAndPoiCompletedEventArgs)
        
        Public Event GetMapImageUrlsCompleted As System.EventHandler(Of GetMapImageUrlsCompletedEventArgs)
        
        Public Event GetPoiImagesCompleted As System.EventHandler(Of GetPoiImagesCompletedEventArgs)
        
        Public Event GetPathCompleted As System.EventHandler(Of GetPathCompletedEventArgs)
        
        ''' <summary>
        ''' The operation takes no arguments, so inValues is ignored; callback and asyncState are
        ''' passed to the channel unchanged.
        ''' </summary>
        Private Function OnBeginConnectionTest(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return MyBase.Channel.BeginConnectionTest(callback, asyncState)
        End Function
        
        ''' <summary>
        ''' InvokeAsync expects the results as an object array; the single Boolean becomes element 0
        ''' of the Results handed to the completed callback.
        ''' </summary>
        Private Function OnEndConnectionTest(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As Boolean = MyBase.Channel.EndConnectionTest(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' The hidden event field is Nothing while no handler is subscribed, and then no event args
        ''' are built.
        ''' </summary>
        Private Sub OnConnectionTestCompleted(ByVal state As Object)
            If (Not (Me.ConnectionTestCompletedEvent) Is Nothing) Then
                ' The state is the InvokeAsyncCompletedEventArgs that ClientBase posts, carrying
                ' the End method's results or the error raised by the call.
                Dim e As InvokeAsyncCompletedEventArgs = CType(state,InvokeAsyncCompletedEventArgs)
                RaiseEvent ConnectionTestCompleted(Me, New ConnectionTestCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' With no user state, Nothing is passed on.
        ''' </summary>
        Public Overloads Sub ConnectionTestAsync()
            Me.ConnectionTestAsync(Nothing)
        End Sub
        
        Public Overloads Sub ConnectionTestAsync(ByVal userState As Object)
            If (Me.onBeginConnectionTestDelegate Is Nothing) Then
                Me.onBeginConnectionTestDelegate = AddressOf Me.OnBeginConnectionTest
            End If
            If (Me.onEndConnectionTestDelegate Is Nothing) Then
                Me.onEndConnectionTestDelegate = AddressOf Me.OnEndConnectionTest
            End If
            If (Me.onConnectionTestCompletedDelegate Is Nothing) Then
                Me.onConnectionTestCompletedDelegate = AddressOf Me.OnConnectionTestCompleted
            End If
            ' InvokeAsync returns at once; Begin runs the call, End collects its result, and the
            ' completed delegate reports it through the event.
            MyBase.InvokeAsync(Me.onBeginConnectionTestDelegate, Nothing, Me.onEndConnectionTestDelegate, Me.onConnectionTestCompletedDelegate, userState)
        End Sub
        
        Private Function OnBeginGetGroupedDestinationsAndPoi(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' These indices follow the order the values are packed in
            ' GetGroupedDestinationsAndPoiAsync, so both places must change together.
            Dim ProjectUniqueId As String = CType(inValues(0),String)
            Dim BuildingID As String = CType(inValues(1),String)
            Dim DoSplitIntoGroups As Boolean = CType(inValues(2),Boolean)
            Return MyBase.Channel.BeginGetGroupedDestinationsAndPoi(ProjectUniqueId, BuildingID, DoSplitIntoGroups, callback, asyncState)
        End Function
        
        Private Function OnEndGetGroupedDestinationsAndPoi(ByVal result As System.IAsyncResult) As Object()
            ' The service answers with one string, passed on as it is; reading it is left to the
            ' event's handlers.
            Dim retVal As String = MyBase.Channel.EndGetGroupedDestinationsAndPoi(result)
            Return New Object() {retVal}
        End Function
        
        ''' <summary>
        ''' Same as OnConnectionTestCompleted: no subscriber means no event args and no event.
        ''' </summary>
        Private Sub OnGetGroupedDestinationsAndPoiCompleted(ByVal state As Object)
            If (Not (Me.GetGroupedDestinationsAndPoiCompletedEvent) Is Nothing) Then
                Dim e As InvokeAsyncCompletedEventArgs = CType(state,InvokeAsyncCompletedEventArgs)
                RaiseEvent GetGroupedDestinationsAndPoiCompleted(Me, New GetGroupedDestinationsAndPoiCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub GetGroupedDestinationsAndPoiAsync(ByVal ProjectUniqueId As String, ByVal BuildingID As String, ByVal DoSplitIntoGroups As Boolean)
            Me.GetGroupedDestinationsAndPoiAsync(ProjectUniqueId, BuildingID, DoSplitIntoGroups, Nothing)
        End Sub
        
        ''' <summary>
        ''' The three delegates are created lazily as for ConnectionTestAsync.
        ''' </summary>
        Public Overloads Sub GetGroupedDestinationsAndPoiAsync(ByVal ProjectUniqueId As String, ByVal BuildingID As String, ByVal DoSplitIntoGroups As Boolean, ByVal userState As Object)
            If (Me.onBeginGetGroupedDestinationsAndPoiDelegate Is Nothing) Then
                Me.onBeginGetGroupedDestinationsAndPoiDelegate = AddressOf Me.OnBeginGetGroupedDestinationsAndPoi
            End If
            If (Me.onEndGetGroupedDestinationsAndPoiDelegate Is Nothing) Then
                Me.onEndGetGroupedDestinationsAndPoiDelegate = AddressOf Me.OnEndGetGroupedDestinationsAndPoi
            End If
            If (Me.onGetGroupedDestinationsAndPoiCompletedDelegate Is Nothing) Then
                Me.onGetGroupedDestinationsAndPoiCompletedDelegate = AddressOf Me.OnGetGroupedDestinationsAndPoiCompleted
            End If
            ' The array order (project id, building id, split flag) is the one
            ' OnBeginGetGroupedDestinationsAndPoi reads at indices 0 to 2.
            MyBase.InvokeAsync(Me.onBeginGetGroupedDestinationsAndPoiDelegate, New Object() {ProjectUniqueId, BuildingID, DoSplitIntoGroups}, Me.onEndGetGroupedDestinationsAndPoiDelegate, Me.onGetGroupedDestinationsAndPoiCompletedDelegate, userState)
        End Sub
        
        Private Function OnBeginGetMapImageUrls(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim ProjectUniqueId As String = CType(inValues(0),String)
            Return MyBase.Channel.BeginGetMapImageUrls(ProjectUniqueId, callback, asyncState)
        End Function
        
        Private Function OnEndGetMapImageUrls(ByVal result As System.IAsyncResult) As Object()
            ' The map list also comes back as a single string in element 0 of the results.
            Dim retVal As String = MyBase.Channel.EndGetMapImageUrls(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OnGetMapImageUrlsCompleted(ByVal state As Object)
            If (Not (Me.GetMapImageUrlsCompletedEvent) Is Nothing) Then
                Dim e As InvokeAsyncCompletedEventArgs = CType(state,InvokeAsyncCompletedEventArgs)
                RaiseEvent GetMapImageUrlsCompleted(Me, New GetMapImageUrlsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub GetMapImageUrlsAsync(ByVal ProjectUniqueId As String)
            Me.GetMapImageUrlsAsync(ProjectUniqueId, Nothing)
        End Sub
        
        ''' <summary>
        ''' The project id is the only input, packed at index 0 for OnBeginGetMapImageUrls.
        ''' </summary>
        Public Overloads Sub GetMapImageUrlsAsync(ByVal ProjectUniqueId As String, ByVal userState As Object)
            If (Me.onBeginGetMapImageUrlsDelegate Is Nothing) Then
                Me.onBeginGetMapImageUrlsDelegate = AddressOf Me.OnBeginGetMapImageUrls
            End If
            If (Me.onEndGetMapImageUrlsDelegate Is Nothing) Then
                Me.onEndGetMapImageUrlsDelegate = AddressOf Me.OnEndGetMapImageUrls
            End If
            If (Me.onGetMapImageUrlsCompletedDelegate Is Nothing) Then
                Me.onGetMapImageUrlsCompletedDelegate = AddressOf Me.OnGetMapImageUrlsCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginGetMapImageUrlsDelegate, New Object() {ProjectUniqueId}, Me.onEndGetMapImageUrlsDelegate, Me.onGetMapImageUrlsCompletedDelegate, userState)
        End Sub
        
        Private Function OnBeginGetPoiImages(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim ProjectUniqueId As String = CType(inValues(0),String)
            Return MyBase.Channel.BeginGetPoiImages(ProjectUniqueId, callback, asyncState)
        End Function
        
        Private Function OnEndGetPoiImages(ByVal result As System.IAsyncResult) As Object()
            ' An array of ImageEx is returned; KioskGUI decodes the ImageData of each one into a
            ' banner bitmap.
            Dim retVal As ImageEx() = MyBase.Channel.EndGetPoiImages(result)
            Return New Object() {retVal}
        End Function
        
        Private Sub OnGetPoiImagesCompleted(ByVal state As Object)
            If (Not (Me.GetPoiImagesCompletedEvent) Is Nothing) Then
                Dim e As InvokeAsyncCompletedEventArgs = CType(state,InvokeAsyncCompletedEventArgs)
                RaiseEvent GetPoiImagesCompleted(Me, New GetPoiImagesCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        Public Overloads Sub GetPoiImagesAsync(ByVal ProjectUniqueId As String)
            Me.GetPoiImagesAsync(ProjectUniqueId, Nothing)
        End Sub
        
        ''' <summary>
        ''' The same lazy delegate setup; the single project id is packed at index 0.
        ''' </summary>
        Public Overloads Sub GetPoiImagesAsync(ByVal ProjectUniqueId As String, ByVal userState As Object)
            If (Me.onBeginGetPoiImagesDelegate Is Nothing) Then
                Me.onBeginGetPoiImagesDelegate = AddressOf Me.OnBeginGetPoiImages
            End If
            If (Me.onEndGetPoiImagesDelegate Is Nothing) Then
                Me.onEndGetPoiImagesDelegate = AddressOf Me.OnEndGetPoiImages
            End If
            If (Me.onGetPoiImagesCompletedDelegate Is Nothing) Then
                Me.onGetPoiImagesCompletedDelegate = AddressOf Me.OnGetPoiImagesCompleted
            End If
            MyBase.InvokeAsync(Me.onBeginGetPoiImagesDelegate, New Object() {ProjectUniqueId}, Me.onEndGetPoiImagesDelegate, Me.onGetPoiImagesCompletedDelegate, userState)
        End Sub
        
        ''' <summary>
        ''' The eight values are read back by index in the order GetPathAsync packs them; a change
        ''' of order or count in one place must also be made in the other.
        ''' </summary>
        Private Function OnBeginGetPath(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Dim AuthHeader As AuthHeader = CType(inValues(0),AuthHeader)
            Dim ProjectUniqueId As String = CType(inValues(1),String)
            Dim BuildingIdNum As String = CType(inValues(2),String)
            Dim StartFloor As Integer = CType(inValues(3),Integer)
            Dim StartLocation As String = CType(inValues(4),String)
            Dim EndFloor As Integer = CType(inValues(5),Integer)
            Dim EndLocation As String = CType(inValues(6),String)
            Dim DoReturnOffsetNodes As Boolean = CType(inValues(7),Boolean)
            ' This operation takes one request object, so the values are combined into a
            ' GetPathRequest rather than passed as separate arguments.
            Return MyBase.Channel.BeginGetPath(New GetPathRequest(AuthHeader, ProjectUniqueId, BuildingIdNum, StartFloor, StartLocation, EndFloor, EndLocation, DoReturnOffsetNodes), callback, asyncState)
        End Function
        
        Private Function OnEndGetPath(ByVal result As System.IAsyncResult) As Object()
            Dim retVal As GetPathResponse = MyBase.Channel.EndGetPath(result)
            ' Only GetPathResult is taken from the response, so handlers receive the result itself
            ' and not its wrapper.
            Return New Object() {retVal.GetPathResult}
        End Function
        
        Private Sub OnGetPathCompleted(ByVal state As Object)
            If (Not (Me.GetPathCompletedEvent) Is Nothing) Then
                Dim e As InvokeAsyncCompletedEventArgs = CType(state,InvokeAsyncCompletedEventArgs)
                ' The event args wrap the one-element results array from OnEndGetPath along with
                ' any error, the cancel flag and the user state.
                RaiseEvent GetPathCompleted(Me, New GetPathCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' KioskGUI calls this with the start and end floors as integers, the end location as an
        ''' "x,y" string, and False for the offset-node flag.
        ''' </summary>
        Public Overloads Sub GetPathAsync(ByVal AuthHeader As AuthHeader, ByVal ProjectUniqueId As String, ByVal BuildingIdNum As String, ByVal StartFloor As Integer, ByVal StartLocation As String, ByVal EndFloor As Integer, ByVal EndLocation As String, ByVal DoReturnOffsetNodes As Boolean)
            Me.GetPathAsync(AuthHeader, ProjectUniqueId, BuildingIdNum, StartFloor, StartLocation, EndFloor, EndLocation, DoReturnOffsetNodes, Nothing)
        End Sub
        
        Public Overloads Sub GetPathAsync(ByVal AuthHeader As AuthHeader, ByVal ProjectUniqueId As String, ByVal BuildingIdNum As String, ByVal StartFloor As Integer, ByVal StartLocation As String, ByVal EndFloor As Integer, ByVal EndLocation As String, ByVal DoReturnOffsetNodes As Boolean, ByVal userState As Object)
            If (Me.onBeginGetPathDelegate Is Nothing) Then
                Me.onBeginGetPathDelegate = AddressOf Me.OnBeginGetPath
            End If
            If (Me.onEndGetPathDelegate Is Nothing) Then
                Me.onEndGetPathDelegate = AddressOf Me.OnEndGetPath
            End If
            If (Me.onGetPathCompletedDelegate Is Nothing) Then
                Me.onGetPathCompletedDelegate = AddressOf Me.OnGetPathCompleted
            End If
            ' Array positions 0 to 7 match the indices OnBeginGetPath reads, with userState kept
            ' apart and handed back in the completed event.
            MyBase.InvokeAsync(Me.onBeginGetPathDelegate, New Object() {AuthHeader, ProjectUniqueId, BuildingIdNum, StartFloor, StartLocation, EndFloor, EndLocation, DoReturnOffsetNodes}, Me.onEndGetPathDelegate, Me.onGetPathCompletedDelegate, userState)
        End Sub
        
    End Class
End Namespace

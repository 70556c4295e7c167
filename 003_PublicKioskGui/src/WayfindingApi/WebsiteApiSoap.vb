Imports System
Imports System.ServiceModel
Imports System.Xml.Serialization

Namespace WayfindingApi
    
    ''' <summary>
    ''' Declares the client contract for a SOAP service whose operations share one XML namespace,
    ''' plus a four-value enum serialized into that namespace. Each operation has a blocking form
    ''' and a Begin/End pair: Begin returns an IAsyncResult, which must be passed to the matching
    ''' End to get the same result type. The blocking forms use XmlSerializer formatting with faults
    ''' supported, and all except ConnectionTest and AA_Context register Directions, FloorPathInfo,
    ''' CheminFloorLiftType and Object() as known types. GetPath, GetMapImageByName and
    ''' GetMultiFloorImage pass wrapper request and response objects. BuildingID is an Integer in
    ''' GetMultiFloorNodeYOffsets but a String elsewhere.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234")>  _
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://api.kioskmaps.example")>  _
    Public Enum VerticalLiftTypes
        
        '''<remarks/>
        Elevator
        
        '''<remarks/>
        Escalator
        
        '''<remarks/>
        Stairs
        
        '''<remarks/>
        None
    End Enum
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute([Namespace]:="http://api.kioskmaps.example", ConfigurationName:="WayfindingApi.WebsiteApiSoap")>  _
    Public Interface WebsiteApiSoap
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.kioskmaps.example/ConnectionTest", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function ConnectionTest() As Boolean
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.kioskmaps.example/ConnectionTest", ReplyAction:="*")>  _
        Function BeginConnectionTest(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        '''<remarks/>
        Function EndConnectionTest(ByVal result As System.IAsyncResult) As Boolean
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.kioskmaps.example/AA_Context", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function AA_Context() As String()
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.kioskmaps.example/AA_Context", ReplyAction:="*")>  _
        Function BeginAA_Context(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        '''<remarks/>
        Function EndAA_Context(ByVal result As System.IAsyncResult) As String()
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.kioskmaps.example/GetPath", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(Directions)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(FloorPathInfo)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(CheminFloorLiftType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(Object()))>  _
        Function GetPath(ByVal request As GetPathRequest) As GetPathResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.kioskmaps.example/GetPath", ReplyAction:="*")>  _
        Function BeginGetPath(ByVal request As GetPathRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        '''<remarks/>
        Function EndGetPath(ByVal result As System.IAsyncResult) As GetPathResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.kioskmaps.example/GetMultiFloorNodeYOffsets", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(FloorPathInfo)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(Directions)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(CheminFloorLiftType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(Object()))>  _
        Function GetMultiFloorNodeYOffsets(ByVal ProjectUniqueId As String, ByVal BuildingID As Integer) As String()
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.kioskmaps.example/GetMultiFloorNodeYOffsets", ReplyAction:="*")>  _
        Function BeginGetMultiFloorNodeYOffsets(ByVal ProjectUniqueId As String, ByVal BuildingID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        '''<remarks/>
        Function EndGetMultiFloorNodeYOffsets(ByVal result As System.IAsyncResult) As String()
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.kioskmaps.example/GetProjectOwnerStatus", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(Directions)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(FloorPathInfo)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(CheminFloorLiftType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(Object()))>  _
        Function GetProjectOwnerStatus(ByVal ProjectUniqueId As String) As String
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.kioskmaps.example/GetProjectOwnerStatus", ReplyAction:="*")>  _
        Function BeginGetProjectOwnerStatus(ByVal ProjectUniqueId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        '''<remarks/>
        Function EndGetProjectOwnerStatus(ByVal result As System.IAsyncResult) As String
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.kioskmaps.example/GetProjectNameFromUniqueID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(Directions)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(FloorPathInfo)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(CheminFloorLiftType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(Object()))>  _
        Function GetProjectNameFromUniqueID(ByVal ProjectUniqueId As String) As String
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.kioskmaps.example/GetProjectNameFromUniqueID", ReplyAction:="*")>  _
        Function BeginGetProjectNameFromUniqueID(ByVal ProjectUniqueId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        '''<remarks/>
        Function EndGetProjectNameFromUniqueID(ByVal result As System.IAsyncResult) As String
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.kioskmaps.example/GetMapImageByName", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(Directions)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(FloorPathInfo)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(CheminFloorLiftType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(Object()))>  _
        Function GetMapImageByName(ByVal request As GetMapImageByNameRequest) As GetMapImageByNameResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.kioskmaps.example/GetMapImageByName", ReplyAction:="*")>  _
        Function BeginGetMapImageByName(ByVal request As GetMapImageByNameRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        '''<remarks/>
        Function EndGetMapImageByName(ByVal result As System.IAsyncResult) As GetMapImageByNameResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.kioskmaps.example/GetDestinations", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(Directions)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(FloorPathInfo)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(CheminFloorLiftType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(Object()))>  _
        Function GetDestinations(ByVal ProjectUniqueId As String, ByVal BuildingID As String) As String()
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.kioskmaps.example/GetDestinations", ReplyAction:="*")>  _
        Function BeginGetDestinations(ByVal ProjectUniqueId As String, ByVal BuildingID As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        '''<remarks/>
        Function EndGetDestinations(ByVal result As System.IAsyncResult) As String()
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.kioskmaps.example/GetGroupedDestinationsAndPoi", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(Directions)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(FloorPathInfo)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(CheminFloorLiftType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(Object()))>  _
        Function GetGroupedDestinationsAndPoi(ByVal ProjectUniqueId As String, ByVal BuildingID As String, ByVal DoSplitIntoGroups As Boolean) As String
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.kioskmaps.example/GetGroupedDestinationsAndPoi", ReplyAction:="*")>  _
        Function BeginGetGroupedDestinationsAndPoi(ByVal ProjectUniqueId As String, ByVal BuildingID As String, ByVal DoSplitIntoGroups As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        '''<remarks/>
        Function EndGetGroupedDestinationsAndPoi(ByVal result As System.IAsyncResult) As String
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.kioskmaps.example/GetMapImageUrls", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(Directions)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(FloorPathInfo)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(CheminFloorLiftType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(Object()))>  _
        Function GetMapImageUrls(ByVal ProjectUniqueId As String) As String
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.kioskmaps.example/GetMapImageUrls", ReplyAction:="*")>  _
        Function BeginGetMapImageUrls(ByVal ProjectUniqueId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        '''<remarks/>
        Function EndGetMapImageUrls(ByVal result As System.IAsyncResult) As String
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.kioskmaps.example/GetPoiImages", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(Directions)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(FloorPathInfo)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(CheminFloorLiftType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(Object()))>  _
        Function GetPoiImages(ByVal ProjectUniqueId As String) As ImageEx()
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.kioskmaps.example/GetPoiImages", ReplyAction:="*")>  _
        Function BeginGetPoiImages(ByVal ProjectUniqueId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        '''<remarks/>
        Function EndGetPoiImages(ByVal result As System.IAsyncResult) As ImageEx()
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://api.kioskmaps.example/GetMultiFloorImage", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(Directions)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(FloorPathInfo)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(CheminFloorLiftType)),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(Object()))>  _
        Function GetMultiFloorImage(ByVal request As GetMultiFloorImageRequest) As GetMultiFloorImageResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://api.kioskmaps.example/GetMultiFloorImage", ReplyAction:="*")>  _
        Function BeginGetMultiFloorImage(ByVal request As GetMultiFloorImageRequest, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        '''<remarks/>
        Function EndGetMultiFloorImage(ByVal result As System.IAsyncResult) As GetMultiFloorImageResponse
    End Interface
    
End Namespace

' Holds the XML data types and WCF message contracts for a SOAP wayfinding service, plus the
' event-argument types that deliver the results of asynchronous calls. The data classes
' (AuthHeader, ImageEx, FloorPathInfo, CheminFloorLiftType, Directions) keep each value in a
' private backing field, and every setter raises PropertyChanged, so bound views see each
' assignment. Each request class sends AuthHeader, where it has one, as a SOAP header and its
' other fields inside a wrapper element in their declared Order. Each response class wraps a
' single result field. Each completed-event-args class keeps the results array it was built with.
' When Result is read, it first rethrows any stored error or cancellation and then converts
' element 0 to the expected type.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Runtime.CompilerServices
Imports System.ServiceModel

Namespace WayfindingApi
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://api.synoria.com")>  _
    Public Class AuthHeader
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Every header value, including the flag-like ones, is held as a String, so whatever text
        ''' the caller assigns goes into the header unchanged; no parsing or validation happens in
        ''' this class.
        ''' </summary>
        Private userNameField As String
        
        Private passwordField As String
        
        Private apiKeyField As String
        
        ''' <summary>
        ''' Because isManager, isKiosk and LimitToAccessibleRoutes are strings rather than Booleans,
        ''' an unassigned one stays Nothing and XmlSerializer leaves its element out of the header,
        ''' whereas a Boolean member would always be written.
        ''' </summary>
        Private isManagerField As String
        
        Private isKioskField As String
        
        Private limitToAccessibleRoutesField As String
        
        ''' <summary>
        ''' Collects XML attributes on the header element that match no property. On read,
        ''' XmlSerializer puts them here; on write, it emits them again, so unknown attributes
        ''' survive a round trip. Stays Nothing when the element had none.
        ''' </summary>
        Private anyAttrField() As System.Xml.XmlAttribute
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property UserName() As String
            Get
                Return Me.userNameField
            End Get
            Set
                ' Each setter assigns the field before raising the event, so a PropertyChanged
                ' handler that reads UserName already sees the new value. There is no equality
                ' check, so assigning the same value again still raises the event.
                Me.userNameField = value
                Me.RaisePropertyChanged("UserName")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property Password() As String
            Get
                Return Me.passwordField
            End Get
            Set
                Me.passwordField = value
                ' The name passed to RaisePropertyChanged must match the property name exactly,
                ' because binding clients match on that string. Renaming a property without
                ' changing the literal silently stops its notifications.
                Me.RaisePropertyChanged("Password")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property ApiKey() As String
            Get
                Return Me.apiKeyField
            End Get
            Set
                Me.apiKeyField = value
                Me.RaisePropertyChanged("ApiKey")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)>  _
        Public Property isManager() As String
            Get
                Return Me.isManagerField
            End Get
            Set
                Me.isManagerField = value
                Me.RaisePropertyChanged("isManager")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=4)>  _
        Public Property isKiosk() As String
            Get
                Return Me.isKioskField
            End Get
            Set
                Me.isKioskField = value
                Me.RaisePropertyChanged("isKiosk")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=5)>  _
        Public Property LimitToAccessibleRoutes() As String
            Get
                Return Me.limitToAccessibleRoutesField
            End Get
            Set
                Me.limitToAccessibleRoutesField = value
                Me.RaisePropertyChanged("LimitToAccessibleRoutes")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAnyAttributeAttribute()>  _
        Public Property AnyAttr() As System.Xml.XmlAttribute()
            Get
                ' Returns the stored array itself, so editing its elements changes what will be
                ' serialized without raising PropertyChanged; only assigning a whole new array
                ' raises the event.
                Return Me.anyAttrField
            End Get
            Set
                Me.anyAttrField = value
                Me.RaisePropertyChanged("AnyAttr")
            End Set
        End Property
        
        ''' <summary>
        ''' Raised synchronously on whatever thread runs a setter, including while XmlSerializer
        ''' fills a new instance during deserialization, so a handler may run before the remaining
        ''' properties are populated.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' RaiseEvent does nothing when no handler is attached, so instances work without
            ' subscribers; the sender passed is always this instance.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://api.synoria.com")>  _
    Public Class ImageEx
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Name, ImageName and ImagePath are independent strings. Nothing here ties ImagePath to
        ''' the bytes in ImageData, and any of them may be Nothing, which omits its element.
        ''' </summary>
        Private nameField As String
        
        Private imageNameField As String
        
        Private imagePathField As String
        
        ''' <summary>
        ''' The base64Binary data type makes XmlSerializer write these bytes as base64 text, so a
        ''' 3-byte array becomes 4 characters. Nothing omits the element, while an empty array
        ''' writes an empty one.
        ''' </summary>
        Private imageDataField() As Byte
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
                Me.RaisePropertyChanged("Name")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property ImageName() As String
            Get
                Return Me.imageNameField
            End Get
            Set
                Me.imageNameField = value
                Me.RaisePropertyChanged("ImageName")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property ImagePath() As String
            Get
                Return Me.imagePathField
            End Get
            Set
                Me.imagePathField = value
                Me.RaisePropertyChanged("ImagePath")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", Order:=3)>  _
        Public Property ImageData() As Byte()
            Get
                Return Me.imageDataField
            End Get
            Set
                ' The array reference is stored, not copied, so the caller and this object share
                ' the same bytes; changing them later alters the serialized image without a
                ' PropertyChanged event.
                Me.imageDataField = value
                Me.RaisePropertyChanged("ImageData")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Same notification helper as in AuthHeader; each data class has its own event and
            ' helper, so subscribing to one instance hears only that instance's setters.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://api.synoria.com")>  _
    Public Class FloorPathInfo
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' As an Integer, FloorNumber is always serialized and reads as 0 when the element was
        ''' absent. There is no range check, so negative floor numbers are kept as given.
        ''' </summary>
        Private floorNumberField As Integer
        
        ''' <summary>
        ''' XmlArray places the strings inside a PathNodes container element with one child per
        ''' entry. Nothing omits the container, while an empty array writes an empty one, so the two
        ''' cases stay distinguishable after a round trip.
        ''' </summary>
        Private pathNodesField() As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property FloorNumber() As Integer
            Get
                Return Me.floorNumberField
            End Get
            Set
                Me.floorNumberField = value
                Me.RaisePropertyChanged("FloorNumber")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlArrayAttribute(Order:=1)>  _
        Public Property PathNodes() As String()
            Get
                ' Hands back the stored array, so callers that reorder or overwrite nodes in place
                ' change this path without any notification.
                Return Me.pathNodesField
            End Get
            Set
                Me.pathNodesField = value
                Me.RaisePropertyChanged("PathNodes")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://api.synoria.com")>  _
    Public Class CheminFloorLiftType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' sFloorNum and eFloorNum are stored exactly as given. Nothing checks that they differ or
        ''' follow any order, so a pair such as 3 and 1 stays 3 and 1.
        ''' </summary>
        Private sFloorNumField As Integer
        
        Private eFloorNumField As Integer
        
        ''' <summary>
        ''' As an enum, LiftType is written by XmlSerializer as the member name in text. A new
        ''' instance starts at the enum's zero value and is always written.
        ''' </summary>
        Private liftTypeField As VerticalLiftTypes
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property sFloorNum() As Integer
            Get
                Return Me.sFloorNumField
            End Get
            Set
                Me.sFloorNumField = value
                Me.RaisePropertyChanged("sFloorNum")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property eFloorNum() As Integer
            Get
                Return Me.eFloorNumField
            End Get
            Set
                Me.eFloorNumField = value
                Me.RaisePropertyChanged("eFloorNum")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property LiftType() As VerticalLiftTypes
            Get
                Return Me.liftTypeField
            End Get
            Set
                Me.liftTypeField = value
                Me.RaisePropertyChanged("LiftType")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://api.synoria.com")>  _
    Public Class Directions
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private textField As String
        
        ''' <summary>
        ''' As a Boolean, this flag always appears in the XML and is False unless set. Text and this
        ''' flag are independent, so no setter here changes the other.
        ''' </summary>
        Private isSingleElevatorPathUsedField As Boolean
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property Text() As String
            Get
                Return Me.textField
            End Get
            Set
                Me.textField = value
                Me.RaisePropertyChanged("Text")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property isSingleElevatorPathUsed() As Boolean
            Get
                Return Me.isSingleElevatorPathUsedField
            End Get
            Set
                Me.isSingleElevatorPathUsedField = value
                Me.RaisePropertyChanged("isSingleElevatorPathUsed")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetPath", WrapperNamespace:="http://api.synoria.com", IsWrapped:=true)>  _
    Public Class GetPathRequest
        
        '''<remarks/>
        <System.ServiceModel.MessageHeaderAttribute([Namespace]:="http://api.synoria.com")>  _
        Public AuthHeader As AuthHeader
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=0)>  _
        Public ProjectUniqueId As String
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=1)>  _
        Public BuildingIdNum As String
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=2)>  _
        Public StartFloor As Integer
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=3)>  _
        Public StartLocation As String
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=4)>  _
        Public EndFloor As Integer
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=5)>  _
        Public EndLocation As String
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=6)>  _
        Public DoReturnOffsetNodes As Boolean
        
        ''' <summary>
        ''' Leaves every member at its default: AuthHeader and the strings are Nothing, both floors
        ''' are 0 and DoReturnOffsetNodes is False, so callers using this overload must fill the
        ''' fields before sending.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Each parameter has the same name as its field and shadows it inside this constructor,
        ''' which is why every assignment goes through Me. Without Me, the value would be assigned
        ''' back to the parameter and the field would stay unset.
        ''' </summary>
        Public Sub New(ByVal AuthHeader As AuthHeader, ByVal ProjectUniqueId As String, ByVal BuildingIdNum As String, ByVal StartFloor As Integer, ByVal StartLocation As String, ByVal EndFloor As Integer, ByVal EndLocation As String, ByVal DoReturnOffsetNodes As Boolean)
            MyBase.New
            ' AuthHeader travels as a SOAP header, while the other seven fields go inside a
            ' GetPath wrapper element in Order 0 to 6. The same header instance is referenced, so
            ' later edits to it appear in this request too.
            Me.AuthHeader = AuthHeader
            Me.ProjectUniqueId = ProjectUniqueId
            Me.BuildingIdNum = BuildingIdNum
            Me.StartFloor = StartFloor
            Me.StartLocation = StartLocation
            Me.EndFloor = EndFloor
            Me.EndLocation = EndLocation
            Me.DoReturnOffsetNodes = DoReturnOffsetNodes
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetPathResponse", WrapperNamespace:="http://api.synoria.com", IsWrapped:=true)>  _
    Public Class GetPathResponse
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=0)>  _
        Public GetPathResult() As Object
        
        ''' <summary>
        ''' Leaves GetPathResult as Nothing; a response built this way carries no result until the
        ''' field is assigned.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' GetPathResult is an Object array, so the element types aren't fixed by this contract;
        ''' callers must test and cast each element before use.
        ''' </summary>
        Public Sub New(ByVal GetPathResult() As Object)
            MyBase.New
            ' Stores the caller's array itself, so later changes to that array are visible through
            ' GetPathResult.
            Me.GetPathResult = GetPathResult
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetMapImageByName", WrapperNamespace:="http://api.synoria.com", IsWrapped:=true)>  _
    Public Class GetMapImageByNameRequest
        
        '''<remarks/>
        <System.ServiceModel.MessageHeaderAttribute([Namespace]:="http://api.synoria.com")>  _
        Public AuthHeader As AuthHeader
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=0)>  _
        Public ProjectUniqueId As String
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=1)>  _
        Public MapImageName As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Uses the same layout as GetPathRequest: AuthHeader is sent in the SOAP header, and
        ''' ProjectUniqueId then MapImageName are sent inside a GetMapImageByName wrapper, with
        ''' parameters shadowing fields as before.
        ''' </summary>
        Public Sub New(ByVal AuthHeader As AuthHeader, ByVal ProjectUniqueId As String, ByVal MapImageName As String)
            MyBase.New
            Me.AuthHeader = AuthHeader
            Me.ProjectUniqueId = ProjectUniqueId
            Me.MapImageName = MapImageName
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetMapImageByNameResponse", WrapperNamespace:="http://api.synoria.com", IsWrapped:=true)>  _
    Public Class GetMapImageByNameResponse
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public GetMapImageByNameResult() As Byte
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The image arrives as base64 text in the body and is turned back into these bytes. A
        ''' Nothing array means the response had no result element.
        ''' </summary>
        Public Sub New(ByVal GetMapImageByNameResult() As Byte)
            MyBase.New
            Me.GetMapImageByNameResult = GetMapImageByNameResult
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetMultiFloorImage", WrapperNamespace:="http://api.synoria.com", IsWrapped:=true)>  _
    Public Class GetMultiFloorImageRequest
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=0)>  _
        Public ProjectUniqueId As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Unlike the other two requests, this contract has no AuthHeader member, so the message
        ''' carries only ProjectUniqueId in its body and no header from this class.
        ''' </summary>
        Public Sub New(ByVal ProjectUniqueId As String)
            MyBase.New
            Me.ProjectUniqueId = ProjectUniqueId
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetMultiFloorImageResponse", WrapperNamespace:="http://api.synoria.com", IsWrapped:=true)>  _
    Public Class GetMultiFloorImageResponse
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://api.synoria.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public GetMultiFloorImageResult() As Byte
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal GetMultiFloorImageResult() As Byte)
            MyBase.New
            ' Keeps the byte array by reference; with Nothing, the result element is simply absent
            ' from the message.
            Me.GetMultiFloorImageResult = GetMultiFloorImageResult
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class ConnectionTestCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The raw results array handed over when the asynchronous call completed; only element 0
        ''' is ever read.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' exception, cancelled and userState go to AsyncCompletedEventArgs, which exposes them as
        ''' Error, Cancelled and UserState; results is kept separately for Result.
        ''' </summary>
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' RaiseExceptionIfNecessary throws a TargetInvocationException wrapping Error when
                ' one is set, or an InvalidOperationException when Cancelled is True. Check Error
                ' and Cancelled before reading Result.
                Me.RaiseExceptionIfNecessary
                ' With Option Strict Off, CType uses the VB runtime conversion: a Nothing element
                ' gives False and a string such as "True" converts to True. A Nothing or empty
                ' results array throws before any conversion happens.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class AA_ContextCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Same storage as in ConnectionTestCompletedEventArgs: the array is kept by reference,
            ' and the base class records the error, cancellation and user state.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String()
            Get
                Me.RaiseExceptionIfNecessary
                ' Casting to String() does not convert. Element 0 must already be a String array,
                ' or Nothing, which is returned as Nothing; anything else throws
                ' InvalidCastException.
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class GetPathCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' The results array is kept as passed; Result is not computed here, so an ill-typed
            ' element only surfaces when Result is read.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Object()
            Get
                Me.RaiseExceptionIfNecessary
                ' Because of array covariance, a String() in element 0 also passes this cast to
                ' Object(). Writing a non-string into the returned array would then throw
                ' ArrayTypeMismatchException.
                Return CType(Me.results(0),Object())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class GetMultiFloorNodeYOffsetsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String()
            Get
                ' Result is evaluated on every read: the error check and the cast run each time,
                ' so reading it twice after a failed call throws twice.
                Me.RaiseExceptionIfNecessary
                ' Element 0 must be a String array or Nothing; a list or an Object array holding
                ' strings does not pass this cast.
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class GetProjectOwnerStatusCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Under Option Strict Off, CType to String converts non-string values to text, so
                ' an Integer 5 in element 0 comes back as "5" instead of throwing; Nothing stays
                ' Nothing.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class GetProjectNameFromUniqueIDCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Same conversion rules as GetProjectOwnerStatusCompletedEventArgs: a Nothing
                ' element yields Nothing, and other values are turned into their text.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class GetMapImageByNameCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                ' Returns the very Byte array held in results, not a copy, so changes made by one
                ' reader are seen by every later read of Result.
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class GetDestinationsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String()
            Get
                Me.RaiseExceptionIfNecessary
                ' A String array is required here, unlike the string-valued Result of
                ' GetGroupedDestinationsAndPoiCompletedEventArgs; mixing up the two leads to
                ' InvalidCastException.
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class GetGroupedDestinationsAndPoiCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' The single String result passes through the runtime conversion, so an empty
                ' string and Nothing both come back as they were stored.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class GetMapImageUrlsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Same guarded read as the other result types: the error or cancellation check
                ' runs first, then element 0 is converted to String.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class GetPoiImagesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As ImageEx()
            Get
                Me.RaiseExceptionIfNecessary
                ' Element 0 must be an ImageEx array, or an array of a class derived from ImageEx.
                ' An Object array whose items are all ImageEx still fails this cast with
                ' InvalidCastException.
                Return CType(Me.results(0),ImageEx())
            End Get
        End Property
    End Class
    
End Namespace

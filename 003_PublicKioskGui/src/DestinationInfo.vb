' Holds one map destination: its coordinates, name, floor and descriptive fields, plus names
' derived for display and search. Description is stored base64-decoded when the incoming text is
' valid base64, and it is trimmed on read. FloorName looks the floor label up in
' GlobalVars.MapImages, so those images must be loaded before it returns anything. Equals, the =
' and <> operators and DestinationInfoEqualityComparer all treat two destinations as the same when
' name, x, y and FloorNumber match.
Imports System.Threading

Public Class DestinationInfo
    ''' <summary>
    ''' The coordinates are kept as text and equality compares that text, so "10" and "10.0" count
    ''' as different positions.
    ''' </summary>
    Public Property x As String = "" 'X coordinate
    Public Property y As String = "" 'Y coordinate
    Public Property name As String = "" 'Name
    Public Property isDestination As Boolean = False
    Public Property visible As Boolean = True
    Public Property ParentType As String = ""
    Public Property BuildingID As String = ""
    Public Property FloorNumber As String = ""
    Public Property MyType As String = "DestinationInfo"
    Public Property GroupName As String = ""
    ''' <summary>
    ''' The setter decodes and the getter trims; plain text that is not base64 is stored unchanged.
    ''' </summary>
    Public Property Description As String
        Get
            Return _Description.Trim
        End Get
        Set(value As String)
            _Description = base64_decode(value)
        End Set
    End Property
    Private _Description As String = ""
    Public Property Category As String = ""
    Public Property IsKiosk As Boolean = False
    Public Property IsAltDestName As Boolean = False
    Public Property IsAccessible As Boolean = False
    Public Property Path As PathInfo = Nothing
    ''' <summary>
    ''' Parses FloorNumber as a Double and returns the FloorName of the first MapImage on that
    ''' floor, e.g. "2" matches an image whose FloorNumber is 2. It returns an empty string when no
    ''' images are loaded or none match.
    ''' </summary>
    Public ReadOnly Property FloorName As String
        Get
            Dim rv As String = ""
            If Not IsNothing(GlobalVars.MapImages) AndAlso GlobalVars.MapImages.Count > 0 Then
                Dim mn As Double = CDbl(FloorNumber)
                Dim c As MapImage = GlobalVars.MapImages.Where(Function(mi) mi.FloorNumber = mn).FirstOrDefault
                If Not IsNothing(c) Then
                    rv = c.FloorName
                End If
            End If
            Return rv
        End Get
    End Property
    Public ReadOnly Property CleanName() As String
        Get
            Return Me.Name.Trim
        End Get
    End Property

    Public ReadOnly Property CleanDescription() As String
        Get
            If Not Thread.CurrentThread.CurrentCulture.Name = "es-MX" Then
                Return Description
            End If
            Return description
        End Get
    End Property

    ''' <summary>
    ''' Combines the trimmed name with the floor label, e.g. " Cafe " on floor "Level 2" becomes
    ''' "Cafe   (Level 2)". When no floor matches, the parentheses stay empty.
    ''' </summary>
    Public ReadOnly Property KioskSelectorName As String
        Get
            Dim rv As String = ""
            rv = Me.Name.Trim
            rv &= "   (" & FloorName & ")"
            Return rv
        End Get
    End Property

    Public ReadOnly Property SearchName As String
        Get
            Return GlobalVars.RemoveDiacritics(CleanName)
        End Get
    End Property

    Public ReadOnly Property SearchDescription As String
        Get
            Return GlobalVars.RemoveDiacritics(CleanDescription)
        End Get
    End Property

    ''' <summary>
    ''' The parameterless constructor leaves every string empty and visible True.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Sub New(ByVal PositionX As Double, ByVal PositionY As Double)
        Me.x = PositionX ' X
        Me.y = PositionY ' Y
    End Sub

    ''' <summary>
    ''' Returns the UTF-8 text of a base64 string. Null or empty input, text that
    ''' GlobalVars.IsBase64String rejects, or any decode error returns the input unchanged.
    ''' </summary>
    Public Function base64_decode(ByVal input As String) As String
        Try
            If String.IsNullOrEmpty(input) Then Return input
            If Not GlobalVars.IsBase64String(input) Then Return input
            Dim encoded_string As Byte() = Convert.FromBase64String(input)
            Dim decoded_string As String = Text.Encoding.UTF8.GetString(encoded_string)
            Return decoded_string
        Catch ex As Exception
            Return input
        End Try
    End Function

    ''' <summary>
    ''' Description is added only when it is not empty, e.g. "Lobby -- Floor #1 -- IsAltDestName =
    ''' False".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return name & IIf(String.IsNullOrEmpty(Description), "", " -- " & Description) & " -- Floor #" & FloorNumber & " -- IsAltDestName = " & IsAltDestName
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If IsNothing(obj) Then Return False
        Return TypeOf obj Is DestinationInfo AndAlso Me = DirectCast(obj, DestinationInfo)
    End Function

    ''' <summary>
    ''' Two Nothing values are equal and a single Nothing is unequal. Otherwise only name, x, y and
    ''' FloorNumber are compared, so Description, Category and the flags are ignored.
    ''' </summary>
    Public Shared Operator =(ByVal obj1 As DestinationInfo, ByVal obj2 As DestinationInfo) As Boolean
        If IsNothing(obj1) Then
            If IsNothing(obj2) Then
                Return True
            End If
            Return False
        End If
        If IsNothing(obj2) Then
            If IsNothing(obj1) Then
                Return True
            End If
            Return False
        End If

        If obj1.name = obj2.name AndAlso
            obj1.x = obj2.x AndAlso
            obj1.y = obj2.y AndAlso
            obj1.FloorNumber = obj2.FloorNumber Then
            Return True
        Else
            Return False
        End If
    End Operator
    ''' <summary>
    ''' This operator is the exact negation of =, comparing the same four fields.
    ''' </summary>
    Public Shared Operator <>(ByVal obj1 As DestinationInfo, ByVal obj2 As DestinationInfo) As Boolean
        If IsNothing(obj1) AndAlso IsNothing(obj2) Then Return False
        If IsNothing(obj1) AndAlso Not IsNothing(obj2) Then Return True
        If Not IsNothing(obj1) AndAlso IsNothing(obj2) Then Return True
        If obj1.name = obj2.name AndAlso
            obj1.x = obj2.x AndAlso
            obj1.y = obj2.y AndAlso
            obj1.FloorNumber = obj2.FloorNumber Then
            Return False
        Else
            Return True
        End If
    End Operator

End Class

Class DestinationInfoEqualityComparer
    Implements IEqualityComparer(Of DestinationInfo)

    ''' <summary>
    ''' Delegates to DestinationInfo.Equals, so a Nothing d2 gives False.
    ''' </summary>
    Public Overloads Function Equals(d1 As DestinationInfo, d2 As DestinationInfo) As Boolean Implements IEqualityComparer(Of DestinationInfo).Equals
        If d1.Equals(d2) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Hashes the same four fields joined into one string, so equal destinations always hash alike.
    ''' The join can also collide, e.g. name "A1" with x "" and name "A" with x "1", and Equals then
    ''' tells them apart.
    ''' </summary>
    Public Overloads Function GetHashCode(di As DestinationInfo) As Integer Implements IEqualityComparer(Of DestinationInfo).GetHashCode
        Return (di.name & di.x & di.y & di.FloorNumber).GetHashCode
    End Function
End Class

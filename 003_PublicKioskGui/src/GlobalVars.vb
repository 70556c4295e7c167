Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Threading

''' <summary>
''' Module fields form one shared copy for the whole process.
''' </summary>
Public Module GlobalVars

    ''' <summary>
    ''' The destinations the grid shows (after a search), and all the project's destinations but the start.
    ''' </summary>
    Public Destinations As New List(Of DestinationInfo)()
    Public Destinations_Full As New List(Of DestinationInfo)()

    ''' <summary>
    ''' The floor maps, highest floor first once loaded.
    ''' </summary>
    Public MapImages As New List(Of MapImage)()

    ''' <summary>
    ''' Each floor's Y offset in the stacked maps.
    ''' </summary>
    Public FloorYOffsets As New List(Of FloorOffset)()

    Public PathLineStroke As Color = Colors.Red
    Public PathLineFill As Color = Colors.White

    ''' <summary>
    ''' Stacks the floors as the map panel does, in MapImages order: each floor's offset is the height of the floors
    ''' above it. Floors of 800 and 600 units high give offsets 0 and 800.
    ''' </summary>
    Public Sub GetOffsetsList()
        Dim offsets As New List(Of FloorOffset)()
        Dim top As Double = 0
        For Each mi As MapImage In MapImages
            Dim height As Double = If(IsNothing(mi.bitImg), 0, mi.bitImg.Height)
            Dim width As Double = If(IsNothing(mi.bitImg), 0, mi.bitImg.Width)
            offsets.Add(New FloorOffset With {.FloorNumber = mi.FloorNumber, .offset = top, .Bounds = New Rect(0, top, width, height)})
            top += height
        Next
        FloorYOffsets = offsets
    End Sub

    ''' <summary>
    ''' Whether the operator has picked where this kiosk stands.
    ''' </summary>
    Public Function IsKioskSettingSet() As Boolean
        Return Not String.IsNullOrEmpty(My.Settings.KioskLocation)
    End Function

    ''' <summary>
    ''' Lets the operator pick the kiosk's own location among the project's kiosk destinations.
    ''' </summary>
    Public Sub setKiosk()
        Dim kiosks As List(Of DestinationInfo) = ApiVars.Groups.SelectMany(Function(dg) dg.Dests).Where(Function(di) di.IsKiosk) _
            .Distinct(New DestinationInfoEqualityComparer).OrderBy(Function(di) di.name).ToList()
        KioskGUI.Instance.ShowKioskSelector(kiosks)
    End Sub

    ''' <summary>
    ''' "Café Zoë" gives "Cafe Zoe".
    ''' </summary>
    Public Function RemoveDiacritics(ByVal text As String) As String
        Dim sb As New StringBuilder()
        For Each c As Char In If(text, "").Normalize(NormalizationForm.FormD)
            If CharUnicodeInfo.GetUnicodeCategory(c) <> UnicodeCategory.NonSpacingMark Then sb.Append(c)
        Next
        Return sb.ToString().Normalize(NormalizationForm.FormC)
    End Function

    Public Function IsBase64String(ByVal s As String) As Boolean
        s = s.Trim()
        Return s.Length Mod 4 = 0 AndAlso Regex.IsMatch(s, "^[a-zA-Z0-9\+/]*={0,2}$")
    End Function

    ''' <summary>
    ''' Lets the dispatcher run what is queued (layout and rendering) before going on.
    ''' </summary>
    Public Sub DoEvents()
        Dispatcher.CurrentDispatcher.Invoke(DispatcherPriority.Background, New Action(Sub()
                                                                                      End Sub))
    End Sub
End Module

Imports System.Windows.Media.Imaging

''' <summary>
''' One floor's map, as GetMapImageUrls lists it, with the bitmap downloaded from Url.
''' </summary>
Public Class MapImage
    Public Property FloorNumber As Integer = 0
    Public Property FloorName As String = ""
    Public Property Url As String = ""
    Public Property bitImg As BitmapImage = Nothing
End Class

' Holds a floor number together with its offset and bounds rectangle.
Imports System.Windows
Imports System.ServiceModel
Imports System.Runtime.Serialization.Json

Public Class FloorOffset
    Public Property FloorNumber As Integer = 0
    Public Property offset As Double = 0
    Public Property Bounds As Rect
End Class

''' <summary>
''' A named list of destinations.
''' </summary>
Public Class DestinationGroup
    Public Property Name As String
    Public Property Dests As List(Of DestinationInfo)

    Public Sub New(ByVal Name As String, ByVal Dests As List(Of DestinationInfo))
        Me.Name = Name
        Me.Dests = Dests
    End Sub
End Class

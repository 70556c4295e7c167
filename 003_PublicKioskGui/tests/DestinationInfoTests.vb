''' <summary>
''' The rules the destination lists rest on. (ApiHelper, which fills the lists, names WPF types, which Mono lacks.)
''' </summary>
Public Class DestinationInfoTests
    <Fact>
    Public Sub ADestinationInTwoGroupsIsListedOnceInAllDestinations()
        ' ApiHelper stamps each group's name on its destinations before it merges them into "All Destinations".
        Dim inFood As New DestinationInfo With {.name = "Cafeteria", .x = "500", .y = "500", .FloorNumber = "1", .GroupName = "Food"}
        Dim inServices As New DestinationInfo With {.name = "Cafeteria", .x = "500", .y = "500", .FloorNumber = "1", .GroupName = "Services"}

        Assert.Same(inFood, Assert.Single({inFood, inServices}.Distinct(New DestinationInfoEqualityComparer)))
    End Sub
End Class

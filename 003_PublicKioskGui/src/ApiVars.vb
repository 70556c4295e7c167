''' <summary>
''' Holds shared state readable anywhere in the program: project identity, starting and ending
''' destinations, destination groups and path end names, each starting empty or Nothing.
''' </summary>
Public Module ApiVars

    Public ProjectUniqueId As String = ""
    Public ProjectName As String = ""

    Public StartingDestName As String = ""
    Public StartingDestNameOverride As String = ""
    Public StartingDestCoords As String = ""

    Public StartingDest As DestinationInfo = Nothing
    Public EndingDest As DestinationInfo = Nothing
    Public Groups As New List(Of DestinationGroup)()
    Public GetPathEndDestNames As New List(Of String)()
End Module

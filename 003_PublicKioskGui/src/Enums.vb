''' <summary>
''' Defines named integer constants for column sizing, show or hide state, navigator placement
''' relative to the map, Windows operating system editions and user account levels.
''' </summary>
Public Enum ColumnWidthMode
    Auto = 0
    SizeToCells = 1
    SizeToHeader = 2
    Proportional = 3
End Enum

Public Enum FriendlyVisibilityNames
    Show = 0
    ''' <summary>
    ''' No member of this enum has the value 1.
    ''' </summary>
    Hide = 2
End Enum

Public Enum NavigatorDisplayOption
    Hidden = 0
    OverMap = 1
    BesideMap = 2
End Enum

Public Enum OSType
    Other = 0
    WinXP = 1
    WinVista = 2
    Win7 = 3
    Win8 = 4
    WinServ2003 = 5
    WinServ2003R2 = 6
    WinHomeServer = 7
    WinServ2008 = 8
    WinServ2008R2 = 9
    WinServ2012 = 10
End Enum

Public Enum UserAccountTypes
    Trial = 0
    Limited = 1
    Full = 2
    Free = 3
End Enum

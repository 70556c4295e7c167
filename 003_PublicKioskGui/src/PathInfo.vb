''' <summary>
''' The path a destination record may carry; nothing in the kiosk reads its contents.
''' </summary>
Public Class PathInfo
End Class

''' <summary>
''' Declares UserControl1 with no fields, methods or handlers of its own.
''' </summary>
Public Class UserControl1
End Class

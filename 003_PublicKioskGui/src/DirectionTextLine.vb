''' <summary>
''' One line of the directions list. A String converts to it, so direction texts can be added as they are.
''' </summary>
Public Class DirectionTextLine
    Public Property Text As String

    Public Sub New(ByVal Text As String)
        Me.Text = Text
    End Sub

    Public Shared Widening Operator CType(ByVal Text As String) As DirectionTextLine
        Return New DirectionTextLine(Text)
    End Operator

    Public Overrides Function ToString() As String
        Return Text
    End Function
End Class

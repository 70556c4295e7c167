' An on-screen keyboard control that builds a text string in the Result dependency property from
' button presses and raises OnSubmit with that string when the return key is pressed. Every key
' goes through one click handler that dispatches on the button's CommandParameter: CLR, BACK and
' RETURN clear, shorten or submit Result, ALT and CTRL do nothing, and any other key appends its
' displayed Content. Letter case is switched by rewriting the Content of single-letter buttons in
' the rows of AlfaKeyboard, so the appended text follows the case shown. Reset and any change of
' ShowNumericKeyboard both uncheck the shift toggles.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Public Class OskControl

    Public Event OnSubmit As OnSubmitEventHandler
    Public Delegate Sub OnSubmitEventHandler(Query As String)

    Public Shared ShowNumericKeyboardProperty As DependencyProperty = DependencyProperty.Register("ShowNumericKeyboard", GetType(Boolean), _
                                                              GetType(OskControl), New UIPropertyMetadata(False, AddressOf ShowNumericKeyboard_Changed))

    ''' <summary>
    ''' Runs on every change of ShowNumericKeyboard and unchecks both shift toggles, so switching
    ''' between layouts starts unshifted.
    ''' </summary>
    Private Shared Sub ShowNumericKeyboard_Changed(o As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim x = DirectCast(o, OskControl)
        x.NumShift.IsChecked = False
        x.AbcShift.IsChecked = False
    End Sub

    <Category("Common")> _
    Public Property ShowNumericKeyboard() As Boolean
        Get
            Return DirectCast(GetValue(ShowNumericKeyboardProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            SetValue(ShowNumericKeyboardProperty, value)
        End Set
    End Property

    Public Shared ResultProperty As DependencyProperty = DependencyProperty.Register("Result", GetType(String), _
                                                                                 GetType(OskControl), New UIPropertyMetadata(String.Empty))

    <Category("Common")> _
    Public Property Result() As String
        Get
            Return DirectCast(GetValue(ResultProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(ResultProperty, value)
        End Set
    End Property

    Public Shared EnterBtnTextProperty As DependencyProperty = DependencyProperty.Register("EnterBtnText", GetType(String), _
                                                                             GetType(OskControl), New UIPropertyMetadata("Return"))

    <Category("Common")> _
    Public Property EnterBtnText() As String
        Get
            Return DirectCast(GetValue(EnterBtnTextProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(EnterBtnTextProperty, value)
        End Set
    End Property

    Public Shared ShiftCheckedProperty As DependencyProperty = DependencyProperty.Register("ShiftChecked", GetType(Boolean), _
                                                                                                GetType(OskControl), New UIPropertyMetadata(False))

    <Category("Common")> _
    Public Property ShiftChecked() As Boolean
        Get
            Return DirectCast(GetValue(ShiftCheckedProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            SetValue(ShiftCheckedProperty, value)
        End Set
    End Property

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Result = ""
        ' Lowers the letter labels whatever case the markup gives them, so the keyboard always
        ' opens in lower case.
        CapsLockOff()
    End Sub

    ''' <summary>
    ''' Only buttons that are direct children of a Grid row directly inside AlfaKeyboard are
    ''' touched, and only when the label is exactly one letter A to Z: "Q" becomes "q", while
    ''' "Return" or "1" stay as they are.
    ''' </summary>
    Private Sub CapsLockOff()
        Dim r As New Regex("[A-Z]")

        For Each item As UIElement In AlfaKeyboard.Children
            Dim rw As Grid = TryCast(item, Grid)
            If rw IsNot Nothing Then

                For Each uie As UIElement In rw.Children
                    Dim b As Button = TryCast(uie, Button)
                    If b IsNot Nothing Then
                        If b.Content.ToString.Length = 1 AndAlso r.Match(b.Content.ToString).Success Then
                            b.Content = b.Content.ToString.ToLower
                        End If
                    End If
                Next

            End If

        Next
    End Sub

    ''' <summary>
    ''' Mirror of CapsLockOff with the same row and single-letter rules, so "q" becomes "Q".
    ''' </summary>
    Private Sub CapsLockOn()
        Dim r As New Regex("[a-z]")

        For Each item As UIElement In AlfaKeyboard.Children
            Dim rw As Grid = TryCast(item, Grid)
            If rw IsNot Nothing Then

                For Each uie As UIElement In rw.Children
                    Dim b As Button = TryCast(uie, Button)
                    If b IsNot Nothing Then
                        If b.Content.ToString.Length = 1 AndAlso r.Match(b.Content.ToString).Success Then
                            b.Content = b.Content.ToString.ToUpper
                        End If
                    End If
                Next

            End If

        Next
    End Sub

    Private Sub button_Click(sender As Object, e As RoutedEventArgs)
        Dim b As Button = TryCast(sender, Button)

        If b IsNot Nothing Then
            ' Every key button needs a CommandParameter, because the dispatch reads it before
            ' anything else.
            Select Case b.CommandParameter.ToString
                ' ALT and CTRL are matched here only so their labels never reach the Else branch
                ' and get appended.
                Case "ALT"

                Case "CTRL"

                Case "CLR"
                    Result = String.Empty

                Case "RETURN"
                    RaiseEvent OnSubmit(Result)

                Case "BACK"

                    ' Skips an empty Result; otherwise drops the last character, so "abc" becomes
                    ' "ab".
                    If Result.Length > 0 Then
                        Result = Result.Remove(Result.Length - 1)
                    End If

                Case Else
                    ' Appends the label as currently shown, so after CapsLockOn the Q key adds "Q"
                    ' rather than "q".
                    Result &= b.Content.ToString

            End Select
        End If

    End Sub

    Private Sub Shift_Checked(sender As Object, e As RoutedEventArgs)
        ' sender is typed as Object, so Name is resolved late at run time; only the AbcShift
        ' toggle changes letter case, and NumShift events do nothing here.
        If sender.Name = "AbcShift" Then CapsLockOn()
    End Sub

    Private Sub Shift_Unchecked(sender As Object, e As RoutedEventArgs)
        If sender.Name = "AbcShift" Then CapsLockOff()
    End Sub

    ''' <summary>
    ''' Returns the control to its starting state: lower-case letters, an empty Result and both
    ''' shift toggles unchecked.
    ''' </summary>
    Public Sub Reset()
        CapsLockOff()
        Result = String.Empty
        NumShift.IsChecked = False
        AbcShift.IsChecked = False
    End Sub

End Class

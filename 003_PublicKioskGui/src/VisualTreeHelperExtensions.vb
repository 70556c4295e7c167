Imports System.Runtime.CompilerServices
Imports System.Windows

Public Module VisualTreeHelperExtensions
    ''' <summary>
    ''' The nearest visual ancestor of type T, or Nothing.
    ''' </summary>
    <Extension()>
    Public Function FindAncestor(Of T As DependencyObject)(ByVal dependencyObject As DependencyObject) As T
        ' The search begins at the parent, so the element itself is never returned even when it is
        ' a T.
        Dim parent As DependencyObject = VisualTreeHelper.GetParent(dependencyObject)
        While Not IsNothing(parent) AndAlso Not TypeOf parent Is T
            parent = VisualTreeHelper.GetParent(parent)
        End While
        ' The loop stops at the first T or past the root, where the parent is Nothing and the cast
        ' returns Nothing.
        Return CType(parent, T)
    End Function
End Module

' WPF value converters that bindings use to turn enum, Boolean, Visibility, Double and
' list-position values into visibility, grid and column widths, brushes and row numbers. Each
' class stands alone and shares no state with the others. A converter's settable properties are
' set in markup and read on every Convert call. Most converters are one-way: their ConvertBack
' throws, so they work only in OneWay bindings. The row converters take a visual element as the
' bound value and ask its parent list for the element's position.
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Globalization
Imports Microsoft.Expression.Shapes

''' <summary>
''' Works in both directions by checking the incoming type. A FriendlyVisibilityNames value becomes
''' a Visibility; anything else is cast to Visibility and becomes Show or Hide.
''' </summary>
Public Class FriendlyVisibilityNamesToVisibilityConverter
    Implements IValueConverter
    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If TypeOf value Is FriendlyVisibilityNames Then
            Dim visVal = CType(value, FriendlyVisibilityNames)
            ' Only Hide collapses the element; every other FriendlyVisibilityNames value shows it.
            If visVal = FriendlyVisibilityNames.Hide Then
                Return Windows.Visibility.Collapsed
            Else
                Return Windows.Visibility.Visible
            End If
        Else
            Dim visVal = CType(value, Windows.Visibility)
            ' Only Visible maps to Show, while Hidden and Collapsed both map to Hide. A round trip
            ' that starts from Hidden therefore comes back as Collapsed.
            If visVal = Windows.Visibility.Visible Then
                Return FriendlyVisibilityNames.Show
            Else
                Return FriendlyVisibilityNames.Hide
            End If
        End If
    End Function

    ''' <summary>
    ''' ConvertBack uses the same mapping as Convert, so the binding converts correctly whichever
    ''' end is the source.
    ''' </summary>
    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        If TypeOf value Is FriendlyVisibilityNames Then
            Dim visVal = CType(value, FriendlyVisibilityNames)
            If visVal = FriendlyVisibilityNames.Hide Then
                Return Windows.Visibility.Collapsed
            Else
                Return Windows.Visibility.Visible
            End If
        Else
            Dim visVal = CType(value, Windows.Visibility)
            If visVal = Windows.Visibility.Visible Then
                Return FriendlyVisibilityNames.Show
            Else
                Return FriendlyVisibilityNames.Hide
            End If
        End If
    End Function
End Class

''' <summary>
''' Gives a one-based row number for a ListViewItem bound as the value, e.g. the container at index
''' 2 shows 3. Any value that is not a ListViewItem yields 0.
''' </summary>
Public Class OrdinalConverter
    Implements IValueConverter
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim item As ListViewItem = TryCast(value, ListViewItem)

        Dim index = 0

        If item IsNot Nothing Then
            Dim listView = TryCast(ItemsControl.ItemsControlFromItemContainer(item), ListView)
            ' IndexFromContainer is zero-based and returns -1 for a container the generator does
            ' not own, which then shows as 0.
            index = listView.ItemContainerGenerator.IndexFromContainer(item) + 1
        End If

        Return index
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New InvalidOperationException()
    End Function
End Class

''' <summary>
''' Alternates row backgrounds by container position: even indexes, starting with the first row at
''' 0, get Color1 and odd ones get Color2. Both brushes can be replaced in markup.
''' </summary>
Public NotInheritable Class BackgroundConvertor
    Implements IValueConverter

    Public Property Color1() As Brush = Brushes.LightBlue
    Public Property Color2() As Brush = Brushes.White

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' DirectCast throws for any value that is not a ListViewItem, so the binding must pass the
        ' item container itself.
        Dim item As ListViewItem = DirectCast(value, ListViewItem)
        Dim listView As ListView = TryCast(ItemsControl.ItemsControlFromItemContainer(item), ListView)
        Dim index As Integer = listView.ItemContainerGenerator.IndexFromContainer(item)
        If index Mod 2 = 0 Then
            Return Color1
        Else
            Return Color2
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotSupportedException()
    End Function
End Class

''' <summary>
''' Numbers a ListBox row by finding the ListBox above the bound element and locating the element's
''' DataContext among its Items. It returns a one-based Integer? or Nothing.
''' </summary>
Public Class ListBoxItemIndexConverter
    Implements IValueConverter
    Private Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' Find Listbox for the ListBoxItem
        Dim index? As Integer = Nothing

        If Not IsNothing(value) Then
            ' When no enclosing ListBox is found, the result stays Nothing.
            Dim listBox As ListBox = VisualTreeHelperExtensions.FindAncestor(Of ListBox)(value)

            ' DataContext is read late-bound on the Object value, so the element must expose that
            ' property. IndexOf gives -1 when the data item is not in Items, which becomes
            ' Nothing; otherwise index 0 shows as 1.
            If Not IsNothing(listBox) Then
                ' Get index of data item from ItemsSource
                index = listBox.Items.IndexOf(value.DataContext)

                ' Eliminate items not visible
                index = IIf(index < 0, Nothing, index + 1)
            End If
        End If

        Return index
    End Function

    Private Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function
End Class

''' <summary>
''' Shows the element only when the value is True; False and Nothing both collapse it.
''' </summary>
Class OSK_BoolToVisibilityConverter
    Implements IValueConverter

    Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' Return Visibility from bool value
        Dim result As Boolean? = CType(value, Boolean?) = True
        ' Comparing a Nothing Boolean? to True gives Nothing, and If treats that as False, so a
        ' null binding value collapses the element.
        If result Then
            Return Visibility.Visible
        End If
        Return Visibility.Collapsed
    End Function

    Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function
End Class

''' <summary>
''' Turns a Visibility into a row or column size. Collapsed gives WidthWhenNotVisible (0 pixels by
''' default), while Visible and Hidden both give WidthWhenVisible (1* by default), so a Hidden
''' element keeps its space.
''' </summary>
Class VisibilityToGridLengthConverter
    Implements IValueConverter

    ''' <summary>
    ''' Both sizes are settable in markup, so a visible element can also get a fixed or Auto size
    ''' instead of one star.
    ''' </summary>
    Public Property WidthWhenVisible As New GridLength(1, GridUnitType.Star)
    Public Property WidthWhenNotVisible As New GridLength(0, GridUnitType.Pixel)
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' DirectCast needs a boxed Visibility; a value of any other type throws here.
        If DirectCast(value, Windows.Visibility) = Windows.Visibility.Collapsed Then
            Return WidthWhenNotVisible
        ElseIf DirectCast(value, Windows.Visibility) = Windows.Visibility.Hidden Then
            Return WidthWhenVisible
        Else
            Return WidthWhenVisible
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function
End Class
''' <summary>
''' Wraps a Double as a pixel GridLength, e.g. 250.0 becomes a 250-pixel row or column. The value
''' must be a boxed Double.
''' </summary>
Class DoubleToGridLengthConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim doubleValue = DirectCast(value, Double)
        Return New GridLength(doubleValue, GridUnitType.Pixel)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function
End Class
''' <summary>
''' Maps ColumnWidthMode to DataGrid column widths and back. Auto, SizeToCells and SizeToHeader map
''' to their DataGridLength counterparts, and any other mode becomes one star. Going back, any other
''' length, such as 2* or 150 pixels, returns Proportional.
''' </summary>
Class ColumnWidthModeToDataGridLengthConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim cwmValue = DirectCast(value, ColumnWidthMode)
        If cwmValue = ColumnWidthMode.Auto Then
            Return DataGridLength.Auto
        ElseIf cwmValue = ColumnWidthMode.SizeToCells Then
            Return DataGridLength.SizeToCells
        ElseIf cwmValue = ColumnWidthMode.SizeToHeader Then
            Return DataGridLength.SizeToHeader
        Else
            Return New DataGridLength(1, Windows.Controls.DataGridLengthUnitType.Star)
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Dim cwmValue As DataGridLength = CType(value, DataGridLength)
        ' DataGridLength equality compares both value and unit type, so only the exact static
        ' Auto, SizeToCells and SizeToHeader lengths match these branches.
        If cwmValue = DataGridLength.Auto Then
            Return ColumnWidthMode.Auto
        ElseIf cwmValue = DataGridLength.SizeToCells Then
            Return ColumnWidthMode.SizeToCells
        ElseIf cwmValue = DataGridLength.SizeToHeader Then
            Return ColumnWidthMode.SizeToHeader
        Else
            Return ColumnWidthMode.Proportional
        End If
    End Function
End Class

''' <summary>
''' Scales a Double by Multiplier, which defaults to 1 and is set in markup; e.g. 300 with
''' Multiplier 0.5 gives 150.
''' </summary>
Public Class MultiplyConverter
    Implements IValueConverter

    'default to 1
    Public Property Multiplier As Double = 1D

    Public Function Convert(ByVal value As Object,
                            ByVal targetType As Type,
                            ByVal parameter As Object,
                            ByVal culture As System.Globalization.CultureInfo) As Object _
                            Implements IValueConverter.Convert
        'simply multiply the given value by our multiplier value, 
        'and pass it back out of the convertor
        'be good to ensure that the type is double

        'set a sensible default, so that the next converter in the chain can work on it if needed
        'of course, it would be a problem if this was the last type in the chain ;)
        Dim returnVal As Double = 1D
        ' Only a boxed Double is scaled; an Integer, a string or Nothing returns 1 whatever
        ' Multiplier is.
        If TypeOf (value) Is Double Then
            returnVal = CDbl(value) * Me.Multiplier
        End If
        Return returnVal
    End Function

    Public Function ConvertBack(ByVal value As Object,
                                ByVal targetType As Type,
                                ByVal parameter As Object,
                                ByVal culture As System.Globalization.CultureInfo) As Object _
                                Implements IValueConverter.ConvertBack
        Throw New Exception("Not implemented")
    End Function

End Class

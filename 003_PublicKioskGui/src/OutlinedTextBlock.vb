Imports System.Globalization
Imports System.Windows
Imports System.Windows.Documents

''' <summary>
''' Text drawn in the inherited foreground with a white outline, so it stays readable over a map. Long text wraps.
''' </summary>
Public Class OutlinedTextBlock
    Inherits FrameworkElement

    ''' <summary>
    ''' Measuring never offers the text more than 300 units of width, so longer text wraps onto
    ''' further lines even when the parent gives more room.
    ''' </summary>
    Private Const MaxLineWidth As Double = 300
    ''' <summary>
    ''' The pen is centred on the glyph outlines, so half of it falls outside them; measuring adds
    ''' the full width and rendering shifts the text by half so the stroke is not clipped on any
    ''' side.
    ''' </summary>
    Private Const OutlineThickness As Double = 3

    ''' <summary>
    ''' A new Text both re-measures and redraws, and Text_Changed turns the change into the
    ''' TextChanged event.
    ''' </summary>
    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(OutlinedTextBlock),
        New FrameworkPropertyMetadata("", FrameworkPropertyMetadataOptions.AffectsMeasure Or FrameworkPropertyMetadataOptions.AffectsRender, AddressOf Text_Changed))
    ''' <summary>
    ''' Alignment only moves lines within the width already measured, so it needs a redraw but no
    ''' new measure.
    ''' </summary>
    Public Shared ReadOnly TextAlignmentProperty As DependencyProperty = DependencyProperty.Register("TextAlignment", GetType(TextAlignment), GetType(OutlinedTextBlock),
        New FrameworkPropertyMetadata(TextAlignment.Left, FrameworkPropertyMetadataOptions.AffectsRender))

    Public Event TextChanged As EventHandler

    Public Property Text As String
        Get
            Return CType(GetValue(TextProperty), String)
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
        End Set
    End Property

    Public Property TextAlignment As TextAlignment
        Get
            Return CType(GetValue(TextAlignmentProperty), TextAlignment)
        End Get
        Set(value As TextAlignment)
            SetValue(TextAlignmentProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The property callback is shared, so it casts the owner back to the instance whose Text
    ''' changed.
    ''' </summary>
    Private Shared Sub Text_Changed(o As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(o, OutlinedTextBlock).OnTextChanged()
    End Sub

    Private Sub OnTextChanged()
        RaiseEvent TextChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Font family, style, weight, stretch, size and brush come from the inherited TextElement
    ''' values, so the element follows the fonts set on its ancestors.
    ''' </summary>
    Private Function MakeText(ByVal width As Double) As FormattedText
        Dim ft As New FormattedText(If(Text, ""), CultureInfo.CurrentUICulture, FlowDirection,
            New Typeface(TextElement.GetFontFamily(Me), TextElement.GetFontStyle(Me), TextElement.GetFontWeight(Me), TextElement.GetFontStretch(Me)),
            TextElement.GetFontSize(Me), TextElement.GetForeground(Me), VisualTreeHelper.GetDpi(Me).PixelsPerDip)
        ' Keeps the wrap width at 1 or more, so a zero or negative width never reaches
        ' FormattedText.
        ft.MaxTextWidth = Math.Max(1, width)
        ft.TextAlignment = TextAlignment
        Return ft
    End Function

    Protected Overrides Function MeasureOverride(availableSize As Size) As Size
        ' An available width of 500 or infinity gives a wrap width of 300; text that then lays out
        ' 250 wide and 40 high asks for 253 by 43.
        Dim ft As FormattedText = MakeText(Math.Min(availableSize.Width, MaxLineWidth))
        Return New Size(ft.WidthIncludingTrailingWhitespace + OutlineThickness, ft.Height + OutlineThickness)
    End Function

    Protected Overrides Sub OnRender(drawingContext As DrawingContext)
        ' Removing the outline again gives the width the text was measured at: an ActualWidth of
        ' 253 wraps at 250, so the lines break as they did in MeasureOverride.
        Dim ft As FormattedText = MakeText(ActualWidth - OutlineThickness)
        Dim geometry As Geometry = ft.BuildGeometry(New Point(OutlineThickness / 2, OutlineThickness / 2))
        ' The white stroke is drawn first and the fill over it, so the fill covers the inner half
        ' of the stroke and only the outer half shows as the outline.
        drawingContext.DrawGeometry(Nothing, New Pen(Brushes.White, OutlineThickness), geometry)
        drawingContext.DrawGeometry(TextElement.GetForeground(Me), Nothing, geometry)
    End Sub
End Class

' A WPF user control that wraps a DataGrid of destinations with five columns and exposes
' dependency properties, so the host can set each column's visibility, order and width mode, plus
' thumb and header sizes. Each public property keeps its value in the dependency property system.
' Its shared change callback casts the sender back to the control and pushes the new value onto
' the matching column, so a column changes only when a value differs from the previous one. Width
' callbacks convert the mode through ColumnWidthModeToDataGridLength, then hide and reshow a
' visible column through its ShowCol property so the grid measures it again. Paging and Reset find
' the grid's inner ScrollViewer by walking the visual tree. A selection in the grid is handed to
' the shared KioskGUI instance once that instance has loaded.
Option Explicit On
Option Infer Off

Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Media

''' <summary>
''' DataGrid1 and the colFloor, colDest, colCat, colDept and colDesc fields come from the XAML half
''' of this class, and every change callback below uses them directly on the instance it receives.
''' </summary>
Public Class DestListControl

#Region " Dependency Properties "

    ''' <summary>
    ''' Registered with a default of -1.0 and a change callback. Like every property here, the
    ''' Category attribute only groups it in the designer's property grid.
    ''' </summary>
    Public Shared ScrollbarWidthProperty As DependencyProperty =
        DependencyProperty.Register("ScrollbarWidth", GetType(Double), GetType(DestListControl),
        New UIPropertyMetadata(-1.0R, AddressOf ScrollbarWidth_Changed))
    <System.ComponentModel.Category("Text")> _
    Public Property ScrollbarWidth() As Double
        Get
            Return CType(GetValue(ScrollbarWidthProperty), Double)
        End Get
        Set(ByVal value As Double)
            SetValue(ScrollbarWidthProperty, value)
        End Set
    End Property
    Private Shared Sub ScrollbarWidth_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
    End Sub

    ''' <summary>
    ''' No change callback is attached, so nothing in this class reacts to a new header size. The
    ''' value matters only to whatever reads it through the property system.
    ''' </summary>
    Public Shared HeaderFontSizeProperty As DependencyProperty =
        DependencyProperty.Register("HeaderFontSize", GetType(Double), GetType(DestListControl),
        New UIPropertyMetadata(12.0R))
    <System.ComponentModel.Category("Text")> _
    Public Property HeaderFontSize() As Double
        Get
            Return CType(GetValue(HeaderFontSizeProperty), Double)
        End Get
        Set(ByVal value As Double)
            SetValue(HeaderFontSizeProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Default 12.0. Two private sizes are derived from it in ThumbSize_Changed rather than set on
    ''' their own.
    ''' </summary>
    Public Shared ThumbSizeProperty As DependencyProperty =
        DependencyProperty.Register("ThumbSize", GetType(Double), GetType(DestListControl),
        New UIPropertyMetadata(12.0R, AddressOf ThumbSize_Changed))
    <System.ComponentModel.Category("Common")> _
    Public Property ThumbSize() As Double
        Get
            Return CType(GetValue(ThumbSizeProperty), Double)
        End Get
        Set(ByVal value As Double)
            SetValue(ThumbSizeProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Runs only when the effective value changes. If ThumbSize stays at its default of 12, this
    ''' never runs and the derived sizes keep their own defaults of 4 and 7. Setting ThumbSize to 30
    ''' gives a centre dot of 30 × 1/3 = 10 and a scrollbar thickness of 30 × 0.48333 = 14.5.
    ''' Setting it back to 12 then gives 4 and 5.8, not 7.
    ''' </summary>
    Private Shared Sub ThumbSize_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim m As DestListControl = CType(o, DestListControl)
        m.ThumbCenterDotSize = CDbl(e.NewValue * (1.0 / 3.0))
        m.ScrollbarThickness = CDbl(e.NewValue * 0.4833333333333333)
    End Sub

    ''' <summary>
    ''' Private, so outside code cannot set it. After the first ThumbSize change, ThumbSize_Changed
    ''' keeps it at one third of ThumbSize.
    ''' </summary>
    Private Shared ThumbCenterDotSizeProperty As DependencyProperty =
    DependencyProperty.Register("ThumbCenterDotSize", GetType(Double), GetType(DestListControl),
    New UIPropertyMetadata(4.0R))
    Private Property ThumbCenterDotSize() As Double
        Get
            Return CType(GetValue(ThumbCenterDotSizeProperty), Double)
        End Get
        Set(ByVal value As Double)
            SetValue(ThumbCenterDotSizeProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Also private, and written only by ThumbSize_Changed as ThumbSize × 0.48333 once ThumbSize
    ''' has moved off its default.
    ''' </summary>
    Private Shared ScrollbarThicknessProperty As DependencyProperty =
    DependencyProperty.Register("ScrollbarThickness", GetType(Double), GetType(DestListControl),
    New UIPropertyMetadata(7.0R))
    Private Property ScrollbarThickness() As Double
        Get
            Return CType(GetValue(ScrollbarThicknessProperty), Double)
        End Get
        Set(ByVal value As Double)
            SetValue(ScrollbarThicknessProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' All five ShowCol properties default to Visible, and their callbacks copy the value straight
    ''' onto the matching column. Until one is changed, each column keeps whatever visibility the
    ''' XAML gave it.
    ''' </summary>
    Public Shared ShowColFloorProperty As DependencyProperty =
        DependencyProperty.Register("ShowColFloor", GetType(System.Windows.Visibility), GetType(DestListControl),
        New UIPropertyMetadata(System.Windows.Visibility.Visible, AddressOf ShowColFloor_Changed))
    <System.ComponentModel.Category("Columns")> _
    Public Property ShowColFloor() As System.Windows.Visibility
        Get
            Return CType(GetValue(ShowColFloorProperty), System.Windows.Visibility)
        End Get
        Set(ByVal value As System.Windows.Visibility)
            SetValue(ShowColFloorProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Besides direct sets, this also runs twice from ColFloorWidth_Changed, which flips
    ''' ShowColFloor to Collapsed and back so the grid lays out the column again.
    ''' </summary>
    Private Shared Sub ShowColFloor_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim m As DestListControl = CType(o, DestListControl)
        m.colFloor.Visibility = CType(e.NewValue, System.Windows.Visibility)
    End Sub

    Public Shared ShowColDestProperty As DependencyProperty =
        DependencyProperty.Register("ShowColDest", GetType(System.Windows.Visibility), GetType(DestListControl),
        New UIPropertyMetadata(System.Windows.Visibility.Visible, AddressOf ShowColDest_Changed))
    <System.ComponentModel.Category("Columns")> _
    Public Property ShowColDest() As System.Windows.Visibility
        Get
            Return CType(GetValue(ShowColDestProperty), System.Windows.Visibility)
        End Get
        Set(ByVal value As System.Windows.Visibility)
            SetValue(ShowColDestProperty, value)
        End Set
    End Property
    Private Shared Sub ShowColDest_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim m As DestListControl = CType(o, DestListControl)
        m.colDest.Visibility = CType(e.NewValue, System.Windows.Visibility)
    End Sub

    Public Shared ShowColCatProperty As DependencyProperty =
        DependencyProperty.Register("ShowColCat", GetType(System.Windows.Visibility), GetType(DestListControl),
        New UIPropertyMetadata(System.Windows.Visibility.Visible, AddressOf ShowColCat_Changed))
    <System.ComponentModel.Category("Columns")> _
    Public Property ShowColCat() As System.Windows.Visibility
        Get
            Return CType(GetValue(ShowColCatProperty), System.Windows.Visibility)
        End Get
        Set(ByVal value As System.Windows.Visibility)
            SetValue(ShowColCatProperty, value)
        End Set
    End Property
    Private Shared Sub ShowColCat_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim m As DestListControl = CType(o, DestListControl)
        m.colCat.Visibility = CType(e.NewValue, System.Windows.Visibility)
    End Sub

    Public Shared ShowColDeptProperty As DependencyProperty =
        DependencyProperty.Register("ShowColDept", GetType(System.Windows.Visibility), GetType(DestListControl),
        New UIPropertyMetadata(System.Windows.Visibility.Visible, AddressOf ShowColDept_Changed))
    <System.ComponentModel.Category("Columns")> _
    Public Property ShowColDept() As System.Windows.Visibility
        Get
            Return CType(GetValue(ShowColDeptProperty), System.Windows.Visibility)
        End Get
        Set(ByVal value As System.Windows.Visibility)
            SetValue(ShowColDeptProperty, value)
        End Set
    End Property
    Private Shared Sub ShowColDept_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim m As DestListControl = CType(o, DestListControl)
        m.colDept.Visibility = CType(e.NewValue, System.Windows.Visibility)
    End Sub

    Public Shared ShowColDescProperty As DependencyProperty =
        DependencyProperty.Register("ShowColDesc", GetType(System.Windows.Visibility), GetType(DestListControl),
        New UIPropertyMetadata(System.Windows.Visibility.Visible, AddressOf ShowColDesc_Changed))
    <System.ComponentModel.Category("Columns")> _
    Public Property ShowColDesc() As System.Windows.Visibility
        Get
            Return CType(GetValue(ShowColDescProperty), System.Windows.Visibility)
        End Get
        Set(ByVal value As System.Windows.Visibility)
            SetValue(ShowColDescProperty, value)
        End Set
    End Property
    Private Shared Sub ShowColDesc_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim m As DestListControl = CType(o, DestListControl)
        m.colDesc.Visibility = CType(e.NewValue, System.Windows.Visibility)
    End Sub

    ''' <summary>
    ''' The display index defaults run from 0 to 4 in the order floor, dest, cat, dept, desc.
    ''' Because the callbacks fire only on change, the columns start in the order the XAML gives
    ''' them.
    ''' </summary>
    Public Shared ColFloorDisplayIndexProperty As DependencyProperty =
        DependencyProperty.Register("ColFloorDisplayIndex", GetType(Integer), GetType(DestListControl),
        New UIPropertyMetadata(0, AddressOf ColFloorDisplayIndex_Changed))
    <System.ComponentModel.Category("Columns")> _
    Public Property ColFloorDisplayIndex() As Integer
        Get
            Return CType(GetValue(ColFloorDisplayIndexProperty), Integer)
        End Get
        Set(ByVal value As Integer)
            SetValue(ColFloorDisplayIndexProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Only this column's DisplayIndex is written. The DataGrid shifts the other columns to keep
    ''' the indices distinct, while the other Col…DisplayIndex properties keep their earlier values.
    ''' Example: setting ColDescDisplayIndex to 0 puts desc first and moves floor through dept to 1
    ''' through 4. The DataGrid rejects an index below 0 or not less than its column count with an
    ''' exception.
    ''' </summary>
    Private Shared Sub ColFloorDisplayIndex_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim m As DestListControl = CType(o, DestListControl)
        m.colFloor.DisplayIndex = CInt(e.NewValue)
    End Sub

    Public Shared ColDestDisplayIndexProperty As DependencyProperty =
        DependencyProperty.Register("ColDestDisplayIndex", GetType(Integer), GetType(DestListControl),
        New UIPropertyMetadata(1, AddressOf ColDestDisplayIndex_Changed))
    <System.ComponentModel.Category("Columns")> _
    Public Property ColDestDisplayIndex() As Integer
        Get
            Return CType(GetValue(ColDestDisplayIndexProperty), Integer)
        End Get
        Set(ByVal value As Integer)
            SetValue(ColDestDisplayIndexProperty, value)
        End Set
    End Property
    Private Shared Sub ColDestDisplayIndex_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim m As DestListControl = CType(o, DestListControl)
        m.colDest.DisplayIndex = CInt(e.NewValue)
    End Sub

    Public Shared ColCatDisplayIndexProperty As DependencyProperty =
        DependencyProperty.Register("ColCatDisplayIndex", GetType(Integer), GetType(DestListControl),
        New UIPropertyMetadata(2, AddressOf ColCatDisplayIndex_Changed))
    <System.ComponentModel.Category("Columns")> _
    Public Property ColCatDisplayIndex() As Integer
        Get
            Return CType(GetValue(ColCatDisplayIndexProperty), Integer)
        End Get
        Set(ByVal value As Integer)
            SetValue(ColCatDisplayIndexProperty, value)
        End Set
    End Property
    Private Shared Sub ColCatDisplayIndex_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim m As DestListControl = CType(o, DestListControl)
        m.colCat.DisplayIndex = CInt(e.NewValue)
    End Sub

    Public Shared ColDeptDisplayIndexProperty As DependencyProperty =
        DependencyProperty.Register("ColDeptDisplayIndex", GetType(Integer), GetType(DestListControl),
        New UIPropertyMetadata(3, AddressOf ColDeptDisplayIndex_Changed))
    <System.ComponentModel.Category("Columns")> _
    Public Property ColDeptDisplayIndex() As Integer
        Get
            Return CType(GetValue(ColDeptDisplayIndexProperty), Integer)
        End Get
        Set(ByVal value As Integer)
            SetValue(ColDeptDisplayIndexProperty, value)
        End Set
    End Property
    Private Shared Sub ColDeptDisplayIndex_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim m As DestListControl = CType(o, DestListControl)
        m.colDept.DisplayIndex = CInt(e.NewValue)
    End Sub

    Public Shared ColDescDisplayIndexProperty As DependencyProperty =
        DependencyProperty.Register("ColDescDisplayIndex", GetType(Integer), GetType(DestListControl),
        New UIPropertyMetadata(4, AddressOf ColDescDisplayIndex_Changed))
    <System.ComponentModel.Category("Columns")> _
    Public Property ColDescDisplayIndex() As Integer
        Get
            Return CType(GetValue(ColDescDisplayIndexProperty), Integer)
        End Get
        Set(ByVal value As Integer)
            SetValue(ColDescDisplayIndexProperty, value)
        End Set
    End Property
    Private Shared Sub ColDescDisplayIndex_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim m As DestListControl = CType(o, DestListControl)
        m.colDesc.DisplayIndex = CInt(e.NewValue)
    End Sub

    ''' <summary>
    ''' Floor defaults to Auto and the other four columns default to Proportional.
    ''' ColumnWidthModeToDataGridLength turns Proportional into one star share.
    ''' </summary>
    Public Shared ColFloorWidthProperty As DependencyProperty =
        DependencyProperty.Register("ColFloorWidth", GetType(ColumnWidthMode), GetType(DestListControl),
        New UIPropertyMetadata(ColumnWidthMode.Auto, AddressOf ColFloorWidth_Changed))
    <System.ComponentModel.Category("Columns")> _
    Public Property ColFloorWidth() As ColumnWidthMode
        Get
            Return CType(GetValue(ColFloorWidthProperty), ColumnWidthMode)
        End Get
        Set(ByVal value As ColumnWidthMode)
            SetValue(ColFloorWidthProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' The width is assigned first. The column is then collapsed and reshown through ShowColFloor,
    ''' so ShowColFloor_Changed runs twice and the grid measures the column under the new mode. The
    ''' check reads ShowColFloor, not the column's own Visibility. When ShowColFloor is not Visible,
    ''' the new width is only stored and takes effect the next time the column is shown.
    ''' </summary>
    Private Shared Sub ColFloorWidth_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim m As DestListControl = CType(o, DestListControl)
        m.colFloor.Width = ColumnWidthModeToDataGridLength(CType(e.NewValue, ColumnWidthMode))

        If m.ShowColFloor = Windows.Visibility.Visible Then
            m.ShowColFloor = Windows.Visibility.Collapsed
            m.ShowColFloor = Windows.Visibility.Visible
        End If
    End Sub

    ''' <summary>
    ''' Since the callback runs only on change, the column keeps the XAML width until ColDestWidth
    ''' is set to something other than Proportional.
    ''' </summary>
    Public Shared ColDestWidthProperty As DependencyProperty =
        DependencyProperty.Register("ColDestWidth", GetType(ColumnWidthMode), GetType(DestListControl),
        New UIPropertyMetadata(ColumnWidthMode.Proportional, AddressOf ColDestWidth_Changed))
    <System.ComponentModel.Category("Columns")> _
    Public Property ColDestWidth() As ColumnWidthMode
        Get
            Return CType(GetValue(ColDestWidthProperty), ColumnWidthMode)
        End Get
        Set(ByVal value As ColumnWidthMode)
            SetValue(ColDestWidthProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Same steps as ColFloorWidth_Changed, using ShowColDest to force the dest column to
    ''' re-measure.
    ''' </summary>
    Private Shared Sub ColDestWidth_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim m As DestListControl = CType(o, DestListControl)
        m.colDest.Width = ColumnWidthModeToDataGridLength(CType(e.NewValue, ColumnWidthMode))

        If m.ShowColDest = Windows.Visibility.Visible Then
            m.ShowColDest = Windows.Visibility.Collapsed
            m.ShowColDest = Windows.Visibility.Visible
        End If
    End Sub

    Public Shared ColCatWidthProperty As DependencyProperty =
        DependencyProperty.Register("ColCatWidth", GetType(ColumnWidthMode), GetType(DestListControl),
        New UIPropertyMetadata(ColumnWidthMode.Proportional, AddressOf ColCatWidth_Changed))
    <System.ComponentModel.Category("Columns")> _
    Public Property ColCatWidth() As ColumnWidthMode
        Get
            Return CType(GetValue(ColCatWidthProperty), ColumnWidthMode)
        End Get
        Set(ByVal value As ColumnWidthMode)
            SetValue(ColCatWidthProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Cat column version of the same assign, collapse and reshow sequence, keyed on ShowColCat.
    ''' </summary>
    Private Shared Sub ColCatWidth_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim m As DestListControl = CType(o, DestListControl)
        m.colCat.Width = ColumnWidthModeToDataGridLength(CType(e.NewValue, ColumnWidthMode))

        If m.ShowColCat = Windows.Visibility.Visible Then
            m.ShowColCat = Windows.Visibility.Collapsed
            m.ShowColCat = Windows.Visibility.Visible
        End If
    End Sub

    Public Shared ColDeptWidthProperty As DependencyProperty =
        DependencyProperty.Register("ColDeptWidth", GetType(ColumnWidthMode), GetType(DestListControl),
        New UIPropertyMetadata(ColumnWidthMode.Proportional, AddressOf ColDeptWidth_Changed))
    <System.ComponentModel.Category("Columns")> _
    Public Property ColDeptWidth() As ColumnWidthMode
        Get
            Return CType(GetValue(ColDeptWidthProperty), ColumnWidthMode)
        End Get
        Set(ByVal value As ColumnWidthMode)
            SetValue(ColDeptWidthProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Dept column version, keyed on ShowColDept. A collapsed column only stores its width until it
    ''' is shown again.
    ''' </summary>
    Private Shared Sub ColDeptWidth_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim m As DestListControl = CType(o, DestListControl)
        m.colDept.Width = ColumnWidthModeToDataGridLength(CType(e.NewValue, ColumnWidthMode))

        If m.ShowColDept = Windows.Visibility.Visible Then
            m.ShowColDept = Windows.Visibility.Collapsed
            m.ShowColDept = Windows.Visibility.Visible
        End If
    End Sub

    Public Shared ColDescWidthProperty As DependencyProperty =
        DependencyProperty.Register("ColDescWidth", GetType(ColumnWidthMode), GetType(DestListControl),
        New UIPropertyMetadata(ColumnWidthMode.Proportional, AddressOf ColDescWidth_Changed))
    <System.ComponentModel.Category("Columns")> _
    Public Property ColDescWidth() As ColumnWidthMode
        Get
            Return CType(GetValue(ColDescWidthProperty), ColumnWidthMode)
        End Get
        Set(ByVal value As ColumnWidthMode)
            SetValue(ColDescWidthProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Desc column version, keyed on ShowColDesc.
    ''' </summary>
    Private Shared Sub ColDescWidth_Changed(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim m As DestListControl = CType(o, DestListControl)
        m.colDesc.Width = ColumnWidthModeToDataGridLength(CType(e.NewValue, ColumnWidthMode))

        If m.ShowColDesc = Windows.Visibility.Visible Then
            m.ShowColDesc = Windows.Visibility.Collapsed
            m.ShowColDesc = Windows.Visibility.Visible
        End If
    End Sub

#End Region

#Region " CoumnWidthMode Helper Functions "

    ''' <summary>
    ''' Auto, SizeToCells and SizeToHeader map one to one. Every other mode, Proportional included,
    ''' falls to Case Else and becomes 1*, so all star columns split the leftover width in equal
    ''' parts. Example: in a 900-pixel grid whose floor column auto-sizes to 100, the remaining 800
    ''' is shared by four 1* columns at 200 each.
    ''' </summary>
    Public Shared Function ColumnWidthModeToDataGridLength(ByVal cwm As ColumnWidthMode) As DataGridLength
        Select Case cwm
            Case ColumnWidthMode.Auto
                Return DataGridLength.Auto
            Case ColumnWidthMode.SizeToCells
                Return DataGridLength.SizeToCells
            Case ColumnWidthMode.SizeToHeader
                Return DataGridLength.SizeToHeader
            Case Else
                Return New DataGridLength(1, DataGridLengthUnitType.Star)
        End Select
    End Function

#End Region

    ''' <summary>
    ''' InitializeComponent builds DataGrid1 and the column fields from the XAML. The property
    ''' callbacks depend on those fields.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' PageUp moves up one viewport height. Before the grid's template has been applied,
    ''' GetScrollViewer finds nothing and the call is skipped.
    ''' </summary>
    Public Sub ScrollUp()
        Dim sv As ScrollViewer = CType(GetScrollViewer(DataGrid1), ScrollViewer)
        If IsNothing(sv) = False Then sv.PageUp()
    End Sub
    ''' <summary>
    ''' Mirror of ScrollUp, moving down one viewport height.
    ''' </summary>
    Public Sub ScrollDown()
        Dim sv As ScrollViewer = CType(GetScrollViewer(DataGrid1), ScrollViewer)
        If IsNothing(sv) = False Then sv.PageDown()
    End Sub
    ''' <summary>
    ''' Clearing SelectedItem raises SelectionChanged with no added items, so
    ''' DataGrid1_SelectionChanged does not call GetPath during a reset.
    ''' </summary>
    Public Sub Reset()
        Dim sv As ScrollViewer = CType(GetScrollViewer(DataGrid1), ScrollViewer)
        If IsNothing(sv) = False Then sv.ScrollToTop()
        DataGrid1.SelectedItem = Nothing
    End Sub

    ''' <summary>
    ''' Depth-first, pre-order search of the visual tree. It tests o itself first, then each child
    ''' subtree in index order, and returns the first ScrollViewer found. For DataGrid1 that is the
    ''' ScrollViewer inside the grid's own template. It returns Nothing when there is none, and
    ''' every caller checks for that before use.
    ''' </summary>
    Private Function GetScrollViewer(ByVal o As DependencyObject) As DependencyObject
        ' Modified from:
        ' http://social.msdn.microsoft.com/Forums/en/wpf
        '  /thread/140b8fce-edb9-4453-b4db-612a0fb9811b
        '
        If TypeOf (o) Is ScrollViewer Then Return o

        ' When o has no visual children the count is 0 and the loop body never runs, which ends
        ' the recursion at leaf elements.
        For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(o) - 1
            Dim child As DependencyObject = VisualTreeHelper.GetChild(o, i)
            Dim result As DependencyObject = GetScrollViewer(child)
            If result Is Nothing Then
                Continue For
            Else
                Return result
            End If
        Next i
        Return Nothing
    End Function

    ''' <summary>
    ''' Loaded can fire again whenever the control is added back into a visual tree. Each time, it
    ''' clears the grid and reapplies the floor width.
    ''' </summary>
    Private Sub DestListControl_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' In the designer, the items declared in XAML are kept. At run time, Items.Clear works
        ' only while the grid is filled through Items; if ItemsSource is set, WPF throws
        ' InvalidOperationException.
        If Not System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
            DataGrid1.Items.Clear()
        End If

        ' This code forces the datagrid cells to resize based on their content.
        colFloor.Width = DataGridLength.Auto
        ' Each assignment makes the grid measure the column again. The last one wins, so after
        ' loading the floor column has the width ColFloorWidth holds. The other four
        ' columns are not touched here.
        colFloor.Width = DataGridLength.SizeToCells
        colFloor.Width = DataGridLength.SizeToHeader
        colFloor.Width = ColumnWidthModeToDataGridLength(ColFloorWidth)

    End Sub

    ''' <summary>
    ''' Only the first added item is handled, and TryCast drops anything that is not a
    ''' DestinationInfo. Nothing is passed on until KioskGUI.Instance exists and has loaded.
    ''' Selections made while the main window is starting up, and deselections that add no item,
    ''' never reach GetPath.
    ''' </summary>
    Private Sub DataGrid1_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles DataGrid1.SelectionChanged
        If IsNothing(KioskGUI.Instance) = False AndAlso KioskGUI.Instance.IsLoaded Then
            If e.AddedItems.Count > 0 Then
                Dim di As DestinationInfo = TryCast(e.AddedItems(0), DestinationInfo)
                If IsNothing(di) = False Then
                    KioskGUI.Instance.GetPath(di)
                End If
            End If
        End If
    End Sub

End Class

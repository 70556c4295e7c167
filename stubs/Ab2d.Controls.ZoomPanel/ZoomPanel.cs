// Stand-in for the Ab2d.Controls.ZoomPanel library (not served by any registry): a panel that zooms and pans its
// content, and a navigator with buttons and a zoom slider for it.
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace Ab2d.Controls
{
    public delegate void ViewboxChangedRoutedEventHandler(object sender, ViewboxChangedRoutedEventArgs e);

    /// <summary>
    /// A change of the shown part of the content. A handler may replace NewViewboxValue, or set Handled to drop the change.
    /// </summary>
    public class ViewboxChangedRoutedEventArgs : RoutedEventArgs
    {
        public ViewboxChangedRoutedEventArgs(RoutedEvent routedEvent, Rect oldViewboxValue, Rect newViewboxValue) : base(routedEvent)
        {
            OldViewboxValue = oldViewboxValue;
            NewViewboxValue = newViewboxValue;
        }

        public Rect OldViewboxValue { get; private set; }
        public Rect NewViewboxValue { get; set; }
    }

    /// <summary>
    /// Shows its content scaled and moved. At zoom 1 the whole content fits the panel. The viewbox is the shown part of
    /// the content in units of the content's size: (0, 0, 1, 1) is all of it, and its width is one over the zoom.
    /// </summary>
    public class ZoomPanel : ContentControl
    {
        public enum CenterPositionUnitsType
        {
            ContentPixels
        }

        public static readonly RoutedEvent PreviewViewboxChangedEvent = EventManager.RegisterRoutedEvent("PreviewViewboxChanged",
            RoutingStrategy.Tunnel, typeof(ViewboxChangedRoutedEventHandler), typeof(ZoomPanel));

        public event ViewboxChangedRoutedEventHandler PreviewViewboxChanged
        {
            add { AddHandler(PreviewViewboxChangedEvent, value); }
            remove { RemoveHandler(PreviewViewboxChangedEvent, value); }
        }

        /// <summary>Raised once a viewbox was taken.</summary>
        internal event Action ViewboxChanged;

        private Rect m_viewbox = new Rect(0, 0, 1, 1);
        private Point? m_dragFrom;

        public ZoomPanel()
        {
            ClipToBounds = true;
            Background = Brushes.Transparent;
        }

        public double ZoomFactor
        {
            get { return GetZoomFactor(m_viewbox); }
            set { SetZoom(Center(m_viewbox), value); }
        }

        public double GetZoomFactor(Rect viewbox)
        {
            return 1 / viewbox.Width;
        }

        public void Reset()
        {
            SetViewbox(new Rect(0, 0, 1, 1));
        }

        /// <summary>
        /// Centers the panel on the given point of the content, in the content's own pixels, at the given zoom.
        /// </summary>
        public void SetZoom(Point centerPosition, CenterPositionUnitsType units, double zoomFactor)
        {
            Size content = ContentSize();
            if (content.Width > 0 && content.Height > 0)
                SetZoom(new Point(centerPosition.X / content.Width, centerPosition.Y / content.Height), zoomFactor);
        }

        private void SetZoom(Point relativeCenter, double zoomFactor)
        {
            double size = 1 / zoomFactor;
            SetViewbox(new Rect(relativeCenter.X - size / 2, relativeCenter.Y - size / 2, size, size));
        }

        internal void Pan(double dx, double dy)
        {
            SetViewbox(new Rect(m_viewbox.X + dx * m_viewbox.Width, m_viewbox.Y + dy * m_viewbox.Height, m_viewbox.Width, m_viewbox.Height));
        }

        private void SetViewbox(Rect viewbox)
        {
            if (viewbox.Width <= 0 || double.IsInfinity(viewbox.Width) || double.IsNaN(viewbox.Width))
                return;
            var e = new ViewboxChangedRoutedEventArgs(PreviewViewboxChangedEvent, m_viewbox, viewbox);
            RaiseEvent(e);
            if (e.Handled)
                return;
            m_viewbox = e.NewViewboxValue;
            InvalidateArrange();
            if (ViewboxChanged != null)
                ViewboxChanged();
        }

        private static Point Center(Rect r)
        {
            return new Point(r.X + r.Width / 2, r.Y + r.Height / 2);
        }

        private UIElement Child
        {
            get { return VisualChildrenCount > 0 ? GetVisualChild(0) as UIElement : null; }
        }

        private Size ContentSize()
        {
            return Child == null ? new Size() : Child.DesiredSize;
        }

        protected override Size MeasureOverride(Size constraint)
        {
            if (Child != null)
                Child.Measure(new Size(double.PositiveInfinity, double.PositiveInfinity));
            return new Size(double.IsInfinity(constraint.Width) ? 0 : constraint.Width, double.IsInfinity(constraint.Height) ? 0 : constraint.Height);
        }

        /// <summary>
        /// Lays the content out at its own size, then scales it so the viewbox fills the panel and moves the
        /// viewbox's center to the panel's center.
        /// </summary>
        protected override Size ArrangeOverride(Size arrangeBounds)
        {
            UIElement child = Child;
            Size content = ContentSize();
            if (child == null)
                return arrangeBounds;
            child.Arrange(new Rect(content));
            if (content.Width <= 0 || content.Height <= 0)
                return arrangeBounds;

            double scale = Math.Min(arrangeBounds.Width / content.Width, arrangeBounds.Height / content.Height) * ZoomFactor;
            Point center = Center(m_viewbox);
            var matrix = new Matrix();
            matrix.Translate(-center.X * content.Width, -center.Y * content.Height);
            matrix.Scale(scale, scale);
            matrix.Translate(arrangeBounds.Width / 2, arrangeBounds.Height / 2);
            child.RenderTransform = new MatrixTransform(matrix);
            return arrangeBounds;
        }

        protected override void OnMouseWheel(MouseWheelEventArgs e)
        {
            ZoomFactor *= e.Delta > 0 ? 1.2 : 1 / 1.2;
            e.Handled = true;
        }

        protected override void OnPreviewMouseLeftButtonDown(MouseButtonEventArgs e)
        {
            m_dragFrom = e.GetPosition(this);
            base.OnPreviewMouseLeftButtonDown(e);
        }

        protected override void OnPreviewMouseMove(MouseEventArgs e)
        {
            if (m_dragFrom.HasValue && e.LeftButton == MouseButtonState.Pressed && ActualWidth > 0 && ActualHeight > 0)
            {
                Point now = e.GetPosition(this);
                Size content = ContentSize();
                double scale = Math.Min(ActualWidth / content.Width, ActualHeight / content.Height) * ZoomFactor;
                // A drag moves the content with the finger, so the viewbox moves the other way.
                Vector moved = m_dragFrom.Value - now;
                m_dragFrom = now;
                SetViewbox(new Rect(m_viewbox.X + moved.X / scale / content.Width, m_viewbox.Y + moved.Y / scale / content.Height, m_viewbox.Width, m_viewbox.Height));
            }
            base.OnPreviewMouseMove(e);
        }

        protected override void OnPreviewMouseLeftButtonUp(MouseButtonEventArgs e)
        {
            m_dragFrom = null;
            base.OnPreviewMouseLeftButtonUp(e);
        }
    }

    /// <summary>
    /// The navigator's circle: four buttons that pan and a center button that resets the zoom.
    /// </summary>
    public class NavigationCircle : Grid
    {
        public Button UpButton { get; private set; }
        public Button DownButton { get; private set; }
        public Button LeftButton { get; private set; }
        public Button RightButton { get; private set; }
        public Button CenterButton { get; private set; }

        internal NavigationCircle(Func<ZoomPanel> zoomPanel)
        {
            for (int i = 0; i < 3; i++)
            {
                RowDefinitions.Add(new RowDefinition());
                ColumnDefinitions.Add(new ColumnDefinition());
            }
            UpButton     = Add("PART_UpButton", "\u25B2", 0, 1, () => zoomPanel().Pan(0, -0.25));
            DownButton   = Add("PART_DownButton", "\u25BC", 2, 1, () => zoomPanel().Pan(0, 0.25));
            LeftButton   = Add("PART_LeftButton", "\u25C0", 1, 0, () => zoomPanel().Pan(-0.25, 0));
            RightButton  = Add("PART_RightButton", "\u25B6", 1, 2, () => zoomPanel().Pan(0.25, 0));
            CenterButton = Add("PART_CenterButton", "\u25CF", 1, 1, () => zoomPanel().Reset());
        }

        private Button Add(string name, string text, int row, int column, Action click)
        {
            var button = new Button { Name = name, Content = text, MinWidth = 30, MinHeight = 30 };
            button.Click += (s, e) => click();
            SetRow(button, row);
            SetColumn(button, column);
            Children.Add(button);
            return button;
        }
    }

    /// <summary>
    /// Buttons that pan and a slider that zooms the ZoomPanel it is bound to.
    /// </summary>
    public class ZoomPanelNavigator : ContentControl
    {
        private const double MIN_ZOOM = 0.1, MAX_ZOOM = 10;

        public static readonly DependencyProperty ZoomPanelProperty = DependencyProperty.Register("ZoomPanel", typeof(ZoomPanel), typeof(ZoomPanelNavigator),
            new PropertyMetadata(null, (o, e) => ((ZoomPanelNavigator)o).Attach((ZoomPanel)e.OldValue, (ZoomPanel)e.NewValue)));

        public static readonly DependencyProperty OrientationProperty = DependencyProperty.Register("Orientation", typeof(Orientation), typeof(ZoomPanelNavigator),
            new PropertyMetadata(Orientation.Vertical, (o, e) => ((ZoomPanelNavigator)o).Orient((Orientation)e.NewValue)));

        private readonly StackPanel m_panel = new StackPanel { Orientation = Orientation.Vertical };
        private bool m_updatingSlider;

        public ZoomPanelNavigator()
        {
            UsedNavigationCircle = new NavigationCircle(() => ZoomPanel);
            UsedNavigationSlider = new Slider
            {
                Minimum = Math.Log10(MIN_ZOOM),
                Maximum = Math.Log10(MAX_ZOOM),
                MinWidth = 30,
                MinHeight = 30,
                Margin = new Thickness(4)
            };
            UsedNavigationSlider.ValueChanged += (s, e) =>
            {
                if (!m_updatingSlider && ZoomPanel != null)
                    ZoomPanel.ZoomFactor = Math.Pow(10, e.NewValue);
            };
            m_panel.Children.Add(UsedNavigationCircle);
            m_panel.Children.Add(UsedNavigationSlider);
            Content = m_panel;
        }

        public NavigationCircle UsedNavigationCircle { get; private set; }

        public Slider UsedNavigationSlider { get; private set; }

        public ZoomPanel ZoomPanel
        {
            get { return (ZoomPanel)GetValue(ZoomPanelProperty); }
            set { SetValue(ZoomPanelProperty, value); }
        }

        public Orientation Orientation
        {
            get { return (Orientation)GetValue(OrientationProperty); }
            set { SetValue(OrientationProperty, value); }
        }

        private void Attach(ZoomPanel oldPanel, ZoomPanel newPanel)
        {
            if (oldPanel != null)
                oldPanel.ViewboxChanged -= UpdateSlider;
            if (newPanel != null)
            {
                newPanel.ViewboxChanged += UpdateSlider;
                UpdateSlider();
            }
        }

        private void Orient(Orientation orientation)
        {
            m_panel.Orientation = orientation;
            UsedNavigationSlider.Orientation = orientation;
        }

        private void UpdateSlider()
        {
            m_updatingSlider = true;
            UsedNavigationSlider.Value = Math.Log10(ZoomPanel.ZoomFactor);
            m_updatingSlider = false;
        }
    }
}

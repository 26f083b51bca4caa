using System.Collections;
using System.Collections.Specialized;
using System.Globalization;
using System.IO;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media.Imaging;
using PDFtoImage;

namespace SchemaScannerUIControls;

/// <summary>
/// Interaction logic for SchematicMarkupUC.xaml
/// </summary>
public partial class SchematicMarkupUC : UserControl
{
    #region Dependency Properties

    /// <summary>
    /// Identifies the <see cref="SchematicImageSource"/> property.
    /// </summary>
    public static readonly DependencyProperty SchematicImageSourceProperty = DependencyProperty.Register(nameof(SchematicImageSource), typeof(ISchematicFileSource), typeof(SchematicMarkupUC), new PropertyMetadata(null, SchematicImageSource_PropertyChanged));
    /// <summary>
    /// Gets or sets the PDF or image source of the schematic (*.PDF or *.PNG|*.JPG|*.JPEG|*.BMP|*.GIF|*.ICO|*.TIFF).
    /// </summary>
    public ISchematicFileSource SchematicImageSource
    {
        get => (ISchematicFileSource)GetValue(SchematicImageSourceProperty);
        set => SetValue(SchematicImageSourceProperty, value);
    }
    private static void SchematicImageSource_PropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        if (d is SchematicMarkupUC schematicMarkupUC)
        {
            // Cancels any earlier load still running so only the latest source finishes. Each
            // change gets a fresh token source, and the task is not awaited.
            schematicMarkupUC._updateImageCancellationTokenSource?.Cancel();
            schematicMarkupUC._updateImageCancellationTokenSource = new();
            _ = schematicMarkupUC.UpdateSchematicImageAsync(schematicMarkupUC._updateImageCancellationTokenSource.Token);
        }
    }

    /// <summary>
    /// Identifies the <see cref="MarkupItemContainerStyle"/> property.
    /// </summary>
    public static readonly DependencyProperty MarkupItemContainerStyleProperty = DependencyProperty.Register(nameof(MarkupItemContainerStyle), typeof(Style), typeof(SchematicMarkupUC), new PropertyMetadata(null, MarkupItemContainerStyle_PropertyChanged));
    /// <summary>
    /// Gets or sets a <see cref="Style"/> that is applied to the container element generated for each item in <see cref="MarkupItemsSource"/>.
    ///
    /// This provides a mechanism to add default behaviors to all <see cref="SchematicMarkupItemUC"/> within the <see cref="SchematicMarkupUC"/>, such as responding to a <c>MouseDoubleClick</c> event, or binding to control's properties.
    /// </summary>
    public Style MarkupItemContainerStyle
    {
        get => (Style)GetValue(MarkupItemContainerStyleProperty);
        set => SetValue(MarkupItemContainerStyleProperty, value);
    }
    private static void MarkupItemContainerStyle_PropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        if (d is SchematicMarkupUC schematicMarkupUC)
        {
            schematicMarkupUC.ApplyContainerStyleToAll();
        }
    }

    /// <summary>
    /// Identifies the <see cref="MarkupItemContainerStyleSelector"/> property.
    /// </summary>
    public static readonly DependencyProperty MarkupItemContainerStyleSelectorProperty = DependencyProperty.Register(nameof(MarkupItemContainerStyleSelector), typeof(StyleSelector), typeof(SchematicMarkupUC), new PropertyMetadata(null, MarkupItemContainerStyleSelector_PropertyChanged));
    /// <summary>
    /// Gets or sets the custom logic for choosing a style for each <see cref="SchematicMarkupItem"/>.
    /// </summary>
    public StyleSelector MarkupItemContainerStyleSelector
    {
        get => (StyleSelector)GetValue(MarkupItemContainerStyleSelectorProperty);
        set => SetValue(MarkupItemContainerStyleSelectorProperty, value);
    }
    private static void MarkupItemContainerStyleSelector_PropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        if (d is SchematicMarkupUC schematicMarkupUC)
        {
            schematicMarkupUC.ApplyContainerStyleToAll();
        }
    }

    /// <summary>
    /// Identifies the <see cref="MarkupItemsSource"/> property.
    /// </summary>
    public static readonly DependencyProperty MarkupItemsSourceProperty = DependencyProperty.Register(nameof(MarkupItemsSource), typeof(IEnumerable<SchematicMarkupItem>), typeof(SchematicMarkupUC), new PropertyMetadata(null, MarkupItemsSource_PropertyChanged));
    /// <summary>
    /// Gets or sets a collection used to generate the displayed content.
    /// Classes that implement <see cref="INotifyCollectionChanged"/> will automatically update the displayed content when items are added or removed.
    /// </summary>
    public IEnumerable<SchematicMarkupItem> MarkupItemsSource
    {
        get => (IEnumerable<SchematicMarkupItem>)GetValue(MarkupItemsSourceProperty);
        set => SetValue(MarkupItemsSourceProperty, value);
    }
    private static void MarkupItemsSource_PropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        if (d is SchematicMarkupUC schematicMarkupUC)
        {
            // The handler is detached from the old collection before rebuilding, so its later
            // changes can no longer add controls for a collection that is no longer shown.
            if (e.OldValue is INotifyCollectionChanged oldCollection)
            {
                oldCollection.CollectionChanged -= schematicMarkupUC.MarkupItemsSource_CollectionChanged;
            }
            schematicMarkupUC.RecreateAllMarkupItemsControls();
            if (e.NewValue is INotifyCollectionChanged newCollection)
            {
                newCollection.CollectionChanged += schematicMarkupUC.MarkupItemsSource_CollectionChanged;
            }
        }
    }

    /// <summary>
    /// Identifies the <see cref="SelectedItem"/> property.
    /// </summary>
    public static readonly DependencyProperty SelectedItemProperty = DependencyProperty.Register(nameof(SelectedItem), typeof(SchematicMarkupItem), typeof(SchematicMarkupUC), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, SelectedItem_PropertyChanged));
    /// <summary>
    /// Gets or sets the currently selected item in the rendered markup collection.
    /// </summary>
    public SchematicMarkupItem SelectedItem
    {
        get => (SchematicMarkupItem)GetValue(SelectedItemProperty);
        set => SetValue(SelectedItemProperty, value);
    }
    private static void SelectedItem_PropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        if (d is SchematicMarkupUC schematicMarkupUC)
        {
            schematicMarkupUC.UpdateMarkupItemControlsSelection();
        }
    }

    /// <summary>
    /// Identifies the <see cref="ItemPointToMMRatio"/> property.
    /// </summary>
    public static readonly DependencyProperty ItemPointToMMRatioProperty = DependencyProperty.Register(nameof(ItemPointToMMRatio), typeof(double), typeof(SchematicMarkupUC), new PropertyMetadata(1.0d, ItemPointToMMRatio_PropertyChanged), ItemPointToMMRatio_Validate);
    /// <summary>
    /// Gets or sets the scaling factor, used when calculating <see cref="ScaleX"/> and <see cref="ScaleY"/>, in a ratio to convert <see cref="SchematicMarkupItem"/> to schematic diagram coordinates.  Where 1 mm in a schematic diagrams equals 1 unit in the <see cref="SchematicMarkupItem"/> collection.
    /// </summary>
    public double ItemPointToMMRatio
    {
        get => (double)GetValue(ItemPointToMMRatioProperty);
        set => SetValue(ItemPointToMMRatioProperty, value);
    }
    private static bool ItemPointToMMRatio_Validate(object value)
    {
        if (value is double v)
            return v > 0;
        return false;
    }
    private static void ItemPointToMMRatio_PropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        if (d is SchematicMarkupUC schematicMarkupUC)
        {
            schematicMarkupUC.UpdateScaleFactors();
        }
    }

    /// <summary>
    /// Identifies the <see cref="ScaleX"/> property key.
    /// </summary>
    private static readonly DependencyPropertyKey ScaleXPropertyKey = DependencyProperty.RegisterReadOnly(nameof(ScaleX), typeof(double), typeof(SchematicMarkupUC), new PropertyMetadata(double.NaN));
    /// <summary>
    /// Identifies the <see cref="ScaleX"/> (readonly) dependency property.
    /// </summary>
    public static readonly DependencyProperty ScaleXProperty = ScaleXPropertyKey.DependencyProperty;
    /// <summary>
    /// Gets the X scale factor for converting the <see cref="SchematicMarkupItem.X"/> and <see cref="SchematicMarkupItem.Width"/> using the <see cref="Canvas.LeftProperty"/>.
    /// </summary>
    public double ScaleX
    {
        get => (double)GetValue(ScaleXProperty);
        private set => SetValue(ScaleXPropertyKey, value);
    }

    /// <summary>
    /// Identifies the <see cref="ScaleY"/> property key.
    /// </summary>
    private static readonly DependencyPropertyKey ScaleYPropertyKey = DependencyProperty.RegisterReadOnly(nameof(ScaleY), typeof(double), typeof(SchematicMarkupUC), new PropertyMetadata(double.NaN));
    /// <summary>
    /// Identifies the <see cref="ScaleY"/> (readonly) dependency property.
    /// </summary>
    public static readonly DependencyProperty ScaleYProperty = ScaleYPropertyKey.DependencyProperty;
    /// <summary>
    /// Gets the Y scale factor for converting the <see cref="SchematicMarkupItem.Y"/> and <see cref="SchematicMarkupItem.Height"/> using the <see cref="Canvas.TopProperty"/>.
    /// </summary>
    public double ScaleY
    {
        get => (double)GetValue(ScaleYProperty);
        private set => SetValue(ScaleYPropertyKey, value);
    }

    /// <summary>
    /// Identifies the <see cref="SchematicImageLoaded"/> routed event.
    /// </summary>
    public static readonly RoutedEvent SchematicImageLoadedEvent = EventManager.RegisterRoutedEvent(nameof(SchematicImageLoaded), RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(SchematicMarkupUC));
    /// <summary>Occurs when the <see cref="SchematicImageSource"/> image is fully loaded and ready to render.</summary>
    public event RoutedEventHandler SchematicImageLoaded
    {
        add => AddHandler(SchematicImageLoadedEvent, value);
        remove => RemoveHandler(SchematicImageLoadedEvent, value);
    }
    protected void OnSchematicImageLoaded()
    {
        RaiseEvent(new RoutedEventArgs(SchematicImageLoadedEvent, this));
    }

    /// <summary>
    /// Identifies the <see cref="ActualZoom"/> dependency property for zooming.  The value is a ratio (1 = 100%).
    /// </summary>
    public static readonly DependencyProperty ActualZoomProperty = DependencyProperty.Register(nameof(ActualZoom), typeof(double), typeof(SchematicMarkupUC), new FrameworkPropertyMetadata(1d, ActualZoom_PropertyChanged, ActualZoom_CoerceValue));
    public double ActualZoom
    {
        get => (double)GetValue(ActualZoomProperty);
        set
        {
            // The fit-to-window mode is remembered only when a value is set through this CLR
            // setter. Bindings or SetValue calls that bypass it leave zoomToFitWindow unchanged.
            zoomToFitWindow = value == MinZoom;
            SetValue(ActualZoomProperty, value);
        }
    }
    private static object ActualZoom_CoerceValue(DependencyObject d, object baseValue)
    {
        if (d is not SchematicMarkupUC schematicMarkup)
            return baseValue;
        if (baseValue is not double value)
            return baseValue;
        // Clamps to the range [MinZoom, MaxZoom]. MinZoom and MaxZoom call CoerceValue whenever
        // they change, so this clamp is re-applied.
        return Math.Min(Math.Max(value, schematicMarkup.MinZoom), schematicMarkup.MaxZoom);
    }
    private static void ActualZoom_PropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        if (d is not SchematicMarkupUC schematicMarkup)
            return;
        if (e.NewValue is not double value)
            return;
        // The image width is set explicitly to get the zoom; the Image keeps Stretch Uniform, so
        // its height follows from this width. NaN lets the image size itself when the full width
        // is not known.
        if (double.IsNaN(schematicMarkup._schematicImageFullWidth) is false && schematicMarkup._schematicImageFullWidth > 0d)
            schematicMarkup.SchematicImage.Width = schematicMarkup._schematicImageFullWidth * value;
        else
            schematicMarkup.SchematicImage.Width = double.NaN;
        schematicMarkup.UpdateScaleFactors();
        // At minimum zoom the image fits the viewport, so the scroll bars are disabled. Any larger
        // zoom switches them to Auto so the user can scroll and pan.
        if (value == schematicMarkup.MinZoom)
        {
            if (schematicMarkup.ImageScrollViewer.HorizontalScrollBarVisibility == ScrollBarVisibility.Auto)
            {
                schematicMarkup.ImageScrollViewer.HorizontalScrollBarVisibility = ScrollBarVisibility.Disabled;
                schematicMarkup.ImageScrollViewer.VerticalScrollBarVisibility = ScrollBarVisibility.Disabled;
            }
        }
        else
        {
            if (schematicMarkup.ImageScrollViewer.HorizontalScrollBarVisibility != ScrollBarVisibility.Auto)
            {
                schematicMarkup.ImageScrollViewer.HorizontalScrollBarVisibility = ScrollBarVisibility.Auto;
                schematicMarkup.ImageScrollViewer.VerticalScrollBarVisibility = ScrollBarVisibility.Auto;
            }
        }
    }

    #endregion

    #region Private Properties

    /// <summary>
    /// The width in millimeters of the possibly scaled loaded image in <see cref="ActualZoomProperty"/>.  NaN if not available.
    /// </summary>
    public double ImageWidthmm { get; private set; } = double.NaN;
    /// <summary>
    /// The height in millimeters of the possibly scaled loaded image in <see cref="ActualZoomProperty"/>.  NaN if not available.
    /// </summary>
    public double ImageHeightmm { get; private set; } = double.NaN;
    private double _imageAspectRatio = double.NaN;
    public double _schematicImageFullWidth = double.NaN;
    public double _schematicImageFullHeight = double.NaN;
    private readonly Dictionary<SchematicMarkupItem, SchematicMarkupItemUC> _markupItemControls = new();
    /// <summary>
    /// The cached, shared multi value converter for multiplying multiple values.
    /// </summary>
    private MultiplyMultiValueConverter multiplyMultiValueConverter = new();

    #endregion

    #region Constructor

    /// <summary>
    /// Initializes a new instance of the <see cref="SchematicMarkupUC"/> class.
    /// </summary>
    public SchematicMarkupUC()
    {
        InitializeComponent();
        Loaded += SchematicMarkupUC_Loaded;
        Unloaded += SchematicMarkupUC_Unloaded;
    }

    #endregion

    #region Protected Methods

    protected override Size MeasureOverride(Size constraint)
    {
        // Without a known aspect ratio, for example before any image has loaded, the default
        // measuring is used.
        if (double.IsNaN(_imageAspectRatio) || _imageAspectRatio <= 0d)
            return base.MeasureOverride(constraint);
        var measureWidth = constraint.Width;
        var measureHeight = constraint.Height;
        if (double.IsInfinity(measureWidth) && double.IsInfinity(measureHeight))
            return base.MeasureOverride(constraint);
        // When one dimension is unconstrained, it is derived from the other through the image's
        // width-to-height ratio.
        if (double.IsInfinity(measureWidth))
            measureWidth = measureHeight * _imageAspectRatio;
        else if (double.IsInfinity(measureHeight))
            measureHeight = measureWidth / _imageAspectRatio;
        else
        {
            // Both dimensions are bounded, so the largest box of the image's aspect ratio that
            // fits is chosen. For example, with a 1000x500 constraint and ratio 1.5, the check
            // height is 666.7 > 500, so the width becomes 750.
            var checkHeight = measureWidth / _imageAspectRatio;
            if (checkHeight > measureHeight)
                measureWidth = measureHeight * _imageAspectRatio;
            else
                measureHeight = checkHeight;
        }
        // This is the fitted size before any zoom enlargement; it is what defines MinZoom.
        var optimalWidth = measureWidth;
        var optimalHeight = measureHeight;
        if (zoomToFitWindow is false)
        {
            // When zoomed, the control asks for the whole scaled image plus the space taken by the
            // scroll bars. Both dimensions must exceed the fitted size before the request grows.
            var idealWidth = _schematicImageFullWidth * ActualZoom + ScrollViewerVerticalScrollBarWidth;
            var idealHeight = _schematicImageFullHeight * ActualZoom + ScrollViewerHorizontalScrollBarHeight;
            if (!double.IsNaN(idealWidth) && !double.IsNaN(idealHeight) && idealWidth > measureWidth && idealHeight > measureHeight)
            {
                measureWidth = idealWidth;
                measureHeight = idealHeight;
            }
        }
        // The request is never larger than the available space; anything beyond it is scrolled
        // inside the ScrollViewer.
        measureWidth = Math.Min(measureWidth, constraint.Width);
        measureHeight = Math.Min(measureHeight, constraint.Height);
        UpdateMinZoom(optimalWidth, optimalHeight);
        var desiredSize = new Size(measureWidth, measureHeight);
        return base.MeasureOverride(desiredSize);
    }

    #endregion

    #region Private Methods

    private async Task UpdateSchematicImageAsync(CancellationToken cancellationToken)
    {
        try
        {
            BitmapImage? image = null;
            // Captured before MinZoom and ActualZoom are reset to 1, so a user zoom survives
            // loading a new source unless the view was fitted to the window.
            var initialZoom = ActualZoom;
            var wasZoomedToFitWindow = zoomToFitWindow;
            // MinZoom is set before ActualZoom because the ActualZoom coercion clamps to the
            // current MinZoom and MaxZoom; the old page's limits would otherwise clamp the reset
            // value.
            MinZoom = 1;
            ActualZoom = 1;
            if (SchematicImageSource is PDFSchematicFileSource pdfSource)
            {
                image = await Task.Run(() =>
                {
                    // Checked inside the worker so a source that was replaced before the task
                    // started skips the PDF render entirely.
                    cancellationToken.ThrowIfCancellationRequested();
                    return PDFUtils.PdfPageToImage(pdfSource.File, pdfSource.Page, pdfSource.Dpi);
                }, cancellationToken);
            }
            else if (SchematicImageSource is ImageSchematicFileSource imageSource)
            {
                image = new BitmapImage(new Uri(imageSource.File));
            }
            // A newer source may have been assigned while the render ran; stopping here keeps a
            // stale image from overwriting the newer one.
            cancellationToken.ThrowIfCancellationRequested();

            _imageAspectRatio = image is not null && image.PixelHeight > 0 ? (double)image.PixelWidth / (double)image.PixelHeight : double.NaN;
            // Millimetres come from the source's declared Dpi: for example, 2480 px at 300 dpi
            // gives 2480 * 25.4 / 300 = about 210 mm.
            ImageWidthmm = image is not null && image.PixelWidth > 0 && SchematicImageSource.Dpi > 0 ? image.PixelWidth * 25.4 / SchematicImageSource.Dpi : double.NaN;
            ImageHeightmm = image is not null && image.PixelHeight > 0 && SchematicImageSource.Dpi > 0 ? image.PixelHeight * 25.4 / SchematicImageSource.Dpi : double.NaN;
            // This runs while _schematicImageFullWidth still holds the previous image's value (NaN
            // on the first load). It is corrected when the ActualZoom change below, or the next
            // measure pass, recalculates the scale factors.
            UpdateScaleFactors();
            // This is the image width in device-independent units (96 per inch), using the
            // bitmap's own DpiX. For example, 2480 px at DpiX 300 gives about 793.6 units at 100%
            // zoom.
            _schematicImageFullWidth = image is not null && image.DpiX > 0 ? image.PixelWidth * 96 / image.DpiX : double.NaN;
            _schematicImageFullHeight = image is not null && image.DpiY > 0 ? image.PixelHeight * 96 / image.DpiY : double.NaN;
            SchematicImage.Source = image;
            InvalidateMeasure();
            // When the view was fitted to the window, ActualZoom is left alone, and the next
            // measure pass sets it through UpdateMinZoom.
            if (wasZoomedToFitWindow is false && !double.IsNaN(initialZoom))
                ActualZoom = initialZoom;
            // Checked again so a superseded load never raises SchematicImageLoaded.
            cancellationToken.ThrowIfCancellationRequested();
            OnSchematicImageLoaded();
        }
        // catch any cancellation exception, as it is expected if the cancellation token is cancelled
        catch (OperationCanceledException)
        { }
    }

    private void SchematicMarkupUC_Loaded(object sender, RoutedEventArgs e)
    {
        if (MarkupItemsSource is INotifyCollectionChanged incc)
        {
            incc.CollectionChanged -= MarkupItemsSource_CollectionChanged;
            incc.CollectionChanged += MarkupItemsSource_CollectionChanged;
        }
        if (_markupItemControls.Count == 0)
            foreach (var item in MarkupItemsSource ?? Enumerable.Empty<SchematicMarkupItem>())
                AddMarkupItemControl(item);
    }

    private void SchematicMarkupUC_Unloaded(object sender, RoutedEventArgs e)
    {
        if (MarkupItemsSource is INotifyCollectionChanged incc)
        {
            incc.CollectionChanged -= MarkupItemsSource_CollectionChanged;
        }
        var selectedItem = SelectedItem;
        RemoveAllMarkupItemsControls();
        SelectedItem = selectedItem;
    }

    private void MarkupItemsSource_CollectionChanged(object? sender, NotifyCollectionChangedEventArgs e)
    {
        switch (e.Action)
        {
            case NotifyCollectionChangedAction.Reset:
                RecreateAllMarkupItemsControls();
                break;
            case NotifyCollectionChangedAction.Add:
                // Items are cast to SchematicMarkupItem, so any other element type in the
                // collection throws here.
                if (e.NewItems is not null)
                    foreach (SchematicMarkupItem item in e.NewItems)
                        AddMarkupItemControl(item);
                break;
            case NotifyCollectionChangedAction.Remove:
                if (e.OldItems is not null)
                    foreach (SchematicMarkupItem item in e.OldItems)
                        RemoveMarkupItemControl(item);
                break;
            case NotifyCollectionChangedAction.Replace:
                if (e.OldItems is not null)
                    foreach (SchematicMarkupItem item in e.OldItems)
                        RemoveMarkupItemControl(item);
                if (e.NewItems is not null)
                    foreach (SchematicMarkupItem item in e.NewItems)
                        AddMarkupItemControl(item);
                break;
            // Move is ignored because canvas placement comes from the item coordinates, not the
            // collection order.
            case NotifyCollectionChangedAction.Move:
            default:
                break;
        }
    }

    private void ImageScrollViewer_PreviewMouseWheel(object sender, MouseWheelEventArgs e)
    {
        if (!Keyboard.Modifiers.HasFlag(ModifierKeys.Control))
            return;
        e.Handled = true;
        var oldZoom = ActualZoom;
        // Each wheel notch multiplies or divides the zoom by 1.1. For example, 2.0 becomes 2.2 or
        // about 1.818, before being clamped.
        var newZoom = e.Delta > 0 ? oldZoom * ZoomStep : oldZoom / ZoomStep;
        newZoom = Math.Max(MinZoom, Math.Min(MaxZoom, newZoom));
        // At a zoom limit the event is still marked handled, so Ctrl+wheel never scrolls the view.
        if (newZoom == oldZoom)
            return;
        var mousePosition = e.GetPosition(ImageScrollViewer);
        ZoomAtPoint(newZoom, mousePosition);
    }
    private void ImageScrollViewer_PreviewMouseDown(object sender, MouseButtonEventArgs e)
    {
        // if clicked with middle mouse button
        if (e.MiddleButton == MouseButtonState.Pressed)
        {
            _isPanning = true;
            _panStartPosition = e.GetPosition(ImageScrollViewer);
            // The mouse is captured so the pan continues while the pointer leaves the viewer, and
            // the release is still received.
            ImageScrollViewer.CaptureMouse();
            ImageScrollViewer.Cursor = System.Windows.Input.Cursors.ScrollAll;
            e.Handled = true;
        }
    }
    private void ImageScrollViewer_PreviewMouseMove(object sender, MouseEventArgs e)
    {
        // The release may never arrive, for example when capture is lost, so the pan also ends
        // when a move is seen with the middle button up.
        if (!_isPanning || e.MiddleButton != MouseButtonState.Pressed)
        {
            if (_isPanning)
            {
                EndSchematicMousePan();
            }
            return;
        }
        var currentPosition = e.GetPosition(ImageScrollViewer);
        // The offset moves opposite to the drag so the content follows the pointer. The start
        // point is advanced each move, so the deltas are incremental.
        var deltaX = _panStartPosition.X - currentPosition.X;
        var deltaY = _panStartPosition.Y - currentPosition.Y;
        ImageScrollViewer.ScrollToHorizontalOffset(ImageScrollViewer.HorizontalOffset + deltaX);
        ImageScrollViewer.ScrollToVerticalOffset(ImageScrollViewer.VerticalOffset + deltaY);
        _panStartPosition = currentPosition;
        e.Handled = true;
    }
    private void ImageScrollViewer_PreviewMouseUp(object sender, MouseButtonEventArgs e)
    {
        if (e.MiddleButton == MouseButtonState.Released && _isPanning)
        {
            EndSchematicMousePan();
            e.Handled = true;
        }
    }

    /// <summary>
    /// Ends the mouse pan operation, releasing the mouse capture and resetting the cursor.
    /// </summary>
    private void EndSchematicMousePan()
    {
        _isPanning = false;
        ImageScrollViewer.ReleaseMouseCapture();
        ImageScrollViewer.Cursor = null;
    }

    private void ImageScrollViewer_ScrollChanged(object sender, ScrollChangedEventArgs e)
    {
        // update scroll bar visibility
        ScrollViewerHorizontalScrollBarIsVisible = ImageScrollViewer.ExtentWidth > ImageScrollViewer.ViewportWidth;
        ScrollViewerVerticalScrollBarIsVisible = ImageScrollViewer.ExtentHeight > ImageScrollViewer.ViewportHeight;
    }

    /// <summary>
    /// Handles changes to the <see cref="SchematicMarkupItemUC.IsSelectedProperty"/> of an item.
    /// Synchronizes the <see cref="SelectedItem"/> property and selection of all items in <see cref="OverlayCanvas"/>.
    /// </summary>
    private void MarkupItemControl_IsSelectedChanged(object sender, EventArgs e)
    {
        // Changes pushed from UpdateMarkupItemControlsSelection are ignored here so they do not
        // write SelectedItem back while it is being applied.
        if (_isUpdatingSelection) return;

        // the sender will be the SchematicMarkupItemUC control that changed then attempt to get it's corresponding SchematicMarkupItem as well
        if (sender is not SchematicMarkupItemUC control) // if the sender couldn't be cast to a SchematicMarkupItemUC exit out
            return;
        if (control.SourceItem is not SchematicMarkupItem item) // if the SchematicMarkupItemUC's SourceItem property is not a SchematicMarkupItem exit out
            return;

        // update the selected item
        if (control.IsSelected)
        {
            if (!Equals(SelectedItem, item))
            {
                SelectedItem = item;
            }
        }
        else if (Equals(SelectedItem, item))
        {
            // SelectedItem is cleared only when the item that was deselected is the current one,
            // so deselecting a different item never clears the selection.
            SelectedItem = null;
        }
    }

    private void ApplyContainerStyleToAll()
    {
        foreach (var pair in _markupItemControls)
        {
            pair.Value.Style = ResolveContainerStyle(pair.Key, pair.Value);
        }
    }

    /// <summary>
    /// Synchronizes the <see cref="SchematicMarkupItemUC.IsSelected"/> property of each item to match the <see cref="SelectedItem"/>.
    /// </summary>
    private void UpdateMarkupItemControlsSelection()
    {
        // The flag stays set for the whole loop, and the finally block resets it even if a setter
        // throws.
        _isUpdatingSelection = true;

        try
        {
            foreach (var pair in _markupItemControls)
            {
                pair.Value.IsSelected = Equals(SelectedItem, pair.Key);
            }
        }

        finally
        {
            _isUpdatingSelection = false;
        }
    }

    private static System.ComponentModel.DependencyPropertyDescriptor? GetIsSelectedDescriptor() => System.ComponentModel.DependencyPropertyDescriptor.FromProperty(SchematicMarkupItemUC.IsSelectedProperty, typeof(SchematicMarkupItemUC));

    private Style? ResolveContainerStyle(SchematicMarkupItem item, SchematicMarkupItemUC control)
    {
        // The selector wins; its null result falls back to the single MarkupItemContainerStyle.
        return MarkupItemContainerStyleSelector?.SelectStyle(item, control) ?? MarkupItemContainerStyle;
    }

    private void RecreateAllMarkupItemsControls()
    {
        RemoveAllMarkupItemsControls();
        // This is also the path for a null source: all controls are removed, and the selection is
        // cleared by RemoveAllMarkupItemsControls.
        if (MarkupItemsSource?.Any() is not true)
            return;
        foreach (var item in MarkupItemsSource ?? Enumerable.Empty<SchematicMarkupItem>())
            AddMarkupItemControl(item);
    }

    private void AddMarkupItemControl(SchematicMarkupItem item)
    {
        var itemControl = CreateMarkupItemControl(item);
        // The dictionary is indexed by item, so a duplicate item replaces the earlier map entry.
        // The earlier control stays on the canvas and is no longer tracked.
        _markupItemControls[item] = itemControl;
        OverlayCanvas.Children.Add(itemControl);
    }

    private SchematicMarkupItemUC CreateMarkupItemControl(SchematicMarkupItem item)
    {
        var itemControl = new SchematicMarkupItemUC();
        // The IsSelected handler is attached through a descriptor, and it must be removed the same
        // way on removal, or the control stays referenced.
        GetIsSelectedDescriptor()?.AddValueChanged(itemControl, MarkupItemControl_IsSelectedChanged);

        // Each position and size is computed as the item value times ScaleX or ScaleY, so changing
        // the zoom, the ratio or the item moves the box without rebuilding it.
        MultiBinding leftBinding = new()
        {
            Converter = multiplyMultiValueConverter,
            Mode = BindingMode.OneWay
        };
        leftBinding.Bindings.Add(new Binding(nameof(SchematicMarkupItem.X))
        {
            Source = item,
            Mode = BindingMode.OneWay
        });
        leftBinding.Bindings.Add(new Binding(nameof(ScaleX))
        {
            Source = this,
            Mode = BindingMode.OneWay
        });
        BindingOperations.SetBinding(itemControl, Canvas.LeftProperty, leftBinding);

        MultiBinding topBinding = new()
        {
            Converter = multiplyMultiValueConverter,
            Mode = BindingMode.OneWay
        };
        topBinding.Bindings.Add(new Binding(nameof(SchematicMarkupItem.Y))
        {
            Source = item,
            Mode = BindingMode.OneWay
        });
        topBinding.Bindings.Add(new Binding(nameof(ScaleY))
        {
            Source = this,
            Mode = BindingMode.OneWay
        });
        BindingOperations.SetBinding(itemControl, Canvas.TopProperty, topBinding);

        MultiBinding boxWidthBinding = new()
        {
            Converter = multiplyMultiValueConverter,
            Mode = BindingMode.OneWay
        };
        boxWidthBinding.Bindings.Add(new Binding(nameof(SchematicMarkupItem.Width))
        {
            Source = item,
            Mode = BindingMode.OneWay
        });
        boxWidthBinding.Bindings.Add(new Binding(nameof(ScaleX))
        {
            Source = this,
            Mode = BindingMode.OneWay
        });
        BindingOperations.SetBinding(itemControl, SchematicMarkupItemUC.BoxWidthProperty, boxWidthBinding);

        MultiBinding boxHeightBinding = new()
        {
            Converter = multiplyMultiValueConverter,
            Mode = BindingMode.OneWay
        };
        boxHeightBinding.Bindings.Add(new Binding(nameof(SchematicMarkupItem.Height))
        {
            Source = item,
            Mode = BindingMode.OneWay
        });
        boxHeightBinding.Bindings.Add(new Binding(nameof(ScaleY))
        {
            Source = this,
            Mode = BindingMode.OneWay
        });
        BindingOperations.SetBinding(itemControl, SchematicMarkupItemUC.BoxHeightProperty, boxHeightBinding);

        Binding sourceItemBinding = new()
        {
            Source = item,
            Mode = BindingMode.OneWay
        };
        BindingOperations.SetBinding(itemControl, SchematicMarkupItemUC.SourceItemProperty, sourceItemBinding);

        Binding zoomBinding = new(nameof(ActualZoom))
        {
            Source = this,
            Mode = BindingMode.OneWay
        };
        BindingOperations.SetBinding(itemControl, SchematicMarkupItemUC.ZoomFactorProperty, zoomBinding);

        itemControl.Style = ResolveContainerStyle(item, itemControl);
        // The selection is set after the handler is attached. Setting it true for the selected
        // item finds SelectedItem already equal, so nothing is written back.
        itemControl.IsSelected = Equals(SelectedItem, item);

        return itemControl;
    }

    private void RemoveAllMarkupItemsControls()
    {
        var incs = GetIsSelectedDescriptor();
        foreach (var itemControls in _markupItemControls.Values)
        {
            incs?.RemoveValueChanged(itemControls, MarkupItemControl_IsSelectedChanged);
            BindingOperations.ClearAllBindings(itemControls);
            OverlayCanvas.Children.Remove(itemControls);
        }
        _markupItemControls.Clear();
        // Clearing the controls also clears the selection. This runs through
        // SelectedItem_PropertyChanged, and with no controls left it has nothing to update.
        SelectedItem = null;
    }

    private void RemoveMarkupItemControl(SchematicMarkupItem item)
    {
        if (_markupItemControls.TryGetValue(item, out var itemControl))
        {
            GetIsSelectedDescriptor()?.RemoveValueChanged(itemControl, MarkupItemControl_IsSelectedChanged);
            BindingOperations.ClearAllBindings(itemControl);
            OverlayCanvas.Children.Remove(itemControl);
            _markupItemControls.Remove(item);
            if (Equals(SelectedItem, item))
            {
                SelectedItem = null;
            }
        }
    }

    /// <summary>
    /// Calculates the X and Y Scale Factors.
    /// X = _schematicImageFullWidth * ZoomFactor / SchematicImageSourceWidthMM * ItemPointToMMRatio
    /// Y = X to keep the aspect ratio
    /// </summary>
    private void UpdateScaleFactors()
    {
        // When any input is missing, the scales are 0, so every box collapses to the canvas origin
        // with zero size instead of getting NaN positions.
        if (double.IsNaN(_schematicImageFullWidth) || double.IsNaN(ActualZoom) || double.IsNaN(ImageWidthmm) || ImageWidthmm <= 0 || double.IsNaN(ItemPointToMMRatio))
        {
            ScaleX = 0f;
            ScaleY = 0f;
            return;
        }
        // This converts item units to display pixels. For example, a full width of 793.6 at zoom 2
        // over 210 mm with ratio 1 gives ScaleX of about 7.56 per mm.
        ScaleX = _schematicImageFullWidth * ActualZoom / ImageWidthmm * ItemPointToMMRatio;
        // The same factor is used for Y because square pixels are assumed, so only the width is
        // used in the calculation.
        ScaleY = ScaleX; // keep the aspect ratio
    }

    /// <summary>
    /// Gets or sets a backing fields for the minimum <see cref="ActualZoomProperty"/> value.
    /// </summary>
    private double _minZoom;
    private double MinZoom
    {
        get => _minZoom;
        set
        {
            // The lower bound of 0.01 keeps the zoom range above zero, which keeps the divisions
            // by ActualZoom away from zero.
            value = Math.Max(0.01, value); // set 1% as the minimum value
            if (_minZoom != value)
            {
                _minZoom = value;
                // The maximum is ten times the fitted zoom, but at least 100%. The MaxZoom setter
                // also raises it to at least twice MinZoom.
                MaxZoom = Math.Max(_minZoom * 10d, 1d);
                CoerceValue(ActualZoomProperty);
            }
        }
    }
    /// <summary>
    /// Gets or sets a backing fields for the maximum <see cref="ActualZoomProperty"/> value.
    /// </summary>
    private double _maxZoom;
    private double MaxZoom
    {
        get => _maxZoom;
        set
        {
            // This keeps at least a factor of two between the limits, so the clamp in
            // ActualZoom_CoerceValue always has a valid range.
            value = Math.Max(MinZoom * 2, value); // don't allow max zoom value be lower than minimum zoom value times two
            if (_maxZoom != value)
            {
                _maxZoom = value;
                CoerceValue(ActualZoomProperty);
            }
        }
    }

    /// <summary>
    /// Gets or sets the property changed value for <see cref="ScrollViewerHorizontalScrollBarIsVisible"/>.
    /// </summary>
    private bool _scrollViewerHorizontalScrollBarIsVisible;
    /// <summary>
    /// Gets or sets if the horizontal <see cref="ScrollViewer"/> is currently visible.
    /// </summary>
    private bool ScrollViewerHorizontalScrollBarIsVisible
    {
        get => _scrollViewerHorizontalScrollBarIsVisible;
        set
        {
            if (_scrollViewerHorizontalScrollBarIsVisible != value)
            {
                _scrollViewerHorizontalScrollBarIsVisible = value;
                InvalidateMeasure();
            }
        }
    }

    /// <summary>
    /// Gets or sets the property changed value for <see cref="ScrollViewerVerticalScrollBarIsVisible"/>.
    /// </summary>
    private bool _scrollViewerVerticalScrollBarIsVisible;
    /// <summary>
    /// Gets or sets if the vertical <see cref="ScrollViewer"/> is currently visible.
    /// </summary>
    private bool ScrollViewerVerticalScrollBarIsVisible
    {
        get => _scrollViewerVerticalScrollBarIsVisible;
        set
        {
            if (_scrollViewerVerticalScrollBarIsVisible != value)
            {
                _scrollViewerVerticalScrollBarIsVisible = value;
                InvalidateMeasure();
            }
        }
    }

    /// <summary>
    /// Gets the height of the horizontal <see cref="ScrollViewer"/>.
    /// </summary>
    private double ScrollViewerHorizontalScrollBarHeight => ImageScrollViewer.ActualHeight - ImageScrollViewer.ViewportHeight;
    /// <summary>
    /// Gets the width of the vertical <see cref="ScrollViewer"/>.
    /// </summary>
    private double ScrollViewerVerticalScrollBarWidth => ImageScrollViewer.ActualWidth - ImageScrollViewer.ViewportWidth;

    public void ResetZoom()
    {
        ActualZoom = MinZoom;
    }

    private void UpdateMinZoom(double actualWidth = double.NaN, double actualHeight = double.NaN)
    {
        if (double.IsNaN(actualWidth))
            actualWidth = ActualWidth;
        if (double.IsNaN(actualHeight))
            actualHeight = ActualHeight;
        // The fit zoom is the smaller of the width and height ratios, so the whole image is
        // visible. For example, a 750x500 fit over 1500x800 gives min(0.5, 0.625) = 0.5.
        var minZoomW = double.IsNaN(actualWidth) || double.IsNaN(_schematicImageFullWidth) || _schematicImageFullWidth == 0 ? 0d : actualWidth / _schematicImageFullWidth;
        var minZoomH = double.IsNaN(actualHeight) || double.IsNaN(_schematicImageFullHeight) || _schematicImageFullHeight == 0 ? 0d : actualHeight / _schematicImageFullHeight;
        var minZoom = Math.Min(minZoomW, minZoomH);
        // Without a usable size or image, the limits are left as they are rather than set to the
        // 1% floor.
        if (minZoom == 0d)
            return;
        MinZoom = minZoom;
        if (ActualZoom < MinZoom)
            ActualZoom = MinZoom;
        // In fit mode the zoom follows every resize.
        if (zoomToFitWindow)
            ActualZoom = MinZoom;
    }

    /// <summary>
    /// Converts a point from the ImageScrollViewer's scroll offset space to image coordinate space.
    /// This finds the absolute position within the ImageScrollViewer from a mouse position.
    /// </summary>
    /// <param name="mousePosition">The mouse position relative to the ImageScrollViewer.</param>
    private Point MousePositionToSchematicPosition(Point mousePosition)
    {
        // This converts the pointer position to 100% image coordinates: the scroll offset plus the
        // viewport position, divided by the current zoom.
        var imageX = (ImageScrollViewer.HorizontalOffset + mousePosition.X) / ActualZoom;
        var imageY = (ImageScrollViewer.VerticalOffset + mousePosition.Y) / ActualZoom;
        return new Point(imageX, imageY);
    }
    /// <summary>
    /// Scrolls the image so that the specified schematic position appears under the mouse cursor.
    /// </summary>
    /// <param name="schematicPosition">The position in schematic coordinate space (0,0 is top-left, at 100%).</param>
    /// <param name="mousePosition">The mouse position relative to the ImageScrollViewer.</param>
    private void BringSchematicPositionUnderMouse(Point schematicPosition, Point mousePosition)
    {
        // After the zoom, the offset is chosen so the same image point lands back under the
        // pointer. For example, point 400 at zoom 2.2 under pointer 300 gives an offset of 580.
        var newHorizontalOffset = (schematicPosition.X * ActualZoom) - mousePosition.X;
        var newVerticalOffset = (schematicPosition.Y * ActualZoom) - mousePosition.Y;
        ImageScrollViewer.ScrollToHorizontalOffset(newHorizontalOffset);
        ImageScrollViewer.ScrollToVerticalOffset(newVerticalOffset);
    }
    /// <summary>
    /// Zooms the image to the target zoom level while maintaining the mouse position as the focal point.
    /// </summary>
    /// <param name="targetZoom">The target zoom level.</param>
    /// <param name="mousePosition">The mouse position relative to the ImageScrollViewer.</param>
    private void ZoomAtPoint(double targetZoom, Point mousePosition)
    {
        // This guard is kept for a zero zoom, because the conversion divides by ActualZoom.
        if (ActualZoom <= 0)
        {
            ActualZoom = targetZoom;
            InvalidateMeasure();
            return;
        }
        var schematicPosition = MousePositionToSchematicPosition(mousePosition);
        ActualZoom = targetZoom;
        InvalidateMeasure();
        // A synchronous layout pass is forced so the ScrollViewer extent already reflects the new
        // zoom; otherwise the scroll offsets would be clamped to the old extent.
        UpdateLayout();
        BringSchematicPositionUnderMouse(schematicPosition, mousePosition);
    }

    private bool _isUpdatingSelection; // prevents recursion when updating selection flags

    /// <summary>
    /// A cancellation token source used to cancel the current update image operation if a new one is started.
    /// </summary>
    private CancellationTokenSource? _updateImageCancellationTokenSource;
    /// <summary>
    /// Indicates whether the mouse is currently panning the image.
    /// </summary>
    private bool _isPanning;
    /// <summary>
    /// The position where the mouse pan started.
    /// </summary>
    private Point _panStartPosition;

    /// <summary>
    /// The amount of change in zoom for each scrolling step.
    /// </summary>
    private const double ZoomStep = 1.1d;

    /// <summary>
    /// Indicates whether the zoom is kept fitted to the window.
    /// </summary>
    private bool zoomToFitWindow = true;

    #endregion

    /// <summary>Multiplies all of the bound source values.</summary>
    internal class MultiplyMultiValueConverter : IMultiValueConverter
    {
        /// <inheritdoc />
        public object? Convert(object?[] values, Type targetType, object? parameter, CultureInfo culture)
        {
            // keeps only the values that are doubles, skipping any others
            var validValues = values.OfType<double>().ToArray();
            // Non-double values, such as an unset value while a binding resolves, are skipped
            // rather than failing the conversion. With no doubles at all, the result is 1.
            return validValues.Aggregate(1d, (acc, val) => acc * val);
        }

        /// <inheritdoc />
        public object?[] ConvertBack(object? value, Type[] targetTypes, object? parameter, CultureInfo culture) => throw new NotSupportedException();
    }

    /// <summary>Determines whether the two bound values are equal.</summary>
    internal class IsSelectedConverter : IMultiValueConverter
    {
        /// <inheritdoc />
        public object? Convert(object?[] values, Type targetType, object? parameter, CultureInfo culture)
        {
            // The conversion expects exactly a source and a selected value; any other count gives
            // false.
            if (values.Length != 2)
            {
                return false;
            }
            var source = values[0];
            var selected = values[1];
            return Equals(source, selected);
        }

        /// <inheritdoc />
        public object?[] ConvertBack(object? value, Type[] targetTypes, object? parameter, CultureInfo culture) => throw new NotSupportedException();
    }
}

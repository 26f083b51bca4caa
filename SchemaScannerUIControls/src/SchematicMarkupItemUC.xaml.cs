/*
 * A WPF user control that draws one rectangular box (highlighBorder) with a text block on each of
 * its four sides, and raises a bubbling Click routed event when the box is clicked. Each public
 * dependency property has a change callback that pushes the new value into the named XAML element,
 * and the constructor pushes every default once because WPF does not call a change callback for a
 * default value. Each side's text comes either from a plain string or from an Inline, which is
 * deep-copied before display, and the Inline takes precedence. ZoomFactor, together with the left
 * and right orientation settings, drives a render transform on each text block. The tooltip is
 * built from a DataTemplate whose content is bound to SourceItem.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media;

namespace SchemaScannerUIControls
{
    /// <summary>
    /// Interaction logic for SchematicMarkupItemUC.xaml
    /// </summary>
    public partial class SchematicMarkupItemUC : UserControl
    {
        #region Fields

        /// <summary>
        /// Backing field for the lazily created InvertConverter property. It is static, so all
        /// instances of the control share one converter.
        /// </summary>
        private static InvertConverter invertConverter;

        /// <summary>
        /// Bubbling routed event, so handlers on any ancestor element can observe clicks on the
        /// box. It is raised by OnClick after the box receives a left mouse button release.
        /// </summary>
        public static readonly RoutedEvent ClickEvent =
            EventManager.RegisterRoutedEvent(
                nameof(Click),
                RoutingStrategy.Bubble,
                typeof(RoutedEventHandler),
                typeof(SchematicMarkupItemUC));

        /// <summary>
        /// CLR wrapper that routes handler registration through the element's routed-event store
        /// rather than a delegate field.
        /// </summary>
        public event RoutedEventHandler Click
        {
            add => AddHandler(ClickEvent, value);
            remove => RemoveHandler(ClickEvent, value);
        }

        /// <summary>
        /// Default zoom is 1.0 (no scaling). The coerce callback rejects non-positive values, and
        /// the change callback rebuilds the text block transforms.
        /// </summary>
        public static readonly DependencyProperty ZoomFactorProperty =
            DependencyProperty.Register(
                nameof(ZoomFactor),
                typeof(double),
                typeof(SchematicMarkupItemUC),
                new PropertyMetadata(1.0, OnZoomFactorChanged, CoerceZoomFactor));

        public double ZoomFactor
        {
            get => (double)GetValue(ZoomFactorProperty);
            set => SetValue(ZoomFactorProperty, value);
        }

        /// <summary>
        /// A zoom change rebuilds the transforms of all four text blocks, because every one of them
        /// carries a ScaleTransform built from ZoomFactor.
        /// </summary>
        private static void OnZoomFactorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is SchematicMarkupItemUC item)
            {
                item.UpdateTextBlocksZoom();
            }
        }

        /// <summary>
        /// Keeps the current value when the requested zoom is not positive. For example, with
        /// ZoomFactor at 1.5, setting 0 or -2 leaves it at 1.5, and setting 2 yields 2.
        /// </summary>
        private static object CoerceZoomFactor(DependencyObject d, object baseValue)
        {
            var zoom = (double)baseValue;
            // NaN also fails the "> 0" test, so a NaN request keeps the current value as well.
            return zoom > 0 ? zoom : (double)d.GetValue(ZoomFactorProperty);
        }

        #region box

        /// <summary>
        /// Width of the box in device-independent units, default 100. There is no coercion or
        /// validation here: the value goes straight to highlighBorder.Width.
        /// </summary>
        public static readonly DependencyProperty BoxWidthProperty =
            DependencyProperty.Register(
                nameof(BoxWidth),
                typeof(double),
                typeof(SchematicMarkupItemUC),
                new PropertyMetadata(100.0, OnBoxWidthChanged));

        public double BoxWidth
        {
            get => (double)GetValue(BoxWidthProperty);
            set => SetValue(BoxWidthProperty, value);
        }

        /// <summary>
        /// Reads the property again rather than e.NewValue. Both give the same value, because the
        /// callback runs after the new value is stored.
        /// </summary>
        private static void OnBoxWidthChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is SchematicMarkupItemUC item)
                item.highlighBorder.Width = item.BoxWidth;
        }

        public static readonly DependencyProperty BoxHeightProperty =
            DependencyProperty.Register(
                nameof(BoxHeight),
                typeof(double),
                typeof(SchematicMarkupItemUC),
                new PropertyMetadata(100.0, OnBoxHeightChanged));

        public double BoxHeight
        {
            get => (double)GetValue(BoxHeightProperty);
            set => SetValue(BoxHeightProperty, value);
        }

        private static void OnBoxHeightChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is SchematicMarkupItemUC item)
                item.highlighBorder.Height = item.BoxHeight;
        }

        /// <summary>
        /// Default is Transparent rather than null, so the box is not left without a background.
        /// </summary>
        public static readonly DependencyProperty BoxBackgroundProperty =
            DependencyProperty.Register(
                nameof(BoxBackground),
                typeof(Brush),
                typeof(SchematicMarkupItemUC),
                new PropertyMetadata(Brushes.Transparent, OnBoxBackgroundChanged));

        public Brush BoxBackground
        {
            get => (Brush)GetValue(BoxBackgroundProperty);
            set => SetValue(BoxBackgroundProperty, value);
        }

        private static void OnBoxBackgroundChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is SchematicMarkupItemUC item)
                item.highlighBorder.Background = item.BoxBackground;
        }

        /// <summary>
        /// Default outline brush is Black, used together with the 1-unit default thickness below.
        /// </summary>
        public static readonly DependencyProperty BoxBorderBrushProperty =
            DependencyProperty.Register(
                nameof(BoxBorderBrush),
                typeof(Brush),
                typeof(SchematicMarkupItemUC),
                new PropertyMetadata(Brushes.Black, OnBoxBorderBrushChanged));

        public Brush BoxBorderBrush
        {
            get => (Brush)GetValue(BoxBorderBrushProperty);
            set => SetValue(BoxBorderBrushProperty, value);
        }

        private static void OnBoxBorderBrushChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is SchematicMarkupItemUC item)
                item.highlighBorder.BorderBrush = item.BoxBorderBrush;
        }

        /// <summary>
        /// Thickness is a struct, so the default Thickness(1) instance in the metadata is a value
        /// shared safely by every control.
        /// </summary>
        public static readonly DependencyProperty BoxBorderThicknessProperty =
            DependencyProperty.Register(
                nameof(BoxBorderThickness),
                typeof(Thickness),
                typeof(SchematicMarkupItemUC),
                new PropertyMetadata(new Thickness(1), OnBoxBorderThicknessChanged));

        public Thickness BoxBorderThickness
        {
            get => (Thickness)GetValue(BoxBorderThicknessProperty);
            set => SetValue(BoxBorderThicknessProperty, value);
        }

        private static void OnBoxBorderThicknessChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is SchematicMarkupItemUC item)
                item.highlighBorder.BorderThickness = item.BoxBorderThickness;
        }

        public static readonly DependencyProperty BoxCornerRadiusProperty =
            DependencyProperty.Register(
                nameof(BoxCornerRadius),
                typeof(CornerRadius),
                typeof(SchematicMarkupItemUC),
                new PropertyMetadata(new CornerRadius(0), OnBoxCornerRadiusChanged));

        public CornerRadius BoxCornerRadius
        {
            get => (CornerRadius)GetValue(BoxCornerRadiusProperty);
            set => SetValue(BoxCornerRadiusProperty, value);
        }

        private static void OnBoxCornerRadiusChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is SchematicMarkupItemUC item)
                item.highlighBorder.CornerRadius = item.BoxCornerRadius;
        }

        /// <summary>
        /// Template for the box's tooltip. Null removes the tooltip entirely; see UpdateBoxTooltip.
        /// </summary>
        public static readonly DependencyProperty BoxTooltipProperty =
            DependencyProperty.Register(
                nameof(BoxTooltip),
                typeof(DataTemplate),
                typeof(SchematicMarkupItemUC),
                new PropertyMetadata(null, OnBoxTooltipChanged));

        public DataTemplate BoxTooltip
        {
            get => (DataTemplate)GetValue(BoxTooltipProperty);
            set => SetValue(BoxTooltipProperty, value);
        }

        /// <summary>
        /// Rebuilds the tooltip wrapper whenever the template changes. Changes to SourceItem alone
        /// do not pass through here, because the tooltip content is bound to it.
        /// </summary>
        private static void OnBoxTooltipChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is SchematicMarkupItemUC item)
            {
                item.UpdateBoxTooltip();
            }
        }

        /// <summary>
        /// Arbitrary data object for this item. It has no change callback, and the tooltip's
        /// ContentControl reads it through a OneWay binding.
        /// </summary>
        public static readonly DependencyProperty SourceItemProperty =
            DependencyProperty.Register(
                nameof(SourceItem),
                typeof(object),
                typeof(SchematicMarkupItemUC),
                new PropertyMetadata(null));

        public object? SourceItem
        {
            get => GetValue(SourceItemProperty);
            set => SetValue(SourceItemProperty, value);
        }
        #endregion

        #region Right Text
        /// <summary>
        /// Plain-text label on the right side. It is ignored while RightTextContent is non-null.
        /// </summary>
        public static readonly DependencyProperty RightTextProperty =
            DependencyProperty.Register(
                nameof(RightText),
                typeof(string),
                typeof(SchematicMarkupItemUC),
                new PropertyMetadata(null, OnRightTextChanged));
        /// <summary>
        /// Rich inline content for the right side. When set, it wins over RightText and is
        /// deep-copied into the text block by UpdateRightTextBlock.
        /// </summary>
        public static readonly DependencyProperty RightTextContentProperty =
            DependencyProperty.Register(
                nameof(RightTextContent),
                typeof(Inline),
                typeof(SchematicMarkupItemUC),
                new PropertyMetadata(null, OnRightTextContentChanged));

        /// <summary>
        /// A null style, the default, clears any style on the right text block.
        /// </summary>
        public static readonly DependencyProperty RightTextBlockStyleProperty =
            DependencyProperty.Register(
                nameof(RightTextBlockStyle),
                typeof(Style),
                typeof(SchematicMarkupItemUC),
                new PropertyMetadata(null, OnRightTextBlockStyleChanged));

        /// <summary>
        /// Vertical rotates the right text -90 degrees in UpdateTextBlocksZoom; Horizontal leaves
        /// it unrotated.
        /// </summary>
        public static readonly DependencyProperty RightTextOrientationProperty =
            DependencyProperty.Register(
                nameof(RightTextOrientation),
                typeof(Orientation),
                typeof(SchematicMarkupItemUC),
                new PropertyMetadata(Orientation.Horizontal, OnRightTextOrientationChanged));

        public string? RightText
        {
            get => (string?)GetValue(RightTextProperty);
            set => SetValue(RightTextProperty, value);
        }

        public Inline? RightTextContent
        {
            get => (Inline?)GetValue(RightTextContentProperty);
            set => SetValue(RightTextContentProperty, value);
        }

        public Style RightTextBlockStyle
        {
            get => (Style)GetValue(RightTextBlockStyleProperty);
            set => SetValue(RightTextBlockStyleProperty, value);
        }

        public Orientation RightTextOrientation
        {
            get => (Orientation)GetValue(RightTextOrientationProperty);
            set => SetValue(RightTextOrientationProperty, value);
        }

        /// <summary>
        /// Both RightText and RightTextContent route to the same update, because that method
        /// decides which of the two is shown.
        /// </summary>
        private static void OnRightTextChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is SchematicMarkupItemUC item)
                item.UpdateRightTextBlock();
        }

        private static void OnRightTextContentChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is SchematicMarkupItemUC item)
                item.UpdateRightTextBlock();
        }

        private static void OnRightTextBlockStyleChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is SchematicMarkupItemUC item)
                item.rightTextBlock.Style = item.RightTextBlockStyle;
        }

        /// <summary>
        /// Rebuilds all four transforms, not only the right one, because UpdateTextBlocksZoom has
        /// no per-side entry point.
        /// </summary>
        private static void OnRightTextOrientationChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is SchematicMarkupItemUC item)
                item.UpdateTextBlocksZoom();
        }

        #endregion

        #region Left Text

        /// <summary>
        /// Left-side counterparts of the right-side properties, with the same precedence:
        /// LeftTextContent wins over LeftText.
        /// </summary>
        public static readonly DependencyProperty LeftTextProperty =
            DependencyProperty.Register(
                nameof(LeftText),
                typeof(string),
                typeof(SchematicMarkupItemUC),
                new PropertyMetadata(null, OnLeftTextChanged));

        public static readonly DependencyProperty LeftTextContentProperty =
            DependencyProperty.Register(
                nameof(LeftTextContent),
                typeof(Inline),
                typeof(SchematicMarkupItemUC),
                new PropertyMetadata(null, OnLeftTextContentChanged));

        public static readonly DependencyProperty LeftTextBlockStyleProperty =
            DependencyProperty.Register(
                nameof(LeftTextBlockStyle),
                typeof(Style),
                typeof(SchematicMarkupItemUC),
                new PropertyMetadata(null, OnLeftTextBlockStyleChanged));

        public static readonly DependencyProperty LeftTextOrientationProperty =
            DependencyProperty.Register(
                nameof(LeftTextOrientation),
                typeof(Orientation),
                typeof(SchematicMarkupItemUC),
                new PropertyMetadata(Orientation.Horizontal, OnLeftTextOrientationChanged));

        public string? LeftText
        {
            get => (string?)GetValue(LeftTextProperty);
            set => SetValue(LeftTextProperty, value);
        }

        public Inline? LeftTextContent
        {
            get => (Inline?)GetValue(LeftTextContentProperty);
            set => SetValue(LeftTextContentProperty, value);
        }

        public Style LeftTextBlockStyle
        {
            get => (Style)GetValue(LeftTextBlockStyleProperty);
            set => SetValue(LeftTextBlockStyleProperty, value);
        }

        public Orientation LeftTextOrientation
        {
            get => (Orientation)GetValue(LeftTextOrientationProperty);
            set => SetValue(LeftTextOrientationProperty, value);
        }

        private static void OnLeftTextChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is SchematicMarkupItemUC item)
                item.UpdateLeftTextBlock();
        }

        private static void OnLeftTextContentChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is SchematicMarkupItemUC item)
                item.UpdateLeftTextBlock();
        }

        private static void OnLeftTextBlockStyleChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is SchematicMarkupItemUC item)
                item.leftTextBlock.Style = item.LeftTextBlockStyle;
        }

        /// <summary>
        /// Orientation affects only the transform, so the text itself is not reloaded here.
        /// </summary>
        private static void OnLeftTextOrientationChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is SchematicMarkupItemUC item)
                item.UpdateTextBlocksZoom();
        }
        #endregion

        #region Top Text

        /// <summary>
        /// Top side has no orientation property: the top text is only ever scaled, never rotated.
        /// </summary>
        public static readonly DependencyProperty TopTextProperty =
            DependencyProperty.Register(
                nameof(TopText),
                typeof(string),
                typeof(SchematicMarkupItemUC),
                new PropertyMetadata(null, OnTopTextChanged));

        public static readonly DependencyProperty TopTextContentProperty =
            DependencyProperty.Register(
                nameof(TopTextContent),
                typeof(Inline),
                typeof(SchematicMarkupItemUC),
                new PropertyMetadata(null, OnTopTextContentChanged));

        public static readonly DependencyProperty TopTextBlockStyleProperty =
            DependencyProperty.Register(
                nameof(TopTextBlockStyle),
                typeof(Style),
                typeof(SchematicMarkupItemUC),
                new PropertyMetadata(null, OnTopTextBlockStyleChanged));

        public string? TopText
        {
            get => (string?)GetValue(TopTextProperty);
            set => SetValue(TopTextProperty, value);
        }

        public Inline? TopTextContent
        {
            get => (Inline?)GetValue(TopTextContentProperty);
            set => SetValue(TopTextContentProperty, value);
        }

        public Style TopTextBlockStyle
        {
            get => (Style)GetValue(TopTextBlockStyleProperty);
            set => SetValue(TopTextBlockStyleProperty, value);
        }

        private static void OnTopTextChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is SchematicMarkupItemUC item)
                item.UpdateTopTextBlock();
        }

        private static void OnTopTextContentChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is SchematicMarkupItemUC item)
                item.UpdateTopTextBlock();
        }

        private static void OnTopTextBlockStyleChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is SchematicMarkupItemUC item)
                item.topTextBlock.Style = item.TopTextBlockStyle;
        }

        #endregion

        #region Bottom Text

        /// <summary>
        /// Bottom side, like the top, supports text, inline content and style, but no rotation.
        /// </summary>
        public static readonly DependencyProperty BottomTextProperty =
            DependencyProperty.Register(
                nameof(BottomText),
                typeof(string),
                typeof(SchematicMarkupItemUC),
                new PropertyMetadata(null, OnBottomTextChanged));

        public static readonly DependencyProperty BottomTextContentProperty =
            DependencyProperty.Register(
                nameof(BottomTextContent),
                typeof(Inline),
                typeof(SchematicMarkupItemUC),
                new PropertyMetadata(null, OnBottomTextContentChanged));

        public static readonly DependencyProperty BottomTextBlockStyleProperty =
            DependencyProperty.Register(
                nameof(BottomTextBlockStyle),
                typeof(Style),
                typeof(SchematicMarkupItemUC),
                new PropertyMetadata(null, OnBottomTextBlockStyleChanged));

        public string? BottomText
        {
            get => (string?)GetValue(BottomTextProperty);
            set => SetValue(BottomTextProperty, value);
        }

        public Inline? BottomTextContent
        {
            get => (Inline?)GetValue(BottomTextContentProperty);
            set => SetValue(BottomTextContentProperty, value);
        }

        public Style BottomTextBlockStyle
        {
            get => (Style)GetValue(BottomTextBlockStyleProperty);
            set => SetValue(BottomTextBlockStyleProperty, value);
        }

        private static void OnBottomTextChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is SchematicMarkupItemUC item)
                item.UpdateBottomTextBlock();
        }

        private static void OnBottomTextContentChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is SchematicMarkupItemUC item)
                item.UpdateBottomTextBlock();
        }

        private static void OnBottomTextBlockStyleChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is SchematicMarkupItemUC item)
                item.bottomTextBlock.Style = item.BottomTextBlockStyle;
        }

        #endregion

        #region Is Selected

        /// <summary>
        /// Selection flag with no change callback. Within this class it is only ever set to true,
        /// in the mouse handler, and nothing here resets it to false.
        /// </summary>
        public static readonly DependencyProperty IsSelectedProperty =
            DependencyProperty.Register(
                nameof(IsSelected),
                typeof(bool),
                typeof(SchematicMarkupItemUC),
                new PropertyMetadata(false));

        public bool IsSelected
        {
            get => (bool)GetValue(IsSelectedProperty);
            set => SetValue(IsSelectedProperty, value);
        }

        #endregion

        /// <summary>
        /// Creates the converter on first access, which happens only when a vertical left text
        /// block needs its mirrored translation.
        /// </summary>
        private static InvertConverter InvertConverter
        {
            get
            {
                if (invertConverter == null)
                {
                    invertConverter = new InvertConverter();
                }

                return invertConverter;
            }
        }

        #endregion

        /// <summary>
        /// InitializeComponent must run first so the named elements exist. After that, every
        /// default value is copied into them by hand, since the change callbacks do not fire for
        /// defaults.
        /// </summary>
        public SchematicMarkupItemUC()
        {
            this.InitializeComponent();
            // These six assignments repeat what the Box* change callbacks would do. Properties set
            // later, for example from XAML attributes on this control, go through the callbacks
            // instead.
            this.highlighBorder.Width = this.BoxWidth;
            this.highlighBorder.Height = this.BoxHeight;
            this.highlighBorder.Background = this.BoxBackground;
            this.highlighBorder.BorderBrush = this.BoxBorderBrush;
            this.highlighBorder.BorderThickness = this.BoxBorderThickness;
            this.highlighBorder.CornerRadius = this.BoxCornerRadius;

            // With a null BoxTooltip by default, this just clears the tooltip. Each text update
            // shows an empty string until text or content is assigned.
            this.UpdateBoxTooltip();
            this.UpdateRightTextBlock();
            this.UpdateLeftTextBlock();
            this.UpdateTopTextBlock();
            this.UpdateBottomTextBlock();

            // The style properties default to null, so these lines clear any style until one is
            // assigned.
            this.rightTextBlock.Style = this.RightTextBlockStyle;
            this.leftTextBlock.Style = this.LeftTextBlockStyle;
            this.topTextBlock.Style = this.TopTextBlockStyle;
            this.bottomTextBlock.Style = this.BottomTextBlockStyle;

            // Ensure pixel snapping and layout rounding for crisp rendering at different zoom levels
            this.SnapsToDevicePixels = true;
            this.UseLayoutRounding = true;
            this.highlighBorder.SnapsToDevicePixels = true;

            // Builds the initial transforms, since the default ZoomFactor of 1.0 never triggers
            // OnZoomFactorChanged.
            this.UpdateTextBlocksZoom();
        }

		/// <summary>
		/// Marks the item selected before raising Click, so Click handlers already see IsSelected
		/// as true.
		/// </summary>
		private void HighlighBorder_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
		{
			IsSelected = true;
            // Marking the mouse event handled stops ordinary ancestor handlers for
            // MouseLeftButtonUp. Listeners should use the Click event instead.
            e.Handled = true;
			OnClick();
		}

		/// <summary>
		/// Virtual so a derived control can change or extend what a click raises. The event's
		/// source is this control, not the inner border.
		/// </summary>
		protected virtual void OnClick()
		{
			RaiseEvent(new RoutedEventArgs(ClickEvent, this));
		}


        /// <summary>
        /// Rebuilds a fresh render transform for every text block and replaces the previous one.
        /// Because these are render transforms, they change how the text is drawn but not the space
        /// layout reserves for it.
        /// </summary>
        private void UpdateTextBlocksZoom()
        {
            // Use ZoomFactor if positive, otherwise fall back to 1
            var zoomFactor = this.ZoomFactor > 0 ? this.ZoomFactor : 1.0;

            // Origin (0,0) is the text block's top-left corner, so the rotation and the scaling
            // both pivot there.
            this.rightTextBlock.RenderTransformOrigin = new Point(0, 0);
            var transform = new System.Windows.Media.TransformGroup();

            // A TransformGroup applies its children in order: rotate, then translate, then scale.
            if (this.RightTextOrientation == Orientation.Vertical)
            {
                // Rotating -90 degrees about the top-left maps (x, y) to (y, -x). Text 40 units
                // wide therefore ends up spanning y from -40 to 0, above its original top edge.
                transform.Children.Add(new System.Windows.Media.RotateTransform(-90d));
                // Binding the Y offset to ActualWidth shifts the rotated text back down. In the
                // 40-unit case it then spans y from 0 to 40, and the offset follows the width as
                // the text or its size changes.
                var translateTransform = this.CreateTranslateTransformForRotationFix(this.rightTextBlock, nameof(this.rightTextBlock.ActualWidth));
                transform.Children.Add(translateTransform);
            }

            // Scaling comes last, so the rotated and shifted text grows from the same top-left
            // pivot.
            transform.Children.Add(new System.Windows.Media.ScaleTransform(zoomFactor, zoomFactor));
            this.rightTextBlock.RenderTransform = transform;

            // Origin (1,0) is the top-right corner, so the left text's rotation and scaling pivot
            // there. Scaling then keeps the right edge in place.
            this.leftTextBlock.RenderTransformOrigin = new Point(1, 0);
            var leftTransform = new System.Windows.Media.TransformGroup();

            if (this.LeftTextOrientation == Orientation.Vertical)
            {
                leftTransform.Children.Add(new System.Windows.Media.RotateTransform(-90d));
                // The left side binds ActualHeight to the X offset, passed through InvertConverter
                // because mirror is true, to place the text after rotating it about the top-right
                // corner.
                var translateTransformLeft = this.CreateTranslateTransformForRotationFix(this.leftTextBlock, nameof(this.leftTextBlock.ActualHeight), true, true);                              
                leftTransform.Children.Add(translateTransformLeft);
            }

            leftTransform.Children.Add(new System.Windows.Media.ScaleTransform(zoomFactor, zoomFactor));
            this.leftTextBlock.RenderTransform = leftTransform;

            // Origin (0,1) is the bottom-left corner, so the scaled top text keeps its bottom edge
            // fixed.
            this.topTextBlock.RenderTransformOrigin = new Point(0, 1);
            this.topTextBlock.RenderTransform = new System.Windows.Media.ScaleTransform(zoomFactor, zoomFactor);

            // Origin (0,0) keeps the bottom text's top edge fixed while it scales.
            this.bottomTextBlock.RenderTransformOrigin = new Point(0, 0);
            this.bottomTextBlock.RenderTransform = new System.Windows.Media.ScaleTransform(zoomFactor, zoomFactor);
        }

        /// <summary>
        /// Returns a TranslateTransform whose X or Y is bound live to a size property of the given
        /// text block, so the offset stays correct after layout. Before the first layout pass,
        /// ActualWidth and ActualHeight are 0, and so is the offset.
        /// </summary>
        private System.Windows.Media.TranslateTransform CreateTranslateTransformForRotationFix(TextBlock textBlock, string textBlockProperty, bool translateX = false, bool mirror = false)
        {
            var translateTransformLeft = new System.Windows.Media.TranslateTransform();
            // The Source is the text block itself, and the path is the name of the property passed
            // in, such as ActualWidth.
            var translateTransformXBinding = new Binding(textBlockProperty) { Source = textBlock, Mode = BindingMode.OneWay};
            // Only the mirrored (left) case routes the value through the shared InvertConverter.
            if (mirror)
            {
                translateTransformXBinding.Converter = InvertConverter;
            }
            // translateX picks which axis the bound size drives: X for the left side, Y for the
            // right side.
            BindingOperations.SetBinding(translateTransformLeft, translateX ? System.Windows.Media.TranslateTransform.XProperty : System.Windows.Media.TranslateTransform.YProperty, translateTransformXBinding);
            return translateTransformLeft;
        }

        /// <summary>
        /// Builds a tooltip from the BoxTooltip template, or removes the tooltip when the template
        /// is null.
        /// </summary>
        private void UpdateBoxTooltip()
        {
            if (this.BoxTooltip == null)
            {
                this.highlighBorder.ToolTip = null;
                return;
            }

            // A ContentControl lets the DataTemplate be applied to SourceItem as its content.
            var contentControl = new ContentControl
            {
                ContentTemplate = this.BoxTooltip
            };

            // The OneWay binding to this control's SourceItem refreshes the tooltip when
            // SourceItem changes, without rebuilding the wrapper.
            contentControl.SetBinding(
                ContentControl.ContentProperty,
                new Binding(nameof(this.SourceItem))
                {
                    Source = this,
                    Mode = BindingMode.OneWay
                });

            // Replaces any previous tooltip wrapper, whose binding still points at this control.
            this.highlighBorder.ToolTip = contentControl;
        }

        /// <summary>
        /// Shows either a deep copy of RightTextContent or the RightText string, never both. The
        /// same pattern is repeated for the other three sides.
        /// </summary>
        private void UpdateRightTextBlock()
        {
            if (this.RightTextContent != null)
            {
                // Clearing Text and the existing inlines first makes sure the new copy is the only
                // content in the text block.
                this.rightTextBlock.Text = string.Empty;
                this.rightTextBlock.Inlines.Clear();
                // A copy is added instead of the caller's Inline, so the original object stays
                // where it is and is not tied to this text block.
                var inline = CloneInline(this.RightTextContent);
                // CloneInline returns null for inline types it does not handle. In that case the
                // text block is left empty rather than showing RightText.
                if (inline != null)
                {
                    this.rightTextBlock.Inlines.Add(inline);
                }
            }
            else
            {
                // Setting Text afterwards replaces the content with that string. A null RightText
                // shows as empty.
                this.rightTextBlock.Inlines.Clear();
                this.rightTextBlock.Text = this.RightText ?? string.Empty;
            }
        }

        /// <summary>
        /// Same rules as UpdateRightTextBlock, applied to the left text block.
        /// </summary>
        private void UpdateLeftTextBlock()
        {
            if (this.LeftTextContent != null)
            {
                this.leftTextBlock.Text = string.Empty;
                this.leftTextBlock.Inlines.Clear();
                var inline = CloneInline(this.LeftTextContent);
                if (inline != null)
                {
                    this.leftTextBlock.Inlines.Add(inline);
                }
            }
            else
            {
                this.leftTextBlock.Inlines.Clear();
                this.leftTextBlock.Text = this.LeftText ?? string.Empty;
            }
        }

        /// <summary>
        /// Same rules as UpdateRightTextBlock, applied to the top text block.
        /// </summary>
        private void UpdateTopTextBlock()
        {
            if (this.TopTextContent != null)
            {
                this.topTextBlock.Text = string.Empty;
                this.topTextBlock.Inlines.Clear();
                var inline = CloneInline(this.TopTextContent);
                if (inline != null)
                {
                    this.topTextBlock.Inlines.Add(inline);
                }
            }
            else
            {
                this.topTextBlock.Inlines.Clear();
                this.topTextBlock.Text = this.TopText ?? string.Empty;
            }
        }

        /// <summary>
        /// Same rules as UpdateRightTextBlock, applied to the bottom text block.
        /// </summary>
        private void UpdateBottomTextBlock()
        {
            if (this.BottomTextContent != null)
            {
                this.bottomTextBlock.Text = string.Empty;
                this.bottomTextBlock.Inlines.Clear();
                var inline = CloneInline(this.BottomTextContent);
                if (inline != null)
                {
                    this.bottomTextBlock.Inlines.Add(inline);
                }
            }
            else
            {
                this.bottomTextBlock.Inlines.Clear();
                this.bottomTextBlock.Text = this.BottomText ?? string.Empty;
            }
        }

        /// <summary>
        /// Deep-copies an Inline tree. It handles Run, LineBreak and Span, and types derived from
        /// Span match the Span case and come back as plain Span objects. Any other type returns
        /// null, and inside a Span such children are dropped.
        /// </summary>
        private static Inline? CloneInline(Inline source)
        {
            if (source == null)
            {
                return null;
            }

            // Run is tested before Span, and the two are separate branches of the Inline
            // hierarchy, so each source matches exactly one case.
            Inline? clone = source switch
            {
                Run => new Run(),
                LineBreak => new LineBreak(),
                Span => new Span(),
                _ => null
            };

            if (clone == null)
            {
                return null;
            }

            // Copies the source's local property values, such as Run.Text or a foreground set
            // directly on the source, before the children are attached.
            CopyDependencyProperties(source, clone);

            // A Span's children are not local property values, so they are copied by recursing
            // through span.Inlines. Unsupported children are skipped while the rest are kept.
            if (source is Span span && clone is Span spanClone)
            {
                foreach (var child in span.Inlines)
                {
                    var clonedChild = CloneInline(child);
                    if (clonedChild != null)
                    {
                        spanClone.Inlines.Add(clonedChild);
                    }
                }
            }

            return clone;
        }

        /// <summary>
        /// Copies every writable, locally set dependency property from source to target. Values
        /// that come from styles, inheritance or defaults are not local values, so they are not
        /// copied.
        /// </summary>
        private static void CopyDependencyProperties(DependencyObject source, DependencyObject target)
        {
            // GetLocalValueEnumerator lists only the properties set directly on the source object.
            var dpEnumerator = source.GetLocalValueEnumerator();
            while (dpEnumerator.MoveNext())
            {
                var entry = dpEnumerator.Current;
                var dp = entry.Property;

                // Read-only dependency properties cannot be set through SetValue, so they are
                // skipped.
                if (dp.ReadOnly)
                {
                    continue;
                }

                // A bound property gets the same binding object applied to the target, so the
                // target evaluates it in its own context, instead of receiving a snapshot of the
                // current value.
                var binding = BindingOperations.GetBindingBase(source, dp);
                if (binding != null)
                {
                    BindingOperations.SetBinding(target, dp, binding);
                }
                else
                {
                    // Unbound properties receive the source's current effective value.
                    target.SetValue(dp, source.GetValue(dp));
                }
            }
        }
    }
}

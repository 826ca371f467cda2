/*
 * A user control that pairs a main command with a popup list of items. The popup opens from the
 * dropdown button, from an arrow key pointing toward PopupDirection, from a touch swipe that way,
 * or from a touch held longer than 1000 ms. OnApplyTemplate looks up the template parts by name
 * and wires their events. OpenPopup parks Command in a holder field and nulls it while the list is
 * shown, and PopupClosed puts it back. A custom placement callback positions the popup,
 * PopupOpened recomputes PopupDirection from where it actually landed, and window moves or layout
 * updates reposition it or close it when the control leaves the window or screen.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;
using Point = System.Windows.Point;

namespace Meltazo.Calibration.Jalvifen.Views.Controls
{
    public class SplitButton : UserControl
    {
        /// <summary>
        /// Screen position of the placement target last seen by OnLocationChanged; an unchanged
        /// position makes that handler do nothing.
        /// </summary>
        private Point m_currentLocation = new Point();

        /// <summary>
        /// Setting Command calls ReconnectCanExecute, which subscribes to the new command's
        /// CanExecuteChanged so IsEnabled can follow it.
        /// </summary>
        public static readonly DependencyProperty CommandProperty = DependencyProperty.Register("Command", typeof(ICommand), typeof(SplitButton), new PropertyMetadata(CommandPropertyChangedCallBack));
        /// <summary>
        /// The change callback mirrors each new value into cmdParam, which OnApplyTemplate writes
        /// back into this property.
        /// </summary>
        public static readonly DependencyProperty CommandParameterProperty = DependencyProperty.Register("CommandParameter", typeof(object), typeof(SplitButton), new FrameworkPropertyMetadata(null, CommandArgumentPropertyChangedCallBack));

        /// <summary>
        /// Direction is the requested side; its callback copies every new value into
        /// PopupDirection, so setting it also resets the effective side.
        /// </summary>
        public static readonly DependencyProperty DirectionProperty = DependencyProperty.Register("Direction", typeof(PopupDirection), typeof(SplitButton), new PropertyMetadata(PopupDirection.Right, new PropertyChangedCallback(DirectionPropertyChangedCallback)));
        /// <summary>
        /// Effective side used by arrow keys, swipes and placement; PopupOpened overwrites it with
        /// the side the popup really landed on and PopupClosed resets it to Direction.
        /// </summary>
        public static readonly DependencyProperty PopupDirectionProperty = DependencyProperty.Register("PopupDirection", typeof(PopupDirection), typeof(SplitButton), new PropertyMetadata(PopupDirection.Right));
        /// <summary>
        /// Starts true; ItemsChanged sets it true only when Items is null, so an empty but non-null
        /// collection counts as not empty.
        /// </summary>
        public static readonly DependencyProperty IsItemsListEmptyProperty = DependencyProperty.Register("IsItemsListEmpty", typeof(bool), typeof(SplitButton), new PropertyMetadata(true));

        public static readonly DependencyProperty ItemsProperty = DependencyProperty.Register("Items", typeof(IEnumerable), typeof(SplitButton), new PropertyMetadata(null, new PropertyChangedCallback(ItemsChanged)));
        public static readonly DependencyProperty ItemTemplateProperty = DependencyProperty.Register("ItemTemplate", typeof(DataTemplate), typeof(SplitButton), new UIPropertyMetadata(null));

        /// <summary>
        /// Distance in device-independent units that a touch must move on one axis before it counts
        /// as a swipe; the default is 10.
        /// </summary>
        public static readonly DependencyProperty SwipeToleranceProperty = DependencyProperty.Register("SwipeTolerance", typeof(double), typeof(SplitButton), new PropertyMetadata(10.0));

        /// <summary>
        /// Registered on SplitButton itself, so this member hides the inherited ToolTip of the same
        /// name rather than setting it.
        /// </summary>
        public static readonly DependencyProperty ToolTipProperty = DependencyProperty.Register("ToolTip", typeof(object), typeof(SplitButton), new PropertyMetadata(null));

        /// <summary>
        /// Names the template must use for its parts; a part that is missing or of another type
        /// leaves its field null and its events unwired.
        /// </summary>
        private const string DROPDOWN_BUTTON_NAME = "DropDown_Button";
        private const string POPUP_NAME = "PART_Popup";
        private const string POPUPITEMSCONTROL_NAME = "PopupItemsControl";

        private Button m_dropDownButton;
        internal Popup m_popup;

        private ItemsControl m_itemsControl;
        /// <summary>
        /// Set by OpenPopup and cleared by the next arrow key release, which it marks handled.
        /// </summary>
        private bool m_popupOpening;

        /// <summary>
        /// Set by ClosePopup and cleared in PopupClosed; PopupIsVisibleChanged also overwrites it
        /// with the popup's IsVisible. CheckSwipeMovement skips refocusing while it is true.
        /// </summary>
        private bool m_popupClosing;
        /// <summary>
        /// True from the end of PopupOpened until PopupClosed; the dropdown button toggles on this
        /// flag rather than on IsOpen.
        /// </summary>
        private bool m_popupOpen;

        private Point m_touchStartPoint;

        /// <summary>
        /// Timestamp in milliseconds of the last touch down, compared with later touch events to
        /// detect a hold longer than 1000 ms.
        /// </summary>
        private int m_touchDownAtTimeStamp;

        /// <summary>
        /// Holds Command while the popup is open, so the main action cannot run from key or touch
        /// releases meant for the list.
        /// </summary>
        private ICommand m_popupOpenedButtonCommandHolder;
        /// <summary>
        /// Marks that an Enter, Space or touch began while the popup was open, so the matching
        /// release does not run Command or pass on as a tap; key-up always clears it.
        /// </summary>
        private bool m_popupOpenAtActionStart;
        /// <summary>
        /// Start of a touch inside the list, taken relative to this control, used to detect
        /// swipe-to-close.
        /// </summary>
        private Point m_popupTouchStartPoint;
        private Object cmdParam;

        /// <summary>
        /// Template parts are wired here, so every popup and list handler depends on this running
        /// first.
        /// </summary>
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            this.m_dropDownButton = this.GetTemplateChild(DROPDOWN_BUTTON_NAME) as Button;

            this.m_popup = this.GetTemplateChild(POPUP_NAME) as Popup;

            this.m_itemsControl = this.GetTemplateChild(POPUPITEMSCONTROL_NAME) as ItemsControl;

            if (this.m_dropDownButton != null)
            {
                this.m_dropDownButton.Click += this.m_dropDownButton_Click;
            }

            if (this.m_popup != null)
            {
                // Making this control the placement target means the custom placement callback
                // receives this control's size as targetSize.
                this.m_popup.PlacementTarget = this;

                this.m_popup.Opened += this.PopupOpened;
                this.m_popup.Closed += this.PopupClosed;
                this.m_popup.IsVisibleChanged += this.PopupIsVisibleChanged;

                // WPF calls this callback only when the popup's Placement is Custom, which the
                // template has to set.
                this.m_popup.CustomPopupPlacementCallback = this.SplitButtonPopupPlacement;

                // Both window moves and layout passes of this control can shift it on screen, so
                // either one triggers OnLocationChanged.
                Window.GetWindow(this.m_popup.PlacementTarget).LocationChanged += this.OnLocationChanged;
                this.m_popup.PlacementTarget.LayoutUpdated += this.OnLocationChanged;
            }

            if (this.m_itemsControl != null)
            {
                this.m_itemsControl.PreviewKeyUp += this.ItemsControlPreviewKeyUp;
                this.m_itemsControl.TouchMove += this.ItemsControlTouchMove;
                this.m_itemsControl.TouchDown += this.ItemsControlTouchDown;
                this.m_itemsControl.PreviewTouchUp += this.ItemsControlPreviewTouchUp;
                this.m_itemsControl.TouchLeave += this.ItemsControlTouchLeave;
                this.m_itemsControl.PreviewMouseUp += this.ItemsControlPreviewMouseUp;

                this.m_itemsControl.IsKeyboardFocusWithinChanged += this.ItemsControlIsKeyboardFocusWithinChanged;
            }

            // Reapplies the parameter captured by the change callback, then sets IsEnabled from
            // the current command's CanExecute now that the template exists.
            CommandParameter = cmdParam;
            Command_CanExecuteChanged(null, EventArgs.Empty);
        }

        /// <summary>
        /// Keeps an open popup attached to the control when the window moves or layout changes, and
        /// closes it when the control is no longer fully visible.
        /// </summary>
        private void OnLocationChanged(object sender, EventArgs e)
        {
            if (this.m_popup == null)
            {
                return;
            }

            FrameworkElement control = (FrameworkElement)this.m_popup.PlacementTarget;

            if (control.IsVisible && m_currentLocation != control.PointToScreen(new Point(0, 0)))
            {
                // Moving the offset by one and back makes the popup run placement again so it
                // follows the control; the net offset is unchanged.
                var offset = this.m_popup.HorizontalOffset;
                this.m_popup.HorizontalOffset = offset + 1;
                this.m_popup.HorizontalOffset = offset;

                FrameworkElement window = Window.GetWindow(this);

                m_currentLocation = this.m_popup.PlacementTarget.PointToScreen(new Point(0, 0));

                var controlOrigin = this.PointToScreen(new Point(0, 0));

                // Hides the popup when the control is clipped by its window or extends off screen.
                if (!IsControlVisible(controlOrigin, this, window))
                {
                    this.m_popup.IsOpen = false;
                }

                // Reruns PopupOpened so PopupDirection and focus match the popup's new position.
                if (this.m_popup.IsOpen)
                {
                    PopupOpened(sender, e);
                }
            }
        }

        /// <summary>
        /// The result is true only when the control is visible, its bounds lie fully inside the
        /// container, and its screen rectangle lies inside the primary screen or, failing that, the
        /// virtual screen.
        /// </summary>
        private static bool IsControlVisible(Point controlPosition, FrameworkElement control, FrameworkElement container)
        {
            if (!control.IsVisible)
            {
                return false;
            }

            var source = PresentationSource.FromVisual(control);
            // The diagonal of TransformToDevice holds the DPI scale factors; at 1.5 a screen point
            // of (300,150) becomes (200,100) in device-independent units, the units
            // SystemParameters uses.
            var screenSpaceDpiScalingMatrixX = source.CompositionTarget.TransformToDevice.M11;
            var screenSpaceDpiScalingMatrixY = source.CompositionTarget.TransformToDevice.M22;

            // Bounds of the control in the container's coordinates, checked against the
            // container's own area for v1.
            var controlRect = control.TransformToAncestor(container).TransformBounds(new Rect(0, 0, control.ActualWidth, control.ActualHeight));

            var controlRect2 = new Rect(
                (controlPosition.X / screenSpaceDpiScalingMatrixX),
                (controlPosition.Y / screenSpaceDpiScalingMatrixY),
                (control.ActualWidth / screenSpaceDpiScalingMatrixX),
                (control.ActualHeight / screenSpaceDpiScalingMatrixX));

            var visibleBounds = new Rect(0, 0, container.ActualWidth, container.ActualHeight);

            var primaryScreen = new Rect(
                0,
                0,
                SystemParameters.PrimaryScreenWidth,
                SystemParameters.PrimaryScreenHeight);

            var virtualScreen = new Rect(
                0,
                0,
                SystemParameters.VirtualScreenWidth,
                SystemParameters.VirtualScreenHeight);

            // Both corners must be inside, so a control partly outside the container fails.
            bool v1 = visibleBounds.Contains(controlRect.TopLeft) && visibleBounds.Contains(controlRect.BottomRight);

            bool v2 = true;
            if (((primaryScreen.Contains(controlRect2.TopLeft) && primaryScreen.Contains(controlRect2.BottomRight))) == false)
            {
                v2 = (virtualScreen.Contains(controlRect2.TopLeft) && virtualScreen.Contains(controlRect2.BottomRight));
            }

            return v1 && v2;
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        protected override void OnPreviewKeyDown(KeyEventArgs e)
        {
            // An arrow key pointing toward PopupDirection opens a closed popup and is marked
            // handled so it does not also move focus.
            if  ((e.Key == Key.Right && this.PopupDirection == PopupDirection.Right) ||
                (e.Key == Key.Left && this.PopupDirection == PopupDirection.Left) ||
                (e.Key == Key.Up && this.PopupDirection == PopupDirection.Up) ||
                (e.Key == Key.Down && this.PopupDirection == PopupDirection.Down))
            {
                if (this.m_popup != null && !this.m_popup.IsOpen)
                {
                    e.Handled = true;
                    this.OpenPopup();
                }
            }

            if (this.m_popup != null)
            {
                // Key.Return and Key.Enter share one value in WPF. Recording that the popup was
                // already open stops OnPreviewKeyUp from running Command on the release.
                if (e.Key == Key.Return || e.Key == Key.Space || e.Key == Key.Enter)
                {
                    if (this.m_popup.IsOpen)
                    {
                        this.m_popupOpenAtActionStart = true;
                    }
                }
            }

            base.OnPreviewKeyDown(e);
        }

        /// <summary>
        /// Selects the first item and gives keyboard focus to the first visual child of its
        /// container, or to the container when it has no children. Nothing is focused when the list
        /// is empty or the container has not been generated yet.
        /// </summary>
        private void SetFirstItemFocus()
        {
            if (this.m_itemsControl.HasItems)
            {
                this.m_itemsControl.Items.MoveCurrentToFirst();

                var globalSettingItemContainer = this.m_itemsControl.ItemContainerGenerator.ContainerFromIndex(0) as FrameworkElement;

                if (globalSettingItemContainer != null)
                {
                    if (VisualTreeHelper.GetChildrenCount(globalSettingItemContainer) > 0)
                    {
                        var listBoxItem = VisualTreeHelper.GetChild(globalSettingItemContainer, 0) as FrameworkElement;

                        if (listBoxItem != null)
                        {
                            Keyboard.Focus(listBoxItem);
                        }
                    }
                    else
                    {
                        Keyboard.Focus(globalSettingItemContainer);
                    }
                }
            }
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        protected override void OnPreviewKeyUp(KeyEventArgs e)
        {
            if (e.Key == Key.Right ||
                e.Key == Key.Left ||
                e.Key == Key.Up ||
                e.Key == Key.Down)
            {
                // Swallows the release of the arrow key that opened the popup.
                if (this.m_popupOpening)
                {
                    e.Handled = true;

                    this.m_popupOpening = false;
                }
            }

            // Runs Command on Enter or Space release unless the press started with the popup open;
            // while the popup is open Command is null, so nothing runs then either.
            if (e.Key == Key.Return || e.Key == Key.Space || e.Key == Key.Enter)
            {
                if (this.m_popupOpenAtActionStart == false)
                {
                    if (this.Command != null)
                    {
                        e.Handled = true;
                        this.Command.Execute(this.CommandParameter);
                    }
                }
            }

            // Cleared after every key release so the flag never outlives one press.
            this.m_popupOpenAtActionStart = false;

            if (this.m_popup != null)
            {
                if (e.Key == Key.Escape && this.m_popup.IsOpen)
                {
                    this.m_popup.IsOpen = false;
                }
            }

            base.OnPreviewKeyUp(e);
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        protected override void OnPreviewTouchDown(TouchEventArgs e)
        {
            // Start point and time of the touch, used for swipe distance and the 1000 ms hold
            // test.
            this.m_touchStartPoint = e.GetTouchPoint(this).Position;
            this.m_touchDownAtTimeStamp = e.Timestamp;

            base.OnPreviewTouchDown(e);

            // Lets OnPreviewTouchUp swallow the release of a touch that began on an open popup.
            if (this.m_popup != null)
            {
                if (this.m_popup.IsOpen)
                {
                    this.m_popupOpenAtActionStart = true;
                }
            }
        }

        /// <summary>
        /// Acts only while the popup is closed. A hold over 1000 ms opens the popup instead of
        /// passing the release on, so down at 5000 and up at 6200 opens it. A shorter touch reaches
        /// the base class unless it began with the popup open.
        /// </summary>
        protected override void OnPreviewTouchUp(TouchEventArgs e)
        {
            if (this.m_popup != null)
            {
                if (this.m_popup.IsOpen == false)
                {
                    if (e != null)
                    {
                        if (e.Timestamp - this.m_touchDownAtTimeStamp > 1000)
                        {
                            this.OpenPopup();
                        }
                        else
                        {
                            if (this.m_popupOpenAtActionStart)
                            {
                                this.m_popupOpenAtActionStart = false;
                            }
                            else
                            {
                                base.OnPreviewTouchUp(e);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Lifting a finger outside the control still counts as a swipe, so a fast swipe that
        /// leaves the bounds can open the popup.
        /// </summary>
        protected override void OnTouchLeave(TouchEventArgs e)
        {
            base.OnTouchLeave(e);

            this.CheckSwipeMovement(e);
        }

        protected override void OnPreviewTouchMove(TouchEventArgs e)
        {
            base.OnPreviewTouchMove(e);

            this.CheckSwipeMovement(e);
        }

        public ICommand Command
        {
            get { return (ICommand)this.GetValue(CommandProperty); }
            set { this.SetValue(CommandProperty, value); }
        }

        public object CommandParameter
        {
            get { return this.GetValue(CommandParameterProperty); }
            set { this.SetValue(CommandParameterProperty, value); }
        }

        /// <summary>
        /// Keeps cmdParam in step with the property so OnApplyTemplate can restore it.
        /// </summary>
        private static void CommandArgumentPropertyChangedCallBack(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var SplitButton = (SplitButton)d;
            SplitButton.cmdParam = e.NewValue;
        }

        /// <summary>
        /// Runs for every change of Command, including the null and restore done by OpenPopup and
        /// PopupClosed.
        /// </summary>
        private static void CommandPropertyChangedCallBack(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var SplitButton = (SplitButton)d;
            SplitButton.ReconnectCanExecute();
        }

        public PopupDirection Direction
        {
            get { return (PopupDirection)this.GetValue(DirectionProperty); }
            set { this.SetValue(DirectionProperty, value); }
        }

        private static void DirectionPropertyChangedCallback(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var SplitButton = (SplitButton)d;
            SplitButton.SetValue(PopupDirectionProperty, e.NewValue);
        }

        public PopupDirection PopupDirection
        {
            get { return (PopupDirection)this.GetValue(PopupDirectionProperty); }
            set { this.SetValue(PopupDirectionProperty, value); }
        }

        public bool IsItemsListEmpty
        {
            get { return (bool)this.GetValue(IsItemsListEmptyProperty); }
            set { this.SetValue(IsItemsListEmptyProperty, value); }
        }

        public IEnumerable Items
        {
            get { return (IEnumerable)this.GetValue(ItemsProperty); }
            set { this.SetValue(ItemsProperty, value); }
        }

        private static void ItemsChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            // Only null counts as empty; an empty collection sets false.
            d.SetValue(IsItemsListEmptyProperty, e.NewValue == null);
        }

        public DataTemplate ItemTemplate
        {
            get { return (DataTemplate)this.GetValue(ItemTemplateProperty); }
            set { this.SetValue(ItemTemplateProperty, value); }
        }

        public double SwipeTolerance
        {
            get { return (double)this.GetValue(SwipeToleranceProperty); }
            set { this.SetValue(SwipeToleranceProperty, value); }
        }

        [Bindable(true)]
        [Localizability(LocalizationCategory.ToolTip)]
        public Object ToolTip
        {
            get { return this.GetValue(ToolTipProperty); }
            set { this.SetValue(ToolTipProperty, value); }
        }

        /// <summary>
        /// While the popup is closed, movement past SwipeTolerance on either axis goes to
        /// CheckOpenDirection, and a touch held inside the tolerance for over 1000 ms opens the
        /// popup. With tolerance 10, a touch from (50,20) to (65,22) gives a difference of (15,2),
        /// which exceeds 10 on X.
        /// </summary>
        private void CheckSwipeMovement(TouchEventArgs e)
        {
            if (this.m_popup == null)
            {
                return;
            }

            if (this.m_popup.IsOpen == false)
            {
                Point diffPoint = GetDiffPoint(this.m_touchStartPoint, e.GetTouchPoint(this).Position);

                if (Math.Abs(diffPoint.X) > this.SwipeTolerance || Math.Abs(diffPoint.Y) > this.SwipeTolerance)
                {
                    this.CheckOpenDirection(diffPoint.X, diffPoint.Y);
                }
                else if (this.m_popup.IsOpen == false)
                {
                    if (e.Timestamp - this.m_touchDownAtTimeStamp > 1000)
                    {
                        this.OpenPopup();
                    }
                }
            }

            // Also runs right after an open in this same call; it marks the touch handled and
            // moves focus to the first item unless focus is already inside the list.
            if (this.m_popup.IsOpen)
            {
                if (this.m_popupClosing == false)
                {
                    e.Handled = true;

                    if (this.m_itemsControl.HasItems)
                    {
                        var globalSettingItemContainer = this.m_itemsControl.ItemContainerGenerator.ContainerFromIndex(0) as FrameworkElement;

                        if (globalSettingItemContainer != null)
                        {
                            if (VisualTreeHelper.GetChildrenCount(globalSettingItemContainer) > 0)
                            {
                                if (!this.m_itemsControl.IsKeyboardFocusWithin)
                                {
                                    var listBoxItem = VisualTreeHelper.GetChild(globalSettingItemContainer, 0) as FrameworkElement;
                                    Keyboard.Focus(listBoxItem);
                                }
                            }
                            else
                            {
                                Keyboard.Focus(globalSettingItemContainer);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The axis with the larger movement decides, and the popup opens only when that movement
        /// points toward PopupDirection. A difference of (15,2) opens a Right popup but not a Left
        /// one; (-8,-12) is vertical and opens an Up popup since -12 &lt; -10.
        /// </summary>
        private void CheckOpenDirection(double diffX, double diffY)
        {
            if (Math.Abs(diffX) > Math.Abs(diffY))
            {
                if ((diffX > this.SwipeTolerance && this.PopupDirection == PopupDirection.Right) || (diffX < -this.SwipeTolerance && this.PopupDirection == PopupDirection.Left))
                {
                    if (this.m_popup.IsOpen == false)
                    {
                        this.OpenPopup();
                    }
                }
            }
            else
            {
                if ((diffY > this.SwipeTolerance && this.PopupDirection == PopupDirection.Down) || (diffY < -this.SwipeTolerance && this.PopupDirection == PopupDirection.Up))
                {
                    if (this.m_popup.IsOpen == false)
                    {
                        this.OpenPopup();
                    }
                }
            }
        }

        /// <summary>
        /// Toggles on m_popupOpen, which becomes true only once PopupOpened has run.
        /// </summary>
        private void m_dropDownButton_Click(object sender, RoutedEventArgs e)
        {
            if (!this.m_popupOpen)
            {
                this.OpenPopup();
            }
            else
            {
                this.m_popup.IsOpen = false;
            }
        }

        /// <summary>
        /// Returns the preferred position first and the opposite side second, and WPF uses the
        /// first one that fits on screen. For Right in left-to-right flow with a 200x100 popup, an
        /// 80x30 target and zero offset, the horizontal offsets are [80,-200] and the vertical
        /// offsets [0,0].
        /// </summary>
        private CustomPopupPlacement[] SplitButtonPopupPlacement(Size popupSize, Size targetSize, Point offset)
        {
            double[] verticalOffsets = SplitButton.GetVerticalOffsets(this.PopupDirection, popupSize.Height, targetSize.Height, offset.Y);
            double[] horizontalOffsets = SplitButton.GetHorizontalOffsets(this.PopupDirection, popupSize.Width, targetSize.Width, offset.X, this.FlowDirection);

            CustomPopupPlacement placementX = new CustomPopupPlacement(
                new Point(horizontalOffsets[0], verticalOffsets[0]),
                PopupPrimaryAxis.Vertical);

            CustomPopupPlacement placementY = new CustomPopupPlacement(
                new Point(horizontalOffsets[1], verticalOffsets[1]),
                PopupPrimaryAxis.Horizontal);

            return new[] { placementX, placementY };
        }

        /// <summary>
        /// Both entries start at the given offset; index 0 is the preferred side and index 1 the
        /// fallback.
        /// </summary>
        private static double[] GetHorizontalOffsets(PopupDirection horizontalPlacement, double popupWidth, double targetWidth, double offsetWidth, FlowDirection flowDirection)
        {
            var horizontalOffsets = Enumerable.Repeat(offsetWidth, 2).ToArray();

            // In right-to-left flow every result shifts left by the target's width.
            double horizontalFlow;
            if (flowDirection == FlowDirection.LeftToRight)
            {
                horizontalFlow = 0;
            }
            else
            {
                horizontalFlow = -targetWidth;
            }

            switch (horizontalPlacement)
            {
                case PopupDirection.Left:
                    horizontalOffsets[0] += -popupWidth + horizontalFlow;
                    horizontalOffsets[1] += targetWidth + horizontalFlow;

                    break;

                case PopupDirection.Right:
                    horizontalOffsets[0] += targetWidth + horizontalFlow;
                    horizontalOffsets[1] += -popupWidth + horizontalFlow;

                    break;

                // Up and Down align the popup with the target's left edge plus one unit, which
                // PopupOpened reads as Right before its vertical checks replace it.
                case PopupDirection.Up:
                    horizontalOffsets[0] += 1 + horizontalFlow;
                    horizontalOffsets[1] += 1 + horizontalFlow;

                    break;

                case PopupDirection.Down:
                    horizontalOffsets[0] += 1 + horizontalFlow;
                    horizontalOffsets[1] += 1 + horizontalFlow;

                    break;

                // Any other value is placed as Right.
                default:
                    horizontalOffsets[0] += targetWidth + horizontalFlow;
                    horizontalOffsets[1] += -popupWidth + horizontalFlow;

                    break;
            }

            return horizontalOffsets;
        }

        /// <summary>
        /// Left and Right keep the tops aligned. Up puts the popup above with a fallback below,
        /// Down does the reverse, so Up with a 100-high popup and a 30-high target gives [-100,30].
        /// </summary>
        private static double[] GetVerticalOffsets(PopupDirection verticalPlacement, double popupHeight, double targetHeight, double offsetHeight)
        {
            var verticalOffsets = Enumerable.Repeat(offsetHeight, 2).ToArray();

            switch (verticalPlacement)
            {
                case PopupDirection.Left:
                    verticalOffsets[0] += 0;
                    verticalOffsets[1] += 0;

                    break;

                case PopupDirection.Right:
                    verticalOffsets[0] += 0;
                    verticalOffsets[1] += 0;

                    break;

                case PopupDirection.Up:
                    verticalOffsets[0] += -popupHeight;
                    verticalOffsets[1] += targetHeight;

                    break;

                case PopupDirection.Down:
                    verticalOffsets[0] += targetHeight;
                    verticalOffsets[1] += -popupHeight;

                    break;

                default:
                    verticalOffsets[0] += 0;
                    verticalOffsets[1] += 0;

                    break;
            }

            return verticalOffsets;
        }

        /// <summary>
        /// Does nothing when Items is null. Otherwise Command is parked and nulled before opening,
        /// so releases that land while the list is shown cannot run the main action.
        /// </summary>
        private void OpenPopup()
        {
            if (this.Items != null)
            {
                if (this.Command != null)
                {
                    this.m_popupOpenedButtonCommandHolder = this.Command;
                    this.Command = null;
                }

                this.m_popupOpening = true;

                this.m_popup.IsOpen = true;
                this.m_popup.Focus();
            }
        }

        /// <summary>
        /// Infers the side the popup really took by comparing the screen origins of its child and
        /// of the target, since placement may have fallen back to the opposite side.
        /// </summary>
        private void PopupOpened(object sender, EventArgs e)
        {
            var childScreenOrigin = this.m_popup.Child.PointToScreen(new Point(0, 0));
            var parentScreenOrigin = this.m_popup.PlacementTarget.PointToScreen(new Point(0, 0));

            PopupDirection childDirection = this.Direction;

            // Both X tests allow a one-unit margin; with equal X, X+1 is greater, so an origin
            // directly under or over the target first reads as Right.
            if (childScreenOrigin.X+1 < parentScreenOrigin.X)
            {
                childDirection = PopupDirection.Left;
            }

            if (childScreenOrigin.X + 1 > parentScreenOrigin.X)
            {
                childDirection = PopupDirection.Right;
            }

            // Above the target means Up, unless Direction is horizontal, in which case the
            // horizontal result from the same rules wins again.
            if (childScreenOrigin.Y < parentScreenOrigin.Y)
            {
                childDirection = PopupDirection.Up;

                if (this.Direction == PopupDirection.Left || this.Direction == PopupDirection.Right)
                {
                    if (childScreenOrigin.X + 1 > parentScreenOrigin.X)
                    {
                        childDirection = PopupDirection.Right;
                    }

                    if (childScreenOrigin.X + 1 < parentScreenOrigin.X)
                    {
                        childDirection = PopupDirection.Left;
                    }
                }
            }

            // Below the target always wins as Down.
            if (childScreenOrigin.Y > parentScreenOrigin.Y)
            {
                childDirection = PopupDirection.Down;
            }

            this.PopupDirection = childDirection;

            this.SetFirstItemFocus();

            // Set last, so the dropdown button sees the popup as open only after direction and
            // focus are settled.
            this.m_popupOpen = true;
        }

        private void PopupIsVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // Copies the popup's current visibility into the closing flag on every visibility
            // change.
            this.m_popupClosing = this.m_popup.IsVisible;
        }

        /// <summary>
        /// The flag is raised before IsOpen is cleared so handlers running during the close see it.
        /// </summary>
        private void ClosePopup()
        {
            this.m_popupClosing = true;
            this.m_popup.IsOpen = false;
        }

        private void PopupClosed(object sender, EventArgs e)
        {
            this.m_popupClosing = false;

            // Restores Command only if nothing assigned a new one while open; the holder keeps its
            // value afterwards.
            this.PopupDirection = this.Direction;

            this.m_popupOpen = false;

            if (this.Command == null)
            {
                this.Command = this.m_popupOpenedButtonCommandHolder;
            }
        }

        /// <summary>
        /// The popup's open state follows keyboard focus: focus leaving the list closes it, and
        /// focus entering it opens it.
        /// </summary>
        private void ItemsControlIsKeyboardFocusWithinChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            this.m_popup.IsOpen = this.m_itemsControl.IsKeyboardFocusWithin;
        }

        private void ItemsControlPreviewKeyUp(object sender, KeyEventArgs e)
        {
            // Tab is left alone so focus can move between items, which keeps the popup open while
            // focus stays inside the list.
            if (e.Key == Key.Tab)
            {
                return;
            }

            if (e.Key == Key.Escape)
            {
                this.ClosePopup();

                Keyboard.Focus(this);
            }

            // Key.Return and Key.Enter are the same key. It is marked handled so the control's own
            // key-up does not run Command, and focus returns to the control.
            if (e.Key == Key.Return || e.Key == Key.Enter)
            {
                this.ClosePopup();

                e.Handled = true;

                Keyboard.Focus(this);
            }
        }

        /// <summary>
        /// Any mouse button release in the list closes the popup; the event is not marked handled,
        /// so items still receive it.
        /// </summary>
        private void ItemsControlPreviewMouseUp(object sender, MouseButtonEventArgs e)
        {
            this.ClosePopup();
        }

        private void ItemsControlTouchLeave(object sender, TouchEventArgs e)
        {
            ItemsControlCheckSwipeMovement(e);
        }

        private void ItemsControlTouchDown(object sender, TouchEventArgs e)
        {
            // Measured against this control, the same reference ItemsControlCheckSwipeMovement
            // uses.
            this.m_popupTouchStartPoint = e.GetTouchPoint(this).Position;
        }

        /// <summary>
        /// Any touch release inside the list closes the popup.
        /// </summary>
        private void ItemsControlPreviewTouchUp(object sender, TouchEventArgs e)
        {
            this.ClosePopup();
        }

        private void ItemsControlTouchMove(object sender, TouchEventArgs e)
        {
            this.ItemsControlCheckSwipeMovement(e);
        }

        /// <summary>
        /// Works like CheckSwipeMovement but starts from the touch-down inside the list and can
        /// only close the popup.
        /// </summary>
        private void ItemsControlCheckSwipeMovement(TouchEventArgs e)
        {
            Point diffPoint = GetDiffPoint(this.m_popupTouchStartPoint, e.GetTouchPoint(this).Position);

            if (Math.Abs(diffPoint.X) > this.SwipeTolerance || Math.Abs(diffPoint.Y) > this.SwipeTolerance)
            {
                this.CheckCloseDirection(diffPoint.X, diffPoint.Y);
            }
        }

        /// <summary>
        /// A swipe away from the popup's side closes it: with PopupDirection Right, a difference of
        /// (-15,3) is horizontal with -15 &lt; -10, so the popup closes.
        /// </summary>
        private void CheckCloseDirection(double diffX, double diffY)
        {
            if (Math.Abs(diffX) > Math.Abs(diffY))
            {
                if ((diffX > this.SwipeTolerance && this.PopupDirection == PopupDirection.Left) ||
                    (diffX < -this.SwipeTolerance && this.PopupDirection == PopupDirection.Right))
                {
                    if (this.m_popup.IsOpen)
                    {
                        this.ClosePopup();
                    }
                }
            }
            else
            {
                if ((diffY > this.SwipeTolerance && this.PopupDirection == PopupDirection.Up) ||
                    (diffY < -this.SwipeTolerance && this.PopupDirection == PopupDirection.Down))
                {
                    if (this.m_popup.IsOpen)
                    {
                        this.ClosePopup();
                    }
                }
            }
        }

        private static Point GetDiffPoint(Point startPoint, Point endPoint)
        {
            return new Point(endPoint.X - startPoint.X, endPoint.Y - startPoint.Y);
        }

        /// <summary>
        /// Removing before adding leaves at most one subscription on this command, however often
        /// Command is set to it.
        /// </summary>
        private void ReconnectCanExecute()
        {
            if (this.Command != null)
            {
                this.Command.CanExecuteChanged -= this.Command_CanExecuteChanged;
                this.Command.CanExecuteChanged += this.Command_CanExecuteChanged;
            }
        }

        /// <summary>
        /// IsEnabled follows CanExecute. While Command is null, for example when the popup is open,
        /// IsEnabled keeps its last value.
        /// </summary>
        private void Command_CanExecuteChanged(object sender, EventArgs e)
        {
            if (this.Command != null)
            {
                this.IsEnabled = Command.CanExecute(CommandParameter);
            }
        }
    }
}

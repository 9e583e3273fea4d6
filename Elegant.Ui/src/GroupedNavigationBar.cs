/*
 * A Windows Forms control that shows groups of items under headers and lays them out in one of
 * three behavior modes. In Normal mode all groups are stacked inside an inner content container
 * that can scroll vertically. In Accordion mode one expanded group fills the space between the
 * headers. In Outlook mode an icon bar and a chosen number of headers sit at the bottom, with the
 * expanded group's content above them. Changes to the Groups list go through Groups_Changed, which
 * creates a header and an upper border line per group, keeps the lookup dictionaries and parents
 * content controls; visibility, expansion and content changes come back through group event
 * handlers that rebuild the visible-groups cache, enforce the expansion rules, recompute the
 * scroll bar and relayout, while a static wheel hook routes wheel input under the cursor to the
 * nearest enclosing bar.
 */
namespace Elegant.Ui
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Diagnostics.CodeAnalysis;
    using System.Drawing;
    using System.Windows.Forms;
    using Elegant.Ui.NavigationBarProperties;

    /// <summary>
    /// The control implements ISupportInitialize so that designer-generated code can wrap property
    /// setting and group creation in BeginInit/EndInit. While Initializing is true,
    /// UpdateVerticalScrollBar does nothing and layout of both the bar and its Normal-mode
    /// container stays suspended.
    /// </summary>
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling",
        Justification = "GroupedNavigationBar brings significant member coupling which cannot be avoided without moving existing stable code to another file which is not a good idea either.")]
    [ToolboxItem(true)]
    [ToolboxBitmap(typeof(GroupedNavigationBar), "ToolboxIcons.GroupedNavigationBar.ico")]
    [Description("Grouped Navigation Bar control.")]
    [Designer("Elegant.Ui.GroupedNavigationBarDesigner, Elegant.Ui.NavigationBar.Design, Version=4.6.0.3, Culture=neutral, PublicKeyToken=e7c2d1dbad6925e1")]
    public class GroupedNavigationBar : Control, ISupportInitialize
    {
        #region Static constructor

        #region Variables & resources

        /// <summary>
        /// Gets the default value of the GroupHeaderFont property.
        /// </summary>
        /// <value>The default value of the GroupHeaderFont property.</value>
        public static readonly Font DefaultGroupHeaderFont = new Font(Control.DefaultFont, FontStyle.Bold);

        /// <summary>
        /// Gets the default value of the MinimizedTitleFont property.
        /// </summary>
        /// <value>The default value of the MinimizedTitleFont property.</value>
        public static readonly Font DefaultMinimizedTitleFont = new Font("Arial", 12, FontStyle.Bold);

        /// <summary>
        /// Gets the default value of the CaptionFont property.
        /// </summary>
        /// <value>The default value of the CaptionFont property.</value>
        public static readonly Font DefaultCaptionFont = new Font("Arial", 12, FontStyle.Bold);

        /// <summary>
        /// One listener is shared by every instance. It holds no reference to any bar; for wheel
        /// input it finds the target bar from the cursor position each time it is called.
        /// </summary>
        private static readonly InputSpyListener _inputSpyListener = new InputSpyListener();

        #endregion

        #region .cctor

        static GroupedNavigationBar()
        {
            // The default embedded theme is loaded only when no theme for this product is loaded
            // yet and the skin editor is not active. A theme the application loaded earlier is
            // therefore kept.
            if (!SkinManager.SkinEditorMode && !SkinManager.IsThemeLoaded(Product.NavigationBar))
            {
                SkinManager.LoadDefaultEmbeddedTheme(Product.NavigationBar, false);
            }
            // Because this runs in the type initializer, the listener is registered once per
            // process, before the first instance is constructed or a static member is used.
            InputSpy.RegisterListener(_inputSpyListener);
        }

        #endregion

        #endregion

        #region Constructors

        public GroupedNavigationBar()
        {
            // Groups_Changed is the one place where headers, border lines and content controls are
            // created or removed for groups, so it is attached as soon as the list exists.
            _groups = new ListWithEvents<NavigationBarGroup>();
            _groups.Changed += Groups_Changed;
            _visibleGroupsCache = new List<NavigationBarGroup>();
            // Layout is suspended while the child controls are created, and it is resumed with
            // false, so no layout pass runs until the bar is actually laid out later.
            SuspendLayout();
            try
            {
                // Setting Size here already runs OnSizeChanged before any child exists. That path
                // works only because _visibleGroupsCache was created just above, ContentRectangle
                // checks _caption for null, and PerformLayout checks _normalModeContentContainer
                // for null.
                Size = new Size(100, 300);

                // Every child starts with empty bounds. OnLayout and the mode-specific layout
                // methods position them later, and parts that the current mode does not use are
                // kept at Rectangle.Empty.
                VScrollBar = new VerticalScrollBar();
                VScrollBar.Bounds = Rectangle.Empty;
                VScrollBar.ValueChanged += VScrollBar_ValueChanged;
                Controls.Add(VScrollBar);

                _caption = new NavigationBarCaption(this);
                _caption.Bounds = Rectangle.Empty;
                Controls.Add(_caption);

                _outlookIconBar = new NavigationBarOutlookIconBar(this);
                _outlookIconBar.Bounds = Rectangle.Empty;
                Controls.Add(_outlookIconBar);

                _normalModeContentContainer = new GroupedNavigationBarNormalModeContentContainer(this);
                _normalModeContentContainer.Bounds = Rectangle.Empty;
                Controls.Add(_normalModeContentContainer);

                // There are two shared upper border lines. In Accordion layout the top one sits
                // above the first visible header and the bottom one sits after an expanded group's
                // content. In Outlook layout the bottom one marks the top of the header stack.
                // OnLayout resets both to empty before each mode layout.
                _groupHeaderUpperBorderLineBottom = new NavigationBarGroupHeaderUpperBorderLine(this);
                _groupHeaderUpperBorderLineBottom.Bounds = Rectangle.Empty;
                Controls.Add(_groupHeaderUpperBorderLineBottom);

                _groupHeaderUpperBorderLineTop = new NavigationBarGroupHeaderUpperBorderLine(this);
                _groupHeaderUpperBorderLineTop.Bounds = Rectangle.Empty;
                Controls.Add(_groupHeaderUpperBorderLineTop);

                _outlookHeadersSplitter = new NavigationBarOutlookHeadersSplitter(this);
                _outlookHeadersSplitter.Bounds = Rectangle.Empty;
                Controls.Add(_outlookHeadersSplitter);

                _outlookMinimizedContentDropDown = new NavigationBarOutlookMinimizedContentDropDown(this);
                _outlookMinimizedContentDropDown.Bounds = Rectangle.Empty;
                Controls.Add(_outlookMinimizedContentDropDown);
            }
            finally
            {
                ResumeLayout(false);
            }
        }

        #endregion

        #region Instance

        #region Variables & resources

        /// <summary>
        /// In Normal mode this container is the parent of the headers, border lines and content
        /// controls. In the other modes those controls are children of the bar itself, and OnLayout
        /// gives this container empty bounds.
        /// </summary>
        private readonly GroupedNavigationBarNormalModeContentContainer _normalModeContentContainer;
        /// <summary>
        /// Holds the groups whose Visible is true, in Groups order. RebuildVisibleGroupsCache
        /// rebuilds it after collection and visibility changes. Measuring, Outlook header indexing,
        /// expansion rules and GetVisibleGroupByIndex all read it.
        /// </summary>
        private readonly List<NavigationBarGroup> _visibleGroupsCache;
        private readonly ListWithEvents<NavigationBarGroup> _groups;

        private Padding _itemPadding = NavigationBarGroupItemsContainer.DefaultItemPadding;
        private GroupedNavigationBarItemDisplayMode _itemDisplayMode = GroupedNavigationBarItemDisplayMode.SmallImageTextHorizontal;
        private bool _showItemExpandTips = true;

        /// <summary>
        /// Per-group border lines are kept both in a list, in insertion order, for bulk
        /// reparenting, and in a dictionary keyed by group, for lookups. Groups_Changed adds and
        /// removes entries in both together.
        /// </summary>
        private readonly List<NavigationBarGroupHeaderUpperBorderLine> _groupHeaderUpperBorderLines = new List<NavigationBarGroupHeaderUpperBorderLine>();
        private readonly Dictionary<NavigationBarGroup, NavigationBarGroupHeaderUpperBorderLine> _groupHeaderUpperBorderLinesByGroups = new Dictionary<NavigationBarGroup, NavigationBarGroupHeaderUpperBorderLine>();

        /// <summary>
        /// The fonts start as the shared static defaults. The ShouldSerialize methods compare
        /// against those same instances by reference.
        /// </summary>
        private Font _groupHeaderFont = DefaultGroupHeaderFont;
        private Font _minimizedTitleFont = DefaultMinimizedTitleFont;
        private Font _captionFont = DefaultCaptionFont;

        /// <summary>
        /// These are cached NativeFont wrappers. The matching NativeFont getters create them lazily
        /// and replace them when the wrapped Font is no longer the current property value.
        /// </summary>
        private NativeFont _itemsNativeFont;
        private Font _itemsFont;

        private bool _outlookHeadersSplitterVisible = true;

        /// <summary>
        /// This is the number of small-change steps per wheel notch. With VScrollBarSmallChange at
        /// 12, one notch moves the scroll value by 36.
        /// </summary>
        private const int WheelScrollLinesCount = 3;

        private string _minimizedTitleText;
        private NativeFont _groupHeaderNativeFont;
        private NativeFont _minimizedTitleNativeFont;
        private NativeFont _captionNativeFont;

        private bool _showMoreButtonsItemVisible = true;
        private bool _showFewerButtonsItemVisible = true;
        private bool _addOrRemoveButtonsItemVisible = true;

        private readonly NavigationBarOutlookIconBar _outlookIconBar;
        private readonly NavigationBarOutlookHeadersSplitter _outlookHeadersSplitter;

        private bool _displayOnlySmallImagesInOutlookIconBar = true;

        private GroupedNavigationBarItemActionMode _itemActionMode = GroupedNavigationBarItemActionMode.RadioSelection;
        private GroupedNavigationBarGroupHeaderImageMode _groupHeaderImageMode = GroupedNavigationBarGroupHeaderImageMode.SmallImages;

        private bool _allowCollapseAllGroups = true;

        /// <summary>
        /// These are the header list and the lookups by group. _contentControlsByGroups holds an
        /// entry for every registered group, and that entry is null for a group without content.
        /// </summary>
        private readonly List<NavigationBarGroupHeader> _groupHeaders = new List<NavigationBarGroupHeader>();
        private readonly Dictionary<NavigationBarGroup, NavigationBarGroupHeader> _headersByGroups = new Dictionary<NavigationBarGroup, NavigationBarGroupHeader>();
        private readonly Dictionary<NavigationBarGroup, System.Windows.Forms.Control> _contentControlsByGroups = new Dictionary<NavigationBarGroup, System.Windows.Forms.Control>();

        private readonly NavigationBarCaption _caption;
        private readonly NavigationBarGroupHeaderUpperBorderLine _groupHeaderUpperBorderLineBottom;
        private readonly NavigationBarGroupHeaderUpperBorderLine _groupHeaderUpperBorderLineTop;
        private readonly NavigationBarOutlookMinimizedContentDropDown _outlookMinimizedContentDropDown;

        private bool _outlookIconBarVisible = true;
        private bool _outlookIconBarDropDownVisible = true;
        private bool _captionVisible = true;
        private bool _hideOnCloseButtonClick = true;

        private bool _groupExpandButtonsVisible = true;

        /// <summary>
        /// Stores the height a content control had when it left Normal mode, or when it joined
        /// while the bar was not in Normal mode. The height is restored on the switch back to
        /// Normal mode, because the Accordion and Outlook layouts resize content controls to fill
        /// the available space.
        /// </summary>
        private readonly Dictionary<System.Windows.Forms.Control, int> _preservedContentControlHeights = new Dictionary<System.Windows.Forms.Control, int>();

        /// <summary>
        /// Null means no width has been set. The bar only stores this value and does not use it in
        /// layout here.
        /// </summary>
        private int? _outlookMinimizedContentPopupUserDefinedWidth;

        /// <summary>
        /// This flag is true only while base.OnVisibleChanged runs. During that time,
        /// ReflectGroupPreferredSizeChanged calls return at once, and OnVisibleChanged performs a
        /// single update afterwards.
        /// </summary>
        private bool _freezeGroupPreferredSizeChangesTracking;

        private bool _minimizeButtonVisible;
        private bool _closeButtonVisible;
        private NavigationBarCaptionMinimizeButtonDirection _minimizeButtonDirection;

        private bool _borderVisible;

        #endregion

        #region Methods

        /// <summary>
        /// Routes a wheel notification to the bar under the cursor. It takes the managed control at
        /// the screen cursor position and walks up its parents to the nearest GroupedNavigationBar.
        /// It returns false when there is no such bar, when keyboard focus is on a descendant
        /// window of that bar, or when the bar is disabled. Otherwise it returns the result of that
        /// bar's ProcessMouseWheel.
        /// </summary>
        private static bool OnInputSpyMouseWheel(InputSpyMouseEventArgs e)
        {
            Point mousePosition = Cursor.Position;
            // FromPoint yields null when the window under the cursor has no managed control, and
            // that case ends with false below.
            System.Windows.Forms.Control control = Control.FromPoint(mousePosition);

            var navigationBar = control as GroupedNavigationBar;
            if (navigationBar == null)
            {
                if (control == null)
                {
                    return false;
                }
                System.Windows.Forms.Control parent = control.Parent;
                while (parent != null)
                {
                    navigationBar = parent as GroupedNavigationBar;
                    if (navigationBar != null)
                    {
                        break;
                    }
                    parent = parent.Parent;
                }
                if (navigationBar == null)
                {
                    return false;
                }
            }
            // IsChild is nonzero when the focused window is a descendant of the bar, and then the
            // wheel is left alone here. Focus on the bar's own window does not count, so a focused
            // bar is still handled.
            if (WinApi.IsChild(navigationBar.Handle, WinApi.GetFocus()) != 0)
            {
                return false;
            }
            if (!navigationBar.Enabled)
            {
                return false;
            }

            // ProcessMouseWheel works in client coordinates, so the screen position is converted
            // before the args are built.
            Point clientMousePosition = navigationBar.PointToClient(mousePosition);
            return navigationBar.ProcessMouseWheel(new MouseEventArgs(e.Button, e.Clicks, clientMousePosition.X,
                clientMousePosition.Y, e.Delta));
        }

        /// <summary>
        /// Scrolls the Normal-mode content by whole notches and returns whether the wheel was
        /// taken. The step is -Delta / MouseWheelScrollDelta * 12 * 3. For example, Delta -120 with
        /// the standard 120 gives 120/120*36 = 36, which moves down, and Delta 120 gives -36.
        /// Integer division makes partial notches such as 60 into 0, which leaves the value
        /// unchanged but still returns true.
        /// </summary>
        private bool ProcessMouseWheel(MouseEventArgs e)
        {
            // _vScrollRequired can be true only in Normal mode with content taller than the
            // content rectangle. Otherwise the wheel is never taken.
            if (!_vScrollRequired)
            {
                return false;
            }
            int valueChange = -e.Delta / SystemInformation.MouseWheelScrollDelta *
                VScrollBarSmallChange * WheelScrollLinesCount;
            // When the value is already at or below zero, scrolling up is reported as not handled.
            if (valueChange < 0 && VScrollBar.Value <= 0)
            {
                return false;
            }
            // This code treats Maximum - LargeChange as the last reachable value. For example,
            // Maximum 800 and LargeChange 300 give 500. From Value 480, a step of +36 clamps to
            // 500 and returns true. The next step down returns false because the value is already
            // 500.
            int maximumReachableValue = VScrollBar.Maximum - VScrollBar.LargeChange;
            if (valueChange > 0 && VScrollBar.Value + valueChange >= maximumReachableValue)
            {
                if (VScrollBar.Value < maximumReachableValue)
                {
                    VScrollBar.Value = maximumReachableValue;
                    return true;
                }
                return false;
            }
            // Upward steps are clamped at Minimum. For example, with Minimum 0, Value 20 and a
            // step of -36 land on 0 rather than -16.
            VScrollBar.Value = Math.Max(VScrollBar.Minimum, VScrollBar.Value + valueChange);
            return true;
        }

        /// <summary>
        /// Wheel messages sent to the bar's own window take the same path. The handled result is
        /// not needed here.
        /// </summary>
        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            ProcessMouseWheel(e);
        }

        /// <summary>
        /// Forgets a recorded height. It is used when a content control leaves its group, so a
        /// stale height is never restored onto it later.
        /// </summary>
        private void RemovePreservedContentControlHeight(System.Windows.Forms.Control control)
        {
            if (control == null)
            {
                throw new ArgumentNullException("control");
            }
            if (_preservedContentControlHeights.ContainsKey(control))
            {
                _preservedContentControlHeights.Remove(control);
            }
        }

        /// <summary>
        /// Overwrites any earlier entry, so the height recorded most recently before a return to
        /// Normal mode is the one restored.
        /// </summary>
        private void PreserveContentControlHeight(System.Windows.Forms.Control control)
        {
            if (control == null)
            {
                throw new ArgumentNullException("control");
            }
            _preservedContentControlHeights[control] = control.Height;
        }

        /// <summary>
        /// Returns null when no height was recorded, for example for a control added while the bar
        /// was already in Normal mode. The caller then keeps the control's current height.
        /// </summary>
        private int? GetPreservedContentControlHeight(System.Windows.Forms.Control control)
        {
            if (control == null)
            {
                throw new ArgumentNullException("control");
            }
            int height;
            if (_preservedContentControlHeights.TryGetValue(control, out height))
            {
                return height;
            }
            return null;
        }

        /// <summary>
        /// Finds the deepest child under a client point by calling GetChildAtPoint level by level.
        /// Each level needs its own client coordinates, so the point goes through screen
        /// coordinates each time. The hit is then classified by its nearest ancestor: an item
        /// first, then a group header, then an Outlook icon-bar header button, and anything else is
        /// Other.
        /// </summary>
        public NavigationBarHitTestResult HitTest(Point clientPoint)
        {
            System.Windows.Forms.Control control = GetChildAtPoint(clientPoint);
            Point screenPoint = PointToScreen(clientPoint);
            System.Windows.Forms.Control child = control;
            while (child != null)
            {
                control = child;
                child = control.GetChildAtPoint(control.PointToClient(screenPoint));
            }
            // If nothing is hit, or Control.IsChild does not place the hit inside this bar, the
            // result is null.
            if (control == null || !Control.IsChild(this, control))
            {
                return null;
            }

            var item = GetSelfOrParentOfType<NavigationBarItem>(control);
            if (item != null)
            {
                return new NavigationBarHitTestResult(NavigationBarHitTestResultType.Item, control, item);
            }

            var header = GetSelfOrParentOfType<NavigationBarGroupHeader>(control);
            if (header != null)
            {
                return new NavigationBarHitTestResult(NavigationBarHitTestResultType.Group, control, header.Group);
            }

            var headerButton = GetSelfOrParentOfType<NavigationBarOutlookIconBarHeaderButton>(control);
            if (headerButton != null)
            {
                return new NavigationBarHitTestResult(NavigationBarHitTestResultType.Group, control, headerButton.Group);
            }

            return new NavigationBarHitTestResult(NavigationBarHitTestResultType.Other, control, null);
        }

        /// <summary>
        /// Walks up through Parent until it reaches a control of type T. It returns null at the top
        /// of the chain, because casting a null reference to T yields null.
        /// </summary>
        private static T GetSelfOrParentOfType<T>(System.Windows.Forms.Control control) where T : System.Windows.Forms.Control
        {
            while (control != null && !(control is T))
            {
                control = control.Parent;
            }
            return (T) control;
        }

        /// <summary>
        /// This hides the base method so that one call also lays out the Normal-mode container,
        /// which holds the groups in that mode. Calls made through a base-class reference reach
        /// only the base method. The null check allows calls made during construction.
        /// </summary>
        public new void PerformLayout()
        {
            base.PerformLayout();
            if (BehaviorMode == GroupedNavigationBarBehaviorMode.Normal && _normalModeContentContainer != null)
            {
                _normalModeContentContainer.PerformLayout();
            }
        }

        /// <summary>
        /// Called by the item-related setters for font, padding, display mode and expand tips. It
        /// relays out the bar and refreshes its scroll bar, then relays out and refreshes the
        /// scroll bars of the item containers that are on screen. In Outlook mode that means every
        /// visible group's container; in Accordion mode, the expanded group's container. In Normal
        /// mode ExpandedGroup is null, so the per-container pass is skipped.
        /// </summary>
        private void ReflectItemContainerParentPropertyChanged()
        {
            PerformLayout();
            UpdateVerticalScrollBar();
            if (BehaviorMode == GroupedNavigationBarBehaviorMode.Outlook)
            {
                foreach (NavigationBarGroup group in _visibleGroupsCache)
                {
                    var container = GetContentControlByGroup(group) as NavigationBarGroupItemsContainer;
                    if (container != null)
                    {
                        container.PerformLayout();
                        container.UpdateVerticalScrollBar();
                    }
                }
            }
            else if (ExpandedGroup != null)
            {
                var container = GetContentControlByGroup(ExpandedGroup) as NavigationBarGroupItemsContainer;
                if (container != null)
                {
                    container.PerformLayout();
                    container.UpdateVerticalScrollBar();
                }
            }
        }

        /// <summary>
        /// Falls back to Text when no minimized title is set or the title is empty.
        /// </summary>
        public virtual string GetMinimizedTitleText()
        {
            if (string.IsNullOrEmpty(_minimizedTitleText))
            {
                return Text;
            }
            return _minimizedTitleText;
        }

        #endregion

        #endregion

        #region Properties

        #region DefaultSize

        /// <summary>
        /// The constructor still sets Size to 100 x 300 after this default has been applied.
        /// </summary>
        protected override Size DefaultSize
        {
            get
            {
                return new Size(200, 100);
            }
        }

        #endregion

        #region FlipContentInRtlMode

        protected internal override bool FlipContentInRtlMode
        {
            get
            {
                return true;
            }
        }

        #endregion

        #region Controls

        /// <summary>
        /// Hidden from designer serialization, so generated code does not try to recreate the
        /// children the bar builds itself.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public new System.Windows.Forms.Control.ControlCollection Controls
        {
            get
            {
                return base.Controls;
            }
        }

        #endregion

        #region ItemsNativeFont

        /// <summary>
        /// Lazily wraps ItemsFont in a NativeFont and caches it. When ItemsFont has been replaced
        /// by a different Font instance, the old wrapper is disposed and a new one is made. A null
        /// ItemsFont returns null and leaves the cache untouched. The group header, minimized title
        /// and caption native fonts follow the same pattern.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public NativeFont ItemsNativeFont
        {
            get
            {
                if (ItemsFont == null)
                {
                    return null;
                }
                if (_itemsNativeFont == null || _itemsNativeFont.Font != ItemsFont)
                {
                    if (_itemsNativeFont != null)
                    {
                        _itemsNativeFont.Dispose();
                    }

                    _itemsNativeFont = new NativeFont(ItemsFont);
                }
                return _itemsNativeFont;
            }
        }

        #endregion

        #region ItemsFont

        [Description("Gets or sets the font for the items.")]
        [Category("Items")]
        [DefaultValue(null)]
        public Font ItemsFont
        {
            get
            {
                return _itemsFont;
            }

            // Font has no == overload, so this is a reference comparison. Assigning the same
            // instance does nothing; any other assignment relays out the item containers.
            set
            {
                if (_itemsFont == value)
                {
                    return;
                }
                _itemsFont = value;
                ReflectItemContainerParentPropertyChanged();
            }
        }

        #endregion

        #region ItemPadding

        /// <summary>
        /// Designer serialization calls this instead of relying on a DefaultValue attribute.
        /// Padding compares field by field, so an equal padding is not serialized.
        /// </summary>
        public bool ShouldSerializeItemPadding()
        {
            return _itemPadding != NavigationBarGroupItemsContainer.DefaultItemPadding;
        }

        [Description("Gets or sets the item padding.")]
        [Category("Items")]
        public Padding ItemPadding
        {
            get
            {
                return _itemPadding;
            }
            set
            {
                if(_itemPadding == value)
                {
                    return;
                }
                _itemPadding = value;
                ReflectItemContainerParentPropertyChanged();
            }
        }

        #endregion

        #region MeasureGroupHeaderHeight event implementation

        public event EventHandler<NavigationBarGroupHeaderHeightEventArgs> MeasureGroupHeaderHeight;

        /// <summary>
        /// Lets handlers supply a custom header height for a group. The args start with the group,
        /// each handler may set GroupHeaderHeight, and with several handlers each one sees the
        /// value left by the previous one. Whatever value is left at the end is returned. With no
        /// handlers, the args' initial value is returned.
        /// </summary>
        public int? GetCustomGroupHeaderHeight(NavigationBarGroup group)
        {
            var eventArgs = new NavigationBarGroupHeaderHeightEventArgs(group);
            if (MeasureGroupHeaderHeight != null)
            {
                MeasureGroupHeaderHeight(this, eventArgs);
            }

            return eventArgs.GroupHeaderHeight;
        }

        #endregion

        #region ItemDisplayMode

        [Description("Gets or sets the display mode for the items.")]
        [DefaultValue(GroupedNavigationBarItemDisplayMode.SmallImageTextHorizontal)]
        [Category("Items")]
        public GroupedNavigationBarItemDisplayMode ItemDisplayMode
        {
            get
            {
                return _itemDisplayMode;
            }
            set
            {
                if (_itemDisplayMode == value)
                {
                    return;
                }
                _itemDisplayMode = value;
                ReflectItemContainerParentPropertyChanged();
            }
        }

        #endregion

        #region ShowItemExpandTips

        [Description("Gets or sets the boolean flag that determines if expand tips are required on the items.")]
        [DefaultValue(true)]
        [Category("Items")]
        public bool ShowItemExpandTips
        {
            get
            {
                return _showItemExpandTips;
            }
            set
            {
                if(_showItemExpandTips == value)
                {
                    return;
                }
                _showItemExpandTips = value;
                ReflectItemContainerParentPropertyChanged();
            }
        }

        #endregion

        #region MinimizedTitleText

        [Description("Gets or sets the minimized title text.")]
        [Category("Appearance")]
        [DefaultValue(null)]
        public string MinimizedTitleText
        {
            get
            {
                return _minimizedTitleText;
            }
            set
            {
                // Layout and repaint run only while Minimized is true. Otherwise the new value is
                // simply stored until the bar is minimized.
                if(_minimizedTitleText == value)
                {
                    return;
                }
                _minimizedTitleText = value;
                if (Minimized)
                {
                    PerformLayout();
                    Invalidate();
                }
            }
        }

        #endregion

        #region GroupHeaderNativeFont

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public NativeFont GroupHeaderNativeFont
        {
            // Same caching rule as ItemsNativeFont, applied to GroupHeaderFont.
            get
            {
                if(GroupHeaderFont == null)
                {
                    return null;
                }
                if (_groupHeaderNativeFont == null || _groupHeaderNativeFont.Font != GroupHeaderFont)
                {
                    if (_groupHeaderNativeFont != null)
                    {
                        _groupHeaderNativeFont.Dispose();
                    }

                    _groupHeaderNativeFont = new NativeFont(GroupHeaderFont);
                }
                return _groupHeaderNativeFont;
            }
        }

        #endregion

        #region GroupHeaderFont

        /// <summary>
        /// This is a reference comparison, so an equal but distinct Font still counts as changed
        /// and is serialized.
        /// </summary>
        public bool ShouldSerializeGroupHeaderFont()
        {
            return _groupHeaderFont != DefaultGroupHeaderFont;
        }

        [Description("Gets or sets the group header font.")]
        [Category("Appearance")]
        public Font GroupHeaderFont
        {
            get
            {
                return _groupHeaderFont;
            }

            set
            {
                // Header heights depend on this font, so the setter recomputes both layout and the
                // scroll range before repainting.
                if (_groupHeaderFont == value)
                {
                    return;
                }
                _groupHeaderFont = value;
                PerformLayout();
                UpdateVerticalScrollBar();
                Invalidate();
            }
        }

        #endregion

        #region MinimizedTitleNativeFont

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public NativeFont MinimizedTitleNativeFont
        {
            // Same caching rule as ItemsNativeFont, applied to MinimizedTitleFont.
            get
            {
                if(MinimizedTitleFont == null)
                {
                    return null;
                }
                if (_minimizedTitleNativeFont == null || _minimizedTitleNativeFont.Font != MinimizedTitleFont)
                {
                    if (_minimizedTitleNativeFont != null)
                    {
                        _minimizedTitleNativeFont.Dispose();
                    }

                    _minimizedTitleNativeFont = new NativeFont(MinimizedTitleFont);
                }
                return _minimizedTitleNativeFont;
            }
        }

        #endregion

        #region MinimizedTitleFont

        public bool ShouldSerializeMinimizedTitleFont()
        {
            return _minimizedTitleFont != DefaultMinimizedTitleFont;
        }

        [Description("Gets or sets the minimized title font.")]
        [Category("Appearance")]
        public Font MinimizedTitleFont
        {
            get
            {
                return _minimizedTitleFont;
            }

            // Changes are treated like the group header font: relayout, scroll range, then
            // repaint.
            set
            {
                if (_minimizedTitleFont == value)
                {
                    return;
                }
                _minimizedTitleFont = value;
                PerformLayout();
                UpdateVerticalScrollBar();
                Invalidate();
            }
        }

        #endregion

        #region CaptionNativeFont

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        protected internal NativeFont CaptionNativeFont
        {
            // Same caching rule as ItemsNativeFont, applied to CaptionFont. Access is limited to
            // the assembly and to subclasses.
            get
            {
                if (CaptionFont == null)
                {
                    return null;
                }
                if (_captionNativeFont == null || _captionNativeFont.Font != CaptionFont)
                {
                    if (_captionNativeFont != null)
                    {
                        _captionNativeFont.Dispose();
                    }

                    _captionNativeFont = new NativeFont(CaptionFont);
                }
                return _captionNativeFont;
            }
        }

        #endregion

        #region CaptionFont

        public bool ShouldSerializeCaptionFont()
        {
            return _captionFont != DefaultCaptionFont;
        }

        [Description("Gets or sets the caption font.")]
        [Category("Appearance")]
        public Font CaptionFont
        {
            get
            {
                return _captionFont;
            }

            // The caption's preferred height feeds ContentRectangle and OnLayout, so the scroll
            // range and layout are recomputed.
            set
            {
                if (_captionFont == value)
                {
                    return;
                }
                _captionFont = value;
                PerformLayout();
                UpdateVerticalScrollBar();
                Invalidate();
            }
        }

        #endregion

        #region CenterGroupHeadersText

        private bool _centerGroupHeadersText;

        [Description("Gets or sets the boolean flag that determines if the group header titles whould be centered horizontally.")]
        [Category("Appearance")]
        [DefaultValue(false)]
        public bool CenterGroupHeadersText
        {
            get
            {
                return _centerGroupHeadersText;
            }
            // Centering only affects painting, so the setter repaints without a relayout.
            set
            {
                if (_centerGroupHeadersText == value)
                {
                    return;
                }
                _centerGroupHeadersText = value;
                Invalidate();
            }
        }

        #endregion

        #region OutlookHeadersSplitterVisible

        [Description("Gets or sets the boolean flag that determines if the outlook headers splitter is visible.")]
        [Category("Outlook Mode")]
        [DefaultValue(true)]
        public bool OutlookHeadersSplitterVisible
        {
            get
            {
                return _outlookHeadersSplitterVisible;
            }
            // The splitter takes height in both GetPreferredSizeOutlook and LayoutOutlook, so a
            // change triggers the full scroll-range and layout refresh.
            set
            {
                if(_outlookHeadersSplitterVisible == value)
                {
                    return;
                }
                _outlookHeadersSplitterVisible = value;
                ReflectGroupPreferredSizeChanged();
                Invalidate();
            }
        }

        #endregion

        #region IsMinimizedContentPopupOpen

        [Description("Gets or sets the boolean flag that determines if the outlook minimized content popup is open.")]
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool IsOutlookMinimizedContentPopupOpen
        {
            // Reads false whenever the bar is not minimized, and setting it then throws
            // InvalidOperationException. The minimized content drop-down gets real bounds from
            // LayoutOutlook only while the bar is minimized.
            get
            {
                if(!Minimized)
                {
                    return false;
                }
                return _outlookMinimizedContentDropDown.IsPopupOpen;
            }
            set
            {
                if (!Minimized)
                {
                    throw new InvalidOperationException("Cannot set this property while not minimized.");
                }
                _outlookMinimizedContentDropDown.IsPopupOpen = value;
            }
        }

        #endregion

        #region OutlookMinimizedContentPopupUserDefinedWidth

        [Description("Gets or sets the minimized content popup user-defined width.")]
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public int? OutlookMinimizedContentPopupUserDefinedWidth
        {
            get
            {
                return _outlookMinimizedContentPopupUserDefinedWidth;
            }
            set
            {
                _outlookMinimizedContentPopupUserDefinedWidth = value;
            }
        }

        #endregion

        #region GroupVisibilityChanged

        /// <summary>
        /// Called from Group_VisibleChanged just before the GroupVisibilityChanged event is raised.
        /// </summary>
        protected virtual void OnGroupVisibilityChanged(NavigationBarGroup group)
        {
        }

        [Description("Occurs when the group visiblility changes.")]
        [Category("Behavior")]
        public event EventHandler<NavigationBarGroupEventArgs> GroupVisibilityChanged;

        #endregion

        #region SelectedItem

        #region SelectedItemChanged event implementation

        [Description("Occurs when the selected item changes.")]
        [Category("Behavior")]
        public event PropertyChangedEventHandler<NavigationBarItem> SelectedItemChanged;

        #endregion

        [Description("Gets or sets the selected item.")]
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public NavigationBarItem SelectedItem
        {
            get
            {
                return _selectedItem;
            }

            // The setter has no equality check, so assigning the current item again still
            // invalidates it and raises SelectedItemChanged. The event args carry the previous
            // item. Both the old and the new item are invalidated so that both repaint, and the
            // public event fires before the virtual hook.
            set
            {
                NavigationBarItem oldSelectedItem = _selectedItem;
                _selectedItem = value;
                if (oldSelectedItem != null)
                {
                    oldSelectedItem.Invalidate();
                }
                if (_selectedItem != null)
                {
                    _selectedItem.Invalidate();
                }
                if (SelectedItemChanged != null)
                {
                    SelectedItemChanged(this, new PropertyChangedEventArgs<NavigationBarItem>(oldSelectedItem));
                }
                OnSelectedItemChanged(oldSelectedItem);
            }
        }

        protected virtual void OnSelectedItemChanged(NavigationBarItem oldValue)
        {

        }

        #region Variables & resources

        private NavigationBarItem _selectedItem;

        #endregion

        #endregion

        #region ItemClicked event implementation

        /// <summary>
        /// The virtual hook runs before the public ItemClick event here, which is the reverse of
        /// the SelectedItem order.
        /// </summary>
        protected internal void InvokeItemClick(NavigationBarItem item)
        {
            OnItemClick(item);
            if(ItemClick != null)
            {
                ItemClick(this, new GroupedNavigationBarItemEventArgs(item));
            }
        }

        protected virtual void OnItemClick(NavigationBarItem item)
        {
        }

        [Description("Occurs when the user clicks the item in Action action mode.")]
        [Category("Behavior")]
        public event EventHandler<GroupedNavigationBarItemEventArgs> ItemClick;

        #endregion

        #region GroupLocalRadioScope

        private bool _groupLocalRadioScope;

        [Description("Gets or sets the boolean flag that determines if items radio group should be restricted by item container scope.")]
        [Category("Behavior")]
        [DefaultValue(false)]
        public bool GroupLocalRadioScope
        {
            get
            {
                return _groupLocalRadioScope;
            }

            // Only ContentRectangle is invalidated, because the caption and the border are not
            // affected.
            set
            {
                if(_groupLocalRadioScope == value)
                {
                    return;
                }
                _groupLocalRadioScope = value;
                Invalidate(ContentRectangle);
            }
        }

        #endregion

        #region GetOutlookGroupHeadersBottom

        /// <summary>
        /// Outlook headers stack upward from this y value: the icon bar's top when the bar is
        /// shown, or the display rectangle's bottom otherwise. It reads the icon bar's current
        /// bounds, so its value reflects the last layout pass.
        /// </summary>
        protected internal int GetOutlookGroupHeadersBottom()
        {
            if (!OutlookIconBarVisible)
            {
                return DisplayRectangle.Bottom;
            }
            return _outlookIconBar.Bounds.Top;
        }

        #endregion

        #region ShowMoreButtonsItemImage

        /// <summary>
        /// Returns no image by default, and subclasses may override it. The same holds for the
        /// other two menu item images below.
        /// </summary>
        protected internal virtual Image GetShowMoreButtonsItemImage()
        {
            return null;
        }

        #endregion

        #region ShowFewerButtonsItemImage

        protected internal virtual Image GetShowFewerButtonsItemImage()
        {
            return null;
        }

        #endregion

        #region AddOrRemoveButtonsItemImage

        protected internal virtual Image GetAddOrRemoveButtonsItemImage()
        {
            return null;
        }

        #endregion

        #region ShowMoreButtonsItemLabel

        /// <summary>
        /// The labels come from the product's resource strings. Subclasses can override them to
        /// supply other text.
        /// </summary>
        protected internal virtual string GetShowMoreButtonsItemLabel()
        {
            return NavigationBarProperties.Resources.NavBarShowMoreButtonsItemLabel;
        }

        #endregion

        #region ShowFewerButtonsItemLabel

        protected internal virtual string GetShowFewerButtonsItemLabel()
        {
            return NavigationBarProperties.Resources.NavBarShowFewerButtonsItemLabel;
        }

        #endregion

        #region AddOrRemoveButtonsItemLabel

        protected internal virtual string GetAddOrRemoveButtonsItemLabel()
        {
            return NavigationBarProperties.Resources.NavBarAddOrRemoveButtonsItemLabel;
        }

        #endregion

        #region ShowMoreButtonsItemVisible

        #region ShowMoreButtonsItemVisibleChanged event implementation

        [Description("Occurs when ShowMoreButtonsItemVisible property value changes.")]
        [Category("Behavior")]
        public event EventHandler ShowMoreButtonsItemVisibleChanged;

        #endregion

        [Description("Gets or sets the boolean flag that determines if Show More Buttons item is visible.")]
        [Category("Outlook Mode")]
        [DefaultValue(true)]
        public bool ShowMoreButtonsItemVisible
        {
            get
            {
                return _showMoreButtonsItemVisible;
            }
            // Only the event is raised and no layout is done here. The same applies to the two
            // setters that follow.
            set
            {
                if(_showMoreButtonsItemVisible == value)
                {
                    return;
                }
                _showMoreButtonsItemVisible = value;
                if(ShowMoreButtonsItemVisibleChanged != null)
                {
                    ShowMoreButtonsItemVisibleChanged(this, EventArgs.Empty);
                }
            }
        }

        #endregion

        #region ShowFewerButtonsItemVisible

        #region ShowFewerButtonsItemVisibleChanged event implementation

        [Description("Occurs when ShowFewerButtonsItemVisible property value changes.")]
        [Category("Behavior")]
        public event EventHandler ShowFewerButtonsItemVisibleChanged;
        #endregion

        [Description("Gets or sets the boolean flag that determines if Show Fewer Buttons item is visible.")]
        [Category("Outlook Mode")]
        [DefaultValue(true)]
        public bool ShowFewerButtonsItemVisible
        {
            get
            {
                return _showFewerButtonsItemVisible;
            }
            set
            {
                if(_showFewerButtonsItemVisible == value)
                {
                    return;
                }
                _showFewerButtonsItemVisible = value;
                if(ShowFewerButtonsItemVisibleChanged != null)
                {
                    ShowFewerButtonsItemVisibleChanged(this, EventArgs.Empty);
                }
            }
        }

        #endregion

        #region AddOrRemoveButtonsItemVisible

        #region AddOrRemoveButtonsItemVisibleChanged event implementation

        [Description("Occurs when AddOrRemoveButtonsItemVisible property value changes.")]
        [Category("Behavior")]
        public event EventHandler AddOrRemoveButtonsItemVisibleChanged;

        #endregion

        [Description("Gets or sets the boolean flag that determines if Add or Remove Buttons item is visible.")]
        [Category("Outlook Mode")]
        [DefaultValue(true)]
        public bool AddOrRemoveButtonsItemVisible
        {
            get
            {
                return _addOrRemoveButtonsItemVisible;
            }
            set
            {
                if(_addOrRemoveButtonsItemVisible == value)
                {
                    return;
                }
                _addOrRemoveButtonsItemVisible = value;
                if (AddOrRemoveButtonsItemVisibleChanged != null)
                {
                    AddOrRemoveButtonsItemVisibleChanged(this, EventArgs.Empty);
                }
            }
        }

        #endregion

        #region AddCustomOutlookMenuItems

        /// <summary>
        /// An empty hook where subclasses can add their own items to an Outlook popup menu.
        /// </summary>
        protected internal virtual void AddCustomOutlookMenuItems(PopupMenu popupMenu)
        {
        }

        #endregion

        #region ReflectShowMoreButtonsPopupMenuButtonClick

        /// <summary>
        /// Shows one more Outlook header when one is still available. For example, with 5 visible
        /// groups and 3 headers shown, the count becomes 4; at 5 nothing happens, so the setter's
        /// ArgumentException is never hit from here.
        /// </summary>
        protected internal virtual void ReflectShowMoreButtonsPopupMenuButtonClick()
        {
            if (VisibleOutlookGroupHeadersCount + 1 <= VisibleGroupCount)
            {
                VisibleOutlookGroupHeadersCount++;
            }
        }

        #endregion

        #region ReflectShowFewerButtonsPopupMenuButtonClick

        /// <summary>
        /// Never lowers the count below zero, so at 0 the click does nothing.
        /// </summary>
        protected internal virtual void ReflectShowFewerButtonsPopupMenuButtonClick()
        {
            if(VisibleOutlookGroupHeadersCount - 1 >= 0)
            {
                VisibleOutlookGroupHeadersCount--;
            }
        }

        #endregion

        #region ShouldCreateHandle

        public override bool ShouldCreateHandle
        {
            get
            {
                return true;
            }
        }

        #endregion

        #region OnPaintChildren

        /// <summary>
        /// Children paint inside a GraphicsAndDcClipHelper scope for DisplayRectangle, the area
        /// inside the border.
        /// </summary>
        protected override void OnPaintChildren(PaintEventArgs e)
        {
            using (new GraphicsAndDcClipHelper(this, e.Graphics, DisplayRectangle, true))
            {
                base.OnPaintChildren(e);
            }
        }

        #endregion

        #region PaintManager property

        /// <summary>
        /// The cast throws InvalidCastException if the base paint manager does not implement the
        /// grouped interface.
        /// </summary>
        [Browsable(false)]
        public virtual IGroupedNavigationBarPaintManager PaintManager
        {
            get
            {
                return (IGroupedNavigationBarPaintManager) base.PaintManager;
            }
        }

        /// <summary>
        /// The paint manager comes from the factory registered with SkinManager for this product,
        /// so it follows the loaded theme.
        /// </summary>
        protected override IPaintManager GetPaintManager()
        {
            return NavigationBarPaintManagerFactory.GroupedNavigationBarPaintManager;
        }

        #endregion

        #region DisplayOnlySmallImagesInOutlookIconBar

        [Description("Gets or sets the boolean flag that determines if only the small images should be displayed in the outlook icon bar.")]
        [Category("Outlook Mode")]
        [DefaultValue(true)]
        public bool DisplayOnlySmallImagesInOutlookIconBar
        {
            get
            {
                return _displayOnlySmallImagesInOutlookIconBar;
            }
            // Only Outlook mode uses the icon bar, so the relayout is skipped in other modes. The
            // icon bar is laid out first because LayoutOutlook reads its preferred height.
            set
            {
                if(_displayOnlySmallImagesInOutlookIconBar == value)
                {
                    return;
                }
                _displayOnlySmallImagesInOutlookIconBar = value;

                if(BehaviorMode == GroupedNavigationBarBehaviorMode.Outlook)
                {
                    _outlookIconBar.PerformLayout();
                    UpdateVerticalScrollBar();
                    PerformLayout();
                }
            }
        }

        #endregion

        #region ItemActionMode property

        [Description("Gets or sets the item action mode.")]
        [Category("Behavior")]
        [DefaultValue(GroupedNavigationBarItemActionMode.RadioSelection)]
        public GroupedNavigationBarItemActionMode ItemActionMode
        {
            get
            {
                return _itemActionMode;
            }
            // Only ContentRectangle is repainted when the mode changes.
            set
            {
                if(_itemActionMode == value)
                {
                    return;
                }
                _itemActionMode = value;
                Invalidate(ContentRectangle);
            }
        }

        #endregion

        #region NeedToDisplayExpandButton

        /// <summary>
        /// Expand buttons are shown only in Normal mode and only while GroupExpandButtonsVisible is
        /// true. A group that is not in Groups throws ApplicationException before any other check.
        /// </summary>
        public virtual bool NeedToDisplayExpandButton(NavigationBarGroup group)
        {
            if(!Groups.Contains(group))
            {
                throw new ApplicationException("!Groups.Contains(group)");
            }
            if(BehaviorMode != GroupedNavigationBarBehaviorMode.Normal ||
                !GroupExpandButtonsVisible)
            {
                return false;
            }
            return true;
        }

        #endregion

        #region VScrollBar

        #region Variables & resources

        /// <summary>
        /// Both the scroll bar's SmallChange and the wheel step in ProcessMouseWheel use this
        /// value.
        /// </summary>
        private const int VScrollBarSmallChange = 12;

        /// <summary>
        /// True only in Normal mode when the stacked groups are taller than the content rectangle.
        /// While it is true, ContentRectangle is narrowed by the scroll bar width and OnLayout
        /// gives the scroll bar real bounds.
        /// </summary>
        private bool _vScrollRequired;

        public readonly VerticalScrollBar VScrollBar;

        /// <summary>
        /// Set while LayoutContentInNormalMode changes the value itself, so VScrollBar_ValueChanged
        /// does not also shift the children by that change.
        /// </summary>
        private bool _freezeVScrollBarValueChangeReaction;

        #endregion

        #region Methods

        /// <summary>
        /// Shifts the already positioned children by the change in value instead of running a full
        /// layout, then repaints synchronously with Refresh. For example, a change from 0 to 36
        /// moves every non-empty header, border line and content control up by 36.
        /// </summary>
        private void VScrollBar_ValueChanged(object sender, ScrollBarValueChangedEventArgs e)
        {
            if(_freezeVScrollBarValueChangeReaction)
            {
                return;
            }
            int difference = VScrollBar.Value - e.OldValue;
            ReflectVScrollBarValueChange(difference);
            Refresh();
        }

        /// <summary>
        /// Moves every group's header, upper border line and content control up by the difference
        /// while the container's layout is suspended. Each control's layout is also suspended and
        /// then resumed with false, so moving a control does not lay out its children. Controls
        /// with an empty size stay where they are. Every header's group must have a registered
        /// border line, or the dictionary lookup throws.
        /// </summary>
        private void ReflectVScrollBarValueChange(int difference)
        {
            _normalModeContentContainer.SuspendLayout();
            try
            {
                Rectangle bounds;
                foreach (NavigationBarGroupHeader header in _groupHeaders)
                {
                    bounds = header.Bounds;
                    if (bounds.Size != Size.Empty)
                    {
                        bounds.Y -= difference;
                        header.SuspendLayout();
                        try
                        {
                            header.Bounds = bounds;
                        }
                        finally
                        {
                            header.ResumeLayout(false);
                        }
                    }

                    System.Windows.Forms.Control contentControl = header.Group.ContentControl;
                    NavigationBarGroupHeaderUpperBorderLine upperBorderLine =
                        GetGroupHeaderUpperBorderLineByGroup(header.Group);

                    bounds = upperBorderLine.Bounds;
                    if (bounds.Size != Size.Empty)
                    {
                        bounds.Y -= difference;
                        upperBorderLine.SuspendLayout();
                        try
                        {
                            upperBorderLine.Bounds = bounds;
                        }
                        finally
                        {
                            upperBorderLine.ResumeLayout(false);
                        }
                    }

                    if (contentControl == null)
                    {
                        continue;
                    }
                    bounds = contentControl.Bounds;
                    if (bounds.Size == Size.Empty)
                    {
                        continue;
                    }
                    bounds.Y -= difference;
                    contentControl.SuspendLayout();
                    try
                    {
                        contentControl.Bounds = bounds;
                    }
                    finally
                    {
                        contentControl.ResumeLayout(false);
                    }
                }
            }
            finally
            {
                _normalModeContentContainer.ResumeLayout(false);
            }
        }

        #endregion

        #endregion

        #region Minimized

        #region Variables & resources

        private bool _minimized;

        #endregion

        [Description("Gets or sets the boolean flag that determines if the control is minimized in Outlook mode.")]
        [Category("Behavior")]
        [DefaultValue(false)]
        public bool Minimized
        {
            get
            {
                return _minimized;
            }
            // Changes are ignored outside Outlook mode. AutoSize follows Minimized, so a minimized
            // bar sizes itself from GetPreferredSize. The scroll state is refreshed before the
            // layout.
            set
            {
                if(_minimized == value)
                {
                    return;
                }
                if(BehaviorMode != GroupedNavigationBarBehaviorMode.Outlook)
                {
                    return;
                }

                _minimized = value;
                AutoSize = _minimized;
                UpdateVerticalScrollBar();
                // NeedToRelayoutParentAfterMinimizedChanged reads true only during this
                // PerformLayout call. The finally block resets it even if the layout throws.
                _needToRelayoutParentAfterMinimizedChanged = true;
                try
                {
                    PerformLayout();
                }
                finally
                {
                    _needToRelayoutParentAfterMinimizedChanged = false;
                }
                OnMinimizedChanged();
                if(MinimizedChanged != null)
                {
                    MinimizedChanged(this, EventArgs.Empty);
                }
            }
        }

        #region NeedToRelayoutParentAfterMinimizedChanged

        #region Variables & resources

        private bool _needToRelayoutParentAfterMinimizedChanged;

        #endregion

        /// <summary>
        /// Lets code running inside the layout pass started by the Minimized setter tell that the
        /// pass was caused by a Minimized change.
        /// </summary>
        internal bool NeedToRelayoutParentAfterMinimizedChanged
        {
            get
            {
                return _needToRelayoutParentAfterMinimizedChanged;
            }
        }

        #endregion

        protected virtual void OnMinimizedChanged()
        {
        }

        #region MinimizedChanged event implementation

        [Description("Occurs when Minimized property value changes.")]
        [Category("Behavior")]
        public event EventHandler MinimizedChanged;

        #endregion

        #endregion

        #region BehaviorMode

        #region Variables & resources

        private GroupedNavigationBarBehaviorMode _behaviorMode;

        #endregion

        [Description("Gets or sets the behavior mode for the control.")]
        [Category("Behavior")]
        [DefaultValue(GroupedNavigationBarBehaviorMode.Normal)]
        public GroupedNavigationBarBehaviorMode BehaviorMode
        {
            get
            {
                return _behaviorMode;
            }

            // Switches modes by reparenting children. Leaving Normal mode moves headers, border
            // lines and content controls from the container to the bar and records each content
            // height. Entering Normal mode moves them back and restores those heights. The setter
            // then rebuilds the Outlook icon bar or clears Minimized, reapplies content visibility
            // and the expansion rules, and after resuming layout relays out the caption, the
            // scroll state, the bar and the headers before raising the events.
            set
            {
                if (_behaviorMode == value)
                {
                    return;
                }
                SuspendLayout();
                try
                {
                    GroupedNavigationBarBehaviorMode oldValue = _behaviorMode;
                    // Minimized is cleared while the mode is still Outlook, because the Minimized
                    // setter ignores changes once the mode is something else.
                    if (oldValue == GroupedNavigationBarBehaviorMode.Outlook && Minimized)
                    {
                        Minimized = false;
                    }
                    _behaviorMode = value;

                    // Adding a control to another ControlCollection removes it from its previous
                    // parent, so these loops take the children out of the Normal-mode container.
                    // Heights are recorded before the move.
                    if (oldValue == GroupedNavigationBarBehaviorMode.Normal)
                    {
                        foreach (NavigationBarGroupHeader header in _groupHeaders)
                        {
                            Controls.Add(header);
                        }

                        foreach (var border in _groupHeaderUpperBorderLines)
                        {
                            Controls.Add(border);
                            border.Bounds = Rectangle.Empty;
                        }

                        foreach (NavigationBarGroup group in _groups)
                        {
                            System.Windows.Forms.Control contentControl = GetContentControlByGroup(group);
                            if (contentControl != null)
                            {
                                PreserveContentControlHeight(contentControl);
                                Controls.Add(contentControl);
                            }
                        }
                    }

                    // Switching between Accordion and Outlook skips both blocks, because the
                    // children are already children of the bar.
                    if (_behaviorMode == GroupedNavigationBarBehaviorMode.Normal)
                    {
                        _normalModeContentContainer.SuspendLayout();
                        try
                        {
                            foreach (NavigationBarGroupHeader header in _groupHeaders)
                            {
                                _normalModeContentContainer.Controls.Add(header);
                            }

                            foreach (var border in _groupHeaderUpperBorderLines)
                            {
                                _normalModeContentContainer.Controls.Add(border);
                                border.Bounds = Rectangle.Empty;
                            }

                            foreach (NavigationBarGroup group in _groups)
                            {
                                System.Windows.Forms.Control contentControl = GetContentControlByGroup(group);
                                if (contentControl != null)
                                {
                                    _normalModeContentContainer.Controls.Add(contentControl);
                                    // Recorded heights are restored because the Accordion and
                                    // Outlook layouts stretch content controls to fill space.
                                    int? preservedHeight = GetPreservedContentControlHeight(contentControl);
                                    if (preservedHeight != null)
                                    {
                                        contentControl.Height = preservedHeight.Value;
                                    }
                                }
                            }
                        }
                        finally
                        {
                            // ResumeLayout(true) lays out the container at once with the returned
                            // children.
                            _normalModeContentContainer.ResumeLayout(true);
                        }
                    }

                    if (_behaviorMode == GroupedNavigationBarBehaviorMode.Outlook)
                    {
                        // Entering Outlook mode needs fresh icon-bar buttons and menus, because
                        // they are not kept up to date in other modes.
                        RebuildOutlookModeIconBar();
                    }
                    else
                    {
                        if (Minimized)
                        {
                            Minimized = false;
                        }
                    }

                    // Reflect visibility changes.
                    foreach (NavigationBarGroup group in Groups)
                    {
                        UpdateContentControlVisibility(group);
                    }

                    // ExpandedGroupCount and AllowCollapseAllGroups read differently in each mode,
                    // so both expansion rules are checked again under the new mode.
                    EnsureCollapseAllGroupsRestriction();
                    EnsureNotMoreThanOneGroupIsExpanded();
                }
                finally
                {
                    ResumeLayout(true);
                }

                // These calls run after layout resumes, so each one sees the new mode.
                // RelayoutGroupHeaders lets every visible header lay itself out again, because
                // NeedToDisplayExpandButton depends on the mode.
                _caption.PerformLayout();
                ReflectGroupPreferredSizeChanged();
                RelayoutGroupHeaders();
                Invalidate();
                OnBehaviorChanged();

                if (BehaviorModeChanged != null)
                {
                    BehaviorModeChanged(this, EventArgs.Empty);
                }
            }
        }

        protected virtual void OnBehaviorChanged()
        {
        }

        #region BehaviorModeChanged event implementation

        [Description("Occurs when the BehaviorMode property value changes.")]
        [Category("Behavior")]
        public event EventHandler BehaviorModeChanged;

        #endregion

        #endregion

        #region GroupHeaderImageMode

        [Description("Gets or sets the group header image mode.")]
        [Category("Appearance")]
        [DefaultValue(GroupedNavigationBarGroupHeaderImageMode.SmallImages)]
        public GroupedNavigationBarGroupHeaderImageMode GroupHeaderImageMode
        {
            get
            {
                return _groupHeaderImageMode;
            }
            // The header image size affects header height, so the preferred-size refresh runs as
            // well as the repaint.
            set
            {
                if(_groupHeaderImageMode == value)
                {
                    return;
                }
                _groupHeaderImageMode = value;
                ReflectGroupPreferredSizeChanged();
                Invalidate();
            }
        }

        #endregion

        #region ReflectGroupPreferredSizeChanged

        /// <summary>
        /// Entry point for anything that changes a group's height, including nested bars, which
        /// reach their parent bar from Group_ExpandedChanged. The scroll range is recomputed first
        /// so that ContentRectangle knows whether the scroll bar takes width, and then the bar is
        /// laid out. Calls are ignored while _freezeGroupPreferredSizeChangesTracking is set.
        /// </summary>
        public void ReflectGroupPreferredSizeChanged()
        {
            if(_freezeGroupPreferredSizeChangesTracking)
            {
                return;
            }
            UpdateVerticalScrollBar();
            PerformLayout();
        }

        #endregion

        #region UpdateVerticalScrollBar

        /// <summary>
        /// Decides whether Normal mode needs the scroll bar by comparing the summed height of the
        /// visible groups with ContentRectangle's height. Equal heights count as fitting. For
        /// example, a content height of 300 and groups totalling 500 give Maximum 500 and
        /// LargeChange 300. When the content fits, only the flag is cleared and the scroll bar's
        /// properties stay as they were. Other modes always clear the flag.
        /// </summary>
        public void UpdateVerticalScrollBar()
        {
            if (Initializing)
            {
                return;
            }
            if(_behaviorMode != GroupedNavigationBarBehaviorMode.Normal)
            {
                _vScrollRequired = false;
                return;
            }
            Rectangle contentRectangle = ContentRectangle;
            int totalControlsHeight = GetTotalControlsHeightInNormalMode();
            if(totalControlsHeight > contentRectangle.Height)
            {
                VScrollBar.Maximum = totalControlsHeight;
                VScrollBar.SmallChange = VScrollBarSmallChange;
                VScrollBar.LargeChange = ContentRectangle.Height;
                // The previous flag is saved here so the block below runs only the first time
                // scrolling becomes necessary.
                bool previousValue = _vScrollRequired;
                _vScrollRequired = true;
                if(!previousValue)
                {
                    // When scrolling first becomes necessary, the value is reset to the top. The
                    // total is measured again because ContentRectangle has just lost the scroll
                    // bar's width, which changes content sized by GetGroupContentControlSize with
                    // UsePreferredSize. Layout then reruns with the narrower width.
                    VScrollBar.Value = 0;
                    totalControlsHeight = GetTotalControlsHeightInNormalMode();
                    VScrollBar.Maximum = totalControlsHeight;
                    PerformLayout();
                }
            }
            else
            {
                _vScrollRequired = false;
            }
        }

        #endregion

        #region GetTotalControlsHeightInNormalMode

        /// <summary>
        /// Sums MeasureGroupHeight over the visible groups and adds one border line height before
        /// each group that follows an expanded group, even when that expanded group has no content.
        /// For example, with headers of 24, a border of 1, group A expanded with content of 100 and
        /// group B collapsed, the total is 124 + 1 + 24 = 149. Calling it outside Normal mode
        /// throws ApplicationException.
        /// </summary>
        private int GetTotalControlsHeightInNormalMode()
        {
            if (_behaviorMode != GroupedNavigationBarBehaviorMode.Normal)
            {
                throw new ApplicationException("_BehaviorMode != GroupedNavigationBarBehavior.Normal");
            }
            var result = 0;
            int upperBorderHeight = PaintManager.MeasureGroupHeaderUpperBorderLineHeight(this);
            bool previousGroupExpanded = false;
            foreach (NavigationBarGroup group in _visibleGroupsCache)
            {
                if (previousGroupExpanded)
                {
                    result += upperBorderHeight;
                }
                result += MeasureGroupHeight(group);
                previousGroupExpanded = group.Expanded;
            }
            return result;
        }

        #endregion

        #region GetGroupContentControlSize

        /// <summary>
        /// Returns the size a group's content control gets in stacked layouts, or Size.Empty when
        /// the group has no content. In Auto mode a NavigationBarGroupItemsContainer reports its
        /// PreferredSize and any other control keeps its current Size. UsePreferredSize asks for a
        /// preferred size with the content width and a proposed height of 0. UseSize keeps the
        /// current Size. Any other enum value throws ApplicationException.
        /// </summary>
        public virtual Size GetGroupContentControlSize(NavigationBarGroup group)
        {
            System.Windows.Forms.Control contentControl = group.ContentControl;
            if (contentControl == null)
            {
                return Size.Empty;
            }

            switch (group.ContentSizeMode)
            {
                case NavigationBarGroupContentSizeMode.Auto:
                    NavigationBarGroupItemsContainer container = contentControl as NavigationBarGroupItemsContainer;
                    if (container != null)
                    {
                        return contentControl.PreferredSize;
                    }
                    return contentControl.Size;
                case NavigationBarGroupContentSizeMode.UsePreferredSize:
                    return contentControl.GetPreferredSize(new Size(ContentRectangle.Width, 0));
                case NavigationBarGroupContentSizeMode.UseSize:
                    return contentControl.Size;
            }

            throw new ApplicationException();
        }

        #endregion

        #region MeasureGroupHeight

        /// <summary>
        /// A hidden group contributes 0. Otherwise the result is the header's preferred height
        /// plus, when the group is expanded and has content, the content height from
        /// GetGroupContentControlSize. The header lookup throws for a group that Groups_Changed
        /// never registered.
        /// </summary>
        private int MeasureGroupHeight(NavigationBarGroup group)
        {
            if(!group.Visible)
            {
                return 0;
            }
            Size headerPreferredSize = GetHeaderByGroup(group).PreferredSize;
            int result = headerPreferredSize.Height;
            if (group.ContentControl != null && group.Expanded)
            {
                headerPreferredSize = GetGroupContentControlSize(group);
                result += headerPreferredSize.Height;
            }
            return result;
        }

        #endregion

        #region GetHeaderByGroup

        /// <summary>
        /// Gets the NavigationBarGroupHeader instance which corresponds to the group.
        /// </summary>
        /// <param name="group">The group used to find corresponding NavigationBarGroupHeader instance.</param>
        /// <returns>The corresponding NavigationBarGroupHeader instance or null if group is null.</returns>
        private NavigationBarGroupHeader GetHeaderByGroup(NavigationBarGroup group)
        {
            if(group == null)
            {
                return null;
            }
            // The dictionary indexer throws KeyNotFoundException for a group that is not
            // registered.
            return _headersByGroups[group];
        }

        #endregion

        #region GetContentControlByGroup

        /// <summary>
        ///  Gets the Control instance which corresponds to the group.
        /// </summary>
        /// <param name="group">The group used to find corresponding Control instance.</param>
        /// <returns>The corresponding Control instance or null if group is null.</returns>
        public System.Windows.Forms.Control GetContentControlByGroup(NavigationBarGroup group)
        {
            if (group == null)
            {
                return null;
            }
            // Every registered group has a key, with a null value when it has no content. An
            // unregistered group makes the indexer throw KeyNotFoundException.
            return _contentControlsByGroups[group];
        }

        #endregion

        #region GetGroupByContentControl

        /// <summary>
        ///  Gets the NavigationBarGroup instance which corresponds to the control.
        /// </summary>
        /// <param name="control">The control used to find corresponding NavigationBarGroup instance.</param>
        /// <returns>The corresponding NavigationBarGroup instance or null if control is null.</returns>
        public NavigationBarGroup GetGroupByContentControl(System.Windows.Forms.Control control)
        {
            if (control == null)
            {
                return null;
            }
            // This is a linear search. If two groups share a control, whichever pair the
            // enumeration yields first is returned.
            foreach (KeyValuePair<NavigationBarGroup, System.Windows.Forms.Control> pair in _contentControlsByGroups)
            {
                if (pair.Value == control)
                {
                    return pair.Key;
                }
            }
            return null;
        }

        #endregion

        #region AllowCollapseAllGroups

        [Description("Gets or sets the boolean flag that determines if the control shouldnt allow the user to collapse the last expanded group.")]
        [Category("Behavior")]
        [DefaultValue(true)]
        public bool AllowCollapseAllGroups
        {
            // Outlook mode always reports false whatever value is stored, so one group stays
            // expanded there. The stored value applies again in the other modes.
            get
            {
                if(_behaviorMode == GroupedNavigationBarBehaviorMode.Outlook)
                {
                    return false;
                }
                return _allowCollapseAllGroups;
            }
            set
            {
                if(_allowCollapseAllGroups == value)
                {
                    return;
                }
                _allowCollapseAllGroups = value;
                // Turning the option off while no group is expanded immediately expands the first
                // visible group.
                if (!_allowCollapseAllGroups && ExpandedGroupCount == 0)
                {
                    ExpandFirstVisibleGroup();
                }
            }
        }

        #endregion

        #region OnlyOneGroupCanBeExpanded

        [Description("Gets or sets the boolean flag that determines if only one group can be expanded at a time.")]
        [Category("Behavior")]
        [DefaultValue(false)]
        public bool OnlyOneGroupCanBeExpanded
        {
            get
            {
                return _onlyOneGroupCanBeExpanded;
            }
            set
            {
                if(_onlyOneGroupCanBeExpanded == value)
                {
                    return;
                }
                _onlyOneGroupCanBeExpanded = value;
                // Turning the option on collapses any extra expanded groups at once. Turning it
                // off leaves the current expansions as they are.
                if(_onlyOneGroupCanBeExpanded)
                {
                    EnsureNotMoreThanOneGroupIsExpanded();
                }
            }
        }

        #region Variables & resources

        private bool _onlyOneGroupCanBeExpanded;

        #endregion

        #endregion

        #region EnsureNotMoreThanOneGroupIsExpanded

        /// <summary>
        /// Keeps the first expanded visible group in cache order and collapses the rest. For
        /// example, with visible groups A, B (expanded) and C (expanded), only C collapses. The
        /// loop is reached only in Normal mode, because in Accordion and Outlook ExpandedGroupCount
        /// is at most 1.
        /// </summary>
        private void EnsureNotMoreThanOneGroupIsExpanded()
        {
            if(!OnlyOneGroupCanBeExpanded)
            {
                return;
            }
            if(ExpandedGroupCount <= 1)
            {
                return;
            }

            bool isThereOneExpandedGroup = false;
            foreach(NavigationBarGroup group in _visibleGroupsCache)
            {
                if(group.Expanded)
                {
                    if(!isThereOneExpandedGroup)
                    {
                        isThereOneExpandedGroup = true;
                    }
                    else
                    {
                        group.Expanded = false;
                    }
                }
            }
        }

        #endregion

        #region ExpandFirstVisibleGroup

        /// <summary>
        /// Expands the first entry of the visible cache, so a hidden first group is skipped. With
        /// no visible groups nothing happens.
        /// </summary>
        public void ExpandFirstVisibleGroup()
        {
            if(_visibleGroupsCache.Count <= 0)
            {
                return;
            }
            _visibleGroupsCache[0].Expanded = true;
        }

        #endregion

        #region ExpandedGroupCount

        [Browsable(false)]
        protected internal int ExpandedGroupCount
        {
            get
            {
                // Accordion and Outlook have a single ExpandedGroup, which is counted only while
                // it is visible, so the result there is 0 or 1. Normal mode counts the expanded
                // groups among the visible ones.
                if (_behaviorMode == GroupedNavigationBarBehaviorMode.Accordion ||
                    _behaviorMode == GroupedNavigationBarBehaviorMode.Outlook)
                {
                    NavigationBarGroup expandedGroup = ExpandedGroup;
                    return expandedGroup != null && expandedGroup.Visible ? 1 : 0;
                }
                var result = 0;
                foreach (NavigationBarGroup group in _visibleGroupsCache)
                {
                    if (group.Expanded)
                    {
                        result++;
                    }
                }
                return result;
            }
        }

        #endregion

        #region GetGroupHeaderUpperBorderLineByGroup

        private NavigationBarGroupHeaderUpperBorderLine GetGroupHeaderUpperBorderLineByGroup(NavigationBarGroup group)
        {
            // Throws KeyNotFoundException for a group with no registered border line.
            return _groupHeaderUpperBorderLinesByGroups[group];
        }

        #endregion

        #region Change processing

        #region Group processing

        /// <summary>
        /// Keeps the per-group controls and lookups in step with Groups. On an add it sets the
        /// group's owner, creates and registers a header and a border line, parents the content
        /// control and subscribes to the group's events. A removal undoes those steps, and
        /// BeforeClear undoes them for every header before the list empties. Afterwards the visible
        /// cache, the Outlook icon bar, the expansion rules and the layout are refreshed.
        /// </summary>
        private void Groups_Changed(object sender, CollectionWithEventsChangedEventArgs<NavigationBarGroup> e)
        {
            Control containerControl;
            // Children go to the same parent that the BehaviorMode setter uses: the inner
            // container in Normal mode, and the bar itself otherwise.
            if (BehaviorMode == GroupedNavigationBarBehaviorMode.Normal)
            {
                containerControl = _normalModeContentContainer;
            }
            else
            {
                containerControl = this;
            }
            
            // Resumed later with false, because the full relayout comes from
            // ReflectGroupPreferredSizeChanged after the visible cache has been rebuilt.
            containerControl.SuspendLayout();

            switch(e.Action)
            {
                case CollectionWithEventsChangedAction.ItemAdded:

                    e.Element.GroupedNavigationBar = this;

                    var header = new NavigationBarGroupHeader(e.Element);
                    _groupHeaders.Add(header);
                    _headersByGroups.Add(e.Element, header);
                    containerControl.Controls.Add(header);

                    var upperBorderLine = new NavigationBarGroupHeaderUpperBorderLine(this);
                    _groupHeaderUpperBorderLines.Add(upperBorderLine);
                    _groupHeaderUpperBorderLinesByGroups.Add(e.Element, upperBorderLine);
                    containerControl.Controls.Add(upperBorderLine);

                    // Outside Normal mode the control's current height is recorded now, so it can
                    // be restored if the bar later switches to Normal mode.
                    if (e.Element.ContentControl != null && BehaviorMode != GroupedNavigationBarBehaviorMode.Normal)
                    {
                        PreserveContentControlHeight(e.Element.ContentControl);
                    }

                    // The Contains check keeps a content control that is already in the container
                    // from being added a second time.
                    if (e.Element.ContentControl != null && !containerControl.Controls.Contains(e.Element.ContentControl))
                    {
                        containerControl.Controls.Add(e.Element.ContentControl);
                    }
                    // A null content control is stored too, so every registered group has a key,
                    // which GetContentControlByGroup relies on.
                    _contentControlsByGroups.Add(e.Element, e.Element.ContentControl);

                    e.Element.ContentControlChanged +=
                        Group_ContentControlChanged;
                    e.Element.ExpandedChanged +=
                        Group_ExpandedChanged;
                    e.Element.VisibleChanged +=
                        Group_VisibleChanged;

                    break;
                case CollectionWithEventsChangedAction.ItemRemoved:

                    // The lookups must run before the dictionary entries are removed a few steps
                    // below.
                    NavigationBarGroupHeader oldHeader = GetHeaderByGroup(e.Element);
                    _groupHeaders.Remove(oldHeader);
                    _headersByGroups.Remove(e.Element);
                    containerControl.Controls.Remove(oldHeader);

                    NavigationBarGroupHeaderUpperBorderLine oldUpperBorderLine = GetGroupHeaderUpperBorderLineByGroup(e.Element);
                    _groupHeaderUpperBorderLines.Remove(oldUpperBorderLine);
                    _groupHeaderUpperBorderLinesByGroups.Remove(e.Element);
                    containerControl.Controls.Remove(oldUpperBorderLine);

                    if (e.Element.ContentControl != null)
                    {
                        RemovePreservedContentControlHeight(e.Element.ContentControl);
                    }

                    if(containerControl.Controls.Contains(e.Element.ContentControl))
                    {
                        containerControl.Controls.Remove(e.Element.ContentControl);
                    }
                    _contentControlsByGroups.Remove(e.Element);

                    e.Element.ContentControlChanged -=
                        Group_ContentControlChanged;
                    e.Element.ExpandedChanged -=
                        Group_ExpandedChanged;
                    e.Element.VisibleChanged -=
                        Group_VisibleChanged;

                    break;
                // Runs while the groups are still listed, once for every header. Each content
                // control and header is taken out of the container, its recorded height is
                // dropped, and its handlers are detached. The header is then disposed, and all
                // five lookups are emptied at the end.
                case CollectionWithEventsChangedAction.BeforeClear:
                    foreach(NavigationBarGroupHeader groupHeader in _groupHeaders)
                    {
                        System.Windows.Forms.Control contentControl = groupHeader.Group.ContentControl;
                        if (containerControl.Controls.Contains(contentControl))
                        {
                            containerControl.Controls.Remove(contentControl);
                        }

                        if (contentControl != null)
                        {
                            RemovePreservedContentControlHeight(contentControl);
                        }

                        groupHeader.Group.ContentControlChanged -=
                            Group_ContentControlChanged;
                        groupHeader.Group.ExpandedChanged -=
                            Group_ExpandedChanged;
                        groupHeader.Group.VisibleChanged -=
                            Group_VisibleChanged;

                        groupHeader.Dispose();
                        containerControl.Controls.Remove(groupHeader);
                        // The border line is found through the dictionary, so the lookup must
                        // happen before the dictionaries are cleared below.
                        containerControl.Controls.Remove(GetGroupHeaderUpperBorderLineByGroup(groupHeader.Group));
                    }
                    _headersByGroups.Clear();
                    _contentControlsByGroups.Clear();
                    _groupHeaders.Clear();
                    _groupHeaderUpperBorderLines.Clear();
                    _groupHeaderUpperBorderLinesByGroups.Clear();

                    break;
            }
            containerControl.ResumeLayout(false);
            // The visible cache is rebuilt before the Outlook icon bar, the expansion rules and
            // the layout read it. Rebuilding it can also lower VisibleOutlookGroupHeadersCount.
            RebuildVisibleGroupsCache();

            if (_behaviorMode == GroupedNavigationBarBehaviorMode.Outlook)
            {
                RebuildOutlookModeIconBar();
            }

            EnsureCollapseAllGroupsRestriction();
            EnsureNotMoreThanOneGroupIsExpanded();

            ReflectGroupPreferredSizeChanged();
        }

        /// <summary>
        /// Recreates the icon-bar header buttons and both drop-down menus after a membership change
        /// or a switch into Outlook mode.
        /// </summary>
        private void RebuildOutlookModeIconBar()
        {
            _outlookIconBar.RecreateGroupHeaderButtons();
            _outlookIconBar.DropDown.RebuildPopupMenu(false);
            _outlookIconBar.DropDown.RebuildShowOrHideButtonsPopupMenu();
        }

        /// <summary>
        /// Handles a group being shown or hidden. The visible cache is rebuilt first because every
        /// later step reads it. The content is shown only when its group is both expanded and
        /// visible. In Outlook mode the icon bar, its menu and the show-or-hide buttons are
        /// refreshed. Then the collapse-all rule is reapplied, the layout is recomputed, and
        /// finally the virtual hook runs and GroupVisibilityChanged is raised.
        /// </summary>
        private void Group_VisibleChanged(object sender, EventArgs e)
        {
            RebuildVisibleGroupsCache();

            var group = (NavigationBarGroup) sender;
            if (group.ContentControl != null)
            {
                group.ContentControl.Visible = group.Expanded && group.Visible;
            }
            if (_behaviorMode == GroupedNavigationBarBehaviorMode.Outlook)
            {
                _outlookIconBar.RecreateGroupHeaderButtons();
                _outlookIconBar.DropDown.RebuildPopupMenu(false);
                _outlookIconBar.DropDown.UpdateShowOrHideButtonsState();
            }
            EnsureCollapseAllGroupsRestriction();
            ReflectGroupPreferredSizeChanged();
            OnGroupVisibilityChanged(group);
            if(GroupVisibilityChanged != null)
            {
                GroupVisibilityChanged(this, new NavigationBarGroupEventArgs(group));
            }
        }

        #region EnsureCollapseAllGroupsRestriction

        /// <summary>
        /// For example, in Outlook mode, where AllowCollapseAllGroups reads false, hiding the
        /// expanded group makes ExpandedGroupCount 0, so the first visible group is expanded.
        /// </summary>
        private void EnsureCollapseAllGroupsRestriction()
        {
            if (!AllowCollapseAllGroups && ExpandedGroupCount == 0)
            {
                ExpandFirstVisibleGroup();
            }
        }

        #endregion

        #region ExpandedGroup

        [Description("Gets or sets the expanded group.")]
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public NavigationBarGroup ExpandedGroup
        {
            get
            {
                // Returns null outside Accordion and Outlook, even if a value is stored from an
                // earlier mode.
                if (_behaviorMode != GroupedNavigationBarBehaviorMode.Accordion && _behaviorMode != GroupedNavigationBarBehaviorMode.Outlook)
                {
                    return null;
                }
                return _expandedGroup;
            }

            set
            {
                // Setting the property in Normal mode throws. Null is refused silently when
                // collapsing all groups is not allowed, which is always the case in Outlook mode.
                // The stored group is replaced before any notification, so handlers already see
                // the new value.
                if (_behaviorMode != GroupedNavigationBarBehaviorMode.Accordion && _behaviorMode != GroupedNavigationBarBehaviorMode.Outlook)
                {
                    throw new InvalidOperationException("Usage of the ExpandedGroup is only valid in Accordion and Outlook behavior modes");
                }
                if (_expandedGroup == value)
                {
                    return;
                }
                if (value == null && !AllowCollapseAllGroups)
                {
                    return;
                }
                NavigationBarGroup previousExpandedGroup = _expandedGroup;
                _expandedGroup = value;
                // Every group is notified, not only the old and the new one.
                foreach (NavigationBarGroup group in _groups)
                {
                    group.InvokeExpandedChanged();
                }

                // The newly expanded group's item container has its scroll bar reset before the
                // layout runs.
                if (_expandedGroup != null)
                {
                    var container = _expandedGroup.ContentControl as NavigationBarGroupItemsContainer;
                    if (container != null)
                    {
                        container.ResetVerticalScrollBar();
                    }
                }
                
                // After the layout come the virtual hook, ExpandedGroupChanged carrying the
                // previous group, then GroupExpansionChanged once for the old group and once for
                // the new one, in that order.
                PerformLayout();
                OnExpandedGroupChanged(previousExpandedGroup);
                if (ExpandedGroupChanged != null)
                {
                    ExpandedGroupChanged(this, new PropertyChangedEventArgs<NavigationBarGroup>(previousExpandedGroup));
                }

                if (previousExpandedGroup != null)
                {
                    InvokeGroupExpansionChangedEvent(previousExpandedGroup);
                }
                if (_expandedGroup != null)
                {
                    InvokeGroupExpansionChangedEvent(_expandedGroup);
                }

                Invalidate();
            }
        }
        #region Variables & resources

        private NavigationBarGroup _expandedGroup;

        #endregion

        #endregion

        #region ExpandedGroupChanged event implementation

        [Description("Occurs when the expanded group changes.")]
        [Category("Behavior")]
        public event PropertyChangedEventHandler<NavigationBarGroup> ExpandedGroupChanged;

        #endregion

        protected virtual void OnExpandedGroupChanged(NavigationBarGroup oldValue)
        {
        }

        #region GroupExpansionChanged event implementation

        [Description("Occurs when a group expansion state changes.")]
        [Category("Behavior")]
        public event EventHandler<NavigationBarGroupEventArgs> GroupExpansionChanged;

        #endregion

        protected virtual void OnGroupExpansionChanged(NavigationBarGroup group)
        {
        }

        /// <summary>
        /// Updates the group's content visibility in every mode. In Normal mode it also recomputes
        /// the layout and raises GroupExpansionChanged; Accordion and Outlook raise that event from
        /// the ExpandedGroup setter instead. When only one group may be expanded, it collapses the
        /// other expanded visible groups. It also asks a GroupedNavigationBar parent to re-measure,
        /// since this bar's preferred height may have changed.
        /// </summary>
        private void Group_ExpandedChanged(object sender, EventArgs e)
        {
            var group = (NavigationBarGroup) sender;
            
            UpdateContentControlVisibility(group);
            if (BehaviorMode == GroupedNavigationBarBehaviorMode.Normal)
            {
                ReflectGroupPreferredSizeChanged();
                InvokeGroupExpansionChangedEvent(group);
                if (group.Expanded && (BehaviorMode == GroupedNavigationBarBehaviorMode.Normal) && OnlyOneGroupCanBeExpanded)
                {
                    foreach (NavigationBarGroup visibleGroup in _visibleGroupsCache)
                    {
                        if (visibleGroup.Expanded && visibleGroup != group)
                        {
                            visibleGroup.Expanded = false;
                        }
                    }
                }
                
                var navigationBar = Parent as GroupedNavigationBar;
                if (navigationBar != null)
                {
                    navigationBar.ReflectGroupPreferredSizeChanged();
                }
            }
            Invalidate();
        }

        #region UpdateContentControlVisibility

        /// <summary>
        /// Content is visible only when its group is both expanded and visible. In Normal mode the
        /// change is made with layout suspended on the container, or on the bar if the container
        /// does not exist yet, and is resumed with false, so the caller decides when to relayout.
        /// Other modes set Visible directly.
        /// </summary>
        private void UpdateContentControlVisibility(NavigationBarGroup group)
        {
            if (group.ContentControl != null)
            {
                if (BehaviorMode == GroupedNavigationBarBehaviorMode.Normal)
                {
                    if (_normalModeContentContainer != null)
                    {
                        _normalModeContentContainer.SuspendLayout();
                    }
                    else
                    {
                        SuspendLayout();
                    }
                }
                try
                {
                    group.ContentControl.Visible = group.Expanded && group.Visible;
                }
                finally
                {
                    if (BehaviorMode == GroupedNavigationBarBehaviorMode.Normal)
                    {
                        if (_normalModeContentContainer != null)
                        {
                            _normalModeContentContainer.ResumeLayout(false);
                        }
                        else
                        {
                            ResumeLayout(false);
                        }
                    }
                }
            }
        }

        #endregion

        #region InvokeGroupExpansionChangedEvent

        /// <summary>
        /// The public event is raised before the virtual hook.
        /// </summary>
        private void InvokeGroupExpansionChangedEvent(NavigationBarGroup group)
        {
            if(GroupExpansionChanged != null)
            {
                GroupExpansionChanged(this, new NavigationBarGroupEventArgs(group));
            }
            OnGroupExpansionChanged(group);
        }

        #endregion

        #endregion

        #region DoNotExpandOrCollapseGroupsByUserActions

        [Description("Gets or sets the boolean flag that determines if the usershould not be able to change expansion state of the groups.")]
        [Category("Behavior")]
        [DefaultValue(false)]
        public bool DoNotExpandOrCollapseGroupsByUserActions
        {
            get
            {
                return _doNotExpandOrCollapseGroupsByUserActions;
            }
            // The setter only stores the flag. Nothing in this control reads it besides the
            // getter.
            set
            {
                if(_doNotExpandOrCollapseGroupsByUserActions == value)
                {
                    return;
                }
                _doNotExpandOrCollapseGroupsByUserActions = value;
            }
        }

        #region Variables & resources

        private bool _doNotExpandOrCollapseGroupsByUserActions;

        #endregion

        #endregion

        /// <summary>
        /// Swaps a group's content control. The dictionary entry is re-keyed to the new control,
        /// the old control is removed from the current container and its recorded height is
        /// forgotten, and outside Normal mode the new control's height is recorded. The new control
        /// is added if it is not already there, and then visibility, the scroll range and the
        /// layout are updated.
        /// </summary>
        private void Group_ContentControlChanged(object sender, PropertyChangedEventArgs<System.Windows.Forms.Control> e)
        {
            var group = (NavigationBarGroup) sender;

            _contentControlsByGroups.Remove(group);
            _contentControlsByGroups.Add(group, group.ContentControl);
            Control control;
            if (BehaviorMode == GroupedNavigationBarBehaviorMode.Normal)
            {
                control = _normalModeContentContainer;
            }
            else
            {
                control = this;
            }
            if (control.Controls.Contains(e.OldValue))
            {
                control.Controls.Remove(e.OldValue);
            }

            if (e.OldValue != null)
            {
                RemovePreservedContentControlHeight(e.OldValue);
            }

            if (group.ContentControl != null && BehaviorMode != GroupedNavigationBarBehaviorMode.Normal)
            {
                PreserveContentControlHeight(group.ContentControl);
            }

            System.Windows.Forms.Control contentControl = ((NavigationBarGroup)sender).ContentControl;
            // ControlCollection.Add ignores a null control, so clearing a group's content adds
            // nothing here.
            if (!control.Controls.Contains(contentControl))
            {
                control.Controls.Add(contentControl);
            }
            UpdateContentControlVisibility(group);
            UpdateVerticalScrollBar();
            PerformLayout();
            Invalidate();
        }

        #endregion

        #region ScaleChildren

        /// <summary>
        /// Children are not scaled by the base scaling logic. Their positions and sizes come from
        /// this control's layout methods.
        /// </summary>
        protected override bool ScaleChildren
        {
            get
            {
                return false;
            }
        }

        #endregion

        #region EnsureVisible

        /// <summary>
        /// Scrolls the Normal-mode content so that a group's header and, where possible, its
        /// content bottom are in view. Scrolling is skipped when it is not required, and only when
        /// it is required does a null group throw. The final PerformLayout applies the new value.
        /// </summary>
        public void EnsureGroupVisible(NavigationBarGroup group)
        {
            if(_behaviorMode != GroupedNavigationBarBehaviorMode.Normal)
            {
                throw new InvalidOperationException("EnsureGroupVisible() calls are valid only in GroupedNavigationBarBehavior.Normal mode.");
            }
            if(!_vScrollRequired)
            {
                return;
            }
            if(group == null)
            {
                throw new ArgumentNullException("group");
            }
            try
            {
                NavigationBarGroupHeader header = GetHeaderByGroup(group);
                var contentRectangle = ContentRectangle;
                if(header.Top < contentRectangle.Top)
                {
                    // Header should be scrolled down.
                    VScrollBar.Value += (header.Top - contentRectangle.Top);
                }
                else
                {
                    // If the content bottom (or the header bottom when there is no content) is
                    // below the view, the value rises by the overflow. If that pushes the header
                    // above the top, the value then drops back, so the header wins. For example,
                    // with a view from 0 to 300, header top 100 and bottom 700: +400 moves the
                    // header to -300, then -300, a net +100.
                    System.Windows.Forms.Control contentControl = group.ContentControl;
                    int contentControlBottom = (contentControl == null) ? header.Bottom : contentControl.Bottom;
                    if (contentControlBottom > contentRectangle.Bottom)
                    {
                        // Content control should be scrolled upper.
                        VScrollBar.Value += contentControlBottom - contentRectangle.Bottom;
                        if(header.Top < contentRectangle.Top)
                        {
                            // Header should be scrolled down.
                            VScrollBar.Value += (header.Top - contentRectangle.Top);
                        }
                    }
                }
            }
            finally
            {
                PerformLayout();
            }
        }

        /// <summary>
        /// Scrolls so that an item is in view, using the same rules as EnsureGroupVisible but based
        /// on the item's bounds. An item whose group is not in Groups throws ArgumentException, a
        /// hidden group returns without scrolling, and a group whose content is not an item
        /// container throws InvalidOperationException.
        /// </summary>
        public void EnsureItemVisible(NavigationBarItem item)
        {
            if (_behaviorMode != GroupedNavigationBarBehaviorMode.Normal)
            {
                throw new InvalidOperationException("EnsureGroupVisible() calls are valid only in GroupedNavigationBarBehavior.Normal mode.");
            }
            if (!_vScrollRequired)
            {
                return;
            }

            if (item == null)
            {
                throw new ArgumentNullException("item");
            }

            // The owning group comes from the item's container. A null group and a group that
            // belongs to another bar are both rejected.
            NavigationBarGroup group = item.ItemsContainer.Group;
            if (group == null || !Groups.Contains(group))
            {
                throw new ArgumentException("This item is not contained in any of child groups.");
            }
            if (!group.Visible)
            {
                return;
            }

            try
            {
                NavigationBarGroupHeader header = GetHeaderByGroup(group);
                var contentRectangle = ContentRectangle;

                var container = group.ContentControl as NavigationBarGroupItemsContainer;
                if (container == null)
                {
                    throw new InvalidOperationException("container == null");
                }
                // Item bounds are relative to the item's container. Mapping them through screen
                // coordinates puts them in this bar's client space, the same space as
                // ContentRectangle.
                Rectangle itemBounds = RectangleToClient(container.RectangleToScreen(item.Bounds));
                if (itemBounds.Top < contentRectangle.Top)
                {
                    // Header should be scrolled down.
                    VScrollBar.Value += (itemBounds.Top - contentRectangle.Top);
                }
                else
                {
                    int itemBottom = itemBounds.Bottom;
                    if (itemBottom > contentRectangle.Bottom)
                    {
                        // Content control should be scrolled upper.
                        VScrollBar.Value += itemBottom - contentRectangle.Bottom;
                        // The header check reads the header's position after the scroll above has
                        // moved it. If bringing the item's bottom into view pushed the header out
                        // at the top, the header is brought back.
                        if (header.Top < contentRectangle.Top)
                        {
                            // Header should be scrolled down.
                            VScrollBar.Value += (header.Top - contentRectangle.Top);
                        }
                    }
                }
            }
            finally
            {
                PerformLayout();
            }
        }

        #endregion

        #region OnVisibleChanged

        /// <summary>
        /// Base handling can notify children, which may report group size changes. Those reports
        /// are ignored while the freeze flag is set, and a single scroll-range and layout update
        /// follows once the bar is visible.
        /// </summary>
        protected override void OnVisibleChanged(EventArgs e)
        {
            _freezeGroupPreferredSizeChangesTracking = true;
            try
            {
                base.OnVisibleChanged(e);
            }
            finally
            {
                _freezeGroupPreferredSizeChangesTracking = false;
            }

            if(Visible)
            {
                UpdateVerticalScrollBar();
                PerformLayout();
            }
        }

        #endregion

        #region DisplayRectangle

        /// <summary>
        /// Shrinks the base display rectangle by the paint manager's border size on each side. For
        /// example, a base of 0,0,200,300 with a 1-pixel border all round gives 1,1,198,298. Each
        /// read creates a Graphics through GetBorderSize.
        /// </summary>
        public override Rectangle DisplayRectangle
        {
            get
            {
                Rectangle result = base.DisplayRectangle;
                Padding borderSize = GetBorderSize();
                result.Offset(borderSize.Left, borderSize.Top);
                result.Size -= borderSize.Size;
                return result;
            }
        }

        #endregion

        #region ContentRectangle

        [Browsable(false)]
        public virtual Rectangle ContentRectangle
        {
            // Starts from DisplayRectangle and removes the scroll bar width when scrolling is
            // required, then the caption's preferred height from the top when the caption is
            // shown, then ContentVerticalPadding on both the left and right. For example, display
            // 1,1,198,298 with a scroll bar of 17, a caption of 30 and padding 4 gives
            // 5,31,173,268.
            get
            {
                var contentRectangle = DisplayRectangle;
                if (_vScrollRequired)
                {
                    contentRectangle.Width -= SystemInformation.VerticalScrollBarWidth;
                }

                if (CaptionVisible && _caption != null)
                {
                    // Calculate content rectangle without caption area.
                    Size captionSize = _caption.PreferredSize;
                    contentRectangle.Offset(0, captionSize.Height);
                    contentRectangle.Height -= captionSize.Height;
                }

                contentRectangle.Width -= _contentVerticalPadding*2;
                contentRectangle.X += _contentVerticalPadding;

                return contentRectangle;
            }
        }

        #endregion

        #region ContentVerticalPadding

        #region Variables & resources

        private int _contentVerticalPadding;

        #endregion

        [Description("Gets or sets the padding value for the control's content.")]
        [Category("Appearance")]
        [DefaultValue(0)]
        public int ContentVerticalPadding
        {
            get
            {
                return _contentVerticalPadding;
            }
            // The padding changes ContentRectangle's width and left edge, so the setter relays out
            // and repaints.
            set
            {
                if (_contentVerticalPadding == value)
                {
                    return;
                }
                _contentVerticalPadding = value;
                PerformLayout();
                Invalidate();
            }
        }

        #endregion

        #region GetBorderSize

        /// <summary>
        /// Creates a temporary Graphics for the paint manager's measurement and disposes it.
        /// CreateGraphics creates the window handle if it does not exist yet.
        /// </summary>
        private Padding GetBorderSize()
        {
            using(Graphics graphics = CreateGraphics())
            {
                return PaintManager.GetNavigationBarBorderSize(this, graphics);
            }
        }

        #endregion

        #region LayoutAccordion

        /// <summary>
        /// Stacks the visible headers from the top of the content area, with the top border line
        /// placed above the first visible header. An expanded group with content gets the height
        /// left after the following groups and one border line, and the bottom border line goes
        /// right after that content. Hidden groups, collapsed content, and every header once top
        /// has passed the content bottom are moved off screen.
        /// </summary>
        protected internal virtual void LayoutAccordion()
        {
            Rectangle contentRectangle = ContentRectangle;
            
            var top = contentRectangle.Top;
            bool layouting = true;
            bool lastHeaderHasRemainingSpace = false;

            int upperBorderHeight = _groupHeaderUpperBorderLineBottom.PreferredSize.Height;
            bool topUpperBorderDrawn = false;

            for (int n = 0; n < _groupHeaders.Count; n++)
            {
                NavigationBarGroupHeader header = _groupHeaders[n];
                System.Windows.Forms.Control contentControl = header.Group.ContentControl;

                // layouting stays false after the first overflow, so every later group also goes
                // off screen.
                if (!layouting || !header.Group.Visible)
                {
                    header.Bounds = LayoutUtils.MoveRectangleOutOfScreen(header.Bounds);
                    if (contentControl != null)
                    {
                        contentControl.Bounds = LayoutUtils.MoveRectangleOutOfScreen(contentControl.Bounds);
                    }
                    continue;
                }

                if (!topUpperBorderDrawn)
                {
                    _groupHeaderUpperBorderLineTop.Bounds = new Rectangle(contentRectangle.Left,
                        top, contentRectangle.Width, upperBorderHeight);
                    top += upperBorderHeight;
                    topUpperBorderDrawn = true;
                }

                if (top > contentRectangle.Bottom)
                {
                    header.Bounds = LayoutUtils.MoveRectangleOutOfScreen(header.Bounds);
                    if (contentControl != null)
                    {
                        contentControl.Bounds = LayoutUtils.MoveRectangleOutOfScreen(contentControl.Bounds);
                    }
                    layouting = false;
                    continue;
                }
                // This is set only after an expanded group's content, so the bottom border line
                // separates that content from the next header.
                if (lastHeaderHasRemainingSpace)
                {
                    _groupHeaderUpperBorderLineBottom.Bounds = new Rectangle(contentRectangle.Left,
                        top, contentRectangle.Width, upperBorderHeight);
                    top += upperBorderHeight;
                    lastHeaderHasRemainingSpace = false;
                }

                Size preferredSize = header.PreferredSize;
                Rectangle headerBounds = new Rectangle(contentRectangle.Left, top,
                    contentRectangle.Width, preferredSize.Height);
                header.Bounds = headerBounds;
                top += preferredSize.Height;

                if (contentControl == null)
                {
                    continue;
                }
                if (header.Group.Expanded)
                {
                    // Calculate the remaining heights for following other visible groups.
                    var followingGroupsHeight = 0;
                    for (var i = n + 1; i < _groupHeaders.Count; i++)
                    {
                        followingGroupsHeight += MeasureGroupHeight(_groupHeaders[i].Group);
                    }

                    // The content height is DisplayRectangle's height minus the following groups'
                    // measured height, minus the current top and one border line. For example, 400
                    // - 48 - 80 - 1 = 271. Following hidden groups measure 0, so they take no
                    // space.
                    var contentControlHeight = DisplayRectangle.Height - followingGroupsHeight - top - upperBorderHeight;
                    headerBounds = new Rectangle(contentRectangle.Left, top,
                        contentRectangle.Width, contentControlHeight);
                    contentControl.Bounds = headerBounds;
                    top += contentControlHeight;
                    lastHeaderHasRemainingSpace = true;
                }
                else
                {
                    contentControl.Bounds = LayoutUtils.MoveRectangleOutOfScreen(contentControl.Bounds);
                }
            }
        }

        #endregion

        #region VisibleOutlookGroupHeadersCount

        #region VisibleOutlookGroupHeadersCountChanged event implementation

        [Description("Occurs when VisibleOutlookGroupHeadersCount changes.")]
        [Category("Behavior")]
        public event EventHandler VisibleOutlookGroupHeadersCountChanged;

        #endregion

        [Description("Gets or sets the number of visible outlook group headers.")]
        [Category("Outlook Mode")]
        public int VisibleOutlookGroupHeadersCount
        {
            get
            {
                return _visibleOutlookGroupHeadersCount;
            }
            // Values above VisibleGroupCount throw ArgumentException. A change recreates the
            // header buttons and the menu, relays out the icon bar and the bar, then raises
            // VisibleOutlookGroupHeadersCountChanged.
            set
            {
                if (_visibleOutlookGroupHeadersCount == value)
                {
                    return;
                }
                if (value > VisibleGroupCount)
                {
                    throw new ArgumentException("VisibleOutlookGroupHeadersCount value must be <= VisibleGroupCount");
                }
                _visibleOutlookGroupHeadersCount = value;
                _outlookIconBar.RecreateGroupHeaderButtons();
                _outlookIconBar.DropDown.RebuildPopupMenu(false);
                _outlookIconBar.PerformLayout();
                PerformLayout();
                if (VisibleOutlookGroupHeadersCountChanged != null)
                {
                    VisibleOutlookGroupHeadersCountChanged(this, EventArgs.Empty);
                }
            }
        }
        #region Variables & resources

        private int _visibleOutlookGroupHeadersCount;

        #endregion

        #endregion

        #region OutlookIconBarVisible

        [Description("Gets or sets the boolean flag that determines if the outlook icon bar is visible.")]
        [Category("Outlook Mode")]
        [DefaultValue(true)]
        public bool OutlookIconBarVisible
        {
            get
            {
                return _outlookIconBarVisible;
            }
            // Setting the property is allowed only in Outlook mode, while reading works in any
            // mode. GetOutlookGroupHeadersBottom and the Outlook size and layout code read it.
            set
            {
                if (_behaviorMode != GroupedNavigationBarBehaviorMode.Outlook)
                {
                    throw new InvalidOperationException("Setting OutlookIconBarVisible property is only valid when Behavior == GroupedNavigationBarBehavior.Outlook");
                }
                if(_outlookIconBarVisible == value)
                {
                    return;
                }
                _outlookIconBarVisible = value;
                ReflectGroupPreferredSizeChanged();
                Invalidate();
            }
        }

        #endregion

        #region OutlookIconBarDropDownVisible

        [Description("Gets or sets the boolean flag that determines if the outlook item bar drop down is visible.")]
        [Category("Outlook Mode")]
        [DefaultValue(true)]
        public bool OutlookIconBarDropDownVisible
        {
            get
            {
                return _outlookIconBarDropDownVisible;
            }
            // Also limited to Outlook mode. The icon bar is laid out first so its preferred size
            // is up to date before the bar-level refresh.
            set
            {
                if (_behaviorMode != GroupedNavigationBarBehaviorMode.Outlook)
                {
                    throw new InvalidOperationException("Setting OutlookIconBarVisible property is only valid when Behavior == GroupedNavigationBarBehavior.Outlook");
                }
                if(_outlookIconBarDropDownVisible == value)
                {
                    return;
                }
                _outlookIconBarDropDownVisible = value;
                _outlookIconBar.PerformLayout();
                ReflectGroupPreferredSizeChanged();
                Invalidate();
            }
        }

        #endregion

        #region VisibleGroupCount

        /// <summary>
        /// Reads the cached count, so it is accurate only after RebuildVisibleGroupsCache has run.
        /// </summary>
        [Browsable(false)]
        public int VisibleGroupCount
        {
            get
            {
                return _visibleGroupsCache.Count;
            }
        }

        #endregion

        #region CaptionVisible

        [Description("Gets or sets the boolean flag that determines if the caption is visible.")]
        [Category("Behavior")]
        [DefaultValue(true)]
        public bool CaptionVisible
        {
            get
            {
                return _captionVisible;
            }
            // The caption's height comes out of ContentRectangle, so the scroll need is
            // re-evaluated before the layout.
            set
            {
                if(_captionVisible == value)
                {
                    return;
                }
                _captionVisible = value;
                UpdateVerticalScrollBar();
                PerformLayout();
            }
        }

        #endregion

        #region MinimizeButtonVisible

        [Description("Gets or sets the boolean flag that determines if the minimize button is visible.")]
        [Category("Outlook Mode")]
        [DefaultValue(false)]
        public bool MinimizeButtonVisible
        {
            get
            {
                return _minimizeButtonVisible;
            }
            // The caption lays out its buttons first. The bar then recomputes scrolling and
            // layout, both of which read the caption's preferred height.
            set
            {
                if(_minimizeButtonVisible == value)
                {
                    return;
                }
                _minimizeButtonVisible = value;
                _caption.PerformLayout();
                UpdateVerticalScrollBar();
                PerformLayout();
            }
        }

        #endregion

        #region HideOnCloseButtonClick

        [Description("Gets or sets a boolean value that determines if the control should hide itself on the close button click.")]
        [Category("Behavior")]
        [DefaultValue(true)]
        public bool HideOnCloseButtonClick
        {
            get
            {
                return _hideOnCloseButtonClick;
            }
            set
            {
                if(_hideOnCloseButtonClick == value)
                {
                    return;
                }
                _hideOnCloseButtonClick = value;
            }
        }

        #region OnCloseButtonClick

        protected virtual void OnCloseButtonClick()
        {
        }

        #endregion

        #region CloseButtonClick event implementation

        [Description("Occurs when the close button is clicked.")]
        [Category("Behavior")]
        public event EventHandler CloseButtonClick;

        #region InvokeCloseButtonClick

        /// <summary>
        /// The bar hides itself first when HideOnCloseButtonClick is set, so the virtual hook and
        /// CloseButtonClick handlers run with the bar already hidden.
        /// </summary>
        internal void InvokeCloseButtonClick()
        {
            if(HideOnCloseButtonClick)
            {
                Hide();
            }
            OnCloseButtonClick();
            if(CloseButtonClick != null)
            {
                CloseButtonClick(this, EventArgs.Empty);
            }
        }

        #endregion

        #endregion

        #region OnMinimizeButtonClick

        protected virtual bool OnMinimizeButtonClick()
        {
            return false;
        }

        #region InvokeMinimizeButtonClick

        /// <summary>
        /// A subclass that returns true from OnMinimizeButtonClick takes over. Otherwise Minimized
        /// is set, which has no effect outside Outlook mode.
        /// </summary>
        internal void InvokeMinimizeButtonClick()
        {
            bool customHandling = OnMinimizeButtonClick();
            if(!customHandling)
            {
                Minimized = true;
            }
        }

        #endregion

        #endregion

        #region OnRestoreButtonClick

        protected virtual bool OnRestoreButtonClick()
        {
            return false;
        }

        #region InvokeRestoreButtonClick

        /// <summary>
        /// Same pattern as InvokeMinimizeButtonClick, except that the default action restores the
        /// bar.
        /// </summary>
        internal void InvokeRestoreButtonClick()
        {
            bool customHandling = OnRestoreButtonClick();
            if(!customHandling)
            {
                Minimized = false;
            }
        }

        #endregion

        #endregion

        #endregion

        #region CloseButtonVisible

        [Description("Gets or sets the boolean flag that determines if the close button is visible.")]
        [Category("Behavior")]
        [DefaultValue(false)]
        public bool CloseButtonVisible
        {
            get
            {
                return _closeButtonVisible;
            }
            set
            {
                if(_closeButtonVisible == value)
                {
                    return;
                }
                _closeButtonVisible = value;
                _caption.PerformLayout();
                UpdateVerticalScrollBar();
                PerformLayout();
            }
        }

        #endregion

        #region MinimizeButtonDirection

        [Description("Gets or sets the direction for the minimize button.")]
        [Category("Outlook Mode")]
        [DefaultValue(NavigationBarCaptionMinimizeButtonDirection.Left)]
        public NavigationBarCaptionMinimizeButtonDirection MinimizeButtonDirection
        {
            get
            {
                return _minimizeButtonDirection;
            }
            // A synchronous repaint happens only when both the caption and the minimize button are
            // visible.
            set
            {
                if(_minimizeButtonDirection == value)
                {
                    return;
                }
                _minimizeButtonDirection = value;

                // Reflect.
                if(CaptionVisible && MinimizeButtonVisible)
                {
                    Refresh();
                }
            }
        }

        #endregion

        #region GetPreferredSize

        /// <summary>
        /// proposedSize is ignored. The content is measured according to the mode and the border
        /// thickness is added. For example, Normal content of 180 x 400 with a 1-pixel border all
        /// round gives 182 x 402.
        /// </summary>
        public override Size GetPreferredSize(Size proposedSize)
        {
            Size result = Size.Empty;
            switch(BehaviorMode)
            {
                case GroupedNavigationBarBehaviorMode.Normal:
                    result = GetPreferredSizeNormal();
                    break;
                case GroupedNavigationBarBehaviorMode.Accordion:
                    result = GetPreferredSizeAccordion();
                    break;
                case GroupedNavigationBarBehaviorMode.Outlook:
                    result = GetPreferredSizeOutlook();
                    break;
            }
            return result + GetBorderSize().Size;
        }

        #endregion

        #region GetPreferredSizeNormal

        /// <summary>
        /// Height sums the visible headers, expanded content and the caption, and width is the
        /// widest of them. A border line height is added before a group that follows an expanded
        /// group with content. For example, headers of 24, content of 100 in the first of two
        /// groups, a border of 1 and a caption of 30 give 24+100+1+24+30 = 179.
        /// </summary>
        protected internal virtual Size GetPreferredSizeNormal()
        {
            Size result;
            unchecked
            {
                result = new Size(0, 0);
            }
            Size childSize;

            bool previousGroupExpanded = false;
            int upperBorderHeight = PaintManager.MeasureGroupHeaderUpperBorderLineHeight(this);
            foreach(NavigationBarGroup group in _visibleGroupsCache)
            {
                NavigationBarGroupHeader header = GetHeaderByGroup(group);
                
                if (previousGroupExpanded)
                {
                    result.Height += upperBorderHeight;
                    previousGroupExpanded = false;
                }

                childSize = header.PreferredSize;
                result.Height += childSize.Height;
                if(result.Width < childSize.Width)
                {
                    result.Width = childSize.Width;
                }
                if(group.ContentControl != null && group.Expanded)
                {
                    childSize = GetGroupContentControlSize(header.Group);
                    result.Height += childSize.Height;
                    if (result.Width < childSize.Width)
                    {
                        result.Width = childSize.Width;
                    }
                    previousGroupExpanded = true;
                }
            }
            if(CaptionVisible)
            {
                childSize = _caption.PreferredSize;
                result.Height += childSize.Height;
                if(result.Width < childSize.Width)
                {
                    result.Width = childSize.Width;
                }
            }
            return result;
        }

        #endregion

        #region GetPreferredSizeAccordion

        /// <summary>
        /// Sums every visible header and the caption, plus the expanded group's content
        /// PreferredSize. The content size does not go through GetGroupContentControlSize here.
        /// </summary>
        protected internal virtual Size GetPreferredSizeAccordion()
        {
            Size result = new Size(0, 0);
            foreach (NavigationBarGroup group in _visibleGroupsCache)
            {
                Size headerSize = GetHeaderByGroup(group).PreferredSize;
                result.Height += headerSize.Height;
                if (result.Width < headerSize.Width)
                {
                    result.Width = headerSize.Width;
                }
            }

            NavigationBarGroup expandedGroup = ExpandedGroup;
            if (expandedGroup != null)
            {
                System.Windows.Forms.Control contentControl = expandedGroup.ContentControl;
                if (contentControl != null)
                {
                    Size contentSize = contentControl.PreferredSize;
                    result.Height += contentSize.Height;
                    if (result.Width < contentSize.Width)
                    {
                        result.Width = contentSize.Width;
                    }
                }
            }

            if (CaptionVisible)
            {
                Size captionSize = _caption.PreferredSize;
                result.Height += captionSize.Height;
                if (result.Width < captionSize.Width)
                {
                    result.Width = captionSize.Width;
                }
            }

            return result;
        }

        #endregion

        #region GetPreferredSizeOutlook

        /// <summary>
        /// While minimized, every group's header in Groups counts, hidden ones included. Otherwise
        /// only the first VisibleOutlookGroupHeadersCount visible headers count. The splitter, the
        /// icon bar, the expanded content and the caption add their heights. While minimized the
        /// content width is ignored, so the width comes from the headers, splitter, icon bar and
        /// caption.
        /// </summary>
        protected internal virtual Size GetPreferredSizeOutlook()
        {
            Size result = Size.Empty;

            if (Minimized)
            {
                foreach (NavigationBarGroup group in Groups)
                {
                    var headerSize = GetHeaderByGroup(group).PreferredSize;
                    result.Height += headerSize.Height;
                    if (result.Width < headerSize.Width)
                    {
                        result.Width = headerSize.Width;
                    }
                }
            }
            else
            {
                // Indexing the cache relies on VisibleOutlookGroupHeadersCount not exceeding
                // VisibleGroupCount, which the setter and RebuildVisibleGroupsCache maintain.
                for (int i = 0; i < VisibleOutlookGroupHeadersCount; i++)
                {
                    NavigationBarGroup group = _visibleGroupsCache[i];
                    var headerSize = GetHeaderByGroup(group).PreferredSize;
                    result.Height += headerSize.Height;
                    if (result.Width < headerSize.Width)
                    {
                        result.Width = headerSize.Width;
                    }
                }
            }


            if (OutlookHeadersSplitterVisible)
            {
                Size size = _outlookHeadersSplitter.PreferredSize;
                result.Height += size.Height;
                if (result.Width < size.Width)
                {
                    result.Width = size.Width;
                }
            }

            if(OutlookIconBarVisible)
            {
                Size size = _outlookIconBar.PreferredSize;
                result.Height += size.Height;
                if(result.Width < size.Width)
                {
                    result.Width = size.Width;
                }
            }

            NavigationBarGroup expandedGroup = ExpandedGroup;
            if (expandedGroup != null)
            {
                System.Windows.Forms.Control contentControl = expandedGroup.ContentControl;
                if (contentControl != null)
                {
                    Size contentSize = contentControl.PreferredSize;
                    result.Height += contentSize.Height;
                    if (!Minimized && result.Width < contentSize.Width)
                    {
                        result.Width = contentSize.Width;
                    }
                }
            }

            if (CaptionVisible)
            {
                Size captionSize = _caption.PreferredSize;
                result.Height += captionSize.Height;
                if (result.Width < captionSize.Width)
                {
                    result.Width = captionSize.Width;
                }
            }

            return result;
        }

        #endregion

        #region GetVisibleOutlookGroupHeadersCountByProposedHeadersHeight

        /// <summary>
        /// Counts how many visible headers, taken in order, keep their running total below
        /// proposedHeight. For example, with headers of 30 and a proposed height of 100, the totals
        /// 30, 60 and 90 count 3, and the fourth reaches 120, so 3 is returned. With a proposed
        /// height of 90, the third already reaches 90, so 2 is returned.
        /// </summary>
        protected internal int GetVisibleOutlookGroupHeadersCountByProposedHeadersHeight(int proposedHeight)
        {
            var result = 0;
            var totalHeight = 0;
            foreach (NavigationBarGroup group in _visibleGroupsCache)
            {
                var headerSize = GetHeaderByGroup(group).PreferredSize;
                totalHeight += headerSize.Height;
                if (totalHeight >= proposedHeight)
                {
                    return result;
                }
                result++;
            }
            return result;
        }

        #endregion

        #region LayoutOutlook

        /// <summary>
        /// Builds the layout from the bottom of the content area upward: the icon bar, then the
        /// first VisibleOutlookGroupHeadersCount visible headers, then the bottom border line and
        /// the splitter. Headers beyond the count and headers of hidden groups get empty bounds,
        /// and collapsed content goes off screen. The expanded content fills the remaining area
        /// above; while minimized, that content moves off screen and the minimized drop-down takes
        /// the area instead.
        /// </summary>
        protected virtual void LayoutOutlook()
        {
            Rectangle contentRectangle = ContentRectangle;

            int bottom = contentRectangle.Bottom;

            if (OutlookIconBarVisible)
            {
                Size iconBarSize = _outlookIconBar.PreferredSize;
                Rectangle iconBarBounds = new Rectangle(contentRectangle.Left, bottom - iconBarSize.Height,
                    contentRectangle.Width, iconBarSize.Height);
                _outlookIconBar.Bounds = iconBarBounds;
                bottom -= iconBarSize.Height;
            }
            else
            {
                _outlookIconBar.Bounds = Rectangle.Empty;
            }

            // Draw visible headers. 
            int visibleHeadersCount = VisibleOutlookGroupHeadersCount;

            Size borderSize = _groupHeaderUpperBorderLineBottom.PreferredSize;
            var headerUpperBorderHeight = borderSize.Height;

            // The loop walks from the last shown header to the first, so the first group ends up
            // highest. For example, with bottom 500, an icon bar of 32 and two headers of 30, the
            // icon bar is at 468, the second header at 438 and the first at 408. The border line
            // starts at 407, and bottom drops by its height.
            for (int i = visibleHeadersCount - 1; i >= 0; i--)
            {
                NavigationBarGroup group = _visibleGroupsCache[i];
                System.Windows.Forms.Control control = GetHeaderByGroup(group);
                Size controlSize = control.PreferredSize;

                Rectangle controlBounds = new Rectangle(contentRectangle.Left, bottom - controlSize.Height,
                    contentRectangle.Width, controlSize.Height);
                control.Bounds = controlBounds;

                bottom -= controlSize.Height;

                if (i == 0)
                {
                    // Draw upper border line for the first header.
                    _groupHeaderUpperBorderLineBottom.Bounds = new Rectangle(contentRectangle.Left,
                        bottom - 1, contentRectangle.Width, headerUpperBorderHeight);
                    bottom -= headerUpperBorderHeight;
                }
            }
            
            // Hide headers that exceed the visible headers count.
            for (int i = visibleHeadersCount; i < _visibleGroupsCache.Count; i++)
            {
                GetHeaderByGroup(_visibleGroupsCache[i]).Bounds = Rectangle.Empty;
            }

            // Hide headers of invisible groups.
            foreach (NavigationBarGroup group in Groups)
            {
                if(!group.Visible)
                {
                    GetHeaderByGroup(group).Bounds = Rectangle.Empty;
                }
            }


            if (OutlookHeadersSplitterVisible)
            {
                Size size = _outlookHeadersSplitter.PreferredSize;
                Rectangle bounds = new Rectangle(contentRectangle.Left, bottom - size.Height,
                    contentRectangle.Width, size.Height);
                _outlookHeadersSplitter.Bounds = bounds;
                bottom -= size.Height;
            }
            else
            {
                _outlookHeadersSplitter.Bounds = Rectangle.Empty;
            }

            // Expanded groups are skipped here because ExpandedGroup's content is placed below. A
            // group whose Expanded reads true but is not ExpandedGroup keeps its old bounds.
            foreach (NavigationBarGroup group in Groups)
            {
                if(group.Expanded)
                {
                    continue;
                }
                var contentControl = group.ContentControl;
                if(contentControl != null)
                {
                    contentControl.Bounds = LayoutUtils.MoveRectangleOutOfScreen(contentControl.Bounds);
                }
            }

            // This is the area from the content top down to the splitter or the topmost header.
            var contentBounds = new Rectangle(contentRectangle.Left, contentRectangle.Top,
                contentRectangle.Width, bottom - contentRectangle.Top);

            if (Minimized)
            {
                if (ExpandedGroup != null)
                {
                    System.Windows.Forms.Control control = ExpandedGroup.ContentControl;
                    if (control != null)
                    {
                        control.Bounds = LayoutUtils.MoveRectangleOutOfScreen(control.Bounds);    
                    }
                }
                _outlookMinimizedContentDropDown.Bounds = contentBounds;
            }
            else
            {
                _outlookMinimizedContentDropDown.Bounds = Rectangle.Empty;

                if (ExpandedGroup != null)
                {
                    System.Windows.Forms.Control control = ExpandedGroup.ContentControl;
                    if (control != null)
                    {
                        control.Bounds = contentBounds;
                    }
                }    
            }
        }

        #endregion

        #region OnSizeChanged

        /// <summary>
        /// The scroll need depends on the height, so it is re-evaluated before the layout.
        /// </summary>
        protected override void OnSizeChanged(EventArgs e)
        {
            UpdateVerticalScrollBar();
            PerformLayout();
        }

        #endregion

        #region OnLayout

        /// <summary>
        /// Places the caption across the top and the scroll bar along the right edge below it,
        /// hides the parts the current mode does not use, and clears both shared border lines. It
        /// then hands the rest to the mode: Normal clears the per-group border lines and sizes the
        /// container to ContentRectangle, while Accordion and Outlook run their own layout methods.
        /// </summary>
        protected override void OnLayout(LayoutEventArgs levent)
        {
            // Caption
            Rectangle bounds = DisplayRectangle;
            if (CaptionVisible)
            {
                Size size = _caption.PreferredSize;
                _caption.Bounds = new Rectangle(bounds.Left, bounds.Top, bounds.Width, size.Height);
                bounds.Offset(0, size.Height);
                bounds.Height -= size.Height;
            }
            else
            {
                _caption.Bounds = Rectangle.Empty;
            }

            // VScrollBar
            if (_vScrollRequired)
            {
                // The scroll bar spans the full display width region below the caption, ignoring
                // ContentVerticalPadding. ContentRectangle removes the same width when scrolling
                // is required.
                int width = SystemInformation.VerticalScrollBarWidth;
                VScrollBar.Bounds = new Rectangle(bounds.Right - width,
                    bounds.Top, width, bounds.Height);
            }
            else
            {
                VScrollBar.Bounds = Rectangle.Empty;
            }

            if (BehaviorMode != GroupedNavigationBarBehaviorMode.Outlook)
            {
                _outlookIconBar.Bounds = Rectangle.Empty;
                _outlookHeadersSplitter.Bounds = Rectangle.Empty;
                _outlookMinimizedContentDropDown.Bounds = Rectangle.Empty;
            }

            _groupHeaderUpperBorderLineBottom.Bounds = Rectangle.Empty;
            _groupHeaderUpperBorderLineTop.Bounds = Rectangle.Empty;
            if (BehaviorMode != GroupedNavigationBarBehaviorMode.Normal)
            {
                _normalModeContentContainer.Bounds = Rectangle.Empty;
            }

            switch (BehaviorMode)
            {
                case GroupedNavigationBarBehaviorMode.Normal:
                    foreach (NavigationBarGroupHeaderUpperBorderLine border in _groupHeaderUpperBorderLines)
                    {
                        border.Bounds = Rectangle.Empty;
                    }
                    _normalModeContentContainer.Bounds = ContentRectangle;
                    break;
                case GroupedNavigationBarBehaviorMode.Accordion:
                    LayoutAccordion();
                    break;
                case GroupedNavigationBarBehaviorMode.Outlook:
                    LayoutOutlook();
                    break;
            }

            Invalidate();
        }

        #endregion

        #region GetVisibleGroupByIndex

        /// <summary>
        /// Indexes the visible cache, so hidden groups are skipped. An out-of-range index throws
        /// ArgumentOutOfRangeException.
        /// </summary>
        public NavigationBarGroup GetVisibleGroupByIndex(int index)
        {
            return _visibleGroupsCache[index];
        }

        #endregion

        #region RebuildVisibleGroupsCache

        /// <summary>
        /// In Outlook mode, VisibleOutlookGroupHeadersCount is lowered when fewer groups are now
        /// visible, because LayoutOutlook and GetPreferredSizeOutlook index the cache by it. For
        /// example, with 4 headers shown and one group hidden, 3 remain visible and the count
        /// becomes 3, through the setter with its rebuild and event.
        /// </summary>
        private void RebuildVisibleGroupsCache()
        {
            _visibleGroupsCache.Clear();
            foreach(NavigationBarGroup group in Groups)
            {
                if(group.Visible)
                {
                    _visibleGroupsCache.Add(group);
                }
            }
            if(BehaviorMode == GroupedNavigationBarBehaviorMode.Outlook &&
                VisibleOutlookGroupHeadersCount > VisibleGroupCount)
            {
                VisibleOutlookGroupHeadersCount = VisibleGroupCount;
            }
        }

        #endregion

        #region Groups

        /// <summary>
        /// Content serialization makes the designer write the groups themselves rather than assign
        /// a new list.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public ListWithEvents<NavigationBarGroup> Groups
        {
            get
            {
                return _groups;
            }
        }

        #endregion

        #region GroupExpandButtonsVisible

        [Description("Gets or sets a boolean flag that determines if the group expand buttons are visible.")]
        [Category("Appearance")]
        [DefaultValue(true)]
        public bool GroupExpandButtonsVisible
        {
            get
            {
                return _groupExpandButtonsVisible;
            }
            set
            {
                if (_groupExpandButtonsVisible == value)
                {
                    return;
                }
                // Buttons live inside each header, so every visible header lays itself out again
                // after the bar-level refresh.
                _groupExpandButtonsVisible = value;
                ReflectGroupPreferredSizeChanged();
                RelayoutGroupHeaders();
                Invalidate();
            }
        }

        private void RelayoutGroupHeaders()
        {
            foreach(NavigationBarGroup group in _visibleGroupsCache)
            {
                GetHeaderByGroup(group).PerformLayout();
            }
        }

        #endregion

        #region BorderVisible

        [Description("Gets or sets a boolean flag that determines if the control should draw border for itself.")]
        [Category("Appearance")]
        [DefaultValue(false)]
        public bool BorderVisible
        {
            get
            {
                return _borderVisible;
            }
            set
            {
                if(_borderVisible == value)
                {
                    return;
                }
                // The scroll range and layout are refreshed because they read DisplayRectangle and
                // the preferred size through the paint manager's border size.
                _borderVisible = value;
                ReflectGroupPreferredSizeChanged();
                Invalidate();
            }
        }
        #endregion

        #region PaintBackground

        /// <summary>
        /// The standard background is painted first and the paint manager then paints over it.
        /// </summary>
        protected override void PaintBackground(PaintEventArgs e)
        {
            base.PaintStandardBackground(e);

            PaintManager.PaintNavigationBarBackground(this, e.Graphics);
        }

        #endregion

        #region OnPaintForeground

        protected override void OnPaintForeground(PaintEventArgs e)
        {
            PaintManager.PaintNavigationBarForeground(this, e.Graphics);
        }

        #endregion

        #region LayoutContentInNormalMode

        /// <summary>
        /// Stacks the visible headers and expanded content from top to bottom in the container's
        /// client coordinates, shifted up by the scroll value. A border line goes above the first
        /// visible header and above every header that follows an expanded group with content.
        /// Hidden groups move off screen, and collapsed content keeps its old bounds because its
        /// Visible is false.
        /// </summary>
        protected internal virtual void LayoutContentInNormalMode()
        {
            Rectangle contentRectangle = _normalModeContentContainer.ClientRectangle;

            int top = contentRectangle.Top;

            // If the current value leaves empty space at the bottom, that is, Maximum - Value is
            // less than the container height, the value is pulled back by the gap with the change
            // handler frozen and the layout restarts. For example, Maximum 500, Value 300 and
            // height 268: 200 remain, the gap is 68, and the value becomes 232, after which the
            // second pass finds no gap.
            if (_vScrollRequired)
            {
                int value = VScrollBar.Value;

                int maximum = VScrollBar.Maximum;
                int virtualHeight = contentRectangle.Height;
                int topClippedHeight = maximum - value;
                int visibleHeight = virtualHeight - topClippedHeight;
                if (VScrollBar.Value > VScrollBar.Minimum &&
                    visibleHeight > 0)
                {
                    _freezeVScrollBarValueChangeReaction = true;
                    try
                    {
                        VScrollBar.Value -= visibleHeight;
                    }
                    finally
                    {
                        _freezeVScrollBarValueChangeReaction = false;
                    }
                    LayoutContentInNormalMode();
                    return;
                }

                top -= value;
            }

            // The flag is true at the start and again after every expanded group with content,
            // which is exactly when the next visible header needs a border line above it.
            bool firstVisibleChildGroup = true;

            int upperBorderHeight = PaintManager.MeasureGroupHeaderUpperBorderLineHeight(this);

            foreach (NavigationBarGroupHeader header in _groupHeaders)
            {
                System.Windows.Forms.Control contentControl = header.Group.ContentControl;

                if (!header.Group.Visible)
                {
                    header.Bounds = LayoutUtils.MoveRectangleOutOfScreen(header.Bounds);
                    if (contentControl != null)
                    {
                        contentControl.Bounds = LayoutUtils.MoveRectangleOutOfScreen(contentControl.Bounds);
                    }
                    continue;
                }

                // Set bounds for upper border of the header.
                if (firstVisibleChildGroup)
                {
                    // Only these border lines get bounds. OnLayout emptied all the per-group lines
                    // before this pass, so the others stay hidden.
                    GetGroupHeaderUpperBorderLineByGroup(header.Group).Bounds = 
                        new Rectangle(contentRectangle.Left, top, contentRectangle.Width, upperBorderHeight);
                    top += upperBorderHeight;
                    firstVisibleChildGroup = false;
                }

                // Set bounds for the header.
                Size preferredSize = header.PreferredSize;
                Rectangle headerBounds = new Rectangle(contentRectangle.Left, top,
                    contentRectangle.Width, preferredSize.Height);
                header.Bounds = headerBounds;
                top += preferredSize.Height;

                // Set bounds for group content control.
                if (contentControl == null || !header.Group.Expanded)
                {
                    continue;
                }
                preferredSize = GetGroupContentControlSize(header.Group);
                headerBounds = new Rectangle(contentRectangle.Left, top, contentRectangle.Width,
                    preferredSize.Height);
                contentControl.Bounds = headerBounds;
                top += preferredSize.Height;
                firstVisibleChildGroup = true;
            }
        }

        #endregion

        #region Implementation of ISupportInitialize interface

        #region Initializing

        #region Variables & resources

        private bool _initializing;

        #endregion

        [Browsable(false)]
        public bool Initializing
        {
            get
            {
                return _initializing;
            }
        }

        #endregion

        #region BeginInit

        /// <summary>
        /// Suspends the layout of the bar and its container and sets Initializing, so
        /// UpdateVerticalScrollBar skips its work while designer code sets properties and adds
        /// groups.
        /// </summary>
        public void BeginInit()
        {
            SuspendLayout();
            if (_normalModeContentContainer != null)
            {
                _normalModeContentContainer.SuspendLayout();
            }
            _initializing = true;
        }

        #endregion

        #region EndInit

        /// <summary>
        /// The flag is cleared before the layout is resumed, so any scroll update triggered during
        /// the resumed layout is not skipped. The bar's ResumeLayout() performs any pending layout,
        /// while the container resumes without one.
        /// </summary>
        public void EndInit()
        {
            _initializing = false;
            ResumeLayout();
            if (_normalModeContentContainer != null)
            {
                _normalModeContentContainer.ResumeLayout(false);
            }
        }

        #endregion

        #endregion

        #endregion

        #region NavigationBarFactory

        /// <summary>
        /// Each read asks SkinManager for the factory of this product, so it reflects the theme
        /// currently loaded.
        /// </summary>
        public static INavigationBarPaintManagerFactory NavigationBarPaintManagerFactory
        {
            get
            {
                return SkinManager.GetPaintManagerFactory<INavigationBarPaintManagerFactory>(Product.NavigationBar);
            }
        }

        #endregion

        #region ReflectItemSelectionChanged

        /// <summary>
        /// Only the public event is raised. There is no virtual hook for this notification.
        /// </summary>
        internal void ReflectItemSelectionChanged(NavigationBarItem item)
        {
            if (ItemSelectionChanged != null)
            {
                ItemSelectionChanged(this, new GroupedNavigationBarItemEventArgs(item));
            }
        }

        #endregion

        #region ItemSelectionChanged event implementation

        [Category("Behavior")]
        public event EventHandler<GroupedNavigationBarItemEventArgs> ItemSelectionChanged;

        #endregion

        #region InputSpyListener

        /// <summary>
        /// A stateless adapter for the shared input hook. Only the wheel callback does any work,
        /// forwarding to the static router. Every other mouse and keyboard callback returns false.
        /// </summary>
        private class InputSpyListener : IInputSpyListener, IInputSpyMouseListener, IInputSpyKeyboardListener
        {
            #region Implementation of IInputSpyMouseListener

            public bool OnInputSpyMouseUp(InputSpyMouseEventArgs e)
            {
                return false;
            }

            public bool OnInputSpyMouseDown(InputSpyMouseEventArgs e)
            {
                return false;
            }

            public bool OnInputSpyMouseMove(InputSpyMouseEventArgs e)
            {
                return false;
            }

            public bool OnInputSpyMouseWheel(InputSpyMouseEventArgs e)
            {
                return GroupedNavigationBar.OnInputSpyMouseWheel(e);
            }

            #endregion

            #region Implementation of IInputSpyKeyboardListener

            public bool OnInputSpyKeyDown(InputSpyKeyEventArgs e)
            {
                return false;
            }

            public bool OnInputSpyKeyUp(InputSpyKeyEventArgs e)
            {
                return false;
            }

            #endregion
        }

        #endregion
    }
}

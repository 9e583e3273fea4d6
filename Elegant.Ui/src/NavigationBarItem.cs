/*
 * A single clickable entry in a group's items container. Apart from its text and images, almost
 * everything is resolved through ItemsContainer: display mode, padding, font, action mode,
 * selection, measuring and painting, with fixed fallbacks when the item is detached. Mouse
 * handling implements the three action modes: pressing in Action mode, and toggling or
 * radio-selecting otherwise. Clicks and selection changes are reported upward through the
 * container. While the item is hovered, a polling timer and a screen tip show the full text when
 * it is cut off or when only an image is shown.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.ComponentModel.Design;

namespace Elegant.Ui
{
    public class NavigationBarItem : Control
    {
        /// <summary>
        /// Sets the text and the default small and large images after the parameterless constructor
        /// has run.
        /// </summary>
        public NavigationBarItem(string text, Image smallImage, Image largeImage)
            : this()
        {
            Text = text;
            DefaultSmallImage = smallImage;
            DefaultLargeImage = largeImage;
        }

        public NavigationBarItem()
        {
        }

        /// <summary>
        /// A detached item shows text only; otherwise the container's effective mode applies.
        /// </summary>
        public GroupedNavigationBarItemDisplayMode GetDisplayMode()
        {
            if(ItemsContainer == null)
            {
                return GroupedNavigationBarItemDisplayMode.TextWithoutImage;
            }
            return ItemsContainer.GetItemDisplayModeEffective();
        }

        /// <summary>
        /// Detached items use the container default, which is true.
        /// </summary>
        public bool GetShowExpandTips()
        {
            if(ItemsContainer == null)
            {
                return NavigationBarGroupItemsContainer.DefaultShowItemExpandTips;
            }
            return ItemsContainer.GetShowItemExpandTipsEffective();
        }

        private NavigationBarGroupItemsContainer _groupItemsContainer = null;

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public NavigationBarGroupItemsContainer ItemsContainer
        {
            get { return _groupItemsContainer; }
            set { _groupItemsContainer = value; }
        }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);

            RelayoutAndRefreshParents();
        }

        /// <summary>
        /// Text and image changes alter the measured size. Inside a bar, the bar recomputes group
        /// sizes, the container lays out and the whole bar is refreshed. A container without a bar
        /// only lays out and refreshes itself, and a detached item does nothing.
        /// </summary>
        private void RelayoutAndRefreshParents()
        {
            if (GroupedNavigationBar != null)
            {
                GroupedNavigationBar.ReflectGroupPreferredSizeChanged();
                ItemsContainer.PerformLayout();
                GroupedNavigationBar.Refresh();
            }
            else if(ItemsContainer != null)
            {
                ItemsContainer.PerformLayout();
                ItemsContainer.Refresh();
            }
        }

        protected override void OnLargeImagesChanged(ControlImagesChangedEventArgs e)
        {
            base.OnLargeImagesChanged(e);

            RelayoutAndRefreshParents();
        }

        protected override void OnSmallImagesChanged(ControlImagesChangedEventArgs e)
        {
            base.OnSmallImagesChanged(e);

            RelayoutAndRefreshParents();
        }

        [Browsable(false)]
        public GroupedNavigationBar GroupedNavigationBar
        {
            get
            {
                if (ItemsContainer == null)
                {
                    return null;
                }
                return ItemsContainer.GroupedNavigationBar;
            }
        }

        /// <summary>
        /// Whenever a container exists, its effective padding replaces the item's own Padding.
        /// </summary>
        public Padding GetPadding()
        {
            if (ItemsContainer == null)
            {
                return Padding;
            }
            return ItemsContainer.GetItemPaddingEffective();
        }

        /// <summary>
        /// Falls back to the item's own NativeFont when the item is detached or when the container
        /// yields null, for example when the font source it uses has no ItemsFont set.
        /// </summary>
        public NativeFont GetItemsNativeFont()
        {
            if (ItemsContainer == null)
            {
                return NativeFont;
            }

            NativeFont ret = ItemsContainer.GetItemsNativeFontEffective();
            if(ret != null)
            {
                return ret;
            }
            return NativeFont;
        }

        ScreenTipPopup _expandTipPopup = null;

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            // Only enabled items react, and only to the left button.
            if(!Enabled || e.Button != MouseButtons.Left)
            {
                return;
            }
            switch (ActionMode)
            {
                // Action: the pressed state is shown and the mouse is captured, so the matching
                // mouse-up reaches this item even if the pointer has left it.
                case GroupedNavigationBarItemActionMode.Action:
                    Pressed = true;
                    Capture = true;
                    break;
                // Selection toggles the item, while RadioSelection only sets it, so clicking a
                // selected radio item keeps it selected. In both modes the item is scrolled into
                // view first.
                case GroupedNavigationBarItemActionMode.Selection:
                    EnsureVisible();
                    Selected = !this.Selected;
                    break;
                case GroupedNavigationBarItemActionMode.RadioSelection:
                    EnsureVisible();
                    Selected = true;
                    break;
            }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);

            if( !Enabled || e.Button != MouseButtons.Left)
            {
                return;
            }

            switch (ActionMode)
            {
                // The click is raised on release through the container; the pointer position at
                // release is not checked here.
                case GroupedNavigationBarItemActionMode.Action:
                    Capture = false;
                    Pressed = false;
                    if (ItemsContainer != null)
                    {
                        ItemsContainer.InvokeItemClick(this);
                    }
                    break;
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            // Moving over the item may show its tip; DisplayExpandTipIfNeeded returns early if one
            // is already open.
            if (Enabled)
            {
                DisplayExpandTipIfNeeded();
            }
        }

        /// <summary>
        /// The item's screen position at the previous timer tick; null until the first tick after
        /// hovering starts.
        /// </summary>
        Point? _expandTipTrackingLastItemScreenLocation;

        protected override void OnHoveredChanged(EventArgs e)
        {
            base.OnHoveredChanged(e);

            if(!GetShowExpandTips())
            {
                return;
            }

            // Hovering starts a 50 ms polling timer that notices when the item moves under a still
            // pointer, for example while the list scrolls. Leaving hover stops and disposes the
            // timer.
            if (Hovered)
            {
                _expandTipTrackingLastItemScreenLocation = null;
                _expandTipTrackingTimer = new Timer();
                _expandTipTrackingTimer.Interval = 50;
                _expandTipTrackingTimer.Tick += new EventHandler(ExpandTipTrackingTimer_Tick);
                _expandTipTrackingTimer.Start();
            }
            else
            {
                if (_expandTipTrackingTimer != null)
                {
                    _expandTipTrackingTimer.Stop();
                    _expandTipTrackingTimer.Dispose();
                    _expandTipTrackingTimer = null;
                }
            }
        }

        Timer _expandTipTrackingTimer;

        private void ExpandTipTrackingTimer_Tick(object sender, EventArgs e)
        {
            // The timer is paused while the handler runs and restarted in finally, even if an
            // exception is thrown. The first tick only records the position. Later ticks compare
            // against it, and if the item has moved while a tip is visible, the tip is closed and
            // rebuilt at the new position.
            _expandTipTrackingTimer.Stop();
            try
            {
                if(!_expandTipTrackingLastItemScreenLocation.HasValue)
                {
                    _expandTipTrackingLastItemScreenLocation = PointToScreen(new Point());
                    return;
                }
                Point screenLocation = PointToScreen(new Point());
                if (_expandTipTrackingLastItemScreenLocation != screenLocation)
                {
                    _expandTipTrackingLastItemScreenLocation = screenLocation;
                    if (_expandTipPopup != null && _expandTipPopup.Visible)
                    {
                        _expandTipPopup.Hide();
                        _expandTipPopup = null;

                        DisplayExpandTipIfNeeded();
                    }
                }
            }
            finally
            {
                _expandTipTrackingTimer.Start();
            }
        }

        protected virtual void DisplayExpandTipIfNeeded()
        {
            // Shows at most one tip at a time, and only for items that have a container, because
            // measuring needs its paint manager.
            if(!GetShowExpandTips())
            {
                return;
            }

            if(_expandTipPopup != null)
            {
                return;
            }

            if(ItemsContainer == null)
            {
                return;
            }

            Size measure;
            Rectangle textBounds, buttonBounds;
            using (Graphics g = CreateGraphics())
            {
                ItemsContainer.PaintManager.GetItemPartsBounds(this, g, out textBounds, out buttonBounds);
                ItemsContainer.PaintManager.MeasureItem(this, out measure);
            }

            bool isLargeSmallImageItem = false;
            Point popupLocation;
            // The text is cut off when the full measured width exceeds the text area, for example
            // 140 measured against 100 available. The tip then starts at the text's location.
            if (measure.Width > textBounds.Width)
            {
                popupLocation = PointToScreen(textBounds.Location);

                isLargeSmallImageItem = true;
            }
            else
            {
                // When the text fits, only the image-only modes show a tip, placed at the right
                // edge of the button and halfway down it. Other modes show no tip.
                GroupedNavigationBarItemDisplayMode displayMode = GetDisplayMode();
                if (displayMode == GroupedNavigationBarItemDisplayMode.LargeImage
                    || displayMode == GroupedNavigationBarItemDisplayMode.SmallImage)
                {
                    popupLocation = PointToScreen(buttonBounds.Location + new Size(buttonBounds.Width, buttonBounds.Height / 2));
                }
                else
                {
                    return;
                }
            }

            ScreenTipData screenTipData = new ScreenTipData(this, false);
            screenTipData.Text = Text;
            
            _expandTipPopup = new ScreenTipPopup(screenTipData, popupLocation, false);
            _expandTipPopup.AllowAnimation = false;
            // Cut-off text: the tip is centred vertically on the text. With a 30-pixel tip and
            // 16-pixel text, Y moves up by 7, and the adjusted point is passed as the placement
            // offset.
            if(isLargeSmallImageItem)
            {
                Size popupSize = _expandTipPopup.PreferredSize;
                popupLocation.Y -= (popupSize.Height - textBounds.Height) / 2;
                _expandTipPopup.PlacementOffset = new Size(popupLocation);
            }
            _expandTipPopup.Show(null, true);
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);

            // Closing the tip and clearing the field here lets the next hover create a fresh tip.
            if (_expandTipPopup != null)
            {
                if (_expandTipPopup.Visible)
                {
                    _expandTipPopup.Hide();
                }
                _expandTipPopup = null;
            }
        }

        public void EnsureVisible()
        {
            // In NormalSingleColumn behavior the bar does the scrolling; otherwise the item's own
            // container scrolls. Detached items do nothing.
            if(ItemsContainer == null)
            {
                return;
            }

            GroupedNavigationBar gnb = GroupedNavigationBar;
            if (gnb != null && gnb.BehaviorMode == GroupedNavigationBarBehaviorMode.NormalSingleColumn)
            {
                GroupedNavigationBar.EnsureItemVisible(this);
            }
            else
            {
                ItemsContainer.EnsureItemVisible(this);
            }
        }

        /// <summary>
        /// Detached items behave as Selection and keep a local selected flag.
        /// </summary>
        private GroupedNavigationBarItemActionMode ActionMode
        {
            get
            {
                if (ItemsContainer != null)
                {
                    return ItemsContainer.GetItemActionModeEffective();
                }
                return GroupedNavigationBarItemActionMode.Selection;
            }
        }

        bool _pressed;

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public bool Pressed
        {
            get
            {
                return _pressed;
            }
            // Pressed state used in Action mode; changing it repaints the item.
            set
            {
                if(_pressed == value)
                {
                    return;
                }
                _pressed = value;
                Invalidate();
            }
        }

        bool _selected;

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public bool Selected
        {
            get
            {
                // Action items are never selected. Selection items report their own flag.
                // RadioSelection items are selected exactly when the container's SelectedItem is
                // this item.
                if(ActionMode == GroupedNavigationBarItemActionMode.Action)
                {
                    return false;
                }
                else if(ActionMode == GroupedNavigationBarItemActionMode.Selection)
                {
                    return _selected;
                }
                return ItemsContainer != null && ItemsContainer.SelectedItem == this;
            }
            set
            {
                if(ActionMode == GroupedNavigationBarItemActionMode.Action)
                {
                    return;
                }

                // Selection: the value is stored and the item repainted. If the value is
                // unchanged, the setter returns early and no events fire.
                if (ActionMode == GroupedNavigationBarItemActionMode.Selection)
                {
                    if (_selected == value)
                    {
                        return;
                    }
                    _selected = value;
                    Invalidate();
                }
                else if (ItemsContainer != null)
                {
                    // Radio: assigning true makes this item the container's SelectedItem, which
                    // repaints the old and new items. If it is already selected, the setter
                    // returns without events.
                    if (value)
                    {
                        if (ItemsContainer.SelectedItem == this)
                        {
                            return;
                        }
                        ItemsContainer.SelectedItem = this;
                    }
                }

                // The container, and through it the bar, is told first; then SelectionChanged
                // fires.
                if (ItemsContainer != null)
                {
                    ItemsContainer.ReflectItemSelectionChanged(this);
                }
                if (SelectionChanged != null)
                {
                    SelectionChanged(this, EventArgs.Empty);
                }
            }
        }

        [Description("Occurs when Selected property value changes.")]
        public event EventHandler SelectionChanged;

        public override Size GetPreferredSize(Size proposedSize)
        {
            // The size comes from the paint manager's measurement; the extra measure output is not
            // used here. Detached items report Size.Empty.
            if(ItemsContainer != null)
            {
                Size measure;
                return ItemsContainer.PaintManager.MeasureItem(this, out measure);
            }

            return Size.Empty;
        }

        protected override void OnPaintForeground(PaintEventArgs e)
        {
            // The foreground is drawn by the container's paint manager. At design time, unselected
            // items also get a dotted outline around the clip rectangle.
            if(ItemsContainer != null)
            {
                ItemsContainer.PaintManager.PaintItemForeground(this, e.Graphics);
            }
            if (IsInDesignMode)
            {
                ISelectionService svc = this.Site.GetService(typeof(ISelectionService)) as ISelectionService;
                if (svc != null && !svc.GetComponentSelected(this))
                {
                    ControlPaint.DrawBorder(e.Graphics, e.ClipRectangle, Color.Gray, ButtonBorderStyle.Dotted);
                }
            }
        }

        protected override void PaintBackground(PaintEventArgs e)
        {
            // The standard background is drawn first, then the container's paint manager paints
            // the item background.
            base.PaintStandardBackground(e);
            
            if(ItemsContainer != null)
            {
                ItemsContainer.PaintManager.PaintItemBackground(this, e.Graphics);
            }
        }
    }
}

/*
 * A scrollable host for the navigation items of one group. Items register themselves when added.
 * The container then resolves their action mode, padding, display mode, expand tips and font,
 * either from its own values or from the owning GroupedNavigationBar, which it reaches through
 * Group. Selection is kept locally or handed to the bar, depending on the bar's
 * GroupLocalRadioScope. Clicks and selection changes travel from the item to this container to the
 * bar, and then this container's own events fire. Changes that affect size go through the bar's
 * ReflectGroupPreferredSizeChanged before the container lays itself out again.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Windows.Forms;

namespace Elegant.Ui
{
    [ToolboxItem(true)]
    [ToolboxBitmap(typeof(NavigationBarGroupItemsContainer), "ToolboxIcons.NavigationBarGroupItemsContainer.ico")]
    [Designer("Elegant.Ui.NavigationBarGroupItemsContainerDesigner, Elegant.Ui.NavigationBar.Design, Version=4.6.0.3, Culture=neutral, PublicKeyToken=e7c2d1dbad6925e1")]
    public class NavigationBarGroupItemsContainer : ItemScrollableControl<NavigationBarItem, NavigationBarItem>
    {
        /// <summary>
        /// Default display mode for items. It is also the designer default of ItemDisplayMode, so a
        /// value equal to it is not serialized.
        /// </summary>
        public const GroupedNavigationBarItemDisplayMode DefaultItemDisplayMode = GroupedNavigationBarItemDisplayMode.SmallImageTextHorizontal;
        public const bool DefaultShowItemExpandTips = true;

        /// <summary>
        /// When true and a bar is present, items take their action mode from the bar instead of
        /// _itemActionMode; see GetItemActionModeEffective.
        /// </summary>
        private bool _useParentActionMode = true;
        private GroupedNavigationBarItemActionMode _itemActionMode = GroupedNavigationBarItemActionMode.RadioSelection;

        /// <summary>
        /// Backing field of UseParentAppearanceSettings. When it is true and a bar is present, the
        /// appearance values below are ignored and the bar's values are used.
        /// </summary>
        private bool _useParentGroupedNavigationBarSettings = true;

        private Padding _itemPadding = DefaultItemPadding;

        private GroupedNavigationBarItemDisplayMode _itemDisplayMode = DefaultItemDisplayMode;
        private bool _showItemExpandTips = DefaultShowItemExpandTips;

        /// <summary>
        /// Padding is a struct and cannot be a C# constant, so the default is kept here.
        /// ShouldSerializeItemPadding compares against it.
        /// </summary>
        public static readonly Padding DefaultItemPadding = new Padding(3);

        [Browsable(false)]
        public virtual INavigationBarGroupItemsContainerPaintManager PaintManager
        {
            get
            {
                return (INavigationBarGroupItemsContainerPaintManager)base.PaintManager;
            }
        }

        /// <summary>
        /// Initial size of 200 by 100 when no size is given.
        /// </summary>
        protected override Size DefaultSize
        {
            get
            {
                return new Size(200, 100);
            }
        }

        /// <summary>
        /// Supplies the manager that PaintManager casts: the items-container paint manager from
        /// NavigationBarPaintManagerFactory.
        /// </summary>
        protected override IPaintManager GetPaintManager()
        {
            return GroupedNavigationBar.NavigationBarPaintManagerFactory.NavigationBarGroupItemsContainerPaintManager;
        }

        /// <summary>
        /// Runs after the item set or item visibility changes. The scroll bar is updated first,
        /// then the bar (if any) recomputes its group sizes, and finally this container lays out
        /// its items.
        /// </summary>
        private void ReflectGroupContainerPreferredSizeChanged()
        {
            UpdateVerticalScrollBar();

            if (Group != null && Group.GroupedNavigationBar != null)
            {
                Group.GroupedNavigationBar.ReflectGroupPreferredSizeChanged();
            }

            PerformLayout();
        }

        [Browsable(false)]
        public int VisibleItemCount
        {
            get
            {
                int cnt = 0;
                foreach (NavigationBarItem child in Items)
                {
                    if(child.Visible)
                    {
                        cnt++;
                    }
                }
                return cnt;
            }
        }

        /// <summary>
        /// Returns the first item in Items order whose Visible is true, or null when there is none.
        /// </summary>
        public NavigationBarItem GetFirstVisibleItem()
        {
            foreach (NavigationBarItem child in Items)
            {
                if (child.Visible)
                {
                    return child;
                }
            }
            return null;
        }

        /// <summary>
        /// Hooks visibility tracking and sets the item's back reference, which the item needs to
        /// find its container, paint manager and effective settings. Then the size change is
        /// propagated.
        /// </summary>
        protected override void OnItemAdded(NavigationBarItem item, NavigationBarItem itemControl)
        {
            item.VisibleChanged += new EventHandler(Item_VisibleChanged);
            item.ItemsContainer = this;

            ReflectGroupContainerPreferredSizeChanged();
        }

        /// <summary>
        /// Reverses OnItemAdded. Removing a newly created delegate works because two delegates for
        /// the same handler on the same instance compare equal. A detached item falls back to its
        /// own defaults.
        /// </summary>
        protected override void OnItemRemoved(NavigationBarItem item, NavigationBarItem itemControl)
        {
            item.VisibleChanged -= new EventHandler(Item_VisibleChanged);
            item.ItemsContainer = null;

            ReflectGroupContainerPreferredSizeChanged();
        }

        /// <summary>
        /// Item visibility changes trigger a size update only when the guard below allows it; in
        /// every other case nothing is propagated from here.
        /// </summary>
        private void Item_VisibleChanged(object sender, EventArgs e)
        {
            if(UpdateGroupContainerPreferredSizeOnItemVisibleChanged)
            {
                ReflectGroupContainerPreferredSizeChanged();
            }
        }

        /// <summary>
        /// True only when the container's direct parent is the minimized-content popup child and
        /// that popup is visible or hiding. Any other parent, or no parent, gives false.
        /// </summary>
        private bool UpdateGroupContainerPreferredSizeOnItemVisibleChanged
        {
            get
            {
                NavigationBarOutlookMinimizedContentPopupChildControl popupChildControl = Parent as NavigationBarOutlookMinimizedContentPopupChildControl;
                if(popupChildControl == null)
                {
                    return false;
                }

                return popupChildControl.Popup.VisibleOrHiding;
            }
        }

        /// <summary>
        /// Owning group, assigned from outside. GroupedNavigationBar is reached through it.
        /// </summary>
        private NavigationBarGroup _group;

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public NavigationBarGroup Group
        {
            get { return _group; }
            set { _group = value; }
        }

        /// <summary>
        /// Null when there is no group or the group has no bar. The effective-value getters test
        /// this to choose between this container's settings and the bar's.
        /// </summary>
        [Browsable(false)]
        public GroupedNavigationBar GroupedNavigationBar
        {
            get
            {
                if(Group == null)
                {
                    return null;
                }

                return Group.GroupedNavigationBar;
            }
        }

        /// <summary>
        /// Local selection, used when there is no bar or the bar has GroupLocalRadioScope set.
        /// </summary>
        private NavigationBarItem _selectedItem;

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        [Description("Gets or sets the selected item.")]
        public NavigationBarItem SelectedItem
        {
            get
            {
                // With a bar and shared scope, reads and writes go to the bar's SelectedItem, so
                // the selection is held by the bar. Otherwise the local field is used.
                if( GroupedNavigationBar != null)
                {
                    if(GroupedNavigationBar.GroupLocalRadioScope)
                    {
                        return _selectedItem;
                    }
                    return GroupedNavigationBar.SelectedItem;
                }
                return _selectedItem;
            }
            set
            {
                // Shared scope: the value is handed to the bar and the local notifications below
                // are skipped.
                if (GroupedNavigationBar != null && !GroupedNavigationBar.GroupLocalRadioScope)
                {
                    GroupedNavigationBar.SelectedItem = value;
                    return;
                }

                // The setter does not compare values, so assigning the current item repeats the
                // repaint and the notifications. The old and new items are both invalidated so
                // that each repaints with its new state.
                NavigationBarItem oldValue = _selectedItem;

                _selectedItem = value;

                if (oldValue != null)
                {
                    oldValue.Invalidate();
                }
                if (_selectedItem != null)
                {
                    _selectedItem.Invalidate();
                }

                // Event subscribers receive the previous value, and they run before the
                // OnSelectedItemChanged override.
                if(SelectedItemChanged != null)
                {
                    SelectedItemChanged(this, new PropertyChangedEventArgs<NavigationBarItem>(oldValue));
                }

                OnSelectedItemChanged(oldValue);
            }
        }

        protected virtual void OnSelectedItemChanged(NavigationBarItem oldValue)
        {
        }

        [Description("Occurs when the selected item changes.")]
        [Category("Behavior")]
        public event PropertyChangedEventHandler<NavigationBarItem> SelectedItemChanged;

        [Category("Behavior")]
        [Description("Occurs when an item is clicked in the Action action mode.")]
        public event EventHandler<GroupedNavigationBarItemEventArgs> ItemClick;

        /// <summary>
        /// Called by items in Action mode. In Outlook behavior, when the bar is minimized and its
        /// content popup is open, a click from inside the popup closes the popup first. The bar is
        /// notified next, then the OnItemClick override runs, then ItemClick fires, so the bar's
        /// handling precedes the container's.
        /// </summary>
        protected internal void InvokeItemClick(NavigationBarItem item)
        {
            GroupedNavigationBar groupedNavigationBar = GroupedNavigationBar;
            if (groupedNavigationBar != null)
            {
                if (groupedNavigationBar.BehaviorMode == GroupedNavigationBarBehaviorMode.Outlook
                    && groupedNavigationBar.Minimized
                    && groupedNavigationBar.IsOutlookMinimizedContentPopupOpen
                    && IsInPopup)
                {
                    Popup popup = Popup.GetParentPopup(this);
                    if(popup != null)
                    {
                        popup.Hide();
                    }
                }

                groupedNavigationBar.InvokeItemClick(item);
            }

            OnItemClick(item);

            if (ItemClick != null)
            {
                ItemClick(this, new GroupedNavigationBarItemEventArgs(item));
            }
        }

        protected virtual void OnItemClick(NavigationBarItem item)
        {
        }

        /// <summary>
        /// The standard background is drawn first, then the paint manager draws the container's own
        /// background over it.
        /// </summary>
        protected override void PaintBackground(PaintEventArgs e)
        {
            base.PaintStandardBackground(e);

            PaintManager.PaintContainerBackground(this, e.Graphics);
        }

        [Category("Behavior")]
        [DefaultValue(true)]
        [Description("Gets or sets the boolean value that determines if the items should use the action from the parent navigation bar.")]
        public bool UseParentActionMode
        {
            get
            {
                return _useParentActionMode;
            }
            set
            {
                // Changing this flag does not repaint.
                _useParentActionMode = value;
            }
        }

        /// <summary>
        /// Uses the bar's ItemActionMode when a bar exists and UseParentActionMode is true. A
        /// container without a bar always uses its own value.
        /// </summary>
        public GroupedNavigationBarItemActionMode GetItemActionModeEffective()
        {
            if (GroupedNavigationBar != null && UseParentActionMode)
            {
                return Group.GroupedNavigationBar.ItemActionMode;
            }
            return ItemActionMode;
        }

        [Category("Behavior")]
        [DefaultValue(GroupedNavigationBarItemActionMode.RadioSelection)]
        [Description("Gets or sets action mode for the items.")]
        public GroupedNavigationBarItemActionMode ItemActionMode
        {
            get
            {
                return _itemActionMode;
            }
            set
            {
                // Only the content area is repainted on a change; no relayout is done.
                if (_itemActionMode == value)
                {
                    return;
                }
                _itemActionMode = value;
                Invalidate(ContentRectangle);
            }
        }

        [Category("Behavior")]
        [DefaultValue(true)]
        [Description("Gets or sets a boolean flag that determines if the items should use appearance settings from the parent navigation bar.")]
        public bool UseParentAppearanceSettings
        {
            get
            {
                return _useParentGroupedNavigationBarSettings;
            }
            set
            {
                _useParentGroupedNavigationBarSettings = value;
            }
        }

        /// <summary>
        /// Parent settings apply only when requested and a bar is present, so a standalone
        /// container always uses its own appearance values.
        /// </summary>
        protected bool UseParentAppearanceSettingsEffective
        {
            get
            {
                return UseParentAppearanceSettings && GroupedNavigationBar != null;
            }
        }

        /// <summary>
        /// Designer serialization hook: ItemPadding is written only when it differs from
        /// DefaultItemPadding, which is 3 pixels on each side.
        /// </summary>
        public bool ShouldSerializeItemPadding()
        {
            return _itemPadding != DefaultItemPadding;
        }

        [Category("Appearance")]
        [Description("Gets or sets padding for the items.")]
        public Padding ItemPadding
        {
            get
            {
                return _itemPadding;
            }
            set
            {
                if (_itemPadding == value)
                {
                    return;
                }

                _itemPadding = value;
                // An own value affects layout only while parent settings are not in effect, so the
                // relayout is skipped otherwise. The value is still stored and takes effect if
                // parent settings are later turned off. ItemDisplayMode, ShowItemExpandTips and
                // ItemsFont follow the same pattern.
                if (!UseParentAppearanceSettingsEffective)
                {
                    RelayoutAndUpdateParent();
                }
            }
        }

        /// <summary>
        /// The bar recomputes group sizes before this container lays out and repaints, because a
        /// change in item size can change the group's preferred size.
        /// </summary>
        private void RelayoutAndUpdateParent()
        {
            if (GroupedNavigationBar != null)
            {
                GroupedNavigationBar.ReflectGroupPreferredSizeChanged();
            }

            PerformLayout();
            Invalidate();
        }

        /// <summary>
        /// Returns the bar's padding when parent settings are in effect, otherwise this container's
        /// ItemPadding. The display mode, expand tip, font and native font getters follow the same
        /// rule.
        /// </summary>
        public Padding GetItemPaddingEffective()
        {
            if (UseParentAppearanceSettingsEffective)
            {
                return GroupedNavigationBar.ItemPadding;
            }
            return ItemPadding;
        }

        [DefaultValue(DefaultItemDisplayMode)]
        [Category("Appearance")]
        [Description("Gets or sets display mode for the items.")]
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
                if (!UseParentAppearanceSettingsEffective)
                {
                    RelayoutAndUpdateParent();
                }
            }
        }

        [DefaultValue(DefaultShowItemExpandTips)]
        [Category("Appearance")]
        public bool ShowItemExpandTips
        {
            get
            {
                return _showItemExpandTips;
            }
            set
            {
                if (_showItemExpandTips == value)
                {
                    return;
                }
                _showItemExpandTips = value;
                if (!UseParentAppearanceSettingsEffective)
                {
                    RelayoutAndUpdateParent();
                }
            }
        }

        public GroupedNavigationBarItemDisplayMode GetItemDisplayModeEffective()
        {
            if (UseParentAppearanceSettingsEffective)
            {
                return GroupedNavigationBar.ItemDisplayMode;
            }
            return ItemDisplayMode;
        }

        public bool GetShowItemExpandTipsEffective()
        {
            if (UseParentAppearanceSettingsEffective)
            {
                return GroupedNavigationBar.ShowItemExpandTips;
            }
            return ShowItemExpandTips;
        }

        /// <summary>
        /// When this is null, parent settings are off and the container's ItemsNativeFont is what
        /// the item receives, GetItemsNativeFontEffective yields null and items fall back to their
        /// own NativeFont.
        /// </summary>
        private Font _itemsFont = null;

        [DefaultValue(null)]
        [Category("Appearance")]
        [Description("Gets or sets a font for the items.")]
        public Font ItemsFont
        {
            get
            {
                return _itemsFont;
            }
            set
            {
                if (_itemsFont == value)
                {
                    return;
                }

                _itemsFont = value;
                if(!UseParentAppearanceSettingsEffective)
                {
                    RelayoutAndUpdateParent();
                }
            }
        }

        public Font GetItemsFontEffective()
        {
            if(UseParentAppearanceSettingsEffective)
            {
                return GroupedNavigationBar.ItemsFont;
            }
            return ItemsFont;
        }

        /// <summary>
        /// Cached native wrapper for ItemsFont, rebuilt when the font changes.
        /// </summary>
        NativeFont _itemsNativeFont = null;

        [Browsable(false)]
        public NativeFont ItemsNativeFont
        {
            get
            {
                // Built lazily from this container's own ItemsFont, not the effective font. When
                // ItemsFont differs from the font the cache was built for, the old wrapper is
                // disposed and a new one is created. A null ItemsFont returns null and leaves the
                // cache untouched.
                Font font = ItemsFont;
                if (font == null)
                {
                    return null;
                }

                if (_itemsNativeFont == null || _itemsNativeFont.Font != font)
                {
                    if (_itemsNativeFont != null)
                    {
                        _itemsNativeFont.Dispose();
                    }
                    _itemsNativeFont = new NativeFont(font);
                }
                return _itemsNativeFont;
            }
        }

        public NativeFont GetItemsNativeFontEffective()
        {
            if (UseParentAppearanceSettingsEffective)
            {
                return GroupedNavigationBar.ItemsNativeFont;
            }
            return ItemsNativeFont;
        }

        /// <summary>
        /// Extra height reserved at design time for a hatched strip below the items.
        /// GetPreferredSize adds it, DisplayRectangle removes it and OnPaintForeground fills it.
        /// </summary>
        private const int DesignTimeAdditionalHeight = 10;

        public override Size GetPreferredSize(Size proposedSize)
        {
            // Example: a base preferred height of 120 becomes 130 in design mode. DisplayRectangle
            // stays 10 shorter than the base, so items are not laid out into the strip.
            Size ret = base.GetPreferredSize(proposedSize);
            if (IsInDesignMode)
            {
                ret.Height += DesignTimeAdditionalHeight;
            }
            return ret;
        }

        protected override void OnPaintForeground(PaintEventArgs e)
        {
            if (IsInDesignMode)
            {
                Rectangle clientRect = ClientRectangle;

                // The strip runs along the bottom edge; for a client height of 100 it spans y 90
                // to 100.
                Rectangle belowRectangle = new Rectangle(clientRect.Left, clientRect.Bottom - DesignTimeAdditionalHeight, clientRect.Width, DesignTimeAdditionalHeight);
                using (Brush brush = new System.Drawing.Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.DarkUpwardDiagonal, Color.Gray, SystemColors.Control))
                {
                    e.Graphics.FillRectangle(brush, belowRectangle);
                }

                // A dotted outline marks the container while the designer has not selected it.
                ISelectionService svc = this.Site.GetService(typeof(ISelectionService)) as ISelectionService;
                if (svc != null && !svc.GetComponentSelected(this))
                {
                    ControlPaint.DrawBorder(e.Graphics, clientRect, Color.Gray, ButtonBorderStyle.Dotted);
                }
            }
        }

        public override Rectangle DisplayRectangle
        {
            get
            {
                Rectangle ret = base.DisplayRectangle;
                if (IsInDesignMode)
                {
                    ret.Height -= DesignTimeAdditionalHeight;
                }
                return ret;
            }
        }

        /// <summary>
        /// Called by an item after its Selected changes. The bar is told first, then
        /// ItemSelectionChanged fires for this container.
        /// </summary>
        internal void ReflectItemSelectionChanged(NavigationBarItem item)
        {
            if (GroupedNavigationBar != null)
            {
                GroupedNavigationBar.ReflectItemSelectionChanged(item);
            }
            if (ItemSelectionChanged != null)
            {
                ItemSelectionChanged(this, new GroupedNavigationBarItemEventArgs(item));
            }
        }

        [Description("Occurs when selection status of a child item changes.")]
        public event EventHandler<GroupedNavigationBarItemEventArgs> ItemSelectionChanged;
    }
}

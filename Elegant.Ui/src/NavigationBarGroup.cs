namespace Elegant.Ui
{
    using System;
    using System.Drawing;
    using System.Windows.Forms;
    using System.Drawing.Design;
    using System.ComponentModel;

    /// <summary>
    /// Represents a group allowing to place controls as group content,
    /// provides visual appearance and behavior for the controls.
    /// </summary>
    [Designer("Elegant.Ui.NavigationBarGroupDesigner, Elegant.Ui.NavigationBar.Design, Version=4.6.0.3, Culture=neutral, PublicKeyToken=e7c2d1dbad6925e1")]
    [ToolboxItem(false)]
    public class NavigationBarGroup : DesignableComponent
    {
        /// <summary>
        /// Event occurs when <see cref="NavigationBarGroup.Title"/> property value changes.
        /// </summary>
        [Description("Occurs when Title property value changes.")]
        public event EventHandler TitleChanged;

        /// <summary>
        /// Event occurs when <see cref="NavigationBarGroup.ToolTip"/> property value changes.
        /// </summary>
        [Description("Occurs when ToolTip property value changes.")]
        public event EventHandler ToolTipChanged;

        /// <summary>
        /// Event occurs when <see cref="NavigationBarGroup.Expanded"/> property value changes.
        /// </summary>
        [Description("Occurs when Expanded property value changes.")]
        public event EventHandler ExpandedChanged;

        /// <summary>
        /// Event occurs when <see cref="NavigationBarGroup.ContentControl"/> property value changes.
        /// </summary>
        [Description("Occurs when ContentControl property value changes.")]
        public event PropertyChangedEventHandler<Control> ContentControlChanged;

        /// <summary>
        /// Gets or sets the control that is used as a content control.
        /// </summary>
        [Description("Gets or sets the control that is used as a content control.")]
        public Control ContentControl
        {
            get { return _contentControl; }
            set
            {
                // Assigning the same instance again changes nothing and raises no event.
                if (object.ReferenceEquals(_contentControl, value)) return;

                Control oldContentControl = _contentControl;
                // The field is updated before the containers are relinked, so handlers and the new
                // container already see the new content.
                _contentControl = value;

                NavigationBarGroupItemsContainer itemsContainer = _contentControl as NavigationBarGroupItemsContainer;
                if (itemsContainer != null)
                {
                    // An items container always points back to the group that currently holds it.
                    itemsContainer.Group = this;
                }

                if (oldContentControl != null)
                {
                    itemsContainer = oldContentControl as NavigationBarGroupItemsContainer;
                    if (itemsContainer != null)
                    {
                        // The old container is cleared after the new one is set; if the same
                        // container is reused elsewhere, only the group that held it before
                        // detaches it.
                        itemsContainer.Group = null;
                    }
                }

                if (this.ContentControlChanged != null)
                {
                    // The event carries the old value; the new one is read from ContentControl.
                    this.ContentControlChanged(this, new PropertyChangedEventArgs<Control>(oldContentControl));
                }
            }
        }

        /// <summary>
        /// Gets or sets title for the group.
        /// </summary>
        [Description("Gets or sets title for the group.")]
        [DefaultValue(null)]
        public string Title
        {
            get { return this._title; }
            set
            {
                // Strings are compared by value, so setting an equal title raises no TitleChanged.
                if (_title == value) return;
                _title = value;
                if (this.TitleChanged != null)
                {
                    this.TitleChanged(this, EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// Gets or sets a Tag property.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        public object Tag
        {
            get { return _tag; }
            set
            {
                // Tag raises no event and has no effect on layout or painting.
                if (_tag == value) return;
                _tag = value;
            }
        }

        /// <summary>
        /// Gets or sets a tool tip text for this group.
        /// </summary>
        [Description("Gets or sets a tool tip text for this group.")]
        [DefaultValue(null)]
        public string ToolTip
        {
            get { return _toolTip; }
            set
            {
                if (_toolTip == value) return;
                _toolTip = value;
                if (this.ToolTipChanged != null)
                {
                    this.ToolTipChanged(this, EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// Gets or sets a boolean flag that determines if the group is visible.
        /// </summary>
        [Description("Gets or sets a boolean flag that determines if the group is visible.")]
        [DefaultValue(true)]
        public bool Visible
        {
            get { return _visible; }
            set
            {
                // Only a real change raises VisibleChanged; this class does not relayout by
                // itself, that is up to listeners.
                if (_visible == value) return;
                _visible = value;
                if (this.VisibleChanged != null)
                {
                    this.VisibleChanged(this, EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// Event fires at the VisibleChanged event.
        /// </summary>
        [Description("Occurs when Visible property value changes.")]
        public event EventHandler VisibleChanged;

        /// <summary>
        /// Gets or sets the boolean flag that indicates if the group is expanded.
        /// </summary>
        [Description("Gets or sets the boolean flag that indicates if the group is expanded.")]
        [DefaultValue(true)]
        public bool Expanded
        {
            get
            {
                // A group not yet added to a bar always reports expanded, and setting Expanded is
                // ignored.
                if (this.GroupedNavigationBar == null) return true;
                switch (this.GroupedNavigationBar.BehaviorMode)
                {
                    // In Default mode each group keeps its own flag; in any other mode exactly the
                    // bar's ExpandedGroup counts as expanded, so at most one group is expanded at
                    // a time.
                    case GroupedNavigationBarBehaviorMode.Default:
                        return _expanded;
                    default:
                        return object.ReferenceEquals(this.GroupedNavigationBar.ExpandedGroup, this);
                }
            }
            set
            {
                if (this.GroupedNavigationBar == null) return;
                switch (this.GroupedNavigationBar.BehaviorMode)
                {
                    case GroupedNavigationBarBehaviorMode.Default:
                        {
                            if (_expanded == value) return;
                            // Groups that do not allow it ignore the change silently in Default
                            // mode.
                            if (this.AllowExpandOrCollapse == false) return;
                            if (value == false)
                            {
                                if (this.GroupedNavigationBar.AllowCollapseAllGroups == false)
                                {
                                    // Unless collapsing all groups is allowed, the last expanded
                                    // visible group cannot be collapsed. The check uses the count
                                    // of expanded groups, not whether this group is that one.
                                    if (
                                        this.GroupedNavigationBar.ExpandedGroupCount == 1 &&
                                        this.Visible)
                                        return;
                                }
                            }
                            _expanded = value;
                            // ExpandedChanged is raised here only for Default mode; in other modes
                            // it comes from the bar when ExpandedGroup changes.
                            this.InvokeExpandedChanged();
                        }
                        break;
                    default:
                        {
                            if (value)
                            {
                                // In single-group modes expanding a group collapses whichever
                                // group was expanded before.
                                this.GroupedNavigationBar.ExpandedGroup = this;
                            }
                            else
                            {
                                // Collapsing clears ExpandedGroup only if this group is the
                                // expanded one.
                                if (object.ReferenceEquals(this.GroupedNavigationBar.ExpandedGroup, this))
                                    this.GroupedNavigationBar.ExpandedGroup = null;
                            }
                        }
                        break;
                }
            }
        }

        /// <summary>
        /// Gets or sets a boolean flag that determines if group can be expanded or collapsed by user.
        /// </summary>
        [Description("Gets or sets a boolean flag that determines if group can be expanded or collapsed by user.")]
        [DefaultValue(true)]
        public bool AllowExpandOrCollapse
        {
            get { return this._allowExpandOrCollapse; }
            set
            {
                if (_allowExpandOrCollapse == value) return;
                _allowExpandOrCollapse = value;
                // AllowExpandOrCollapse changes the size only in Default mode, the only mode where
                // it is checked.
                if (
                    this.GroupedNavigationBar != null &&
                    this.GroupedNavigationBar.BehaviorMode == GroupedNavigationBarBehaviorMode.Default)
                {
                    this.GroupedNavigationBar.ReflectGroupPreferredSizeChanged();
                }
            }
        }

        /// <summary>
        /// Gets or sets the content size mode for this group.
        /// </summary>
        [Description("Gets or sets the content size mode for this group.")]
        [DefaultValue(NavigationBarGroupContentSizeMode.Auto)]
        public NavigationBarGroupContentSizeMode ContentSizeMode
        {
            get { return this._contentSizeMode; }
            set
            {
                if (this._contentSizeMode == value) return;
                this._contentSizeMode = value;
                if (this.GroupedNavigationBar != null)
                {
                    this.GroupedNavigationBar.ReflectGroupPreferredSizeChanged();
                }
            }
        }

        /// <summary>
        /// Indicates if SmallImage property requires serialization.
        /// </summary>
        public bool ShouldSerializeSmallImage()
        {
            // Images are serialized only when set, so a null image keeps the designer code clean
            // of image resources.
            return _smallImage != null;
        }

        /// <summary>
        /// Resets SmallImage property to its default value.
        /// </summary>
        public void ResetSmallImage()
        {
            // Reset writes the field directly, so unlike the setter it does not relayout or
            // refresh the bar.
            _smallImage = null;
        }

        /// <summary>
        /// Indicates if LargeImage property requires serialization.
        /// </summary>
        public bool ShouldSerializeLargeImage()
        {
            return _largeImage != null;
        }

        /// <summary>
        /// Resets LargeImage property to its default value.
        /// </summary>
        public void ResetLargeImage()
        {
            _largeImage = null;
        }

        /// <summary>
        /// Gets or sets a small image for the item.
        /// </summary>
        public virtual Image SmallImage
        {
            get { return _smallImage; }
            set
            {
                if (_smallImage == value) return;
                _smallImage = value;
                if (this.GroupedNavigationBar != null)
                {
                    // An image affects the header size as well as its look, so both relayout and
                    // repaint are requested.
                    this.GroupedNavigationBar.ReflectGroupPreferredSizeChanged();
                    this.GroupedNavigationBar.Refresh();
                }
            }
        }

        /// <summary>
        /// Gets or sets a large image for the item.
        /// </summary>
        public virtual Image LargeImage
        {
            get { return _largeImage; }
            set
            {
                if (_largeImage == value) return;
                _largeImage = value;
                if (this.GroupedNavigationBar != null)
                {
                    this.GroupedNavigationBar.ReflectGroupPreferredSizeChanged();
                    this.GroupedNavigationBar.Refresh();
                }
            }
        }

        /// <summary>
        /// The bar link is set from outside and is not serialized; this setter raises no event and
        /// changes no layout.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        public GroupedNavigationBar GroupedNavigationBar
        {
            get { return this._groupedNavigationBar; }
            set
            {
                if (object.ReferenceEquals(this._groupedNavigationBar, value)) return;
                this._groupedNavigationBar = value;
            }
        }

        /// <summary>
        /// Internal so the bar can raise ExpandedChanged when ExpandedGroup changes in single-group
        /// modes.
        /// </summary>
        internal void InvokeExpandedChanged()
        {
            if (this.ExpandedChanged != null)
            {
                this.ExpandedChanged(this, EventArgs.Empty);
            }
        }

        private bool _visible = true;
        private object _tag;
        private string _toolTip;
        private bool _expanded = true;
        private bool _allowExpandOrCollapse = true;
        private NavigationBarGroupContentSizeMode _contentSizeMode;
        private string _title;
        private GroupedNavigationBar _groupedNavigationBar;
        private Control _contentControl;
        private Image _smallImage;
        private Image _largeImage;
    }
}

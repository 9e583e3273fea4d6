/*
 * Draws the header row of one NavigationBarGroup and handles clicks on it, measuring, laying out
 * and painting entirely through the owning bar's PaintManager. Minimized variants are used for
 * measuring and foreground painting. The constructor hooks the group's content, expansion, title
 * and tool-tip change events so each change repaints the header or refreshes its screen tip. It
 * also adds one expand button child that shares the header's hover state and click entry point.
 * ToggleExpansion flips the group's Expanded flag and, on a minimized bar, opens the minimized
 * content popup for a group that ends up expanded.
 */
namespace Elegant.Ui
{
    using System;
    using System.Drawing;
    using System.Windows.Forms;
    using System.ComponentModel;
    using System.Drawing.Design;
    using System.Windows.Forms.Design;
    using System.ComponentModel.Design;
    using System.Windows.Forms.Design.Behavior;

    /// <summary>
    /// Represents a header of a <see cref="NavigationBarGroup"/> within the <see cref="GroupedNavigationBar"/> control.
    /// </summary>
    public partial class NavigationBarGroupHeader : Control
    {
        /// <summary>
        /// Initializes new instance of <see cref="NavigationBarGroupHeader"/> class.
        /// </summary>
        /// <param name="group">Parent <see cref="NavigationBarGroup"/> object.</param>
        public NavigationBarGroupHeader(NavigationBarGroup group)
        {
            this.Group = group;
            // The screen tip takes the group's current tool tip before the change handler is
            // attached, so it is correct from the start, not only after the first change.
            this.UpdateScreenTip();

            // Each of these handlers only invalidates the header or refreshes the tip, so group
            // changes show up on the next paint.
            this.Group.ContentControlChanged += this.Group_ContentControlChanged;
            this.Group.ExpandedChanged += this.Group_ExpandedChanged;
            this.Group.TitleChanged += this.Group_TitleChanged;
            this.Group.ToolTipChanged += this.Group_ToolTipChanged;

            this.SetStyle(ControlStyles.Selectable, true);

            this.SuspendLayout();
            try
            {
                _expandButton = new NavigationBarGroupHeaderExpandButton(this);
                this.Controls.Add(_expandButton);
            }
            finally
            {
                // ResumeLayout(false) skips an immediate layout; the expand button gets its place
                // when OnLayout next runs and asks the paint manager.
                this.ResumeLayout(false);
            }
        }

        private void Group_ToolTipChanged(object sender, EventArgs e)
        {
            this.UpdateScreenTip();
        }

        private void UpdateScreenTip()
        {
            this.ScreenTip.Text = this.Group.ToolTip;
        }

        /// <summary>Gets a parent <see cref="NavigationBarGroup"/> object.</summary>
        public readonly NavigationBarGroup Group;

        private readonly NavigationBarGroupHeaderExpandButton _expandButton;

        /// <summary>Gets a boolean flag that indicates if the header is meant as hovered by user.</summary>
        public override bool Hovered
        {
            // The header also counts as hovered while the pointer is on its expand button, so
            // moving onto the child keeps the whole header hovered.
            get
            {
                if (base.Hovered)
                {
                    return true;
                }

                return this._expandButton.Hovered;
            }
        }

        private void Group_TitleChanged(object sender, EventArgs e)
        {
            this.Invalidate();
        }

        private void Group_ExpandedChanged(object sender, EventArgs e)
        {
            this.Invalidate();
        }

        private void Group_ContentControlChanged(object sender, EventArgs e)
        {
            this.Invalidate();
        }

        /// <summary>Overridden. See <see cref="Control.GetPreferredSize"/>.</summary>
        public override Size GetPreferredSize(Size proposedSize)
        {
            IGroupedNavigationBarPaintManager paintManager = this.Group.GroupedNavigationBar.PaintManager;
            Size size;
            if (this.Group.GroupedNavigationBar.Minimized)
            {
                size = paintManager.MeasureGroupHeaderMinimized(this);
            }
            else
            {
                size = paintManager.MeasureGroupHeader(this);
            }

            // A custom header height from the bar replaces only the measured height. For example,
            // a measured 150x24 with a custom height of 30 becomes 150x30.
            int? customHeaderHeight = this.Group.GroupedNavigationBar.GetCustomGroupHeaderHeight(this.Group);
            if (customHeaderHeight != null)
            {
                size = new Size(size.Width, customHeaderHeight.Value);
            }
            return size;
        }

        /// <summary>Overridden. See <see cref="Control.OnLayout"/>.</summary>
        protected override void OnLayout(LayoutEventArgs levent)
        {
            // Placement of the expand button is left wholly to the paint manager, and the base
            // layout is not run.
            IGroupedNavigationBarPaintManager paintManager = this.Group.GroupedNavigationBar.PaintManager;
            paintManager.LayoutGroupHeaderExpandButton(this, _expandButton);
        }

        /// <summary>Overridden. See <see cref="Control.OnMouseDown"/>.</summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            // Only an enabled header reacts, and only to the left button; the expand button
            // forwards to the same entry point.
            if (this.Enabled == false || e.Button != MouseButtons.Left) return;
            this.HandleLeftMouseButtonDown();
        }

        internal void ToggleExpansion()
        {
            // The setter may refuse the change. In Default mode, a group that disallows expanding
            // or collapsing keeps its state, as does the last expanded visible group when
            // collapsing all is not allowed. In other modes, collapsing clears ExpandedGroup only
            // for the group that is expanded.
            this.Group.Expanded = !this.Group.Expanded;
            if (this.Group.GroupedNavigationBar.BehaviorMode == GroupedNavigationBarBehaviorMode.Default)
            {
                this.Group.GroupedNavigationBar.EnsureGroupVisible(this.Group);
            }

            // Expanded is read again after the set, so the popup opens only when the group really
            // ended up expanded while the bar is minimized.
            if (
                this.Group.Expanded &&
                this.Group.GroupedNavigationBar.Minimized)
            {
                this.Group.GroupedNavigationBar.IsOutlookMinimizedContentPopupOpen = true;
            }
        }

        /// <summary>Overridden. See <see cref="Control.OnPaintForeground"/>.</summary>
        protected override void OnPaintForeground(PaintEventArgs e)
        {
            IGroupedNavigationBarPaintManager paintManager = this.Group.GroupedNavigationBar.PaintManager;
            if (this.Group.GroupedNavigationBar.Minimized)
            {
                paintManager.PaintGroupHeaderForegroundMinimized(this, e.Graphics);
            }
            else
            {
                paintManager.PaintGroupHeaderForeground(this, e.Graphics);
            }

            // The selection mark is drawn last so it sits over the foreground.
            this.DrawDesignerSelectionMark(e);
        }

        /// <summary>Overridden. See <see cref="Control.PaintBackground"/>.</summary>
        protected override void PaintBackground(PaintEventArgs e)
        {
            base.PaintStandardBackground(e);
            IGroupedNavigationBarPaintManager paintManager = this.Group.GroupedNavigationBar.PaintManager;
            paintManager.PaintGroupHeaderBackground(this, e.Graphics);
        }

        private void DrawDesignerSelectionMark(PaintEventArgs e)
        {
            // Each check returns early: no site, not in design mode, no selection service, or the
            // group not selected. The designer selects the group, not the header.
            ISite site = this.Group.Site;
            if (site == null) return;
            if (site.DesignMode == false) return;
            ISelectionService selService = (ISelectionService)site.GetService(typeof(ISelectionService));
            if (selService == null) return;
            if (selService.GetComponentSelected(this.Group) == false) return;
            GraphicsUtilities.DrawDesignerSelectionMark(this, e.Graphics);
        }

        /// <summary>
        /// Gets the expand button within the header.
        /// </summary>
        public NavigationBarGroupHeaderExpandButton ExpandButton
        {
            get { return this._expandButton; }
        }
    }
}

/*
 * Fills the Outlook minimized content popup with one content control and an optional horizontal
 * resizer, swapping each in or out of Controls as its property changes. Layout insets the client
 * area by a padding that the bar's paint manager supplies. It gives the resizer a full-height
 * strip at the right edge and hands the rest to the content control. The preferred width is a
 * user-set width kept on the GroupedNavigationBar, or else the content width of the group owning
 * the content control. The resizer and padding are added to that width, and the height follows the
 * drop-down.
 */
namespace Elegant.Ui
{
    using System.Windows.Forms;
    using System.Drawing.Design;
    using System.Drawing;

    /// <summary>
    /// Represents a popup child control for the <see cref="NavigationBarOutlookMinimizedContentDropDown"/>.
    /// </summary>
    public class NavigationBarOutlookMinimizedContentPopupChildControl :
        Control
    {
        /// <summary>
        /// Initializes new instance of <see cref="NavigationBarOutlookMinimizedContentPopupChildControl"/> class.
        /// </summary>
        /// <param name="dropDown">A parent <see cref="NavigationBarOutlookMinimizedContentDropDown"/>.</param>
        /// <param name="popup">A parent <see cref="NavigationBarOutlookMinimizedContentPopup"/>.</param>
        public NavigationBarOutlookMinimizedContentPopupChildControl(
            NavigationBarOutlookMinimizedContentDropDown dropDown,
            NavigationBarOutlookMinimizedContentPopup popup)
        {
            this.DropDown = dropDown;
            this.Popup = popup;
            this.AutoSize = true;
        }

        /// <summary>Gets a parent <see cref="NavigationBarOutlookMinimizedContentDropDown"/>.</summary>
        public readonly NavigationBarOutlookMinimizedContentDropDown DropDown;

        /// <summary>Gets a parent <see cref="NavigationBarOutlookMinimizedContentPopup"/>.</summary>
        public readonly NavigationBarOutlookMinimizedContentPopup Popup;

        /// <summary>Gets or sets a horizontal resizer.</summary>
        public NavigationBarOutlookMinimizedContentPopupHResizer HResizer
        {
            get
            {
                return _hResizer;
            }
            set
            {
                if (object.ReferenceEquals(_hResizer, value)) return;

                // The old resizer is removed before the new one is added, so at most one resizer
                // is a child at a time; assigning null just removes it.
                if (_hResizer != null) this.Controls.Remove(_hResizer);
                _hResizer = value;
                if (_hResizer != null) this.Controls.Add(_hResizer);
            }
        }
        private NavigationBarOutlookMinimizedContentPopupHResizer _hResizer;

        /// <summary>Gets or sets a content control.</summary>
        public Control ContentControl
        {
            get { return _contentControl; }
            set
            {
                if (object.ReferenceEquals(_contentControl, value)) return;

                // Suspending layout around the swap lets ResumeLayout(true) lay out once with the
                // new content in place.
                this.SuspendLayout();
                if (_contentControl != null) this.Controls.Remove(_contentControl);
                _contentControl = value;
                if (_contentControl != null) this.Controls.Add(_contentControl);
                this.ResumeLayout(true);
            }
        }
        private Control _contentControl;

        protected internal override bool FlipContentInRtlMode
        {
            get { return true; }
        }

        /// <summary>Overridden. See <see cref="Control.OnLayout"/>.</summary>
        protected override void OnLayout(LayoutEventArgs levent)
        {
            // Example: a 200x300 client with padding 4 on each side leaves (4,4,192,292). A 6-wide
            // resizer then gets (190,4,6,292) and the content gets (4,4,186,292).
            Rectangle r = this.ClientRectangle;

            Padding padding;
            using (Graphics graphics = this.CreateGraphics())
            {
                IGroupedNavigationBarPaintManager paintManager = this.Popup.DropDown.GroupedNavigationBar.PaintManager;
                padding = paintManager.GetNavigationBarMinimizedContentPopupChildControlPadding(this, graphics);
            }
            r.X += padding.Left;
            r.Y += padding.Top;
            r.Width -= padding.Horizontal;
            r.Height -= padding.Vertical;

            if (_hResizer != null)
            {
                int w = _hResizer.PreferredSize.Width;
                _hResizer.Bounds = new Rectangle(r.Right - w, r.Top, w, r.Height);
                r.Width -= w;
            }

            if (_contentControl != null)
            {
                _contentControl.Bounds = r;
            }

            // Base layout runs only after both children have been placed.
            base.OnLayout(levent);
        }

        /// <summary>Gets or sets a user defined width.</summary>
        public int? UserDefinedWidth
        {
            // The width lives on the GroupedNavigationBar, not in this control; null means no
            // width has been set, and the content's own width is used.
            get { return this.DropDown.GroupedNavigationBar.OutlookMinimizedContentPopupUserDefinedWidth; }
            set { this.DropDown.GroupedNavigationBar.OutlookMinimizedContentPopupUserDefinedWidth = value; }
        }

        /// <summary>Overridden. See <see cref="Control.GetPreferredSize"/>.</summary>
        public override Size GetPreferredSize(Size proposedSize)
        {
            int w = 0;
            if (this.UserDefinedWidth == null)
            {
                if (_contentControl != null)
                {
                    // Without a user width, the content control's owning group is looked up and
                    // its content size width is used. With no content control, the width stays 0.
                    NavigationBarGroup group = this.DropDown.GroupedNavigationBar.GetGroupByContentControl(_contentControl);
                    Size contentControlSize = this.DropDown.GroupedNavigationBar.GetGroupContentControlSize(group);
                    w = contentControlSize.Width;
                }
            }
            else
            {
                w = this.UserDefinedWidth.Value;
            }

            if (_hResizer != null)
            {
                // Example: a content width of 180, a 6-wide resizer and padding 4 on each side
                // give 194. The height is the drop-down's height plus 8.
                w += _hResizer.PreferredSize.Width;
            }

            Size size;
            using (Graphics graphics = this.CreateGraphics())
            {
                IGroupedNavigationBarPaintManager paintManager = this.Popup.DropDown.GroupedNavigationBar.PaintManager;
                Padding padding = paintManager.GetNavigationBarMinimizedContentPopupChildControlPadding(this, graphics);
                size = new Size(w, this.DropDown.Height) + padding.Size;
            }
            return size;
        }

        /// <summary>Overridden. See <see cref="Control.PaintBackground"/>.</summary>
        protected override void PaintBackground(PaintEventArgs e)
        {
            base.PaintStandardBackground(e);
            IGroupedNavigationBarPaintManager paintManager = this.Popup.DropDown.GroupedNavigationBar.PaintManager;
            paintManager.PaintNavigationBarMinimizedContentPopupChildControlBackground(this, e.Graphics);
        }
    }
}

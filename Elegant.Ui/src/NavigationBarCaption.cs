/*
 * Lays out and paints the caption strip of a GroupedNavigationBar. The strip holds the title text,
 * a close button and, in Outlook behavior mode, a minimize button. Both buttons are created once
 * in the constructor and later shown or hidden only by setting their bounds. What is shown depends
 * on the owning bar's Minimized, CloseButtonVisible, MinimizeButtonVisible, BehaviorMode and Text,
 * and all drawing and text measuring go through the bar's PaintManager. GetPreferredSize reports
 * the strip's size and OnLayout places the buttons, while OnPaintForeground reads the widths
 * layout assigned to keep the title clear of them.
 */
namespace Elegant.Ui
{
    using System.Drawing;
    using System.Windows.Forms;
    using System.Windows.Forms.Design;
    using System.Windows.Forms.Design.Behavior;
    using System.Drawing.Design;
    using System.ComponentModel.Design;

    /// <summary>
    /// Represents a caption for the <see cref="GroupedNavigationBar"/> control.
    /// </summary>
    public class NavigationBarCaption : Control
    {
        /// <summary>
        /// Initializes new instance of <see cref="NavigationBarCaption"/> class.
        /// </summary>
        /// <param name="groupedNavigationBar">A <see cref="GroupedNavigationBar"/> instance.</param>
        public NavigationBarCaption(GroupedNavigationBar groupedNavigationBar)
        {
            // The owning bar is stored first because both button constructors and every later
            // measure, layout and paint step read its PaintManager and state through this field.
            this.GroupedNavigationBar = groupedNavigationBar;

            // Layout is suspended while the children are added and Padding is set, so
            // ResumeLayout(true) runs a single layout pass that replaces the empty starting bounds
            // with real positions.
            this.SuspendLayout();
            try
            {
                MinimizeButton = new NavigationBarCaptionMinimizeButton(this.GroupedNavigationBar);
                // Buttons start with empty bounds. OnLayout is the only place that gives them a
                // size, and it hides them again by setting Rectangle.Empty rather than toggling
                // Visible.
                MinimizeButton.Bounds = Rectangle.Empty;
                this.Controls.Add(MinimizeButton);

                CloseButton = new NavigationBarCaptionCloseButton(this.GroupedNavigationBar);
                CloseButton.Bounds = Rectangle.Empty;
                this.Controls.Add(CloseButton);

                // Padding(2) shrinks DisplayRectangle by 2 on every side and adds 4 to both
                // dimensions in GetPreferredSize.
                this.Padding = new Padding(2);
            }
            finally
            {
                this.ResumeLayout(true);
            }
        }

        /// <summary>Gets a minimize button within this <see cref="NavigationBarCaption"/> control.</summary>
        public readonly NavigationBarCaptionMinimizeButton MinimizeButton;

        /// <summary>Gets a close button within this <see cref="NavigationBarCaption"/> control.</summary>
        public readonly NavigationBarCaptionCloseButton CloseButton;

        protected internal override bool FlipContentInRtlMode
        {
            get { return true; }
        }

        /// <summary>
        /// Gets a parent <see cref="GroupedNavigationBar"/> control.
        /// </summary>
        public readonly GroupedNavigationBar GroupedNavigationBar;

        /// <summary>Overridden. See <see cref="Control.PaintBackground"/>.</summary>
        protected override void PaintBackground(PaintEventArgs e)
        {
            // The standard background is painted first and the paint manager's caption background
            // is drawn over it.
            base.PaintStandardBackground(e);
            this.GroupedNavigationBar.PaintManager.PaintCaptionBackground(this, e.Graphics);
        }

        /// <summary>
        /// This is added to the reserved button width in OnPaintForeground only when both buttons
        /// are shown. OnLayout places the buttons flush without it, and at 0 it changes nothing.
        /// </summary>
        private const int ButtonsXSpacing = 0;

        /// <summary>Overridden. See <see cref="Control.OnLayout"/>.</summary>
        protected override void OnLayout(LayoutEventArgs levent)
        {
            // Buttons are stacked leftward from the right edge of DisplayRectangle, so Padding
            // keeps them 2 pixels in from the border. x tracks the left edge of what has been
            // placed so far.
            Rectangle displayRectangle = this.DisplayRectangle;
            int x = displayRectangle.Right;

            // The close button is hidden while the bar is minimized even if CloseButtonVisible is
            // set, whereas the minimize button keeps its place.
            if (this.GroupedNavigationBar.Minimized == false && this.GroupedNavigationBar.CloseButtonVisible)
            {
                Size closeButtonSize = this.CloseButton.GetPreferredSize(Size.Empty);
                // This centers the button vertically: with a display height of 20 and a button
                // height of 16, the button sits at Top + 2.
                int closeButtonY = displayRectangle.Top + (displayRectangle.Height - closeButtonSize.Height) / 2;
                Rectangle closeButtonBounds = new Rectangle(x - closeButtonSize.Width, closeButtonY, closeButtonSize.Width, closeButtonSize.Height);
                this.CloseButton.Bounds = closeButtonBounds;
                // Moving x past the close button puts the minimize button directly to its left.
                // When the close button is hidden, the minimize button takes the rightmost slot.
                x -= closeButtonSize.Width;
            }
            else
            {
                this.CloseButton.Bounds = Rectangle.Empty;
            }

            if (this.MinimizeButtonRequired)
            {
                Size minimizeButtonSize = this.MinimizeButton.GetPreferredSize(Size.Empty);
                int minimizeButtonY = displayRectangle.Top + (displayRectangle.Height - minimizeButtonSize.Height) / 2;
                Rectangle minimizeButtonBounds = new Rectangle(x - minimizeButtonSize.Width, minimizeButtonY, minimizeButtonSize.Width, minimizeButtonSize.Height);
                this.MinimizeButton.Bounds = minimizeButtonBounds;
            }
            else
            {
                this.MinimizeButton.Bounds = Rectangle.Empty;
            }
        }

        /// <summary>
        /// The minimize button counts only in Outlook behavior mode and only when the bar asks to
        /// show it. This same test drives layout, preferred size and the text width.
        /// </summary>
        private bool MinimizeButtonRequired
        {
            get
            {
                return
                    (this.GroupedNavigationBar.BehaviorMode == GroupedNavigationBarBehaviorMode.Outlook) &&
                    this.GroupedNavigationBar.MinimizeButtonVisible;
            }
        }

        /// <summary>Overridden. See <see cref="Control.GetPreferredSize"/>.</summary>
        public override Size GetPreferredSize(Size proposedSize)
        {
            // A minimized bar shows no title, so the caption is just the minimize button plus
            // padding, or it collapses to zero size when that button is not required.
            if (this.GroupedNavigationBar.Minimized)
            {
                if (this.MinimizeButtonRequired)
                {
                    return this.MinimizeButton.GetPreferredSize(Size.Empty) + this.Padding.Size;
                }

                return Size.Empty;
            }

            bool noTitleText = string.IsNullOrEmpty(this.GroupedNavigationBar.Text);
            // With no text and no buttons the caption takes no space at all, padding included.
            if (
                (this.MinimizeButtonRequired == false) &&
                (this.GroupedNavigationBar.CloseButtonVisible == false) &&
                (noTitleText))
            {
                return Size.Empty;
            }

            // Width comes from the title text alone; button widths are not added. Height is the
            // tallest of the text, the minimize button and the close button. Example: text 80x14
            // with a 16x16 close button gives 80x16, plus padding 4x4, for 84x20.
            Size size = (noTitleText == false) ? this.GetTitleTextSize() : Size.Empty;
            if (this.MinimizeButtonRequired)
            {
                int minimizeButtonHeight = this.MinimizeButton.GetPreferredSize(Size.Empty).Height;
                if (size.Height < minimizeButtonHeight)
                {
                    size.Height = minimizeButtonHeight;
                }
            }

            if (this.GroupedNavigationBar.CloseButtonVisible)
            {
                int closeButtonHeight = this.CloseButton.GetPreferredSize(Size.Empty).Height;
                if (size.Height < closeButtonHeight)
                {
                    size.Height = closeButtonHeight;
                }
            }

            return size + this.Padding.Size;
        }

        private Size GetTitleTextSize()
        {
            // A temporary Graphics is created for each measurement and disposed at once. This runs
            // on every preferred-size query and on every foreground paint that has a title.
            using (Graphics graphics = this.CreateGraphics())
            {
                IGroupedNavigationBarPaintManager paintManager = this.GroupedNavigationBar.PaintManager;
                return paintManager.MeasureCaptionText(this, graphics);
            }
        }

        /// <summary>Overridden. See <see cref="Control.OnPaintForeground"/>.</summary>
        protected override void OnPaintForeground(PaintEventArgs e)
        {
            // Nothing is drawn in the foreground while minimized, matching GetPreferredSize, which
            // leaves no room for text then.
            if (this.GroupedNavigationBar.Minimized)
            {
                return;
            }

            // This sums the widths that OnLayout actually assigned, so the text area shrinks by
            // what the buttons occupy after the last layout pass.
            int buttonsWidth = 0;
            if (this.MinimizeButtonRequired)
            {
                buttonsWidth += this.MinimizeButton.Width;
            }

            if (this.GroupedNavigationBar.CloseButtonVisible)
            {
                buttonsWidth += this.CloseButton.Width;
            }
            if (this.GroupedNavigationBar.CloseButtonVisible && this.MinimizeButtonRequired)
            {
                buttonsWidth += ButtonsXSpacing;
            }

            if (string.IsNullOrEmpty(this.GroupedNavigationBar.Text) == false)
            {
                Rectangle r = this.DisplayRectangle;
                Size size = this.GetTitleTextSize();
                // The text box is shifted down by half the spare height to center the measured
                // text, and its width shrinks by the buttons. For example, a 120-wide area with
                // two 16-wide buttons leaves 88 for text.
                r.Y += (r.Height - size.Height) / 2;
                r.Width -= buttonsWidth;
                IGroupedNavigationBarPaintManager paintManager = this.GroupedNavigationBar.PaintManager;
                paintManager.PaintCaptionText(this, e.Graphics, r);
            }
        }
    }
}

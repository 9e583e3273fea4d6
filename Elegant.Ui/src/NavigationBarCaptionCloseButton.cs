namespace Elegant.Ui
{
    using System.Windows.Forms;
    using System.Drawing;

    /// <summary>
    /// Represents a close button within a <see cref="NavigationBarCaption"/> control.
    /// </summary>
    public class NavigationBarCaptionCloseButton : Control
    {
        /// <summary>
        /// Initializes new instance of <see cref="NavigationBarCaptionCloseButton"/> class.
        /// </summary>
        /// <param name="groupedNavigationBar">A <see cref="GroupedNavigationBar"/> instance.</param>
        public NavigationBarCaptionCloseButton(GroupedNavigationBar groupedNavigationBar)
        {
            this.GroupedNavigationBar = groupedNavigationBar;
        }

        /// <summary>
        /// Gets a parent <see cref="GroupedNavigationBar"/> instance.
        /// </summary>
        public readonly GroupedNavigationBar GroupedNavigationBar;

        /// <summary>Overridden. See <see cref="Control.OnMouseDown"/>.</summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            // The click fires on left mouse down, not on release, and only while enabled.
            if (this.Enabled == false || e.Button != MouseButtons.Left) return;
            // Closing is left to the GroupedNavigationBar; this button only reports the click.
            this.GroupedNavigationBar.InvokeCloseButtonClick();
        }

        /// <summary>Overridden. See <see cref="Control.OnPaintForeground"/>.</summary>
        protected override void OnPaintForeground(PaintEventArgs e)
        {
            this.GroupedNavigationBar.PaintManager.PaintNavigationBarCloseButtonForeground(this, e.Graphics);
        }

        /// <summary>Overridden. See <see cref="Control.GetPreferredSize"/>.</summary>
        public override Size GetPreferredSize(Size proposedSize)
        {
            // A Graphics is created for each measure so the paint manager can measure text and
            // fonts; it is disposed right after.
            using (Graphics graphics = this.CreateGraphics())
            {
                IGroupedNavigationBarPaintManager paintManager = this.GroupedNavigationBar.PaintManager;
                return paintManager.MeasureNavigationBarCloseButton(this, graphics);
            }
        }

        /// <summary>Overridden. See <see cref="Control.PaintBackground"/>.</summary>
        protected override void PaintBackground(PaintEventArgs e)
        {
            base.PaintStandardBackground(e);
            IGroupedNavigationBarPaintManager paintManager = this.GroupedNavigationBar.PaintManager;
            paintManager.PaintNavigationBarCloseButtonBackground(this, e.Graphics);
        }
    }
}

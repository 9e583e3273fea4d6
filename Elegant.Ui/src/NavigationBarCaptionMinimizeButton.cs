namespace Elegant.Ui
{
    using System.Windows.Forms;
    using System.Drawing;

    /// <summary>
    /// Represents a minimize button within a <see cref="NavigationBarCaption"/> control.
    /// </summary>
    public class NavigationBarCaptionMinimizeButton : Control
    {
        /// <summary>
        /// Initializes new instance of <see cref="NavigationBarCaptionMinimizeButton"/> class.
        /// </summary>
        /// <param name="groupedNavigationBar">A <see cref="GroupedNavigationBar"/> instance.</param>
        public NavigationBarCaptionMinimizeButton(GroupedNavigationBar groupedNavigationBar)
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
            // Like the close button, the action runs on left mouse down and only when enabled.
            if (this.Enabled == false || e.Button != MouseButtons.Left) return;
            // One button serves both states: when minimized it restores, otherwise it minimizes.
            if (this.GroupedNavigationBar.Minimized)
            {
                this.GroupedNavigationBar.InvokeRestoreButtonClick();
            }
            else
            {
                this.GroupedNavigationBar.InvokeMinimizeButtonClick();
            }
            
        }

        /// <summary>Overridden. See <see cref="Control.OnPaintForeground"/>.</summary>
        protected override void OnPaintForeground(PaintEventArgs e)
        {
            this.GroupedNavigationBar.PaintManager.PaintNavigationBarMinimizeButtonForeground(this, e.Graphics);
        }

        /// <summary>Overridden. See <see cref="Control.GetPreferredSize"/>.</summary>
        public override Size GetPreferredSize(Size proposedSize)
        {
            // The size comes entirely from the paint manager, so the caption height depends on the
            // current theme.
            using (Graphics graphics = this.CreateGraphics())
            {
                IGroupedNavigationBarPaintManager paintManager = this.GroupedNavigationBar.PaintManager;
                return paintManager.MeasureNavigationBarMinimizeButton(this, graphics);
            }
        }

        /// <summary>Overridden. See <see cref="Control.PaintBackground"/>.</summary>
        protected override void PaintBackground(PaintEventArgs e)
        {
            base.PaintStandardBackground(e);
            IGroupedNavigationBarPaintManager paintManager = this.GroupedNavigationBar.PaintManager;
            paintManager.PaintNavigationBarMinimizeButtonBackground(this, e.Graphics);
        }
    }
}

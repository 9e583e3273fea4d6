namespace Elegant.Ui
{
    using System.Windows.Forms;
    using System.Drawing;
    using System.Windows.Forms.Design;

    /// <summary>
    /// Represents an upper border line for <see cref="NavigationBarGroupHeader"/>.
    /// </summary>
    public class NavigationBarGroupHeaderUpperBorderLine : Control
    {
        /// <summary>
        /// Initializes new instance of <see cref="NavigationBarGroupHeaderUpperBorderLine"/> class.
        /// </summary>
        /// <param name="groupedNavigationBar">A parent <see cref="GroupedNavigationBar"/> control.</param>
        public NavigationBarGroupHeaderUpperBorderLine(GroupedNavigationBar groupedNavigationBar)
        {
            this.GroupedNavigationBar = groupedNavigationBar;
        }

        /// <summary>Gets a parent <see cref="GroupedNavigationBar"/> control.</summary>
        public readonly GroupedNavigationBar GroupedNavigationBar;

        /// <summary>Overridden. See <see cref="Control.GetPreferredSize"/>.</summary>
        public override Size GetPreferredSize(Size proposedSize)
        {
            // Width 0 is returned; only the height is measured, so the line's width is set by the
            // parent layout.
            return new Size(
                0,
                this.GroupedNavigationBar.PaintManager.MeasureGroupHeaderUpperBorderLineHeight(this.GroupedNavigationBar));
        }

        /// <summary>Overridden. See <see cref="Control.PaintBackground"/>.</summary>
        protected override void PaintBackground(PaintEventArgs e)
        {
            // The standard background is not painted first, so the paint manager draws the whole
            // line itself.
            this.GroupedNavigationBar.PaintManager.PaintGroupHeaderUpperBorderLine(this, e.Graphics);
        }
    }
}

/*
 * A child button of NavigationBarGroupHeader that forwards enabled left-button presses to the
 * header, so clicking it acts like clicking the header. It is measured and painted only by the
 * bar's paint manager.
 */
namespace Elegant.Ui
{
    using System.Windows.Forms;
    using System.Drawing;

    public class NavigationBarGroupHeaderExpandButton :
        Control
    {
        public NavigationBarGroupHeaderExpandButton(NavigationBarGroupHeader header)
        {
            this.Header = header;
        }

        /// <summary>
        /// Gets a header.
        /// </summary>
        public readonly NavigationBarGroupHeader Header;

        protected override void OnMouseDown(MouseEventArgs e)
        {
            if (this.Enabled && e.Button == MouseButtons.Left)
            {
                this.Header.HandleLeftMouseButtonDown();
            }
        }

        /// <summary>
        /// Draws nothing here; the whole button is drawn in PaintBackground by the paint manager.
        /// </summary>
        protected override void OnPaintForeground(PaintEventArgs e)
        {
            
        }

        protected override void PaintBackground(PaintEventArgs e)
        {
            base.PaintStandardBackground(e);
            this.Header.Group.GroupedNavigationBar.PaintManager.PaintGroupHeaderExpandButton(this, e.Graphics);
        }

        public override Size GetPreferredSize(Size proposedSize)
        {
            IGroupedNavigationBarPaintManager paintManager = this.Header.Group.GroupedNavigationBar.PaintManager;
            using (Graphics graphics = this.CreateGraphics())
            {
                return paintManager.MeasureGroupHeaderExpandButton(this, graphics);
            }
        }
    }
}

using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.ComponentModel.Design;
using System.Drawing;

namespace Elegant.Ui {
    /// <summary>
    /// Draws an outline around the panel at design time. Subclasses return false from DrawOutline
    /// to suppress it.
    /// </summary>
    public class PanelDesigner : ScrollableControlDesigner {
        /// <summary>
        /// Gets a value determining whether or not the outline drawing routine draws the outline
        /// around the designated control.
        /// </summary>
        protected virtual bool DrawOutline {
            get {
                return true;
            }
        }

        protected override void OnPaintAdornments(PaintEventArgs pe) {
            // Base adornments are drawn first, so the outline is painted over them.
            base.OnPaintAdornments(pe);

            // In most cases we will be drawing the outline so our nonscrollable
            // panel look more contained in the scrollable form.
            if (DrawOutline)
                GraphicsUtilities.DrawOutline(Control, pe.Graphics);
        }
    }
}

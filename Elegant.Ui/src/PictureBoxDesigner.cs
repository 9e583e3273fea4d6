/*
 * Designer for PictureBox that always outlines the control at design time. It removes the four
 * resize handles while SizeMode is AutoSize, because the image then sets the size. It also exposes
 * a PictureBoxActionList that is built once and cached.
 */
using System.Windows.Forms;
using System.ComponentModel.Design;
using System.Windows.Forms.Design;
using System.Drawing;

namespace Elegant.Ui {
    public class PictureBoxDesigner : ControlDesigner {
        private DesignerActionListCollection _actionLists;

        new public PictureBox Control {
            get {
                return (PictureBox)base.Control;
            }
        }

        public override SelectionRules SelectionRules {
            get {
                // Only the sizing flags are cleared, so moving stays allowed.
                SelectionRules retValue = base.SelectionRules;

                // Resizing is not possible in auto size mode.
                if (Control.SizeMode == PictureBoxSizeMode.AutoSize)
                    retValue &= ~(SelectionRules.LeftSizeable | SelectionRules.RightSizeable | SelectionRules.TopSizeable | SelectionRules.BottomSizeable);
                    
                return retValue;
            }
        }

        protected override void OnPaintAdornments(PaintEventArgs pe) {
            base.OnPaintAdornments(pe);
            GraphicsUtilities.DrawOutline(Control, pe.Graphics);
        }

        public override DesignerActionListCollection ActionLists {
            get {
                // Created on the first read and reused afterwards.
                if (_actionLists == null) {
                    _actionLists = new DesignerActionListCollection();
                    _actionLists.Add(new PictureBoxActionList(this));
                }
                return _actionLists;
            }
        }
    }
}

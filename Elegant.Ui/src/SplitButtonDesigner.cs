/*
 * Designer for SplitButton that lets the user open its popup at design time. Clicks on the inner
 * Button part go to the designer for selection and dragging, while other clicks reach the control.
 * A left click on a selected split button outside the drop-down part toggles the popup. Dragging
 * closes the popup, and inside a popup the drag events go on to the owning control's helper.
 */
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.ComponentModel.Design;
using System.Drawing;
using Debug=System.Diagnostics.Debug;

namespace Elegant.Ui {
    public class SplitButtonDesigner : ControlDesigner {
        /// <summary>
        /// Draws the outline of the SplitButton control.
        /// </summary>
        protected override void OnPaintAdornments(PaintEventArgs pe) {
            base.OnPaintAdornments(pe);

            // Only the Popup flat style gets an outline.
            if (((SplitButton)Control).FlatStyle == FlatStyle.Popup) {
                GraphicsUtilities.DrawOutline(Control, pe.Graphics);
            }
        }

        /// <summary>
        /// The point arrives in screen coordinates. Returning true hands the mouse to the control
        /// itself, and false leaves it to the designer.
        /// </summary>
        protected override bool GetHitTest(Point point) {
            SplitButton splitButton = (SplitButton)Control;
            // Make sure the click was not on the "real" button
            if (splitButton.GetChildAtPoint(splitButton.PointToClient(point)) == splitButton.Button) {
                return false;
            }

            return true;
        }

        protected override void OnMouseDragBegin(int x, int y) {
            base.OnMouseDragBegin(x, y);

            if (!Popup.IsControlInPopup(Control))
                return;

            ControlWithPopupDesignerHelper controlWithPopupDesignerHelper = ControlWithPopupDesignerHelper.GetParentControlWithPopupDesignerHelper(Control);
            if (controlWithPopupDesignerHelper == null)
                return;

            controlWithPopupDesignerHelper.OnChildControlMouseDragBegin(Control, new Point(x, y));
        }

        protected override void OnMouseDragEnd(bool cancel) {
            base.OnMouseDragEnd(cancel);

            if (!Popup.IsControlInPopup(Control))
                return;

            ControlWithPopupDesignerHelper controlWithPopupDesignerHelper = ControlWithPopupDesignerHelper.GetParentControlWithPopupDesignerHelper(Control);
            if (controlWithPopupDesignerHelper == null)
                return;

            controlWithPopupDesignerHelper.OnChildControlMouseDragEnd(Control, cancel);
        }

        protected override void OnMouseDragMove(int x, int y) {
            base.OnMouseDragMove(x, y);

            ((SplitButton)Control).IsPopupOpen = false;

            if (!Popup.IsControlInPopup(Control))
                return;

            ControlWithPopupDesignerHelper controlWithPopupDesignerHelper = ControlWithPopupDesignerHelper.GetParentControlWithPopupDesignerHelper(Control);
            if (controlWithPopupDesignerHelper == null)
                return;

            controlWithPopupDesignerHelper.OnChildControlMouseDragMove(Control, new Point(x, y));
        }

        protected override void WndProc(ref Message m) {
            // Only a button that is already selected toggles, so the first click just selects it.
            if (m.Msg == NativeMethods.WM_LBUTTONDOWN && SelectionService.GetComponentSelected(Control)) {
                SplitButton splitButton = (SplitButton)Control;
                // LParam holds the client x in its low 16 bits and y in the high 16 bits, which
                // matches the Point(int) constructor.
                Point p = new Point(m.LParam.ToInt32());
                // Toggle the popup unless the click hits the drop-down part
                if (splitButton.GetChildAtPoint(p) != splitButton.DropDown) {
                    splitButton.IsPopupOpen = !splitButton.IsPopupOpen;
                }
            }

            // The base handler runs after the toggle, so the click still gets the designer's
            // normal handling.
            base.WndProc(ref m);
        }
    }
}

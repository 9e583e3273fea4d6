/*
 * Designer for Separator that changes behaviour only when the separator sits inside a popup. There
 * it cannot be moved by its own handles, and mouse drag begin, move and end are passed on, after
 * the base handling, to the helper of the control that owns the popup. Outside a popup, or when no
 * helper is found, only the base behaviour applies.
 */
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.ComponentModel.Design;
using System.Drawing;

namespace Elegant.Ui {
    public class SeparatorDesigner : ControlDesigner {
        public override SelectionRules SelectionRules {
            get {
                SelectionRules retValue = base.SelectionRules;

                // Outside a popup the base rules are kept unchanged.
                if (!Popup.IsControlInPopup(Control))
                    return retValue;

                // Don't allow dragging
                return retValue & ~SelectionRules.Moveable;
            }
        }

        protected override void OnMouseDragBegin(int x, int y) {
            base.OnMouseDragBegin(x, y);

            if (!Popup.IsControlInPopup(Control))
                return;

            // Each drag event repeats this lookup, and a null helper leaves only the base call in
            // effect.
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

            if (!Popup.IsControlInPopup(Control))
                return;

            ControlWithPopupDesignerHelper controlWithPopupDesignerHelper = ControlWithPopupDesignerHelper.GetParentControlWithPopupDesignerHelper(Control);
            if (controlWithPopupDesignerHelper == null)
                return;

            controlWithPopupDesignerHelper.OnChildControlMouseDragMove(Control, new Point(x, y));
        }
    }
}

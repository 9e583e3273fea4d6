/*
 * Designers for button controls at design time. ButtonDesigner outlines flat-style buttons. When
 * Popup.IsControlInPopup reports that the button sits in a popup, it removes the Moveable
 * selection rule and forwards drag begin, move and end to the ControlWithPopupDesignerHelper found
 * for the control, so the popup's owner can handle the drag. BackstageViewButtonDesigner returns
 * Locked, so its button cannot be moved or resized on the surface.
 */
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Drawing;

namespace Elegant.Ui
{
    public class BackstageViewButtonDesigner : ButtonDesigner
    {
        public override SelectionRules SelectionRules
        {
            get
            {
                return System.Windows.Forms.Design.SelectionRules.Locked;
            }
        }
    }

    public class ButtonDesigner : ControlDesigner
    {
        protected override void OnPaintAdornments(System.Windows.Forms.PaintEventArgs pe)
        {
            base.OnPaintAdornments(pe);
            // The cast requires the designed control to derive from ButtonBase; only flat-style
            // buttons get the extra outline.
            if (((ButtonBase)Control).FlatStyle == FlatStyle.Flat)
            {
                GraphicsUtilities.DrawOutline(Control, pe.Graphics);
            }
        }

        public override SelectionRules SelectionRules
        {
            get
            {
                SelectionRules baseRules = base.SelectionRules;
                if (!Popup.IsControlInPopup(Control))
                {
                    return baseRules;
                }
                else
                {
                    // Clears just the Moveable bit and keeps the other rules; for example,
                    // Moveable|AllSizeable|Visible becomes AllSizeable|Visible.
                    return baseRules & ~SelectionRules.Moveable;
                }
            }
        }

        protected override void OnMouseDragBegin(int x, int y)
        {
            base.OnMouseDragBegin(x, y);
            // Outside a popup the drag is left to the base designer alone; the move and end
            // handlers below follow the same pattern.
            if (!Popup.IsControlInPopup(Control))
            {
                return;
            }

            // With no helper found, the drag has already been handled by base and nothing is
            // forwarded.
            ControlWithPopupDesignerHelper parentDesigner = ControlWithPopupDesignerHelper.GetParentControlWithPopupDesignerHelper(Control);
            if (parentDesigner == null)
            {
                return;
            }

            parentDesigner.OnChildControlMouseDragBegin(Control, new Point(x, y));
        }

        protected override void OnMouseDragEnd(bool cancel)
        {
            base.OnMouseDragEnd(cancel);
            if (!Popup.IsControlInPopup(Control))
            {
                return;
            }

            ControlWithPopupDesignerHelper parentDesigner = ControlWithPopupDesignerHelper.GetParentControlWithPopupDesignerHelper(Control);
            if (parentDesigner == null)
            {
                return;
            }

            parentDesigner.OnChildControlMouseDragEnd(Control, cancel);
        }

        protected override void OnMouseDragMove(int x, int y)
        {
            base.OnMouseDragMove(x, y);
            if (!Popup.IsControlInPopup(Control))
            {
                return;
            }

            ControlWithPopupDesignerHelper parentDesigner = ControlWithPopupDesignerHelper.GetParentControlWithPopupDesignerHelper(Control);
            if (parentDesigner == null)
            {
                return;
            }

            parentDesigner.OnChildControlMouseDragMove(Control, new Point(x, y));
        }
    }
}

/*
 * Design-time behaviour for DropDown. It draws an outline for the flat style. A click on an
 * already selected drop-down toggles its popup. Any drag movement closes the popup. When the
 * control sits inside a popup, it loses the normal Moveable rule, and drag begin, move and end are
 * forwarded to the designer helper of the parent control that owns the popup.
 */
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.ComponentModel.Design;

namespace Elegant.Ui
{
   /// <summary>
   /// Custom designer for the DropDown.
   /// </summary>
   public class DropDownDesigner : ControlDesigner
   {
      protected override void OnPaintAdornments(PaintEventArgs pe)
      {
         base.OnPaintAdornments(pe);

         // Only flat-style drop-downs get the extra outline. Other styles show only what the base
         // paints.
         if (((DropDown) this.Control).FlatStyle == FlatStyle.Flat)
            GraphicsUtilities.DrawOutline(this.Control, pe.Graphics);
      }

      /// <summary>
      /// Determine the movement rules.
      /// </summary>
      public override SelectionRules SelectionRules
      {
         get
         {
            SelectionRules selectionRules = base.SelectionRules;

            if (!Popup.IsControlInPopup(this.Control))
               return selectionRules;

            // Inside a popup, the Moveable flag is cleared from the base rules, so the standard
            // move handling is not offered. Dragging goes through the parent helper instead.
            return selectionRules & ~SelectionRules.Moveable;
         }
      }

      protected override void OnMouseDragBegin(int x, int y)
      {
         base.OnMouseDragBegin(x, y);

         if (!Popup.IsControlInPopup(this.Control))
            return;

         // If no parent helper is found, the drag is left to the base behaviour alone. The same
         // check guards the move and end handlers below.
         ControlWithPopupDesignerHelper designerHelper = ControlWithPopupDesignerHelper.GetParentControlWithPopupDesignerHelper(this.Control);
         if (designerHelper == null)
            return;

         designerHelper.OnChildControlMouseDragBegin(this.Control, new Point(x, y));
      }

      protected override void OnMouseDragEnd(bool cancel)
      {
         base.OnMouseDragEnd(cancel);

         if (!Popup.IsControlInPopup(this.Control))
            return;

         ControlWithPopupDesignerHelper designerHelper = ControlWithPopupDesignerHelper.GetParentControlWithPopupDesignerHelper(this.Control);
         if (designerHelper == null)
            return;

         designerHelper.OnChildControlMouseDragEnd(this.Control, cancel);
      }

      protected override void OnMouseDragMove(int x, int y)
      {
         // After the base handling, the drop-down's popup is closed on every move, whether or not
         // the control itself sits in a popup.
         base.OnMouseDragMove(x, y);

         ((DropDown) this.Control).IsPopupOpen = false;

         if (!Popup.IsControlInPopup(this.Control))
            return;

         ControlWithPopupDesignerHelper designerHelper = ControlWithPopupDesignerHelper.GetParentControlWithPopupDesignerHelper(this.Control);
         if (designerHelper == null)
            return;

         designerHelper.OnChildControlMouseDragMove(this.Control, new Point(x, y));
      }

      protected override void WndProc(ref Message m)
      {
         // Only a left button press on a control that is already selected toggles the popup, so
         // the first click just selects it. The message is passed to the base handler in every
         // case.
         if (m.Msg == NativeMethods.WM_LBUTTONDOWN && this.SelectionService.GetComponentSelected(this.Control))
         {
            DropDown dropDown = (DropDown)this.Control;
            dropDown.IsPopupOpen = !dropDown.IsPopupOpen;
         }

         base.WndProc(ref m);
      }
   }
}

/*
 * Design-time behaviour for Gallery. A click on an already selected gallery toggles its popup, and
 * any drag movement closes it. When the gallery sits inside a popup, it loses the normal Moveable
 * rule, and drag begin, move and end are forwarded to the designer helper of the parent control
 * that owns the popup. The smart tag offers the gallery editor actions.
 */
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.ComponentModel;
using System.ComponentModel.Design;

namespace Elegant.Ui
{
   /// <summary>
   /// Custom designer for the Gallery.
   /// </summary>
   public class GalleryDesigner : ControlDesigner
   {
      public override System.ComponentModel.Design.DesignerActionListCollection ActionLists
      {
         get
         {
            DesignerActionListCollection actionLists = new DesignerActionListCollection();
            // Derived designers can override this property to supply a different list, as the
            // color picker designer does.
            actionLists.Add(new GalleryActionList(this.Component));
            return actionLists;
         }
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
            // move handling is not offered. Dragging is forwarded to the parent helper instead.
            return selectionRules & ~SelectionRules.Moveable;
         }
      }

      protected override void OnMouseDragBegin(int x, int y)
      {
         base.OnMouseDragBegin(x, y);

         if (!Popup.IsControlInPopup(this.Control))
            return;

         // If no parent helper is found, the drag stays with the base behaviour alone. The end and
         // move handlers use the same guard.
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
         // After the base handling, the gallery's popup is closed on every drag move, whether or
         // not the gallery itself sits in a popup.
         base.OnMouseDragMove(x, y);

         ((Gallery) this.Control).IsPopupOpen = false;

         if (!Popup.IsControlInPopup(this.Control))
            return;

         ControlWithPopupDesignerHelper designerHelper = ControlWithPopupDesignerHelper.GetParentControlWithPopupDesignerHelper(this.Control);
         if (designerHelper == null)
            return;

         designerHelper.OnChildControlMouseDragMove(this.Control, new Point(x,y));
      }

      protected override void WndProc(ref Message m)
      {
         // A left button press toggles the popup only when the gallery is already selected, so the
         // first click only selects it. The message always continues to the base handler.
         if (m.Msg == NativeMethods.WM_LBUTTONDOWN && this.SelectionService.GetComponentSelected(this.Control))
         {
            Gallery gallery = (Gallery)this.Control;
            gallery.IsPopupOpen = !gallery.IsPopupOpen;
         }

         base.WndProc(ref m);
      }
   }
}

/*
 * Gives the color picker the gallery designer's drag, selection and popup behaviour, but replaces
 * its smart-tag panel with the reduced color picker action list.
 */
using System.ComponentModel;
using System.ComponentModel.Design;

namespace Elegant.Ui
{
   /// <summary>
   /// Custom designer for the DropDownColorPicker control. 
   /// </summary>
   public class DropDownColorPickerDesigner : GalleryDesigner
   {
      public override System.ComponentModel.Design.DesignerActionListCollection ActionLists
      {
         get 
         { 
            DesignerActionListCollection actionLists = new DesignerActionListCollection();
            // The gallery's own action list is not added, so only the reduced set of actions is
            // offered.
            actionLists.Add(new DropDownColorPickerActionList(Component));
            return actionLists;
         }
      }
   }
}

/*
 * Reuses the gallery smart-tag actions for the color picker but removes the category-filter editor
 * entry, which leaves the items and categories editors.
 */
using System.ComponentModel;
using System.ComponentModel.Design;

namespace Elegant.Ui
{
   internal class DropDownColorPickerActionList : GalleryActionList
   {
      public DropDownColorPickerActionList(IComponent component) : base(component)
      {
      }

      public override DesignerActionItemCollection GetSortedActionItems()
      {
         DesignerActionItemCollection items = base.GetSortedActionItems();
         // The base call creates the filter action on first use, so the field is set here. The
         // Contains check limits removal to that exact instance.
         if (this.ItemCategoryFiltersDialogAction != null 
            && items.Contains(this.ItemCategoryFiltersDialogAction))
         {
            items.Remove(this.ItemCategoryFiltersDialogAction);
         }

         return items;
      }
   }
}

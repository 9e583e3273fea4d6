/*
 * Smart-tag actions for a gallery. There are three Editors entries, and each opens the designer's
 * collection editor for Items, ItemCategories or ItemCategoryFilters through EditorServiceContext.
 */
using System.ComponentModel;
using System.ComponentModel.Design;

namespace Elegant.Ui
{
   internal class GalleryActionList : DesignerActionList
   {
      /// <summary>
      /// Created once and then reused, so a derived list can find and remove this same instance
      /// from the collection it gets back.
      /// </summary>
      protected internal DesignerActionItem ItemCategoryFiltersDialogAction = null;

      public GalleryActionList(IComponent component) : base(component)
      {
      }

      private GalleryDesigner Designer
      {
         // Looks up the designer through the component's site container cast to the designer host,
         // so the component must be sited.
         get { return (GalleryDesigner) ((IDesignerHost) Component.Site.Container).GetDesigner(Component); }
      }

      public override DesignerActionItemCollection GetSortedActionItems()
      {
         // Built lazily, so the field keeps one instance across calls. The other two items are
         // recreated on each call.
         if (this.ItemCategoryFiltersDialogAction == null)
            this.ItemCategoryFiltersDialogAction = new DesignerActionMethodItem(this, "InvokeItemCategoryFiltersDialog", "Edit item category filters", "Editors", "Opens the collection of category filters");

         return new DesignerActionItemCollection
         {
            new DesignerActionMethodItem(this, "InvokeItemsDialog", "Edit items", "Editors", "Opens the collection of gallery items"),
            new DesignerActionMethodItem(this, "InvokeItemCategoriesDialog", "Edit item categories", "Editors", "Opens the collection of item categories"),
            this.ItemCategoryFiltersDialogAction
         };
      }

      public void InvokeItemsDialog()
      {
         // Each invoke method opens the editor of the named property of the component, using the
         // designer as context.
         EditorServiceContext.EditValue(this.Designer, Component, "Items");
      }

      public void InvokeItemCategoriesDialog()
      {
         EditorServiceContext.EditValue(this.Designer, Component, "ItemCategories");
      }

      public void InvokeItemCategoryFiltersDialog()
      {
         EditorServiceContext.EditValue(this.Designer, Component, "ItemCategoryFilters");
      }
   }
}

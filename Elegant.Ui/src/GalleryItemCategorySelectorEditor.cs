/*
 * Drop-down editor that lists the category names of a gallery for choosing an item's category. The
 * edited instance must be a GalleryItem already placed in a gallery; otherwise only the entries
 * from the base appear. A "(none)" node with a null value comes first, followed by one node for
 * each category, each valued by its name.
 */
using System.Windows.Forms;
using System.ComponentModel.Design;
using System.ComponentModel;
using System;
using System.Drawing.Design;

namespace Elegant.Ui
{
   public class GalleryItemCategorySelectorEditor : ObjectSelectorEditor
   {
      protected override void FillTreeWithData(ObjectSelectorEditor.Selector selector, ITypeDescriptorContext context, IServiceProvider provider)
      {
         base.FillTreeWithData(selector, context, provider);

         // Determine the current gallery
         Gallery gallery = null;
         if (context != null)
         {
            GalleryItem item = (context.Instance as GalleryItem);
            if (item != null)
               gallery = item.GalleryInternal;
         }

         // An item with no gallery has no categories to offer, so the list is left as the base
         // filled it.
         if (gallery == null)
            return;

         // Nodes are added between BeginUpdate and EndUpdate. The "(none)" node carries null, so
         // choosing it leaves the item with no category.
         selector.BeginUpdate();

         // Add an empty entry for no category
         selector.Nodes.Add(new ObjectSelectorEditor.SelectorNode("(none)", null));

         foreach (object item in gallery.ItemCategories)
         {
            GalleryItemCategory category = item as GalleryItemCategory;
            // Entries that are not GalleryItemCategory are skipped.
            if (category == null)
               continue;

            // The name serves as both label and value, so the item stores the category name, not
            // the category object. Two categories with the same name give entries that cannot be
            // told apart.
            selector.Nodes.Add(new ObjectSelectorEditor.SelectorNode(category.Name, category.Name));
         }

         selector.EndUpdate();
      }

      public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
      {
         return UITypeEditorEditStyle.DropDown;
      }
   }
}

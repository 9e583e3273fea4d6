/*
 * Makes the gallery category collection editor produce ColorItemCategory objects: it reports that
 * type as the item type and creates one directly, whatever type is asked for.
 */
using System;

namespace Elegant.Ui
{
   public class ColorItemCategoryCollectionEditor : GalleryItemCategoryCollectionEditor
   {
      public ColorItemCategoryCollectionEditor(Type type) : base(type)
      {
      }

      protected override Type CreateCollectionItemType()
      {
         return typeof (ColorItemCategory);
      }

      protected override object CreateInstance(Type itemType)
      {
         return new ColorItemCategory();
      }
   }
}

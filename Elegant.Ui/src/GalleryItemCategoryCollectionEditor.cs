/*
 * Collection editor for gallery categories. It creates plain GalleryItemCategory objects, allows
 * several entries to be selected together, and lets any entry be removed.
 */
using System;
using System.ComponentModel.Design;

namespace Elegant.Ui
{
   public class GalleryItemCategoryCollectionEditor : CollectionEditor
   {
      public GalleryItemCategoryCollectionEditor(Type type) : base(type)
      {
      }

      protected override Type CreateCollectionItemType()
      {
         return typeof (GalleryItemCategory);
      }

      protected override object CreateInstance(Type itemType)
      {
         return new GalleryItemCategory();
      }

      protected override bool CanSelectMultipleInstances()
      {
         return true;
      }

      protected override bool CanRemoveInstance(object value)
      {
         return true;
      }
   }
}

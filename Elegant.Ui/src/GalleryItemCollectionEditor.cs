/*
 * Collection editor for gallery items. It creates plain GalleryItem objects, allows several
 * entries to be selected together, and lets any entry be removed.
 */
using System;
using System.ComponentModel.Design;

namespace Elegant.Ui
{
   public class GalleryItemCollectionEditor : CollectionEditor
   {
      public GalleryItemCollectionEditor(Type type) : base(type)
      {
      }

      protected override Type CreateCollectionItemType()
      {
         return typeof (GalleryItem);
      }

      protected override object CreateInstance(Type itemType)
      {
         return new GalleryItem();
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

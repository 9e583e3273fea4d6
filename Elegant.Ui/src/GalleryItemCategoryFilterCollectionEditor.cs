/*
 * Collection editor for gallery category filters. It creates plain GalleryItemCategoryFilter
 * objects, allows several entries to be selected together, and lets any entry be removed.
 */
using System;
using System.ComponentModel.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace Elegant.Ui
{
   public class GalleryItemCategoryFilterCollectionEditor : CollectionEditor
   {
      public GalleryItemCategoryFilterCollectionEditor(Type type) : base(type)
      {
      }

      protected override Type CreateCollectionItemType()
      {
         return typeof (GalleryItemCategoryFilter);
      }

      /// <summary>
      /// The requested type is ignored, so derived filter types are never created here.
      /// </summary>
      protected override object CreateInstance(Type itemType)
      {
         return new GalleryItemCategoryFilter();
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

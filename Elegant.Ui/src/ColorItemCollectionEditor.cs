/*
 * Specializes the gallery item collection editor so that the item type and each new instance are
 * ColorItem, whatever type the editor requests.
 */
using System;

namespace Elegant.Ui
{
   public class ColorItemCollectionEditor : GalleryItemCollectionEditor
   {
      public ColorItemCollectionEditor(Type type) : base(type)
      {
      }

      protected override Type CreateCollectionItemType()
      {
         return typeof (ColorItem);
      }

      protected override object CreateInstance(Type itemType)
      {
         return new ColorItem();
      }
   }
}

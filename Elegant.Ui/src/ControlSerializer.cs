/*
 * Serializes and deserializes controls by handing both directions to the CodeDom serializer that
 * the manager supplies for Control's base type.
 */
using System.ComponentModel.Design.Serialization;
using System.CodeDom;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace Elegant.Ui
{
   internal class ControlSerializer : CodeDomSerializer
   {
      public override object Deserialize(IDesignerSerializationManager manager, object codeObject)
      {
         return this._GetBaseClassSerializer(manager).Deserialize(manager, codeObject);
      }

      public override object Serialize(IDesignerSerializationManager manager, object value)
      {
         return this._GetBaseClassSerializer(manager).Serialize(manager, value);
      }

      private CodeDomSerializer _GetBaseClassSerializer(IDesignerSerializationManager manager)
      {
         // typeof(Control).BaseType is Component, so this asks for the component-level serializer;
         // if the manager has none, the cast yields null and the calling method cannot proceed.
         return (CodeDomSerializer) manager.GetSerializer(typeof (Control).BaseType, typeof (CodeDomSerializer));
      }
   }
}

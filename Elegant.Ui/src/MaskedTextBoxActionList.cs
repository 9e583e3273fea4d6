/*
 * Smart-tag list for the masked text box with a single Set Mask action, which opens the editor of
 * the Mask property through the component's MaskedTextBoxDesigner.
 */
using System.Drawing.Design;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace Elegant.Ui
{
   class MaskedTextBoxActionList : DesignerActionList
   {
      public MaskedTextBoxActionList(IComponent component)
         : base(component)
      {
      }

      MaskedTextBoxDesigner Designer
      {
         // The cast requires a sited component whose host has a MaskedTextBoxDesigner registered
         // for it.
         get { return (MaskedTextBoxDesigner)((IDesignerHost)Component.Site.Container).GetDesigner(Component); }
      }

      public override DesignerActionItemCollection GetSortedActionItems()
      {
         return new DesignerActionItemCollection
            {
               new DesignerActionMethodItem(this, "InvokeMaskEditorDialog", "Set Mask...", "", "Opens the Input mask editor")
            };
      }

      public void InvokeMaskEditorDialog()
      {
         EditorServiceContext.EditValue(Designer, Component, "Mask");
      }
   }
}

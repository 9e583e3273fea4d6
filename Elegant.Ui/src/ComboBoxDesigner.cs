/*
 * Designer for a combo box that shows a ComboBoxActionList smart-tag panel and keeps a BoundMode
 * flag that starts false. RefreshPanelControl lets callers rebuild that panel through the designer
 * action UI service.
 */
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms.Design;
using System.Windows.Forms;

namespace Elegant.Ui
{
   public class ComboBoxDesigner : ControlDesigner
   {
      private bool _boundMode;

      public ComboBoxDesigner()
      {
         this._boundMode = false;
      }

      public override DesignerActionListCollection ActionLists
      {
         get
         {
            // A fresh action list is built on every read and bound to the current component.
            return new DesignerActionListCollection { new ComboBoxActionList(this.Component) };
         }
      }

      public bool BoundMode
      {
         get { return this._boundMode; }
         set { this._boundMode = value; }
      }

      public void RefreshPanelControl()
      {
         // The refresh is skipped while no component is attached.
         if (this.Component != null)
            ((DesignerActionUIService)this.GetService(typeof(DesignerActionUIService))).Refresh(this.Component);
      }
   }
}

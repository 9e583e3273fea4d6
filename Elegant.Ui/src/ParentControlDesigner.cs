using System;
using System.ComponentModel;
using System.Windows.Forms.Design;
using System.Windows.Forms;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;

namespace Elegant.Ui
{
   /// <summary>
   /// Custom designer for the Elegant Ui controls.
   /// </summary>
   public class ParentControlDesigner : System.Windows.Forms.Design.ParentControlDesigner
   {
      private IDesignerHost _designerHost;
      private IComponentChangeService _componentChangeService;
      private ISelectionService _selectionService;
      private System.Windows.Forms.Design.IUIService _uiService;
      private System.ComponentModel.Design.Serialization.INameCreationService _nameCreationService;
      private IMenuCommandService _menuService;

      /// <summary>
      /// Called after the control has been initialized.
      /// </summary>
      /// <param name="component">Component to initialize</param>
      public override void Initialize(IComponent component)
      {
         // Rejected before base initialization, the same way as in ControlDesigner.
         if (!(component is Control))
            throw new InvalidOperationException("Target object is not supported by the designer");

         // Standard initialization
         base.Initialize(component);
      }

      /// <summary>
      /// Access the designer host
      /// </summary>
      public IDesignerHost DesignerHost
      {
         get
         {
            // Each service is fetched on first use and cached. A null result is not cached, so the
            // next access asks again.
            if (this._designerHost == null)
               this._designerHost = (IDesignerHost)this.GetService(typeof(IDesignerHost));

            return this._designerHost;
         }
      }

      /// <summary>
      /// Access the component change service
      /// </summary>
      public IComponentChangeService ComponentChangeService
      {
         get
         {
            if (this._componentChangeService == null)
               this._componentChangeService = (IComponentChangeService)this.GetService(typeof(IComponentChangeService));

            return this._componentChangeService;
         }
      }

      /// <summary>
      /// Access the selection service
      /// </summary>
      public ISelectionService SelectionService
      {
         get
         {
            if (this._selectionService == null)
               this._selectionService = (ISelectionService)this.GetService(typeof(ISelectionService));

            return this._selectionService;
         }
      }

      /// <summary>
      /// Access the designer UI service
      /// </summary>
      public IUIService UiService
      {
         get
         {
            if (this._uiService == null)
               this._uiService = (IUIService)this.GetService(typeof(IUIService));

            return this._uiService;
         }
      }

      /// <summary>
      /// Access the name creation service
      /// </summary>
      public INameCreationService NameCreationService
      {
         get
         {
            if (this._nameCreationService == null)
               this._nameCreationService = (INameCreationService)this.GetService(typeof(INameCreationService));

            return this._nameCreationService;
         }
      }

      /// <summary>
      /// Access the designer menu service
      /// </summary>
      public IMenuCommandService MenuService
      {
         get
         {
            if (this._menuService == null)
               this._menuService = (IMenuCommandService)this.GetService(typeof(IMenuCommandService));

            return this._menuService;
         }
      }
   }
}

using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Windows.Forms.Design;
using System.Windows.Forms.Design.Behavior;
using System.Windows.Forms;
using Elegant.Ui;

namespace Elegant.Ui
{
   /// <summary>
   /// Base designer for the suite's controls. It adds a baseline snap line, applies the project's
   /// default theme once per app domain, and rewrites AutoSize for controls placed in a declared
   /// parent type.
   /// </summary>
   public class ControlDesigner : System.Windows.Forms.Design.ControlDesigner
   {
      private static bool _skinManagerDefaultThemeUpdated;
      private IDesignerHost _designerHost;
      private IComponentChangeService _componentChangeService;
      private ISelectionService _selectionService;
      private System.Windows.Forms.Design.IUIService _uiService;
      private System.ComponentModel.Design.Serialization.INameCreationService _nameCreationService;
      private IMenuCommandService _menuService;
      private bool _newlyCreated;

      public override IList SnapLines
      {
         get
         {
            // Get the standard snap lines for the control and add baseline snap line
            IList snapLines = base.SnapLines;
            // With no list from the base there is nothing to extend, so null is passed on
            // unchanged.
            if (snapLines == null)
               return null;

            // Control here is the type visible in this namespace, which exposes
            // DesignerBaselineOffset; other controls get only the standard snap lines.
            Control control = this.Control as Control;
            if (control != null)
            {
               // A null offset means the control has no text baseline. An offset of 13 places the
               // baseline snap line 13 pixels below the control's top edge.
               int? defaultBaseLineOffset = control.DesignerBaselineOffset;
               if (defaultBaseLineOffset != null)
                  snapLines.Add(new SnapLine(SnapLineType.Baseline, defaultBaseLineOffset.Value));
            }

            return snapLines;
         }
      }

      /// <summary>
      /// Verifies that we're using the default theme loaded in code, and we are not using an embedded theme with the same name
      /// from .NET's resources.
      /// This method is only called once per app domain.
      /// </summary>
      /// <param name="serviceProvider">Service provider.</param>
      internal static void UpdateSkinManagerDefaultThemeFromCode(IServiceProvider serviceProvider)
      {
         // Returns without setting the flag, so a later call that has a provider can still apply
         // the theme.
         if (serviceProvider == null)
            return;

         // The flag is static, so the lookup happens once for all designer instances in the app
         // domain.
         if (_skinManagerDefaultThemeUpdated)
            return;

         EmbeddedTheme oldTheme = SkinManager.DefaultTheme;
         // Starts equal to the old theme, so an unchanged value makes
         // UpdateSkinManagerDefaultTheme return early.
         EmbeddedTheme newTheme = oldTheme;
         try
         {
            // Retrieve the default theme information from the inspected assembly
            if (ThemeSelectorDesignerHelper.ReflectDefaultThemeFromCode(serviceProvider, ref newTheme))
               UpdateSkinManagerDefaultTheme(oldTheme, newTheme);
         }
         catch (Exception)
         {
         }

         // Set even when reflection threw or found nothing, so the lookup is never retried in this
         // app domain.
         _skinManagerDefaultThemeUpdated = true;
      }

      /// <summary>
      /// Switches the default theme and reloads only the products whose loaded theme is the old
      /// embedded default. Products showing any other theme keep it.
      /// </summary>
      internal static void UpdateSkinManagerDefaultTheme(EmbeddedTheme oldTheme, EmbeddedTheme newTheme)
      {
         // The same theme means nothing needs reloading.
         if (newTheme == oldTheme)
            return;

         // If the SkinManager.DefaultTheme was changed, loop all products and redo the loaded embedded themes for the ones where the default theme
         // was used.
         SkinManager.DefaultTheme = newTheme;
         foreach (Product product in Enum.GetValues(typeof(Product)))
         {
            if (SkinManager.IsThemeLoaded(product))
            {
               ThemeName themeName = SkinManager.GetCurrentThemeName(product);
               if (themeName.IsEmbeddedTheme)
               {
                  EmbeddedTheme loadedTheme = themeName.EmbeddedTheme;
                  // A product that loaded a different embedded theme chose it explicitly and is
                  // left alone.
                  if (loadedTheme == oldTheme)
                  {
                     // DefaultTheme was assigned before the loop, so this reload sees the new
                     // value.
                     SkinManager.LoadDefaultEmbeddedTheme(product);
                  }
               }
            }
         }
      }

      /// <summary>
      /// Called after the control has been initialized.
      /// </summary>
      /// <param name="component">Component to initialize</param>
      public override void Initialize(IComponent component)
      {
         // Rejected before theme work or base initialization take place.
         if (!(component is Control))
            throw new InvalidOperationException("Target object is not supported by the designer");

         // A null site makes this a no-op and leaves the once-per-app-domain flag unset.
         ControlDesigner.UpdateSkinManagerDefaultThemeFromCode(component.Site);

         // Standard initialization
         base.Initialize(component);

         // _previousParent stays null until the control gets a new parent. ProcessAutoSizeProperty
         // uses this to tell a move from the first placement.
         this._previousParent = null;
         this._currentParent = this.Control.Parent;
         this.Control.ParentChanged += new EventHandler(Control_ParentChanged);
      }

      private System.Windows.Forms.Control _previousParent;
      private System.Windows.Forms.Control _currentParent;
      private void Control_ParentChanged(object sender, EventArgs e)
      {
         // Removal from a parent is ignored, so both fields keep the last real parents.
         if (this.Control.Parent != null)
         {
            this._previousParent = this._currentParent;
            this._currentParent = this.Control.Parent;
         }
      }

      /// <summary>
      /// Gets the service from the designer host.
      /// </summary>
      public IDesignerHost DesignerHost
      {
         get
         {
            // A null result from GetService is not cached, so the next access asks again. The
            // other service properties behave the same way.
            if (_designerHost == null)
               _designerHost = (IDesignerHost) GetService(typeof (IDesignerHost));

            return _designerHost;
         }
      }

      /// <summary>
      /// Gets the component change service from the designer host.
      /// </summary>
      public IComponentChangeService ComponentChangeService
      {
         get
         {
            if (_componentChangeService == null)
               _componentChangeService = (IComponentChangeService) GetService(typeof (IComponentChangeService));

            return _componentChangeService;
         }
      }

      /// <summary>
      /// Gets the selection service from the designer host.
      /// </summary>
      public ISelectionService SelectionService
      {
         get
         {
            if (_selectionService == null)
               _selectionService = (ISelectionService) GetService(typeof(ISelectionService));

            return _selectionService;
         }
      }

      /// <summary>
      /// Gets the UI service from the designer host.
      /// </summary>
      public IUIService UiService
      {
         get
         {
            if (_uiService == null)
               _uiService = (IUIService) GetService(typeof (IUIService));

            return _uiService;
         }
      }

      /// <summary>
      /// Gets the name creation service from the designer host.
      /// </summary>
      public INameCreationService NameCreationService
      {
         get
         {
            if (_nameCreationService == null)
               _nameCreationService = (INameCreationService) GetService(typeof (INameCreationService));

            return _nameCreationService;
         }
      }

      /// <summary>
      /// Gets the menu command service from the designer host.
      /// </summary>
      public IMenuCommandService MenuService
      {
         get
         {
            if (_menuService == null)
               _menuService = (IMenuCommandService) GetService(typeof (IMenuCommandService));

            return _menuService;
         }
      }

      protected override void Dispose(bool disposing)
      {
         // Detaches the handler added in Initialize.
         if (disposing)
            this.Control.ParentChanged -= new EventHandler(Control_ParentChanged);

         base.Dispose(disposing);
      }

      public override void InitializeNewComponent(System.Collections.IDictionary defaultValues)
      {
         // Read by ProcessAutoSizeProperty to force the context AutoSize on a freshly dropped
         // control.
         _newlyCreated = true;
         base.InitializeNewComponent(defaultValues);
      }

      protected override void PreFilterProperties(IDictionary properties)
      {
         base.PreFilterProperties(properties);

         this.ProcessAutoSizeProperty(properties);
      }

      /// <summary>
      /// Only the first attribute whose ContainingParentType equals the parent's exact type is
      /// used. It may set AutoSize and replace its descriptor. Without a parent, or without a
      /// match, nothing changes.
      /// </summary>
      private void ProcessAutoSizeProperty(System.Collections.IDictionary properties)
      {
         if (this.Control == null || this.Control.Parent == null)
            return;

         AttributeCollection controlAttributes = TypeDescriptor.GetAttributes(this.Control.GetType());

         for (int i = 0; i < controlAttributes.Count; i++)
         {
            AutoSizeDesignerContextAttribute autoSizeDesignerAttribute = controlAttributes[i] as AutoSizeDesignerContextAttribute;
            if (autoSizeDesignerAttribute == null)
               continue;

            Type containingParentType = autoSizeDesignerAttribute.ContainingParentType;
            if (containingParentType == null)
               continue;

            // The match is on the exact type, so parents derived from the containing type do not
            // qualify.
            if (this.Control.Parent.GetType() != containingParentType)
               continue;

            // The value is forced only for a new control or one that had an earlier parent.
            // Otherwise the stored value stands.
            if (this._previousParent != null || this._newlyCreated)
               this.Control.AutoSize = autoSizeDesignerAttribute.ContextValue;

            PropertyDescriptor originalAutoSizeDescriptor = (PropertyDescriptor) properties["AutoSize"];
            if (originalAutoSizeDescriptor != null)
            {
               DesignerSerializationVisibilityAttribute originalVisibilityAttrib = (DesignerSerializationVisibilityAttribute) originalAutoSizeDescriptor.Attributes[typeof (DesignerSerializationVisibilityAttribute)];
               // If AutoSize is already both serialized and browsable, its descriptor is kept as
               // is.
               if (originalVisibilityAttrib != null && originalVisibilityAttrib.Visibility == DesignerSerializationVisibility.Visible)
               {
                  BrowsableAttribute originalBrowsableAttrib = (BrowsableAttribute) originalAutoSizeDescriptor.Attributes[typeof (BrowsableAttribute)];
                  if (originalBrowsableAttrib != null && originalBrowsableAttrib.Browsable)
                  {
                     return;
                  }
               }
            }

            // Replace the existing property descriptor by one that will attach the expected value to the related component
            // This has to be done in order to have the value serialized in designer generated code, in a form compatible with .NET 4.0.
            properties["AutoSize"] = new AutoSizeVirtualPropertyDescriptor(
               TypeDescriptor.CreateProperty(
                  this.Component.GetType(),
                  "AutoSize",
                  typeof (bool),
                  new Attribute[]
                  {
                     new BrowsableAttribute(true),
                     new DefaultValueAttribute(autoSizeDesignerAttribute.DefaultValue),
                     new DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible)
                  }),  autoSizeDesignerAttribute);
            // Later attributes are never considered.
            return;
         }
      }
   }
}

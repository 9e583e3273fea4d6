/*
 * Lets a UITypeEditor run against a designer's component outside a property grid, acting both as
 * the editor service and as the type descriptor context passed to that editor. EditValue looks up
 * a named property, runs the property's editor and writes back any changed result. The
 * three-argument constructor instead adds a verb that opens the collection editor for the target
 * property. Change notifications go through the component change service obtained from the
 * component's site, and dialogs go through IUIService when the site supplies one.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace Elegant.Ui
{
    /// <summary>
    /// Provides a context for editor service.
    /// </summary>
    public class EditorServiceContext : IWindowsFormsEditorService, ITypeDescriptorContext
    {
        /// <summary>
        /// Resolved lazily by ChangeService through this context's own GetService, so it stays null
        /// while the component has no site.
        /// </summary>
        private IComponentChangeService _componentChangeSvc;
        private readonly System.ComponentModel.Design.ComponentDesigner _designer;
        private readonly PropertyDescriptor _targetProperty;

        internal EditorServiceContext(System.ComponentModel.Design.ComponentDesigner designer)
        {
            this._designer = designer;
        }

        internal EditorServiceContext(System.ComponentModel.Design.ComponentDesigner designer, PropertyDescriptor prop)
        {
            this._designer = designer;
            this._targetProperty = prop;

            // An explicit property always wins. Only when none is given does the context fall back
            // to the component's default property, and only if that property's type implements
            // ICollection; otherwise _targetProperty stays null.
            if (prop != null)
            {
                return;
            }

            prop = TypeDescriptor.GetDefaultProperty(designer.Component);
            if (prop != null && typeof(ICollection).IsAssignableFrom(prop.PropertyType))
            {
                _targetProperty = prop;
            }
        }

        internal EditorServiceContext(System.ComponentModel.Design.ComponentDesigner designer, PropertyDescriptor prop, string newVerbText)
            : this(designer, prop)
        {
            // Choosing this verb runs OnEditItems, which opens the collection editor on the target
            // property.
            _designer.Verbs.Add(new DesignerVerb(newVerbText, OnEditItems));
        }

        public static object EditValue(System.ComponentModel.Design.ComponentDesigner designer, object objectToChange, string propName)
        {
            PropertyDescriptor descriptor = TypeDescriptor.GetProperties(objectToChange)[propName];
            
            EditorServiceContext context = new EditorServiceContext(designer, descriptor);

            UITypeEditor editor = descriptor.GetEditor(typeof(UITypeEditor)) as UITypeEditor;
            object val = descriptor.GetValue(objectToChange);
            // The context is passed both as the descriptor context and as the service provider, so
            // the editor's GetService calls are answered by this class.
            object retVal = editor.EditValue(context, context, val);

            // Make sure the value was not cancelled in the editor
            if (retVal != val)
            {
                // The comparison is by reference, so an editor that returns the same instance
                // after changing it in place skips SetValue. If SetValue hits a canceled checkout,
                // the exception is swallowed and the edited value is still returned.
                try
                {
                    descriptor.SetValue(objectToChange, retVal);
                }
                catch (CheckoutException)
                {
                    // Cancelled a checkout
                } 
            }

            return retVal;
        }

        private void OnEditItems(object sender, EventArgs e)
        {
            // Nothing happens when the value is null or when its editor is not a CollectionEditor.
            object value = _targetProperty.GetValue(_designer.Component);
            if (value != null)
            {
                CollectionEditor editor = TypeDescriptor.GetEditor(value, typeof(UITypeEditor)) as CollectionEditor;

                if (editor != null)
                {
                    editor.EditValue(this, this, value);
                }
            }
        }

        void ITypeDescriptorContext.OnComponentChanged()
        {
            ChangeService.OnComponentChanged(_designer.Component, _targetProperty, null, null);
        }

        bool ITypeDescriptorContext.OnComponentChanging()
        {
            // Returns false only for the shared CheckoutException.Canceled instance, so the editor
            // can drop its edit. Any other checkout failure is rethrown.
            try
            {
                ChangeService.OnComponentChanging(_designer.Component, _targetProperty);
            }
            catch (CheckoutException cex)
            {
                if (cex == CheckoutException.Canceled)
                {
                    return false;
                }

                throw;
            }

            return true;
        }

        object IServiceProvider.GetService(Type serviceType)
        {
            // Requests for the context or editor-service types resolve to this object. Every other
            // type is delegated to the component's site, or yields null when the component has no
            // site.
            if ((serviceType == typeof(ITypeDescriptorContext)) || (serviceType == typeof(IWindowsFormsEditorService)))
            {
                return this;
            }

            return (_designer.Component.Site != null) ? _designer.Component.Site.GetService(serviceType) : null;
        }

        /// <summary>
        /// Both drop-down members are empty, so an editor that relies on a drop-down shows nothing
        /// through this context.
        /// </summary>
        void IWindowsFormsEditorService.CloseDropDown()
        {
        }

        void IWindowsFormsEditorService.DropDownControl(Control control)
        {
        }

        DialogResult IWindowsFormsEditorService.ShowDialog(Form dialog)
        {
            IUIService svc = (IUIService)((IServiceProvider)this).GetService(typeof(IUIService));

            if (svc != null)
            {
                return svc.ShowDialog(dialog);
            }

            // Without IUIService, the dialog is owned by the component when it implements
            // IWin32Window; otherwise it has no owner.
            return dialog.ShowDialog(_designer.Component as IWin32Window);
        }

        private IComponentChangeService ChangeService
        {
            get
            {
                if (_componentChangeSvc == null)
                {
                    _componentChangeSvc = (IComponentChangeService)((IServiceProvider)this).GetService(typeof(IComponentChangeService));
                }

                return _componentChangeSvc;
            }
        }

        /// <summary>
        /// Container and Instance both come from the designer's component, so editors see that
        /// component even when EditValue was given a different object to change.
        /// </summary>
        IContainer ITypeDescriptorContext.Container
        {
            get
            {
                return (_designer.Component.Site != null) ? _designer.Component.Site.Container : null;
            }
        }

        object ITypeDescriptorContext.Instance
        {
            get
            {
                return _designer.Component;
            }
        }

        PropertyDescriptor ITypeDescriptorContext.PropertyDescriptor
        {
            get
            {
                return _targetProperty;
            }
        }
    }
}

/*
 * Smart-tag action list for a ComboBox that switches between an unbound mode, which offers only an
 * Items editor, and a bound mode, which exposes DataSource, DisplayMember, ValueMember and a
 * SelectedValue binding. The mode flag lives on the ComboBoxDesigner, which is fetched from the
 * designer host on each access. Each property setter wraps its change in a designer transaction
 * between OnComponentChanging and OnComponentChanged so the host records it, and it does nothing
 * when the host or the change service is missing. BoundSelectedValue converts between the
 * SelectedValue entry of DataBindings and a DesignBinding object created by reflection.
 */
using System;
using System.ComponentModel.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using EnvDTE;
using System.ComponentModel;
using System.Drawing.Design;
using System.Reflection;
using System.Collections.Generic;
using System.Globalization;

namespace Elegant.Ui
{
    /// <summary>
    /// The ActionItem list for our Control designer.  Exposes the smart-tag items.
    /// </summary>
    internal class ComboBoxActionList : DesignerActionList
    {
        /// <summary>
        /// Set in the constructor and forced to true by GetSortedActionItems when bound; the
        /// BoundMode property reads and writes the designer's flag instead of this field.
        /// </summary>
        private bool _boundMode;
        /// <summary>
        /// Holds the last DesignBinding built by the getter or assigned by the setter.
        /// </summary>
        private object _boundSelectedValue;
        /// <summary>
        /// A combo box that already has a DataSource forces the designer into bound mode; otherwise
        /// the designer's stored mode is copied.
        /// </summary>
        public ComboBoxActionList(IComponent component)
            : base(component)
        {
            // If ComboBox is in Bound Mode, we should display full controls
            // to support setting its DataSource property.
            if (DataSource != null)
            {
                _boundMode = true;
                Designer.BoundMode = true;
            }
            else
            {
                _boundMode = Designer.BoundMode;
            }
        }

        private ComboBoxDesigner Designer
        {
            get
            {
                // Requires Component to be sited in a container that is an IDesignerHost, and the
                // explicit cast throws if the host returns a designer that is not a
                // ComboBoxDesigner.
                return (ComboBoxDesigner)((IDesignerHost)Component.Site.Container).GetDesigner(Component);
            }
        }

        public override DesignerActionItemCollection GetSortedActionItems()
        {
            DesignerActionItemCollection items = new DesignerActionItemCollection();

            // The BoundMode checkbox appears in both modes so the user can switch either way.
            items.Add(new DesignerActionPropertyItem("BoundMode", "Use data bound items", "", "When selected, options to setup data binding are displayed"));

            var comboBox = Component as ComboBox;
            // A DataSource assigned after construction also selects bound mode and latches the
            // field.
            if (_boundMode || (comboBox != null && comboBox.DataSource != null))
            {
                //bound mode

                _boundMode = true;
                items.Add(new DesignerActionHeaderItem("Data Binding Mode", "Data"));
                items.Add(new DesignerActionPropertyItem("DataSource", "Data Source", "Data", "Fills the Items collection with this data source"));
                items.Add(new DesignerActionPropertyItem("DisplayMember", "Display Member", "Data", "This property from the data source is displayed in the list"));
                items.Add(new DesignerActionPropertyItem("ValueMember", "Value Member", "Data", "This property from the data source will be returned when the SelectedValue property is accessed"));
                items.Add(new DesignerActionPropertyItem("BoundSelectedValue", "Selected Value", "Data", "The property the SelectedValue is bound to"));
            }
            else
            {
                //unbound mode

                items.Add(new DesignerActionHeaderItem("Unbound Mode", "Data"));
                // DesignerActionMethodItem resolves the method by this name on the list, so it
                // must match InvokeItemsDialog exactly.
                items.Add(new DesignerActionMethodItem(this, "InvokeItemsDialog", "Edit items", "Data", "Opens the Items collection editor"));
            }

            return items;
        }

        public bool BoundMode
        {
            get
            {
                return Designer.BoundMode;
            }
            set
            {
                // Turning bound mode off first clears DataSource through its setter, which also
                // blanks DisplayMember and ValueMember.
                if(!value)
                {
                    DataSource = null;
                }

                // If there is no DataSource - give UI designers flexibility - allow Bound Mode switching.
                if (DataSource == null)
                {
                    // Switching on is ignored while a DataSource is set; switching off normally
                    // gets here because DataSource was just cleared.
                    Designer.BoundMode = value;
                }
                // Runs on every set, even when the mode did not change.
                RefreshPanelContent();                
            }
        }

        private void RefreshPanelContent()
        {
            // Designer is null only when the host has no designer for the component, since casting
            // null yields null.
            if (Designer != null)
            {
                Designer.RefreshPanelControl();
            }
        }

        /// <summary>
        /// The editor is named by an assembly-qualified string, so DataMemberFieldEditor is loaded
        /// from System.Design at run time to let the user pick a member of the data source.
        /// </summary>
        [Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", typeof(UITypeEditor))]
        public string DisplayMember
        {
            get
            {
                return ((ComboBox)Component).DisplayMember;
            }
            set
            {
                ComboBox comboBox = (ComboBox)Component;

                IDesignerHost host = GetService(typeof(IDesignerHost)) as IDesignerHost;
                IComponentChangeService service = GetService(typeof(IComponentChangeService)) as IComponentChangeService;

                PropertyDescriptor property = TypeDescriptor.GetProperties(comboBox)["DisplayMember"];

                if (host != null && service != null)
                {
                    // The transaction groups the changing notice, the assignment and the changed
                    // notice into one step; if the host or service is missing, the new value is
                    // dropped.
                    using (DesignerTransaction trans = host.CreateTransaction("DGV DataSource TX Name"))
                    {
                        service.OnComponentChanging(Component, property);
                        comboBox.DisplayMember = value;
                        service.OnComponentChanged(Component, property, null, null);
                        trans.Commit();
                    }
                }
            }
        }

        [Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", typeof(UITypeEditor))]
        public string ValueMember
        {
            get
            {
                return ((ComboBox)Component).ValueMember;
            }
            set
            {
                // Designer.Component is the same component as Component, so this setter behaves
                // like DisplayMember's.
                ComboBox comboBox = (ComboBox)Designer.Component;

                IDesignerHost host = GetService(typeof(IDesignerHost)) as IDesignerHost;
                IComponentChangeService service = GetService(typeof(IComponentChangeService)) as IComponentChangeService;

                PropertyDescriptor property = TypeDescriptor.GetProperties(comboBox)["ValueMember"];

                if (host != null && service != null)
                {
                    using (DesignerTransaction trans = host.CreateTransaction("DGV DataSource TX Name"))
                    {
                        service.OnComponentChanging(Component, property);
                        comboBox.ValueMember = value;
                        service.OnComponentChanged(Component, property, null, null);
                        trans.Commit();
                    }
                }
            }
        }


        /// <summary>
        /// Scans every binding and keeps the last one whose PropertyName is "SelectedValue";
        /// returns null when there is none.
        /// </summary>
        private Binding GetSelectedValueBinding()
        {
            Binding binding = null;

            ComboBox target = (ComboBox)Component;
            if (target.DataBindings != null)
            {
                foreach (Binding b in target.DataBindings)
                {
                    if (b.PropertyName == "SelectedValue")
                    {
                        binding = b;
                    }
                }
            }

            return binding;
        }

        private void SetSelectedValueBinding(object dataSource, string dataMember)
        {
            ComboBox target = (ComboBox)Component;

            IDesignerHost host = GetService(typeof(IDesignerHost)) as IDesignerHost;
            IComponentChangeService service = GetService(typeof(IComponentChangeService)) as IComponentChangeService;

            // The change is reported against the DataBindings property, because the binding
            // collection is what gets modified.
            PropertyDescriptor property = TypeDescriptor.GetProperties(target)["DataBindings"]; 

            if (host != null && service != null)
            {
                using (DesignerTransaction trans = host.CreateTransaction("TextBox DataSource RESX"))
                {
                    service.OnComponentChanging(Designer.Component, property);
                    Binding binding = GetSelectedValueBinding();

                    // Any existing SelectedValue binding is removed first, so a new one replaces
                    // it; a null dataSource or an empty dataMember therefore only removes it.
                    if (binding != null)
                    {
                        target.DataBindings.Remove(binding);
                    }

                    if (target.DataBindings != null && dataSource != null && !string.IsNullOrEmpty(dataMember))
                    {                        
                        target.DataBindings.Add("SelectedValue", dataSource, dataMember);                        
                    }

                    service.OnComponentChanged(Designer.Component, property, null, null);
                    trans.Commit();
                }
            }
        }

        [Editor("System.Windows.Forms.Design.DesignBindingEditor, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", typeof(UITypeEditor))]
        [TypeConverter("System.Windows.Forms.Design.DesignBindingConverter")]
        public object BoundSelectedValue
        {
            get
            {
                Binding selectedValueBinding = GetSelectedValueBinding();

                string dataMember;
                object dataSource;
                if (selectedValueBinding == null)
                {
                    dataMember = null;
                    dataSource = null;
                }
                else
                {
                    dataMember = selectedValueBinding.BindingMemberInfo.BindingMember;
                    dataSource = selectedValueBinding.DataSource;
                }

                // Find DesignBinding over its assembly
                string designBindingName = string.Format(CultureInfo.InvariantCulture, "System.Windows.Forms.Design.DesignBinding, {0}", typeof(DesignerActionList).Assembly.FullName);

                // The DesignBinding type is reached by name in the assembly that holds
                // DesignerActionList and built through its (object, string) constructor; when no
                // binding exists, both arguments are null.
                this._boundSelectedValue = TypeDescriptor.CreateInstance(null, Type.GetType(designBindingName), new Type[] { typeof(object), typeof(string) }, new object[] { dataSource, dataMember });

                return this._boundSelectedValue;
            }
            set
            {
                // A string typed into the grid goes through this property's
                // DesignBindingConverter, using an EditorServiceContext on the designer; this path
                // only stores the result and leaves DataBindings untouched.
                if (value is string)
                {
                    PropertyDescriptor property = TypeDescriptor.GetProperties(this)["BoundSelectedValue"];
                    this._boundSelectedValue = property.Converter.ConvertFrom(new EditorServiceContext(Designer), CultureInfo.InvariantCulture, value);
                }
                else
                {
                    this._boundSelectedValue = value;
                    if (value != null)
                    {
                        // DataSource and DataMember are read through TypeDescriptor because the
                        // DesignBinding type is not referenced directly; a null value is stored
                        // but leaves the existing binding in place.
                        object dataSource = TypeDescriptor.GetProperties(this._boundSelectedValue)["DataSource"].GetValue(this._boundSelectedValue);
                        string dataMember = (string)TypeDescriptor.GetProperties(this._boundSelectedValue)["DataMember"].GetValue(this._boundSelectedValue);

                        SetSelectedValueBinding(dataSource, dataMember);
                    }
                }
            }
        }

        [AttributeProvider(typeof(IListSource))]
        public object DataSource
        {
            get
            {
                return ((ComboBox)Component).DataSource;
            }
            set
            {
                ComboBox comboBox = (ComboBox)Component;

                IDesignerHost host = GetService(typeof(IDesignerHost)) as IDesignerHost;
                IComponentChangeService service = GetService(typeof(IComponentChangeService)) as IComponentChangeService;

                PropertyDescriptor property = TypeDescriptor.GetProperties(comboBox)["DataSource"];

                if (host != null && service != null)
                {
                    using (DesignerTransaction trans = host.CreateTransaction("DGV DataSource TX Name"))
                    {
                        service.OnComponentChanging(Component, property);
                        // Clearing the source also blanks DisplayMember and ValueMember, which
                        // name members of the removed source.
                        comboBox.DataSource = value;
                        if (value == null)
                        {
                            comboBox.DisplayMember = "";
                            comboBox.ValueMember = "";
                        }
                        service.OnComponentChanged(Component, property, null, null);
                        trans.Commit();
                        // Refreshes after the commit so the panel reflects the new source.
                        RefreshPanelContent();
                    }
                }
            }
        }

        public void InvokeItemsDialog()
        {
            // Opens the collection editor for the Items property through EditorServiceContext on
            // the designer.
            EditorServiceContext.EditValue(Designer, Component, "Items");
        }
    }
}

/*
 * Base design-time behavior for the grid controls. It passes mouse input to the header and scroll
 * bars of a selected grid, and adds string-typed virtual properties for each
 * SeparateEditableAttribute found on the component's properties. When the grid is removed from the
 * designer, it destroys the child components. Initialize subscribes to ComponentRemoving and
 * Dispose unsubscribes. The _passHitTest flag carries state from one GetHitTest call to the next.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.ComponentModel.Design;
using System.Windows.Forms.Design;

namespace Elegant.Ui.Grid.Design
{
    /// <summary>
    /// Provides an extension of ComponentDesigner functionality for GridControl.
    /// </summary>
    public class GridControlDesigner : ControlDesigner
    {
        /// <summary>
        /// Initialize sets the designer up for editing the specified Component.
        /// </summary>   
        public override void Initialize(IComponent component)
        {
            base.Initialize(component);

            IComponentChangeService componentChangeService =
                (IComponentChangeService)GetService(typeof(IComponentChangeService));
            // Without a change service no subscription is made, and the matching removal in
            // Dispose does nothing.
            if (componentChangeService != null)
                componentChangeService.ComponentRemoving +=
                    new ComponentEventHandler(ComponentChangeService_ComponentRemoving);
        }

        /// <summary>
        /// Set when a hit lands on the header or a scroll bar. The next call that misses all three
        /// still returns true once, and then clears the flag.
        /// </summary>
        bool _passHitTest = false;

        /// <summary>
        /// The GetHitTest method returns whether or not the point is contained 
        /// within the clickable portion of the control.
        /// </summary>
        protected override bool GetHitTest(Point point)
        {
            GridControlBase gridControlBase = Control as GridControlBase;
            if (gridControlBase == null)
                return base.GetHitTest(point);

            ISelectionService selService = (ISelectionService)GetService(typeof(ISelectionService));
            if (!selService.GetComponentSelected(gridControlBase))
                return base.GetHitTest(point);

            Rectangle headerRect = gridControlBase.Header.Bounds;
            if (headerRect.Contains(Control.PointToClient(point)))
            {
                this._passHitTest = true;
                return true;
            }

            Rectangle horzScrollRect = gridControlBase.HorizontalScrollBar.Bounds;
            if (horzScrollRect.Contains(Control.PointToClient(point)))
            {
                this._passHitTest = true;
                return true;
            }

            Rectangle vertScrollRect = gridControlBase.VerticalScrollBar.Bounds;
            if (vertScrollRect.Contains(Control.PointToClient(point)))
            {
                this._passHitTest = true;
                return true;
            }

            // A point outside the header and scroll bars right after a hit on them is still passed
            // to the control once.
            if (this._passHitTest)
            {
                this._passHitTest = false;
                return true;
            }

            return base.GetHitTest(point);
        }

        /// <summary>
        /// Adjusts the set of properties the component will expose through a TypeDescriptor.
        /// </summary>
        protected override void PreFilterProperties(IDictionary properties)
        {
            base.PreFilterProperties(properties);

            if (this.Component == null)
                return;

            // Keyed by virtual property name. When several properties share a name, the first
            // attribute found wins.
            Hashtable virtualProperties = new Hashtable();

            PropertyDescriptorCollection props = TypeDescriptor.GetProperties(this.Component.GetType());
            for (int i = 0; i < props.Count; i++)
            {
                PropertyDescriptor property = props[i];
                for (int j = 0; j < property.Attributes.Count; j++)
                {
                    SeparateEditableAttribute attr =
                        property.Attributes[j] as SeparateEditableAttribute;
                    if (attr != null)
                    {
                        string virtualPropertyName = attr.VirtualPropertyName;
                        // Attributes with a null or empty virtual name add no property.
                        if (virtualPropertyName != null && virtualPropertyName.Length > 0)
                        {
                            if (!virtualProperties.Contains(virtualPropertyName))
                                virtualProperties.Add(virtualPropertyName, attr);
                        }
                    }
                }
            }

            foreach (DictionaryEntry virtualProperty in virtualProperties)
            {
                SeparateEditableAttribute attr =
                    ((SeparateEditableAttribute)(virtualProperty.Value));

                // Each virtual name becomes a string property in the attribute's category, edited
                // by SeparateEditablePropertiesTypeEditor and wrapped together with its attribute.
                // It replaces any existing entry with that name.
                properties[attr.VirtualPropertyName] = new SeparateEditableVirtualPropertyDescriptor(
                    TypeDescriptor.CreateProperty(
                    this.Component.GetType(),
                    attr.VirtualPropertyName,
                    typeof(string),
                    new Attribute[] {
                        new CategoryAttribute(attr.CategoryName),
                        new EditorAttribute(
                            typeof(SeparateEditablePropertiesTypeEditor),
                            typeof(System.Drawing.Design.UITypeEditor)) }),
                        attr);
            }
        }

        /// <summary>
        /// Raised for every component removed in the designer, so anything other than a grid is
        /// ignored. The grid's sort rules, column cell styles, columns, grid cell styles and button
        /// styles are destroyed. Items with no Site are not designer components and are skipped.
        /// </summary>
        private void ComponentChangeService_ComponentRemoving(object sender, ComponentEventArgs e)
        {
            GridControlBase gridControlBase = e.Component as GridControlBase;
            if (gridControlBase == null)
                return;

            IDesignerHost host = (IDesignerHost)GetService(typeof(IDesignerHost));
            if (host == null)
                return;

            foreach (SortRule sortRule in gridControlBase.SortRules)
            {
                if (sortRule.Site != null)
                    host.DestroyComponent(sortRule);
            }

            foreach (Column column in gridControlBase.Columns)
            {
                // A column's own cell styles are destroyed before the column itself.
                foreach (CellStyle cellStyle in column.CellStyles)
                {
                    if (cellStyle.Site != null)
                        host.DestroyComponent(cellStyle);
                }
                if (column.Site != null)
                    host.DestroyComponent(column);
            }

            foreach (CellStyle cellStyle in gridControlBase.CellStyles)
            {
                if (cellStyle.Site != null)
                    host.DestroyComponent(cellStyle);
            }

            foreach (CellButtonStyle cellButtonStyle in gridControlBase.CellButtonStyles)
            {
                if (cellButtonStyle.Site != null)
                    host.DestroyComponent(cellButtonStyle);
            }
        }

        /// <summary>
        /// This method is cleaing things up.
        /// </summary>      
        protected override void Dispose(bool disposing)
        {
            // Removing a new delegate detaches the earlier subscription, because delegates bound
            // to the same method and target compare equal.
            base.Dispose(disposing);

            if (disposing)
            {
                IComponentChangeService componentChangeService =
                    (IComponentChangeService)GetService(typeof(IComponentChangeService));
                if (componentChangeService != null)
                    componentChangeService.ComponentRemoving -=
                        new ComponentEventHandler(ComponentChangeService_ComponentRemoving);
            }
        }
    }
}

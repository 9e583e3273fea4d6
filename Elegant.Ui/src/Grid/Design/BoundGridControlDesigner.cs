/*
 * Adds a designer verb that rebuilds a bound grid's columns from its data source, and widens
 * design-time mouse handling to the group-by box. The verb handler resolves the underlying list to
 * a DataTable, either directly or through a DataView, and asks for confirmation when columns
 * already exist. It then works inside a designer transaction, wrapped in change notifications: it
 * destroys the existing column components and creates one Column per DataColumn, each with a
 * unique name and a cell type chosen from the column's data type. Hit testing defers to the base
 * grid designer unless the grid is selected and the point lies in the group-by box.
 */
using System;
using System.Collections;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace Elegant.Ui.Grid.Design
{
    /// <summary>
    /// Provides an extension of ComponentDesigner functionality for BoundGridControl.
    /// </summary>
    public class BoundGridControlDesigner : GridControlDesigner
    {
        /// <summary>
        /// Verb collection built on the first read of Verbs and cached afterwards.
        /// </summary>
        private DesignerVerbCollection _Verbs = null;

        public override DesignerVerbCollection Verbs
        {
            get
            {
                // Built once, so repeated reads return the same collection and the verb is not
                // appended twice.
                if (this._Verbs == null)
                {
                    // The base collection is reused when present, so the new verb sits after any
                    // inherited verbs.
                    DesignerVerbCollection verbs = base.Verbs;
                    if (verbs != null)
                        this._Verbs = verbs;
                    else
                        this._Verbs = new DesignerVerbCollection();

                    this._Verbs.Add(new DesignerVerb(
                        "Retrieve columns from data source",
                        OnRetrieveColumnsFromDataSource));
                }
                return this._Verbs;
            }
        }

        /// <summary>
        /// Returning true lets the control itself receive the mouse at design time. This happens
        /// only for a selected grid, so a click on an unselected grid still selects it.
        /// </summary>
        protected override bool GetHitTest(Point point)
        {
            BoundGridControl boundGridControl = Control as BoundGridControl;
            if (boundGridControl == null)
                return base.GetHitTest(point);

            ISelectionService selService = (ISelectionService)GetService(typeof(ISelectionService));
            if (!selService.GetComponentSelected(boundGridControl))
                return base.GetHitTest(point);

            Rectangle groupByBoxRect = boundGridControl.GroupByBoxControl.Bounds;
            // The incoming point is in screen coordinates. It is converted to client coordinates
            // before being compared with the child control's bounds.
            if (groupByBoxRect.Contains(Control.PointToClient(point)))
                return true;

            return base.GetHitTest(point);
        }

        /// <summary>
        /// Verb handler that replaces every column of the grid with columns generated from the data
        /// source's DataTable, as one undoable designer operation.
        /// </summary>
        private void OnRetrieveColumnsFromDataSource(object sender, EventArgs e)
        {
            BoundGridControl boundGridControl = (BoundGridControl)Control;
            IServiceProvider serviceProvider = boundGridControl.Site;
            IUIService uis = (IUIService)serviceProvider.GetService(typeof(IUIService));

            // A null list means DataSource or DataMember does not resolve to data, so the user is
            // told and nothing changes.
            IList list = boundGridControl.DataBindingManager.DataSourceUnderlyingList;
            if (list == null)
            {
                Ui.MessageBox.Show(uis.GetDialogOwnerWindow(),
                    "Cannot retrieve columns from data source " +
                    "while DataSource and/or DataMember aren't set correctly.");
                return; // Datasource doesn't contain data
            }

            if (list != null)
            {
                DataTable dt = null;
                // A DataView yields its Table and a DataTable is used as is. Any other IList
                // leaves dt null and ends at the message in the else branch.
                if (list is DataView)
                    dt = ((DataView)list).Table;
                if (list is DataTable)
                    dt = list as DataTable;

                if (dt != null)
                {
                    DataColumnCollection dcc = dt.Columns;
                    // A table with no columns returns silently and leaves the existing grid
                    // columns untouched.
                    if (dcc.Count == 0)
                        return; // No columns in the Datasource

                    ColumnCollection cc = boundGridControl.Columns;

                    //
                    // if some columns already defined, ask user to
                    // confirm from replacing all columns
                    //
                    if (cc.Count > 0)
                    {
                        // Button2 makes No the default, so pressing Enter keeps the current
                        // columns.
                        DialogResult dr = Ui.MessageBox.Show(uis.GetDialogOwnerWindow(),
                            "Retrieving columns from data source will cause clearing " +
                            "all previous BoundColumns content. Do you want to continue?",
                            "Confirmation",
                            MessageBoxButtons.YesNo,
                            MessageBoxIcon.Exclamation,
                            MessageBoxDefaultButton.Button2);
                        if (dr == DialogResult.No)
                            return;
                    }

                    // Declared outside the try blocks so the finally clauses can reach them.
                    IComponentChangeService cs = null;
                    DesignerTransaction tran = null;
                    try
                    {
                        // adjust designer
                        if (serviceProvider != null)
                        {
                            IDesignerHost host =
                                (IDesignerHost)serviceProvider.GetService(typeof(IDesignerHost));
                            // The transaction groups every destroy and create below into a single
                            // undo unit.
                            tran = host.CreateTransaction("RetrieveColumnsFromDataSource");

                            cs = (IComponentChangeService)serviceProvider.GetService(typeof(IComponentChangeService));
                            if (cs != null)
                            {
                                try
                                {
                                    // Change notification is raised before any column is touched.
                                    // A canceled checkout returns here before anything is
                                    // modified, and the outer finally still commits the open
                                    // transaction.
                                    cs.OnComponentChanging(boundGridControl, null);
                                }
                                catch (CheckoutException coEx)
                                {
                                    if (coEx == CheckoutException.Canceled)
                                        return;

                                    throw coEx;
                                }
                            }
                        }

                        try
                        {
                            IDesignerHost host =
                                (IDesignerHost)serviceProvider.GetService(typeof(IDesignerHost));
                            INameCreationService ncs =
                                (INameCreationService)serviceProvider.GetService(
                                    typeof(INameCreationService));

                            //
                            // Clear all previous columns
                            //
                            for (int i = 0; i < cc.Count; i++)
                                host.DestroyComponent(cc[i]);
                            // The old column components are destroyed in the designer container
                            // first, so they are no longer serialized. Then the collection is
                            // cleared inside BeginUpdate to hold off grid updates.
                            boundGridControl.BeginUpdate();
                            cc.Clear();

                            string dataPropertyName;
                            string columnName;
                            string candidateColumnName;
                            int nameIndex;

                            // One grid column is produced for each DataColumn, in the table's
                            // column order.
                            for (int i = 0; i < dcc.Count; i++)
                            {
                                dataPropertyName = dcc[i].ColumnName;
                                // The data column name plus "Column" is the first candidate, e.g.
                                // "Price" gives "PriceColumn".
                                columnName = dataPropertyName + "Column";

                                nameIndex = 0;
                                // Suffixes are tried in turn: "PriceColumn", then "PriceColumn1",
                                // "PriceColumn2" and so on. The first name the name service
                                // accepts is used. If a candidate is rejected but no component in
                                // the container holds that name, a generated name from CreateName
                                // is used instead. The suffix grows only while a component with
                                // the candidate name exists.
                                while (true)
                                {
                                    candidateColumnName = columnName;
                                    if (nameIndex > 0)
                                        candidateColumnName += nameIndex.ToString();
                                    if (ncs.IsValidName(candidateColumnName))
                                    {
                                        columnName = candidateColumnName;
                                        break;
                                    }
                                    if (host.Container.Components[candidateColumnName] == null)
                                    {
                                        columnName = ncs.CreateName(host.Container, typeof(Column));
                                        break;
                                    }
                                    nameIndex++;
                                }

                                // Creating the column through the host sites it in the container,
                                // so it appears in the designer and is serialized.
                                Column column = (Column)host.CreateComponent(
                                    typeof(Column), columnName);
                                column.DataPropertyName = dataPropertyName;
                                // The cell type is derived from the DataColumn's .NET type, and
                                // the header shows the data property name.
                                column.CellType = CellsManager.GetCellTypeByDataType(
                                    dcc[i].DataType);
                                column.HeaderText = column.DataPropertyName;
                                cc.Add(column);
                            }
                        }
                        finally
                        {
                            // EndUpdate pairs with BeginUpdate, and OnComponentChanged pairs with
                            // the earlier OnComponentChanging. Both run even if column creation
                            // throws.
                            boundGridControl.EndUpdate();
                            cs.OnComponentChanged(boundGridControl, null, null, null);
                        }
                    }
                    finally
                    {
                        // The transaction is committed and the grid repainted only when a
                        // transaction was opened, which requires a site.
                        if (tran != null)
                        {
                            tran.Commit();
                            boundGridControl.Refresh();
                        }
                    }
                }
                else
                {
                    // Reached when the list is neither a DataView nor a DataTable.
                    Ui.MessageBox.Show(uis.GetDialogOwnerWindow(),
                        "Cannot retrieve columns from data source " +
                        "while the data source doesn't provide DataTable object.");

                }
            }
        }
    }
}

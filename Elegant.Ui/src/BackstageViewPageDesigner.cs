/*
 * Design-time support for a backstage page. It offers verbs that dock a new panel at the page's
 * left or right edge, and it forwards the button, page, separator and show/hide verbs to the
 * designer of the page's owning backstage view. The two panel verbs are built once and kept in
 * fields, so their Enabled flags persist between reads. UpdateVerbs recomputes those flags by
 * scanning the page's children for a panel docked left or right. To keep the flags current,
 * Initialize subscribes to the page's ControlAdded and ControlRemoved events and to DockChanged on
 * every child, and Dispose removes each of those subscriptions.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.Windows.Forms;

namespace Elegant.Ui
{
    /// <summary>
    /// Provides custom design-time behavior for the <see cref="BackstageViewPage" /> component.
    /// </summary>
    public class BackstageViewPageDesigner : PanelDesigner
    {
        /// <summary>
        /// These two verbs are created in the constructor and the same instances are returned by
        /// every Verbs read, so the Enabled state that UpdateVerbs sets carries over. The
        /// forwarding verbs, by contrast, are rebuilt on each read.
        /// </summary>
        private readonly DesignerVerb _addLeftPanelVerb;
        private readonly DesignerVerb _addRightPanelVerb;

        internal const string AddRightPanelVerbText = "Add Right Panel";
        internal const string AddLeftPanelVerbText = "Add Left Panel";

        /// <summary>
        /// Initializes a new instance of the <see cref="BackstageViewPageDesigner" /> class.
        /// </summary>
        public BackstageViewPageDesigner()
        {
            // Build designer verbs
            _addRightPanelVerb = new DesignerVerb(AddRightPanelVerbText, AddRightPanel);
            _addLeftPanelVerb = new DesignerVerb(AddLeftPanelVerbText, AddLeftPanel);
        }

        /// <summary>
        /// Initializes the designer with the specified component.
        /// </summary>
        /// <param name="component">The <see cref="T:IComponent" /> to associate with the designer.</param>
        public override void Initialize(System.ComponentModel.IComponent component)
        {
            base.Initialize(component);
            // Children added after this point are hooked by the ControlAdded handler. Their
            // removal unhooks them again and refreshes the verbs.
            BackstageViewPage.ControlAdded += BackstageViewPage_ControlAdded;
            BackstageViewPage.ControlRemoved += BackstageViewPage_ControlRemoved;
            // Children that already exist never raise ControlAdded for this designer, so they get
            // their DockChanged hook here.
            foreach (System.Windows.Forms.Control control in BackstageViewPage.Controls)
            {
                control.DockChanged += Child_DockChanged;
            }

            // Sets the starting Enabled state. For example, a page loaded with a left-docked panel
            // starts with Add Left Panel disabled.
            UpdateVerbs();
        }

        /// <summary>
        /// Releases the unmanaged resources used by the <see cref="T:System.ComponentModel.Design.ComponentDesigner" /> and optionally releases the managed resources.
        /// </summary>
        /// <param name="disposing">true to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                BackstageViewPage.ControlAdded -= BackstageViewPage_ControlAdded;
                BackstageViewPage.ControlRemoved -= BackstageViewPage_ControlRemoved;
                // Mirrors Initialize. Children removed earlier were already unhooked in
                // ControlRemoved, so only the current children still hold a subscription.
                foreach (System.Windows.Forms.Control control in BackstageViewPage.Controls)
                {
                    control.DockChanged -= Child_DockChanged;
                }
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// List of <see cref="T:System.ComponentModel.Design.DesignerVerb" /> objects that are currently in this <see cref="T:ControlDesigner" />.
        /// </summary>
        public override DesignerVerbCollection Verbs
        {
            get
            {
                return new DesignerVerbCollection
                           {
                               _addLeftPanelVerb,
                               _addRightPanelVerb,
                               new DesignerVerb(BackstageViewDesigner.AddButtonVerbText, AddButton),
                               new DesignerVerb(BackstageViewDesigner.AddPageVerbText, AddPage),
                               new DesignerVerb(BackstageViewDesigner.AddSeparatorVerbText, AddSeparator),
                               new DesignerVerb(BackstageViewDesigner.ShowHideBackstageViewText, ShowHideBackstageView)
                           };
            }
        }

        /// <summary>
        /// Gets designer control.
        /// </summary>
        /// <value>
        /// Designer control.
        /// </value>
        public BackstageViewPage BackstageViewPage
        {
            get
            {
                return (BackstageViewPage)Control;
            }
        }

        /// <summary>
        /// Returns null when the page has no owning view or the view's designer is not a
        /// BackstageViewDesigner. The forwarding verb handlers then do nothing.
        /// </summary>
        private BackstageViewDesigner GetBackstageViewDesigner()
        {
            BackstageView backstageView = BackstageViewPage.BackstageView;
            if (backstageView != null)
            {
                return DesignerHost.GetDesigner(backstageView) as BackstageViewDesigner;
            }

            return null;
        }

        private void AddLeftPanel(object sender, EventArgs e)
        {
            AddPanel(DockStyle.Left);
        }

        private void AddRightPanel(object sender, EventArgs e)
        {
            AddPanel(DockStyle.Right);
        }

        private void ShowHideBackstageView(object sender, EventArgs e)
        {
            BackstageViewDesigner designer = GetBackstageViewDesigner();
            if (designer != null)
            {
                designer.ShowHideBackstageView();
            }
        }

        private void AddPanel(DockStyle dockStyle)
        {
            // Creating the panel through the designer host sites it in the design container, so it
            // gets a name and becomes part of the designed form.
            BackstageViewPanel panel = (BackstageViewPanel)DesignerHost.CreateComponent(typeof(BackstageViewPanel));
            // The width is a quarter of the page, raised to at least 50. A 400-pixel page gives
            // 100; a 160-pixel page gives 40, which is then raised to 50.
            panel.Width = BackstageViewPage.Width / 4; // Set default panel width
            panel.Dock = dockStyle;

            // Enforce minimum panel width
            if (panel.Width < 50)
            {
                panel.Width = 50;
            }

            // Adding the panel raises ControlAdded, which hooks DockChanged and calls UpdateVerbs,
            // so the verb for this side becomes disabled.
            BackstageViewPage.Controls.Add(panel);
            // Moves the panel to the front of the z-order. WinForms lays out front controls after
            // the other docked children, so the new panel sits inside any existing docked
            // controls.
            panel.BringToFront();
        }

        private void AddPage(object sender, EventArgs e)
        {
            BackstageViewDesigner designer = GetBackstageViewDesigner();
            if (designer != null)
            {
                designer.AddPage();
            }
        }

        private void AddButton(object sender, EventArgs e)
        {
            BackstageViewDesigner designer = GetBackstageViewDesigner();
            if (designer != null)
            {
                designer.AddButton();
            }
        }

        private void AddSeparator(object sender, EventArgs e)
        {
            BackstageViewDesigner designer = GetBackstageViewDesigner();
            if (designer != null)
            {
                designer.AddSeparator();
            }
        }

        private void BackstageViewPage_ControlAdded(object sender, ControlEventArgs e)
        {
            e.Control.DockChanged += Child_DockChanged;
            UpdateVerbs();
        }

        private void BackstageViewPage_ControlRemoved(object sender, ControlEventArgs e)
        {
            e.Control.DockChanged -= Child_DockChanged;
            UpdateVerbs();
        }

        private void Child_DockChanged(object sender, EventArgs e)
        {
            UpdateVerbs();
        }

        private void UpdateVerbs()
        {
            // Both verbs start enabled. Only a BackstageViewPanel docked Left or Right disables
            // its side; other controls and other dock styles are ignored.
            bool canAddLeftPanel = true;
            bool canAddRightPanel = true;

            // Check for left or right panel
            foreach (System.Windows.Forms.Control control in BackstageViewPage.Controls)
            {
                BackstageViewPanel panel = control as BackstageViewPanel;
                if (panel != null)
                {
                    if (panel.Dock == DockStyle.Left)
                    {
                        canAddLeftPanel = false;
                    }
                    else if (panel.Dock == DockStyle.Right)
                    {
                        canAddRightPanel = false;
                    }
                }
            }

            // Update verbs enabled property
            _addLeftPanelVerb.Enabled = canAddLeftPanel;
            // These are the same verb objects that Verbs returns, so the new state shows the next
            // time the verb list is read.
            _addRightPanelVerb.Enabled = canAddRightPanel;
        }
    }
}

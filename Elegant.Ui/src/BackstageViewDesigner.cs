using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Windows.Forms;

namespace Elegant.Ui
{
    /// <summary>
    /// Provides custom design-time behavior for the <see cref="BackstageView" /> component.
    /// </summary>
    public class BackstageViewDesigner : ScrollableControlDesigner
    {
        /// <summary>
        /// Set while the view destroys its own items, so the ComponentRemoving events raised for
        /// those items return early instead of editing Items mid-enumeration.
        /// </summary>
        private bool _lockComponentRemovingHandling;
        private DesignerVerb _showBackstageViewVerb;

        internal const string AddButtonVerbText = "Add Button";
        internal const string AddPageVerbText = "Add Page";
        internal const string AddSeparatorVerbText = "Add Separator";
        internal const string ShowHideBackstageViewText = "Show/Hide Backstage View";

        /// <summary>
        /// Initializes a newly created component.
        /// </summary>
        /// <param name="defaultValues">A dictionary of default values for the new component, keyed on major type.</param>
        public override void InitializeNewComponent(IDictionary defaultValues)
        {
            // Runs only for a newly created component, after Initialize, so it overrides the
            // hidden state set there.
            base.InitializeNewComponent(defaultValues);

            // Initialize backstage view.
            BackstageView.InitializeBackstageView(BackstageView, DesignerHost);
            BackstageView.Dock = DockStyle.Fill;

            // Show backstage view by default.
            BackstageView.Visible = true;
        }

        /// <summary>
        /// Initializes the designer with the specified component.
        /// </summary>
        /// <param name="component">The <see cref="T:IComponent" /> to associate with the designer.</param>
        public override void Initialize(IComponent component)
        {
            base.Initialize(component);
            // Hidden whenever the designer attaches, for example when a form is reopened. Only a
            // freshly dropped view is then made visible by InitializeNewComponent.
            BackstageView.Visible = false;
            BackstageView.CurrentPageChanged += BackstageView_CurrentPageChanged;
            BackstageView.NavigationBar.MouseDown += NavigationBar_MouseDown;

            // Perhaps we don't have internal infrastructure yet.
            if (BackstageView.DesignerAddNewButtonButton != null)
            {
                BackstageView.DesignerAddNewButtonButton.Click += AddButton;
            }

            if (BackstageView.DesignerAddNewPageButton != null)
            {
                BackstageView.DesignerAddNewPageButton.Click += AddPage;
            }

            if (BackstageView.DesignerAddNewSeparatorButton != null)
            {
                BackstageView.DesignerAddNewSeparatorButton.Click += AddSeparator;
            }

            // These subscriptions are on a host service that outlives this designer, so Dispose
            // must remove them.
            ComponentChangeService.ComponentRemoving += ComponentChangeService_ComponentRemoving;
            ComponentChangeService.ComponentRename += ComponentChangeService_ComponentRename;
            // The menu-service verb text includes the component name, so it is rebuilt on rename.
            UpdateShowBackstageViewVerbText();
        }

        /// <summary>
        /// Releases the unmanaged resources used by the <see cref="T:System.ComponentModel.Design.ComponentDesigner" /> and optionally releases the managed resources.
        /// </summary>
        /// <param name="disposing">true to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                BackstageView.CurrentPageChanged -= BackstageView_CurrentPageChanged;
                BackstageView.NavigationBar.MouseDown -= NavigationBar_MouseDown;

                // Perhaps we don't have internal infrastructure yet.
                if (BackstageView.DesignerAddNewButtonButton != null)
                {
                    BackstageView.DesignerAddNewButtonButton.Click -= AddButton;
                }

                if (BackstageView.DesignerAddNewPageButton != null)
                {
                    BackstageView.DesignerAddNewPageButton.Click -= AddPage;
                }

                if (BackstageView.DesignerAddNewSeparatorButton != null)
                {
                    BackstageView.DesignerAddNewSeparatorButton.Click -= AddSeparator;
                }

                ComponentChangeService.ComponentRemoving -= ComponentChangeService_ComponentRemoving;
                ComponentChangeService.ComponentRename -= ComponentChangeService_ComponentRename;
            }

            base.Dispose(disposing);
        }

        private void NavigationBar_MouseDown(object sender, MouseEventArgs e)
        {
            BackstageViewNavigationBar navigationBar = sender as BackstageViewNavigationBar;
            if (navigationBar == null)
            {
                return;
            }

            // Only a click on empty navigation bar area selects the view itself. Clicks on child
            // items are left to the items.
            if (navigationBar.GetChildAtPoint(e.Location) == null)
            {
                SelectionService.SetSelectedComponents(new[] { BackstageView });
            }
        }

        /// <summary>
        /// This property should return true if the designer can be parented to the 
        /// parent designer specified by the parentDesigner argument; otherwise, false.
        /// </summary>
        /// <param name="parentDesigner">The designer to test parenting against.</param>
        public override bool CanBeParentedTo(IDesigner parentDesigner)
        {
            // The view may be placed only directly on a Form.
            return parentDesigner.Component is Form;
        }

        private void UpdateShowBackstageViewVerbText()
        {
            if (_showBackstageViewVerb != null)
            {
                // The old verb must be removed first, or the menu keeps a stale "Show/Hide" entry
                // carrying the old name.
                MenuService.RemoveVerb(_showBackstageViewVerb);
            }

            _showBackstageViewVerb = new DesignerVerb("Show/Hide " + BackstageView.Name, ShowHideBackstageView);
            MenuService.AddVerb(_showBackstageViewVerb);
        }

        private void ComponentChangeService_ComponentRemoving(object sender, ComponentEventArgs e)
        {
            if (BackstageView == null)
            {
                return;
            }

            if (_lockComponentRemovingHandling)
            {
                return;
            }

            // Handle component removing for self-removed components.
            System.Windows.Forms.Control control = e.Component as System.Windows.Forms.Control;
            // A single item deleted on its own is removed from Items. The changing/changed pair
            // lets serialization and undo record the edit.
            if (control != null && BackstageView.Items.Contains(control))
            {
                ComponentChangeService.OnComponentChanging(BackstageView, null);
                BackstageView.Items.Remove(control);
                ComponentChangeService.OnComponentChanged(BackstageView, null, null, null);
                return;
            }

            // Deleting the view itself destroys all of its items as well.
            if (e.Component == BackstageView)
            {
                _lockComponentRemovingHandling = true;
                try
                {
                    // Handle component removing for self-removed components.
                    foreach (System.Windows.Forms.Control item in BackstageView.Items)
                    {
                        // Each DestroyComponent raises ComponentRemoving again. The lock makes
                        // those nested calls return before touching Items.
                        DesignerHost.DestroyComponent(item);
                    }
                }
                finally
                {
                    _lockComponentRemovingHandling = false;
                }

                // The verb is dropped so the menu does not keep a command for a deleted view.
                if (_showBackstageViewVerb != null)
                {
                    MenuService.RemoveVerb(_showBackstageViewVerb);
                    _showBackstageViewVerb = null;
                }
            }
        }

        private void ComponentChangeService_ComponentRename(object sender, ComponentRenameEventArgs e)
        {
            if (e.Component != BackstageView)
            {
                return;
            }

            UpdateShowBackstageViewVerbText();
        }

        /// <summary>
        /// List of <see cref="P:System.ComponentModel.Design.DesignerVerb" /> objects that are currently in this <see cref="T:ControlDesigner" />.
        /// </summary>
        public override DesignerVerbCollection Verbs
        {
            get
            {
                // A new collection is built on every get. Unlike the menu-service verb, these
                // carry fixed text rather than the view's name.
                return
                    new DesignerVerbCollection
                        {
                            new DesignerVerb(AddButtonVerbText, AddButton),
                            new DesignerVerb(AddPageVerbText, AddPage),
                            new DesignerVerb(AddSeparatorVerbText, AddSeparator),
                            new DesignerVerb(ShowHideBackstageViewText, ShowHideBackstageView)
                        };
            }
        }

        private void ShowHideBackstageView(object sender, EventArgs e)
        {
            ShowHideBackstageView();
        }

        internal void ShowHideBackstageView()
        {
            if (BackstageView.Visible)
            {
                HideBackstageView();
            }
            else
            {
                ShowBackstageView();
            }
        }

        internal void ShowBackstageView()
        {
            BackstageView.ShowInDesignMode();
        }

        internal void HideBackstageView()
        {
            BackstageView.HideInDesignMode();

            // Remove the designer action UI after the backstage view is hidden.
            DesignerActionUIService designerActionUIService = (DesignerActionUIService)GetService(typeof(DesignerActionUIService));
            designerActionUIService.HideUI(Component);
        }

        /// <summary>
        /// Gets designer control.
        /// </summary>
        /// <value>
        /// Designer control.
        /// </value>
        public BackstageView BackstageView
        {
            get
            {
                return (BackstageView)Control;
            }
        }

        private void AddPage(object sender, EventArgs e)
        {
            AddPage();
        }

        internal void AddPage()
        {
            // Make sure that we are in design mode.
            ShowBackstageView();
            AddItem<BackstageViewPage>();
        }

        private void AddButton(object sender, EventArgs e)
        {
            AddButton();
        }

        internal void AddButton()
        {
            // Make sure that we are in design mode.
            ShowBackstageView();
            AddItem<BackstageViewButton>();
        }

        private void AddSeparator(object sender, EventArgs e)
        {
            AddSeparator();
        }

        internal void AddSeparator()
        {
            // Make sure that we are in design mode.
            ShowBackstageView();
            AddItem<BackstageViewSeparator>();
        }

        private void BackstageView_CurrentPageChanged(object sender, EventArgs e)
        {
            if (BackstageView.CurrentPage != null)
            {
                // Switching pages moves the designer selection to the new page, so its properties
                // and verbs are shown.
                SelectionService.SetSelectedComponents(new[] { BackstageView.CurrentPage });
            }
        }

        private void AddItem<T>()
            where T : System.Windows.Forms.Control
        {
            // CreateComponent sites the item and assigns a unique name, which is then copied into
            // the caption.
            T item = (T)DesignerHost.CreateComponent(typeof(T));
            item.Text = item.Name;
            // The changing/changed pair around the Items edit lets undo and code serialization
            // record the new item.
            ComponentChangeService.OnComponentChanging(BackstageView, null);
            BackstageView.Items.Add(item);
            ComponentChangeService.OnComponentChanged(BackstageView, null, null, null);
        }

        /// <summary>
        /// Indicates whether the specified point is hit test in the design-time environment.
        /// </summary>
        /// <param name="point">Point to check.</param>
        /// <returns>
        /// <b>True</b> if the point is hit test; otherwise, <b>false</b>.
        /// </returns>
        protected override bool GetHitTest(Point point)
        {
            // Clicks on the navigation bar go to the control, so items can be picked at design
            // time. While the right button is down they do not, so the designer's context menu
            // still opens.
            if (BackstageView.RectangleToScreen(BackstageView.NavigationBar.Bounds).Contains(point) && !Elegant.Ui.Control.IsKeyPressed(Keys.RButton))
            {
                return true;
            }

            // The close button may not exist yet. When it does, it also receives clicks.
            if (BackstageView.DesignerCloseButton != null)
            {
                if (BackstageView.RectangleToScreen(BackstageView.DesignerCloseButton.Bounds).Contains(point))
                {
                    return true;
                }
            }

            // Everywhere else the mouse is handled by the designer.
            return base.GetHitTest(point);
        }
    }
}

/*
 * Designer for the Ribbon control. It offers verbs to add tabs, groups and contextual tab groups,
 * and to edit the Quick Access Toolbar lists. It keeps the designer selection and the Ribbon's
 * current tab page in step in both directions, using _currentTabChanging to stop the two handlers
 * from re-triggering each other. It also removes tab pages, contextual groups and the backstage
 * view from the Ribbon when those components are deleted, and destroys the contextual groups when
 * the Ribbon itself is deleted. Other designers and the toolbox item call AddTab, AddGroup and
 * AddContextualTabGroup.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using System.Drawing;
using System.Collections.Generic;

namespace Elegant.Ui
{
	public class RibbonDesigner : ControlDesigner
	{
		private Ribbon _ribbon;

		public override DesignerVerbCollection Verbs
		{
			get
			{
				return new DesignerVerbCollection(new[] { 
					new DesignerVerb("Add Tab", AddTabHandler),
					new DesignerVerb("Add Group", AddGroupHandler),
					new DesignerVerb("Add Contextual Tab Group", AddContextualTabGroupHandler),
					new DesignerVerb("Select Quick Access Toolbar Controls", SelectQatControlsHandler),
					new DesignerVerb("Select Frequently Added to Quick Access Toolbar Controls", SelectFrequentlyAddedToQatControlsHandler)
				});
			}
		}

		private void AddTabHandler(Object sender, EventArgs e)
		{
			AddTab(null);
		}

		/// <summary>
		/// A null group adds the tab to the Ribbon's own pages; otherwise it goes into that
		/// contextual group, which is then the component reported as changing.
		/// </summary>
		internal void AddTab(RibbonContextualTabGroup contextualGroup)
		{
			RibbonTabPage tab = (RibbonTabPage)DesignerHost.CreateComponent(typeof(RibbonTabPage));
			ComponentChangeService.OnComponentChanging((object)contextualGroup ?? Control, null);
			if (contextualGroup == null)
			{
				Ribbon.TabPages.Add(tab);
			}
			else
			{
				contextualGroup.TabPages.Add(tab);
			}
			// The tab's caption starts as the unique name the designer host gave it.
			tab.Text = tab.Name;
			ComponentChangeService.OnComponentChanged((object)contextualGroup ?? Control, null, null, null);
			// Selecting the new tab also makes it current through
			// SelectionService_SelectionChanged when it is one of the Ribbon's own pages.
			SelectionService.SetSelectedComponents(new Component[] { tab });
		}

		private void AddGroupHandler(Object sender, EventArgs e)
		{
			AddGroup();
		}

		private void AddContextualTabGroupHandler(Object sender, EventArgs e)
		{
			AddContextualTabGroup();
		}

		/// <summary>
		/// Creates a contextual group with the least used colour and a first tab, adds it to the
		/// Ribbon and returns it; the collection editor uses the returned group as its new item.
		/// </summary>
		internal RibbonContextualTabGroup AddContextualTabGroup()
		{
			var contextualTabGroup = (RibbonContextualTabGroup)DesignerHost.CreateComponent(typeof(RibbonContextualTabGroup));
			// Every enum value starts at zero so that unused colours count as candidates.
			var colorCounts = new Dictionary<RibbonContextualTabGroupColor, int>();
			foreach (var item in Enum.GetValues(typeof(RibbonContextualTabGroupColor)))
			{
				colorCounts.Add((RibbonContextualTabGroupColor)item, 0);
			}
			foreach (RibbonContextualTabGroup item in Ribbon.ContextualTabGroups)
			{
				colorCounts[item.Color]++;
			}
			var colorChosen = false;
			// Finds the smallest count by trying 0, 1, 2 and so on. The first colour enumerated
			// with that count wins. Example: counts Red 1, Green 0, Blue 1 pick Green at i = 0,
			// and all counts at 1 pick the first colour at i = 1.
			for (int i = 0; colorChosen == false; i++)
			{
				foreach (var item in colorCounts)
				{
					if (item.Value == i)
					{
						colorChosen = true;
						contextualTabGroup.Color = item.Key;
						break;
					}
				}
			}
			// The group is filled with a tab before it is added to the Ribbon's collection.
			AddTab(contextualTabGroup);
			// The caption is taken from the site name, which the designer host assigned in
			// CreateComponent.
			contextualTabGroup.Caption = contextualTabGroup.Site.Name;
			Ribbon.ContextualTabGroups.Add(contextualTabGroup);
			return contextualTabGroup;
		}

		protected virtual void SelectQatControlsHandler(Object sender, EventArgs e)
		{
			using (Form form = new QuickAccessToolbarControlsEditorForm(Ribbon, true))
			{
				// Only an OK result reports the property as changed, so that the designer records
				// the edited list.
				form.ShowDialog(UiService.GetDialogOwnerWindow());
				if (form.DialogResult == DialogResult.OK)
				{
					ComponentChangeService.OnComponentChanged(
					  Ribbon,
					  TypeDescriptor.GetProperties(Ribbon).Find("QuickAccessToolbarControls", false),
					  null,
					  null);
				}
			}
		}

		protected virtual void SelectFrequentlyAddedToQatControlsHandler(Object sender, EventArgs e)
		{
			using (Form form = new FrequentlyAddedToQuickAccessToolbarControlsEditorForm(Ribbon, true))
			{
				form.ShowDialog(UiService.GetDialogOwnerWindow());
				if (form.DialogResult == DialogResult.OK)
				{
					ComponentChangeService.OnComponentChanged(
					  Ribbon,
					  TypeDescriptor.GetProperties(Ribbon).Find("FrequentlyAddedToQuickAccessToolbarControls", false),
					  null,
					  null);
				}
			}
		}

		internal void AddGroup()
		{
			// Groups are added to the current tab page through its own designer; without a current
			// page or its designer, nothing is added.
			var ribbon = (Ribbon)Control;
			if (ribbon.CurrentTabPage == null)
			{
				return;
			}
			var tabPageDesigner = DesignerHost.GetDesigner(ribbon.CurrentTabPage) as RibbonTabPageDesigner;
			if (tabPageDesigner == null)
			{
				return;
			}
			tabPageDesigner.AddGroup();
		}

		public override void Initialize(IComponent component)
		{
			base.Initialize(component);
			ComponentChangeService.ComponentRemoving += ComponentChangeService_ComponentRemoving;
			SelectionService.SelectionChanged += SelectionService_SelectionChanged;
			// The current tab page's tab strip control is tracked so that clicking it selects the
			// page; the hook moves in Ribbon_CurrentTabChanged.
			Ribbon.CurrentTabPageChanged += Ribbon_CurrentTabChanged;
			if (Ribbon.CurrentTabPage != null)
			{
				_currentTab = Ribbon.TabLine.GetTabByTabPage(Ribbon.CurrentTabPage);
				if (_currentTab != null)
				{
					_currentTab.MouseClick += CurrentTab_MouseClick;
				}
			}
			// A left click on the tab line selects the Ribbon itself.
			Ribbon.TabLine.MouseDown += TabLine_MouseDown;
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				ComponentChangeService.ComponentRemoving -= ComponentChangeService_ComponentRemoving;
				SelectionService.SelectionChanged -= SelectionService_SelectionChanged;
				Ribbon.CurrentTabPageChanged -= Ribbon_CurrentTabChanged;
			}
			base.Dispose(disposing);
		}

		protected Ribbon Ribbon
		{
			// Cached on first use; Control is the Ribbon passed to Initialize.
			get { return _ribbon ?? (_ribbon = (Ribbon)Control); }
		}

		/// <summary>
		/// Returning true for tabs and the application button lets them take mouse input at design
		/// time instead of the designer handling it.
		/// </summary>
		protected override bool GetHitTest(Point point)
		{
			Point pt = Ribbon.PointToClient(point);
			System.Windows.Forms.Control child = Ribbon.GetChildAtPoint(pt);
			if (child != null)
			{
				if (child is RibbonTab || child is RibbonApplicationButton)
				{
					return true;
				}
				var tabLine = child as RibbonTabLine;
				// A synthetic mouse move is forwarded so the tab line can track the pointer while
				// the designer owns the mouse; the hit test itself is still left to the base
				// designer.
				if (tabLine != null)
				{
					var tabLinePoint = tabLine.PointToClient(point);
					Elegant.Ui.Control.OnMouseMove(
						tabLine,
						new MouseEventArgs(System.Windows.Forms.Control.MouseButtons, 0, tabLinePoint.X, tabLinePoint.Y, 0));
				}
			}
			return base.GetHitTest(point);
		}

		private void TabLine_MouseDown(object sender, MouseEventArgs e)
		{
			if (e.Button != MouseButtons.Left)
			{
				return;
			}
			SelectionService.SetSelectedComponents(new Component[] { Ribbon });
		}

		private void ComponentChangeService_ComponentRemoving(object sender, ComponentEventArgs e)
		{
			if (Ribbon == null)
			{
				return;
			}
			var contextualTabGroup = e.Component as RibbonContextualTabGroup;
			// A removed contextual group is simply dropped from the Ribbon's list; its pages are
			// handled by the group's own designer.
			if (contextualTabGroup != null && Ribbon.ContextualTabGroups.Contains(contextualTabGroup))
			{
				Ribbon.ContextualTabGroups.Remove(contextualTabGroup);
			}
			else
			{
				var tabPage = e.Component as RibbonTabPage;
				// Tab page removal is wrapped in change notifications and returns early, so the
				// Ribbon-removal check below never runs for a page.
				if (tabPage != null && Ribbon.TabPages.Contains(tabPage))
				{
					ComponentChangeService.OnComponentChanging(Ribbon, null);
					Ribbon.TabPages.Remove(tabPage);
					ComponentChangeService.OnComponentChanged(Ribbon, null, null, null);
					return;
				}
				else
				{
					var backstageView = e.Component as BackstageView;
					if (backstageView != null && Ribbon.BackstageView == backstageView)
					{
						ComponentChangeService.OnComponentChanging(Ribbon, null);
						Ribbon.BackstageView = null;
						ComponentChangeService.OnComponentChanged(Ribbon, null, null, null);
					}
				}
			}
			// When the Ribbon itself is deleted, its contextual groups are destroyed too; they are
			// copied first because each destruction removes the group from the collection through
			// this same handler.
			if (e.Component == Ribbon)
			{
				var components = new RibbonContextualTabGroup[Ribbon.ContextualTabGroups.Count];
				Ribbon.ContextualTabGroups.CopyTo(components, 0);
				foreach (var item in components)
				{
					if (item.Site != null) DesignerHost.DestroyComponent(item);
				}
			}
		}

		private void SelectionService_SelectionChanged(object sender, EventArgs e)
		{
			// Ignores selection changes that Ribbon_CurrentTabChanged causes itself.
			if (Ribbon == null || _currentTabChanging)
			{
				return;
			}
			var selection = SelectionService.GetSelectedComponents();
			// Only a single selected component can move the current tab; empty or multiple
			// selections are ignored.
			if (selection == null || selection.Count > 1)
			{
				return;
			}
			foreach (var item in selection)
			{
				var tabPage = item as RibbonTabPage;
				// The selection is not a tab page, or its page is already current, so there is
				// nothing to do.
				if (tabPage == null || Ribbon.CurrentTabPage == tabPage)
				{
					break;
				}
				// Pages outside the Ribbon's own TabPages, such as pages held by a contextual
				// group, do not change the current page here.
				if (!Ribbon.TabPages.Contains(tabPage))
				{
					return;
				}
				// The flag is set while CurrentTabPage is assigned so that the
				// CurrentTabPageChanged event does not reselect the page.
				_currentTabChanging = true;
				try
				{
					if (Ribbon.CurrentTabPage != tabPage)
					{
						Ribbon.CurrentTabPage = tabPage;
					}
				}
				finally
				{
					_currentTabChanging = false;
				}
				return;
			}
		}

		/// <summary>
		/// True while one of the two synchronising handlers is changing the current page or the
		/// selection, so the other handler backs off.
		/// </summary>
		private bool _currentTabChanging;

		private void Ribbon_CurrentTabChanged(object sender, EventArgs e)
		{
			// The click hook always leaves the previous tab, even when the change came from the
			// selection handler.
			if (_currentTab != null)
			{
				_currentTab.MouseClick -= CurrentTab_MouseClick;
			}
			if (_currentTabChanging)
			{
				return;
			}
			if (Ribbon.CurrentTabPage == null)
			{
				return;
			}
			_currentTab = Ribbon.TabLine.GetTabByTabPage(Ribbon.CurrentTabPage);
			if (_currentTab != null)
			{
				_currentTab.MouseClick += CurrentTab_MouseClick;
			}
			_currentTabChanging = true;
			try
			{
				// Selecting the new current page keeps the property grid on that page; the flag
				// stops SelectionService_SelectionChanged from reacting.
				SelectionService.SetSelectedComponents(new Component[] { Ribbon.CurrentTabPage });
			}
			finally
			{
				_currentTabChanging = false;
			}
		}

		private RibbonTab _currentTab;

		/// <summary>
		/// Clicking the already current tab raises no page change, so this reselects its page
		/// directly.
		/// </summary>
		private void CurrentTab_MouseClick(object sender, MouseEventArgs e)
		{
			SelectionService.SetSelectedComponents(new Component[] { Ribbon.CurrentTabPage });
		}
	}
}

/*
 * Designer for a contextual tab group. It offers an "Add Tab" verb and smart tag, and both go
 * through the Ribbon's designer. It also keeps the group's tab pages consistent when components
 * are removed. Removing the group destroys all of its pages. Removing one of its pages drops that
 * page from the group, and the current Ribbon page moves elsewhere when it is affected.
 */
using System;
using System.ComponentModel.Design;

namespace Elegant.Ui
{
	public class RibbonContextualTabGroupDesigner : ComponentDesigner
	{
		public override DesignerActionListCollection ActionLists
		{
			get
			{
				// A new action list is built on every read; it holds no state beyond the
				// component.
				return new DesignerActionListCollection(new[] { new RibbonContextualTabGroupActionList(Component) });
			}
		}

		public override DesignerVerbCollection Verbs
		{
			get
			{
				return new DesignerVerbCollection(new[] { new DesignerVerb("Add Tab", AddTabHandler) });
			}
		}

		private void AddTabHandler(Object sender, EventArgs e)
		{
			AddTab();
		}

		internal void AddTab()
		{
			if (ContextualTabGroup == null)
			{
				return;
			}
			// The new tab is created by the Ribbon's designer so it ends up inside this group;
			// nothing happens when the group has no Ribbon designer.
			var ribbonDesigner = DesignerHost.GetDesigner(ContextualTabGroup.Ribbon) as RibbonDesigner;
			if (ribbonDesigner == null)
			{
				return;
			}
			ribbonDesigner.AddTab(ContextualTabGroup);
		}

		private RibbonContextualTabGroup ContextualTabGroup
		{
			get { return (RibbonContextualTabGroup)Component; }
		}

		public override void Initialize(System.ComponentModel.IComponent component)
		{
			base.Initialize(component);
			// The handler receives removals of every component in the designer host, not just this
			// group, and filters them itself.
			ComponentChangeService.ComponentRemoving += ComponentChangeService_ComponentRemoving;
		}

		private void ComponentChangeService_ComponentRemoving(object sender, ComponentEventArgs e)
		{
			if (ContextualTabGroup == null)
			{
				return;
			}
			// Only the group's own removal with at least one page takes this path; an empty group
			// needs no cleanup here.
			if ((e.Component as RibbonContextualTabGroup) == ContextualTabGroup && ContextualTabGroup.TabPages.Count > 0)
			{
				// Moves the Ribbon off a page that is about to be destroyed before destroying it.
				if (ContextualTabGroup.Ribbon != null && ContextualTabGroup.Ribbon.CurrentTabPage != null && ContextualTabGroup.TabPages.Contains(ContextualTabGroup.Ribbon.CurrentTabPage))
				{
					ContextualTabGroup.Ribbon.SelectFirstVisibleTabPage();
				}
				// The pages are copied first because each DestroyComponent raises this handler
				// again for that page, which removes it from TabPages while the loop runs.
				RibbonTabPage[] tabPages = new RibbonTabPage[ContextualTabGroup.TabPages.Count];
				ContextualTabGroup.TabPages.CopyTo(tabPages, 0);
				foreach (var tabPage in tabPages)
				{
					DesignerHost.DestroyComponent(tabPage);
				}
				return;
			}
			// A page of this group is being removed, either on its own or through the destruction
			// loop above.
			var ribbonTabPage = e.Component as RibbonTabPage;
			if (ribbonTabPage == null || !ContextualTabGroup.TabPages.Contains(ribbonTabPage))
			{
				return;
			}
			ContextualTabGroup.TabPages.Remove(ribbonTabPage);
			if (ContextualTabGroup.Ribbon != null && ContextualTabGroup.Ribbon.CurrentTabPage == ribbonTabPage)
			{
				ContextualTabGroup.Ribbon.SelectFirstVisibleTabPage();
			}
		}
	}
}

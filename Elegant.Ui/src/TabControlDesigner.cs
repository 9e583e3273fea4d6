/*
 * Keeps the tab control's page list in step when a tab page component is removed from the design
 * surface. Offers verbs to add and remove tabs, and limits mouse hit testing to tabs and the tab
 * line's standard toolbar buttons. The removal handler is attached to the component change service
 * in Initialize and detached in Dispose.
 */
using System;
using System.ComponentModel.Design;
using System.Windows.Forms;

namespace Elegant.Ui
{
	public class TabControlDesigner : ControlDesigner
	{
		public override void Initialize(System.ComponentModel.IComponent component)
		{
			base.Initialize(component);
			ComponentChangeService.ComponentRemoved += ComponentChangeService_ComponentRemoved;
		}

		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				ComponentChangeService.ComponentRemoved -= ComponentChangeService_ComponentRemoved;
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Runs for every component removed from the designer. Non-tab-page components and pages
		/// not in this control are ignored, as is a disposed control.
		/// </summary>
		private void ComponentChangeService_ComponentRemoved(object sender, ComponentEventArgs e)
		{
			var tabPage = e.Component as TabPage;
			if(tabPage == null)
			{
				return;
			}

			var tabControl = (TabControl)Control;
			if(tabControl.IsDisposed == false && tabControl.TabPages.Contains(tabPage))
			{
				tabControl.TabPages.Remove(tabPage);
			}
		}

		public override DesignerVerbCollection Verbs
		{
			get
			{
				return new DesignerVerbCollection(new[]
				{
					new DesignerVerb("Add Tab", AddTabHandler),
					new DesignerVerb("Remove Selected Tab", RemoveSelectedTabHandler),
				});
			}
		}

		/// <summary>
		/// The page leaves the control before its component is destroyed, so the removal handler
		/// then finds it no longer contained.
		/// </summary>
		private void RemoveSelectedTabHandler(object sender, EventArgs e)
		{
			var tabControl = (TabControl)Control;
			var selectedTabPage = tabControl.SelectedTabPage;
			if(selectedTabPage != null)
			{
				tabControl.TabPages.Remove(selectedTabPage);
				DesignerHost.DestroyComponent(selectedTabPage);
			}
		}

		/// <summary>
		/// The new page's caption defaults to its generated name. It is selected both in the
		/// control and in the designer, after the control is reported as changed.
		/// </summary>
		private void AddTabHandler(object sender, EventArgs e)
		{
			var tabControl = (TabControl)Control;
			var tabPage = (TabPage)DesignerHost.CreateComponent(typeof(TabPage));
			tabPage.Text = tabPage.Name;
			tabControl.TabPages.Add(tabPage);
			tabControl.SelectedTabPage = tabPage;

			ComponentChangeService.OnComponentChanged(Control, null, null, null);
			SelectionService.SetSelectedComponents(new[]{tabPage});
		}

		/// <summary>
		/// True only over a Tab, or over a Button tagged with the tab line's standard toolbar tag,
		/// so those receive clicks at design time.
		/// </summary>
		protected override bool GetHitTest(System.Drawing.Point point)
		{
			var tabControl = (TabControl)Control;
			var childAtPoint = tabControl.GetChildAtPoint(tabControl.PointToClient(point));
			return childAtPoint is Tab || (childAtPoint is Button && childAtPoint.Tag.ToString() == Elegant.Ui.TabLine.StandardToolbarButtonTag);
		}
	}
}

/*
 * Builds the smart-tag panel for a contextual tab group. The panel offers its tab colour, a
 * tab-page collection editor and an "Add Tab" command. The colour is read from the component and
 * written back through its property descriptor. The commands are forwarded to the group's
 * designer, which is looked up through the designer host each time it is used.
 */
using System.ComponentModel.Design;
using System.ComponentModel;

namespace Elegant.Ui
{
	internal class RibbonContextualTabGroupActionList : DesignerActionList
	{
		public RibbonContextualTabGroupActionList(IComponent component) : base(component) { }

		/// <summary>
		/// Resolves the designer through the site's container as an IDesignerHost, so the component
		/// must be sited in a designer host when a command runs.
		/// </summary>
		private RibbonContextualTabGroupDesigner Designer
		{
			get { return (RibbonContextualTabGroupDesigner)((IDesignerHost)Component.Site.Container).GetDesigner(Component); }
		}

		public override DesignerActionItemCollection GetSortedActionItems()
		{
			// Each method item names a public method of this list and the property item names its
			// Color property; the panel binds to these members by name, so renaming them breaks
			// the panel.
			return new DesignerActionItemCollection()
				{
					new DesignerActionPropertyItem("Color", "Color", "", "Gets or sets a tab color for this contextual tab group"),
					new DesignerActionMethodItem(this, "InvokeTabPagesDialog", "Tab pages", "", "Opens the Ribbon tab page editor"),
					new DesignerActionMethodItem(this, "AddTab", "Add Tab", "", "Adds a tab to the contextual tab group")
				};
		}

		public RibbonContextualTabGroupColor Color
		{
			get { return RibbonContextualTabGroup.Color; }
			// Setting through the property descriptor instead of assigning directly lets the
			// designer see the change like any other property edit.
			set { SetProperty("Color", value); }
		}

		public void InvokeTabPagesDialog()
		{
			// Opens the collection editor of the group's "TabPages" property, with the group's
			// designer as the owner.
			EditorServiceContext.EditValue(Designer, Component, "TabPages");
		}

		public void AddTab()
		{
			Designer.AddTab();
		}

		private void SetProperty(string propertyName, object value)
		{
			TypeDescriptor.GetProperties(RibbonContextualTabGroup)[propertyName].SetValue(RibbonContextualTabGroup, value);
		}

		private RibbonContextualTabGroup RibbonContextualTabGroup
		{
			get { return (RibbonContextualTabGroup)Component; }
		}
	}
}

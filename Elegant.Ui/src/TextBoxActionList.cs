/*
 * Smart-tag list holding one Multiline property item; reads and writes are forwarded to the text
 * box's designer.
 */
using System.ComponentModel.Design;

namespace Elegant.Ui
{
	internal class TextBoxActionList : DesignerActionList
	{
		public TextBoxActionList(System.ComponentModel.IComponent component) : base(component) { }

		/// <summary>
		/// Resolved on each access by treating the site's container as the designer host and asking
		/// it for this component's designer.
		/// </summary>
		private TextBoxDesigner Designer
		{
			get
			{
				var designerHost = (IDesignerHost)Component.Site.Container;
				return (TextBoxDesigner)designerHost.GetDesigner(Component);
			}
		}

		public override DesignerActionItemCollection GetSortedActionItems()
		{
			var items = new DesignerActionItemCollection();
			items.Add(new DesignerActionPropertyItem("Multiline", "MultiLine", "", "Puts the TextBox in a mode where it can display multiple lines of text"));
			return items;
		}

		public bool Multiline
		{
			get
			{
				return Designer.Multiline;
			}
			set
			{
				Designer.Multiline = value;
			}
		}
	}
}

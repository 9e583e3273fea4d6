/*
 * Tab pages may be parented only to a tab control, are shown locked so they cannot be moved or
 * resized, and allow no drag rectangle.
 */
using System.ComponentModel.Design;
using System.Windows.Forms.Design;

namespace Elegant.Ui
{
	public class TabPageDesigner : ParentControlDesigner
	{
		public override bool CanBeParentedTo(IDesigner parentDesigner)
		{
			return parentDesigner.Component is TabControl;
		}

		public override SelectionRules SelectionRules
		{
			get
			{
				return SelectionRules.Visible | SelectionRules.Locked;
			}
		}

		protected override bool EnableDragRect
		{
			get
			{
				return false;
			}
		}
	}
}

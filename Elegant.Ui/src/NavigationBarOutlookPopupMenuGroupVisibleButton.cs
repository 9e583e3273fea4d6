/*
 * A popup-menu toggle that shows or hides one group, reading its pressed state and text from the
 * group instead of storing them.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Elegant.Ui
{
	/// <summary>
	/// Button in popup menu that toggles visibility of a group.
	/// </summary>
	[ToolboxItem(false)]
	public class NavigationBarOutlookPopupMenuGroupVisibleButton : ToggleButton
	{
		public readonly GroupedNavigationBar GroupedNavigationBar;
		public readonly NavigationBarGroup Group;

		public NavigationBarOutlookPopupMenuGroupVisibleButton(GroupedNavigationBar groupedNavigationBar, NavigationBarGroup group)
		{
			GroupedNavigationBar = groupedNavigationBar;
			Group = group;
			if (group.SmallImage != null)
				SmallImages.SetImage(ButtonState.Normal, group.SmallImage);
		}

		public override bool Pressed
		{
			get { return Group.Visible; }
			set { Group.Visible = value; }
		}

		public override string Text
		{
			get
			{
				// Group is null until this constructor's body runs, so a read before then yields
				// an empty string; the setter ignores assigned text.
				if (Group == null) return string.Empty;
				return Group.Title;
			}
			set
			{
			}
		}

		protected override void OnClick(EventArgs e)
		{
			base.OnClick(e);
			// Flips the group's visibility directly, after the base click handling.
			Group.Visible = !Group.Visible;
		}
	}
}

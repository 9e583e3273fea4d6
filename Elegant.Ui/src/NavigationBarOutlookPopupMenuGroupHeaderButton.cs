/*
 * A popup-menu toggle for one group whose pressed state is read straight from the bar's expanded
 * group, so the button stores none; clicking it expands that group.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Elegant.Ui
{
	/// <summary>
	/// Button in popup menu that represents a group header.
	/// </summary>
	[ToolboxItem(false)]
	public class NavigationBarOutlookPopupMenuGroupHeaderButton : ToggleButton
	{
		public readonly GroupedNavigationBar GroupedNavigationBar;
		public readonly NavigationBarGroup Group;

		public NavigationBarOutlookPopupMenuGroupHeaderButton(GroupedNavigationBar groupedNavigationBar, NavigationBarGroup group)
		{
			GroupedNavigationBar = groupedNavigationBar;
			Group = group;
			Text = group.Title;
			if (group.SmallImage != null)
				SmallImages.SetImage(ButtonState.Normal, group.SmallImage);
		}

		public override bool Pressed
		{
			get { return GroupedNavigationBar.ExpandedGroup == Group; }
			set
			{
				// Setting false does nothing; only pressing changes the expanded group.
				if (value)
				{
					GroupedNavigationBar.ExpandedGroup = Group;
				}
			}
		}

		protected override void OnClick(EventArgs e)
		{
			base.OnClick(e);
			GroupedNavigationBar.ExpandedGroup = Group;
			// On a minimized bar the expanded content appears in a popup, so it is opened here;
			// the Expanded check skips this if the group did not actually expand.
			if (Group.Expanded && Group.GroupedNavigationBar.Minimized)
			{
				// open minimized content popup
				Group.GroupedNavigationBar.IsOutlookMinimizedContentPopupOpen = true;
			}
		}
	}
}

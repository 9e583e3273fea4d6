/*
 * A popup-menu button that carries a fixed show-more or show-fewer action. A click runs the normal
 * click handling first, then hands the action to its drop-down, which calls the matching method on
 * the bar.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Elegant.Ui
{
	/// <summary>
	/// Represents a button on top of the drop down arrow of the NavigationBarOutlookIconBar.
	/// </summary>
	[ToolboxItem(false)]
	public class NavigationBarOutlookPopupMenuButton : Button
	{
		public readonly NavigationBarOutlookIconBarDropDown ParentDropDown;
		public readonly NavigationBarOutlookIconBarDropDown.PopupMenuButtonAction Action;

		public NavigationBarOutlookPopupMenuButton(
			NavigationBarOutlookIconBarDropDown parentDropDown, 
			NavigationBarOutlookIconBarDropDown.PopupMenuButtonAction action, 
			string text, Image image)
		{
			ParentDropDown = parentDropDown;
			Action = action;
			Text = text;
			// The image is set only for the Normal state.
			SmallImages.SetImage(ButtonState.Normal, image);
		}

		protected override void OnClick(EventArgs e)
		{
			base.OnClick(e);
			ParentDropDown.ReflectPopupMenuButtonAction(Action);
		}
	}
}

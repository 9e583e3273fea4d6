using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Elegant.Ui
{
	/// <summary>
	/// Represents drop down button used in the NavigationBarOutlookIconBar behavior mode.
	/// </summary>
	[ToolboxItem(false)]
	public class NavigationBarOutlookIconBarDropDown : DropDown
	{
		/// <summary>
		/// Represents action of the popup menu button.
		/// </summary>
		public enum PopupMenuButtonAction
		{
			/// <summary>
			/// Represents ShowMoreButtons action of the popup menu button.
			/// </summary>
			ShowMoreButtons,
			/// <summary>
			/// Represents ShowFewerButtons action of the popup menu button.
			/// </summary>
			ShowFewerButtons,
		}
		public readonly NavigationBarOutlookIconBar IconBar;
		readonly List<NavigationBarOutlookPopupMenuGroupVisibleButton> _ShowOrHideGroupsButtons = new List<NavigationBarOutlookPopupMenuGroupVisibleButton>();
		NavigationBarOutlookPopupMenuButton _showMoreButtonsButton;
		NavigationBarOutlookPopupMenuButton _showFewerButtonsButton;
		readonly List<NavigationBarOutlookPopupMenuGroupHeaderButton> _groupHeaderButtons = new List<NavigationBarOutlookPopupMenuGroupHeaderButton>();
		DropDown _addOrRemoveButtonsDropDown;
		PopupMenu _addOrRemoveItemsPopupMenu;
		public readonly PopupMenu PopupMenu;
		public readonly GroupedNavigationBar GroupedNavigationBar;

		public NavigationBarOutlookIconBarDropDown(
			GroupedNavigationBar groupedNavigationBar,
			NavigationBarOutlookIconBar iconBar)
		{
			GroupedNavigationBar = groupedNavigationBar;
			IconBar = iconBar;
			// These handlers only toggle visibility. The buttons themselves exist once
			// RebuildPopupMenu(true) has run, which the null checks in the handlers guard against.
			GroupedNavigationBar.ShowMoreButtonsItemVisibleChanged += GroupedNavigationBar_ShowMoreButtonsItemVisibleChanged;
			GroupedNavigationBar.ShowFewerButtonsItemVisibleChanged += GroupedNavigationBar_ShowFewerButtonsItemVisibleChanged;
			GroupedNavigationBar.AddOrRemoveButtonsItemVisibleChanged += GroupedNavigationBar_AddOrRemoveButtonsItemVisibleChanged;

			PopupPlacementMode = PopupPlacementMode.BelowLeft;
			Popup = PopupMenu = new PopupMenu(this);
			// This must run with true here. Later calls with false re-add the standard items
			// created now, and those would be null otherwise.
			RebuildPopupMenu(true);

			AutoSize = true;
		}

		#region Sizing
		/// <summary>
		/// Gets preferred size of the control.
		/// </summary>
		/// <param name="proposedSize">The proposed size. Width or height can be zero.</param>
		/// <returns>The preferred size of the control.</returns>
		public override Size GetPreferredSize(Size proposedSize)
		{
			// The control's own Graphics is needed to measure text, and it is disposed after each
			// measurement.
			using (Graphics g = base.CreateGraphics())
			{
				return GroupedNavigationBar.PaintManager.MeasureNavigationBarOutlookIconBarDropDown(this, g);
			}
		}
		#endregion

		#region Painting
		#region PaintBackground
		protected override void PaintBackground(PaintEventArgs e)
		{
			base.PaintStandardBackground(e);
			GroupedNavigationBar.PaintManager.PaintNavigationBarOutlookIconBarDropDownBackground(this, e.Graphics);
		}
		#endregion
		#region OnPaintForeground
		/// <summary>
		/// Renders the foreground of the control.
		/// </summary>
		/// <param name="e">A PaintEventArgs that contains the event data.</param>
		protected override void OnPaintForeground(PaintEventArgs e)
		{
			GroupedNavigationBar.PaintManager.PaintNavigationBarOutlookIconBarDropDownForeground(this, e.Graphics);
		}
		#endregion
		#endregion

		#region GroupedNavigationBar event handlers
		#region GroupedNavigationBar_ShowMoreButtonsItemVisibleChanged
		void GroupedNavigationBar_ShowMoreButtonsItemVisibleChanged(object sender, EventArgs e)
		{
			if (_showMoreButtonsButton != null)
			{
				_showMoreButtonsButton.Visible = GroupedNavigationBar.ShowMoreButtonsItemVisible;
			}
		}
		#region GroupedNavigationBar_ShowFewerButtonsItemVisibleChanged
		void GroupedNavigationBar_ShowFewerButtonsItemVisibleChanged(object sender, EventArgs e)
		{
			if (_showFewerButtonsButton != null)
			{
				_showFewerButtonsButton.Visible = GroupedNavigationBar.ShowFewerButtonsItemVisible;
			}
		}
		#region GroupedNavigationBar_AddOrRemoveButtonsItemVisibleChanged
		void GroupedNavigationBar_AddOrRemoveButtonsItemVisibleChanged(object sender, EventArgs e)
		{
			if (_addOrRemoveButtonsDropDown != null)
			{
				_addOrRemoveButtonsDropDown.Visible = GroupedNavigationBar.AddOrRemoveButtonsItemVisible;
			}
		}
		#endregion
		#endregion
		#endregion
		#endregion

		#region PopupMenu and its items
		/// <summary>
		/// Rebuilds group visibility toggle buttons in the popup menu using actual groups.
		/// </summary>
		public void RebuildShowOrHideButtonsPopupMenu()
		{
			if ( _addOrRemoveItemsPopupMenu == null )
				return;
			// The toggle items are rebuilt from all groups, including hidden ones, so that hidden
			// groups can be shown again.
			_addOrRemoveItemsPopupMenu.Items.Clear();

			_ShowOrHideGroupsButtons.Clear();
			foreach (NavigationBarGroup group in GroupedNavigationBar.Groups)
			{
				NavigationBarOutlookPopupMenuGroupVisibleButton showOrHideGroupButton = new NavigationBarOutlookPopupMenuGroupVisibleButton(GroupedNavigationBar, group);
				_ShowOrHideGroupsButtons.Add(showOrHideGroupButton);
				_addOrRemoveItemsPopupMenu.Items.Add(showOrHideGroupButton);
			}
		}

		/// <summary>
		/// Updates group visibility toggle buttons state.
		/// </summary>
		public void UpdateShowOrHideButtonsState()
		{
			foreach (NavigationBarOutlookPopupMenuGroupVisibleButton showOrHideGroupButton in _ShowOrHideGroupsButtons)
			{
				showOrHideGroupButton.UpdateState();
			}
		}

		/// <summary>
		/// Rebuilds the popup menu using current Groups and DisplayOutlookIconBarCommand() and HideOutlookIconBarCommand() factory methods.
		/// It also can optionally update the standard buttons of the popup menu.
		/// </summary>
		/// <param name="recreateStandardButtons">True to also update standard buttons.</param>
		public void RebuildPopupMenu(bool recreateStandardButtons)
		{
			// Clearing the menu and then re-adding the same standard item instances keeps their
			// state across rebuilds.
			PopupMenu.Items.Clear();
			_groupHeaderButtons.Clear();

			if (recreateStandardButtons)
			{
				_showMoreButtonsButton = new NavigationBarOutlookPopupMenuButton(this,
					PopupMenuButtonAction.ShowMoreButtons,
					GroupedNavigationBar.GetShowMoreButtonsItemLabel(),
					GroupedNavigationBar.GetShowMoreButtonsItemImage());
				_showFewerButtonsButton = new NavigationBarOutlookPopupMenuButton(this,
					PopupMenuButtonAction.ShowFewerButtons,
					GroupedNavigationBar.GetShowFewerButtonsItemLabel(),
					GroupedNavigationBar.GetShowFewerButtonsItemImage());

				_addOrRemoveButtonsDropDown = new DropDown();
				_addOrRemoveButtonsDropDown.Text = GroupedNavigationBar.GetAddOrRemoveButtonsItemLabel();
				_addOrRemoveButtonsDropDown.SmallImages.SetImage(DropDownState.Normal, GroupedNavigationBar.GetAddOrRemoveButtonsItemImage());
				_addOrRemoveButtonsDropDown.Popup = _addOrRemoveItemsPopupMenu = new PopupMenu(_addOrRemoveButtonsDropDown);
				RebuildShowOrHideButtonsPopupMenu();
			}

			PopupMenu.Items.Add(_showMoreButtonsButton);
			PopupMenu.Items.Add(_showFewerButtonsButton);
			PopupMenu.Items.Add(_addOrRemoveButtonsDropDown);

			// Custom items go after the standard items and before the separator and the overflow
			// groups.
			GroupedNavigationBar.AddCustomOutlookMenuItems(PopupMenu);

			// This relies on the icon bar's buttons matching the current visible groups, or the
			// index lookup may go out of range.
			var groupsThatDontFit = IconBar.GetGroupsThatDontFitInIconsRow();
			// The separator is added only when there are groups to list beneath it.
			if (groupsThatDontFit.Count > 0)
			{
				PopupMenu.Items.Add(new Separator());
				foreach (var group in groupsThatDontFit)
				{
					var groupHeaderButton = new NavigationBarOutlookPopupMenuGroupHeaderButton(GroupedNavigationBar, group);
					_groupHeaderButtons.Add(groupHeaderButton);
					PopupMenu.Items.Add(groupHeaderButton);
				}
			}
		}

		public void ReflectPopupMenuButtonAction(PopupMenuButtonAction action)
		{
			switch (action)
			{
				case PopupMenuButtonAction.ShowMoreButtons:
					GroupedNavigationBar.ReflectShowMoreButtonsPopupMenuButtonClick();
					break;
				case PopupMenuButtonAction.ShowFewerButtons:
					GroupedNavigationBar.ReflectShowFewerButtonsPopupMenuButtonClick();
					break;
				default:
					// Only the two enum values are handled, so an undefined value reaches this
					// default.
					throw new ApplicationException();
			}
		}

		/// <summary>
		/// Updates Pressed state of all buttons in the drop down according to the expanded group.
		/// </summary>
		public void UpdateButtonsPressedState()
		{
			foreach (var groupButton in _groupHeaderButtons)
			{
				groupButton.UpdateState();
			}
		}
		#endregion
	}
}

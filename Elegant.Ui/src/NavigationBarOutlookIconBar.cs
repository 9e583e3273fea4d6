/*
 * Shows the Outlook-mode icon row: a drop-down at the right edge and, to its left, image buttons
 * for the visible groups after the first VisibleOutlookGroupHeadersCount, as many as fit.
 * RecreateGroupHeaderButtons builds one button per visible group in visible order. The fitting
 * count is found by summing button widths left to right, and layout then places the fitting
 * buttons right to left against the drop-down. The drop-down reads the overflowing groups to fill
 * its popup menu, which is rebuilt on every size change. Button sizes come from each group's small
 * or large image plus paint-manager padding.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Elegant.Ui
{
	/// <summary>
	/// Represents icon bar used with GroupedNavigationBarBehaviorMode.Outlook behavior.
	/// </summary>
	[ToolboxItem(false)]
	public class NavigationBarOutlookIconBar : Control
	{
		public readonly NavigationBarOutlookIconBarDropDown DropDown;
		public readonly GroupedNavigationBar GroupedNavigationBar;

		/// <summary>
		/// Indexed by visible-group position, so it must match the bar's current visible groups, as
		/// RecreateGroupHeaderButtons leaves it.
		/// </summary>
		readonly List<NavigationBarOutlookIconBarHeaderButton> GroupHeaderButtons = new List<NavigationBarOutlookIconBarHeaderButton>();
		/// <summary>
		/// Same buttons keyed by group, for layout lookups; Add throws if a group repeats.
		/// </summary>
		readonly Dictionary<NavigationBarGroup, NavigationBarOutlookIconBarHeaderButton> _ButtonsByGroups = new Dictionary<NavigationBarGroup, NavigationBarOutlookIconBarHeaderButton>();

		public NavigationBarOutlookIconBar(GroupedNavigationBar groupedNavigationBar)
		{
			GroupedNavigationBar = groupedNavigationBar;
			// Keeps the Pressed state of the drop-down's group entries in step with the bar's
			// expanded group.
			GroupedNavigationBar.ExpandedGroupChanged += new PropertyChangedEventHandler<NavigationBarGroup>(GroupedNavigationBar_ExpandedGroupChanged);

			// The DropDown field is still null while the drop-down's constructor builds its menu,
			// so the fit count it asks for comes out 0.
			DropDown = new NavigationBarOutlookIconBarDropDown(GroupedNavigationBar, this);
			SuspendLayout();
			try
			{
				Controls.Add(DropDown);
				Padding = groupedNavigationBar.PaintManager.GetOutlookIconBarPadding(this);
			}
			finally
			{
				// false resumes without running a layout pass now.
				ResumeLayout(false);
			}
		}

		#region GroupedNavigationBar event handlers
		#region GroupedNavigationBar_ExpandedGroupChanged
		void GroupedNavigationBar_ExpandedGroupChanged(object sender, PropertyChangedEventArgs<NavigationBarGroup> e)
		{
			if (DropDown != null)
			{
				DropDown.UpdateButtonsPressedState();
			}
		}
		#endregion
		#endregion

		#region Group header buttons
		/// <summary>
		/// Recreates the buttons that are displayed at the icon bar, at the right of the drop down button.
		/// </summary>
		public void RecreateGroupHeaderButtons()
		{
			SuspendLayout();
			try
			{
				foreach (NavigationBarOutlookIconBarHeaderButton groupHeaderButton in GroupHeaderButtons)
				{
					Controls.Remove(groupHeaderButton);
				}
				GroupHeaderButtons.Clear();
				_ButtonsByGroups.Clear();
				// Header groups get buttons too; OnLayout gives those empty bounds.
				for (int i = 0; i < GroupedNavigationBar.VisibleGroupCount; i++)
				{
					NavigationBarGroup group = GroupedNavigationBar.GetVisibleGroupByIndex(i);
					NavigationBarOutlookIconBarHeaderButton groupHeaderButton = new NavigationBarOutlookIconBarHeaderButton(GroupedNavigationBar, this, group);
					GroupHeaderButtons.Add(groupHeaderButton);
					_ButtonsByGroups.Add(group, groupHeaderButton);
					Controls.Add(groupHeaderButton);
				}
			}
			finally
			{
				// Runs even if building a button throws; true performs the pending layout so new
				// buttons get bounds, and Refresh repaints the whole bar.
				ResumeLayout(true);
				GroupedNavigationBar.Refresh();
			}
		}
		#endregion
		#region OnSizeChanged
		protected override void OnSizeChanged(EventArgs e)
		{
			base.OnSizeChanged(e);
			// A width change can move groups between the row and the menu, so the group part is
			// rebuilt; false reuses the standard menu buttons.
			DropDown.RebuildPopupMenu(false);
		}
		#endregion
		#region GetButtonByGroup
		NavigationBarOutlookIconBarHeaderButton GetButtonByGroup(NavigationBarGroup group)
		{
			// Throws KeyNotFoundException for a group that has no button.
			return _ButtonsByGroups[group];
		}
		#endregion

		/// <summary>
		/// Gets preferred size of the control.
		/// </summary>
		/// <param name="proposedSize">The proposed size. Width or height can be zero.</param>
		/// <returns>The preferred size of the control.</returns>
		public override Size GetPreferredSize(Size proposedSize)
		{
			// Height is the taller of the drop-down and the tallest image button. Width is the
			// drop-down width plus the widest single button, not the sum of all buttons; when
			// minimized only the drop-down width counts. Example: a 20 by 24 drop-down, tallest
			// button 28, widest 30 gives 50 by 28.
			Size preferredSize = Size.Empty;
			if (GroupedNavigationBar.OutlookIconBarDropDownVisible)
			{
				preferredSize = DropDown.GetPreferredSize(Size.Empty);
			}

			int buttonsMaximumHeight = GetGroupHeaderButtonsMaximumHeight();
			if (preferredSize.Height < buttonsMaximumHeight)
				preferredSize.Height = buttonsMaximumHeight;

			if (!GroupedNavigationBar.Minimized)
			{
				preferredSize.Width += GetGroupHeaderButtonsMaximumWidth();
			}

			return preferredSize;
		}

		#region GetGroupsThatDontFitInIconsRow
		/// <summary>
		/// Gets the groups that dont fit in icons row.
		/// </summary>
		/// <returns></returns>
		public List<NavigationBarGroup> GetGroupsThatDontFitInIconsRow()
		{
			var groupsThatFit = GetCountOfGroupsThatFitInIconsRow();
			var result = new List<NavigationBarGroup>();
			// Starts past the header groups and the fitting ones: with 2 headers, 3 fitting and 7
			// visible groups, indices 5 and 6 go to the menu.
			for (int i = GroupedNavigationBar.VisibleOutlookGroupHeadersCount + groupsThatFit; i < GroupedNavigationBar.VisibleGroupCount; i++)
			{
				var button = GroupHeaderButtons[i];
				result.Add(button.Group);
			}
			return result;
		}
		#endregion
		#region GetGroupsThatFitInIconsRow
		/// <summary>
		/// Gets the groups that fit in icons row.
		/// </summary>
		/// <returns></returns>
		public List<NavigationBarGroup> GetGroupsThatFitInIconsRow()
		{
			var groupsThatFit = GetCountOfGroupsThatFitInIconsRow();
			var result = new List<NavigationBarGroup>();
			// Same start as the overflow query, so the two lists split the non-header groups with
			// no overlap.
			for (int i = GroupedNavigationBar.VisibleOutlookGroupHeadersCount; i < GroupedNavigationBar.VisibleOutlookGroupHeadersCount + groupsThatFit; i++)
			{
				var button = GroupHeaderButtons[i];
				result.Add(button.Group);
			}
			return result;
		}
		#endregion
		#region GetCountOfGroupsThatFitInIconsRow
		/// <summary>
		/// Gets the count of groups that fit in icons row.
		/// </summary>
		/// <returns></returns>
		public int GetCountOfGroupsThatFitInIconsRow()
		{
			// DropDown is null while it is being constructed, and a minimized bar shows no icons.
			if ( DropDown == null )
				return 0;
			if ( DropDown.GroupedNavigationBar.Minimized )
				return 0;
			var displayRectangle = DisplayRectangle;

			var groupedNavigationBar = GroupedNavigationBar;
			// The row ends at the drop-down's left edge when it is visible, otherwise at the
			// content's right edge.
			int maxWidth = groupedNavigationBar.OutlookIconBarDropDownVisible ? DropDown.Bounds.Left : displayRectangle.Right;
			int groupsThatFit = 0;
			int x = displayRectangle.Left;
			// Greedy from the left: with left 2, limit 100 and 30-pixel buttons, x goes 32, 62,
			// 92, and the fourth would reach 122, so 3 fit. It stops at the first button that does
			// not fit, even if a later, narrower one would; imageless groups add nothing to x.
			for (int i = groupedNavigationBar.VisibleOutlookGroupHeadersCount; i < groupedNavigationBar.VisibleGroupCount; i++)
			{
				Size preferredSize = GroupHeaderButtons[i].GetPreferredSize(Size.Empty);
				if (x + preferredSize.Width > maxWidth)
					break;
				x += preferredSize.Width;
				groupsThatFit++;
			}
			return groupsThatFit;
		}
		#endregion

		#region Layout
		/// <summary>
		/// Performs layout of the control.
		/// </summary>
		/// <param name="levent">A LayoutEventArgs that contains the event data.</param>
		protected override void OnLayout(LayoutEventArgs levent)
		{
			// Outside Outlook mode the children keep their current bounds.
			if (GroupedNavigationBar.BehaviorMode != GroupedNavigationBarBehaviorMode.Outlook)
				return;
			Rectangle displayRectangle = DisplayRectangle;

			Size preferredSize;
			Rectangle clientElementBounds;
			int x = displayRectangle.Right;
			// The drop-down takes its preferred width at the far right, at full height; when
			// hidden it gets empty bounds and takes no space.
			if (GroupedNavigationBar.OutlookIconBarDropDownVisible)
			{
				preferredSize = DropDown.GetPreferredSize(Size.Empty);
				clientElementBounds = new Rectangle(x - preferredSize.Width, displayRectangle.Top, preferredSize.Width, displayRectangle.Height);
				DropDown.Bounds = clientElementBounds;
				x -= preferredSize.Width;
			}
			else
			{
				DropDown.Bounds = Rectangle.Empty;
			}

			if (!GroupedNavigationBar.Minimized)
			{
				List<NavigationBarGroup> groupsToFit = GetGroupsThatFitInIconsRow();

				// Placed from the last fitting group leftward, so the row stays right-aligned
				// against the drop-down while the groups still read in visible order from left to
				// right.
				for (int i = groupsToFit.Count - 1; i >= 0; i--)
				{
					Control groupHeaderButton = GetButtonByGroup(groupsToFit[i]);
					preferredSize = groupHeaderButton.GetPreferredSize(Size.Empty);
					clientElementBounds = new Rectangle(x - preferredSize.Width, displayRectangle.Top, preferredSize.Width, displayRectangle.Height);
					groupHeaderButton.Bounds = clientElementBounds;
					x -= preferredSize.Width;
				}

				// Header and overflowing groups get empty bounds, which hides their buttons.
				foreach (NavigationBarOutlookIconBarHeaderButton groupHeaderButton in GroupHeaderButtons)
				{
					if (!groupsToFit.Contains(groupHeaderButton.Group))
					{
						groupHeaderButton.Bounds = Rectangle.Empty;
					}
				}
			}
		}
		#endregion

		#region Painting
		#region PaintBackground
		protected override void PaintBackground(PaintEventArgs e)
		{
			base.PaintStandardBackground(e);
			GroupedNavigationBar.PaintManager.PaintOutlookIconBarBackground(this, e.Graphics);
		}
		#endregion
		#region GetGroupHeaderButtonSize
		internal Size GetGroupHeaderButtonSize(NavigationBarGroup group)
		{
			Padding padding = GroupedNavigationBar.PaintManager.GetOutlookIconBarHeaderButtonPadding(this);
			Image headerImage = GetGroupHeaderImage(group);
			if (headerImage != null)
			{
				// Scaled image size plus padding; a group without an image gets Size.Empty and
				// adds nothing to the row width or the maxima.
				return ContentScale.ScaleImageSize(headerImage.Size) + padding.Size;
			}
			else
			{
				return Size.Empty;
			}
		}
		#endregion
		#region GetGroupHeaderButtonsMaximumHeight
		internal int GetGroupHeaderButtonsMaximumHeight()
		{
			int height = 0;
			// Walks all Groups, hidden ones included.
			foreach (NavigationBarGroup group in GroupedNavigationBar.Groups)
			{
				int curHeight = GetGroupHeaderButtonSize(group).Height;
				if (height < curHeight)
					height = curHeight;
			}
			return height;
		}
		#endregion
		#region GetGroupHeaderButtonsMaximumWidth
		internal int GetGroupHeaderButtonsMaximumWidth()
		{
			int width = 0;
			foreach (NavigationBarGroup group in GroupedNavigationBar.Groups)
			{
				int curWidth = GetGroupHeaderButtonSize(group).Width;
				if (width < curWidth)
					width = curWidth;
			}
			return width;
		}
		#endregion

		#region GetVisibleHeaderImage
		internal Image GetGroupHeaderImage(NavigationBarGroup group)
		{
			Image image = group.SmallImage;
			// When the large image is chosen it is used even if null; there is no fallback to the
			// small one.
			if (UseLargeGroupHeaderImage)
			{
				image = group.LargeImage;
			}
			return image;
		}
		#endregion
		/// <summary>
		/// Large images only in the Default image mode and when small images are not forced for the
		/// icon bar.
		/// </summary>
		public bool UseLargeGroupHeaderImage { get { return 
			GroupedNavigationBar.GroupHeaderImageMode == GroupHeaderImageMode.Default && 
			!GroupedNavigationBar.DisplayOnlySmallImagesInOutlookIconBar
			; } }
		#endregion
	}
}

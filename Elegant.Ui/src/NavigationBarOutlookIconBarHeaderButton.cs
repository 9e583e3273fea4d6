using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Elegant.Ui
{
	/// <summary>
	/// Button in GroupedNavigationBarBehaviorMode.Outlook icon bar that represents a group header.
	/// </summary>
	[ToolboxItem(false)]
	public class NavigationBarOutlookIconBarHeaderButton : Control
	{
		public readonly NavigationBarOutlookIconBar IconBar;
		public readonly NavigationBarGroup Group;
		public readonly GroupedNavigationBar GroupedNavigationBar;

		public NavigationBarOutlookIconBarHeaderButton(GroupedNavigationBar groupedNavigationBar, NavigationBarOutlookIconBar iconBar, NavigationBarGroup group)
		{
			GroupedNavigationBar = groupedNavigationBar;
			IconBar = iconBar;
			Group = group;
			UpdateScreenTip();
			// The subscription lasts as long as the group, so a discarded button stays referenced
			// by the group's ToolTipChanged event.
			Group.ToolTipChanged += new EventHandler(Group_ToolTipChanged);
			AutoSize = true;
		}

		#region Group event handlers
		#region Group_ToolTipChanged
		void Group_ToolTipChanged(object sender, EventArgs e)
		{
			UpdateScreenTip();
		}
		#endregion
		#endregion

		#region UpdateScreenTip
		void UpdateScreenTip()
		{
			// The screen tip is kept in step with the group's tooltip, both in the constructor and
			// on every change.
			ScreenTip.Text = Group.ToolTip;
		}
		#endregion

		#region OnPaintForeground
		protected override void OnPaintForeground(PaintEventArgs e)
		{
			Image image = IconBar.GetGroupHeaderImage(Group);
			if (image == null)
				// no image, nothing to do, not even calculate it
				return;
			Rectangle displayRectangle = DisplayRectangle;
			Size imageSize = ContentScale.ScaleImageSize(image.Size);
			// The scaled image is centred within the padded display area. For example, a 24-wide
			// area with a 16-wide image gives a left offset of 4.
			Rectangle imageRectangle = new Rectangle(
				new Point(displayRectangle.Left + (displayRectangle.Width - imageSize.Width) / 2,
				displayRectangle.Top + (displayRectangle.Height - imageSize.Height) / 2),
				imageSize);
			e.Graphics.DrawImage(image, imageRectangle);
		}
		#endregion

		/// <summary>
		/// Gets preferred size of the control.
		/// </summary>
		/// <param name="proposedSize">The proposed size. Width or height can be zero.</param>
		/// <returns>The preferred size of the control.</returns>
		public override Size GetPreferredSize(Size proposedSize)
		{
			// The size comes from the icon bar, so layout and fit checks use exactly the same
			// measurement.
			return IconBar.GetGroupHeaderButtonSize(Group);
		}

		#region Painting
		protected override void PaintBackground(PaintEventArgs e)
		{
			base.PaintStandardBackground(e);
			GroupedNavigationBar.PaintManager.PaintOutlookIconBarHeaderButtonBackground(this, e.Graphics);
		}
		#endregion
	}
}

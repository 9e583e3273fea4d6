/*
 * Hosts group content in the bar's normal mode. It keeps a reference to the owning bar, allows
 * transparent back colors and mirrors its content in right-to-left layouts. Every layout pass is
 * handed to the bar's LayoutContentInNormalMode.
 */
using System.Windows.Forms;

namespace Elegant.Ui
{
	public class GroupedNavigationBarNormalModeContentContainer : Control
	{
		public readonly GroupedNavigationBar GroupedNavigationBar;

		public GroupedNavigationBarNormalModeContentContainer(GroupedNavigationBar groupedNavigationBar)
		{
			GroupedNavigationBar = groupedNavigationBar;

			SetStyle(ControlStyles.SupportsTransparentBackColor, true);
		}

		protected internal override bool FlipContentInRtlMode
		{
			get
			{
				return true;
			}
		}

		protected override void OnLayout(LayoutEventArgs levent)
		{
			GroupedNavigationBar.LayoutContentInNormalMode();
		}
	}
}

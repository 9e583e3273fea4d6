/*
 * A thin control with a north-south resize cursor that lets the user drag to change how many
 * Outlook group headers the bar shows. A left press captures the mouse, each move while captured
 * turns the cursor height into a header count on the owning bar, and a left release drops the
 * capture.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Elegant.Ui
{
	/// <summary>
	/// Provides support for changing the VisibleOutlookGroupHeadersCount property by dragging its bottom border, like with the Outlook 2003 command bar.
	/// </summary>
	[ToolboxItem(false)]
	public class NavigationBarOutlookHeadersSplitter : Control
	{
		public readonly GroupedNavigationBar GroupedNavigationBar;

		public NavigationBarOutlookHeadersSplitter(GroupedNavigationBar groupedNavigationBar)
		{
			GroupedNavigationBar = groupedNavigationBar;
			Cursor = Cursors.SizeNS;
		}

		#region Sizing and layout

			#region GetPreferredSize
			public override Size GetPreferredSize(Size proposedSize)
			{
				// Zero width: only the height comes from the paint manager, and the width is left
				// to the parent's layout.
				return new Size(0, GroupedNavigationBar.PaintManager.MeasureOutlookHeadersSplitterHeight(GroupedNavigationBar));
			}
			#endregion
		#endregion

		#region Painting
		protected override void PaintBackground(PaintEventArgs e)
		{
			base.PaintStandardBackground(e);
			GroupedNavigationBar.PaintManager.PaintOutlookHeadersSplitter(this, e.Graphics);
		}
		#endregion

		#region Mouse actions
			#region OnMouseDown
			protected override void OnMouseDown(MouseEventArgs e)
			{
				if (!Enabled | e.Button != MouseButtons.Left)
					return;
				Capture = true;
			}
			#endregion

			#region OnMouseUp
			protected override void OnMouseUp(MouseEventArgs e)
			{
				if (!Enabled | e.Button != MouseButtons.Left)
					return;
				Capture = false;
			}
			#endregion

			#region OnMouseMove
			protected override void OnMouseMove(MouseEventArgs e)
			{
				if (Enabled & Capture)
				{
					// Uses the cursor's screen position mapped to the bar's client area, not
					// e.Location, which is relative to this splitter. Dragging up grows the value:
					// with the headers' bottom at 300 and the cursor at 180, 120 pixels are
					// proposed, and the bar converts them to a count.
					int proposedHeadersHeight = GroupedNavigationBar.GetOutlookGroupHeadersBottom() - GroupedNavigationBar.PointToClient(Cursor.Position).Y;
					GroupedNavigationBar.VisibleOutlookGroupHeadersCount = GroupedNavigationBar.GetVisibleOutlookGroupHeadersCountByProposedHeadersHeight(proposedHeadersHeight);
				}
			}
			#endregion
		#endregion
	}
}

/*
 * Forwards header painting, expand-button layout, header measuring and bar background and
 * foreground painting to the paint manager that
 * GroupedNavigationBar.NavigationBarPaintManagerFactory exposes. That manager is read again on
 * every call, so a replaced manager takes effect on the next paint or layout. The class keeps no
 * state of its own: the caller supplies the element and, for painting, the Graphics. The
 * expand-button measure is the one member that forwards nothing and answers an empty size.
 */
using System.Drawing;
using System.Windows.Forms;

namespace Elegant.Ui
{
	/// <summary>
	/// Responsible for rendering GroupedNavigationBar's UI.
	/// </summary>
	public class GroupedNavigationBarDefaultPaintManager
	{
		// group headers
		#region ...
		public void PaintGroupHeaderBackground(NavigationBarGroupHeader header, Graphics g)
		{
			GroupedNavigationBar.NavigationBarPaintManagerFactory.GroupedNavigationBarPaintManager.PaintGroupHeaderBackground(header, g);
		}
		public void PaintGroupHeaderForeground(NavigationBarGroupHeader header, Graphics g)
		{
			GroupedNavigationBar.NavigationBarPaintManagerFactory.GroupedNavigationBarPaintManager.PaintGroupHeaderForeground(header, g);
		}

		public void PaintGroupHeaderExpandButton(NavigationBarGroupHeaderExpandButton button, Graphics g)
		{
			GroupedNavigationBar.NavigationBarPaintManagerFactory.GroupedNavigationBarPaintManager.PaintGroupHeaderExpandButton(button, g);
		}

		public void LayoutGroupHeaderExpandButton(NavigationBarGroupHeader header, NavigationBarGroupHeaderExpandButton button)
		{
			GroupedNavigationBar.NavigationBarPaintManagerFactory.GroupedNavigationBarPaintManager.LayoutGroupHeaderExpandButton(header, button);
		}
		public Size MeasureGroupHeaderExpandButton(NavigationBarGroupHeaderExpandButton button)
		{
			// default(Size) is 0 by 0, the same as Size.Empty; the factory's manager is not
			// consulted for this measure.
			return default(Size);
		}

		public Size MeasureGroupHeader(NavigationBarGroupHeader item)
		{
			return GroupedNavigationBar.NavigationBarPaintManagerFactory.GroupedNavigationBarPaintManager.MeasureGroupHeader(item);
		}
		#endregion

		// nav bar
		#region ...
		public void PaintNavigationBarBackground(GroupedNavigationBar control, Graphics g)
		{
			GroupedNavigationBar.NavigationBarPaintManagerFactory.GroupedNavigationBarPaintManager.PaintNavigationBarBackground(control, g);
		}
		public void PaintNavigationBarForeground(GroupedNavigationBar control, Graphics g)
		{
			GroupedNavigationBar.NavigationBarPaintManagerFactory.GroupedNavigationBarPaintManager.PaintNavigationBarForeground(control, g);
		}
		#endregion
	}
}

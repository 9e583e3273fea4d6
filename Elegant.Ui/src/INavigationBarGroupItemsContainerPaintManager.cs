/*
 * Declares the theme contract for a group's item container: painting the container and each item's
 * background and foreground, finding where an item's text and image go, and measuring an item
 * along with its text's preferred size.
 */
namespace Elegant.Ui
{
	using System;
	using System.Drawing;

	public interface INavigationBarGroupItemsContainerPaintManager : IPaintManager, IDisposable
	{
		void PaintContainerBackground(NavigationBarGroupItemsContainer control, Graphics g);
		void PaintItemBackground(NavigationBarItem item, Graphics g);
		void PaintItemForeground(NavigationBarItem item, Graphics g);
		/// <summary>
		/// Both rectangles are returned through out parameters, so a single call yields the text
		/// and image placement together.
		/// </summary>
		void GetItemPartsBounds(NavigationBarItem item, Graphics g, out Rectangle textRect, out Rectangle imageRect);
		Size MeasureItem(NavigationBarItem item, out Size textPreferredSize);
	}
}

/*
 * Declares the two directions, Left and Right, for the caption's minimize button.
 */
namespace Elegant.Ui
{
	public enum NavigationBarCaptionMinimizeButtonDirection
	{
		Left,
		Right
	}
}

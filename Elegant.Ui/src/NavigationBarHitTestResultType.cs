/*
 * Declares the three hit test results for a navigation bar: an item, a group or anything else.
 */
namespace Elegant.Ui
{
	public enum NavigationBarHitTestResultType
	{
		Item,
		Group,
		Other
	}
}

/*
 * Declares the three behavior modes a grouped navigation bar can use: Normal, Accordion and
 * Outlook.
 */
namespace Elegant.Ui
{
	public enum GroupedNavigationBarBehaviorMode
	{
		Normal,
		Accordion,
		Outlook
	}
}

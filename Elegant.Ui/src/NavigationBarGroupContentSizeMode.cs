/*
 * Declares the three ways a group's content size can be chosen: Auto, UsePreferredSize and
 * UseSize.
 */
namespace Elegant.Ui
{
	public enum NavigationBarGroupContentSizeMode
	{
		Auto,
		UsePreferredSize,
		UseSize
	}
}

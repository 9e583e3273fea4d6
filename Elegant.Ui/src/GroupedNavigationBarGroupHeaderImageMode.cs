/*
 * Declares the three ways group header images can be shown: large, small or not at all.
 */
namespace Elegant.Ui
{
	public enum GroupedNavigationBarGroupHeaderImageMode
	{
		LargeImages,
		SmallImages,
		DontDisplayImages
	}
}

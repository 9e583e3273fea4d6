/*
 * Declares the seven ways an item can show its image and text: large or small image with text
 * beside or below, image alone, or text alone.
 */
namespace Elegant.Ui
{
	public enum GroupedNavigationBarItemDisplayMode
	{
		LargeImageTextHorizontal,
		SmallImageTextHorizontal,
		LargeImageTextVertical,
		SmallImageTextVertical,
		LargeImage,
		SmallImage,
		TextWithoutImage
	}
}

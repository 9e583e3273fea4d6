/*
 * Lays out, measures and paints the foreground of navigation bar items for each
 * GroupedNavigationBarItemDisplayMode, leaving the container and item backgrounds and the four
 * text colors to subclasses. GetItemPartsBounds and MeasureItem each switch on the item's display
 * mode and hand off to a protected per-mode helper; the small and large image variants share one
 * helper that receives the chosen image. PaintItemForeground first asks GetItemPartsBounds for the
 * text and image rectangles, then draws the image and, through DrawItemText, the text into them.
 * Bounds and measurement are computed by separate helpers that share the padding, MeasureItemText
 * and the two image-to-text distances, so a change to one layout needs the matching change in the
 * other.
 */
namespace Elegant.Ui
{
	using System;
	using System.Drawing;

	public abstract class NavigationBarGroupItemsContainerPaintManagerBase : INavigationBarGroupItemsContainerPaintManager
	{
		public abstract void PaintContainerBackground(NavigationBarGroupItemsContainer control, Graphics g);
		public abstract void PaintItemBackground(NavigationBarItem item, Graphics g);

		/// <summary>
		/// Draws into the rectangles from GetItemPartsBounds; a missing image is skipped and empty
		/// text is skipped inside DrawItemText. An unknown display mode never reaches this switch,
		/// because GetItemPartsBounds throws first.
		/// </summary>
		public virtual void PaintItemForeground(NavigationBarItem item, Graphics g)
		{
			Rectangle textRect;
			Rectangle imageRect;

			GetItemPartsBounds(item, g, out textRect, out imageRect);

			Image smallImage = item.GetSmallImage();
			Image largeImage = item.GetLargeImage();

			switch (item.GetDisplayMode())
			{
				// In the two image-only modes, no text is drawn even when the item has text.
				case GroupedNavigationBarItemDisplayMode.LargeImage:
					if (largeImage != null)
						g.DrawImage(largeImage, imageRect);
					break;
				case GroupedNavigationBarItemDisplayMode.SmallImage:
					if (smallImage != null)
						g.DrawImage(smallImage, imageRect);
					break;
				case GroupedNavigationBarItemDisplayMode.SmallImageTextHorizontal:
				case GroupedNavigationBarItemDisplayMode.SmallImageTextVertical:
					if (smallImage != null)
						g.DrawImage(smallImage, imageRect);
					DrawItemText(item, textRect, g);
					break;
				case GroupedNavigationBarItemDisplayMode.LargeImageTextHorizontal:
				case GroupedNavigationBarItemDisplayMode.LargeImageTextVertical:
					if (largeImage != null)
						g.DrawImage(largeImage, imageRect);
					DrawItemText(item, textRect, g);
					break;
				case GroupedNavigationBarItemDisplayMode.TextWithoutImage:
					DrawItemText(item, textRect, g);
					break;
			}
		}

		/// <summary>
		/// Sends each display mode to its own bounds helper; any value outside the seven modes
		/// throws ApplicationException.
		/// </summary>
		public virtual void GetItemPartsBounds(NavigationBarItem item, Graphics g, out Rectangle textRect, out Rectangle imageRect)
		{
			switch (item.GetDisplayMode())
			{
				case GroupedNavigationBarItemDisplayMode.LargeImage:
					GetItemPartsBoundsInLargeImageMode(item, g, out textRect, out imageRect);
					break;
				case GroupedNavigationBarItemDisplayMode.SmallImage:
					GetItemPartsBoundsInSmallImageMode(item, g, out textRect, out imageRect);
					break;
				case GroupedNavigationBarItemDisplayMode.SmallImageTextHorizontal:
					GetItemPartsBoundInSmallImageTextHorizontalMode(item, g, out textRect, out imageRect);
					break;
				case GroupedNavigationBarItemDisplayMode.LargeImageTextHorizontal:
					GetItemPartsBoundsInLargeImageTextHorizontalMode(item, g, out textRect, out imageRect);
					break;
				case GroupedNavigationBarItemDisplayMode.LargeImageTextVertical:
					GetItemPartsBoundsInLargeImageTextVerticalMode(item, g, out textRect, out imageRect);
					break;
				case GroupedNavigationBarItemDisplayMode.SmallImageTextVertical:
					GetItemPartsBoundsInSmallImageTextVerticalMode(item, g, out textRect, out imageRect);
					break;
				case GroupedNavigationBarItemDisplayMode.TextWithoutImage:
					GetItemPartsBoundsInTextWithoutImageMode(item, g, out textRect, out imageRect);
					break;
				default:
					throw new ApplicationException();
			}
		}

		/// <summary>
		/// The image rectangle stays empty. The text spans the full padded width and is centered
		/// vertically; for example, a padded height of 30 and a text height of 14 put the text 8
		/// pixels below the padded top.
		/// </summary>
		protected virtual void GetItemPartsBoundsInTextWithoutImageMode(NavigationBarItem item, Graphics g, out Rectangle textRect, out Rectangle imageRect)
		{
			textRect = Rectangle.Empty;
			imageRect = Rectangle.Empty;

			// All bounds helpers work inside the rectangle Control.DeflateRectangle returns for
			// the item's client rectangle and padding.
			Rectangle client = Control.DeflateRectangle(item.ClientRectangle, item.GetPadding());

			if (!(String.IsNullOrEmpty(item.Text)))
			{
				Size textSize = MeasureItemText(item);
				int top = client.Top + ((client.Height - textSize.Height) / 2);
				textRect = new Rectangle(client.Left, top, client.Width, textSize.Height);
			}
		}

		protected virtual void GetItemPartsBoundsInLargeImageTextVerticalMode(NavigationBarItem item, Graphics g, out Rectangle textRect, out Rectangle imageRect)
		{
			GetItemPartsBoundsInImageWithTextVerticalMode(item, g, item.GetLargeImage(), out textRect, out imageRect);
		}

		protected virtual void GetItemPartsBoundsInSmallImageTextVerticalMode(NavigationBarItem item, Graphics g, out Rectangle textRect, out Rectangle imageRect)
		{
			GetItemPartsBoundsInImageWithTextVerticalMode(item, g, item.GetSmallImage(), out textRect, out imageRect);
		}

		/// <summary>
		/// Stacks a horizontally centered image at the top and the text below it, with a gap of
		/// ItemImageToTextVerticalDistance. For example, with a padded left of 0 and width of 64, a
		/// 32x32 image sits at x 16, and a 40-pixel-wide text starts at x 12 and 37 pixels below
		/// the top.
		/// </summary>
		protected virtual void GetItemPartsBoundsInImageWithTextVerticalMode(NavigationBarItem item, Graphics g, Image image, out Rectangle textRect, out Rectangle imageRect)
		{
			textRect = Rectangle.Empty;
			imageRect = Rectangle.Empty;

			Rectangle client = Control.DeflateRectangle(item.ClientRectangle, item.GetPadding());
			int top = client.Top;

			if (image != null)
			{
				imageRect = new Rectangle(
					client.Left + ((client.Width - image.Width) / 2),
					top,
					image.Width,
					image.Height);
				// The gap is added only when an image exists, so text-only items start at the
				// padded top.
				top += image.Height + ItemImageToTextVerticalDistance;
			}

			if (!(String.IsNullOrEmpty(item.Text)))
			{
				Size textSize = MeasureItemText(item);
				int left = client.Left + ((client.Width - textSize.Width) / 2);
				textRect = new Rectangle(
					left,
					top,
					Math.Min(client.Width, textSize.Width),
					textSize.Height);
			}
		}

		protected virtual void GetItemPartsBoundsInLargeImageTextHorizontalMode(NavigationBarItem item, Graphics g, out Rectangle textRect, out Rectangle imageRect)
		{
			GetItemPartsBoundsInImageWithTextHorizontalMode(item, g, item.GetLargeImage(), out textRect, out imageRect);
		}

		/// <summary>
		/// Puts the image at the padded left, centered vertically, and the text after it, centered
		/// vertically. For example, with a padded left of 4 and width of 100, a 16-pixel image
		/// moves the text start to 25 and shrinks its width to 79.
		/// </summary>
		protected virtual void GetItemPartsBoundsInImageWithTextHorizontalMode(NavigationBarItem item, Graphics g, Image image, out Rectangle textRect, out Rectangle imageRect)
		{
			imageRect = Rectangle.Empty;
			textRect = Rectangle.Empty;

			Rectangle client = Control.DeflateRectangle(item.ClientRectangle, item.GetPadding());
			int left = client.Left;

			if (image != null)
			{
				imageRect = new Rectangle(
					client.Left,
					client.Top + ((client.Height - image.Height) / 2),
					image.Width,
					image.Height);
				left += image.Width + ItemImageToTextHorizontalDistance;
				// Narrowing client here keeps the text rectangle's right edge at the padded right
				// edge.
				client.Width -= (image.Width + ItemImageToTextHorizontalDistance);
			}

			if (!(String.IsNullOrEmpty(item.Text)))
			{
				Size textSize = MeasureItemText(item);
				int top = client.Top + ((client.Height - textSize.Height) / 2);
				textRect = new Rectangle(left, top, client.Width, textSize.Height);
			}
		}

		/// <summary>
		/// Centers the image both ways in the padded area and always leaves the text rectangle
		/// empty; with no image, both rectangles are empty.
		/// </summary>
		protected virtual void GetItemPartsBoundsInImageMode(NavigationBarItem item, Graphics g, Image image, out Rectangle textRect, out Rectangle imageRect)
		{
			textRect = Rectangle.Empty;

			if (image == null)
			{
				imageRect = Rectangle.Empty;
				return;
			}

			Rectangle rect = Control.DeflateRectangle(item.ClientRectangle, item.GetPadding());
			imageRect = new Rectangle(
				rect.Left + ((rect.Width - image.Width) / 2),
				rect.Top + ((rect.Height - image.Height) / 2),
				image.Width,
				image.Height);
		}

		/// <summary>
		/// Empty or null text draws nothing. For the color, disabled takes precedence over hovered,
		/// and selected then overrides every other state, including disabled.
		/// </summary>
		protected virtual void DrawItemText(NavigationBarItem item, Rectangle rectangle, Graphics g)
		{
			if (String.IsNullOrEmpty(item.Text))
				return;

			Color color = ItemNormalTextColor;

			if (!item.Enabled)
			{
				color = ItemDisabledTextColor;
			}
			else if (item.Hovered)
			{
				color = ItemHoveredTextColor;
			}

			if (item.Selected)
			{
				color = ItemSelectedTextColor;
			}

			// Uses the item's native font handle with vertical centering and end ellipsis, so text
			// that is too long is cut off with an ellipsis within the rectangle.
			GdiUtilities.DrawText(
				(Control) item,
				g,
				rectangle,
				item.GetItemsNativeFont().FontHandle,
				color,
				(int) (GdiDrawTextFormatFlags.DT_VCENTER | GdiDrawTextFormatFlags.DT_END_ELLIPSIS),
				item.Text);
		}

		protected virtual void GetItemPartsBoundInSmallImageTextHorizontalMode(NavigationBarItem item, Graphics g, out Rectangle textRect, out Rectangle imageRect)
		{
			GetItemPartsBoundsInImageWithTextHorizontalMode(item, g, item.GetSmallImage(), out textRect, out imageRect);
		}

		protected virtual void GetItemPartsBoundsInSmallImageMode(NavigationBarItem item, Graphics g, out Rectangle textRect, out Rectangle imageRect)
		{
			GetItemPartsBoundsInImageMode(item, g, item.GetSmallImage(), out textRect, out imageRect);
		}

		protected virtual void GetItemPartsBoundsInLargeImageMode(NavigationBarItem item, Graphics g, out Rectangle textRect, out Rectangle imageRect)
		{
			GetItemPartsBoundsInImageMode(item, g, item.GetLargeImage(), out textRect, out imageRect);
		}

		/// <summary>
		/// Returns Size.Empty for null or empty text; otherwise it measures the text with the
		/// item's native font. It needs no Graphics, so both measurement and layout can call it.
		/// </summary>
		protected virtual Size MeasureItemText(NavigationBarItem item)
		{
			string itemText = item.Text;

			if (String.IsNullOrEmpty(itemText))
			{
				return Size.Empty;
			}

			return GdiUtilities.MeasureText(
				Rectangle.Empty,
				item.GetItemsNativeFont().FontHandle,
				0,
				itemText);
		}

		/// <summary>
		/// A gap of 5 pixels is used by both the horizontal bounds helper and the horizontal
		/// measurement, so overriding it changes both consistently.
		/// </summary>
		protected virtual int ItemImageToTextHorizontalDistance
		{
			get
			{
				return 5;
			}
		}

		/// <summary>
		/// A gap of 5 pixels is shared by the vertical bounds helper and the vertical measurement.
		/// </summary>
		protected virtual int ItemImageToTextVerticalDistance
		{
			get
			{
				return 5;
			}
		}

		/// <summary>
		/// Fills textPreferredSize only in modes that show text; in the two image-only modes it
		/// stays Size.Empty. An unknown mode throws ApplicationException.
		/// </summary>
		public virtual Size MeasureItem(NavigationBarItem item, out Size textPreferredSize)
		{
			textPreferredSize = Size.Empty;

			switch (item.GetDisplayMode())
			{
				case GroupedNavigationBarItemDisplayMode.LargeImage:
					return MeasureItemInLargeImageMode(item);
				case GroupedNavigationBarItemDisplayMode.SmallImage:
					return MeasureItemInSmallImageMode(item);
				case GroupedNavigationBarItemDisplayMode.SmallImageTextHorizontal:
					return MeasureItemInSmallImageTextHorizontalMode(item, out textPreferredSize);
				case GroupedNavigationBarItemDisplayMode.LargeImageTextHorizontal:
					return MeasureItemInLargeImageTextHorizontalMode(item, out textPreferredSize);
				case GroupedNavigationBarItemDisplayMode.LargeImageTextVertical:
					return MeasureItemInLargeImageTextVerticalMode(item, out textPreferredSize);
				case GroupedNavigationBarItemDisplayMode.SmallImageTextVertical:
					return MeasureItemInSmallImageTextVerticalMode(item, out textPreferredSize);
				case GroupedNavigationBarItemDisplayMode.TextWithoutImage:
					return MeasureItemInTextWithoutImageMode(item, out textPreferredSize);
				default:
					throw new ApplicationException();
			}
		}

		protected virtual Size MeasureItemInTextWithoutImageMode(NavigationBarItem item, out Size textPreferredSize)
		{
			textPreferredSize = MeasureItemText(item);
			// With empty text, the result is just the padding size.
			return item.GetPadding().Size + textPreferredSize;
		}

		protected virtual Size MeasureItemInLargeImageTextVerticalMode(NavigationBarItem item, out Size textPreferredSize)
		{
			return MeasureItemInImageWithTextVerticalMode(item, item.GetLargeImage(), out textPreferredSize);
		}

		protected virtual Size MeasureItemInSmallImageTextVerticalMode(NavigationBarItem item, out Size textPreferredSize)
		{
			return MeasureItemInImageWithTextVerticalMode(item, item.GetSmallImage(), out textPreferredSize);
		}

		/// <summary>
		/// The width is the larger of the image and text widths; the height is the image height,
		/// plus the gap, plus the text height. For example, a 32x32 image, 50x14 text and a padding
		/// size of 8x8 give (50+8) by (32+5+14+8), which is 58x59.
		/// </summary>
		protected virtual Size MeasureItemInImageWithTextVerticalMode(NavigationBarItem item, Image image, out Size textPreferredSize)
		{
			Size imageSize = new Size();

			if (image != null)
				imageSize = image.Size;

			string itemText = item.Text;

			if (image != null && !string.IsNullOrEmpty(itemText))
			{
				// The gap counts only when both an image and text are present, matching the bounds
				// helper.
				imageSize.Height += ItemImageToTextVerticalDistance;
			}

			textPreferredSize = Size.Empty;

			if (!string.IsNullOrEmpty(itemText))
			{
				textPreferredSize = MeasureItemText(item);
				imageSize.Height += textPreferredSize.Height;

				if (imageSize.Width < textPreferredSize.Width)
				{
					imageSize.Width = textPreferredSize.Width;
				}
			}

			return imageSize + item.GetPadding().Size;
		}

		protected virtual Size MeasureItemInLargeImageTextHorizontalMode(NavigationBarItem item, out Size textPreferredSize)
		{
			return MeasureItemInImageWithTextHorizontalMode(item, item.GetLargeImage(), out textPreferredSize);
		}

		/// <summary>
		/// The width is the image width, plus the gap, plus the text width; the height is the
		/// larger of the two heights. For example, a 16x16 image and 60x14 text give 81x16 before
		/// padding is added.
		/// </summary>
		protected virtual Size MeasureItemInImageWithTextHorizontalMode(NavigationBarItem item, Image image, out Size textPreferredSize)
		{
			Size imageSize = new Size();

			if (image != null)
				imageSize = image.Size;

			string itemText = item.Text;

			if (image != null && !string.IsNullOrEmpty(itemText))
			{
				imageSize.Width += ItemImageToTextHorizontalDistance;
			}

			textPreferredSize = Size.Empty;

			if (!string.IsNullOrEmpty(itemText))
			{
				textPreferredSize = MeasureItemText(item);

				imageSize.Width += textPreferredSize.Width;
				if (imageSize.Height < textPreferredSize.Height)
				{
					imageSize.Height = textPreferredSize.Height;
				}
			}

			return imageSize + item.GetPadding().Size;
		}

		/// <summary>
		/// With no image, only the padding size is returned.
		/// </summary>
		protected virtual Size MeasureItemInImageMode(NavigationBarItem item, Image image)
		{
			Size imageSize = new Size();

			if (image != null)
				imageSize = image.Size;

			return imageSize + item.GetPadding().Size;
		}

		protected virtual Size MeasureItemInSmallImageTextHorizontalMode(NavigationBarItem item, out Size textPreferredSize)
		{
			return MeasureItemInImageWithTextHorizontalMode(item, item.GetSmallImage(), out textPreferredSize);
		}

		protected virtual Size MeasureItemInLargeImageMode(NavigationBarItem item)
		{
			return MeasureItemInImageMode(item, item.GetLargeImage());
		}

		protected virtual Size MeasureItemInSmallImageMode(NavigationBarItem item)
		{
			return MeasureItemInImageMode(item, item.GetSmallImage());
		}

		/// <summary>
		/// The four abstract colors are chosen by DrawItemText according to the item's state.
		/// </summary>
		protected abstract Color ItemNormalTextColor
		{
			get;
		}

		protected abstract Color ItemSelectedTextColor
		{
			get;
		}

		protected abstract Color ItemHoveredTextColor
		{
			get;
		}

		protected abstract Color ItemDisabledTextColor
		{
			get;
		}

		#region IDisposable Members

		/// <summary>
		/// Does nothing; the base class holds nothing that needs releasing.
		/// </summary>
		public void Dispose()
		{
		}

		#endregion
	}
}

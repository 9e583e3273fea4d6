/*
 * Measures and paints the theme-independent parts of a grouped navigation bar: group headers
 * (normal and minimized), caption text, the caption minimize and close buttons, and the vertical
 * title of the minimized content drop-down. Backgrounds, glyph sizes and theme images, colors and
 * paddings are left abstract for subclasses. Header measuring and painting both call
 * GetGroupHeaderImage and the same padding properties, so the measured size matches where content
 * is drawn. Caption buttons are measured as image size plus padding and painted at that padding's
 * top-left offset. Dispose holds nothing to release.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Elegant.Ui
{
	public abstract class GroupedNavigationBarPaintManagerBase : IGroupedNavigationBarPaintManager
	{
		/// <summary>
		/// Gap added after each header element (image, expand button, title) when measuring, and
		/// between the expand button or image and the text when painting.
		/// </summary>
		protected const int GroupHeaderElementsSpacing = 4;

		public abstract void PaintGroupHeaderBackground(NavigationBarGroupHeader header, Graphics g);

		public abstract void PaintGroupHeaderForeground(NavigationBarGroupHeader header, Graphics g);

		public abstract int MeasureGroupHeaderUpperBorderLineHeight(GroupedNavigationBar control);

		public abstract void PaintGroupHeaderUpperBorderLine(NavigationBarGroupHeaderUpperBorderLine control, Graphics g);

		public abstract void PaintGroupHeaderExpandButton(NavigationBarGroupHeaderExpandButton button, Graphics g);

		public abstract void LayoutGroupHeaderExpandButton(NavigationBarGroupHeader header, NavigationBarGroupHeaderExpandButton button);

		public abstract Size MeasureGroupHeaderExpandButton(NavigationBarGroupHeaderExpandButton button, Graphics g);

		/// <summary>
		/// True only when the group is expanded and the bar is not in TabbedGroups mode, so in
		/// tabbed mode an expanded header is never drawn in its pressed state.
		/// </summary>
		public static bool IsHeaderPressed(NavigationBarGroup group)
		{
			return group.Expanded && (group.GroupedNavigationBar.BehaviorMode != GroupedNavigationBarBehaviorMode.TabbedGroups);
		}

		public abstract void PaintOutlookIconBarHeaderButtonBackground(NavigationBarOutlookIconBarHeaderButton control, Graphics g);

		public abstract void PaintNavigationBarBackground(GroupedNavigationBar control, Graphics g);

		public abstract System.Windows.Forms.Padding GetNavigationBarBorderSize(GroupedNavigationBar control, Graphics g);

		public abstract int MeasureOutlookHeadersSplitterHeight(GroupedNavigationBar control);

		public abstract void PaintOutlookHeadersSplitter(NavigationBarOutlookHeadersSplitter control, Graphics g);

		public abstract void PaintCaptionBackground(NavigationBarCaption control, Graphics g);

		public abstract void PaintOutlookIconBarBackground(NavigationBarOutlookIconBar control, Graphics g);

		protected abstract Color CaptionTextColor { get; }

		public abstract System.Windows.Forms.Padding GetOutlookIconBarPadding(NavigationBarOutlookIconBar control);

		public abstract System.Windows.Forms.Padding GetOutlookIconBarHeaderButtonPadding(NavigationBarOutlookIconBar control);

		public abstract void PaintNavigationBarOutlookIconBarDropDownBackground(NavigationBarOutlookIconBarDropDown control, Graphics g);

		public abstract void PaintNavigationBarOutlookIconBarDropDownForeground(NavigationBarOutlookIconBarDropDown control, Graphics g);

		public abstract Size MeasureNavigationBarOutlookIconBarDropDown(NavigationBarOutlookIconBarDropDown control, Graphics g);

		public abstract void PaintNavigationBarMinimizeButtonBackground(NavigationBarCaptionMinimizeButton control, Graphics g);

		protected abstract Image MinimizeButtonLeftImage { get; }
		protected abstract Image MinimizeButtonRightImage { get; }
		protected abstract System.Windows.Forms.Padding MinimizeButtonPadding { get; }

		public abstract void PaintNavigationBarCloseButtonBackground(NavigationBarCaptionCloseButton control, Graphics g);

		protected abstract Image CloseButtonImage { get; }
		protected abstract System.Windows.Forms.Padding CloseButtonPadding { get; }

		public abstract void PaintNavigationBarMinimizedContentDropDownBackground(NavigationBarOutlookMinimizedContentDropDown control, Graphics g);

		protected abstract Color CaptionMinimizedContentDropDownTextColor { get; }

		public abstract void PaintNavigationBarMinimizedContentPopupChildControlBackground(NavigationBarOutlookMinimizedContentPopupChildControl control, Graphics g);

		public abstract System.Windows.Forms.Padding GetNavigationBarMinimizedContentPopupChildControlPadding(NavigationBarOutlookMinimizedContentPopupChildControl control, Graphics g);

		public abstract void PaintNavigationBarMinimizedContentPopupHResizerBackground(NavigationBarOutlookMinimizedContentPopupHResizer control, Graphics g);

		public abstract int MeasureNavigationBarMinimizedContentPopupHResizerWidth(NavigationBarOutlookMinimizedContentPopupHResizer control, Graphics g);

		/// <summary>
		/// Left 5 and 3 on the other sides, so it adds 8 to the width and 6 to the height of a
		/// measured header; the derived layout also uses its Right to right-align the expand
		/// button.
		/// </summary>
		private readonly System.Windows.Forms.Padding _GroupHeaderPadding = new System.Windows.Forms.Padding(5, 3, 3, 3);
		protected virtual System.Windows.Forms.Padding GroupHeaderPadding
		{
			get
			{
				return _GroupHeaderPadding;
			}
		}

		/// <summary>
		/// 2 on every side, so a minimized header with no image measures 4x4.
		/// </summary>
		private readonly System.Windows.Forms.Padding _GroupHeaderMinimizedPadding = new System.Windows.Forms.Padding(2);
		protected virtual System.Windows.Forms.Padding GroupHeaderMinimizedPadding
		{
			get
			{
				return _GroupHeaderMinimizedPadding;
			}
		}

		/// <summary>
		/// DontDisplayImages still returns the small image while the bar is minimized, because
		/// minimized headers are measured and painted from the image alone. Without it they would
		/// be bare padding. An unknown mode throws ApplicationException.
		/// </summary>
		protected virtual Image GetGroupHeaderImage(NavigationBarGroup g)
		{
			switch (g.GroupedNavigationBar.GroupHeaderImageMode)
			{
				case GroupedNavigationBarGroupHeaderImageMode.DontDisplayImages:
					if (!g.GroupedNavigationBar.Minimized)
						return null;
					return g.SmallImage;
				case GroupedNavigationBarGroupHeaderImageMode.LargeImages:
					return g.LargeImage;
				case GroupedNavigationBarGroupHeaderImageMode.SmallImages:
					return g.SmallImage;
				default:
					throw new ApplicationException();
			}
		}

		/// <summary>
		/// Widths add up and the height is the tallest element. Example: a scaled 16x16 image, a
		/// 12x12 expand button and a 50x13 title give width 16+4+12+4+50+4 = 90 and height 16, plus
		/// padding (8,6) = 98x22. With no image, no button and an empty title, only the padding
		/// remains.
		/// </summary>
		public virtual Size MeasureGroupHeader(NavigationBarGroupHeader item)
		{
			Size size = Size.Empty;
			// group image
			Image image = GetGroupHeaderImage(item.Group);
			if (image != null)
			{
				size = ContentScale.ScaleImageSize(image.Size);
				size.Width += GroupHeaderElementsSpacing;
			}
			// expand button
			if (item.Group.GroupedNavigationBar.NeedToDisplayExpandButton(item.Group))
			{
				Size expandButtonSize = item.ExpandButton.GetPreferredSize(Size.Empty);
				if (expandButtonSize.Height > size.Height)
					size.Height = expandButtonSize.Height;
				size.Width += expandButtonSize.Width + GroupHeaderElementsSpacing;
			}
			// group title
			if (!String.IsNullOrEmpty(item.Group.Title))
			{
				Size textSize = GetGroupHeaderTitleTextSize(item.Group);
				if (textSize.Height > size.Height)
					size.Height = textSize.Height;
				size.Width += textSize.Width + GroupHeaderElementsSpacing;
			}
			// add paddings
			return size + GroupHeaderPadding.Size;
		}

		/// <summary>
		/// Only the image counts here; the title and the expand button are ignored, so a 16x16
		/// scaled image gives 20x20.
		/// </summary>
		public virtual Size MeasureGroupHeaderMinimized(NavigationBarGroupHeader item)
		{
			Size size = Size.Empty;
			// group image
			Image image = GetGroupHeaderImage(item.Group);
			if (image != null)
			{
				size = ContentScale.ScaleImageSize(image.Size);
			}
			// add paddings
			return size + GroupHeaderMinimizedPadding.Size;
		}

		/// <summary>
		/// Measured with the bar's group header native font handle and flag value 4, against an
		/// empty rectangle. Measurement and painting both use it, so centering the text uses the
		/// measured height.
		/// </summary>
		protected virtual Size GetGroupHeaderTitleTextSize(NavigationBarGroup group)
		{
			return GdiUtilities.MeasureText(Rectangle.Empty, group.GroupedNavigationBar.GroupHeaderNativeFont.FontHandle, 4, group.Title);
		}

		/// <summary>
		/// Centers the image in the header at its own size with integer division. Example: a 24x24
		/// client area and a 16x16 image draw at (4,4).
		/// </summary>
		public virtual void PaintGroupHeaderForegroundMinimized(NavigationBarGroupHeader header, Graphics g)
		{
			Image image = GetGroupHeaderImage(header.Group);
			if (image != null)
			{
				Rectangle clientRectangle = header.ClientRectangle;
				Size imageSize = image.Size;
				g.DrawImage(image, new Rectangle(new Point(clientRectangle.X + (clientRectangle.Width - imageSize.Width)/2, clientRectangle.Y + (clientRectangle.Height - imageSize.Height)/2), imageSize));
			}
		}

		/// <summary>
		/// Draws nothing by default; a theme can override it to paint over the whole bar.
		/// </summary>
		public virtual void PaintNavigationBarForeground(GroupedNavigationBar control, Graphics g)
		{
		}

		public virtual void PaintCaptionText(NavigationBarCaption control, Graphics g, Rectangle textRectangle)
		{
			// The bar's Text is drawn with the same font handle and flag value that
			// MeasureCaptionText uses, so the painted text fits the measured size.
			GdiUtilities.DrawText(control, g, textRectangle, control.GroupedNavigationBar.CaptionNativeFont.FontHandle, CaptionTextColor, 32768, control.GroupedNavigationBar.Text);
		}

		public Size MeasureCaptionText(NavigationBarCaption control, Graphics g)
		{
			return GdiUtilities.MeasureText(Rectangle.Empty, control.GroupedNavigationBar.CaptionNativeFont.FontHandle, 32768, control.GroupedNavigationBar.Text);
		}

		/// <summary>
		/// Minimizing flips the configured direction. Example: with direction Left, a minimized bar
		/// shows the right image.
		/// </summary>
		private Image GetMinimizeButtonImage(NavigationBarCaptionMinimizeButton control)
		{
			GroupedNavigationBar groupedNavigationBar = control.GroupedNavigationBar;
			bool left = (groupedNavigationBar.MinimizeButtonDirection == NavigationBarCaptionMinimizeButtonDirection.Left);
			if (groupedNavigationBar.Minimized)
				left = !left;
			if (left)
				return MinimizeButtonLeftImage;
			else
				return MinimizeButtonRightImage;
		}

		public virtual void PaintNavigationBarMinimizeButtonForeground(NavigationBarCaptionMinimizeButton control, Graphics g)
		{
			Image image = GetMinimizeButtonImage(control);
			System.Windows.Forms.Padding paddings = MinimizeButtonPadding;
			// Drawn at the padding's left/top offset and at the image's own size, which fills the
			// space MeasureNavigationBarMinimizeButton reserves.
			g.DrawImage(image, new Rectangle(new Point(paddings.Left, paddings.Top), image.Size));
		}

		public virtual Size MeasureNavigationBarMinimizeButton(NavigationBarCaptionMinimizeButton control, Graphics g)
		{
			// Example: an 8x8 image with padding (2,3,2,3) measures 12x14. The image follows the
			// minimized state, so the size can change when the bar minimizes.
			return GetMinimizeButtonImage(control).Size + MinimizeButtonPadding.Size;
		}

		public virtual void PaintNavigationBarCloseButtonForeground(NavigationBarCaptionCloseButton control, Graphics g)
		{
			Image image = CloseButtonImage;
			System.Windows.Forms.Padding paddings = CloseButtonPadding;
			// Same placement rule as the minimize button: the padding offset plus the image size,
			// which matches MeasureNavigationBarCloseButton.
			g.DrawImage(image, new Rectangle(new Point(paddings.Left, paddings.Top), image.Size));
		}

		public virtual Size MeasureNavigationBarCloseButton(NavigationBarCaptionCloseButton control, Graphics g)
		{
			return CloseButtonImage.Size + CloseButtonPadding.Size;
		}

		/// <summary>
		/// Centers a strip of the measured text width horizontally in the display rectangle, then
		/// draws the title vertically inside it.
		/// </summary>
		public virtual void PaintNavigationBarMinimizedContentDropDownForeground(NavigationBarOutlookMinimizedContentDropDown control, Graphics g)
		{
			int width = MeasureNavigationBarMinimizedContentDropDownWidth(control, g);
			GroupedNavigationBar navigationBar = control.GroupedNavigationBar;
			Rectangle rectangle = control.DisplayRectangle;
			rectangle.X += (rectangle.Width - width) / 2;
			// Leaves Width equal to the measured width. Example: display width 30 and text width
			// 14 move X by 8 and set Width to 14. Text wider than the rectangle moves X left and
			// widens the strip.
			rectangle.Width -= rectangle.Width - width;
			GdiUtilities.DrawVerticalText(control, g, navigationBar.MinimizedTitleFont, CaptionMinimizedContentDropDownTextColor, navigationBar.GetMinimizedTitleText(), rectangle);
		}

		/// <summary>
		/// Measures the minimized title with a vertical, no-wrap format that counts trailing
		/// spaces. The width is rounded up to whole pixels, so 13.2 becomes 14, and the foreground
		/// uses it for centering.
		/// </summary>
		public virtual int MeasureNavigationBarMinimizedContentDropDownWidth(NavigationBarOutlookMinimizedContentDropDown control, Graphics g)
		{
			GroupedNavigationBar navigationBar = control.GroupedNavigationBar;
			StringFormat format = new StringFormat();
			format.FormatFlags = StringFormatFlags.DirectionVertical | StringFormatFlags.DisplayFormatControl | StringFormatFlags.MeasureTrailingSpaces | StringFormatFlags.NoWrap;
			SizeF size = g.MeasureString(navigationBar.GetMinimizedTitleText(), navigationBar.MinimizedTitleFont, new PointF(0, 0), format);
			return Convert.ToInt32(Math.Ceiling(size.Width));
		}

		/// <summary>
		/// Empty: this class holds no disposable resources.
		/// </summary>
		public void Dispose()
		{
		}
	}
}

/*
 * Implements the base paint manager in an Office 2007 style by rendering Glyph objects that
 * concrete themes supply. Each part has a set of glyphs, and the paint methods pick one by hover,
 * pressed, expanded or popup-open state. Most sizes here are fixed paddings and constants, apart
 * from the expand button, which is measured from the glyph chosen for its current state. The
 * header foreground is laid out inside GroupHeaderPadding, with room kept on the right for the
 * expand button. LayoutGroupHeaderExpandButton places that button against the same padding's right
 * edge, so the two methods must agree on that padding.
 */
using System;
using System.Drawing;

namespace Elegant.Ui
{
	public abstract class GroupedNavigationBarPaintManagerOffice2007ThemeBase : GroupedNavigationBarPaintManagerBase
	{
		/// <summary>
		/// Theme-supplied glyphs; each paint method renders the chosen one into the control's
		/// client rectangle.
		/// </summary>
		protected abstract Glyph OutlookIconBarBackgroundGlyph { get; }

		/// <summary>
		/// Non-Outlook header backgrounds; GetGroupHeaderBackgroundGlyph picks one of the four from
		/// IsHeaderPressed and Hovered.
		/// </summary>
		protected abstract Glyph GroupHeaderBackgroundNormalGlyph { get; }
		protected abstract Glyph GroupHeaderBackgroundHoveredGlyph { get; }
		protected abstract Glyph GroupHeaderBackgroundPressedGlyph { get; }
		protected abstract Glyph GroupHeaderBackgroundPressedHoveredGlyph { get; }

		/// <summary>
		/// Used instead of the set above only when BehaviorMode is Outlook.
		/// </summary>
		protected abstract Glyph OutlookGroupHeaderBackgroundNormalGlyph { get; }
		protected abstract Glyph OutlookGroupHeaderBackgroundHoveredGlyph { get; }
		protected abstract Glyph OutlookGroupHeaderBackgroundPressedGlyph { get; }
		protected abstract Glyph OutlookGroupHeaderBackgroundPressedHoveredGlyph { get; }

		/// <summary>
		/// Chosen by the group's Expanded flag for both painting and measuring, so the button's
		/// size can differ between states.
		/// </summary>
		protected abstract Glyph GroupHeaderExpandButtonCollapsedGlyph { get; }
		protected abstract Glyph GroupHeaderExpandButtonExpandedGlyph { get; }
		protected abstract Color GroupHeaderTextColor { get; }

		protected abstract Glyph OutlookHeadersSplitterBackgroundGlyph { get; }
		protected abstract Glyph OutlookHeadersSplitterGripperGlyph { get; }

		protected abstract Glyph CaptionBackgroundGlyph { get; }

		protected abstract Glyph OutlookIconBarHeaderButtonBackgroundNormalGlyph { get; }
		protected abstract Glyph OutlookIconBarHeaderButtonBackgroundHoveredGlyph { get; }
		protected abstract Glyph OutlookIconBarHeaderButtonBackgroundPressedGlyph { get; }
		protected abstract Glyph OutlookIconBarHeaderButtonBackgroundPressedHoveredGlyph { get; }

		protected abstract Glyph NavigationBarBackgroundGlyph { get; }

		/// <summary>
		/// Pressed is shown while the popup is open, even if the control is also hovered.
		/// </summary>
		protected abstract Glyph OutlookIconBarDropDownBackgroundNormalGlyph { get; }
		protected abstract Glyph OutlookIconBarDropDownBackgroundHoveredGlyph { get; }
		protected abstract Glyph OutlookIconBarDropDownBackgroundPressedGlyph { get; }
		protected abstract Glyph NavigationBarOutlookIconBarDropDownForegroundGlyph { get; }

		protected abstract Glyph MinimizeButtonBackgroundNormalGlyph { get; }
		protected abstract Glyph MinimizeButtonBackgroundHoveredGlyph { get; }
		protected abstract Glyph CloseButtonBackgroundNormalGlyph { get; }
		protected abstract Glyph CloseButtonBackgroundHoveredGlyph { get; }

		protected abstract Glyph MinimizedContentDropDownBackgroundNormalGlyph { get; }
		protected abstract Glyph MinimizedContentDropDownBackgroundHoveredGlyph { get; }
		protected abstract Glyph MinimizedContentDropDownBackgroundPressedGlyph { get; }

		protected abstract Glyph MinimizedContentPopupChildControlBackgroundGlyph { get; }

		protected abstract Glyph MinimizedContentPopupHResizerBackgroundGlyph { get; }

		protected abstract Glyph GroupHeaderUpperBorderLineGlyph { get; }

		public override void PaintOutlookIconBarBackground(NavigationBarOutlookIconBar control, Graphics g)
		{
			OutlookIconBarBackgroundGlyph.Render(control, g, control.ClientRectangle);
		}

		public override System.Windows.Forms.Padding GetOutlookIconBarPadding(NavigationBarOutlookIconBar control)
		{
			// One pixel on the left, right and bottom, none on top.
			return new System.Windows.Forms.Padding(1, 0, 1, 1);
		}

		public override System.Windows.Forms.Padding GetOutlookIconBarHeaderButtonPadding(NavigationBarOutlookIconBar control)
		{
			// Large header images get 2 pixels of padding on each side and small ones get 4.
			if (control.UseLargeGroupHeaderImage)
			{
				return new System.Windows.Forms.Padding(2);
			}
			else
			{
				return new System.Windows.Forms.Padding(4);
			}
		}

		/// <summary>
		/// Mode picks the glyph set, and IsHeaderPressed and Hovered pick the variant. Example:
		/// Outlook mode with the group expanded and hovered gives
		/// OutlookGroupHeaderBackgroundPressedHoveredGlyph. In TabbedGroups mode IsHeaderPressed is
		/// false, so only the hovered or normal glyphs appear.
		/// </summary>
		private Glyph GetGroupHeaderBackgroundGlyph(NavigationBarGroupHeader header)
		{
			if (header.Group.GroupedNavigationBar.BehaviorMode == GroupedNavigationBarBehaviorMode.Outlook)
			{
				if (IsHeaderPressed(header.Group))
				{
					if (header.Hovered)
						return OutlookGroupHeaderBackgroundPressedHoveredGlyph;
					else
						return OutlookGroupHeaderBackgroundPressedGlyph;
				}
				else
				{
					if (header.Hovered)
						return OutlookGroupHeaderBackgroundHoveredGlyph;
					else
						return OutlookGroupHeaderBackgroundNormalGlyph;
				}
			}
			else
			{
				if (IsHeaderPressed(header.Group))
				{
					if (header.Hovered)
						return GroupHeaderBackgroundPressedHoveredGlyph;
					else
						return GroupHeaderBackgroundPressedGlyph;
				}
				else
				{
					if (header.Hovered)
						return GroupHeaderBackgroundHoveredGlyph;
					else
						return GroupHeaderBackgroundNormalGlyph;
				}
			}
		}

		public override void PaintGroupHeaderBackground(NavigationBarGroupHeader header, Graphics g)
		{
			GetGroupHeaderBackgroundGlyph(header).Render(header, g, header.ClientRectangle);
		}

		public override void PaintGroupHeaderExpandButton(NavigationBarGroupHeaderExpandButton button, Graphics g)
		{
			GetGroupHeaderExpandButtonGlyph(button).Render(button, g, button.ClientRectangle);
		}

		private Glyph GetGroupHeaderExpandButtonGlyph(NavigationBarGroupHeaderExpandButton button)
		{
			if (!button.Header.Group.Expanded)
				return GroupHeaderExpandButtonCollapsedGlyph;
			else
				return GroupHeaderExpandButtonExpandedGlyph;
		}

		/// <summary>
		/// 3 on every side, so the button is 6 wider and 6 taller than its glyph.
		/// </summary>
		protected virtual System.Windows.Forms.Padding GetGroupHeaderExpandButtonPadding(NavigationBarGroupHeaderExpandButton button)
		{
			return new System.Windows.Forms.Padding(3);
		}

		/// <summary>
		/// A hidden button gets empty bounds so it takes no space. A visible one is right-aligned
		/// inside the padding and centered vertically. Example: a 120x22 header and a 12x12 button
		/// give x = 120-3-12 = 105 and y = 5.
		/// </summary>
		public override void LayoutGroupHeaderExpandButton(NavigationBarGroupHeader header, NavigationBarGroupHeaderExpandButton button)
		{
			if (!header.Group.GroupedNavigationBar.NeedToDisplayExpandButton(header.Group))
			{
				button.Bounds = Rectangle.Empty;
				return;
			}
			Size size = button.PreferredSize;
			button.Bounds = new Rectangle(new Point(header.Width - GroupHeaderPadding.Right - size.Width, (header.Height - size.Height) / 2), size);
		}

		/// <summary>
		/// Shrinks the client area by the padding, reserves the expand button width plus spacing on
		/// the right, draws the image at the left, then moves past it for the text. Example: a
		/// 120x22 header gives (5,3,112,16). A 12-wide button cuts the width to 96, and a 16x16
		/// image moves X to 25 and the width to 76.
		/// </summary>
		public override void PaintGroupHeaderForeground(NavigationBarGroupHeader header, Graphics g)
		{
			Rectangle rectangle = header.ClientRectangle;
			System.Windows.Forms.Padding paddings = GroupHeaderPadding;
			rectangle.X += paddings.Left;
			rectangle.Width -= paddings.Horizontal;
			rectangle.Y += paddings.Top;
			rectangle.Height -= paddings.Vertical;
			// A hidden button has zero width, yet the spacing is still reserved.
			int deltaX = header.ExpandButton.Width + GroupHeaderElementsSpacing;
			rectangle.Width -= deltaX;
			// draw image
			Image image = GetGroupHeaderImage(header.Group);
			if (image != null)
			{
				g.DrawImage(image, new Rectangle(new Point(rectangle.X, rectangle.Y + ((rectangle.Height - image.Height) / 2)), image.Size));
				deltaX = image.Width + GroupHeaderElementsSpacing;
				rectangle.X += deltaX;
				rectangle.Width -= deltaX;
			}
			// draw text
			if (!String.IsNullOrEmpty(header.Group.Title))
			{
				Size textSize = GetGroupHeaderTitleTextSize(header.Group);
				// Centers the text by moving Y only; the height is left as is.
				rectangle.Y += (rectangle.Height - textSize.Height) / 2;
				GroupedNavigationBar groupedNavigationBar = header.Group.GroupedNavigationBar;
				// The fixed flag value gets 1 ORed in when CenterGroupHeadersText is set; the text
				// is clipped to the width left after the image and button.
				GdiUtilities.DrawText(header, g, rectangle, groupedNavigationBar.GroupHeaderNativeFont.FontHandle, GroupHeaderTextColor, 32772 | (groupedNavigationBar.CenterGroupHeadersText ? 1 : 0), header.Group.Title);
			}
		}

		public override Size MeasureGroupHeaderExpandButton(NavigationBarGroupHeaderExpandButton button, Graphics g)
		{
			// Example: a 9x9 glyph plus padding 3 measures 15x15.
			return GetGroupHeaderExpandButtonGlyph(button).DesiredSize + GetGroupHeaderExpandButtonPadding(button).Size;
		}

		/// <summary>
		/// Fills the splitter with its background glyph, then draws the gripper at its desired size
		/// in the center. Example: a 200x8 splitter and a 30x4 gripper place it at (85,2).
		/// </summary>
		public override void PaintOutlookHeadersSplitter(NavigationBarOutlookHeadersSplitter control, Graphics g)
		{
			Rectangle rectangle = control.ClientRectangle;
			OutlookHeadersSplitterBackgroundGlyph.Render(control, g, rectangle);
			Glyph gripper = OutlookHeadersSplitterGripperGlyph;
			Size gripperSize = gripper.DesiredSize;
			gripper.Render(control, g, new Rectangle(new Point(rectangle.Left + (rectangle.Width - gripperSize.Width) / 2, rectangle.Top + (rectangle.Height - gripperSize.Height) / 2), gripperSize));
		}

		public override void PaintCaptionBackground(NavigationBarCaption control, Graphics g)
		{
			CaptionBackgroundGlyph.Render(control, g, control.ClientRectangle);
		}

		/// <summary>
		/// Same pressed/hovered rule as the group headers, with a single glyph set for every
		/// behavior mode.
		/// </summary>
		private Glyph GetOutlookIconBarHeaderButtonBackgroundGlyph(NavigationBarOutlookIconBarHeaderButton control)
		{
			if (IsHeaderPressed(control.Group))
			{
				if (control.Hovered)
					return OutlookIconBarHeaderButtonBackgroundPressedHoveredGlyph;
				else
					return OutlookIconBarHeaderButtonBackgroundPressedGlyph;
			}
			else
			{
				if (control.Hovered)
					return OutlookIconBarHeaderButtonBackgroundHoveredGlyph;
				else
					return OutlookIconBarHeaderButtonBackgroundNormalGlyph;
			}
		}

		public override void PaintOutlookIconBarHeaderButtonBackground(NavigationBarOutlookIconBarHeaderButton control, Graphics g)
		{
			GetOutlookIconBarHeaderButtonBackgroundGlyph(control).Render(control, g, control.ClientRectangle);
		}

		public override void PaintNavigationBarBackground(GroupedNavigationBar control, Graphics g)
		{
			NavigationBarBackgroundGlyph.Render(control, g, control.ClientRectangle);
		}

		public override System.Windows.Forms.Padding GetNavigationBarBorderSize(GroupedNavigationBar control, Graphics g)
		{
			// A one-pixel border on every side of the bar.
			return new System.Windows.Forms.Padding(1);
		}

		/// <summary>
		/// An open popup takes precedence over hover.
		/// </summary>
		private Glyph GetOutlookIconBarDropDownBackgroundGlyph(NavigationBarOutlookIconBarDropDown control)
		{
			if (control.IsPopupOpen)
				return this.OutlookIconBarDropDownBackgroundPressedGlyph;
			else if (control.Hovered)
				return this.OutlookIconBarDropDownBackgroundHoveredGlyph;
			else
				return this.OutlookIconBarDropDownBackgroundNormalGlyph;
		}

		public override void PaintNavigationBarOutlookIconBarDropDownBackground(NavigationBarOutlookIconBarDropDown control, Graphics g)
		{
			GetOutlookIconBarDropDownBackgroundGlyph(control).Render(control, g, control.ClientRectangle);
		}

		public override void PaintNavigationBarOutlookIconBarDropDownForeground(NavigationBarOutlookIconBarDropDown control, Graphics g)
		{
			NavigationBarOutlookIconBarDropDownForegroundGlyph.Render(control, g, control.ClientRectangle);
		}

		public virtual System.Windows.Forms.Padding GetOutlookIconBarDropDownPadding(NavigationBarOutlookIconBarDropDown control)
		{
			// 5 horizontally and 6 vertically, which adds 10x12 to the foreground glyph size.
			return new System.Windows.Forms.Padding(5, 6, 5, 6);
		}

		public override Size MeasureNavigationBarOutlookIconBarDropDown(NavigationBarOutlookIconBarDropDown control, Graphics g)
		{
			// The size does not depend on state, because only the single foreground glyph is
			// measured.
			return NavigationBarOutlookIconBarDropDownForegroundGlyph.DesiredSize + GetOutlookIconBarDropDownPadding(control).Size;
		}

		private Glyph GetMinimizeButtonBackgroundGlyph(NavigationBarCaptionMinimizeButton control)
		{
			if (control.Hovered)
				return this.MinimizeButtonBackgroundHoveredGlyph;
			else
				return this.MinimizeButtonBackgroundNormalGlyph;
		}

		public override void PaintNavigationBarMinimizeButtonBackground(NavigationBarCaptionMinimizeButton control, Graphics g)
		{
			GetMinimizeButtonBackgroundGlyph(control).Render(control, g, control.ClientRectangle);
		}

		private Glyph GetCloseButtonBackgroundGlyph(NavigationBarCaptionCloseButton control)
		{
			if (control.Hovered)
				return this.CloseButtonBackgroundHoveredGlyph;
			else
				return this.CloseButtonBackgroundNormalGlyph;
		}

		public override void PaintNavigationBarCloseButtonBackground(NavigationBarCaptionCloseButton control, Graphics g)
		{
			GetCloseButtonBackgroundGlyph(control).Render(control, g, control.ClientRectangle);
		}

		/// <summary>
		/// As with the icon bar drop-down, an open popup wins over hover.
		/// </summary>
		private Glyph GetMinimizedContentDropDownBackgroundGlyph(NavigationBarOutlookMinimizedContentDropDown control)
		{
			if (control.IsPopupOpen)
				return MinimizedContentDropDownBackgroundPressedGlyph;
			else if (control.Hovered)
				return MinimizedContentDropDownBackgroundHoveredGlyph;
			else
				return MinimizedContentDropDownBackgroundNormalGlyph;
		}

		public override void PaintNavigationBarMinimizedContentDropDownBackground(NavigationBarOutlookMinimizedContentDropDown control, Graphics g)
		{
			GetMinimizedContentDropDownBackgroundGlyph(control).Render(control, g, control.ClientRectangle);
		}

		public override void PaintNavigationBarMinimizedContentPopupChildControlBackground(NavigationBarOutlookMinimizedContentPopupChildControl control, Graphics g)
		{
			MinimizedContentPopupChildControlBackgroundGlyph.Render(control, g, control.ClientRectangle);
		}

		public override System.Windows.Forms.Padding GetNavigationBarMinimizedContentPopupChildControlPadding(NavigationBarOutlookMinimizedContentPopupChildControl control, Graphics g)
		{
			// 5 on the left, top and bottom; no right padding.
			return new System.Windows.Forms.Padding(5, 5, 0, 5);
		}

		public override void PaintNavigationBarMinimizedContentPopupHResizerBackground(NavigationBarOutlookMinimizedContentPopupHResizer control, Graphics g)
		{
			MinimizedContentPopupHResizerBackgroundGlyph.Render(control, g, control.ClientRectangle);
		}

		public override int MeasureNavigationBarMinimizedContentPopupHResizerWidth(NavigationBarOutlookMinimizedContentPopupHResizer control, Graphics g)
		{
			// Fixed 5-pixel resizer width, whatever the theme glyph's size.
			return 5;
		}

		public override int MeasureOutlookHeadersSplitterHeight(GroupedNavigationBar control)
		{
			// Fixed 8-pixel splitter height; the gripper is centered within it.
			return 8;
		}

		public override int MeasureGroupHeaderUpperBorderLineHeight(GroupedNavigationBar control)
		{
			// One-pixel line, drawn by GroupHeaderUpperBorderLineGlyph across the line control.
			return 1;
		}

		public override void PaintGroupHeaderUpperBorderLine(NavigationBarGroupHeaderUpperBorderLine control, Graphics g)
		{
			GroupHeaderUpperBorderLineGlyph.Render(control, g, control.ClientRectangle);
		}
	}
}

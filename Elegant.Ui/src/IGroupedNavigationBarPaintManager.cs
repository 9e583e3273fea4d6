/*
 * Declares the painting and measuring contract a theme supplies for every visible part of a
 * grouped navigation bar. The parts are the caption, the Outlook icon bar and its header button
 * and drop-down, group headers with their expand buttons and upper border line, the headers
 * splitter, the minimize and close caption buttons, and the minimized content drop-down and popup.
 * Each member receives the control it serves, and most also receive the Graphics to draw or
 * measure with. Paint members return nothing, while Measure and Get members return a Size, an int
 * or a Padding that the caller uses for layout.
 */
namespace Elegant.Ui
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;

	public interface IGroupedNavigationBarPaintManager : IPaintManager, IDisposable
	{
		#region Caption
		/// <summary>
		/// Caption members are split into background, text and text measurement, so the caption's
		/// own code decides the textRectangle that PaintCaptionText receives.
		/// </summary>
		void PaintCaptionBackground(NavigationBarCaption control, Graphics g);
		void PaintCaptionText(NavigationBarCaption control, Graphics g, Rectangle textRectangle);
		Size MeasureCaptionText(NavigationBarCaption control, Graphics g);
		#endregion

		#region IconBar
		void PaintOutlookIconBarBackground(NavigationBarOutlookIconBar control, Graphics g);
		#endregion

		#region Group Header
		void PaintGroupHeaderBackground(NavigationBarGroupHeader header, Graphics g);
		void PaintGroupHeaderForeground(NavigationBarGroupHeader header, Graphics g);
		/// <summary>
		/// Separate foreground and measurement members serve a header in its minimized form, so a
		/// theme can lay out that state differently from the normal one.
		/// </summary>
		void PaintGroupHeaderForegroundMinimized(NavigationBarGroupHeader header, Graphics g);
		void PaintGroupHeaderExpandButton(NavigationBarGroupHeaderExpandButton button, Graphics g);
		/// <summary>
		/// Returns void and has no out parameters, so an implementation must record any placement
		/// it computes on the header or button passed in.
		/// </summary>
		void LayoutGroupHeaderExpandButton(NavigationBarGroupHeader header, NavigationBarGroupHeaderExpandButton button);
		Size MeasureGroupHeaderExpandButton(NavigationBarGroupHeaderExpandButton button, Graphics g);
		/// <summary>
		/// Unlike most Measure members here, the two group header measurements take no Graphics
		/// argument.
		/// </summary>
		Size MeasureGroupHeader(NavigationBarGroupHeader item);
		Size MeasureGroupHeaderMinimized(NavigationBarGroupHeader item);
		#endregion

		/// <summary>
		/// Returns only a height for the line above group headers; the bar passed in is the only
		/// input.
		/// </summary>
		int MeasureGroupHeaderUpperBorderLineHeight(GroupedNavigationBar control);
		void PaintGroupHeaderUpperBorderLine(NavigationBarGroupHeaderUpperBorderLine control, Graphics g);

		/// <summary>
		/// Like the border line, the Outlook headers splitter is measured only by its height.
		/// </summary>
		int MeasureOutlookHeadersSplitterHeight(GroupedNavigationBar control);
		void PaintOutlookHeadersSplitter(NavigationBarOutlookHeadersSplitter control, Graphics g);
		void PaintOutlookIconBarHeaderButtonBackground(NavigationBarOutlookIconBarHeaderButton control, Graphics g);

		void PaintNavigationBarBackground(GroupedNavigationBar control, Graphics g);
		void PaintNavigationBarForeground(GroupedNavigationBar control, Graphics g);

		/// <summary>
		/// The two Outlook icon bar paddings are both read from the icon bar control, not from the
		/// header button itself.
		/// </summary>
		Padding GetOutlookIconBarPadding(NavigationBarOutlookIconBar control);
		Padding GetOutlookIconBarHeaderButtonPadding(NavigationBarOutlookIconBar control);
		/// <summary>
		/// Returns a Padding, so the border thickness can differ on each of the four sides.
		/// </summary>
		Padding GetNavigationBarBorderSize(GroupedNavigationBar control, Graphics g);

		#region Outlook Icon Bar DropDown
		void PaintNavigationBarOutlookIconBarDropDownBackground(NavigationBarOutlookIconBarDropDown control, Graphics g);
		void PaintNavigationBarOutlookIconBarDropDownForeground(NavigationBarOutlookIconBarDropDown control, Graphics g);
		Size MeasureNavigationBarOutlookIconBarDropDown(NavigationBarOutlookIconBarDropDown control, Graphics g);
		#endregion

		#region Minimize Button
		void PaintNavigationBarMinimizeButtonBackground(NavigationBarCaptionMinimizeButton control, Graphics g);
		void PaintNavigationBarMinimizeButtonForeground(NavigationBarCaptionMinimizeButton control, Graphics g);
		Size MeasureNavigationBarMinimizeButton(NavigationBarCaptionMinimizeButton control, Graphics g);
		#endregion

		#region Close Button
		void PaintNavigationBarCloseButtonBackground(NavigationBarCaptionCloseButton control, Graphics g);
		void PaintNavigationBarCloseButtonForeground(NavigationBarCaptionCloseButton control, Graphics g);
		Size MeasureNavigationBarCloseButton(NavigationBarCaptionCloseButton control, Graphics g);
		#endregion

		#region MinimizedContentDropDown
		void PaintNavigationBarMinimizedContentDropDownBackground(NavigationBarOutlookMinimizedContentDropDown control, Graphics g);
		void PaintNavigationBarMinimizedContentDropDownForeground(NavigationBarOutlookMinimizedContentDropDown control, Graphics g);
		/// <summary>
		/// Only the drop-down's width is measured, as an int; its height is not part of this
		/// contract.
		/// </summary>
		int MeasureNavigationBarMinimizedContentDropDownWidth(NavigationBarOutlookMinimizedContentDropDown control, Graphics g);
		#endregion

		#region MinimizedContentPopup
		void PaintNavigationBarMinimizedContentPopupChildControlBackground(NavigationBarOutlookMinimizedContentPopupChildControl control, Graphics g);
		Padding GetNavigationBarMinimizedContentPopupChildControlPadding(NavigationBarOutlookMinimizedContentPopupChildControl control, Graphics g);

		void PaintNavigationBarMinimizedContentPopupHResizerBackground(NavigationBarOutlookMinimizedContentPopupHResizer control, Graphics g);
		/// <summary>
		/// The horizontal resizer of the minimized content popup is likewise measured by width
		/// alone.
		/// </summary>
		int MeasureNavigationBarMinimizedContentPopupHResizerWidth(NavigationBarOutlookMinimizedContentPopupHResizer control, Graphics g);
		#endregion
	}
}

/*
 * Implements the container and item background painting that the base class leaves abstract,
 * drawing each one with a Glyph supplied by a concrete theme subclass. The container uses a single
 * glyph over its client rectangle. For each item, one of four glyphs is picked from its hovered,
 * selected and pressed state.
 */
namespace Elegant.Ui
{
	using System.Drawing;

	public abstract class NavigationBarGroupItemsContainerPaintManagerOffice2007ThemeBase : NavigationBarGroupItemsContainerPaintManagerBase
	{
		public override void PaintContainerBackground(NavigationBarGroupItemsContainer control, Graphics g)
		{
			ContainerBackgroundGlyph.Render(control, g, control.ClientRectangle);
		}

		public override void PaintItemBackground(NavigationBarItem item, System.Drawing.Graphics g)
		{
			Glyph glyph = GetItemBackgroundGlyph(item);
			glyph.Render(item, g, item.ClientRectangle);
		}

		/// <summary>
		/// A pressed item is treated the same as a selected one, and hovering picks the hovered
		/// variant of either. For example, an item that is hovered and pressed gets
		/// ItemSelectedHoveredBackgroundGlyph.
		/// </summary>
		private Glyph GetItemBackgroundGlyph(NavigationBarItem item)
		{
			if (item.Hovered)
			{
				if (item.Selected || item.Pressed)
				{
					return ItemSelectedHoveredBackgroundGlyph;
				}
				else
				{
					return ItemHoveredBackgroundGlyph;
				}
			}
			else
			{
				if (item.Selected || item.Pressed)
				{
					return ItemSelectedBackgroundGlyph;
				}
				else
				{
					return ItemNormalBackgroundGlyph;
				}
			}
		}

		protected abstract Glyph ContainerBackgroundGlyph
		{
			get;
		}

		protected abstract Glyph ItemNormalBackgroundGlyph
		{
			get;
		}

		protected abstract Glyph ItemHoveredBackgroundGlyph
		{
			get;
		}

		protected abstract Glyph ItemSelectedBackgroundGlyph
		{
			get;
		}

		protected abstract Glyph ItemSelectedHoveredBackgroundGlyph
		{
			get;
		}

	}
}

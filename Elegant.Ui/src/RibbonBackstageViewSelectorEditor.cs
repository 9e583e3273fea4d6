/*
 * Supplies the design-time editor that picks a backstage view, sizing the view to the owning
 * Ribbon's backstage area when the edited instance is a Ribbon.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms.Design;

namespace Elegant.Ui
{
	public class RibbonBackstageViewSelectorEditor : BackstageViewSelectorEditor
	{
		protected override Rectangle CalculateBackstageViewPreferredBounds(ITypeDescriptorContext context)
		{
			// A null context or an instance other than a Ribbon falls back to the base editor's
			// bounds.
			var ribbon = context == null ? null : context.Instance as Ribbon;
			return ribbon == null ? base.CalculateBackstageViewPreferredBounds(context) : ribbon.CalculateBackstageViewBounds();
		}
	}
}

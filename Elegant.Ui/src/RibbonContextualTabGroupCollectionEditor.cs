/*
 * Edits a Ribbon's collection of contextual tab groups at design time. New items are not
 * constructed directly; they are created through the Ribbon's designer, so each one gets a colour,
 * a first tab and a place in the Ribbon. Items can be multi-selected and removed freely.
 */
using System;
using System.ComponentModel.Design;

namespace Elegant.Ui
{
	public class RibbonContextualTabGroupCollectionEditor : CollectionEditor
	{
		public RibbonContextualTabGroupCollectionEditor(Type type) : base(type) { }

		protected override Type CreateCollectionItemType()
		{
			return typeof(RibbonContextualTabGroup);
		}

		protected override object CreateInstance(Type itemType)
		{
			// Returning null when there is no Ribbon, designer host or Ribbon designer means no
			// item is created in that case.
			var ribbon = (Context == null ? null : Context.Instance) as Ribbon;
			if (ribbon == null)
			{
				return null;
			}
			IDesignerHost designerHost = (IDesignerHost)GetService(typeof(IDesignerHost));
			if (designerHost == null)
			{
				return null;
			}
			var ribbonDesigner = designerHost.GetDesigner(ribbon) as RibbonDesigner;
			// AddContextualTabGroup already adds the group to the Ribbon and gives it a tab.
			return ribbonDesigner == null ? null : ribbonDesigner.AddContextualTabGroup();
		}

		protected override bool CanSelectMultipleInstances()
		{
			return true;
		}

		protected override bool CanRemoveInstance(object value)
		{
			return true;
		}
	}
}

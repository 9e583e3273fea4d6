using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Runtime.Serialization;

namespace Elegant.Ui
{
    /// <summary>
    /// Toolbox entry that creates a Ribbon already holding one tab with one group. The protected
    /// constructor restores the entry from serialized data.
    /// </summary>
    [Serializable]
    public class RibbonToolboxItem : ToolboxItem
    {
        public RibbonToolboxItem()
            : base()
        {
        }

        protected RibbonToolboxItem(SerializationInfo info, StreamingContext context)
            : base()
        {
            Deserialize(info, context);
        }

        protected override IComponent[] CreateComponentsCore(IDesignerHost host)
        {
			IComponent[] components = base.CreateComponentsCore(host);
			// A first component that is not a Ribbon, or no components at all, are returned
			// unchanged.
			if (components.Length == 0 || !(components[0] is Ribbon))
			{
				return components;
			}
			Ribbon ribbon = (Ribbon)components[0];
			var ribbonDesigner = host.GetDesigner(ribbon) as RibbonDesigner;
			if (ribbonDesigner != null)
			{
				// The tab is added first because AddGroup puts the group on the current tab page
				// and does nothing without one.
				ribbonDesigner.AddTab(null);
				ribbonDesigner.AddGroup();
			}
			return components;
        }
    }
}

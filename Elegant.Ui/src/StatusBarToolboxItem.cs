/*
 * After the base creates a status bar, also creates its controls and notifications areas through
 * the designer host. Each area gets one pane via StatusBarDesigner.AddStatusBarPane, and the
 * status bar is then reported as changed.
 */
using ComponentModel = System.ComponentModel;
using ComponentModelDesign = System.ComponentModel.Design;
using Drawing = System.Drawing;
using DrawingDesign = System.Drawing.Design;
using IO = System.IO;
using Runtime = System.Runtime;

namespace Elegant.Ui
{
	[System.Serializable]
	public class StatusBarToolboxItem : DrawingDesign.ToolboxItem
	{
		public StatusBarToolboxItem()
		{ }

		/// <summary>
		/// Serialization constructor; restores the item's state through Deserialize.
		/// </summary>
		protected StatusBarToolboxItem(Runtime.Serialization.SerializationInfo info, Runtime.Serialization.StreamingContext context)
		{
			Deserialize(info, context);
		}

		protected override ComponentModel.IComponent[] CreateComponentsCore(ComponentModelDesign.IDesignerHost host)
		{
			var result = base.CreateComponentsCore(host);

			// Only the first created component is checked; an empty result, or one not starting
			// with a status bar, is returned as produced.
			if(result.Length == 0 || result[0] is StatusBar == false)
			{
				return result;
			}

			var statusBar = (StatusBar)result[0];

			// Created through the host so the area is sited; AddStatusBarPane adds nothing to an
			// area without a site.
			statusBar.ControlsArea = (StatusBarControlsArea)host.CreateComponent(typeof(StatusBarControlsArea));
			StatusBarDesigner.AddStatusBarPane(statusBar.ControlsArea);

			statusBar.NotificationsArea = (StatusBarNotificationsArea)host.CreateComponent(typeof(StatusBarNotificationsArea));
			StatusBarDesigner.AddStatusBarPane(statusBar.NotificationsArea);

			var changeService = (ComponentModelDesign.IComponentChangeService)host.GetService(typeof(ComponentModelDesign.IComponentChangeService));
			if(changeService != null)
			{
				changeService.OnComponentChanged(statusBar, null, null, null);
			}

			return result;
		}
	}
}

/*
 * Gives the status bar two designer verbs, each adding a new pane: one to the controls area, one
 * to the notifications area. AddStatusBarPane is shared with the toolbox item. It creates the pane
 * through the area's designer host, adds it to the area's controls and reports the pane as
 * changed.
 */
using System;
using System.ComponentModel.Design;
using ComponentModel = System.ComponentModel;

namespace Elegant.Ui
{
	public class StatusBarDesigner : ControlDesigner
	{
		public StatusBar StatusBar
		{
			get
			{
				return (StatusBar)Control;
			}
		}

		/// <summary>
		/// A new verb collection is built on every read.
		/// </summary>
		public override DesignerVerbCollection Verbs
		{
			get
			{
				return new DesignerVerbCollection(new[]
				{
					new DesignerVerb("Add Pane To Controls Area", AddControlsPane),
					new DesignerVerb("Add Pane To Notifications Area", AddNotificationsPane),
				});
			}
		}

		private void AddControlsPane(object sender, EventArgs e)
		{
			AddStatusBarPane(StatusBar.ControlsArea);
		}

		private void AddNotificationsPane(object sender, EventArgs e)
		{
			AddStatusBarPane(StatusBar.NotificationsArea);
		}

		/// <summary>
		/// Does nothing when the area is null, has no site, or its site offers no designer host.
		/// The change notification is skipped when no change service is available.
		/// </summary>
		internal static void AddStatusBarPane(StatusBarAreaBase statusBarArea)
		{
			if(statusBarArea == null)
			{
				return;
			}

			var site = statusBarArea.Site;
			if(site == null)
			{
				return;
			}

			var designerHost = (IDesignerHost)site.GetService(typeof(IDesignerHost));
			if(designerHost != null)
			{
				var statusBarPane = (StatusBarPane)designerHost.CreateComponent(typeof(StatusBarPane));
				statusBarArea.Controls.Add(statusBarPane);

				var componentChangeService = (IComponentChangeService)site.GetService(typeof(IComponentChangeService));
				if(componentChangeService != null)
				{
					componentChangeService.OnComponentChanged(statusBarPane, null, null, null);
				}
			}
		}
	}
}

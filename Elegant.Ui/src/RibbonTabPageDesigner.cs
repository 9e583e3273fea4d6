/*
 * Designer for a Ribbon tab page, which only accepts this library's controls as children. When
 * only ribbon groups are dragged, it reorders them itself. OnDragOver finds the group to the left
 * of the pointer, OnPaintAdornments draws an insertion marker there, and OnDragDrop moves the
 * groups to that spot, all sharing _groupToInsertAfter and _insertAtFirstPosition. When other
 * controls are dropped, the base designer performs the drop and the newly added controls are then
 * wrapped in a new ribbon group. Its verbs add groups directly and forward tab and
 * contextual-group creation to the Ribbon's designer.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel.Design;
using System.ComponentModel;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms.Design;

namespace Elegant.Ui
{
	public class RibbonTabPageDesigner : ParentControlDesigner
	{
		public override DesignerVerbCollection Verbs
		{
			get
			{
				return new DesignerVerbCollection(new[]{
					new DesignerVerb("Add Tab", AddTabHandler),
					new DesignerVerb("Add Group", AddGroupHandler),
					new DesignerVerb("Add Contextual Tab Group", AddContextualTabGroupHandler)
				});
			}
		}

		private void AddGroupHandler(Object sender, EventArgs e)
		{
			AddGroup();
		}

		internal void AddGroup()
		{
			// The new group is appended after the page's existing groups and then selected.
			RibbonGroup group = (RibbonGroup)DesignerHost.CreateComponent(typeof(RibbonGroup));
			Control.Controls.Add(group);
			ComponentChangeService.OnComponentChanged(Control, null, null, null);
			SelectionService.SetSelectedComponents(new Component[] { group });
		}

		private void AddTabHandler(Object sender, EventArgs e)
		{
			// Tab creation belongs to the Ribbon, so the Ribbon's designer is looked up through
			// the page's Ribbon.
			RibbonTabPage ribbonTabPage = Control;
			var ribbonDesigner = DesignerHost.GetDesigner(ribbonTabPage.Ribbon) as RibbonDesigner;
			if (ribbonDesigner == null)
			{
				return;
			}
			ribbonDesigner.AddTab(null);
		}

		private void AddContextualTabGroupHandler(Object sender, EventArgs e)
		{
			RibbonTabPage ribbonTabPage = Control;
			var ribbonDesigner = DesignerHost.GetDesigner(ribbonTabPage.Ribbon) as RibbonDesigner;
			if (ribbonDesigner == null)
			{
				return;
			}
			ribbonDesigner.AddContextualTabGroup();
		}

		public new RibbonTabPage Control
		{
			get { return (RibbonTabPage)base.Control; }
		}

		/// <summary>
		/// The group after which dragged groups are dropped; null together with
		/// _insertAtFirstPosition false means no group reorder is pending.
		/// </summary>
		private RibbonGroup _groupToInsertAfter;

		protected override void OnDragOver(DragEventArgs de)
		{
			var components = GetDragComponents(de);
			// The flag is true only for a non-empty drag whose items are all exactly RibbonGroup;
			// subclasses and mixed drags take the base path.
			bool onlyGroups = components.Count > 0;
			foreach (var item in components)
			{
				if (item.GetType() != typeof(RibbonGroup))
				{
					onlyGroups = false; break;
				}
			}
			if (onlyGroups)
			{
				// Clears the previous marker, so any early return below leaves no marker when the
				// page repaints.
				_groupToInsertAfter = null;
				_insertAtFirstPosition = false;
				RibbonGroup group = DetermineGroupToInsertAfter(new Point(de.X, de.Y));
				if (group != null)
				{
					foreach (object item in components)
					{
						// Dropping a group after itself would not move it, so no marker is shown.
						if (item == group)
						{
							Control.Invalidate();
							return;
						}
					}
					var componentsAsList = new ArrayList(components);
					// The first dragged group already sits right after the target, so the drop
					// would not change the order.
					if (Control.Controls.IndexOf(group) + 1 == Control.Controls.IndexOf((System.Windows.Forms.Control)componentsAsList[0]))
					{
						Control.Invalidate();
						return;
					}
					_insertAtFirstPosition = false;
				}
				else
				{
					var componentsAsList = new ArrayList(components);
					// No group lies to the left and the first dragged group is already at index 0,
					// so moving it to the front changes nothing.
					if (Control.Controls.IndexOf((System.Windows.Forms.Control)componentsAsList[0]) == 0)
					{
						Control.Invalidate();
						return;
					}
					_insertAtFirstPosition = true;
				}
				_groupToInsertAfter = group;
				Control.Invalidate();
			}
			else
			{
				base.OnDragOver(de);
			}
		}

		private static ICollection GetDragComponents(DragEventArgs de)
		{
			// Reads the dragged components by reflection from the framework's internal drag data
			// object; any other data object gives an empty list.
			var t = Type.GetType("System.Windows.Forms.Design.Behavior.DropSourceBehavior+BehaviorDataObject, System.Design");
			if (!t.IsInstanceOfType(de.Data))
			{
				return new object[0];
			}
			return (ICollection)t.GetProperty("DragComponents").GetValue(de.Data, new object[0]);
		}

		/// <summary>
		/// Scans leftward one pixel at a time from the drop point, in screen coordinates, until it
		/// reaches a child or passes x = 0. Example: a drop at x = 500 between two groups finds the
		/// group whose right edge is nearest on the left. Null means the pointer is left of every
		/// group.
		/// </summary>
		private RibbonGroup DetermineGroupToInsertAfter(Point point)
		{
			RibbonTabPage tabPage = Control;
			RibbonGroup group = null;
			int x = point.X;
			while (group == null && x >= 0)
			{
				--x;
				group = (RibbonGroup)tabPage.GetChildAtPoint(tabPage.PointToClient(new Point(x, point.Y)));
			}
			return group;
		}

		protected override void OnDragLeave(EventArgs e)
		{
			_groupToInsertAfter = null;
			_insertAtFirstPosition = false;
			base.OnDragLeave(e);
		}

		protected override void OnPaintAdornments(PaintEventArgs pe)
		{
			base.OnPaintAdornments(pe);
			if (!_insertAtFirstPosition && _groupToInsertAfter == null)
			{
				return;
			}
			// Draws a 2-pixel vertical bar at the target group's right edge, or at the page's left
			// edge for first position, with 6-by-2 caps at the top and bottom.
			Rectangle rect = new Rectangle(new Point((_groupToInsertAfter != null ? _groupToInsertAfter.Bounds.Right : Control.Bounds.Left), Control.Bounds.Top), new Size(2, Control.Height));
			pe.Graphics.FillRectangle(SystemBrushes.Highlight, rect);
			pe.Graphics.FillRectangle(SystemBrushes.Highlight, new Rectangle(new Point((_groupToInsertAfter != null ? _groupToInsertAfter.Bounds.Right : Control.Bounds.Left) - 2, Control.Bounds.Top), new Size(6, 2)));
			pe.Graphics.FillRectangle(SystemBrushes.Highlight, new Rectangle(new Point((_groupToInsertAfter != null ? _groupToInsertAfter.Bounds.Right : Control.Bounds.Left) - 2, Control.Bounds.Bottom - 2), new Size(6, 2)));
		}

		protected override void OnDragComplete(DragEventArgs de)
		{
			base.OnDragComplete(de);
			Control.Invalidate();
		}

		private bool _insertAtFirstPosition;

		protected override void OnDragDrop(DragEventArgs de)
		{
			// A marker was set by OnDragOver, so this designer reorders the groups itself instead
			// of calling the base drop.
			if (_groupToInsertAfter != null || _insertAtFirstPosition)
			{
				var components = GetDragComponents(de);
				int i = 0;
				foreach (RibbonGroup group in components)
				{
					if (Control.Controls.Contains(group))
					{
						// Removing and re-adding sends the group to the end, and SetChildIndex
						// then moves it into place.
						Control.Controls.Remove(group);
					}
					Control.Controls.Add(group);
					if (_groupToInsertAfter != null)
					{
						// The target index is read again on every pass, and ++i places each group
						// after the previous one. Example: target at index 2 puts the first
						// dragged group at 3 and the second at 4.
						Control.Controls.SetChildIndex(group, Control.Controls.GetChildIndex(_groupToInsertAfter) + ++i);
					}
					else
					{
						// In first-position mode each group goes to index 0, so several dragged
						// groups end up in reverse order.
						Control.Controls.SetChildIndex(group, 0);
					}
				}
				_groupToInsertAfter = null;
				_insertAtFirstPosition = false;
				Control.Invalidate();
			}
			else
			{
				// The existing children are recorded so that the controls added by the base drop
				// can be told apart afterwards.
				System.Windows.Forms.Control[] ctls = new System.Windows.Forms.Control[Control.Controls.Count];
				Control.Controls.CopyTo(ctls, 0);
				var ctlsAsList = new List<System.Windows.Forms.Control>(ctls);
				var addedControls = new List<System.Windows.Forms.Control>();
				// The page's flag stays set for the base drop and the regrouping, and the finally
				// block always clears it.
				Control.CurrentlyDroppingInDesigner = true;
				try
				{
					base.OnDragDrop(de);
					foreach (System.Windows.Forms.Control ctl in Control.Controls)
					{
						if (!ctlsAsList.Contains(ctl))
						{
							addedControls.Add(ctl);
						}
					}
					// The drop added nothing to the page, such as a move that went elsewhere, so
					// no group is created.
					if (addedControls.Count == 0)
					{
						return;
					}
					var group = (RibbonGroup)DesignerHost.CreateComponent(typeof(RibbonGroup));
					// Each newly dropped control is moved out of the page into the new group,
					// which is then added to the page.
					foreach (var ctl in addedControls)
					{
						group.Controls.Add(ctl);
					}
					Control.Controls.Add(group);
					Control.PerformLayout();
					SelectionService.SetSelectedComponents(new Component[] { group }, SelectionTypes.Click);
				}
				finally
				{
					Control.CurrentlyDroppingInDesigner = false;
				}
			}
		}

		public override bool CanParent(System.Windows.Forms.Control control)
		{
			// Controls that are not derived from this library's Control are refused before the
			// base designer's checks.
			if (!(control is Elegant.Ui.Control))
			{
				return false;
			}
			return base.CanParent(control);
		}
	}
}

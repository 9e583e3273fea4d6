/*
 * Adds design-time behaviour to a status bar area. A mouse press on the area selects its owning
 * status bar, and empty space inside the area is hit-tested so the control handles the mouse.
 * Dragging existing children shows an insertion marker and reorders them on drop. OnDragOver works
 * out the insertion point and stores it in _controlToInsertAfter and _insertAtFirstPosition.
 * OnPaintAdornments draws the marker from those fields, OnDragDrop uses and clears them, and
 * OnDragLeave clears them when the drag exits. Drops with no insertion point go to the base
 * designer, and any controls it adds are wrapped in a new container control.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace Elegant.Ui
{
	public class StatusBarAreaDesigner : ControlDesigner
	{
		/// <summary>
		/// Hooks MouseDown on the designed control; Dispose unhooks it, so the handler lives only
		/// as long as the designer.
		/// </summary>
		public override void Initialize(IComponent component)
		{
			base.Initialize(component);

			Control.MouseDown += Control_MouseDown;
		}

		protected override void Dispose(bool disposing)
		{
			base.Dispose(disposing);

			if(disposing)
			{
				Control.MouseDown -= Control_MouseDown;
			}
		}

		/// <summary>
		/// Casts base.Control once and caches it in _statusBarArea; later reads return the cached
		/// reference.
		/// </summary>
		protected StatusBarAreaBase Control
		{
			get
			{
				return _statusBarArea ?? (_statusBarArea = (StatusBarAreaBase)base.Control);
			}
		}

		/// <summary>
		/// Returns true, so the control itself gets the mouse, only when the area has a status bar
		/// and the screen point is over empty space. Points over a child, or areas without a status
		/// bar, defer to the base hit test.
		/// </summary>
		protected override bool GetHitTest(Point point)
		{
			var statusBar = Control.StatusBar;
			if(statusBar == null)
			{
				return base.GetHitTest(point);
			}

			var clientPoint = Control.PointToClient(point);
			if(Control.GetChildAtPoint(clientPoint) == null)
			{
				return true;
			}
			return base.GetHitTest(point);
		}

		/// <summary>
		/// A press anywhere on the area selects the owning status bar rather than the area; with no
		/// status bar the default selection stays.
		/// </summary>
		private void Control_MouseDown(object sender, MouseEventArgs e)
		{
			var statusBar = Control.StatusBar;
			if(statusBar != null)
			{
				SelectionService.SetSelectedComponents(new[]{statusBar}, SelectionTypes.Auto);
			}
		}

		/// <summary>
		/// Sets the insertion state only when the drag carries designer components and the drop
		/// would actually move them. Dropping right after a dragged control, or into the slot the
		/// first dragged control already holds, leaves the previous state and at most repaints.
		/// Example: with children A, B, C, dragging C over B gives index(B)+1 = 2 = index(C), so
		/// nothing changes.
		/// </summary>
		protected override void OnDragOver(DragEventArgs de)
		{
			var dragComponents = GetDragComponents(de);
			if(dragComponents == null)
			{
				return;
			}
			// Null means no child lies left of the cursor on that row, so the drop goes before
			// every child.
			var controlToInsertAfter = DetermineControlToInsertAfter(new Point(de.X, de.Y));

			if(controlToInsertAfter != null)
			{
				foreach(var dragComponent in dragComponents)
				{
					// Don't place control at its own position
					if(dragComponent == controlToInsertAfter)
					{
						return;
					}
				}

				// Only the first dragged component is compared with the target slot.
				var dragComponentsList = new ArrayList(dragComponents);
				// Don't place control at its own position
				if(Control.Controls.IndexOf(controlToInsertAfter) + 1 == Control.Controls.IndexOf((Control)dragComponentsList[0]))
				{
					Control.Invalidate();
					return;
				}

				_insertAtFirstPosition = false;
			}
			else
			{
				var dragComponentsList = new ArrayList(dragComponents);
				if(Control.Controls.IndexOf((Control)dragComponentsList[0]) == 0) // Don't place control at its own position
				{
					Control.Invalidate();
					return;
				}
				_insertAtFirstPosition = true;
			}

			_controlToInsertAfter = controlToInsertAfter;
			Control.Invalidate();
		}

		// Uses internal thing, I'm not proud of it
		private static ICollection GetDragComponents(DragEventArgs de)
		{
			// Reads the designer's internal drag data type by reflection, because the dragged
			// components are not exposed publicly. Any other data object yields null.
			var localBehaviorDataObjectType = Type.GetType("System.Windows.Forms.Design.Behavior.DropSourceBehavior+BehaviorDataObject, System.Design");
			if(localBehaviorDataObjectType == null || !localBehaviorDataObjectType.IsInstanceOfType(de.Data))
			{
				return null;
			}
			var dragComponentsProperty = localBehaviorDataObjectType.GetProperty("DragComponents");
			return (ICollection)dragComponentsProperty.GetValue(de.Data, new object[0]);
		}

		/// <summary>
		/// Scans left from the cursor's X one pixel per step and converts each probe from screen to
		/// client coordinates. It returns the first child hit on that row. Example: X = 100 probes
		/// 99, 98, … down to −1, giving null if nothing is found.
		/// </summary>
		private Control DetermineControlToInsertAfter(Point point)
		{
			var control = Control;
			Control childAtPoint = null;

			var index = point.X;
			while(childAtPoint == null && index >= 0)
			{
				index--;

				childAtPoint = control.GetChildAtPoint(control.PointToClient(new Point(index, point.Y)));
			}

			return childAtPoint;
		}

		/// <summary>
		/// Clearing both fields makes OnPaintAdornments stop drawing the marker.
		/// </summary>
		protected override void OnDragLeave(EventArgs e)
		{
			_controlToInsertAfter = null;
			_insertAtFirstPosition = false;
			Control.Invalidate();

			base.OnDragLeave(e);
		}

		/// <summary>
		/// Draws a 2-pixel-wide highlight bar at the target's right edge, or at the area's left
		/// edge for first position, with 6×2 caps at top and bottom starting 2 pixels left of the
		/// bar. Example: target Right = 50 gives a bar over x 50–51 and caps over x 48–53.
		/// </summary>
		protected override void OnPaintAdornments(PaintEventArgs pe)
		{
			base.OnPaintAdornments(pe);

			if(_insertAtFirstPosition == false && _controlToInsertAfter == null)
			{
				return;
			}

			var rectangle = new Rectangle(
				new Point(_controlToInsertAfter != null ? _controlToInsertAfter.Bounds.Right : Control.Bounds.Left, Control.Bounds.Top),
				new Size(2, Control.Height));
			pe.Graphics.FillRectangle(SystemBrushes.Highlight, rectangle);

			rectangle = new Rectangle(
				new Point((_controlToInsertAfter != null ? _controlToInsertAfter.Bounds.Right : Control.Bounds.Left) - 2, Control.Bounds.Top),
				new Size(6, 2));
			pe.Graphics.FillRectangle(SystemBrushes.Highlight, rectangle);
			rectangle = new Rectangle(
				new Point((_controlToInsertAfter != null ? _controlToInsertAfter.Bounds.Right : Control.Bounds.Left) - 2, Control.Bounds.Bottom - 2),
				new Size(6, 2));
			pe.Graphics.FillRectangle(SystemBrushes.Highlight, rectangle);
		}

		protected override void OnDragComplete(DragEventArgs de)
		{
			base.OnDragComplete(de);

			Control.Invalidate();
		}

		/// <summary>
		/// With an insertion state, each dragged control is removed if it is already a child,
		/// re-added, then moved. For an "after" target, the k-th dragged control gets the target's
		/// current index plus k, so they follow it in drag order. First-position drops set each
		/// control to index 0, so the last one processed ends up first.
		/// </summary>
		protected override void OnDragDrop(DragEventArgs de)
		{
			if(_controlToInsertAfter != null || _insertAtFirstPosition)
			{
				var dragComponents = GetDragComponents(de);
				var controlsCount = 0;
				foreach(Control dragComponent in dragComponents)
				{
					if(Control.Controls.Contains(dragComponent))
					{
						Control.Controls.Remove(dragComponent);
					}

					Control.Controls.Add(dragComponent);
					if(_controlToInsertAfter != null)
					{
						Control.Controls.SetChildIndex(dragComponent, Control.Controls.GetChildIndex(_controlToInsertAfter) + ++controlsCount);
					}
					else
					{
						Control.Controls.SetChildIndex(dragComponent, 0);
					}
				}

				_controlToInsertAfter = null;
				_insertAtFirstPosition = false;

				Control.Invalidate();
				return;
			}

			// Get all of the controls contained
			var controlsBeforeDrop = new Control[Control.Controls.Count];
			Control.Controls.CopyTo(controlsBeforeDrop, 0);
			var controls = new System.Collections.Generic.List<Control>(controlsBeforeDrop);

			// Add any new controls (could be more than one because of a nested designer)
			// to a new collection
			var newControls = new System.Collections.Generic.List<Control>();
			base.OnDragDrop(de);

			foreach(Control c in Control.Controls)
			{
				if(!controls.Contains(c))
				{
					newControls.Add(c);
				}
			}

			// If the drag failed or was cancelled, newControls.Count will be 0, so just return.
			if(newControls.Count == 0)
			{
				return;
			}

			// The container is created through the designer host, so it is a sited component; the
			// new controls are moved into it and it becomes the selection.
			var container = (Control)DesignerHost.CreateComponent(typeof(Control));
			foreach(Control newControl in newControls)
			{
				container.Controls.Add(newControl);
			}
			Control.Controls.Add(container);

			Control.PerformLayout();

			SelectionService.SetSelectedComponents(new[]{container}, SelectionTypes.Click);
		}

		private StatusBarAreaBase _statusBarArea;
		private Control _controlToInsertAfter;
		private bool _insertAtFirstPosition;
	}
}

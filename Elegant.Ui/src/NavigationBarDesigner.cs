/*
 * Designer for NavigationBar that reorders child items by drag and drop and groups newly dropped
 * items. OnDragOver picks, from the cursor, the child the dragged items should follow (or the top
 * slot) and stores it in two fields. OnPaintAdornments draws a highlight bar from those fields,
 * and OnDragDrop reorders the Controls collection with them and then clears them. When no slot is
 * stored, the base designer handles the drop and any new children are moved into a fresh container
 * control. Two verbs add a toggle button or a separator.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Windows.Forms.Design;
using System.ComponentModel.Design;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;

namespace Elegant.Ui {
    public class NavigationBarDesigner : ScrollableControlDesigner {
        new public NavigationBar Control {
            get {
                return (NavigationBar)base.Control;
            }
        }

        /// <summary>
        /// Child the dragged items will follow on drop; null means no child target. Written by
        /// OnDragOver and read when painting and dropping.
        /// </summary>
        private Control _controlToInsertAfter = null;

        /// <summary>
        /// True when the items go to index 0; it is only set while _controlToInsertAfter is null.
        /// </summary>
        private bool _insertAtFirstPosition = false;

        protected override void OnDragOver(DragEventArgs de) {
            ICollection dragComponents = GetDragComponents(de);
            // Data that is not a designer component drag clears the indicator and falls back to
            // the default handling.
            if (dragComponents == null) {
                _controlToInsertAfter = null;
                _insertAtFirstPosition = false;
                Control.Invalidate();
                base.OnDragOver(de);
                return;
            }

            Control controlToInsertAfter = DetermineControlToInsertAfter(new Point(de.X, de.Y));
            if (controlToInsertAfter != null) {
                // Hovering over one of the dragged items leaves the stored state as it was.
                foreach (object component in dragComponents)
                    if (component == controlToInsertAfter)
                        return;

                ArrayList draggedControls = new ArrayList(dragComponents);
                // If the first dragged control already sits right after the target, dropping there
                // would change nothing, so the stored target is not updated. For example, the
                // target is at index 2 and the first dragged control is at index 3.
                if (Control.Controls.IndexOf(controlToInsertAfter) + 1 == Control.Controls.IndexOf((Control)draggedControls[0])) {
                    Control.Invalidate();
                    return;
                }

                _insertAtFirstPosition = false;
            }
            else {
                ArrayList draggedControls = new ArrayList(dragComponents);
                // The first dragged control is already at the top, so a top drop would not move
                // it.
                if (Control.Controls.IndexOf((Control)draggedControls[0]) == 0) {
                    Control.Invalidate();
                    return;
                }

                _insertAtFirstPosition = true;
            }

            // In the top case this stores null, which keeps the two fields consistent.
            _controlToInsertAfter = controlToInsertAfter;
            Control.Invalidate();
        }

        /// <summary>
        /// Reads the dragged components by name from the design infrastructure's internal drag data
        /// type. Returns null when de.Data is not an instance of that type.
        /// </summary>
        private static ICollection GetDragComponents(DragEventArgs de) {
            Type dataType = Type.GetType("System.Windows.Forms.Design.Behavior.DropSourceBehavior+BehaviorDataObject, System.Design");
            if (!dataType.IsInstanceOfType(de.Data))
                return null;
            return (ICollection)dataType.GetProperty("DragComponents").GetValue(de.Data, new object[0]);
        }

        /// <summary>
        /// Walks up one pixel at a time from the cursor's screen Y and converts each point to
        /// client coordinates. For example, a cursor at Y 300 tests 299, 298 and so on, and returns
        /// the first child hit. If no child is hit before Y falls below 0, it returns null, which
        /// OnDragOver treats as the top slot.
        /// </summary>
        private Control DetermineControlToInsertAfter(Point point) {
            NavigationBar navigationBar = Control;
            Control controlToInsertAfter = null;

            int y = point.Y;
            while (controlToInsertAfter == null && y >= 0) {
                y--;
                controlToInsertAfter = navigationBar.GetChildAtPoint(navigationBar.PointToClient(new Point(point.X, y)));
            }

            return controlToInsertAfter;
        }

        /// <summary>
        /// Forgets the target child so that no bar is drawn under it after the cursor leaves.
        /// </summary>
        protected override void OnDragLeave(EventArgs e) {
            _controlToInsertAfter = null;
            base.OnDragLeave(e);
        }

        protected override void OnPaintAdornments(PaintEventArgs pe) {
            base.OnPaintAdornments(pe);

            if (!_insertAtFirstPosition && _controlToInsertAfter == null)
                return;

            // The bar is two pixels high and spans the full width, at the bottom of the target
            // child or at the top edge for a first-position drop. The two 2x6 fills that follow
            // add ticks at the left and right ends, starting 2 pixels higher in the top case.
            Rectangle arrowAnchor = new Rectangle(
                new Point(
                    Control.Bounds.Left,
                    _controlToInsertAfter != null ? _controlToInsertAfter.Bounds.Bottom : Control.Bounds.Top),
                new Size(Control.Width, 2)
            );

            pe.Graphics.FillRectangle(SystemBrushes.Highlight, arrowAnchor);
            pe.Graphics.FillRectangle(SystemBrushes.Highlight, new Rectangle(
                new Point(
                    Control.Bounds.Left,
                    _controlToInsertAfter != null ? _controlToInsertAfter.Bounds.Bottom : Control.Bounds.Top - 2
                ),
                new Size(2, 6)
            ));
            pe.Graphics.FillRectangle(SystemBrushes.Highlight, new Rectangle(
                new Point(
                    Control.Bounds.Right - 2,
                     _controlToInsertAfter != null ? _controlToInsertAfter.Bounds.Bottom : Control.Bounds.Top - 2
                ),
                new Size(2, 6)
            ));
        }

        protected override void OnDragComplete(DragEventArgs de) {
            base.OnDragComplete(de);
            // Repaints so the indicator drawn during the drag is cleared.
            Control.Invalidate();
        }

        protected override void OnDragDrop(DragEventArgs de) {
            if (_controlToInsertAfter != null || _insertAtFirstPosition) {
                ICollection dragComponents = GetDragComponents(de);
                int i = 0;
                // Remove then Add puts each control last, and SetChildIndex then moves it. After a
                // target, the indices are the target's index plus 1, 2 and so on, which keeps drag
                // order: a target at 2 with two items gives 3 and 4. In the top case each control
                // goes to 0, so the last one dragged ends up first.
                foreach (Control control in dragComponents) {
                    if (Control.Controls.Contains(control))
                        Control.Controls.Remove(control);

                    Control.Controls.Add(control);

                    if (_controlToInsertAfter != null)
                        Control.Controls.SetChildIndex(control, Control.Controls.GetChildIndex(_controlToInsertAfter) + (++i));
                    else
                        Control.Controls.SetChildIndex(control, 0);
                }

                _controlToInsertAfter = null;
                _insertAtFirstPosition = false;

                Control.Invalidate();
                return;
            }

            // When no slot was chosen, the code snapshots the children and lets the base designer
            // perform the drop. Any child missing from the snapshot is treated as newly created.
            Control[] controlsBeforeDrop = new Control[Control.Controls.Count];
            Control.Controls.CopyTo(controlsBeforeDrop, 0);
            List<Control> controlsBeforeDropList = new List<Control>(controlsBeforeDrop);
            List<Control> controlsToGroup = new List<Control>();

            base.OnDragDrop(de);

            foreach (Control control in Control.Controls)
                if (!controlsBeforeDropList.Contains(control))
                    controlsToGroup.Add(control);

            if (controlsToGroup.Count == 0)
                return;

            // We have just added several controls. Group them together
            // Create special container group control
            Control groupControl = (Control)DesignerHost.CreateComponent(typeof(Control));

            // Adding each new control to the container takes it out of the bar's own collection.
            foreach (Control control in controlsToGroup)
                groupControl.Controls.Add(control);

            Control.Controls.Add(groupControl);
            Control.PerformLayout();

            // Select the newly created control
            SelectionService.SetSelectedComponents(new Component[] { groupControl }, SelectionTypes.Click);
        }

        /// <summary>
        /// Builds a new verb collection on each read.
        /// </summary>
        public override DesignerVerbCollection Verbs {
            get {
                return new DesignerVerbCollection(new DesignerVerb[] {
                    new DesignerVerb("Add Toggle Button", new EventHandler(AddToggleButton)),
                    new DesignerVerb("Add Separator", new EventHandler(AddSeparator))
                });
            }
        }

        /// <summary>
        /// Creates the button through the designer host so it gets a site and a unique name, and
        /// that name becomes its text. The change notification on the bar lets the designer persist
        /// the new child, and the button is then selected.
        /// </summary>
        private void AddToggleButton(object sender, System.EventArgs e) {
            ToggleButton button = (ToggleButton)DesignerHost.CreateComponent(typeof(ToggleButton));
            button.Text = button.Name;
            Control.Controls.Add(button);
            button.PerformLayout();
            Control.PerformLayout();

            ComponentChangeService.OnComponentChanged(Control, null, null, null);
            SelectionService.SetSelectedComponents(new Component[] { button });
        }

        /// <summary>
        /// Follows the same steps as AddToggleButton without setting any text, and runs layout
        /// after selecting.
        /// </summary>
        private void AddSeparator(object sender, System.EventArgs e) {            
            Separator separator = (Separator)DesignerHost.CreateComponent(typeof(Separator));
            Control.Controls.Add(separator);

            ComponentChangeService.OnComponentChanged(Control, null, null, null);
            SelectionService.SetSelectedComponents(new Component[] { separator });

            Control.PerformLayout();
        }
    }
}

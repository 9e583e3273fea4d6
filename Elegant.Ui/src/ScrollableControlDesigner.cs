using System;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.ComponentModel.Design;
using System.Diagnostics;
using System.ComponentModel;
using System.Drawing;
using System.Reflection;
using Debug=System.Diagnostics.Debug;
using System.Security.Permissions;

namespace Elegant.Ui {
    /// <summary>
    /// The Designer for a scrollable control. This class extends the Designer class and provides
    /// a default design time UI for components that implement the IScrollableControl interface.
    /// </summary>
    public class ScrollableControlDesigner : ParentControlDesigner {
        /// <summary>
        /// Initializes the designer with the specified component.
        /// </summary>
        public override void Initialize(IComponent component) {
            base.Initialize(component);
            // Both the Scroll event and the WM_HSCROLL/WM_VSCROLL messages call ReflectScroll, so
            // one scroll may refresh twice.
            Control.Scroll += new ScrollEventHandler(Control_Scroll);
        }

        public ScrollableControl Control {
            get {
                return (ScrollableControl)base.Control;
            }
        }

        private void Control_Scroll(object sender, ScrollEventArgs e) {
            ReflectScroll();
        }

        /// <summary>
        /// Besides the base test, only points on a visible scrollbar go to the control, and only
        /// when the handle exists and AutoScroll is on. pt arrives in screen coordinates.
        /// </summary>
        protected override bool GetHitTest(Point pt) {
            if (base.GetHitTest(pt)) {
                return true;
            }
            ScrollableControl control = Control;
            if (control.IsHandleCreated && control.AutoScroll) {
                // Test to see if the point is in a scrollbar which is the only part of 
                // the control that we can get interactions with.

                // Convert the point to local coords.

                pt = control.PointToClient(pt);

                // test both scrollbars.

                if (control.HScrollBar.Visible) {
                    if (control.HScrollBar.Bounds.Contains(pt)) {
                        return true;
                    }
                }

                if (control.VScrollBar.Visible) {
                    if (control.VScrollBar.Bounds.Contains(pt)) {
                        return true;
                    }
                }
            }
            return false;
        }

        private Type _selectionManagerType;
        private object _selectionManager;
        /// <summary>
        /// The type is internal to System.Design and found by name. It is cached once found, but a
        /// null result is looked up again on the next read.
        /// </summary>
        public Type SelectionManagerType {
            get {
                if (null != _selectionManagerType) {
                    return _selectionManagerType;
                }
                Assembly assembly = typeof(ControlDesigner).Assembly;
                _selectionManagerType = assembly.GetType("System.Windows.Forms.Design.Behavior.SelectionManager");
                return _selectionManagerType;
            }
        }

        /// <summary>
        /// The base handles the message first, then the selection glyphs are refreshed.
        /// </summary>
        protected override void WndProc(ref Message m) {
            base.WndProc(ref m);
            switch (m.Msg) {
                // 0x114 (WM_HSCROLL), 0x115 (WM_VSCROLL)
                case 0x114: {
                    ReflectScroll();
                    break;
                }
                case 0x115: {
                    ReflectScroll();
                    break;
                }
                default:
                    break;
            }
        }

        /// <summary>
        /// Refreshes the selection glyphs so they follow scrolled children. The service lookup is
        /// retried until it succeeds. When the service or its Refresh method is missing, only the
        /// repaint happens.
        /// </summary>
        private void ReflectScroll() {
            if (_selectionManager == null) {
                _selectionManager = GetService(SelectionManagerType);
            }
            if (null != _selectionManager) {
                MethodInfo methodInfo = SelectionManagerType.GetMethod("Refresh", BindingFlags.Instance | BindingFlags.Public);
                if (null != methodInfo) {
                    methodInfo.Invoke(_selectionManager, new object[] { });
                }
            }
            // Get adorner to draw on top of the control.
            Control.Invalidate();
            // Update paints immediately instead of waiting for the next WM_PAINT.
            Control.Update();
        }
    }
}

/*
 * Records the outcome of a navigation bar hit test: the kind of hit, the control involved and a
 * target object.
 */
using System.Windows.Forms;

namespace Elegant.Ui {
    public class NavigationBarHitTestResult {
        public readonly NavigationBarHitTestResultType Type;
        public readonly Control Control;

        /// <summary>
        /// Writable, unlike Type and Control.
        /// </summary>
        public object Target;

        public NavigationBarHitTestResult(NavigationBarHitTestResultType type, Control control, object target) {
            Type = type;
            Control = control;
            Target = target;
        }
    }
}

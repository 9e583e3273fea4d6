/*
 * Design-time support for NotifyIcon: the designer makes a new icon visible and offers a smart-tag
 * list with a single Choose Icon item, which opens the editor for the component's Icon property.
 */
using System.Windows.Forms.Design;
using System.ComponentModel.Design;
using System.ComponentModel;
using System.Collections;

namespace Elegant.Ui {
    internal class NotifyIconActionList : DesignerActionList {
        public NotifyIconActionList(IComponent component) : base(component) {
        }

        /// <summary>
        /// Gets the component's designer through the designer host that serves as its site's
        /// container, so the component must be sited.
        /// </summary>
        private NotifyIconDesigner Designer {
            get {
                return (NotifyIconDesigner)((IDesignerHost)Component.Site.Container).GetDesigner(Component);
            }
        }

        public override DesignerActionItemCollection GetSortedActionItems() {
            DesignerActionItemCollection items = new DesignerActionItemCollection();
            items.Add(new DesignerActionMethodItem(this, "ChooseIcon", "Choose Icon", "", ""));
            return items;
        }

        public void ChooseIcon() {
            EditorServiceContext.EditValue(Designer, Component, "Icon");
        }
    }

    internal class NotifyIconDesigner : ComponentDesigner {
        public override void InitializeNewComponent(IDictionary defaultValues) {
            base.InitializeNewComponent(defaultValues);

            // Necessary for this notification icon to be available for editing
            ((NotifyIcon)Component).Visible = true;
        }

        /// <summary>
        /// Builds a new list on every read.
        /// </summary>
        public override DesignerActionListCollection ActionLists {
            get {
                DesignerActionListCollection actionLists = new DesignerActionListCollection();
                actionLists.Add(new NotifyIconActionList(Component));
                return actionLists;
            }
        }
    }
}

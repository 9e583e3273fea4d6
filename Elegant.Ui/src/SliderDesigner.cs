/*
 * Designer for Slider that offers a SliderActionList, built fresh on each read. It also exposes
 * the slider's ShowMinMaxTicks value, found by name through its property descriptor, for that list
 * to read and write.
 */
using System.Windows.Forms.Design;
using System.ComponentModel;
using System.ComponentModel.Design;

namespace Elegant.Ui {
    internal class SliderDesigner : ControlDesigner {
        public override DesignerActionListCollection ActionLists {
            get {
                DesignerActionListCollection actionLists = new DesignerActionListCollection();
                actionLists.Add(new SliderActionList(Component));
                return actionLists;
            }
        }

        public bool ShowMinMaxTicks {
            get {
                return (bool)TypeDescriptor.GetProperties(Component)["ShowMinMaxTicks"].GetValue(Component);
            }
            set {
                TypeDescriptor.GetProperties(Component)["ShowMinMaxTicks"].SetValue(Component, value);
            }
        }
    }
}

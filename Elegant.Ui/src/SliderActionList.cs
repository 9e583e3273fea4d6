/*
 * Smart-tag action list for Slider that exposes four properties. Orientation, Style and TickStyle
 * are read straight from the slider and written through its property descriptors. ShowMinMaxTicks
 * is read and written through the SliderDesigner, which also uses a descriptor.
 */
using System.Windows.Forms.Design;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;

namespace Elegant.Ui {
    internal class SliderActionList : DesignerActionList {
        public SliderActionList(IComponent component) : base(component) {
        }

        /// <summary>
        /// Gets the designer through the designer host that serves as the component's site
        /// container, so the component must be sited.
        /// </summary>
        private SliderDesigner Designer {
            get {
                return (SliderDesigner)((IDesignerHost)Component.Site.Container).GetDesigner(Component);
            }
        }

        public override DesignerActionItemCollection GetSortedActionItems() {
            DesignerActionItemCollection items = new DesignerActionItemCollection();
            // Each item binds by name to a public property on this class, so its first argument
            // must match one of the properties below.
            items.Add(new DesignerActionPropertyItem("Orientation", "Orientation", "", "Gets or sets a value indicating the horizontal or vertical orientation of the Slider"));
            items.Add(new DesignerActionPropertyItem("Style", "Style", "", "Controls the appearance and functionality of the Slider"));
            items.Add(new DesignerActionPropertyItem("TickStyle", "Tick style", "", "Gets or sets a value indicating how to display the tick marks on the slider"));
            items.Add(new DesignerActionPropertyItem("ShowMinMaxTicks", "Show min max ticks", "", "Determines if ticks should be painted for minimum and maximum values"));
            return items;
        }

        public bool ShowMinMaxTicks {
            get {
                return Designer.ShowMinMaxTicks;
            }
            set {
                Designer.ShowMinMaxTicks = value;
            }
        }

        public Orientation Orientation {
            get {
                return Slider.Orientation;
            }
            set {
                SetProperty("Orientation", value);
            }
        }
        public SliderStyle Style {
            get {
                return Slider.Style;
            }
            set {
                SetProperty("Style", value);
            }
        }
        public TickStyle TickStyle {
            get {
                return Slider.TickStyle;
            }
            set {
                SetProperty("TickStyle", value);
            }
        }

        /// <summary>
        /// Writing through the PropertyDescriptor rather than assigning the property lets the
        /// design environment see the change like an edit in the Properties window. The name must
        /// match one of the slider's properties.
        /// </summary>
        private void SetProperty(string propertyName, object value) {
            TypeDescriptor.GetProperties(Slider)[propertyName].SetValue(Slider, value);
        }

        private Slider Slider {
            get {
                return (Slider)Component;
            }
        }
    }
}

// Stands in for the Elegant.Ui control library (not served by any registry): the shared pieces
// (control identity, screen tips, control images, enums, licenser, form skinner, radio groups).
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using WinControl = System.Windows.Forms.Control;

namespace Elegant.Ui
{
    /// <summary>What every Elegant control has: a designer id (a string or a Guid).</summary>
    public interface Control { object Id { get; set; } }

    /// <summary>A caption and a text shown together as the control's tool tip.</summary>
    public class ScreenTip
    {
        static ToolTip tip;
        readonly WinControl owner;
        string caption, text;
        public ScreenTip(WinControl owner) { this.owner = owner; }
        public string Caption { get => caption; set { caption = value; Apply(); } }
        public string Text { get => text; set { text = value; Apply(); } }
        void Apply()
        {
            if (owner == null) return;
            string s = string.IsNullOrEmpty(caption) ? text : string.IsNullOrEmpty(text) ? caption : caption + "\n" + text;
            (tip ?? (tip = new ToolTip())).SetToolTip(owner, s ?? "");
        }
    }

    /// <summary>An image for one state of a control ("Normal").</summary>
    public class ControlImage
    {
        public ControlImage(string state, Image image) { State = state; Image = image; }
        public string State { get; }
        public Image Image { get; }
    }

    /// <summary>The images of a control; the owner is told when they change.</summary>
    public class ControlImages
    {
        public ControlImages(Action changed) { Images = new ImageList(changed); }
        public ImageList Images { get; }
        internal Image Normal => (Images.Find(i => i.State == "Normal" && i.Image != null) ?? Images.Find(i => i.Image != null))?.Image;

        public class ImageList : List<ControlImage>
        {
            readonly Action changed;
            internal ImageList(Action changed) { this.changed = changed; }
            public new void Add(ControlImage image) { base.Add(image); changed?.Invoke(); }
            public new void AddRange(IEnumerable<ControlImage> images) { base.AddRange(images); changed?.Invoke(); }
        }
    }

    public enum PopupPlacementMode { Bottom, BottomLeft, BottomCenter, BottomOrTop, BelowOrRight, AnchorBottomLeft, Left, RightLeft, ExpandDown, ExpandRight, ClosestEdge, ImmediateSubItemFacedAbove }
    public enum SeparatorOrientation { Horizontal, Vertical }
    public enum ButtonInformativenessLevel { LargeImage }
    public enum RibbonGroupButtonInformativenessLevel { SmallImage, SmallImageWithText, LargeImageWithText }
    public enum RibbonGroupInformativenessLevel { Expanded }
    public enum PopupMenuButtonInformativenessLevel { LargeWithDescription }
    public enum PopupMenuSeparatorInformativenessLevel { SeparatorWithText }
    public enum ComboBoxInformativenessLevel { ComboBoxWithLabel }

    /// <summary>Holds the licence key the program sets; nothing checks it.</summary>
    public static class RibbonLicenser { public static string LicenseKey { get; set; } }

    /// <summary>Skins a form's frame: here the form keeps its own frame (skinning and glass are no-ops).</summary>
    public class FormFrameSkinner : Component
    {
        public Form Form { get; set; }
        public bool AllowGlass { get; set; }
    }

    /// <summary>Radio behaviour: pressing one member of a group releases the others.</summary>
    static class RadioGroup
    {
        /// <summary>A named group spans the whole window; an unnamed one only the siblings.</summary>
        internal static void Release(WinControl self, string group)
        {
            WinControl root = self.Parent;
            bool named = !string.IsNullOrEmpty(group);
            while (named && root?.Parent != null) root = root.Parent;
            if (root != null) Walk(root, self, group ?? "", named);
        }
        static void Walk(WinControl c, WinControl self, string group, bool deep)
        {
            foreach (WinControl k in c.Controls)
            {
                if (k != self && k is ToggleButton t && (t.RadioGroupName ?? "") == group) t.Pressed = false;
                if (k != self && k is RadioButton r && (r.RadioGroupName ?? "") == group) r.Checked = false;
                if (deep) Walk(k, self, group, true);
            }
        }
    }
}

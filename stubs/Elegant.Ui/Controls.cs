// Stands in for the Elegant.Ui control library (not served by any registry): label, check box,
// radio button, panels, separator, scroll bar, tab control and recent-documents list, each a
// WinForms control with the Elegant members the callers set.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Elegant.Ui
{
    public class Label : System.Windows.Forms.Label, Control
    {
        public Label() { ScreenTip = new ScreenTip(this); }
        public object Id { get; set; }
        public ScreenTip ScreenTip { get; }
        public ContentAlignment TextAlignment { get => TextAlign; set => TextAlign = value; }
    }

    public class CheckBox : System.Windows.Forms.CheckBox, Control
    {
        public CheckBox() { ScreenTip = new ScreenTip(this); }
        public object Id { get; set; }
        public ScreenTip ScreenTip { get; }
        public bool WordWrap { get; set; }
    }

    /// <summary>A radio button grouped by RadioGroupName across the window (unnamed: with its siblings).</summary>
    public class RadioButton : System.Windows.Forms.RadioButton, Control
    {
        public RadioButton() { ScreenTip = new ScreenTip(this); AutoCheck = false; }
        public object Id { get; set; }
        public ScreenTip ScreenTip { get; }
        public bool WordWrap { get; set; }
        public string RadioGroupName { get; set; }
        /// <summary>
        /// AutoCheck stays off so that WinForms does not uncheck siblings of other groups; it is on
        /// only while the click checks this button (Mono toggles a button clicked with it off).
        /// </summary>
        protected override void OnClick(EventArgs e)
        {
            AutoCheck = true;
            try { base.OnClick(e); } finally { AutoCheck = false; }
        }
        protected override void OnCheckedChanged(EventArgs e)
        {
            if (Checked) RadioGroup.Release(this, RadioGroupName);
            base.OnCheckedChanged(e);
        }
    }

    public class Panel : System.Windows.Forms.Panel, Control
    {
        public object Id { get; set; }
        public bool UseVisualThemeForBackground { get; set; }
    }

    /// <summary>A row of buttons (placed where the designer put them).</summary>
    public class ButtonGroup : Panel { }

    /// <summary>A bar of navigation buttons (usually toggle buttons of one radio group).</summary>
    public class NavigationBar : Panel
    {
        public bool UseTabToNavigate { get; set; }
        public bool WrapNavigation { get; set; }
    }

    /// <summary>A line across (or down) the control, with its Text in front when it has one.</summary>
    public class Separator : System.Windows.Forms.Control, Control
    {
        public Separator() { SetStyle(ControlStyles.ResizeRedraw, true); }
        public object Id { get; set; }
        public SeparatorOrientation Orientation { get; set; }
        public object InformativenessFixedLevel { get; set; }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (Orientation == SeparatorOrientation.Vertical) { e.Graphics.DrawLine(SystemPens.ControlDark, Width / 2, 2, Width / 2, Height - 3); return; }
            int x = 2;
            if (!string.IsNullOrEmpty(Text))
            {
                using (var bold = new Font(Font, FontStyle.Bold)) TextRenderer.DrawText(e.Graphics, Text, bold, new Point(2, (Height - bold.Height) / 2), ForeColor);
                x += TextRenderer.MeasureText(Text, Font).Width + 6;
            }
            e.Graphics.DrawLine(SystemPens.ControlDark, x, Height / 2, Width - 3, Height / 2);
        }
        protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); Invalidate(); }
    }

    public class ScrollBarValueChangedEventArgs : EventArgs { }

    public class VerticalScrollBar : VScrollBar, Control
    {
        public VerticalScrollBar() { ScreenTip = new ScreenTip(this); }
        public object Id { get; set; }
        public ScreenTip ScreenTip { get; }
        public new event EventHandler<ScrollBarValueChangedEventArgs> ValueChanged;
        protected override void OnValueChanged(EventArgs e) { base.OnValueChanged(e); ValueChanged?.Invoke(this, new ScrollBarValueChangedEventArgs()); }
    }

    public class TabControl : System.Windows.Forms.TabControl, ISupportInitialize
    {
        public TabPage SelectedTabPage { get => SelectedTab as TabPage; set => SelectedTab = value; }
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class TabPage : System.Windows.Forms.TabPage
    {
        public string KeyTip { get; set; }
        /// <summary>Setting a control focuses it.</summary>
        public System.Windows.Forms.Control ActiveControl
        {
            get { foreach (System.Windows.Forms.Control c in Controls) if (c.ContainsFocus) return c; return null; }
            set { value?.Focus(); }
        }
    }

    public class RecentDocumentsControlItemClickEventArgs : EventArgs
    {
        public RecentDocumentsControlItemClickEventArgs(object item) { Item = item; }
        public object Item { get; }
    }

    /// <summary>A list of recent documents; clicking one raises ItemClick with that item.</summary>
    public class RecentDocumentsControl : ListBox, Control
    {
        public object Id { get; set; }
        public bool UseVisualThemeForBackground { get; set; }
        public event EventHandler<RecentDocumentsControlItemClickEventArgs> ItemClick;
        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            int i = IndexFromPoint(e.Location);
            if (i >= 0) ItemClick?.Invoke(this, new RecentDocumentsControlItemClickEventArgs(Items[i]));
        }
    }
}

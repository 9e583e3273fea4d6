// Stands in for the Elegant.Ui control library (not served by any registry): the ribbon, its
// tab pages and groups, built on a WinForms tab control and panels.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using WinControl = System.Windows.Forms.Control;

namespace Elegant.Ui
{
    /// <summary>
    /// A title strip (application button, quick access controls, the ribbon's Text) over a tab
    /// control whose pages are the RibbonTabPages; CurrentTabPage is the selected one.
    /// </summary>
    public class Ribbon : WinControl, Control, ISupportInitialize
    {
        readonly System.Windows.Forms.TabControl tabs = new System.Windows.Forms.TabControl { Dock = DockStyle.Fill };
        readonly FlowLayoutPanel strip = new FlowLayoutPanel { Dock = DockStyle.Top, Height = 28, WrapContents = false };
        readonly System.Windows.Forms.Button appButton = new System.Windows.Forms.Button { Size = new Size(44, 24), Margin = new Padding(1, 2, 6, 0) };
        readonly System.Windows.Forms.Label caption = new System.Windows.Forms.Label { AutoSize = true, Margin = new Padding(12, 6, 0, 0) };
        RibbonTabPage current;

        public Ribbon()
        {
            Controls.Add(tabs);
            Controls.Add(strip);
            strip.Controls.Add(appButton);
            strip.Controls.Add(caption);
            ApplicationButtonImages = new ControlImages(() => appButton.Image = ApplicationButtonImages.Normal);
            QuickAccessToolbarControls = new QuickAccessControls(strip);
            appButton.Click += (s, e) => ApplicationButtonPopup?.Show(appButton, new Point(0, appButton.Height));
            tabs.ControlAdded += (s, e) => { if (e.Control == current) tabs.SelectedTab = current; };
        }

        public object Id { get; set; }
        public ControlImages ApplicationButtonImages { get; }
        public PopupMenu ApplicationButtonPopup { get; set; }
        public QuickAccessControls QuickAccessToolbarControls { get; }
        public System.Windows.Forms.TabControl.TabPageCollection TabPages => tabs.TabPages;

        public RibbonTabPage CurrentTabPage
        {
            get => tabs.SelectedTab as RibbonTabPage ?? current;
            set { current = value; if (value != null && tabs.TabPages.Contains(value)) tabs.SelectedTab = value; }
        }

        protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); caption.Text = Text; }
        public void BeginInit() { }
        public void EndInit() { }

        /// <summary>The controls of the title strip, after the application button.</summary>
        public class QuickAccessControls : Collection<Control>
        {
            readonly FlowLayoutPanel strip;
            internal QuickAccessControls(FlowLayoutPanel strip) { this.strip = strip; }
            public void AddRange(IEnumerable<Control> controls) { foreach (var c in controls) Add(c); }
            protected override void InsertItem(int index, Control item)
            {
                base.InsertItem(index, item);
                var c = (WinControl)item;
                strip.Controls.Add(c);
                strip.Controls.SetChildIndex(c, index + 1);
                c.Size = new Size(Math.Max(c.Width, 24), 24);
            }
        }
    }

    /// <summary>A ribbon tab: its groups stand side by side in the order they were added.</summary>
    public class RibbonTabPage : System.Windows.Forms.TabPage, ISupportInitialize
    {
        public string KeyTip { get; set; }

        protected override void OnLayout(LayoutEventArgs e)
        {
            int x = 1;
            foreach (WinControl c in Controls)
            {
                if (!c.Visible) continue;
                c.Location = new Point(x, 1);
                x += c.Width + 1;
            }
        }

        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>A group of ribbon controls, placed as designed, with its caption along the bottom edge.</summary>
    public class RibbonGroup : System.Windows.Forms.Panel, Control, ISupportInitialize
    {
        const int CaptionHeight = 18;

        public RibbonGroup() { SetStyle(ControlStyles.ResizeRedraw, true); }

        public object Id { get; set; }
        public object InformativenessMinimumLevel { get; set; }
        public bool DialogLauncherButtonVisible { get; set; }
        public bool DialogLauncherButtonEnabled { get; set; }
        /// <summary>The tab page lays groups out itself, so a docking request is only kept.</summary>
        public new DockStyle Dock { get; set; }
        /// <summary>The controls keep the places the designer gave them.</summary>
        public void SetVerticallyDistributed(WinControl control, bool value) { }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var band = new Rectangle(0, Height - CaptionHeight, Width - 1, CaptionHeight);
            TextRenderer.DrawText(e.Graphics, Text, Font, band, SystemColors.GrayText, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
            e.Graphics.DrawLine(SystemPens.ControlDark, Width - 1, 3, Width - 1, Height - 4);
        }
        protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); Invalidate(); }

        public void BeginInit() { }
        public void EndInit() { }
    }
}

// Stands in for the Elegant.Ui control library (not served by any registry): popup menus
// (PopupMenu, ContextMenu, ApplicationMenu, ApplicationMenuRightPanePopupMenu) and the
// provider that attaches a popup menu to a control's right click.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using WinControl = System.Windows.Forms.Control;

namespace Elegant.Ui
{
    /// <summary>
    /// A column of item controls shown in a drop-down window next to its owner; clicking an item
    /// (other than one that opens a popup of its own) closes it.
    /// </summary>
    public class PopupMenu : FlowLayoutPanel, ISupportInitialize
    {
        ToolStripDropDown drop;

        public PopupMenu()
        {
            FlowDirection = FlowDirection.TopDown;
            WrapContents = false;
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;
            Padding = new Padding(2);
        }
        public PopupMenu(IContainer container) : this() { container?.Add(this); }

        public ControlCollection Items => Controls;
        public PopupPlacementMode PlacementMode { get; set; }
        public Size PlacementOffset { get; set; }
        public bool KeepPopupsWithOffsetPlacementWithinPlacementArea { get; set; }

        /// <summary>Shows the popup at a point of the owner's client area.</summary>
        internal void Show(WinControl owner, Point at)
        {
            if (drop == null)
            {
                drop = new ToolStripDropDown { Padding = Padding.Empty };
                drop.Items.Add(new ToolStripControlHost(this) { Margin = Padding.Empty, Padding = Padding.Empty, ControlAlign = ContentAlignment.TopLeft });
            }
            drop.Font = (owner.FindForm() ?? owner).Font;
            PerformLayout();
            drop.Items[0].Size = PreferredSize;
            drop.Show(owner, at + PlacementOffset);
        }

        /// <summary>Shows the popup beside its owner button: to the right for the Right/Expand-right modes, else below.</summary>
        internal void ShowFor(WinControl owner)
        {
            bool right = PlacementMode == PopupPlacementMode.RightLeft || PlacementMode == PopupPlacementMode.ExpandRight || PlacementMode == PopupPlacementMode.BelowOrRight && owner.Parent is PopupMenu;
            Show(owner, right ? new Point(owner.Width, 0) : new Point(0, owner.Height));
        }

        internal void Close() => drop?.Close();

        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            e.Control.Click += (s, a) => { if (!(s is ButtonBase b && b.Popup != null)) Close(); };
        }

        protected override void Dispose(bool disposing)
        {
            ToolStripDropDown d = drop;
            drop = null;
            if (disposing) d?.Dispose();
            base.Dispose(disposing);
        }

        public void BeginInit() { }
        public void EndInit() { }
    }

    public class ContextMenu : PopupMenu { }

    public class ApplicationMenuRightPanePopupMenu : PopupMenu
    {
        public ApplicationMenuRightPanePopupMenu() { }
        public ApplicationMenuRightPanePopupMenu(IContainer container) : base(container) { }
    }

    /// <summary>The popup of the ribbon's application button; items are at least MinimumItemHeight high.</summary>
    public class ApplicationMenu : PopupMenu
    {
        public ApplicationMenu() { }
        public ApplicationMenu(IContainer container) : base(container) { }
        public int ContentMinimumHeight { get => MinimumSize.Height; set => MinimumSize = new Size(0, value); }
        int minimumItemHeight;
        public int MinimumItemHeight { get => minimumItemHeight; set { minimumItemHeight = value; foreach (WinControl c in Controls) Fit(c); } }
        void Fit(WinControl c) { if (c.Height < minimumItemHeight) c.Height = minimumItemHeight; }
        protected override void OnControlAdded(ControlEventArgs e) { base.OnControlAdded(e); Fit(e.Control); }
    }

    /// <summary>Shows a control's popup menu where the control is right-clicked.</summary>
    public class ContextMenuExtenderProvider : Component
    {
        readonly Dictionary<WinControl, PopupMenu> menus = new Dictionary<WinControl, PopupMenu>();
        public ContextMenuExtenderProvider() { }
        public ContextMenuExtenderProvider(IContainer container) { container?.Add(this); }

        public void SetContextPopupMenu(WinControl control, PopupMenu menu)
        {
            if (!menus.ContainsKey(control)) control.MouseUp += (s, e) => { if (e.Button == MouseButtons.Right && menus.TryGetValue(control, out var m)) m?.Show(control, e.Location); };
            menus[control] = menu;
        }
    }
}

// Stands in for the DevExpress.XtraReports.UI controls and bands (XRLabel, XRTable, XRPanel,
// XRPictureBox, XRSubreport, XRPageBreak, XRPageInfo, report bands): they keep the text, fonts,
// colours, borders and geometry (1/100 inch) that HelixPile's report builders set, and lay
// themselves out as blocks for the pages. Style values a control does not set come from its parent.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Linq;
using DevExpress.XtraPrinting;

namespace DevExpress.XtraReports.UI
{
    public class XRCollection<T> : Collection<T> where T : XRControl
    {
        readonly XRControl owner;
        internal XRCollection(XRControl owner) { this.owner = owner; }
        protected override void InsertItem(int index, T item) { item.Parent = owner; base.InsertItem(index, item); }
    }

    public class XRControl
    {
        internal static readonly Font DefaultFont = new Font("Times New Roman", 9.75f);
        static readonly Graphics measure = MakeMeasure();
        static Graphics MakeMeasure() => Graphics.FromImage(new Bitmap(1, 1));
        static float TextWidth(string s, Font f) => measure.MeasureString(s, f).Width * 100 / measure.DpiX; // in 1/100 inch

        Font font; Color? fore, back; BorderSide? borders; float? borderWidth; TextAlignment? align;
        public XRControl() { Controls = new XRCollection<XRControl>(this); }
        internal XRControl Parent { get; set; }
        public XRCollection<XRControl> Controls { get; }
        public int Left { get; set; }
        public int Top { get; set; }
        public int Width { get; set; } = 100;
        public int Height { get; set; } = 23;
        public Size Size { get => new Size(Width, Height); set { Width = value.Width; Height = value.Height; } }
        public string Text { get; set; } = "";
        public bool CanGrow { get; set; } = true;
        public bool CanShrink { get; set; }
        public bool KeepTogether { get; set; }
        public Font Font { get => font ?? Parent?.Font ?? DefaultFont; set => font = value; }
        public Color ForeColor { get => fore ?? Parent?.ForeColor ?? Color.Black; set => fore = value; }
        public Color BackColor { get => back ?? Parent?.BackColor ?? Color.Transparent; set => back = value; }
        public BorderSide Borders { get => borders ?? Parent?.Borders ?? BorderSide.None; set => borders = value; }
        public float BorderWidth { get => borderWidth ?? Parent?.BorderWidth ?? 1; set => borderWidth = value; }
        public TextAlignment TextAlignment { get => align ?? Parent?.TextAlignment ?? TextAlignment.TopLeft; set => align = value; }

        /// <summary>Height that controls below this one are placed against (a subreport's content replaces its own).</summary>
        internal virtual int FlowHeight => Height;

        /// <summary>Places the control at (x, y), adds its blocks and returns the height it takes.</summary>
        internal virtual float Layout(float x, float y, List<Block> blocks)
        {
            var it = Box(x, y, Width, Height, true);
            blocks.Add(new Block(y, it.R.Height, it));
            return it.R.Height;
        }

        /// <summary>A box for this control's text, word-wrapped to its width; with fit, CanGrow and
        /// CanShrink set its height to the text's.</summary>
        internal Item Box(float x, float y, float w, float h, bool fit)
        {
            var f = Font;
            var lines = string.IsNullOrEmpty(Text) ? new List<string>() : Wrap(Text, f, w - 4);
            float lh = f.GetHeight(100), need = lines.Count == 0 ? 0 : lines.Count * lh + 2;
            if (fit && (CanGrow && need > h || CanShrink && need < h)) h = need;
            return new Item { R = new RectangleF(x, y, w, h), Text = Text, Lines = lines, LineH = lh, Font = f, Fore = ForeColor,
                Back = BackColor, Borders = Borders, BorderWidth = BorderWidth, Align = TextAlignment };
        }

        internal static List<string> Wrap(string text, Font f, float width)
        {
            var res = new List<string>();
            foreach (var para in text.Replace("\r\n", "\n").Split('\n'))
            {
                if (TextWidth(para, f) <= width) { res.Add(para); continue; }
                string line = "";
                foreach (var word in para.Split(' '))
                {
                    string t = line.Length == 0 ? word : line + " " + word;
                    if (line.Length > 0 && TextWidth(t, f) > width) { res.Add(line); line = word; }
                    else line = t;
                }
                res.Add(line);
            }
            return res;
        }

        /// <summary>Lays out controls of one container: each is moved down by the growth of the
        /// controls that end above it. Returns the bottom of the content, relative to y.</summary>
        internal static float LayoutAll(IEnumerable<XRControl> controls, float x, float y, List<Block> blocks)
        {
            var placed = new List<(int bottom, float shift)>();
            float bottom = 0;
            foreach (var c in controls.OrderBy(c => c.Top))
            {
                float shift = 0;
                foreach (var p in placed) if (p.bottom <= c.Top) shift = Math.Max(shift, p.shift);
                float h = c.Layout(x + c.Left, y + c.Top + shift, blocks);
                placed.Add((c.Top + c.FlowHeight, shift + h - c.FlowHeight));
                bottom = Math.Max(bottom, c.Top + shift + h);
            }
            return bottom;
        }
    }

    public class XRLabel : XRControl { public bool Multiline { get; set; } }
    public class XRTableCell : XRLabel { }
    public class XRPageInfo : XRLabel
    {
        public PageInfo PageInfo { get; set; } = PageInfo.NumberOfTotal;
        internal override float Layout(float x, float y, List<Block> blocks)
        {
            var it = Box(x, y, Width, Height, false);
            it.Info = PageInfo;
            blocks.Add(new Block(y, Height, it));
            return Height;
        }
    }

    public class XRTableRow : XRControl
    {
        public XRTableRow() { Cells = new XRCollection<XRTableCell>(this); }
        public XRCollection<XRTableCell> Cells { get; }
    }

    public class XRTable : XRControl
    {
        public XRTable() { Rows = new XRCollection<XRTableRow>(this); }
        public XRCollection<XRTableRow> Rows { get; }
        public void BeginInit() { }
        public void EndInit() { }
        // Each row is one block (cells side by side, the row as tall as its tallest growing cell);
        // a table kept together is one block.
        internal override float Layout(float x, float y, List<Block> blocks)
        {
            var rows = new List<Block>();
            float top = y;
            foreach (var row in Rows)
            {
                float h = row.Height;
                foreach (var c in row.Cells) if (c.CanGrow) h = Math.Max(h, c.Box(0, 0, c.Width, row.Height, true).R.Height);
                var b = new Block(top, h);
                float cx = x;
                foreach (var c in row.Cells) { b.Items.Add(c.Box(cx, top, c.Width, h, false)); cx += c.Width; }
                rows.Add(b);
                top += h;
            }
            if (KeepTogether) blocks.Add(new Block(y, top - y, rows.SelectMany(r => r.Items).ToArray()));
            else blocks.AddRange(rows);
            return top - y;
        }
    }

    public class XRPanel : XRControl
    {
        // The panel and its content form one block, kept on one page.
        internal override float Layout(float x, float y, List<Block> blocks)
        {
            var inner = new List<Block>();
            float bottom = LayoutAll(Controls, x, y, inner), h = CanGrow ? Math.Max(Height, bottom) : Height;
            var items = inner.Where(b => !b.Break).SelectMany(b => b.Items).ToList();
            if (BackColor.A > 0 || Borders != BorderSide.None)
                items.Insert(0, new Item { R = new RectangleF(x, y, Width, h), Back = BackColor, Borders = Borders, BorderWidth = BorderWidth });
            blocks.Add(new Block(y, h, items.ToArray()));
            return h;
        }
    }

    public class XRPictureBox : XRControl
    {
        public Image Image { get; set; }
        public ImageSizeMode Sizing { get; set; }
        internal override float Layout(float x, float y, List<Block> blocks)
        {
            var it = new Item { R = new RectangleF(x, y, Width, Height), Image = Image, Sizing = Sizing, Back = BackColor, Borders = Borders, BorderWidth = BorderWidth };
            blocks.Add(new Block(y, Height, it));
            return Height;
        }
    }

    public class XRSubreport : XRControl
    {
        public XtraReport ReportSource { get; set; }
        internal override int FlowHeight => 0;
        internal override float Layout(float x, float y, List<Block> blocks) => ReportSource?.LayoutBody(x, y, blocks) ?? 0;
    }

    public class XRPageBreak : XRControl
    {
        public XRPageBreak() { Height = 0; }
        internal override int FlowHeight => 0;
        internal override float Layout(float x, float y, List<Block> blocks) { blocks.Add(new Block(y, 0) { Break = true }); return 0; }
    }

    public class Band : XRControl
    {
        public Band() { Height = 100; }
        /// <summary>Print order of the band kinds in the report body.</summary>
        internal virtual int Order => 2;
        internal float LayoutBand(float x, float y, List<Block> blocks) => Math.Max(Height, LayoutAll(Controls, x, y, blocks));
    }
    public class ReportHeaderBand : Band { internal override int Order => 0; }
    public class GroupHeaderBand : Band { internal override int Order => 1; }
    public class DetailBand : Band { }
    public class PageHeaderBand : Band { }

    public class BandCollection : Collection<Band>
    {
        // A band already in the report is not added twice; a new band of a kind the report has
        // only once (all but group headers) replaces the old one.
        protected override void InsertItem(int index, Band item)
        {
            if (Contains(item)) return;
            if (!(item is GroupHeaderBand))
            {
                var old = this.FirstOrDefault(b => b.GetType() == item.GetType());
                if (old != null) { index = IndexOf(old); RemoveAt(index); }
            }
            base.InsertItem(Math.Min(index, Count), item);
        }
        public Band GetBandByType(Type bandType) => this.FirstOrDefault(b => b.GetType() == bandType);
    }
}

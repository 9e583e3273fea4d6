// Stands in for DevExpress.XtraReports.UI.XtraReport and ReportPrintTool: a report is its bands;
// CreateDocument lays the body bands out one after another and cuts the flow into pages (page
// breaks, blocks that do not fit, the page header on every page); the pages are exported to PDF
// or RTF or shown in a plain preview window. Printing needs a printer and is not offered.
using System.Collections.Generic;
using System.Drawing.Printing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraPrinting;

namespace DevExpress.XtraReports.UI
{
    public class XtraReport
    {
        bool created;
        public BandCollection Bands { get; } = new BandCollection();
        public PageList Pages { get; } = new PageList();
        public ExportOptions ExportOptions { get; } = new ExportOptions();
        public PrintingSystemBase PrintingSystem { get; } = new PrintingSystemBase();
        public Margins Margins { get; set; } = new Margins(100, 100, 100, 100);
        public int PageWidth { get; set; } = 850;
        public int PageHeight { get; set; } = 1100;

        /// <summary>Lays the body bands (report header, group headers, detail) from y down; returns their height.</summary>
        internal float LayoutBody(float x, float y, List<Block> blocks)
        {
            float top = y;
            foreach (var b in Bands.Where(b => !(b is PageHeaderBand)).OrderBy(b => b.Order)) top += b.LayoutBand(x, top, blocks);
            return top - y;
        }

        public void CreateDocument()
        {
            Pages.Clear();
            var body = new List<Block>();
            LayoutBody(0, 0, body);
            var head = new List<Block>();
            var ph = Bands.OfType<PageHeaderBand>().FirstOrDefault();
            float headH = ph == null ? 0 : ph.LayoutBand(0, 0, head);
            float bodyH = PageHeight - Margins.Top - Margins.Bottom, offset = 0;
            // What is kept together but is taller than a page is split into its rows after all.
            foreach (var b in body.Where(b => b.H > bodyH - headH).ToList())
            {
                body.Remove(b);
                body.AddRange(b.Items.GroupBy(i => i.R.Y).Select(g => new Block(g.Key, g.Max(i => i.R.Bottom) - g.Key, g.ToArray())));
            }
            Page page = null;
            bool empty = true;
            void NewPage(float y)
            {
                page = new Page { Width = PageWidth, Height = PageHeight, Left = Margins.Left, Top = Margins.Top };
                Pages.Add(page);
                page.Items.AddRange(head.SelectMany(b => b.Items).Select(i => i.Moved(0)));
                offset = headH - y;
                empty = true;
            }
            NewPage(0);
            foreach (var b in body.OrderBy(b => b.Y))
            {
                if (b.Break) { if (empty) offset = headH - b.Y; else NewPage(b.Y); continue; }
                if (!empty && b.Y + offset + b.H > bodyH) NewPage(b.Y);
                page.Items.AddRange(b.Items.Select(i => i.Moved(offset)));
                empty = false;
            }
            // Nothing after the last break; a report with nothing in it has no pages at all.
            if (empty && (Pages.Count > 1 || body.Count == 0 && head.Count == 0)) Pages.RemoveAt(Pages.Count - 1);
            for (int n = 0; n < Pages.Count; n++)
                foreach (var it in Pages[n].Items.Where(i => i.Info == PageInfo.NumberOfTotal))
                {
                    it.Text = (n + 1) + " / " + Pages.Count;
                    it.Lines = new List<string> { it.Text };
                }
            created = true;
        }

        internal void EnsureDocument() { if (!created) CreateDocument(); }

        public void ExportToPdf(string path) { EnsureDocument(); PdfExport.Write(Pages, path); }
        public void ExportToRtf(string path) { EnsureDocument(); RtfExport.Write(Pages, path, ExportOptions.Rtf.ExportMode == RtfExportMode.SingleFilePageByPage); }
        public void ShowPreviewDialog() => new ReportPrintTool(this).ShowPreviewDialog();
    }

    public class PrintPreviewFormEx : Form
    {
        public bool SaveState { get; set; } = true;
    }

    public class ReportPrintTool
    {
        readonly XtraReport report;
        public ReportPrintTool(XtraReport report) { this.report = report; }
        public PrintPreviewFormEx PreviewForm { get; } = new PrintPreviewFormEx { Text = "Print Preview", Width = 920, Height = 1000 };

        /// <summary>Shows the report's pages, one under the other, in a scrolling window.</summary>
        public void ShowPreviewDialog()
        {
            report.EnsureDocument();
            var panel = new FlowLayoutPanel { Dock = DockStyle.Fill, AutoScroll = true, FlowDirection = FlowDirection.TopDown, WrapContents = false, BackColor = System.Drawing.Color.DimGray };
            foreach (var p in report.Pages) panel.Controls.Add(new PageView(p));
            PreviewForm.Controls.Clear();
            PreviewForm.Controls.Add(panel);
            PreviewForm.ShowDialog();
        }

        sealed class PageView : Control
        {
            readonly Page page;
            public PageView(Page p)
            {
                page = p; DoubleBuffered = true; BackColor = System.Drawing.Color.White; Margin = new Padding(12);
                using (var g = CreateGraphics()) Size = new System.Drawing.Size((int)(p.Width * g.DpiX / 100), (int)(p.Height * g.DpiY / 100));
            }
            protected override void OnPaint(PaintEventArgs e)
            {
                e.Graphics.ScaleTransform(e.Graphics.DpiX / 100, e.Graphics.DpiY / 100);
                Painter.Draw(page, new GdiPainter(e.Graphics));
            }
        }
    }
}

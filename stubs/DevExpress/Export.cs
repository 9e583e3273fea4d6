// Stands in for the DevExpress export and drawing layer: one routine draws a laid-out page
// (backgrounds, pictures, text lines, borders) on screen through GDI+ or into a PDF page through
// PDFsharp 6.2.4; the RTF export writes the pages' text, row by row, with its fonts.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using DevExpress.XtraPrinting;
using PdfSharp.Drawing;
using PdfSharp.Fonts;
using PdfSharp.Pdf;

namespace DevExpress.XtraReports.UI
{
    interface IPainter
    {
        void Fill(Color c, RectangleF r);
        void Line(float width, float x1, float y1, float x2, float y2);
        void Text(string s, Font f, Color c, RectangleF r, int hAlign);
        void Picture(Image img, RectangleF r);
    }

    static class Painter
    {
        /// <summary>Draws a page in 1/100 inch units, from the paper's corner.</summary>
        public static void Draw(Page page, IPainter g)
        {
            foreach (var it in page.Items)
            {
                var r = it.R; r.Offset(page.Left, page.Top);
                if (it.Back.A > 0) g.Fill(it.Back, r);
                if (it.Image != null) g.Picture(it.Image, it.Sizing == ImageSizeMode.ZoomImage ? Zoom(it.Image, r) : r);
                if (it.Lines != null && it.Lines.Count > 0)
                {
                    int h = (int)it.Align % 3, v = (int)it.Align / 3;
                    float y = r.Y + 1 + v * Math.Max(0, r.Height - 2 - it.Lines.Count * it.LineH) / 2;
                    foreach (var line in it.Lines) { g.Text(line, it.Font, it.Fore, new RectangleF(r.X + 2, y, r.Width - 4, it.LineH), h); y += it.LineH; }
                }
                float w = it.BorderWidth;
                if ((it.Borders & BorderSide.Left) != 0) g.Line(w, r.Left, r.Top, r.Left, r.Bottom);
                if ((it.Borders & BorderSide.Top) != 0) g.Line(w, r.Left, r.Top, r.Right, r.Top);
                if ((it.Borders & BorderSide.Right) != 0) g.Line(w, r.Right, r.Top, r.Right, r.Bottom);
                if ((it.Borders & BorderSide.Bottom) != 0) g.Line(w, r.Left, r.Bottom, r.Right, r.Bottom);
            }
        }

        static RectangleF Zoom(Image img, RectangleF r)
        {
            float s = Math.Min(r.Width / img.Width, r.Height / img.Height), w = img.Width * s, h = img.Height * s;
            return new RectangleF(r.X + (r.Width - w) / 2, r.Y + (r.Height - h) / 2, w, h);
        }
    }

    /// <summary>Draws on a GDI+ surface whose world unit is 1/100 inch; fonts are sized in world
    /// units so that they keep their point size at any screen resolution.</summary>
    sealed class GdiPainter : IPainter
    {
        readonly Graphics g; readonly Dictionary<Font, Font> fonts = new Dictionary<Font, Font>();
        public GdiPainter(Graphics g) { this.g = g; }
        public void Fill(Color c, RectangleF r) { using (var b = new SolidBrush(c)) g.FillRectangle(b, r); }
        public void Line(float w, float x1, float y1, float x2, float y2) { using (var p = new Pen(Color.Black, w)) g.DrawLine(p, x1, y1, x2, y2); }
        public void Picture(Image img, RectangleF r) => g.DrawImage(img, r);
        public void Text(string s, Font f, Color c, RectangleF r, int h)
        {
            using (var b = new SolidBrush(c))
            using (var sf = new StringFormat(StringFormatFlags.NoWrap | StringFormatFlags.NoClip) { Alignment = (StringAlignment)h })
            {
                if (!fonts.TryGetValue(f, out var wf)) fonts[f] = wf = new Font(f.FontFamily, f.SizeInPoints * 100 / 72, f.Style, GraphicsUnit.World);
                g.DrawString(s, wf, b, r, sf);
            }
        }
    }

    static class PdfExport
    {
        static PdfExport()
        {
            if (Environment.OSVersion.Platform == PlatformID.Win32NT) GlobalFontSettings.UseWindowsFontsUnderWindows = true;
            else if (GlobalFontSettings.FontResolver == null) GlobalFontSettings.FontResolver = new FontFiles();
        }

        public static void Write(IList<Page> pages, string path)
        {
            var doc = new PdfDocument();
            // PDFsharp's flate encoder (its .NET Framework build) ends a stream without the zlib
            // Adler-32 check, so readers take it for cut short: the page and font streams are
            // written uncompressed, and the pictures' streams get their check before saving.
            doc.Options.CompressContentStreams = false;
            doc.Options.NoCompression = true;
            var images = new Dictionary<Image, XImage>();
            foreach (var p in pages)
            {
                var pp = doc.AddPage();
                pp.Width = XUnit.FromInch(p.Width / 100.0);
                pp.Height = XUnit.FromInch(p.Height / 100.0);
                using (var g = XGraphics.FromPdfPage(pp))
                {
                    g.ScaleTransform(0.72); // 1/100 inch in points
                    Painter.Draw(p, new PdfPainter(g, images));
                }
            }
            if (doc.PageCount == 0) doc.AddPage();
            foreach (var o in doc.Internals.GetAllObjects())
                if (o is PdfDictionary d && d.Stream != null && d.Elements.GetName("/Filter") == "/FlateDecode") d.Stream.Value = Checked(d.Stream.Value);
            doc.Save(path);
        }

        /// <summary>The zlib stream z with the Adler-32 check of its inflated data at its end.</summary>
        static byte[] Checked(byte[] z)
        {
            var data = new MemoryStream();
            using (var inflate = new DeflateStream(new MemoryStream(z, 2, z.Length - 2), CompressionMode.Decompress)) inflate.CopyTo(data);
            uint a = 1, b = 0;
            foreach (byte x in data.ToArray()) { a = (a + x) % 65521; b = (b + a) % 65521; }
            var sum = new[] { (byte)(b >> 8), (byte)b, (byte)(a >> 8), (byte)a };
            return z.Length > 6 && z.Skip(z.Length - 4).SequenceEqual(sum) ? z : z.Concat(sum).ToArray();
        }

        sealed class PdfPainter : IPainter
        {
            readonly XGraphics g; readonly Dictionary<Image, XImage> images;
            public PdfPainter(XGraphics g, Dictionary<Image, XImage> images) { this.g = g; this.images = images; }
            public void Fill(Color c, RectangleF r) => g.DrawRectangle(new XSolidBrush(XColor.FromArgb(c.ToArgb())), r.X, r.Y, r.Width, r.Height);
            public void Line(float w, float x1, float y1, float x2, float y2) => g.DrawLine(new XPen(XColors.Black, w), x1, y1, x2, y2);
            public void Text(string s, Font f, Color c, RectangleF r, int h)
            {
                var style = (f.Bold ? XFontStyleEx.Bold : 0) | (f.Italic ? XFontStyleEx.Italic : 0);
                var xf = new XFont(f.Name, f.SizeInPoints / 0.72, style); // the page is drawn at 0.72 pt per unit
                var fmt = new XStringFormat { Alignment = (XStringAlignment)h, LineAlignment = XLineAlignment.Near };
                g.DrawString(s, xf, new XSolidBrush(XColor.FromArgb(c.ToArgb())), new XRect(r.X, r.Y, r.Width, r.Height), fmt);
            }
            public void Picture(Image img, RectangleF r)
            {
                if (!images.TryGetValue(img, out var xi))
                {
                    var ms = new MemoryStream();
                    img.Save(ms, System.Drawing.Imaging.ImageFormat.Png);
                    ms.Position = 0;
                    images[img] = xi = XImage.FromStream(ms);
                }
                g.DrawImage(xi, r.X, r.Y, r.Width, r.Height);
            }
        }

        /// <summary>Finds TrueType files for PDFsharp where the platform gives none (Linux): the
        /// family's own file if installed, else a serif or sans substitute, in the asked style.</summary>
        sealed class FontFiles : IFontResolver
        {
            readonly List<string> files = new[] { "/usr/share/fonts", "/usr/local/share/fonts",
                    Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".fonts") }
                .Where(Directory.Exists).SelectMany(d => Directory.GetFiles(d, "*.ttf", SearchOption.AllDirectories)).OrderBy(f => f).ToList();

            static string Key(string file) => Path.GetFileNameWithoutExtension(file).ToLowerInvariant()
                .Replace("-", "").Replace("_", "").Replace(" ", "").Replace("oblique", "italic").Replace("regular", "").Replace("book", "");

            public FontResolverInfo ResolveTypeface(string family, bool bold, bool italic)
            {
                string fam = family.Replace(" ", "").ToLowerInvariant(), style = (bold ? "bold" : "") + (italic ? "italic" : "");
                bool serif = fam.Contains("times") || fam.Contains("roman") || fam.Contains("serif") && !fam.Contains("sans");
                foreach (var want in new[] { fam, serif ? "dejavuserif" : "dejavusans", serif ? "liberationserif" : "liberationsans", "dejavusans" })
                {
                    var f = files.FirstOrDefault(x => Key(x) == want + style);
                    if (f != null) return new FontResolverInfo(f);
                    f = files.FirstOrDefault(x => Key(x) == want);
                    if (f != null) return new FontResolverInfo(f, bold, italic);
                }
                return files.Count == 0 ? null : new FontResolverInfo(files[0], bold, italic);
            }

            public byte[] GetFont(string faceName) => File.ReadAllBytes(faceName);
        }
    }

    static class RtfExport
    {
        /// <summary>Writes the pages' text: the boxes of one row (same top) on one line, separated by
        /// tabs, each in its own font; pages end with a page break when exported page by page.</summary>
        public static void Write(IList<Page> pages, string path, bool pageByPage)
        {
            var fonts = new List<string>();
            var sb = new StringBuilder();
            for (int n = 0; n < pages.Count; n++)
            {
                if (n > 0 && pageByPage) sb.Append("\\page\n");
                foreach (var row in pages[n].Items.Where(i => !string.IsNullOrEmpty(i.Text)).GroupBy(i => Math.Round(i.R.Y)).OrderBy(g => g.Key))
                {
                    bool first = true;
                    foreach (var it in row.OrderBy(i => i.R.X))
                    {
                        if (!first) sb.Append("\\tab");
                        first = false;
                        int fi = fonts.IndexOf(it.Font.Name);
                        if (fi < 0) { fonts.Add(it.Font.Name); fi = fonts.Count - 1; }
                        sb.Append("{\\f" + fi + "\\fs" + (int)Math.Round(it.Font.SizeInPoints * 2) + (it.Font.Bold ? "\\b" : "") + (it.Font.Italic ? "\\i" : "") + " ")
                          .Append(Escape(it.Text)).Append('}');
                    }
                    sb.Append("\\par\n");
                }
            }
            var table = string.Concat(fonts.Select((f, i) => "{\\f" + i + " " + f + ";}"));
            File.WriteAllText(path, "{\\rtf1\\ansi\\deff0{\\fonttbl" + table + "}\n" + sb + "}\n", Encoding.ASCII);
        }

        static string Escape(string s) => string.Concat(s.Replace("\r\n", "\n").Select(c =>
            c == '\\' || c == '{' || c == '}' ? "\\" + c : c == '\n' ? "\\line " : c > 127 ? "\\u" + (short)c + "?" : c.ToString()));
    }
}

// Stands in for Microsoft.Office.Interop.Word (Word driven by automation): only the members that
// HelixPile calls, typed in Reports.vb and late-bound by name in Reports.WordExportQuickSummary.vb.
// A document keeps its text as paragraphs of runs (font, size, bold, italic), page breaks,
// simple tables and a page header; InsertFile reads RTF (or plain text) into it, SaveAs writes it
// back as RTF for .rtf/.doc names (Word reads RTF under either name) and as plain text for any
// other name.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;

namespace Microsoft.Office.Interop.Word
{
    /// <summary>The Word program. VB's CreateObject("Word.Application") finds it by its ProgId.</summary>
    [ProgId("Word.Application")]
    public class ApplicationClass
    {
        public Documents Documents { get; } = new Documents();
        /// <summary>The window of the newest document, as Word throws when no document is open.</summary>
        public object ActiveWindow => Documents.Open.Count > 0 ? Documents.Open.Last().Window
            : throw new COMException("This command is not available because no document is open.");
        /// <summary>Closes the documents without saving them, as Quit(False) does.</summary>
        public void Quit() => Documents.Open.Clear();
    }

    public class Documents
    {
        internal readonly List<Document> Open = new List<Document>();
        public Document Add() { var d = new Document(); Open.Add(d); return d; }
    }

    public class Document
    {
        internal readonly List<Para> Paras = new List<Para> { new Para() }; // ends, as in Word, with an empty paragraph
        internal readonly Para Header = new Para();
        internal readonly List<Table> TableList = new List<Table>();
        internal readonly Window Window;
        public Document() { Window = new Window(this); }
        public object Range() => new WRange(this, -1);
        public object Tables => new WTables(TableList);
        public void SaveAs(object FileName)
        {
            string f = Convert.ToString(FileName), ext = Path.GetExtension(f).ToLowerInvariant();
            File.WriteAllText(f, ext == ".rtf" || ext == ".doc" ? Rtf.Write(this) : Rtf.PlainText(this), ext == ".rtf" || ext == ".doc" ? Encoding.ASCII : Encoding.UTF8);
        }
    }

    /// <summary>Formatted text of one run; '\t' is a tab, '\n' a line break, '\u0001'/'\u0002' the PAGE/NUMPAGES fields.</summary>
    internal sealed class Run { public string Text = "", Font = "Times New Roman"; public int HalfPoints = 24; public bool Bold, Italic; }
    internal sealed class Para { public List<Run> Runs = new List<Run>(); public bool PageBreak, Right; public Table Table; }
    internal sealed class Table { public List<List<string>> Rows = new List<List<string>>(); public bool FitWindow, AutoHeight; public float LeftPad = 5.4f, RightPad = 5.4f; }

    /// <summary>A range: one paragraph (index) or, with -1, the whole document.</summary>
    internal sealed class WRange
    {
        readonly Document doc; readonly int at;
        public WRange(Document d, int i) { doc = d; at = i; }
        int Index => at < 0 || at >= doc.Paras.Count ? doc.Paras.Count - 1 : at;
        public object Paragraphs => new WParagraphs(doc);
        /// <summary>Puts the file's paragraphs before this range's paragraph (so, at the last one, at the document's end).</summary>
        public void InsertFile(string FileName)
        {
            var paras = Rtf.Read(File.ReadAllText(FileName, Encoding.Default));
            doc.Paras.InsertRange(Index, paras);
            doc.TableList.AddRange(paras.Where(p => p.Table != null).Select(p => p.Table));
        }
        /// <summary>A page break (wdPageBreak, the default type) before this range's paragraph.</summary>
        public void InsertBreak() => doc.Paras.Insert(Index, new Para { PageBreak = true });
    }

    internal sealed class WParagraphs
    {
        readonly Document doc;
        public WParagraphs(Document d) { doc = d; }
        public object Last => new Paragraph(doc, doc.Paras.Count - 1);
        public void Add() => doc.Paras.Add(new Para());
    }

    internal sealed class Paragraph
    {
        readonly Document doc; readonly int at;
        public Paragraph(Document d, int i) { doc = d; at = i; }
        public object Range => new WRange(doc, at);
    }

    internal sealed class Window
    {
        internal readonly Document Doc; internal bool InHeader;
        public Window(Document d) { Doc = d; }
        public object ActivePane => new WPane(this);
        public object Selection => new WSelection(this);
    }

    /// <summary>What a pane and a selection share: Reports.WordExportQuickSummary.vb reads Paragraphs through the pane's type from the selection.</summary>
    internal abstract class PaneOrSelection
    {
        internal readonly Window W;
        protected PaneOrSelection(Window w) { W = w; }
        /// <summary>The paragraph that the selection types into: the header when the view shows it, else the document's last.</summary>
        internal Para Story => W.InHeader ? W.Doc.Header : W.Doc.Paras[W.Doc.Paras.Count - 1];
        public object Paragraphs => new SelParagraphs(this);
    }

    internal sealed class WPane : PaneOrSelection
    {
        public WPane(Window w) : base(w) { }
        public object View => new WView(W);
        public object Selection => new WSelection(W);
    }

    internal sealed class WView
    {
        readonly Window w;
        public WView(Window win) { w = win; }
        public WdSeekView SeekView { get => w.InHeader ? WdSeekView.wdSeekCurrentPageHeader : 0; set => w.InHeader = value == WdSeekView.wdSeekCurrentPageHeader; }
    }

    internal sealed class WSelection : PaneOrSelection
    {
        public WSelection(Window w) : base(w) { }
        public object Range() => this;
        public object Fields => new WFields(this);
        public void TypeText(string Text) => Story.Runs.Add(new Run { Text = Text });
    }

    internal sealed class SelParagraphs
    {
        readonly PaneOrSelection s;
        public SelParagraphs(PaneOrSelection sel) { s = sel; }
        public WdParagraphAlignment Alignment { get => s.Story.Right ? WdParagraphAlignment.wdAlignParagraphRight : 0; set => s.Story.Right = value == WdParagraphAlignment.wdAlignParagraphRight; }
    }

    internal sealed class WFields
    {
        readonly WSelection s;
        public WFields(WSelection sel) { s = sel; }
        /// <summary>A PAGE or NUMPAGES field at the selection; other field types are not kept.</summary>
        public void Add(object Range, object Type)
        {
            var t = (WdFieldType)Convert.ToInt32(Type);
            if (t == WdFieldType.wdFieldPage || t == WdFieldType.wdFieldNumPages)
                s.Story.Runs.Add(new Run { Text = t == WdFieldType.wdFieldPage ? "\u0001" : "\u0002" });
        }
    }

    internal sealed class WTables
    {
        readonly List<Table> list;
        public WTables(List<Table> l) { list = l; }
        public int Count => list.Count;
        public object Item(int Index) => new TableItem(list[Index - 1]); // 1-based, as in Word
    }

    internal sealed class TableItem
    {
        readonly Table t;
        public TableItem(Table table) { t = table; }
        public void AutoFitBehavior(WdAutoFitBehavior Behavior) => t.FitWindow = Behavior == WdAutoFitBehavior.wdAutoFitWindow;
        public bool AllowAutoFit { get => t.FitWindow; set => t.FitWindow = value; }
        public float LeftPadding { get => t.LeftPad; set => t.LeftPad = value; }
        public float RightPadding { get => t.RightPad; set => t.RightPad = value; }
        public object Rows => new TableRows(t);
    }

    internal sealed class TableRows
    {
        readonly Table t;
        public TableRows(Table table) { t = table; }
        public WdRowHeightRule HeightRule { get => 0; set => t.AutoHeight = value == WdRowHeightRule.wdRowHeightAuto; }
    }

    // Constants passed to Word through late binding (Reports.WordExportQuickSummary.vb); values as Word documents them.
    public enum WdFieldType { wdFieldNumPages = 26, wdFieldPage = 33 }
    public enum WdSeekView { wdSeekCurrentPageHeader = 9 }
    public enum WdParagraphAlignment { wdAlignParagraphRight = 2 }
    public enum WdAutoFitBehavior { wdAutoFitWindow = 2 }
    public enum WdRowHeightRule { wdRowHeightAuto = 0 }
}

// Stands in for Microsoft.Office.Interop.Excel (Excel driven by automation): the members that
// MOD_ImportDingo.ExcelImport.vb calls late-bound on CreateObject("Excel.Application"), reading an
// .xlsx through ClosedXML as Excel would read it (sheets by 1-based position, UsedRange,
// Range.Value), and the DataTable type that MOD_ImportDingo.SecondaryCodeAdjustment.vb names.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using ClosedXML.Excel;

namespace Microsoft.Office.Interop.Excel
{
    /// <summary>A table read row by row, as MOD_ImportDingo.SecondaryCodeAdjustment.vb reads it.</summary>
    public interface DataTable { System.Data.DataRowCollection Rows { get; } }

    /// <summary>The Excel program. VB's CreateObject("Excel.Application") finds it by its ProgId.</summary>
    [ProgId("Excel.Application")]
    public class ApplicationClass
    {
        public bool Visible { get; set; }
        public bool DisplayAlerts { get; set; } = true;
        public object Workbooks { get; } = new XlWorkbooks();
        /// <summary>Closes the open workbooks without saving.</summary>
        public void Quit() { foreach (var w in ((XlWorkbooks)Workbooks).Books.ToList()) w.Close(false); }
    }

    internal sealed class XlWorkbooks
    {
        internal readonly List<XlWorkbook> Books = new List<XlWorkbook>();
        /// <summary>Reads the whole .xlsx file (it stays unlocked after this returns).</summary>
        public object Open(string Filename) { var w = new XlWorkbook(this, new XLWorkbook(Filename)); Books.Add(w); return w; }
    }

    internal sealed class XlWorkbook
    {
        readonly XlWorkbooks owner; readonly XLWorkbook book;
        public XlWorkbook(XlWorkbooks o, XLWorkbook b) { owner = o; book = b; }
        public object Worksheets => new XlSheets(book);
        /// <summary>Closes the workbook; the stand-in never writes it back.</summary>
        public void Close(object SaveChanges = null) { owner.Books.Remove(this); book.Dispose(); }
    }

    internal sealed class XlSheets
    {
        readonly XLWorkbook book;
        public XlSheets(XLWorkbook b) { book = b; }
        public int Count => book.Worksheets.Count;
        /// <summary>A sheet by 1-based position or by name.</summary>
        public object this[object Index] => new XlSheet(Index is string name ? book.Worksheet(name) : book.Worksheet(Convert.ToInt32(Index)));
    }

    internal sealed class XlSheet
    {
        readonly IXLWorksheet sheet;
        public XlSheet(IXLWorksheet s) { sheet = s; }
        public string Name => sheet.Name;
        /// <summary>The cells from the first to the last that hold a value or formatting; A1 on an empty sheet.</summary>
        public object UsedRange => new XlRange(sheet.RangeUsed(XLCellsUsedOptions.All) ?? sheet.Range("A1"), 0);
    }

    internal sealed class XlRange
    {
        readonly IXLRange range; readonly int count; // 1: counts rows, 2: counts columns, 0: cells
        public XlRange(IXLRange r, int c) { range = r; count = c; }
        public object Rows => new XlRange(range, 1);
        public object Columns => new XlRange(range, 2);
        public int Count => count == 1 ? range.RowCount() : count == 2 ? range.ColumnCount() : range.RowCount() * range.ColumnCount();
        /// <summary>As Excel gives it: one cell's value alone, else a 1-based [row, column] array.</summary>
        public object Value
        {
            get
            {
                int rows = range.RowCount(), cols = range.ColumnCount();
                if (rows == 1 && cols == 1) return ValueOf(range.Cell(1, 1));
                var a = (object[,])Array.CreateInstance(typeof(object), new[] { rows, cols }, new[] { 1, 1 });
                for (int r = 1; r <= rows; r++)
                    for (int c = 1; c <= cols; c++) a[r, c] = ValueOf(range.Cell(r, c));
                return a;
            }
        }

        /// <summary>Empty gives Nothing, numbers Double, dates and times Date, errors Excel's CVErr Int32 codes.</summary>
        static object ValueOf(IXLCell cell)
        {
            var v = cell.Value;
            switch (v.Type)
            {
                case XLDataType.Blank: return null;
                case XLDataType.Boolean: return v.GetBoolean();
                case XLDataType.Number: return v.GetNumber();
                case XLDataType.Text: return v.GetText();
                case XLDataType.DateTime: return v.GetDateTime();
                case XLDataType.TimeSpan: return DateTime.FromOADate(v.GetTimeSpan().TotalDays);
                default:
                    var codes = new Dictionary<XLError, int> { { XLError.NullValue, 2000 }, { XLError.DivisionByZero, 2007 }, { XLError.IncompatibleValue, 2015 },
                        { XLError.CellReference, 2023 }, { XLError.NameNotRecognized, 2029 }, { XLError.NumberInvalid, 2036 }, { XLError.NoValueAvailable, 2042 } };
                    return unchecked((int)0x800A0000) + codes[v.GetError()];
            }
        }
    }
}

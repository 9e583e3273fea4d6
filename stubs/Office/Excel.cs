// Stands in for Microsoft.Office.Interop.Excel: only the DataTable type that MOD_ImportDingo.7.vb
// names, read by it as a table of rows. No Excel program exists here: CreateObject("Excel.Application")
// finds no class with that ProgId and fails, and the Dingo Excel import reports the error.
namespace Microsoft.Office.Interop.Excel
{
    public interface DataTable { System.Data.DataRowCollection Rows { get; } }
}

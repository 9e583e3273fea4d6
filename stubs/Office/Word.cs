// Stands in for Microsoft.Office.Interop.Word (the Word automation interop): only what HelixPile calls.
// Word is a host program that is not installed here: starting it fails as COM does when the
// class is not registered, so the callers take their own "Office must be installed" path.
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Word
{
    public class ApplicationClass
    {
        internal static COMException NotInstalled() =>
            new COMException("Microsoft Word is not installed on this machine (class not registered).", unchecked((int)0x80040154));
        public ApplicationClass() { throw NotInstalled(); }
        public Documents Documents => throw NotInstalled();
        public void Quit() => throw NotInstalled();
    }
    public interface Documents { Document Add(); }
    public interface Document { void SaveAs(object FileName); }

    // Constants passed to Word through late binding (Reports.2.vb); values as Word documents them.
    public enum WdFieldType { wdFieldNumPages = 26, wdFieldPage = 33 }
    public enum WdSeekView { wdSeekCurrentPageHeader = 9 }
    public enum WdParagraphAlignment { wdAlignParagraphRight = 2 }
    public enum WdAutoFitBehavior { wdAutoFitWindow = 2 }
    public enum WdRowHeightRule { wdRowHeightAuto = 0 }
}

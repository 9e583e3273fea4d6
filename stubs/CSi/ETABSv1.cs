// Stands in for ETABSv1 (the CSi ETABS API): only what MOD_ExternalLoadImporter.vb calls.
// ETABS is a host program that is not installed here: the Helper makes no API object, as the
// real one does when ETABS is not registered, and the importer returns Nothing.
using System.Runtime.InteropServices;

namespace ETABSv1
{
    /// <summary>
    /// Only kip_in_F is defined, whereas the real eUnits offers several unit sets.
    /// </summary>
    public enum eUnits { kip_in_F }

    public interface cHelper
    {
        cOAPI GetObject(string typeName);
        cOAPI CreateObject(string fullPath);
        cOAPI CreateObjectProgID(string progID);
    }
    /// <summary>
    /// Each method throws a COMException whatever its argument, unlike the real Helper, which
    /// attaches to a running ETABS or starts one when the program is installed.
    /// </summary>
    public class Helper : cHelper
    {
        static COMException NotInstalled(string what) =>
            new COMException("ETABS is not installed or not running: cannot get " + what + ".", unchecked((int)0x80040154));
        public cOAPI GetObject(string typeName) => throw NotInstalled(typeName);
        public cOAPI CreateObject(string fullPath) => throw NotInstalled(fullPath);
        public cOAPI CreateObjectProgID(string progID) => throw NotInstalled(progID);
    }

    public interface cOAPI
    {
        int ApplicationStart();
        int ApplicationExit(bool fileSave);
        cSapModel SapModel { get; }
    }
    public interface cSapModel
    {
        eUnits GetPresentUnits();
        eUnits GetDatabaseUnits();
        cFile File { get; }
        cAnalyze Analyze { get; }
        cLoadCases LoadCases { get; }
        cCombo RespCombo { get; }
        cPointObj PointObj { get; }
        cAnalysisResults Results { get; }
        cDatabaseTables DatabaseTables { get; }
    }
    public interface cFile { int OpenFile(string fileName); int Save(string fileName); }
    public interface cAnalyze { int RunAnalysis(); }
    public interface cLoadCases { int GetNameList(ref int numberNames, ref string[] myName); }
    public interface cCombo { int GetNameList(ref int numberNames, ref string[] myName); }
    public interface cPointObj { int GetCoordCartesian(string name, ref double x, ref double y, ref double z, string cSys); }
    public interface cAnalysisResultsSetup
    {
        int DeselectAllCasesAndCombosForOutput();
        int SetCaseSelectedForOutput(string name);
        int SetComboSelectedForOutput(string name);
    }
    public interface cAnalysisResults { cAnalysisResultsSetup Setup { get; } }
    public interface cDatabaseTables
    {
        int GetTableForDisplayArray(string tableKey, ref string[] fieldKeyList, string groupName, ref int tableVersion,
            ref string[] fieldsKeysIncluded, ref int numberRecords, ref string[] tableData);
    }
}

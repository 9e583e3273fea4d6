// Stands in for SAP2000v1 (the CSi SAP2000 API): only what MOD_ExternalLoadImporter.vb calls.
// SAP2000 is a host program that is not installed here: the Helper makes no API object, as the
// real one does when SAP2000 is not registered, and the importer returns Nothing.
using System.Runtime.InteropServices;

namespace SAP2000v1
{
    /// <summary>
    /// Only kip_in_F is defined, whereas the real eUnits offers several unit sets.
    /// </summary>
    public enum eUnits { kip_in_F }
    public enum eItemTypeElm { ObjectElm }

    public interface cHelper
    {
        cOAPI GetObject(string typeName);
        cOAPI CreateObject(string fullPath);
        cOAPI CreateObjectProgID(string progID);
    }
    /// <summary>
    /// Each method throws a COMException whatever its argument, unlike the real Helper, which
    /// attaches to a running SAP2000 or starts one when the program is installed.
    /// </summary>
    public class Helper : cHelper
    {
        static COMException NotInstalled(string what) =>
            new COMException("SAP2000 is not installed or not running: cannot get " + what + ".", unchecked((int)0x80040154));
        public cOAPI GetObject(string typeName) => throw NotInstalled(typeName);
        public cOAPI CreateObject(string fullPath) => throw NotInstalled(fullPath);
        public cOAPI CreateObjectProgID(string progID) => throw NotInstalled(progID);
    }

    public interface cOAPI
    {
        int ApplicationStart(eUnits units);
        int ApplicationExit(bool fileSave);
        cSapModel SapModel { get; }
    }
    public interface cSapModel
    {
        int InitializeNewModel(eUnits units);
        eUnits GetPresentUnits();
        eUnits GetDatabaseUnits();
        cFile File { get; }
        cAnalyze Analyze { get; }
        cLoadCases LoadCases { get; }
        cPointObj PointObj { get; }
        cAnalysisResults Results { get; }
    }
    public interface cFile { int OpenFile(string fileName); }
    public interface cAnalyze { int RunAnalysis(); }
    public interface cLoadCases { int GetNameList(ref int numberNames, ref string[] myName); }
    public interface cPointObj
    {
        int GetNameList(ref int numberNames, ref string[] myName);
        int GetCoordCartesian(string name, ref double x, ref double y, ref double z, string cSys);
    }
    public interface cAnalysisResultsSetup
    {
        int DeselectAllCasesAndCombosForOutput();
        int SetCaseSelectedForOutput(string name, bool selected);
    }
    public interface cAnalysisResults
    {
        cAnalysisResultsSetup Setup { get; }
        int JointReact(string name, eItemTypeElm itemTypeElm, ref int numberResults, ref string[] obj, ref string[] elm,
            ref string[] loadCase, ref string[] stepType, ref double[] stepNum, ref double[] f1, ref double[] f2, ref double[] f3,
            ref double[] m1, ref double[] m2, ref double[] m3);
    }
}

// Stands in for RobotOM (the Robot Structural Analysis automation interop): only what
// MOD_ExternalLoadImporter.vb calls. Robot is a host program that is not installed here:
// starting it fails as COM does when the class is not registered, and no class answers
// CreateObject("Robot.Application"), so the importer returns Nothing.
using System.Runtime.InteropServices;

namespace RobotOM
{
    /// <summary>
    /// These types give only the shape of RobotOM: the interfaces have no implementation, and
    /// RobotApplication's constructor throws a COMException with the class-not-registered code
    /// before any property can be read, so Project, Structure and results are never reached here.
    /// </summary>
    public class RobotApplication
    {
        public RobotApplication() =>
            throw new COMException("Robot Structural Analysis is not installed on this machine (class not registered).", unchecked((int)0x80040154));
        public int Interactive { get; set; }
        public int Visible { get; set; }
        public IRobotProject Project { get; }
    }
    public interface IRobotProject
    {
        IRobotStructure Structure { get; }
        IRobotCalcEngine CalcEngine { get; }
        RobotProjectPreferences Preferences { get; }
        void Open(string fileName);
        void Close();
    }
    public interface IRobotCalcEngine
    {
        IRobotCalcGenerationParams GenerationParams { get; }
        bool AutoGenerateModel { get; set; }
        bool UseStatusWindow { get; set; }
        void GenerateModel();
        int Calculate();
    }
    public interface IRobotCalcGenerationParams { bool GenerateNodes_BarsAndFiniteElems { get; set; } }
    public interface IRobotProjectPreferences { IRobotUnitServer Units { get; } }
    public interface RobotProjectPreferences : IRobotProjectPreferences { }
    public enum IRobotUnitType { I_UT_FORCE, I_UT_STRUCTURE_DIMENSION, I_UT_MOMENT }
    public interface IRobotUnitServer { IRobotUnitData Get(IRobotUnitType type); }
    public interface IRobotUnitData { string Name { get; } }
    public interface IRobotStructure
    {
        IRobotNodeServer Nodes { get; }
        IRobotCaseServer Cases { get; }
        IRobotResultServer Results { get; }
    }
    public interface IRobotNodeServer { IRobotCollection GetAll(); }
    public interface IRobotCaseServer { IRobotCaseCollection GetAll(); }
    public interface IRobotCollection { int Count { get; } object Get(int idx); }
    public interface IRobotCaseCollection { int Count { get; } object Get(int idx); }
    public interface IRobotCase { string Name { get; } }
    public interface IRobotNode
    {
        int Number { get; }
        double X { get; }
        double Y { get; }
        double Z { get; }
        bool IsCalc { get; }
        RobotNodeSupportData GetCalcSupport();
    }
    public interface RobotNodeSupportData { double RZ { get; } }
    public interface IRobotResultServer { IRobotNodeResultServer Nodes { get; } }
    public interface IRobotNodeResultServer { object Reactions { get; } }
    public interface IRobotReactionServer { RobotReactionData ValueEx(int node, int loadCase, int element); }
    public interface RobotReactionData { double FX { get; } double FY { get; } double FZ { get; } double MX { get; } double MY { get; } double MZ { get; } }
}

namespace MitaRen
{
    public class DeepExGlobalSettings
    {
        // Central Place for Global Settings
        public int ProgramVersion = 1000;
        /// <summary>
        /// Initial values for a new project.
        /// </summary>
        public int UnitSystem=dxTypes.units.METRIC;
    }
}

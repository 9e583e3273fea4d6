using System.Collections.Generic;

namespace MitaRen
{
    /// <summary>
    /// Standard penetration test log of a boring.
    /// </summary>
    public class SptRecordDx
    {
        public string Name = "";
        public string OperatorName = "";
        public string CompanyName = "";
        public double TopElevation;
        public double WaterElevation;
        public double Efficiency;
        public List<SptPointDx> SptData = new List<SptPointDx>();
    }

    /// <summary>
    /// One test depth: the N value, the blow counts of the three increments and the RQD.
    /// </summary>
    public class SptPointDx
    {
        public double Z;
        public int SptN;
        public int Spt1;
        public int Spt2;
        public int Spt3;
        public double RQD;
    }

    public partial class BoringDx
    {
        /// <summary>
        /// Null when the boring has no SPT log.
        /// </summary>
        public SptRecordDx Spt;
    }
}

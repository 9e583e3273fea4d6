using System.Collections.Generic;
using System.Windows.Forms;


namespace correlationControl
{
    /// <summary>
    /// Defines the statistical distribution of a parameter. 
    /// </summary>
    public class StatisticalGroup
    {        
        /// <summary>
        /// Zero defaults, so an unfilled group covers the empty range [0, 0] with no values.
        /// </summary>
        double valMin = 0;
        double valMax = 0;
        int nVal = 0;


        /// <summary>
        /// Minium value for the parameter.
        /// </summary>
        public double ValMin
        {
            // No check ties ValMin to ValMax; callers must keep ValMin <= ValMax themselves.
            get { return valMin; }
            set { valMin = value; }
        }

        /// <summary>
        /// Maximum value for the parameter.
        /// </summary>
        public double ValMax
        {
            get { return valMax; }
            set { valMax = value; }
        }
        /// <summary>
        /// Amount of values in the group
        /// </summary>
        public int NVal
        {
            // Count of values falling in this group's range; nothing here checks it is
            // non-negative.
            get { return nVal; }
            set { nVal = value; }
        }

    }



    /// <summary>
    /// Defines the statistical distribution of a parameter. 
    /// </summary>
    public class StatisticalDistributionSet
    {
        /// <summary>
        /// Builds an instance of a statistical distribution set.
        /// </summary>
        public StatisticalDistributionSet() { }

        /// <summary>
        /// List of Statistical Group objects.
        /// </summary>
        public List<StatisticalGroup> Sets { get; set; }
    }
}

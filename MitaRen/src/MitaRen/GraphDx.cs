using System.Collections.Generic;

namespace MitaRen
{
    /// <summary>
    /// A result graph placed on a model element (ParentTag) for one stage: a set of axes, one of
    /// which (MainAxisIndex) holds the positions along the element.
    /// </summary>
    public class GraphDx : DeepExEntity
    {
        public string ParentTag = "";
        public int StageIndex;
        public int MainAxisIndex;
        public List<GraphAxisDx> Axes = new List<GraphAxisDx>();

        /// <summary>
        /// Integer codes of GraphAxisDx.GraphType, by result family.
        /// </summary>
        public static class GraphAxisDefinitions
        {
            public static class WalesResults
            {
                public const int L = 0;
                public const int W = 1;
                public const int QL = 2;
                public const int M = 3;
                public const int V = 4;
                public const int P = 5;
                public const int DY = 6;
                public const int Mcap = 7;
                public const int Vcap = 8;
                public const int StrChk = 9;
                public const int StrChkM = 10;
                public const int StrChkV = 11;
            }
        }
    }

    /// <summary>
    /// One series of a result graph. With hasBeforeAfterValues, Values holds the value at the
    /// start of each element and ValuesAfter the value at its end.
    /// </summary>
    public class GraphAxisDx
    {
        public string Name = "";
        public string UnitName = "";
        public int GraphType;
        public int Direction;
        public int Style;
        public bool hasUniqueValues;
        public bool hasBeforeAfterValues;
        public List<double> Values = new List<double>();
        public List<double> ValuesAfter = new List<double>();

        /// <summary>
        /// Replaces the values; a null array counts as empty.
        /// </summary>
        public void SetValues(double[] values)
        {
            Values = new List<double>(values ?? new double[0]);
            ValuesAfter = new List<double>();
        }

        public void SetValues(double[] before, double[] after)
        {
            Values = new List<double>(before ?? new double[0]);
            ValuesAfter = new List<double>(after ?? new double[0]);
        }
    }
}

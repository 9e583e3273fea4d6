using System.Drawing;
using System.Windows.Forms;

using ZedGraph;


namespace correlationControl
{
    /// <summary>
    /// Defines how it is a Curve happen to belong to a Chart.
    /// </summary>
    public class GraphBar
    {
        /// <summary>
        /// Curve Name.
        /// </summary>
        string barName = "Curve Name";

        /// <summary>
        /// Curve Color.
        /// </summary>
        Color barColor = Color.Red;

        /// <summary>
        /// Curve Width.
        /// </summary>
        float width = 1.0f;

        /// <summary>
        /// Curve SymbolType.
        /// </summary>
        SymbolType symbol = SymbolType.None;

        /// <summary>
        /// Holds a list of PointPair structures.
        /// </summary>
        PointPairList values = new PointPairList();

        /// <summary>
        /// Contains any ZedGraph generated errors.
        /// </summary>
        int errorCode;

        /// <summary>
        /// Sets or returns if we should hide/show markers
        /// </summary>
        bool showMarker = false;

        //  Our private handle to an associated curve
        LineItem barItem;
        public double[] yValues;

        /// <summary>
        /// Builds an instance of a graph curve.
        /// </summary>
        public GraphBar(string barName, Color barColor, double[] Data)
        {
            // Goes through the property setters, like the curve constructor.
            BarName = barName;
            BarColor = barColor;

            //Add them to our local pointpair
            for (int i = 0; i < Data.Length; i++)            
                values.Add(i, Data[i]);            
        }

        /// <summary>
        /// This method clamps the data points to the [valMin, valMax] interval
        /// and removes the points beyond nPoint.
        /// </summary>
        public void Normalize(double valMin, double valMax, int nPoint)
        {
            // Counts points visited so the loop can stop once nPoint points have been clamped.
            int n = 0;
            foreach (PointPair point in Values)
            {
                // Both checks run in order. If valMin > valMax, every point ends at valMax. With
                // [0, 10], a Y of -3 becomes 0 and a Y of 12 becomes 10.
                if (point.Y <= valMin)
                    point.Y = valMin;

                if (point.Y >= valMax)
                    point.Y = valMax;

                // The break comes after clamping, so the point at index nPoint is clamped before
                // the loop stops.
                if (n >= nPoint) break;

                n++;
            }

            for (int i = values.Count - 1; i > n; i--)
                values.RemoveAt(i);
        }

        /// <summary>
        /// Returns the bar name.
        /// </summary>
        public override string ToString()
        {
            return barName;
        }


        /// <summary>
        /// Bar Color
        /// </summary>
        public Color BarColor
        {
            get { return barColor; }
            set { barColor = value; }
        }


        /// <summary>
        /// Bar Name
        /// </summary>
        public string BarName
        {
            get { return barName; }
            set { barName = value; }
        }

        /// <summary>
        /// Curve Width
        /// </summary>
        public float Width
        {
            get { return width; }
            set 
            {          
                // Only stored; a bar has no plotted item to update.
                width = value;
            }
        }

        /// <summary>
        /// Bar Symbol
        /// </summary>
        public SymbolType Symbol
        {
            get { return symbol; }
            set 
            {                
                symbol = value;
            }
        }

        /// <summary>
        /// Curve Values
        /// </summary>
        public PointPairList Values
        {
            // The live list is returned, so Normalize and callers change the same points.
            get { return values; }
        }

        /// <summary>
        /// Curve Error Code.
        /// </summary>
        public int ErrorCode
        {
            get { return errorCode; }
        }

        /// <summary>
        /// Sets or returns if we should hide/show markers
        /// </summary>
        public bool ShowMarker
        {
            get { return showMarker; }
            set { showMarker = value; }
        }
    }
}

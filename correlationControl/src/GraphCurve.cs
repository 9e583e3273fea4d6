using System;
using System.Drawing;
using System.Windows.Forms;

using ZedGraph;


namespace correlationControl
{
    /// <summary>
    /// Defines how it is a Curve happen to belong to a Chart.
    /// </summary>
    public class GraphCurve
    {
        /// <summary>
        /// Curve Name.
        /// </summary>
        string curveName = "Curve Name";

        /// <summary>
        /// Curve Color.
        /// </summary>
        Color curveColor = Color.Red;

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
        LineItem curveItem;

        /// <summary>
        /// The arrays and the point list are filled together in the constructor, but they are
        /// separate stores. Editing one does not update the other.
        /// </summary>
        public double[] xValues;
        public double[] yValues;

        /// <summary>
        /// Builds an instance of a graph curve.
        /// </summary>
        public GraphCurve(string curveName, Color curveColor, double[] xData, double[] yData)
        {
            // Goes through the property setters so that later logic added to them also runs at
            // construction.
            CurveName = curveName;
            CurveColor = curveColor;
            // Both arrays are sized by xData. yData must be at least as long or indexing throws;
            // any extra y values are ignored.
            xValues = new double[xData.Length];
            yValues = new double[xData.Length];
            
            //Add them to our local pointpair
            for (int i = 0; i < xData.Length; i++)
            {
                // Each point pairs x[i] with y[i]. With x = {1, 2} and y = {5, 7}, the points are
                // (1,5) and (2,7).
                values.Add(xData[i], yData[i]);
                xValues[i] = xData[i];
                yValues[i] = yData[i];
            }
        }

        /// <summary>
        /// Returns the curve name.
        /// </summary>
        public override string ToString()
        {
            // The name is returned so list controls holding curves show it as their text.
            return curveName;
        }


        /// <summary>
        /// Curve Color
        /// </summary>
        public Color CurveColor
        {
            get { return curveColor; }
            // Only the stored value changes. An already plotted LineItem keeps its old colour.
            set { curveColor = value; }
        }


        /// <summary>
        /// Curve Name
        /// </summary>
        public string CurveName
        {
            get { return curveName; }
            set { curveName = value; }
        }

        /// <summary>
        /// Curve Width
        /// </summary>
        public float Width
        {
            get { return width; }
            set 
            {          
                // The value is stored first so a curve plotted later picks it up, even when none
                // is attached yet.
                width = value;

                //  Make sure we've got a plotted curve to change
                if (myCurve != null)
                {
                    //Change the existing curve width
                    myCurve.Line.Width = value;                    
                }
            }
        }

        /// <summary>
        /// Curve Symbol
        /// </summary>
        public SymbolType Symbol
        {
            get { return symbol; }
            set 
            {                
                // The stored symbol applies to future plots; the attached LineItem, if any, is
                // updated at once.
                symbol = value;

                //  Make sure we've got a plotted curve to change
                if (myCurve != null)
                {
                    //Chaange the existing curve symbol
                    myCurve.Symbol.Type = value;
                }
            }
        }

        /// <summary>
        /// Curve Values
        /// </summary>
        public PointPairList Values
        {
            // The live list is returned, not a copy, so callers can add or remove points directly.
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
            // Only stored; no attached LineItem is updated here.
            set { showMarker = value; }
        }


        /// <summary>
        /// Sets or returns the lineitem for our curve
        /// </summary>
        public LineItem myCurve
        {
            get { return curveItem; }
            // Set once the curve is plotted; Width and Symbol then write through to it.
            set { curveItem= value; }
        }
    }
}

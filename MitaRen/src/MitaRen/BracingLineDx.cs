/*
 * Holds an ordered list of vertices for a bracing line, appended one at a time, plus a positioning
 * value that starts at 1.
 */
using System.Collections.Generic;

namespace MitaRen
{
    public class BracingLineDx:DeepExEntity
    {
        public List<Vertex> PointsList = new List<Vertex>();
        public int Positioning = 1;
        public BracingLineDx()
        {

        }
        public void AddNode(Vertex ver)
        {
            PointsList.Add(ver);
        }


    }
}

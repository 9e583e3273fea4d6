/*
 * Holds a building type code, a dimension vertex that starts at (20, 10, 30), and a list of
 * perimeters; AddPerimeterByVertexList wraps a vertex list in a new closed Polyline3D and appends
 * it.
 */
using System.Collections.Generic;

namespace MitaRen
{
    public class BuildingDx : DeepExEntity
    {
        public int BuildingType;
        public Vertex Dimension = new Vertex(20, 10, 30);
        public List<Polyline3D> Perimeters = new List<Polyline3D>();
        public void AddPerimeterByVertexList(List<Vertex> vertexList)
        {
            Polyline3D poly = new Polyline3D();
            poly.isClosed = true;
            poly.AddVertexList(vertexList);
            Perimeters.Add(poly);
        }
    }
}

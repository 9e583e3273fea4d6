/*
 * Triangulates a polygon by ear clipping. Vertices are held in a looped list, and each clipped ear
 * deactivates its middle vertex. A candidate is accepted only if the midpoint of its closing
 * diagonal lies inside the remaining active polygon by winding number, its corners are not
 * collinear, and no other active vertex falls inside it. Callers add vertices in order and then
 * call GenerateTriangles, which returns triples of indices into that insertion order.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace ValriLix.sMath
{
    public static class Triangulations
    {

        public class triangulationVertex
        {
            public double[] Coords = new double[3];
            public int index { get; set; }
            public bool isActive = true;
            /// <summary>
            /// Only the first two coordinates are required; a two-element point leaves z at 0.
            /// </summary>
            public triangulationVertex(double[] pnt)
            {
                Coords[0] = pnt[0];
                Coords[1] = pnt[1];
                if (pnt.Length > 2)
                {
                    Coords[2] = pnt[2];
                }

            }

            public double x { get { return Coords[0]; } set { Coords[0] = value; } }
            public double y { get { return Coords[1]; } set { Coords[1] = value; } }
            public double z { get { return Coords[2]; } set { Coords[2] = value; } }
        }

        public class triangulationPolyline
        {

            /// <summary>
            /// Results of CheckTriangle. INCOMPLETE ends the search, while OUTSIDE and
            /// INCLUDES_POINTS only move the start forward.
            /// </summary>
            const int TRIANGLE_OK = 0;
            const int TRIANGLE_INCOMPLETE = 1;
            const int TRIANGLE_OUTSIDE = 2;
            const int TRIANGLE_INCLUDES_POINTS = 3;

            List<triangulationVertex> vertexList = new List<triangulationVertex>();

            public triangulationVertex getVertex(int index)
            {
                int vcount = vertexList.Count;

                if (vcount > 0)
                {
                    // The index wraps, so -1 reads the last vertex. An empty list returns null.
                    return vertexList[getLoopedIndex(index, vcount)];
                }
                else
                {
                    return null;
                }
            }

            public void AddVertex(double[] pnt)
            {
                triangulationVertex n = new triangulationVertex(pnt);
                n.isActive = true;
                // index is the vertex's position in vertexList, which is how triangles refer to
                // it.
                n.index = vertexList.Count; //from 0 to count -1
                vertexList.Add(n);
            }

            public void AddVertex(double x, double y)
            {
                double[] pnt = new double[2] { x, y };
                AddVertex(pnt);
            }
            public void AddVertex(double x, double y, double z)
            {
                double[] pnt = new double[3] { x, y, z };
                AddVertex(pnt);
            }


            public void resetVertexListIndices(bool resetIsActiveToo)
            {
                for (int i = 0; i < vertexList.Count; i++)
                {
                    vertexList[i].index = i;
                    if (resetIsActiveToo == true)
                    {
                        vertexList[i].isActive = true;
                    }
                }
            }

            /// <summary>
            /// Every call reactivates all vertices first, so it can be repeated on the same
            /// polyline.
            /// </summary>
            public List<int[]> GenerateTriangles()
            {
                resetVertexListIndices(true);

                // A simple polygon with n vertices yields n - 2 triangles; for example, a square
                // yields 2. Fewer than 3 vertices gives a bound of 0 or less, so a single pass
                // runs.
                int maxTriangles = vertexList.Count - 2;
                int found = 0;
                List<int[]> triList = new List<int[]>();

                int lastVertexFound = 0;
                int iter = 0;

                
                
                // Rejected triangles move the start forward one vertex; a full pass over the
                // vertices without a clip stops self-intersecting or degenerate input from
                // looping forever, and the list may then be incomplete.
                do
                {
                    int[] tri = getNextTriangle(lastVertexFound);

                    int chk = CheckTriangle(tri);
                    if (chk == TRIANGLE_OK)
                    {
                        triList.Add(tri);

                        //remove middle
                        vertexList[tri[1]].isActive = false;
                        // Clipping the ear removes its middle vertex, and the next candidate
                        // starts at the ear's far corner.
                        lastVertexFound = vertexList[tri[2]].index;
                        found++;
                        iter = 0;
                    }
                    else if ((chk == TRIANGLE_OUTSIDE) || (chk == TRIANGLE_INCLUDES_POINTS))
                    {
                        // A rejected candidate moves the start one active vertex forward.
                        lastVertexFound = vertexList[tri[1]].index;
                    }
                    else if (chk == TRIANGLE_INCOMPLETE)
                    {
                        break;
                    }
                    if (iter > vertexList.Count)
                    {
                        break;

                    }
                    iter++;
                } while (found < maxTriangles);

                return triList;
            }



            /// <summary>
            /// Searches forward, wrapping around, for the next active vertex other than the one at
            /// index; it returns null when none is found.
            /// </summary>
            public triangulationVertex getNextActiveVertex(int index)
            {
                int vcount=vertexList.Count;
                for (int i = 1; i < vcount; i++)
                {
                    triangulationVertex newV = vertexList[getLoopedIndex(index + i, vcount)];
                    if (newV.isActive == true)
                    {
                        return newV;
                    }
                }
                return null;
            }



            /// <summary>
            /// The start index is used as given, even if that vertex is inactive. Slots stay -1
            /// when too few active neighbours follow, which CheckTriangle reports as incomplete.
            /// </summary>
            public int[] getNextTriangle(int index)
            {
                int[] tri = new int[3] { index, -1, -1 };
                triangulationVertex n1 = getNextActiveVertex(index);
                if (n1 != null)
                {
                    tri[1] = n1.index;
                    triangulationVertex n2 = getNextActiveVertex(n1.index);
                    if (n2 != null)
                    {
                        tri[2] = n2.index;
                    }
                }
                return tri;
            }

            public int CheckTriangle(int[] tri)
            {


                if (tri.Length < 3) { return TRIANGLE_INCOMPLETE; }
                for (int i = 0; i < 3; i++)
                {
                    if (tri[i] < 0 || tri[i] >= vertexList.Count)
                    {
                        return TRIANGLE_INCOMPLETE;
                    }
                }

                // The tested midpoint is on the diagonal from tri[2] back to tri[0], the edge the
                // remaining polygon gains once tri[1] is removed.
                double[] midP = CalculationsLine.GetMidPoint(vertexList[tri[2]].Coords, vertexList[tri[0]].Coords);

                //is midpoint 
                if (CheckPointInsideActivePolygon(midP) == false)
                {
                    return TRIANGLE_OUTSIDE;
                }

                if (CheckPointsInsideTriangleHalfPlane(tri) == true)
                {
                    return TRIANGLE_INCLUDES_POINTS;
                }

                return TRIANGLE_OK;

            }


            public int getLoopedIndex(int index, int range)
            {
                // Wraps indices from -range upward. For example, -1 with range 5 gives 4 and 5
                // gives 0; below -range the result stays negative.
                return (index + range) % range;
            }

            public int GetActiveVertexCount()
            {
                int vLeft = 0;
                foreach (triangulationVertex v in vertexList)
                {
                    if (v.isActive)
                    {
                        vLeft++;
                    }
                }

                return vLeft;

            }
            public List<triangulationVertex> GetActiveVertexList()
            {
                List<triangulationVertex> newL = new List<triangulationVertex>();
                foreach (triangulationVertex v in vertexList)
                {
                    if (v.isActive)
                    {
                        newL.Add(v);
                    }
                }

                return newL;

            }

            private Int32 getWindingNumber(triangulationVertex P, List<triangulationVertex> vList)
            {
                int wn = 0;    // the  winding number counter

                // loop through all edges of the polygon

                for (int i = 0; i < vList.Count; i++)
                {   // edge from V[i] to  V[i+1]
                    triangulationVertex v1 = vList[i];
                    // v2 defaults to the first vertex, so the last pass closes the polygon with
                    // the edge from the last vertex back to the first.
                    triangulationVertex v2 = vList[0];
                    if (i < vList.Count - 1)
                    {
                        v2 = vList[i + 1];
                    }

                    if (v1.y <= P.y)
                    {// start y <= P.y

                        if (v2.y > P.y)	// an upward crossing
                            if (CalculationsLine.WhichSide(P.Coords, v1.Coords, v2.Coords) > 0)	// P left of  edge
                                ++wn;	// have  a valid up intersect
                    }
                    else
                    {	// start y > P.y (no test needed)

                        if (v2.y <= P.y)	// a downward crossing
                            if (CalculationsLine.WhichSide(P.Coords, v1.Coords, v2.Coords) < 0)	// P right of  edge
                                --wn;	// have  a valid down intersect
                    }
                }
                return wn;

            }


            public bool CheckPointInsideActivePolygon(double[] point)
            {
                List<triangulationVertex> vList = GetActiveVertexList();
                // With fewer than 3 active vertices there is no area, so every point counts as
                // outside.
                if (vList.Count < 3) { return false; }
                triangulationVertex P = new triangulationVertex(point);
                if (getWindingNumber(P, vList) == 0)
                {
                    return false;
                }
                return true;
            }


            public bool CheckPointsInsideTriangleHalfPlane(int[] tri)
            {
                double[] tri0 = vertexList[tri[0]].Coords;
                double[] tri1 = vertexList[tri[1]].Coords;
                double[] tri2 = vertexList[tri[2]].Coords;

                int t0i = vertexList[tri[0]].index;
                int t1i = vertexList[tri[1]].index;
                int t2i = vertexList[tri[2]].index;

                // Collinear corners are reported as containing points, so a degenerate ear is
                // rejected the same way.
                if (CalculationsLine.WhichSide(tri0, tri1, tri2) == 0)
                {
                    //aligned - 
                    return true;
                }

                for (int j = 0; j < vertexList.Count; j++)
                {
                    triangulationVertex v = vertexList[j];


                    if (v.isActive == true)
                    {
                        // Triangle corners are excluded by index, not by position, so another
                        // vertex with the same coordinates as a corner is still tested.
                        if ((v.index != t0i) && (v.index != t1i) && (v.index != t2i))
                        {
                            //not one od the tri
                            if (CalculationsPolygon.PointInTriangle(v.Coords, tri0, tri1, tri2, true) == true)
                            {
                                return true;
                            }

                        }
                    }

                }
                return false;
            }
        }

    }
}

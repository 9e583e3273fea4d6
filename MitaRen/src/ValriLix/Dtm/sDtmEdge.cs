/*
 * Builds and edits a triangulated terrain model. edgeKey gives undirected edge identity, sDtmEdge
 * records up to two triangles beside an edge, and sDtm holds vertex and triangle lists next to
 * id-keyed dictionaries handed to ListManagerID, plus an edge dictionary derived from the
 * triangles. Points are imported or added, then Triangulate renumbers them and fills the triangles
 * from an sDelauney run. SplitByLine and SplitByPolygon insert points into triangles or onto
 * shared edges and re-split the affected triangles. The edge dictionary must be rebuilt with
 * PopulateEdgeDictionary before edge queries, because Triangulate and AddPoint do not update it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;
using ValriLix.FileIO;
using ValriLix.Entities;
using ValriLix.sMath;


namespace ValriLix.Dtm
{
    /// <summary>
    /// As a struct used as a dictionary key, its default equality compares both fields, so
    /// normalized keys for the same edge match.
    /// </summary>
    public struct edgeKey
    {
        public int v0;
        public int v1;

        /// <summary>
        /// Stores the smaller vertex index first, so new edgeKey(5, 2) and new edgeKey(2, 5) both
        /// hold (2, 5) and count as the same edge.
        /// </summary>
        public edgeKey(int vv0, int vv1)
        {
            if (vv0 <= vv1)
            {
                v0 = vv0;
                v1 = vv1;
            }
            else
            {
                v0 = vv1;
                v1 = vv0;
            }
        }
        public static bool isSame(edgeKey k1, edgeKey k2)
        {
            if (k1.v0 == k2.v0 && k1.v1 == k2.v1) return true;
            return false;
        }
    }
    /// <summary>
    /// Edge record held in edgeDictionary. v0 and v1 keep the direction of the triangle that first
    /// registered the edge, and trig holds the ids of at most two adjacent triangles.
    /// </summary>
    public class sDtmEdge
    {
        public int v0;
        public int v1;
        /// <summary>
        /// -1 marks an empty slot; filled slots stay packed at the front.
        /// </summary>
        private int[] trig = new int[]{-1,-1};
        /// <summary>
        /// Set by GetEdgesAffectedByLine when markEdges is true. PopulateEdgeDictionary replaces
        /// every edge object, so the mark does not survive a rebuild.
        /// </summary>
        public bool isAffected;
        public bool isSatisfied;
        public bool tagged = true;


        public sDtmEdge(int vv0, int vv1)
        {
            this.v0 = vv0;
            this.v1 = vv1;
        }
        /// <summary>
        /// Returns false without any change when the triangle is already listed or both slots are
        /// taken, so an edge never records a third triangle. Otherwise slot 0 is filled first, then
        /// slot 1.
        /// </summary>
        public bool addToTriangle(int index)
        {
            if (trig[0] == index || trig[1] == index) return false;
            if (trig[0] > -1 && trig[1] > -1) return false;
            if (trig[0] > -1) trig[1] = index;
            else trig[0] = index;
            return true;
        }
        public edgeKey getKey()
        {
            return new edgeKey(v0, v1);
        }
        /// <summary>
        /// Removing slot 0 shifts slot 1 down, so a remaining triangle always sits in slot 0.
        /// Returns false when the id is not listed.
        /// </summary>
        public bool removeFromTriangle(int index)
        {
            if (trig[0] == index)
            {
                trig[0] = trig[1];
                trig[1] = -1;
                return true;
            }
            else if (trig[1] == index)
            {
                trig[1] = -1;
                return true;
            }
            return false;
        }
        /// <summary>
        /// Index 0 or 1 returns the stored id, which may be -1; an index of 2 or more returns -1.
        /// </summary>
        public int GetTriangleIndex(int index)
        {
            if (index < 2) return this.trig[index];
            else return -1;
        }
    }

    public partial class sDtm
    {
        /// <summary>
        /// vertexList and triangleList hold the items. terrainPoints and triangleDictionary are the
        /// id-keyed dictionaries passed with them to the list managers, and all id lookups below
        /// read through those dictionaries.
        /// </summary>
        public List<sDtmVertexL> vertexList = new List<sDtmVertexL>();

        public List<sDtmTriangleL> triangleList = new List<sDtmTriangleL>();
        private ListManagerID<int, sDtmVertexL> VertexListManager = new ListManagerID<int, sDtmVertexL>();
        private ListManagerID<int, sDtmTriangleL> TriangleListManager = new ListManagerID<int, sDtmTriangleL>();

        Dictionary<int, sDtmVertexL> terrainPoints = new Dictionary<int, sDtmVertexL>();
        Dictionary<int, sDtmTriangleL> triangleDictionary = new Dictionary<int, sDtmTriangleL>();
        /// <summary>
        /// Filled only by PopulateEdgeDictionary and adjusted by the two insert methods.
        /// </summary>
        Dictionary<edgeKey, sDtmEdge> edgeDictionary = new Dictionary<edgeKey, sDtmEdge>();

        public sDtm()
        {
            this.VertexListManager.InitializeExternalDictionary(vertexList, terrainPoints);
            this.TriangleListManager.InitializeExternalDictionary(triangleList, triangleDictionary);
        }

        public void Initialize()
        {
        }

        /// <summary>
        /// Sets each vertex id to its list position and returns the previous ids in the same order,
        /// so oldIds[i] is the former id of vertex i.
        /// </summary>
        public List<int> RenumVertexIDs()
        {
            List<int> oldIds = new List<int>();

            for (int i = 0; i < vertexList.Count; i++)
            {
                oldIds.Add(vertexList[i].id);
                vertexList[i].id = i;
            }
            return oldIds;
        }

        /// <summary>
        /// Renumbering comes first so that ids equal list positions; this lets the index-based
        /// triangles from sDelauney be stored as vertex ids. The vertex manager is initialized
        /// again for the new ids, and the triangle manager is reset so the old triangles are
        /// discarded. The edge dictionary is not rebuilt here.
        /// </summary>
        public void Triangulate()
        {
            RenumVertexIDs();
            this.VertexListManager.InitializeExternalDictionary(vertexList, terrainPoints);
            sDelauney delaunay = new sDelauney();
            delaunay.ImportTerrainFromVertexL(this.vertexList);
            delaunay.Triangulate();
            this.TriangleListManager.Reset(triangleList);

            //populate triangle List
            int newTrigID = 0;
            int maxPt = vertexList.Count - 1;
            // maxTriangles is an inclusive upper index. A triangle that uses any index past the
            // last input vertex is skipped: with 5 vertices (maxPt 4), a triangle (2, 4, 5) is
            // dropped. Kept triangles get consecutive ids from 0 and are marked active.
            for (int i = 0; i <= delaunay.maxTriangles; i++)
            {
                if (delaunay.triangles[i].v0 <= maxPt && delaunay.triangles[i].v1 <= maxPt && delaunay.triangles[i].v2 <= maxPt)
                {
                    sDtmTriangleL newTriangle = new sDtmTriangleL();
                    newTriangle.v0 = (int)delaunay.triangles[i].v0;
                    newTriangle.v1 = (int)delaunay.triangles[i].v1;
                    newTriangle.v2 = (int)delaunay.triangles[i].v2;
                    newTriangle.id = newTrigID;
                    newTriangle.isActive = true;
                    this.TriangleListManager.AddItem(triangleList, newTriangle);
                    newTrigID++;
                }
            }
        }

        /// <summary>
        /// Direct dictionary lookup, so an unknown id throws KeyNotFoundException.
        /// </summary>
        public sDtmVertexL GetPoint(int id)
        {
            return terrainPoints[id];
        }

        /// <summary>
        /// LINQ Max throws on an empty dictionary, so AddPoint with getNextKey needs at least one
        /// vertex. GetMaxTriangleKey likewise needs at least one triangle.
        /// </summary>
        private int GetMaxPointKey()
        {
            return terrainPoints.Keys.Max();
        }

        private int GetMaxTriangleKey()
        {
            return triangleDictionary.Keys.Max();
        }

        /// <summary>
        /// Needs a populated edge dictionary; returns the edge's end vertices in their stored
        /// direction.
        /// </summary>
        public sDtmVertexL[] GetEdgePoints(edgeKey key)
        {
            var edge = edgeDictionary[key];
            return new sDtmVertexL[] { terrainPoints[edge.v0], terrainPoints[edge.v1] };
        }

        /// <summary>
        /// Unlike GetPoint, returns null for an unknown id instead of throwing; GetTrianglesByEdge
        /// relies on this to skip -1 slots.
        /// </summary>
        public sDtmTriangleL GetTriangle(int id)
        {
            if (triangleDictionary.ContainsKey(id)) return triangleDictionary[id];
            return null;
        }

        public sDtmVertexL GetTriangleCentroid(int trigID)
        {
            sDtmTriangleL trig = GetTriangle(trigID);
            if (trig == null) return null;
            return trig.GetCentroid2D(terrainPoints);
        }

        /// <summary>
        /// Returns 0 for an unknown triangle. Otherwise it weights the three corner elevations by
        /// the barycentric coordinates of (px, py), so the result lies on the triangle's plane.
        /// </summary>
        public double InterpolatePointElevationInTriangle(double px, double py, int triangleID)
        {
            sDtmTriangleL trig = GetTriangle(triangleID);
            if (trig == null) return 0;

            var v1 = GetPoint(trig.v0);
            var v2 = GetPoint(trig.v1);
            var v3 = GetPoint(trig.v2);

            double[] baryCords = CalculationsPolygon.BarycentricCoordsTriangle(new double[] { px, py }, new double[] { v1.x, v1.y }, new double[] { v2.x, v2.y }, new double[] { v3.x, v3.y });
            return v1.z * baryCords[0] + v2.z * baryCords[1] + v3.z * baryCords[2];
        }

        public sDtmEdge GetEdge(edgeKey key)
        {
            return edgeDictionary[key];
        }

        /// <summary>
        /// Returns -1 for null. With getNextKey, the point's id is overwritten with the highest
        /// vertex id plus one; otherwise the caller's id is kept. The point object itself is
        /// stored, not a copy.
        /// </summary>
        public int AddPoint(sDtmVertexL pt, bool getNextKey)
        {
            if (pt == null) return -1;//return -1 to show that I did not added vertex to aray

            if (getNextKey)
            {
                pt.id = GetMaxPointKey() + 1;
            }

            this.VertexListManager.AddItem(vertexList, pt);
            return pt.id;
        }

        /// <summary>
        /// Scans every triangle with the crossing test in pointInPolygon, using only x and y.
        /// SplitByLine treats one hit as an interior point and two hits as a point on a shared
        /// edge.
        /// </summary>
        public List<sDtmTriangleL> FindTriangleContainingPoint(sDtmVertexL p, bool includingEdges)
        {
            List<sDtmTriangleL> triangles = new List<sDtmTriangleL>();
            foreach (var kvp in triangleDictionary)
            {
                var trig = kvp.Value;
                double[] pX = new double[3] { terrainPoints[trig.v0].x, terrainPoints[trig.v1].x, terrainPoints[trig.v2].x };
                double[] pY = new double[3] { terrainPoints[trig.v0].y, terrainPoints[trig.v1].y, terrainPoints[trig.v2].y };
                if (sDtm.pointInPolygon(pX, pY, p.x, p.y))
                    triangles.Add(trig);
            }
            return triangles;
        }

        #region io methods
        public static List<sTopoPoint> ReadPointsFromFile(string filename)
        {
            return Import.ImportCoordFile(filename);
        }

        public static sDtmVertexL DtmVertexFromTopoPoint(sTopoPoint pnt)
        {
            return new sDtmVertexL()
            {
                x = pnt.x,
                y = pnt.y,
                z = pnt.z
            };
        }

        /// <summary>
        /// Appends vertices without clearing existing ones, with ids set to their position in
        /// ptList (0, 1, 2, ...).
        /// </summary>
        public void importFromTopoPoints(List<sTopoPoint> ptList)
        {
            for (int i = 0; i < ptList.Count; i++)
            {
                sDtmVertexL newVertex = new sDtmVertexL()
                {
                    x = ptList[i].x,
                    y = ptList[i].y,
                    z = ptList[i].z,
                    id = i,
                };
                this.VertexListManager.AddItem(vertexList, newVertex);
            }
        }

        /// <summary>
        /// Clears both collections and adds clones of every vertex and triangle, so later edits do
        /// not reach dtmLite. It then rebuilds the edge dictionary so edge queries work at once.
        /// </summary>
        public void importFromDTMlite(sDtmLite dtmLite)
        {
            this.VertexListManager.Reset(vertexList);
            foreach (sDtmVertexL v in dtmLite.vertexList)
            {
                sDtmVertexL vert = v.getClone();
                this.VertexListManager.AddItem(vertexList, vert);
            }
            this.TriangleListManager.Reset(triangleList);
            foreach (sDtmTriangleL t in dtmLite.triangleList)
            {
                sDtmTriangleL cloneTriangle = t.getClone();
                this.TriangleListManager.AddItem(triangleList, cloneTriangle);
            }
            PopulateEdgeDictionary();
        }


        /// <summary>
        /// Inactive triangles are left out and active ones are cloned. Vertices are added as the
        /// same objects, so editing the result's vertices also changes this model.
        /// </summary>
        public sDtmLite generateDTMlite()
        {
            sDtmLite dtmLite = new sDtmLite();
            foreach (var kvp in triangleDictionary)
            {
                var trig = kvp.Value;
                if (trig.isActive)
                    dtmLite.triangleList.Add(trig.getClone());
            }
            foreach (var kvp in terrainPoints)
            {
                var v = kvp.Value;
                dtmLite.vertexList.Add(v);
            }
            return dtmLite;
        }


        /// <summary>
        /// Walks the closed ring, splitting from corner i to corner (i + 1) % Count, so a 4-point
        /// polygon gives the sides 0-1, 1-2, 2-3 and 3-0. Only the start corner of each side is
        /// inserted, so each corner is handled once. Only x and y are read from the polygon;
        /// elevations come from interpolation. The result joins each side's ordered points.
        /// </summary>
        public List<sDtmVertexL> SplitByPolygon(List<sVector3> polygon, bool commitToDtm)
        {
            List<sDtmVertexL> polList = new List<sDtmVertexL>();
            for (int i = 0; i < polygon.Count; i++)
            {
                sDtmVertexL p1 = new sDtmVertexL() { x = polygon[i].x, y = polygon[i].y };
                sDtmVertexL p2 = new sDtmVertexL() { x = polygon[(i + 1) % polygon.Count].x, y = polygon[(i + 1) % polygon.Count].y };
                polList.AddRange(SplitByLine(p1, p2, true, false, commitToDtm));
            }
            return polList;
        }

        /// <summary>
        /// Cuts the model along p1-p2 and returns the points on the cut, ordered from p1 toward p2.
        /// Each requested endpoint is located and given an interpolated elevation. When commitToDtm
        /// is true, it is inserted into its triangle (one hit) or into both triangles sharing an
        /// edge (two hits). An endpoint found in no triangle, or in more than two, is neither
        /// inserted nor returned. Every edge that crosses the segment then gets a vertex at the
        /// crossing. With commitToDtm false, the triangles stay unchanged.
        /// </summary>
        public List<sDtmVertexL> SplitByLine(sDtmVertexL p1, sDtmVertexL p2, bool insertP1, bool insertP2, bool commitToDtm)
        {
            List<sDtmVertexL> newPointsOfSplit = new List<sDtmVertexL>();
            #region insert p1 in dtm
            if (insertP1)
            {
                var trigs = FindTriangleContainingPoint(p1, true);
                if (trigs.Count == 2)//edge
                {
                    var trigA = trigs[0];
                    var trigB = trigs[1];
                    // Elevation is read from the first triangle; both triangles share the edge's
                    // end vertices, so they agree there.
                    p1.z = InterpolatePointElevationInTriangle(p1.x, p1.y, trigs[0].id);
                    if (commitToDtm)
                    {
                        int p1ID = AddPoint(p1, true);
                        int[] edgeIndexes = sDtmTriangleL.FindCommonEdges(trigA, trigB);
                        if (edgeIndexes[0] >= 0 && edgeIndexes[1] >= 0)
                        {
                            //we HAVE to get the edge from trigA because we need the order of the vertices for splitting.

                            edgeKey newedgeKey = trigA.getEdgeKey(edgeIndexes[0]);
                            // Each call replaces one of the two triangles with two halves. The
                            // shared edge is split on both sides, and the new vertex joins both
                            // opposite corners.
                            InsertVertexInTriangleEdge(trigA.id, p1ID, newedgeKey);
                            InsertVertexInTriangleEdge(trigB.id, p1ID, newedgeKey);
                        }
                    }
                    newPointsOfSplit.Add(p1);
                }
                else if (trigs.Count == 1)//interior
                {
                    p1.z = InterpolatePointElevationInTriangle(p1.x, p1.y, trigs[0].id);
                    if (commitToDtm)
                    {
                        int p1ID = AddPoint(p1, true);
                        InsertVertexInTriangle(trigs[0].id, p1ID);
                    }
                    newPointsOfSplit.Add(p1);
                }
            }
            #endregion
            #region insert p2 in dtm
            if (insertP2)
            {
                var trigs = FindTriangleContainingPoint(p2, true);
                if (trigs.Count == 2)//edge
                {
                    var trigA = trigs[0];
                    var trigB = trigs[1];
                    p2.z = InterpolatePointElevationInTriangle(p2.x, p2.y, trigs[0].id);
                    if (commitToDtm)
                    {
                        int p2ID = AddPoint(p2, true);
                        int[] edgeIndexes = sDtmTriangleL.FindCommonEdges(trigA, trigB);
                        if (edgeIndexes[0] >= 0 && edgeIndexes[1] >= 0)
                        {
                            //we HAVE to get the edge from trigA because we need the order of the vertices for splitting.
                            edgeKey newedgeKey = trigA.getEdgeKey(edgeIndexes[0]);
                            InsertVertexInTriangleEdge(trigA.id, p2ID, newedgeKey);
                            InsertVertexInTriangleEdge(trigB.id, p2ID, newedgeKey);
                        }
                    }
                    newPointsOfSplit.Add(p2);
                }
                else if (trigs.Count == 1)//interior
                {
                    p2.z = InterpolatePointElevationInTriangle(p2.x, p2.y, trigs[0].id);
                    if (commitToDtm)
                    {
                        int p2ID = AddPoint(p2, true);
                        InsertVertexInTriangle(trigs[0].id, p2ID);
                    }
                    newPointsOfSplit.Add(p2);
                }
            }
            #endregion

            // The endpoint inserts may have changed the triangles, so the edge dictionary is
            // rebuilt before crossings are searched.
            PopulateEdgeDictionary();
            List<sDtmVertexL> newVertexIntersections;
            var linearIntersectingEdges = GetEdgesAffectedByLine(p1, p2, true, out newVertexIntersections);
            #region insert intersection points
            if (commitToDtm)
            {
                // The crossing list is computed once. Splitting a triangle on one edge keeps its
                // other two edges, so later keys in the list still exist. Rebuilding after each
                // split drops the edge that was just cut.
                for (int i = 0; i < linearIntersectingEdges.Count; i++)
                {
                    var currentEdge = linearIntersectingEdges[i];

                    //we want to avoid attempting to add a point in the same position as the split line
                    if (newVertexIntersections[i].CheckCoincidence(p1, false) || newVertexIntersections[i].CheckCoincidence(p2, false)) continue;
                    int newShapePointKey = AddPoint(newVertexIntersections[i], true);
                    var trianglesThatHaveCurrentEdge = GetTrianglesByEdge(currentEdge);
                    foreach (var trig in trianglesThatHaveCurrentEdge)
                    {
                        InsertVertexInTriangleEdge(trig.id, newShapePointKey, currentEdge);
                    }
                    PopulateEdgeDictionary();
                }
            }
            #endregion
            // Crossings that coincide with an endpoint are left out, because the endpoints were
            // handled above.
            newPointsOfSplit.AddRange(newVertexIntersections.Where(v => !v.CheckCoincidence(p1, false) && !v.CheckCoincidence(p2, false)));

            // The direction flag compares p1 and p2 in the same x-then-y order used for sorting,
            // so the output runs from p1 to p2. Example: p1 = (10, 0) and p2 = (0, 0) sort by
            // ascending x, then the list is reversed to start at x = 10.
            bool isReversed = false;
            if (p1.x > p2.x) isReversed = true;
            else if (p1.x == p2.x && p1.y > p2.y) isReversed = true;

            //make it into a line
            //sort points
            var sortedPoints = newPointsOfSplit.OrderBy(a => a.x).ThenBy(a => a.y).ToList();

            if (isReversed) sortedPoints.Reverse();

            // Without a commit the points have no model ids, so they are numbered 0, 1, 2 in
            // output order and named P0, P1, P2.
            if (!commitToDtm)
            {
                for (int i = 0; i < newPointsOfSplit.Count; i++)
                {
                    sortedPoints[i].id = i;
                    sortedPoints[i].Name = string.Format("P{0:0}", i);
                }
            }
            return sortedPoints;
        }

        /// <summary>
        /// Rebuilds every edge record from scratch from the current triangles, so each key ends up
        /// with the ids of up to two triangles that use it.
        /// </summary>
        public void PopulateEdgeDictionary()
        {
            edgeDictionary.Clear();
            foreach (var kvp in triangleDictionary)
            {
                var trig = kvp.Value;
                RegisterEdges(trig);
            }
        }

        /// <summary>
        /// An existing key just gains this triangle's id. A new key gets an edge from getEdge, so
        /// its stored direction follows the winding of the first triangle to register it. A third
        /// triangle on the same key is refused by addToTriangle without notice.
        /// </summary>
        private void RegisterEdges(sDtmTriangleL tri)
        {
            for (int i = 0; i <= 2; i++)
            {
                edgeKey key = tri.getEdgeKey(i);
                if (edgeDictionary.ContainsKey(key))
                {
                    edgeDictionary[key].addToTriangle(tri.id);
                }
                else
                {
                    sDtmEdge newEdge = tri.getEdge(i);
                    newEdge.addToTriangle(tri.id);
                    edgeDictionary.Add(key, newEdge);
                }
            }
        }

        /// <summary>
        /// Removes the triangle's id from its three edges, but leaves the entries in the dictionary
        /// even when no triangle remains. Such edges stay visible to GetEdgesAffectedByLine until
        /// PopulateEdgeDictionary runs.
        /// </summary>
        private void unregisterEdges(sDtmTriangleL tri)
        {
            for (int i = 0; i <= 2; i++)
            {
                edgeKey key = tri.getEdgeKey(i);
                if (edgeDictionary.ContainsKey(key))
                {
                    edgeDictionary[key].removeFromTriangle(tri.id);
                }
            }
        }

        /// <summary>
        /// Replaces a triangle with the three from SplitInside around an existing vertex id. The
        /// parent's id is removed from its edges before the parent leaves the dictionary and list.
        /// New ids start at the highest key plus one, so they never collide with existing ones.
        /// Each child is stored and its edges registered. Unknown triangle ids are ignored.
        /// </summary>
        public void InsertVertexInTriangle(int triangleIndex, int vertexIndex)
        {
            if (!triangleDictionary.ContainsKey(triangleIndex)) return;
            var tri = triangleDictionary[triangleIndex];
            if (tri == null) return;
            #region split
            unregisterEdges(tri);
            int currentMaxKey = GetMaxTriangleKey();
            int newTriKey = currentMaxKey + 1;
            sDtmTriangleL[] newTris = tri.SplitInside(vertexIndex, newTriKey);
            triangleDictionary.Remove(tri.id);
            triangleList.Remove(tri);
            foreach (sDtmTriangleL t in newTris)
            {
                this.TriangleListManager.AddItem(triangleList, t);
                RegisterEdges(t);
            }
            #endregion

        }

        /// <summary>
        /// Replaces the triangle with the two halves from SplitOnEdge, using the local edge that
        /// matches edgeKey. It is called once for each triangle beside the edge, so two triangles
        /// become four.
        /// </summary>
        public void InsertVertexInTriangleEdge(int triangleIndex, int vertexIndex, edgeKey edgeKey)
        {
            var tri = triangleDictionary[triangleIndex];
            int edgeIndex = tri.GetEdgeIndex(edgeKey);
            if (tri == null) return;
            #region split
            unregisterEdges(tri);
            int currentMaxKey = GetMaxTriangleKey();
            int newTriKey = currentMaxKey + 1;
            sDtmTriangleL[] newTris = tri.SplitOnEdge(edgeIndex, vertexIndex, newTriKey);
            triangleDictionary.Remove(tri.id);
            triangleList.Remove(tri);
            foreach (sDtmTriangleL t in newTris)
            {
                this.TriangleListManager.AddItem(triangleList, t);
                RegisterEdges(t);
            }
            #endregion
        }

        /// <summary>
        /// Reads both slots of the edge record and returns the triangles that exist, from none to
        /// two; empty slots hold -1, which GetTriangle maps to null.
        /// </summary>
        public List<sDtmTriangleL> GetTrianglesByEdge(edgeKey key)
        {
            var edge = GetEdge(key);
            int trigA = edge.GetTriangleIndex(0);
            int trigB = edge.GetTriangleIndex(1);
            List<sDtmTriangleL> result = new List<sDtmTriangleL>();
            var t1 = GetTriangle(trigA);
            var t2 = GetTriangle(trigB);
            if (t1 != null) result.Add(t1);
            if (t2 != null) result.Add(t2);
            return result;
        }

        /// <summary>
        /// Tests every edge in the dictionary against sp-ep and returns the crossed keys with a
        /// parallel list, so intersections[i] lies on affectedEdges[i]. Touching counts, because
        /// the parameters are accepted at 0 and 1; collinear overlaps do not count. Each crossing's
        /// z is interpolated along the terrain edge.
        /// </summary>
        public List<edgeKey> GetEdgesAffectedByLine(sDtmVertexL sp, sDtmVertexL ep, bool markEdges, out List<sDtmVertexL> intersections)
        {
            List<edgeKey> affectedEdges = new List<edgeKey>();
            intersections = new List<sDtmVertexL>();
            foreach (var kvp in edgeDictionary)
            {
                //get edge points
                sDtmVertexL intersectionVertex;
                var result = sDtm.LineSegementsIntersect(terrainPoints[kvp.Value.v0], terrainPoints[kvp.Value.v1], sp, ep, out intersectionVertex);
                if (result)
                {
                    if (markEdges) kvp.Value.isAffected = true;
                    affectedEdges.Add(kvp.Key);
                    intersections.Add(intersectionVertex);
                }
            }
            return affectedEdges;
        }

        /// <summary>
        /// Interpolates linearly along whichever axis the segment spans more, so nearly vertical or
        /// horizontal edges avoid dividing by a tiny span; a tie uses y. Example: p1 = (0, 0, 10),
        /// p2 = (4, 2, 20) and x = 1 give dist1 = 4 over dist2 = 2, so the result is 10 + (1 / 4) *
        /// 10 = 12.5.
        /// </summary>
        public static double GetHtBetween(sDtmVertexL p1, sDtmVertexL p2, double x, double y)
        {
            double heightD = p2.z - p1.z;

            //we will use distance between points on the same axis to interpolate
            double dist1 = Math.Abs(p2.x - p1.x);
            double dist2 = Math.Abs(p2.y - p1.y);
            double dist3 = Math.Abs(x - p1.x);
            double dist4 = Math.Abs(y - p1.y);

            //use the greater distance to make calculations in case we are dealing with a horizontal or vertical edge
            if (dist1 > dist2 && dist1 > 0.0000000001)
            {
                return p1.z + (dist3 / dist1) * heightD;
            }
            if (dist2 > 0.0000000001)
            {
                return p1.z + (dist4 / dist2) * heightD;
            }
            return p1.z + heightD / 2; //avoid any division by zero error, just get the average
        }

        /// <summary>
        /// Even-odd ray test that counts polygon sides crossed to the left of (x, y) at height y.
        /// The half-open rule (one end below y, the other at or above it) counts a shared corner
        /// once. Example: for triangle (0,0), (4,0), (0,4) and point (1,1), only the side on x = 0
        /// crosses left of x = 1, so the result is true.
        /// </summary>
        public static bool pointInPolygon(double[] polyX, double[] polyY, double x, double y)
        {
            int j = 0, npol = polyX.Length;
            int i;
            j = npol - 1;
            bool oddNodes = false;
            for (i = 0; i < npol; i++)
            {
                if (polyY[i] < y && polyY[j] >= y || polyY[j] < y && polyY[i] >= y)
                {
                    // Skips sides lying wholly to the right of x before computing where they cross
                    // height y.
                    if (polyX[i] <= x || polyX[j] <= x)
                    {
                        if (polyX[i] + (y - polyY[i]) / (polyY[j] - polyY[i]) * (polyX[j] - polyX[i]) < x)
                        {
                            oddNodes = !oddNodes;
                        }
                    }
                }
                j = i;
            }
            return oddNodes;
        }
        /// <summary>
        /// Uses the parametric forms p + t r along the first segment and q + u s along the second.
        /// t and u are computed only when r x s is not near zero, and both must lie in [0, 1].
        /// intersectionV is always a new vertex, and its coordinates are left unset when false is
        /// returned.
        /// </summary>
        public static bool LineSegementsIntersect(sDtmVertexL pp, sDtmVertexL pp2, sDtmVertexL qq, sDtmVertexL qq2,
out sDtmVertexL intersectionV, bool considerCollinearOverlapAsIntersect = false)
        {
            var p = new Vector2D(pp.x, pp.y);
            var p2 = new Vector2D(pp2.x, pp2.y);
            var q = new Vector2D(qq.x, qq.y);
            var q2 = new Vector2D(qq2.x, qq2.y);
            intersectionV = new sDtmVertexL();
            var I = new Vector2D();
            var r = p2 - p;
            var s = q2 - q;
            var rxs = r.Cross(s);
            var qpxr = (q - p).Cross(r);

            // If r x s = 0 and (q - p) x r = 0, then the two lines are collinear.
            if (Vector2D.IsZero(rxs) && Vector2D.IsZero(qpxr))
            {
                if (considerCollinearOverlapAsIntersect)
                    if ((0 <= (q - p) * r && (q - p) * r <= r * r) || (0 <= (p - q) * s && (p - q) * s <= s * s))
                        return true;

                return false;
            }

            // If r x s = 0 and (q - p) x r != 0, then the two lines are parallel and non-intersecting.
            if (Vector2D.IsZero(rxs) && !Vector2D.IsZero(qpxr))
                return false;

            var t = (q - p).Cross(s) / rxs;
            var u = (q - p).Cross(r) / rxs;

            // If r x s != 0 and 0 <= t <= 1 and 0 <= u <= 1
            // the two line segments meet at the point p + t r = q + u s.
            if (!Vector2D.IsZero(rxs) && (0 <= t && t <= 1) && (0 <= u && u <= 1))
            {
                // We can calculate the intersection point using either t or u.
                I = p + t * r;
                intersectionV.x = I.X;
                intersectionV.y = I.Y;
                intersectionV.z = GetHtBetween(pp, pp2, I.X, I.Y);
                // An intersection was found.
                return true;
            }

            // Otherwise, the two line segments are not parallel but do not intersect.
            return false;
        }

        #endregion

        /// <summary>
        /// IsZero uses an absolute tolerance of 1e-10, so what counts as parallel or collinear
        /// depends on the scale of the coordinates.
        /// </summary>
        private class Vector2D
        {
            public double X, Y;
            private const double EPSILON = 1e-10;
            public Vector2D(double x, double y)
            {
                X = x;
                Y = y;
            }
            //A null vector
            public Vector2D()
                : this(double.NaN, double.NaN)
            {
            }
            public static Vector2D operator -(Vector2D v, Vector2D w)
            {
                return new Vector2D(v.X - w.X, v.Y - w.Y);
            }

            public static Vector2D operator +(Vector2D v, Vector2D w)
            {
                return new Vector2D(v.X + w.X, v.Y + w.Y);
            }
            /// <summary>
            /// A vector times a vector is the dot product; a vector and a scalar in either order
            /// gives a scaled vector.
            /// </summary>
            public static double operator *(Vector2D v, Vector2D w)
            {
                return v.X * w.X + v.Y * w.Y;
            }

            public static Vector2D operator *(Vector2D v, double mult)
            {
                return new Vector2D(v.X * mult, v.Y * mult);
            }

            public static Vector2D operator *(double mult, Vector2D v)
            {
                return new Vector2D(v.X * mult, v.Y * mult);
            }
            public double Cross(Vector2D v)
            {
                return this.X * v.Y - this.Y * v.X;
            }
            public bool Equals(object obj)
            {
                Vector2D v = (Vector2D)obj;
                return IsZero(this.X - v.X) && IsZero(this.Y - v.Y);
            }
            public static bool IsZero(double d)
            {
                return Math.Abs(d) < EPSILON;
            }
        }
    }
}

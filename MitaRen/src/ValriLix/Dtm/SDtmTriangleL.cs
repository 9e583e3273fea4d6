/*
 * A terrain triangle stored as three vertex indices plus an id and an active flag. Edges are
 * numbered the same way in getEdge, getEdgeKey, GetEdgeIndex and both split methods: 0 is v0-v1, 1
 * is v1-v2 and 2 is v2-v0. Vertex coordinates come from a collection the caller passes in, by list
 * position or by id depending on the overload. fixDirection tests the winding and can flip it.
 * SplitInside and SplitOnEdge build new triangles whose ids start at a value the caller chooses,
 * and they leave this triangle unchanged.
 */
using System.Collections.Generic;

namespace ValriLix.Dtm
{
    public class sDtmTriangleL : IUniqueId<int>
    {
        public int v0;
        public int v1;
        public int v2;
        public int id;
        /// <summary>
        /// Copied into clones and split children; generateDTMlite exports only triangles where this
        /// is true.
        /// </summary>
        public bool isActive;
        public sDtmTriangleL getClone()
        {
            sDtmTriangleL newTriangle = new sDtmTriangleL();
            newTriangle.id = id;
            newTriangle.isActive = isActive;
            newTriangle.v0 = v0;
            newTriangle.v1 = v1;
            newTriangle.v2 = v2;
            return newTriangle;
        }
        /// <summary>
        /// Maps 1 to v1, 2 to v2 and every other value to v0. Loops that read i + 1 therefore wrap
        /// from the third vertex (asking for 3) back to v0.
        /// </summary>
        public int vertexIndex(int index)
        {
            if (index == 1) return v1;
            else if (index == 2) return v2;
            return v0;
        }
        /// <summary>
        /// Sums (x2 - x1)(y2 + y1) over the three edges, a shoelace area with the sign flipped, so
        /// a positive sum means clockwise with y pointing up. Example: (0,0), (1,0), (0,1) gives 0
        /// - 1 + 0 = -1, so the result is false (counter-clockwise). A zero-area triangle counts as
        /// clockwise. vertexList is indexed by position.
        /// </summary>
        public bool isClockwise(ref List<sDtmVertexL> vertexList)
        {
            double area = 0.0;
            for (int i = 0; i < 3; i++)
            {
                int vIndex = this.vertexIndex(i);
                int vIndex1 = this.vertexIndex(i + 1);
                double x1 = vertexList[vIndex].x;
                double y1 = vertexList[vIndex].y;
                double x2 = vertexList[vIndex1].x;
                double y2 = vertexList[vIndex1].y;
                area += (x2 - x1) * (y2 + y1);
            }
            if (area >= 0) return true;
            return false;
        }
        /// <summary>
        /// Swapping v1 and v2 reverses the winding and keeps v0 in place.
        /// </summary>
        public void reverseDirection()
        {
            int temp = v1;
            v1 = v2;
            v2 = temp;
        }
        /// <summary>
        /// Returns a directed edge that follows the triangle's winding, unlike getEdgeKey; any
        /// index other than 1 or 2 gives edge 0.
        /// </summary>
        public sDtmEdge getEdge(int edgeIndex)
        {
            sDtmEdge edge;
            if (edgeIndex == 1) edge = new sDtmEdge(v1, v2);
            else if (edgeIndex == 2) edge = new sDtmEdge(v2, v0);
            else edge = new sDtmEdge(v0, v1);

            return edge;
        }
        /// <summary>
        /// Keys do not depend on vertex order; an index outside 0 to 2 yields key (0, 0).
        /// </summary>
        public edgeKey getEdgeKey(int edgeIndex)
        {
            edgeKey key;
            if (edgeIndex == 0) key = new edgeKey(v0, v1);
            else if (edgeIndex == 1) key = new edgeKey(v1, v2);
            else if (edgeIndex == 2) key = new edgeKey(v2, v0);
            else key = new edgeKey(0, 0);
            return key;
        }
        /// <summary>
        /// Matches the key in either vertex order and returns the local edge number 0, 1 or 2, or
        /// -1 when the key is not an edge of this triangle.
        /// </summary>
        public int GetEdgeIndex(edgeKey key)
        {
            if ((key.v0 == v0 && key.v1 == v1) || (key.v1 == v0 && key.v0 == v1)) return 0;
            if ((key.v0 == v1 && key.v1 == v2) || (key.v1 == v1 && key.v0 == v2)) return 1;
            if ((key.v0 == v2 && key.v1 == v0) || (key.v1 == v2 && key.v0 == v0)) return 2;
            return -1;
        }

        //if makeClockwise = true will reverse triangle so that the direction is clockwise

        public bool fixDirection(bool makeClockwise, ref List<sDtmVertexL> vertexList)
        {
            bool isClockwise = this.isClockwise(ref vertexList);

            if (isClockwise != makeClockwise)
            {
                reverseDirection();
                return true;
            }
            return false;
        }

        /// <summary>
        /// Uses the polygon centroid formula: a collects twice the signed area, and cx and cy
        /// collect cross-weighted edge sums that are divided by 6A. Example: (0,0), (3,0), (0,3)
        /// gives a = 9, A = 4.5 and cx = cy = 27, so the centroid is (1, 1). This overload looks
        /// vertices up by id.
        /// </summary>
        public sDtmVertexL GetCentroid2D(Dictionary<int, sDtmVertexL> VertexListRef)
        {
            double a = 0;
            double cx = 0;
            double cy = 0;
            for (int i = 0; i < 3; i++)
            {
                sDtmVertexL p0 = VertexListRef[this.vertexIndex(i)];
                sDtmVertexL p1 = VertexListRef[this.vertexIndex(i + 1)];
                double x0 = p0.x;
                double y0 = p0.y;
                double x1 = p1.x;
                double y1 = p1.y;
                a += x0 * y1 - x1 * y0;
                cx += ((x0 + x1) * (x0 * y1 - x1 * y0));
                cy += ((y0 + y1) * (x0 * y1 - x1 * y0));
            }
            double signedArea = a / 2;
            // A zero-area triangle would divide by zero, so v0's x and y are returned instead. z
            // is left at its default in every result.
            if (signedArea == 0)
            {
                return new sDtmVertexL()
                {
                    x = VertexListRef[this.v0].x,
                    y = VertexListRef[this.v0].y
                };
            }
            double centX = (1.0 / (6.0 * signedArea)) * cx;
            double centY = (1.0 / (6.0 * signedArea)) * cy;
            return new sDtmVertexL()
            {
                x = centX,
                y = centY
            };
        }

        /// <summary>
        /// Same computation as the dictionary overload, but vertices are looked up by list position
        /// instead of by id.
        /// </summary>
        public sDtmVertexL GetCentroid2D(List<sDtmVertexL> VertexListRef)
        {
            double a = 0;
            double cx = 0;
            double cy = 0;
            for (int i = 0; i < 3; i++)
            {
                sDtmVertexL p0 = VertexListRef[this.vertexIndex(i)];
                sDtmVertexL p1 = VertexListRef[this.vertexIndex(i + 1)];
                double x0 = p0.x;
                double y0 = p0.y;
                double x1 = p1.x;
                double y1 = p1.y;
                a += x0 * y1 - x1 * y0;
                cx += ((x0 + x1) * (x0 * y1 - x1 * y0));
                cy += ((y0 + y1) * (x0 * y1 - x1 * y0));
            }
            double signedArea = a / 2;
            if (signedArea == 0)
            {
                return new sDtmVertexL()
                {
                    x = VertexListRef[this.v0].x,
                    y = VertexListRef[this.v0].y
                };
            }
            double centX = (1.0 / (6.0 * signedArea)) * cx;
            double centY = (1.0 / (6.0 * signedArea)) * cy;
            return new sDtmVertexL()
            {
                x = centX,
                y = centY
            };
        }

        /// <summary>
        /// Fans the triangle around the new vertex P as (v0, v1, P), (P, v1, v2) and (v0, P, v2),
        /// with ids newTriIndex, +1 and +2. Each child copies the active flag, and each keeps the
        /// parent's winding when P lies strictly inside. The caller must remove the parent and
        /// store the three children.
        /// </summary>
        public sDtmTriangleL[] SplitInside(int vertexIndex, int newTriIndex)
        {
            //newTrig0 = base triangle
            var newTrig0 = new sDtmTriangleL()
            {
                v0 = v0,
                v1 = v1,
                v2 = vertexIndex,
                isActive = this.isActive,
                id = newTriIndex
            };
            var newTrig1 = new sDtmTriangleL()
            {
                v0 = vertexIndex,
                v1 = v1,
                v2 = v2,
                isActive = this.isActive,
                id = newTriIndex + 1
            };
            var newTrig2 = new sDtmTriangleL()
            {
                v0 = v0,
                v1 = vertexIndex,
                v2 = v2,
                isActive = this.isActive,
                id = newTriIndex + 2
            };

            sDtmTriangleL[] resultArray = { newTrig0, newTrig1, newTrig2 };
            return resultArray;
        }


        /// <summary>
        /// Builds the same three fan triangles as SplitInside, then drops the one that lies along
        /// the split edge, which would be flat. Edge 0 keeps the second and third, edge 1 keeps the
        /// first and third, and any other index keeps the first and second. The two kept triangles
        /// get ids newTriIndex and newTriIndex + 1.
        /// </summary>
        public sDtmTriangleL[] SplitOnEdge(int edgeIndex, int vertexIndex, int newTriIndex)
        {
            //newTrig0 = base triangle
            var newTrig0 = new sDtmTriangleL()
            {
                v0 = v0,
                v1 = v1,
                v2 = vertexIndex,
                isActive = this.isActive,
                id = newTriIndex
            };
            var newTrig1 = new sDtmTriangleL()
            {
                v0 = vertexIndex,
                v1 = v1,
                v2 = v2,
                isActive = this.isActive,
                id = newTriIndex
            };
            var newTrig2 = new sDtmTriangleL()
            {
                v0 = v0,
                v1 = vertexIndex,
                v2 = v2,
                isActive = this.isActive,
                id = newTriIndex
            };
            // Example: for edge 0 (v0-v1) and newTriIndex 10, the result is (P, v1, v2) with id 10
            // and (v0, P, v2) with id 11.
            if (edgeIndex == 0)
            {
                newTrig2.id++;
                sDtmTriangleL[] resultArray = { newTrig1, newTrig2 };
                return resultArray;
            }
            else if (edgeIndex == 1)
            {
                newTrig2.id++;
                sDtmTriangleL[] resultArray = { newTrig0, newTrig2 };
                return resultArray;
            }
            else
            {
                newTrig1.id++;
                sDtmTriangleL[] resultArray = { newTrig0, newTrig1 };
                return resultArray;
            }
        }

        /// <summary>
        /// Compares the three normalized edge keys of each triangle. Returns the first match as
        /// {edge index in t1, edge index in t2}, or {-1, -1} when the triangles share no edge.
        /// </summary>
        public static int[] FindCommonEdges(sDtmTriangleL t1, sDtmTriangleL t2)
        {
            edgeKey[] keyArray1 = new edgeKey[3];
            edgeKey[] keyArray2 = new edgeKey[3];
            for (int i = 0; i < 3; i++)
            {
                keyArray1[i] = t1.getEdgeKey(i);
                keyArray2[i] = t2.getEdgeKey(i);
            }
            for (int i = 0; i < 3; i++)
            {
                for (int x = 0; x < 3; x++)
                {
                    if (edgeKey.isSame(keyArray1[i], keyArray2[x]))
                    {
                        return new int[] { i, x };
                    }
                }
            }
            return new int[] { -1, -1 };
        }

        #region interface implementations
        public int GetID()
        {
            return id;
        }

        public void SetID(int newId)
        {
            id = newId;
        }
        #endregion
    }
}

/*
 * Keeps an ordered list of wall segments and hands tag lookups, insertion and removal to a
 * ListManager instance working on that list. UpdateSegment merges an incoming segment into the one
 * with the same tag, or appends it if asked. GetBounds3D derives an axis-aligned box from segment
 * positions and heights. The accessor pairs implement IUniqueKey over Tag and Name.
 */
using System;
using System.Collections.Generic;
using ValriLix;
using ValriLix.CadStructures;

namespace MitaRen
{
    public class WallPerimeterDx: IUniqueKey
    {
        public string Tag;
        public string Name;
        public List<WallSegmentDx> WallSegments = new List<WallSegmentDx>();
        public ListManager segmentListManager = new ListManager();

        /// <summary>
        /// Out-of-range indices, negative ones included, give null instead of throwing.
        /// </summary>
        public WallSegmentDx GetWallSegmentByIndex(int index)
        {
            if (index>=0 && index < WallSegments.Count)
            {return WallSegments[index]; }
            else
            {return null;}
        }

        public WallSegmentDx GetWallSegmentByTag(string tag)
        {
            return (WallSegmentDx)segmentListManager.GetItemByTag<WallSegmentDx>(WallSegments, tag);
        }
         
        /// <summary>
        /// Looks up by index through the list manager, not through the bounds check used by
        /// GetWallSegmentByIndex.
        /// </summary>
        public WallSegmentDx GetWallPerimeterByIndex(int index)
        {
            return (WallSegmentDx)segmentListManager.GetItemByIndex<WallSegmentDx>(WallSegments, index);
        }

        /// <summary>
        /// Calls the static ListManager.GetTagIndex rather than the segmentListManager instance.
        /// </summary>
        public int GetWallSegmentIndexByTag(string tag)
        {
            return ListManager.GetTagIndex(WallSegments, tag);
        }

        public void AddSegment(WallSegmentDx ws)
        {
            segmentListManager.AddItem<WallSegmentDx>(WallSegments, ws);
        }

        /// <summary>
        /// Returns false for null input, or for a missing tag when addIfMissing is false. Returns
        /// true when the segment was appended or merged. A merge copies properties from ws into the
        /// existing object through UpdatePropertiesFrom with flags true, true, false. References to
        /// the existing segment stay valid, and ws itself is not inserted.
        /// </summary>
        public bool UpdateSegment(WallSegmentDx ws, bool addIfMissing)
        {
            if (ws ==null)
            {
                return false;            
            }
            WallSegmentDx existingItem = (WallSegmentDx)segmentListManager.GetItemByTag<WallSegmentDx>(this.WallSegments, ws.Tag);
            if (existingItem == null)
            {
                if (addIfMissing)
                {
                    segmentListManager.AddItem<WallSegmentDx>(this.WallSegments, ws);
                    return true;
                }
                else
                {
                    return false;                
                }
            }
            else
            {
                existingItem.UpdatePropertiesFrom(ws, true, true, false);
                return true;
            
            }
        
        }

        public bool RemoveSegmentByTag(string tag)
        {
            return segmentListManager.RemoveItemByTag<WallSegmentDx>(WallSegments, tag);
        }

        /// <summary>
        /// KeepOnlyItemsInList is passed straight to the list manager, whose count is returned.
        /// </summary>
        public int RemoveSegmentsByList(List<string> lst, bool KeepOnlyItemsInList)
        {
            return segmentListManager.RemoveItemsByList<WallSegmentDx>(WallSegments, lst, KeepOnlyItemsInList);
        }

        
        /// <summary>
        /// Each segment adds its top at Transform.Position and its bottom at Position.z minus
        /// Dimension.z. x and y use only start positions, so segment lengths do not widen the box.
        /// Example: segments at z 0 with height 10 and at z 2 with height 15 give min z -13 and max
        /// z 2. With no segments both corners are default Vertex values.
        /// </summary>
        public Vertex[] GetBounds3D()
        {
            Vertex maxPnt = new Vertex();
            Vertex minPnt = new Vertex();

            if (WallSegments.Count > 0)
            {
                // Seeding from the first segment, rather than from zero, keeps the box from
                // stretching to the origin. The clones keep the segment's own position from being
                // altered.
                maxPnt = WallSegments[0].Transform.Position.Clone();
                minPnt = WallSegments[0].Transform.Position.Clone();
                minPnt.z = minPnt.z - WallSegments[0].Dimension.z;

                foreach (WallSegmentDx ws  in WallSegments)
                {
                    if (ws.Transform.Position.x < minPnt.x)
                    {
                        minPnt.x = ws.Transform.Position.x;
                    }
                    if (ws.Transform.Position.y < minPnt.y)
                    {
                        minPnt.y = ws.Transform.Position.y;
                    }
                    if (ws.Transform.Position.z - ws.Dimension.z < minPnt.z)
                    {
                        minPnt.z = ws.Transform.Position.z - ws.Dimension.z;
                    }

                    if (ws.Transform.Position.x > maxPnt.x)
                    {
                        maxPnt.x = ws.Transform.Position.x;
                    }
                    if (ws.Transform.Position.y > maxPnt.y)
                    {
                        maxPnt.y = ws.Transform.Position.y;
                    }
                    if (ws.Transform.Position.z > maxPnt.z)
                    {
                        maxPnt.z = ws.Transform.Position.z;
                    }
                
                
                
                }
            }
            return new Vertex[] { minPnt, maxPnt };
        }


        public string getTag()
        {
            return Tag;
        }

        public void setTag(string newKey)
        {
            Tag = newKey;
        }

        public string getName()
        {
            return Name;
        }

        public void setName(string newName)
        {
            Name = newName;
        }
    }
}

/*
 * Defines a wall cross-section as a nominal size plus an ordered chain of items, each pointing to
 * a WallTemplateDx by tag. AutoPositionItems lays the items end to end by joining each template's
 * AnchorEnd to the next one's AnchorStart. GetXOverlap and GetItemsSizeX then measure that chain.
 * DimensionNominal.x also serves as the spacing through SetSpacing and GetSpacing.
 */
using System;
using System.Collections.Generic;
using ValriLix;
using ValriLix.CadStructures;

namespace MitaRen
{
    public class WallSectionDx : IUniqueKey
    {
        public string Name = "WS001";        
        public string Tag = "DEFAULT";
        public bool isItemsIndependent = false;
        public bool hasAlternateForm = false;
        public int WallType = 4;        
        public Vertex DimensionNominal = new Vertex(3.0, 0.5, 10.0);        
        public List<WallSectionItemDx> WallItems = new List<WallSectionItemDx>();
    
        public int GetWallItemsCount()
        {
            return this.WallItems.Count;
        
        }
        
        /// <summary>
        /// Item 0 is pinned at the origin, and each later item is placed so its start anchor meets
        /// the previous item's end anchor. For example, a previous item at (0,0,0) with AnchorEnd
        /// (1,0,0), followed by one with AnchorStart (0,0,0), lands at (1,0,0). Every item's
        /// template tag must resolve.
        /// </summary>
        public void AutoPositionItems()
        {
            if (WallItems.Count < 1)
            {
            
                return;
            }

            WallItems[0].Transform.Position = new Vertex(0, 0, 0);
            
            
            for (int i = 1; i < WallItems.Count; i++)
            {
                WallItems[i].Transform.Position = WallItems[i-1].Transform.Position + WallItems[i-1].GetTemplate().AnchorEnd - WallItems[i].GetTemplate().AnchorStart;
            
            }
        
        }
        
        /// <summary>
        /// Returns the first item's position plus its template's ReferencePoint, or the origin when
        /// there are no items.
        /// </summary>
        public Vertex GetReferencePoint()
        {

            if (WallItems.Count > 0)
            {
                return WallItems[0].Transform.Position + WallItems[0].GetTemplate().ReferencePoint;
            }
            else
            {
                return new Vertex(0,0,0);
            
            }
        
        }

        public void ResetWall()
        {
            WallItems.Clear();
        }

        
        
        
        /// <summary>
        /// A positive result means the item overlaps the previous one. A previous item at x 0 with
        /// width 1 and this item at 0.8 give 0.2, while a gap gives a negative value. Index 0
        /// returns the negated x of the first item, and indices past the end return 0. The index
        /// must not be negative.
        /// </summary>
        public double GetXOverlap(int index)
        {
            if (index>WallItems.Count-1)
            {
                return 0;
            }

            if (index == 0)
            {
                return -WallItems[0].Transform.Position.x;            
            }
            else
            {
                return WallItems[index - 1].Transform.Position.x + WallItems[index - 1].GetTemplate().Dimension.x - WallItems[index].Transform.Position.x;
            }
        }
        
        
        /// <summary>
        /// Sums template widths without allowing for overlaps, so it can differ from the laid-out
        /// chain's extent.
        /// </summary>
        public double GetItemsSizeX()
        {
            double retVal = 0.0;

            foreach (WallSectionItemDx wsi in WallItems)
            {
                retVal += wsi.GetTemplate().Dimension.x;            
            }

            return retVal;
        }
        
        
        public void SetSpacing(double spacing)
        {
            DimensionNominal.x = spacing;
        }
        
        
        public double GetSpacing()
        {
            return DimensionNominal.x;
        }

        public void AddWallItem(WallSectionItemDx item)
        {
            WallItems.Add(item);
        }
        
        /// <summary>
        /// Only the upper bound is checked, so the index must not be negative.
        /// </summary>
        public WallSectionItemDx GetWallItem(int index)
        {
            if (index < WallItems.Count)
            {
                return WallItems[index];
            }
            else
            {
                return null;
            }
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

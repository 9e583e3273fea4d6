/*
 * Models one wall segment: a transform, a Dimension vector, an ordered list of wall items along
 * it, and a list of brace lines. Items get names and tags from key managers, and a list manager
 * backs lookups by tag and index. AutoComplete and AutoComplete_DK fill the list from a wall
 * section fetched through DeepExEntity.dbRef, recording each item against the segment start or
 * against an earlier item. UpdatePositions then turns those records back into positions, after
 * AuditItems repairs links that no longer resolve.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ValriLix.sMath;
using ValriLix;
using ValriLix.DataBack;

namespace MitaRen
{
    public class WallSegmentDx : DeepExEntity
    {
        public string StartNodeTag = "-1";
        public string EndNodeTag = "-1";
        public List<WallSectionDx> LocalSectionList = new List<WallSectionDx>();
        /// <summary>
        /// When true the segment is one repeated section: UpdatePositions returns after auditing
        /// without moving items, and GetAllItemsReferencePoint reads only the first item.
        /// </summary>
        public bool useSingleSection = false;
        public string DefaultSectionTag = "DEFAULT";
        public int Positioning;


        public List<WallItemDx> ItemList = new List<WallItemDx>();
        public List<BracingLineDx> BraceLineList = new List<BracingLineDx>();

        /// <summary>
        /// Primary items are named from itemKeyManager. Secondary items of a multi-item section use
        /// itemSecondaryKeyManager only when the caller asks for alternate naming.
        /// </summary>
        public KeyManager itemKeyManager = new KeyManager();
        public KeyManager itemSecondaryKeyManager = new KeyManager();
        public ListManager itemListManager = new ListManager();

        public KeyManager braceLineKeyManager = new KeyManager();
        public ListManager braceLineListManager = new ListManager();



        public string ParentPerimeterTag = "FREE";
        /// <summary>
        /// Component use in this class: x is the run along the wall, used for item counts,
        /// GetEndPoint, segment-end placement and GetWidth. y is the thickness. z is the height
        /// passed to each item's SetFromSectionAndHeight and returned by GetLength.
        /// </summary>
        public Vertex Dimension = new Vertex(1,0.5,10);
        /// <summary>
        /// Key prefixes here are built from Tag as it stands during construction; AddItem later
        /// calls InitializePrefixes once to rebuild them from the Tag current at that time.
        /// </summary>
        public WallSegmentDx()
        {
            itemKeyManager.KeyPrefix = Tag + "ITEM_";
            itemKeyManager.NamePrefix = "Item ";

            itemSecondaryKeyManager.KeyPrefix = Tag + "SEC_";
            itemSecondaryKeyManager.NamePrefix = "Secondary ";

            itemKeyManager.SufixCounterDigits = 1;
        }

        bool PrefixesInitialized = false;
        /// <summary>
        /// Runs at most once through AddItem. The PrefixesInitialized flag stays set afterwards, so
        /// a later change of Tag does not rebuild the prefixes unless this is called directly.
        /// </summary>
        public void InitializePrefixes()
        {

            itemKeyManager.KeyPrefix = Tag + "_ITEM_";
            itemKeyManager.NamePrefix = "Item ";

            itemSecondaryKeyManager.KeyPrefix = Tag + "SEC_";
            itemSecondaryKeyManager.NamePrefix = "Secondary ";

            itemKeyManager.SufixCounterDigits = 1;
            PrefixesInitialized = true;

        }

        public List<WallItemDx> GetItemList()
        {
            return ListManager.CloneList<WallItemDx>(ItemList);
       
        }
        public void SetItemList()
        {
            
         
        }

        /// <summary>
        /// Changes only the name prefixes; the key prefixes derived from Tag are left as they are.
        /// </summary>
        public void SetPrefixes(string main, string secondary)
        {
            itemKeyManager.NamePrefix = main;
            itemSecondaryKeyManager.NamePrefix = secondary;
        }

        /// <summary>
        /// Moves the primary and secondary item counters independently, so numbering can continue
        /// from chosen values.
        /// </summary>
        public void SetNextItemValue(int main, int secondary)
        {
            itemKeyManager.SetNextIndex(main);
            itemSecondaryKeyManager.SetNextIndex(secondary);
        }

        /// <summary>
        /// Copies another segment's state into this one, with three flags deciding what is kept.
        /// Transform, Dimension, node tags and Positioning are copied in every case. The Transform
        /// and Dimension go through Copy and Clone instead of sharing the other segment's objects.
        /// </summary>
        public void UpdatePropertiesFrom(WallSegmentDx otherSegment, bool keepTag, bool keepItems, bool keepBraceLineList)
        {
            if (keepTag == false)
            {
                Tag = otherSegment.Tag;
                Name = otherSegment.Name;
            }

            Transform = otherSegment.Transform.Copy();
            Dimension = otherSegment.Dimension.Clone();
            StartNodeTag = otherSegment.StartNodeTag;
            EndNodeTag = otherSegment.EndNodeTag;
            Positioning = otherSegment.Positioning;

            // Brace lines are copied only when items are copied too, because that test sits inside
            // this branch. Of the counters, only the primary item counter and the brace-line
            // counter follow the other segment; the secondary counter is left unchanged.
            if (keepItems == false)
            {
                useSingleSection = otherSegment.useSingleSection;
                itemKeyManager.autoCounter = otherSegment.itemKeyManager.autoCounter;
                braceLineKeyManager.autoCounter = otherSegment.braceLineKeyManager.autoCounter;
                ItemList = ListManager.CloneList<WallItemDx>(otherSegment.ItemList);

                if (keepBraceLineList == false)
                {
                    BraceLineList = ListManager.CloneList<BracingLineDx>(otherSegment.BraceLineList);
                }
            }
        }



        public bool AddItem(WallItemDx wi, bool keepTag)
        {
            // Prefix setup runs before the null check, so even a call rejected for a null item
            // marks the prefixes as initialized.
            if (PrefixesInitialized == false)
            {
                InitializePrefixes();
            }

            if(wi==null)
            {
                return false;
            }

            // With keepTag true the item keeps its own name and tag, and nothing here checks that
            // tag against tags already in ItemList.
            if (keepTag==false)
            {
                itemKeyManager.SetNextNameAndTagTo(wi);
            }


            
            itemListManager.AddItem<WallItemDx>(ItemList, wi);

            return true;
        }


        /// <summary>
        /// Mirrors AddItem for brace lines but never touches the item prefixes. Names and tags come
        /// from braceLineKeyManager, whose prefixes this class never sets.
        /// </summary>
        public bool AddBraceLine(BracingLineDx bl, bool keepTag)
        {
            
            if (bl == null)
            {
                return false;
            }

            if (keepTag == false)
            {
                braceLineKeyManager.SetNextNameAndTagTo(bl);
            }

            braceLineListManager.AddItem(BraceLineList, bl);
            return true;
        }



        /// <summary>
        /// Replaces every item with a single item that points at the given section. The primary
        /// counter is reset first, so that item takes the first name and tag the counter hands out.
        /// </summary>
        public void SetSingleSection(string tag)
        {
            useSingleSection = true;
            DefaultSectionTag = tag;

            itemListManager.Reset<WallItemDx>(ItemList);
            
            itemKeyManager.ResetCounter();
            
            WallItemDx wi = new WallItemDx();
            wi.Tag = "WI_" + tag;
            wi.SectionTag = tag;

            itemKeyManager.SetNextNameAndTagTo(wi);
            itemListManager.AddItem<WallItemDx>(ItemList, wi);

            
        }

        public void SortItemListByPosition()
        {
            

            // List.Sort is not stable, so items with equal x may change their relative order.
            ItemList.Sort(delegate(WallItemDx p1, WallItemDx p2) { return p1.Transform.Position.x.CompareTo(p2.Transform.Position.x); });
            
            // The list manager is reset after the reorder so its tag and index lookups match the
            // new order.
            itemListManager.ResetCache(ItemList);
        
        }
        /// <summary>
        /// Clears the items and refills the segment with whole copies of one section along
        /// Dimension.x, left to right. With resetCounters false, the new items continue the
        /// numbering of earlier ones.
        /// </summary>
        public void AutoComplete(string tag, bool resetCounters, bool useAlternateNamingForSecondary)
        {
            useSingleSection = false;

            itemListManager.Reset(ItemList);
            
            if (resetCounters == true)
            {
                itemKeyManager.ResetCounter();
                itemSecondaryKeyManager.ResetCounter();
            }

            
            WallSectionDx ws = DeepExEntity.dbRef.GetWallSectionByTag(tag);
            double sectionLength = ws.DimensionNominal.x;
            

            // Only whole sections fit, and the remainder is dropped. For example, Dimension.x 10
            // and sectionLength 3 give count 3, with placements at xOffset, xOffset+3 and
            // xOffset+6. A zero section length would make the division meaningless, so the section
            // must have a positive nominal x.
            int count = (int)(Dimension.x / sectionLength);

            WallItemDx lastItem = null;
            bool isAlt = false;

            // Starting at minus the section's reference x puts that reference point on the segment
            // start, since GetAllItemsReferencePoint later adds the reference point back to item
            // positions.
            double xOffset = -ws.GetReferencePoint().x;

            if (ws.isItemsIndependent)
            {
                // For sections whose items are placed one by one, two overlapping copies of
                // section item 1 are added first. The main run is then shifted so it starts after
                // them.
                List<WallItemDx> firstItems = AddSectionItemsIndividualy(Vertex.Zero(), ws, ref lastItem, useAlternateNamingForSecondary, true);
                if (firstItems.Count > 1)
                {
                    WallItemDx mainItem = firstItems[1];
                    // mainItem sits at -xOverlap/2, so the offset is its width minus 1.5×xOverlap.
                    // For example, width 0.4 and overlap 0.1 give 0.4 - 0.15 = 0.25.
                    xOffset = mainItem.Dimension.x + (mainItem.Transform.Position.x * 3);
                }
            }


            for (int i = 0; i < count; i++)
            {
                // Spacing comes from the section's nominal length alone; each item's own width
                // does not affect where the next one starts.
                Vertex itemPos = new Vertex(i * sectionLength + xOffset, 0);

                if (ws.isItemsIndependent == true)
                {
                    //vertical wall or beam, not in a row , FREE positioning
                    lastItem = AddSectionItemsIndividualy(itemPos, ws, ref lastItem, useAlternateNamingForSecondary, false)[0];
                }
                else
                {
                    WallItemDx newItem = new WallItemDx();

                    newItem.SectionTag = tag;
                    newItem.Transform.Position = itemPos;

                   
                    newItem.SetFromSectionAndHeight(itemPos, ws, 0, false, Dimension.z);

                    // lastItem is null only for the first item of a non-independent run, which is
                    // then anchored to the segment start at xOffset.
                    if (lastItem == null)
                    {
                        newItem.isRelativeTo = dxTypes.wallItemPosition.RELATIVE_TO_SEGMENTSTART; //segment start
                        if (i == 0)
                        {
                            newItem.RelativePosition.x = xOffset;
                        }


                    }
                    else
                    {
                        //prev
                        newItem.isRelativeTo = dxTypes.wallItemPosition.RELATIVE_TO_PREVIOUS;
                        newItem.RelativeItemTag = lastItem.Tag;
                        // The stored x is the gap after the previous item's far edge. For example,
                        // positions 0 and 3 with a previous width of 3 store a gap of 0, and
                        // UpdatePositions later adds that width back.
                        newItem.RelativePosition = newItem.Transform.Position - lastItem.Transform.Position;
                        newItem.RelativePosition.x -= lastItem.Dimension.x;

                    }
                    newItem.isAlternate = isAlt;

                    lastItem = newItem;
                    AddItem(newItem, false);
                }
                // With an alternate form, isAlt flips on every placement, so items alternate
                // false, true, false…, starting from the first one.
                if (ws.hasAlternateForm == true) { isAlt = !isAlt; }
                
            }

        }

        /// <summary>
        /// Same fill as AutoComplete, but inset by edgeOffset at both ends, and it places one more
        /// item than the whole sections that fit in the inset length.
        /// </summary>
        public void AutoComplete_DK(string tag, bool resetCounters, bool useAlternateNamingForSecondary, double edgeOffset)
        {
            useSingleSection = false;

            itemListManager.Reset(ItemList);

            if (resetCounters == true)
            {
                itemKeyManager.ResetCounter();
                itemSecondaryKeyManager.ResetCounter();
            }


            WallSectionDx ws = DeepExEntity.dbRef.GetWallSectionByTag(tag);
            double sectionLength = ws.DimensionNominal.x;

            //Minus OFFSET
            int count = (int)((Dimension.x - 2*edgeOffset) / sectionLength);

            WallItemDx lastItem = null;
            bool isAlt = false;

            // For example, Dimension.x 10, edgeOffset 0.5 and sectionLength 3 give count =
            // floor(9/3) = 3. Four placements follow, at 0.5, 3.5, 6.5 and 9.5, each minus the
            // section's reference x.
            double firstItemPosInSegmentWall = -ws.GetReferencePoint().x + edgeOffset;

            if (ws.isItemsIndependent)
            {
                List<WallItemDx> firstItems = AddSectionItemsIndividualy(Vertex.Zero(), ws, ref lastItem, useAlternateNamingForSecondary, true);
                if (firstItems.Count > 1)
                {
                    WallItemDx mainItem = firstItems[1];
                    // On the independent path this value replaces the start computed above, so
                    // edgeOffset does not shift that run.
                    firstItemPosInSegmentWall = mainItem.Dimension.x + (mainItem.Transform.Position.x * 3);
                }
            }


            // The loop bound count + 1 is the extra placement described above; the last item may
            // reach past the inset end.
            for (int i = 0; i < count + 1; i++)
            {
                Vertex itemPos = new Vertex(i * sectionLength + firstItemPosInSegmentWall, 0);

                if (ws.isItemsIndependent == true)
                {
                    //vertical wall or beam, not in a row , FREE positioning
                    lastItem = AddSectionItemsIndividualy(itemPos, ws, ref lastItem, useAlternateNamingForSecondary, false)[0];
                }
                else
                {
                    WallItemDx newItem = new WallItemDx();

                    newItem.SectionTag = tag;
                    newItem.Transform.Position = itemPos;
                    newItem.SetFromSectionAndHeight(itemPos, ws, 0, false, Dimension.z);

                    if (lastItem == null)
                    {
                        newItem.isRelativeTo = dxTypes.wallItemPosition.RELATIVE_TO_SEGMENTSTART; //segment start
                        if (i == 0)
                        {
                            newItem.RelativePosition.x = firstItemPosInSegmentWall;
                        }
                    }
                    else
                    {
                        //prev
                        newItem.isRelativeTo = dxTypes.wallItemPosition.RELATIVE_TO_PREVIOUS;
                        newItem.RelativeItemTag = lastItem.Tag;
                        newItem.RelativePosition = newItem.Transform.Position - lastItem.Transform.Position;
                        newItem.RelativePosition.x -= lastItem.Dimension.x;

                    }
                    newItem.isAlternate = isAlt;

                    lastItem = newItem;
                    AddItem(newItem, false);
                }
                if (ws.hasAlternateForm == true) { isAlt = !isAlt; }

            }

          

        }

        /// <summary>
        /// Alternate naming draws secondary items from their own counter; otherwise they share the
        /// primary counter and so use up primary numbers.
        /// </summary>
        private void nameSecondaryItem(WallItemDx newItem, bool useAlternateNamingForSecondary)
        {
            
            
            
            if (useAlternateNamingForSecondary == true)
            {
                itemSecondaryKeyManager.SetNextNameAndTagTo(newItem);
            }
            else
            {
                itemKeyManager.SetNextNameAndTagTo(newItem);
            }
        }


        /// <summary>
        /// Adds items of section ws directly to ItemList and returns them in order. In first-item
        /// mode it adds only the overlap pair and sets lastItem to the second of the pair.
        /// Otherwise it adds one item per section item and sets lastItem to that group's primary.
        /// </summary>
        public List<WallItemDx> AddSectionItemsIndividualy(Vertex pos, WallSectionDx ws, ref WallItemDx lastItem, bool useAlternateNamingForSecondary, bool isFirstItem)
        {
            List<WallItemDx> newItems = new List<WallItemDx>() ;
            WallItemDx primaryItem = null;


            if(isFirstItem==true)
            {//add first 2 items for overlapping
                // Fewer than two section items means there is no item 1 to overlap, so an empty
                // list comes back and lastItem is unchanged.
                if (ws.GetWallItemsCount() < 2) { return newItems; }

                double xOverlap = ws.GetXOverlap(1);
                double width = ws.WallItems[1].GetTemplate().Dimension.x;
                
                WallItemDx item = new WallItemDx();
                item.SectionTag = ws.Tag;
                item.isRelativeTo = dxTypes.wallItemPosition.RELATIVE_TO_SEGMENTSTART;
                item.SetFromSectionAndHeight(Vertex.Zero(), ws, 1, true, Dimension.z);
                // The pair straddles the segment start. For example, xOverlap 0.1 and width 0.4
                // place the first at -0.35 and the second at -0.05, so the two overlap by half of
                // xOverlap on each side of -0.05.
                item.Transform.Position.x = (xOverlap / 2) - width;
                item.RelativePosition = item.Transform.Position.Clone();
                nameSecondaryItem(item, useAlternateNamingForSecondary);

                newItems.Add(item);
                itemListManager.AddItem<WallItemDx>(ItemList, item);

                WallItemDx item1 = new WallItemDx();
                item1.SectionTag = ws.Tag;
                item1.isRelativeTo = dxTypes.wallItemPosition.RELATIVE_TO_SEGMENTSTART;
                item1.SetFromSectionAndHeight(Vertex.Zero(), ws, 1, true, Dimension.z);
                item1.Transform.Position.x = -(xOverlap  / 2);
                item1.RelativePosition = item1.Transform.Position.Clone();
                nameSecondaryItem(item1, useAlternateNamingForSecondary);

                newItems.Add(item1);
                itemListManager.AddItem<WallItemDx>(ItemList, item1);

                // The next group's primary is linked to this second overlap item through lastItem.
                lastItem = item1;

            }
            else
            {
                for (int i = 0; i < ws.GetWallItemsCount(); i++)
                {
                    WallItemDx item = new WallItemDx();

                    item.SectionTag = ws.Tag;
                    // Only section item 0 counts as the primary and is always named from
                    // itemKeyManager; every later section item counts as secondary.
                    if (i == 0) 
                    {
                        primaryItem = item;
                        itemKeyManager.SetNextNameAndTagTo(item);

                    }
                    else
                        nameSecondaryItem(item, useAlternateNamingForSecondary);

                    item.Transform.Position = pos;

                    //overlap if needed
                    item.SetFromSectionAndHeight(pos, ws, i, true, Dimension.z);


                    // The primary links to the incoming lastItem, or to the segment start if there
                    // is none. Every later item in the group links to the primary, because of the
                    // reassignment at the end of each pass.
                    if (lastItem == null)
                    {
                        item.isRelativeTo = dxTypes.wallItemPosition.RELATIVE_TO_SEGMENTSTART; //segment start
                        item.RelativePosition = item.Transform.Position.Clone();
                    }
                    else
                    {
                        //prev
                        item.isRelativeTo = dxTypes.wallItemPosition.RELATIVE_TO_PREVIOUS;
                        item.RelativeItemTag = lastItem.Tag;
                        item.RelativePosition = item.Transform.Position - lastItem.Transform.Position;
                        item.RelativePosition.x -= lastItem.Dimension.x;

                    }
                    itemListManager.AddItem<WallItemDx>(ItemList , item);
                    newItems.Add(item);
                    // Setting lastItem to the primary after every item keeps each secondary
                    // relative to its own group's primary, not to the previous secondary.
                    lastItem = primaryItem;
                }
                lastItem = primaryItem;
            }
            return newItems;
        }

       

        /// <summary>
        /// Repairs broken links in place and returns how many repairs were made; 0 means nothing
        /// changed. Only items linked to another item are checked.
        /// </summary>
        public int AuditItems()
        {
            //return 0 if all items references are OK, else return number of issues

            int problemCount = 0;
            for (var i = 0; i < ItemList.Count; i++)
            {
                WallItemDx item = ItemList[i];

                if (item.isRelativeTo != dxTypes.wallItemPosition.RELATIVE_TO_SEGMENTSTART
                    && item.isRelativeTo != dxTypes.wallItemPosition.RELATIVE_TO_SEGMENTEND)
                {
                    // A missing reference turns the item into a segment-start item, keeping its
                    // current position as the relative offset so it stays where it is.
                    if (GetItemByTag(item.RelativeItemTag) == null)
                    {
                        //it does not exist fix to 0
                        item.RelativePosition = item.Transform.Position.Clone();
                        item.isRelativeTo = dxTypes.wallItemPosition.RELATIVE_TO_SEGMENTSTART;
                        problemCount++;
                    }
                 
                    // This check also runs only for linked items. An item that fails both checks
                    // adds 2 to the count.
                    if (item.GetWallSection() == null)
                    {
                        item.isDisabled = true;
                        problemCount++;
                    }

                }
            }
            return problemCount;
        }

        /// <summary>
        /// Recomputes every item position from its stored relative record. The audit first
        /// guarantees that each linked item's RelativeItemTag resolves, so refItem below is never
        /// null as long as ItemList does not change in between.
        /// </summary>
        public void UpdatePositions()
        { 
            AuditItems();
            if (useSingleSection == true) { return; }
            
            // Items are handled in list order, and each uses its reference's current position. A
            // reference that appears later in ItemList therefore contributes the position it had
            // before this pass.
            foreach (WallItemDx item in ItemList)
            {
                Vertex itemDim = item.GetDimensions();
                if (item.isRelativeTo == dxTypes.wallItemPosition.RELATIVE_TO_SEGMENTSTART)
                {
                    item.Transform.Position.x = item.RelativePosition.x;
                    item.Transform.Position.y = item.RelativePosition.y;
                    item.Transform.Position.z = item.RelativePosition.z;
                }
                else if (item.isRelativeTo == dxTypes.wallItemPosition.RELATIVE_TO_SEGMENTEND)
                {
                    // Measured back from the far end, to the item's far edge. For example, length
                    // 10, relative x 1 and item width 2 give x = 7.
                    item.Transform.Position.x = Dimension.x - item.RelativePosition.x - itemDim.x;
                    item.Transform.Position.y = item.RelativePosition.y;
                    item.Transform.Position.z = item.RelativePosition.z;
                }
                else
                {
                    //position relative to other item
                    WallItemDx refItem = GetItemByTag(item.RelativeItemTag);
                    
                    
                    Vertex refDim = refItem.GetDimensions();

                    // Each direction adds the relevant size after the stored offset. Previous and
                    // outside and over add the reference's width, thickness or height; next and
                    // inside and below subtract the item's own.
                    Vertex refPos = refItem.Transform.Position + item.RelativePosition;

                    if (item.isRelativeTo == dxTypes.wallItemPosition.RELATIVE_TO_PREVIOUS)
                    {
                        if (item.isManuallyModified ==true)//modified =  valid link
                        {
                            refPos.x += refDim.x;
                        }
                        else
                        {
                            refPos.x += refDim.x;
                        }
                    }
                    else if (item.isRelativeTo == dxTypes.wallItemPosition.RELATIVE_TO_NEXT)
                    {
                        refPos.x -= itemDim.x;

                    }
                    else if (item.isRelativeTo == dxTypes.wallItemPosition.RELATIVE_TO_OUTSIDE)
                    {
                        refPos.y += refDim.y;
                    }
                    else if (item.isRelativeTo == dxTypes.wallItemPosition.RELATIVE_TO_INSIDE)
                    {
                        refPos.y -= itemDim.y;
                    }
                    else if (item.isRelativeTo == dxTypes.wallItemPosition.RELATIVE_TO_OVER)
                    {
                        refPos.z += refDim.z;
                    }
                    else if (item.isRelativeTo == dxTypes.wallItemPosition.RELATIVE_TO_BELLOW)
                    {
                        refPos.z -= itemDim.z;
                    }


                    item.Transform.Position = refPos;

                }
            }
        }



        /// <summary>
        /// Rotates by 90 minus Rotation.x degrees, then adds the segment position. With Rotation.x
        /// at 90 there is no rotation, and local (2,0) maps to position + (2,0).
        /// </summary>
        public Vertex TransformLocalCoordsToWorld(Vertex ver)
        {
            
            Vertex newver = Vertex.RotateDeg2D(ver, 90 - Transform.Rotation.x);
            
            return Transform.Position + newver;

        }
        /// <summary>
        /// Exact inverse of TransformLocalCoordsToWorld: it subtracts the position, then rotates by
        /// the opposite angle.
        /// </summary>
        public Vertex TransformWorldCoordsToLocal(Vertex ver)
        {
            
            return Vertex.RotateDeg2D(ver - Transform.Position, Transform.Rotation.x-90);

        }
        /// <summary>
        /// Maps length to z and width to x, so GetLength and GetWidth return these two arguments
        /// respectively.
        /// </summary>
        public void SetWallDimensions(double length, double width, double thickness)
        {
            Dimension.x = width;
            Dimension.y = thickness;
            Dimension.z = length;

        }

        /// <summary>
        /// Here the run along the wall goes to x and the depth to z, which is the same layout the
        /// AutoComplete methods count along.
        /// </summary>
        public void SetupWallByNodeAndAzimuth(Vertex startPoint, double azimuth, double lengthAlongWall, double thickness, double depth)
        {
            Transform.Position = new Vertex(startPoint.x, startPoint.y, startPoint.z);
            Transform.Rotation = new ObjectRotation(azimuth,0,0);
            Dimension.x = lengthAlongWall;
            Dimension.y = thickness;
            Dimension.z = depth;
        }

        public void SetNodeTags(string startNodeTag, string endNodeTag)
        {
            StartNodeTag = startNodeTag;
            EndNodeTag = endNodeTag;

        }

        /// <summary>
        /// Returns one point per passing item, as item position plus its section's reference point.
        /// The result is not passed through TransformLocalCoordsToWorld. A null typeFilter skips
        /// the type test.
        /// </summary>
        public List<Vertex> GetAllItemsReferencePoint(List<int> typeFilter, bool filterByElevation, double elevation)
        {
            List<Vertex> vList = new List<Vertex>();
            if (useSingleSection == true)
            {
                if (ItemList.Count > 0)
                {
                    WallItemDx item = ItemList[0];

                    bool isOk = true;
                    if (typeFilter != null)
                    {
                        if (typeFilter.Contains(item.GetWallSection().WallType) != true)
                        {
                            isOk = false;
                        }
                    }

                    if (filterByElevation == true)
                    {
                        // The elevation test is strict: an item whose bottom or top lies exactly
                        // at the elevation is excluded.
                        if ((item.Transform.Position.z < elevation)
                            && (item.Transform.Position.z + item.GetDimensions().z > elevation)
                            )
                        { }
                        else
                        {
                            isOk = false;
                        }
                    }


                    Vertex refPoint = item.GetWallSection().GetReferencePoint();

                    if (isOk == true)
                    {
                        double secWidth = item.GetWallSection().GetItemsSizeX();
                        // In single-section mode, points are generated at the section's item pitch
                        // instead of from stored items. For example, Dimension.x 10 and pitch 3
                        // give three points, at 0, 3 and 6 plus the reference point.
                        int num = (int)(Dimension.x / secWidth);
                        for (int j = 0; j < num; j++)
                        {
                            Vertex pnt = new Vertex(j * secWidth, 0) + refPoint;

                            vList.Add(pnt);


                        }

                    }
                }
            }
            else
            {
                foreach (WallItemDx item in ItemList)
                {
                    bool isOk = true;
                    if (typeFilter != null)
                    {
                        if (typeFilter.Contains(item.GetWallSection().WallType) != true)
                        {
                            isOk = false;
                        }
                    }

                    if (filterByElevation == true)
                    {
                        if ((item.Transform.Position.z < elevation)
                            && (item.Transform.Position.z + item.GetDimensions().z > elevation)
                            )
                        { }
                        else
                        {
                            isOk = false;
                        }
                    }

                    Vertex refPoint = item.GetWallSection().GetReferencePoint();
                    if (isOk == true)
                    {

                        Vertex pnt = item.Transform.Position + refPoint;
                        vList.Add(pnt);

                    }

                }
            }
            return vList;

        }
        public int GetIndexOfItem(string tag)
        {
            return ListManager.GetTagIndex<WallItemDx>(ItemList, tag);
        }
        public WallItemDx GetItemByTag(string tag)
        {
            return (WallItemDx)itemListManager.GetItemByTag<WallItemDx>(ItemList, tag);
            
        }
        public WallItemDx GetItemByIndex(int index)
        {
            return (WallItemDx)itemListManager.GetItemByIndex<WallItemDx>(ItemList, index);
            
        }

        public List<WallItemDx> GetRelatedItemsByTag(string tag)
        {
            List<WallItemDx> vList = new List<WallItemDx>();
            foreach (WallItemDx item in ItemList)
            {
                // Matches on RelativeItemTag alone, so an item now anchored to the segment start
                // or end but still carrying the tag is returned too.
                if (item.RelativeItemTag == tag)
                {
                    vList.Add(item);
                }
            }
            return vList;
        }

        public Vertex GetStartPoint()
        {
            return Transform.Position;

        }
        public Vertex GetEndPoint()
        {
            // The start's x and y, the rotation converted to radians and Dimension.x go to
            // CoGo.ThemeliodesA. Its first two results become the end point's x and y.
            double[] res = CoGo.ThemeliodesA(
                                                 new double[] { Transform.Position.x, Transform.Position.y },
                                                 Util.DegToRad(Transform.Rotation.x),
                                                 Dimension.x);

            return new Vertex(res[0], res[1]);



        }
        public double GetLength()
        {
            // Height is z, not the run along the wall; that run is x and is what GetWidth returns.
            return Dimension.z;
        }
        public double GetWidth()
        {
            return Dimension.x;
        }
        public double GetThickness()
        {
            return Dimension.y;

        }

        public BracingLineDx GetBraceLineByTag(string tag)
        {
            return (BracingLineDx)braceLineListManager.GetItemByTag<BracingLineDx>(BraceLineList, tag);
            
        }
    }
}

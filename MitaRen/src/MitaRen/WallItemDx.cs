/*
 * Represents a placed wall item tied to a WallSectionDx by SectionTag and resolved through dbRef.
 * Negative Dimension components mean "use the section's nominal size", which GetDimensions fills
 * in. SingleTemplateIndex selects one item of the section, and a negative value means the whole
 * section. SetFromSectionAndHeight sets position, tag, size and index from a given section.
 */
using ValriLix;
using ValriLix.CadStructures;

namespace MitaRen
{
    public class WallItemDx : DeepExEntity
    {
        
        public int LocalIndex = -1;        
        public string SectionTag = "DEFAULT";        
        public bool useLocalDef = false;
        /// <summary>
        /// Negative components are placeholders that GetDimensions replaces with the section's
        /// DimensionNominal values.
        /// </summary>
        public Vertex Dimension = new Vertex(-1, -1, -1);        
        public bool isAlternate = false;
        public bool isLast = false;
        public int SingleTemplateIndex = -1;        
        public bool isManuallyModified = false;        
        public bool useAbsoluteElevation = false;
        public int isRelativeTo = dxTypes.wallItemPosition.RELATIVE_TO_SEGMENTSTART;        
        public Vertex InitialOffsetFromReference = new Vertex(0.0, 0.0, 0.0);        
        public bool isDisabled = false;        
        public string LayerTag = "MAIN";
        public string RelativeItemTag = "";
        public Vertex RelativePosition = new Vertex(0.0, 0.0, 0.0);
        
        public WallSectionDx GetWallSection()
        {
            return dbRef.GetWallSectionByTag(SectionTag);
        }

        /// <summary>
        /// Negatives are clamped to 0: -1 gives 0, and 2 gives 2.
        /// </summary>
        public int GetTemplateIndex()
        {
            if (SingleTemplateIndex < 0)
            {
                return 0;
            }
            else
            {
                return SingleTemplateIndex;
            }
        }


        /// <summary>
        /// Index 0 and negative indices both count as primary, and only 1 or more is secondary. So
        /// an item whose GetTemplateIndex returns 0 is not secondary either way.
        /// </summary>
        public bool isSecondary()
        {
            if (SingleTemplateIndex <= 0)
            {
                return false;
            }
            else
            {
                return true;
            }
        }
        
        /// <summary>
        /// With a negative itemIndex the item takes the section's whole nominal size, height is
        /// ignored and SingleTemplateIndex is left as it was. Otherwise itemIndex must lie within
        /// the section's items. The item then copies that template's size, replaces z with height
        /// and records the index.
        /// </summary>
        public void SetFromSectionAndHeight(Vertex insPnt, WallSectionDx section, int itemIndex, bool keepItemOffset, double height)
        {
            Transform.Position = insPnt.Clone();
            SectionTag = section.Tag;
            if (itemIndex < 0)
            {
                Dimension = section.DimensionNominal.Clone();
            }
            else 
            {
                WallSectionItemDx wItem = section.GetWallItem(itemIndex);
                if (keepItemOffset)
                {
                    // Adds the item's offset inside the section to the insertion point.
                    Transform.Position = Transform.Position + wItem.Transform.Position;
                }


                Dimension = wItem.GetTemplate().Dimension.Clone();
                Dimension.z = height;
                SingleTemplateIndex = itemIndex;
            
            }
            
            
        
        }


        public string GetSectionTag()
        {
            return this.SectionTag;
        }

        /// <summary>
        /// Works on a clone so the stored placeholders survive. For example, Dimension (-1, 0.6,
        /// -1) with nominal (3, 0.5, 10) returns (3, 0.6, 10). If the section tag does not resolve,
        /// negative values come back unchanged.
        /// </summary>
        public Vertex GetDimensions()
        {
            Vertex returnDim = Dimension.Clone();

            if (returnDim.x<0 || returnDim.y < 0 || returnDim.z < 0)
            {
                WallSectionDx secRef = GetWallSection();
                if (secRef!=null)
                {
                    if (returnDim.x < 0)
                    {
                        returnDim.x = secRef.DimensionNominal.x;
                    }
                    if (returnDim.y < 0)
                    {
                        returnDim.y = secRef.DimensionNominal.y;
                    }
                    if (returnDim.z < 0)
                    {
                        returnDim.z = secRef.DimensionNominal.z;
                    }
                }
            }
            
            
            return returnDim;
        }
    }
}

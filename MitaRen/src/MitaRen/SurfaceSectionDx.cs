/*
 * Describes a cross-section by name and tag, left and right wall depths, and a list of surface
 * lines. Each line is a 3D polyline with start and end cap flags, plus integer category and
 * positioning codes.
 */
using System.Collections.Generic;
using ValriLix;
using ValriLix.CadStructures;

namespace MitaRen
{  
    public class SurfaceSectionDx
    {
        
        public string Name = " ";
        public string Tag = " ";
        public double WallDepthLeft = 0.0;
        public double WallDepthRight = 0.0;
        public List<SurfaceSectionItemDx> SectionItems = new List<SurfaceSectionItemDx>();

        public SurfaceSectionItemDx GetSoilAsSingleSurface()
        {
            foreach (SurfaceSectionItemDx lItem in SectionItems)
            {
                switch (lItem.SurfaceCategory)
                {
                    case 0:
                        if (lItem.Positioning != 0 && lItem.Positioning != 1)
                        {
                        
                        }
                        break;
                    
                
                }
            
            
            }
            return null;
        
        }

        /// <summary>
        /// One surface line of the section. CapStart and CapEnd default to true, and
        /// SurfaceCategory and Positioning default to 0.
        /// </summary>
        public class SurfaceSectionItemDx
        {
            public string Tag;
            public Polyline3D SurfaceLine = new Polyline3D();
            public bool CapStart = true;
            public bool CapEnd = true;
            public int SurfaceCategory = 0;
            public int Positioning = 0;
        }
        
        
    
    }
}

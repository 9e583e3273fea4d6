using System.Collections.Generic;
using static MitaRen.DeepExProject;

namespace MitaRen
{
    public partial class DeepExRefTypeDatabase
    {
        public List<HydraulicSectionDx> HydraulicSectionList = new List<HydraulicSectionDx>();

        /// <summary>
        /// A duplicate tag throws and leaves the list unchanged.
        /// </summary>
        public void AddHydraulicSection(HydraulicSectionDx hs)
        {
            if (GetHydraulicSectionByTag(hs.Tag) != null) throw new DuplicateDefinitionException("Duplicate Hydraulic Section Definition");
            HydraulicSectionList.Add(hs);
        }

        /// <summary>
        /// Searches the list itself, so it works straight after loading. Null for an unknown tag.
        /// </summary>
        public HydraulicSectionDx GetHydraulicSectionByTag(string tag)
        {
            return HydraulicSectionList.Find(h => h.Tag == tag);
        }
    }
}

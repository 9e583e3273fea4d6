/*
 * Keeps the project's shared reference definitions, each kind in a public list paired with a
 * private dictionary keyed by Tag: beam sections, wale sections, wall templates, wall sections,
 * nodes, borings, surfaces and surface sections. The list keeps insertion order and is what
 * outside code reads. The dictionary gives lookup by tag and is where duplicates are caught. The
 * Add and Remove methods change both collections of a pair together. Code that writes to a public
 * list directly must call RegenerateDictionaries before lookups, removals or duplicate checks can
 * see the change.
 */
using System.Collections.Generic;
using static MitaRen.DeepExProject;


namespace MitaRen
{
    public partial class DeepExRefTypeDatabase
    {
        #region data members

        
        /// <summary>
        /// Settings object created with the database; none of the reset methods below replace or
        /// change it.
        /// </summary>
        public DeepExGlobalSettings GlobalSettings=new DeepExGlobalSettings();

        /// <summary>
        /// Public so callers can read and write them, but every list has a private dictionary twin
        /// below that only the methods of this class keep in step with it.
        /// </summary>
        public List<BeamSectionDx>    BeamSectionList    = new List<BeamSectionDx>();
        public List<WaleSectionDx>    WaleSectionList    = new List<WaleSectionDx>();
        public List<WallTemplateDx>   WallTemplateList   = new List<WallTemplateDx>();
        public List<WallSectionDx>    WallSectionList    = new List<WallSectionDx>();
        public List<NodeDx>           NodesList          = new List<NodeDx>();
        public List<BoringDx>         BoringsList        = new List<BoringDx>();
        public List<SurfaceSectionDx> SurfaceSectionList = new List<SurfaceSectionDx>();
        public List<SurfaceDx>        SurfaceList        = new List<SurfaceDx>();
        /// <summary>
        /// Not a tag-keyed collection, so Reset and RegenerateDictionaries leave it unchanged.
        /// </summary>
        public ExtendsDx              ProjectExtends     =new ExtendsDx();

        /// <summary>
        /// Tag-to-item indexes over the lists above, giving constant-time lookup and the duplicate
        /// test used by each Add method.
        /// </summary>
        Dictionary<string, BeamSectionDx>    DictBeamSection    = new Dictionary<string, BeamSectionDx>();
        Dictionary<string, WaleSectionDx>    DictWaleSection    = new Dictionary<string, WaleSectionDx>();
        Dictionary<string, WallTemplateDx>   DictWallTemplate   = new Dictionary<string, WallTemplateDx>();
        Dictionary<string, WallSectionDx>    DictWallSection    = new Dictionary<string, WallSectionDx>();
        Dictionary<string, NodeDx>           DictNodes          = new Dictionary<string, NodeDx>();
        Dictionary<string, BoringDx>         DictBorings        = new Dictionary<string, BoringDx>();
        Dictionary<string, SurfaceSectionDx> DictSurfaceSection = new Dictionary<string, SurfaceSectionDx>();
        Dictionary<string, SurfaceDx>        DictSurface        = new Dictionary<string, SurfaceDx>();

        #endregion

        #region Reset/Regeneration methods
        /// <summary>
        /// Empties every list and dictionary pair; GlobalSettings and ProjectExtends keep their
        /// current values.
        /// </summary>
        public void Reset()
        {
            DictBeamSection.Clear();
            DictWaleSection.Clear();
            DictWallTemplate.Clear();
            DictWallSection.Clear();
            DictNodes.Clear();
            DictBorings.Clear();
            DictSurfaceSection.Clear();
            DictSurface.Clear();

            BeamSectionList.Clear();
            WaleSectionList.Clear();
            WallTemplateList.Clear();
            WallSectionList.Clear();
            NodesList.Clear();
            BoringsList.Clear();
            SurfaceSectionList.Clear();
            SurfaceList.Clear();
        }

        /// <summary>
        /// Each partial reset clears one list and its own dictionary together, so a later Add or
        /// lookup never finds an item the list no longer holds.
        /// </summary>
        public void ResetBeamSections()
        {
            DictBeamSection.Clear();
            BeamSectionList.Clear();
        }

        public void ResetNodes()
        {
            DictNodes.Clear();
            NodesList.Clear();
        }

        public void ResetSurfaces()
        {
            DictSurface.Clear();
            SurfaceList.Clear();
        }

        /// <summary>
        /// Templates and sections are cleared as one step; wale sections, nodes and the other kinds
        /// are kept.
        /// </summary>
        public void ClearWallDefinitions()
        {
            DictWallTemplate.Clear();
            DictWallSection.Clear();

            WallTemplateList.Clear();
            WallSectionList.Clear();
        }

        /// <summary>
        /// Rebuilds every dictionary from the current lists. All dictionaries are cleared first,
        /// and then each list is walked in order. If two items in one list share a tag,
        /// Dictionary.Add throws ArgumentException. That dictionary stays partly filled and the
        /// ones after it stay empty. A null tag throws as well.
        /// </summary>
        public void RegenerateDictionaries()
        {
            DictBeamSection.Clear();
            DictWaleSection.Clear();
            DictWallTemplate.Clear();
            DictWallSection.Clear();
            DictNodes.Clear();
            DictBorings.Clear();
            DictSurfaceSection.Clear();
            DictSurface.Clear();

            foreach (var bs in BeamSectionList)
            {
                DictBeamSection.Add(bs.Tag, bs);
            }

            foreach (var ws in WaleSectionList)
            {
                DictWaleSection.Add(ws.Tag, ws);
            }

            foreach (var wt in WallTemplateList)
            {
                DictWallTemplate.Add(wt.Tag, wt);
            }

            foreach (var ws in WallSectionList)
            {
                DictWallSection.Add(ws.Tag, ws);
            }

            foreach (var nd in NodesList)
            {
                DictNodes.Add(nd.Tag, nd);
            }

            foreach (var br in BoringsList)
            {
                DictBorings.Add(br.Tag, br);
            }

            foreach (var sf in SurfaceList)
            {
                DictSurface.Add(sf.Tag, sf);
            }

            foreach (var ss in SurfaceSectionList)
            {
                DictSurfaceSection.Add(ss.Tag, ss);
            }
        }
        #endregion

        #region Add methods
        /// <summary>
        /// Replaces the beam section with the same tag, or just adds it when none exists, since
        /// removing an unknown tag does nothing. The new item goes to the end of BeamSectionList,
        /// so its position in the list can change.
        /// </summary>
        public void UpdateBeamSection(BeamSectionDx bs)
        {
            RemoveBeamSection(bs.Tag);
            AddBeamSection(bs);
        }

        /// <summary>
        /// The duplicate test comes before either collection is touched, so a rejected section
        /// leaves list and dictionary as they were. Every Add method below follows the same order.
        /// </summary>
        public void AddBeamSection(BeamSectionDx bs)
        {
            if (DictBeamSection.ContainsKey(bs.Tag))
            {
                throw (new DuplicateDefinitionException("Duplicate Beam Section Definition"));
            }
            BeamSectionList.Add(bs);
            DictBeamSection.Add(bs.Tag, bs);
        }

        public void AddWaleSection(WaleSectionDx ws)
        {
            if (DictWaleSection.ContainsKey(ws.Tag))
            {
                throw (new DuplicateDefinitionException("Duplicate Wale Section Definition"));
            }

            WaleSectionList.Add(ws);
            DictWaleSection.Add(ws.Tag, ws);
        }

        public void AddWallTemplate(WallTemplateDx ws)
        {
            if (DictWallTemplate.ContainsKey(ws.Tag))
            {
                throw (new DuplicateDefinitionException("Duplicate Wall Template Definition"));
            }

            WallTemplateList.Add(ws);
            DictWallTemplate.Add(ws.Tag, ws);
        }


        public void AddWallSection(WallSectionDx ws)
        {
            if (DictWallSection.ContainsKey(ws.Tag))
            {
                throw (new DuplicateDefinitionException("Duplicate Wall Section Definition"));
            }

            WallSectionList.Add(ws);
            DictWallSection.Add(ws.Tag, ws);
        }


        public void AddNode(NodeDx nd)
        {
            if (DictNodes.ContainsKey(nd.Tag))
            {
                throw (new DuplicateDefinitionException("Duplicate Node Definition"));
            }

            NodesList.Add(nd);
            DictNodes.Add(nd.Tag, nd);
        }

        public void AddBoring(BoringDx br)
        {
            if (DictBorings.ContainsKey(br.Tag))
            {
                throw (new DuplicateDefinitionException("Duplicate Boring Definition"));
            }

            BoringsList.Add(br);
            DictBorings.Add(br.Tag, br);
        }

        public void AddSurface(SurfaceDx ns)
        {
            if (DictSurface.ContainsKey(ns.Tag))
            {
                throw (new DuplicateDefinitionException("Duplicate Surface Definition"));
            }
                
            SurfaceList.Add(ns);
            DictSurface.Add(ns.Tag, ns);
        }

        public void AddSurfaceSection(SurfaceSectionDx nss)
        {
            if (DictSurfaceSection.ContainsKey(nss.Tag))
            {
                throw (new DuplicateDefinitionException("Duplicate Surface Section Definition"));
            }

            SurfaceSectionList.Add(nss);
            DictSurfaceSection.Add(nss.Tag, nss);
        }

        #endregion

        #region Remove methods
        /// <summary>
        /// Each Remove method hands its own list and dictionary pair to removeFromDb; an unknown
        /// tag is ignored.
        /// </summary>
        public void RemoveBeamSection(string tag)
        {
            removeFromDb(tag, BeamSectionList, DictBeamSection);
        }

        public void RemoveWaleSection(string tag)
        {
            removeFromDb(tag, WaleSectionList, DictWaleSection);
        }

        public void RemoveWallTemplate(string tag)
        {
            removeFromDb(tag, WallTemplateList, DictWallTemplate);
        }

        public void RemoveWallSection(string tag)
        {
            removeFromDb(tag, WallSectionList, DictWallSection);
        }

        public void RemoveNode(string tag)
        {
            removeFromDb(tag, NodesList, DictNodes);
        }

        public void RemoveBoring(string tag)
        {
            removeFromDb(tag, BoringsList, DictBorings);
        }

        public void RemoveSurface(string tag)
        {
            removeFromDb(tag, SurfaceList, DictSurface);
        }

        public void RemoveSurfaceSection(string tag)
        {
            removeFromDb(tag, SurfaceSectionList, DictSurfaceSection);
        }

        #endregion

        #region Getter methods
        /// <summary>
        /// The getters return null for a tag with no entry instead of throwing, so callers must
        /// check the result.
        /// </summary>
        public BeamSectionDx GetBeamSectionByTag(string tag)
        {
            if(DictBeamSection.ContainsKey(tag))
            {
                return DictBeamSection[tag];
            }
            return null;
        }

        public WaleSectionDx GetWaleSectionByTag(string tag)
        {
            if (DictWaleSection.ContainsKey(tag))
            {
                return DictWaleSection[tag];
            }
            return null;
        }

        public WallTemplateDx GetWallTemplateByTag(string tag)
        {
            if (DictWallTemplate.ContainsKey(tag))
            {
                return DictWallTemplate[tag];
            }
            return null;
        }
        public WallSectionDx GetWallSectionByTag(string tag)
        {
            if (DictWallSection.ContainsKey(tag))
            {
                return DictWallSection[tag];
            }
            return null;
        }

        public NodeDx GetNodeByTag(string tag)
        {
            if(DictNodes.ContainsKey(tag))
            {
                return DictNodes[tag];
            }
            return null;
        }

        public BoringDx GetBoringByTag(string tag)
        {
            if (DictBorings.ContainsKey(tag))
            {
                return DictBorings[tag];
            }
            return null;
        }

        public SurfaceDx GetSurfaceByTag(string tag)
        {
            if (DictSurface.ContainsKey(tag))
            {
                return DictSurface[tag];
            }
            return null;
        }

        public SurfaceSectionDx GetSurfaceSectionByTag(string tag)
        {
            if (DictSurfaceSection.ContainsKey(tag))
            {
                return DictSurfaceSection[tag];
            }
            return null;
        }

        /// <summary>
        /// Looks up by position in WallSectionList, which follows insertion order and shifts after
        /// removals or updates.
        /// </summary>
        public WallSectionDx GetWallSectionByIndex(int index)
        {       
            ListManager lm = new ListManager();
            return (WallSectionDx)lm.GetItemByIndex<WallSectionDx>(WallSectionList, index);
        }
        
        /// <summary>
        /// Gives the position of a tag in the list, so it matches the index accepted by
        /// GetWallSectionByIndex.
        /// </summary>
        public int GetWallSectionIndexByTag(string tag)
        {
            return ListManager.GetTagIndex(WallSectionList, tag);
        }
        #endregion

        #region Utility private methods
        /// <summary>
        /// The dictionary entry is used to find the exact item, and then it is taken out of both
        /// collections. List.Remove drops only the first element equal to it. When the tag is
        /// absent, neither collection changes.
        /// </summary>
        private static void removeFromDb<T>(string tag, List<T> dbList, Dictionary<string, T> dbDict)
        {   
            if (dbDict.ContainsKey(tag))
            {
                T item = dbDict[tag];
                dbList.Remove(item);
                dbDict.Remove(tag);
                item = default (T);
            }
        }
        #endregion
    }
}

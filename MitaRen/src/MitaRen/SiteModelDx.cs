/*
 * Holds one site model: wall perimeters, supports, wales, footings, buildings, bearing plate types
 * and an ordered list of construction stages. Items live in this model's lists, while each stage
 * keeps only the tags of the items active in it. Activation goes through the
 * Set...ActiveStagesByIndex methods, which address stages by their position in StagesList. Tag
 * lookups here scan the lists and return null when nothing matches. Wale beam geometry is worked
 * out from neighbouring wales, which are found through each wale's start and end connection tags.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using static MitaRen.DeepExProject;
using ValriLix;

namespace MitaRen
{
    public partial class SiteModelDx
    {
        #region public statics
        /// <summary>
        /// Static, so the one reference is shared by every model instance rather than held per
        /// model.
        /// </summary>
        public static DeepExRefTypeDatabase dbRef;
        #endregion

        #region General data members

        public string     Name                        = "Default Model";
        public string     Tag                         = "DEFAULT";

        //old vs new beam behavior - 2d vs 3d
        public bool                  isLegacy2DSection     = true;

        /// <summary>
        /// Placement of the model as a whole; individual elements carry their own transforms.
        /// </summary>
        public TransformDx           Transform             = new TransformDx();
    
        /// <summary>
        /// No dictionaries back these lists, so each Get... method below walks its list in order
        /// and returns the first tag match.
        /// </summary>
        public List<WallPerimeterDx> WallPerimeterList     = new List<WallPerimeterDx>();
        public List<SupportDx>       SupportsList         = new List<SupportDx>();
        public List<StageDx>         StagesList           = new List<StageDx>();
        public List<WaleSegmentDx> WalesList = new List<WaleSegmentDx>();
        public List<FootingsDx>      FootingsList         = new List<FootingsDx>();
        public List<BuildingDx> BuildingsList = new List<BuildingDx>();
        public List<BearingPlateDX>      BearingPlateTypeList         = new List<BearingPlateDX>();
        /// <summary>
        /// Instances kept for RemoveItemByTag calls on the matching lists; the index lookups use
        /// the static ListManager.GetTagIndex instead.
        /// </summary>
        public ListManager BearingPlateListManager = new ListManager();

        public ListManager footingListManager = new ListManager();
        public ListManager buildingListManager = new ListManager();


        public TransformDx          InitialPositionMR=new TransformDx();
        /// <summary>
        /// Starts at -1, meaning no stage is current; CreateNewStage and ResetStages are the only
        /// methods here that change it.
        /// </summary>
        public int CurrentStageIndex= -1;
        #endregion
        /// <summary>
        /// Returns -1 when there are no stages, the same value CurrentStageIndex holds after
        /// ResetStages.
        /// </summary>
        public int MaxStageIndex()
        {
            return this.StagesList.Count-1;
        }

        /// <summary>
        /// A repeated tag throws DuplicateDefinitionException and the list is left unchanged.
        /// </summary>
        public void AddWallPerimeter(WallPerimeterDx wp)
        {
            if (this.GetWallPerimeter(wp.Tag) == null)
            {
                this.WallPerimeterList.Add(wp);
            }
            else { throw (new DuplicateDefinitionException("Duplicate Wall Perimeter Definition")); }
        }

        public WallPerimeterDx GetWallPerimeter(string tag)
        {
            foreach (var wp in this.WallPerimeterList)
            {
                if (wp.Tag == tag) { return wp; }
            }
            return null;
        }

        /// <summary>
        /// Looks up by list position, so the index follows the order in which perimeters were
        /// added.
        /// </summary>
        public WallPerimeterDx GetWallPerimeterByIndex(int index)
        {
            ListManager lm = new ListManager();
            return (WallPerimeterDx)lm.GetItemByIndex<WallPerimeterDx>(this.WallPerimeterList, index);
        }

        /// <summary>
        /// Empties only each stage's surface tag list; surface section tags and the database
        /// entries stay.
        /// </summary>
        public void ClearAllSurfaces()
        {
            foreach(var stg in StagesList)
            {
                stg.ClearSurfaces();
            }
        }

        public int GetWallPerimeterIndexByTag(string tag)
        {
            return ListManager.GetTagIndex(this.WallPerimeterList, tag);
        }

        /// <summary>
        /// Searches the perimeters in list order and returns the first segment with the tag, so a
        /// tag repeated in a later perimeter is never reached.
        /// </summary>
        public WallSegmentDx FindSegmentByTag(string tag)
        {
            foreach (var wp in this.WallPerimeterList)
            {
                WallSegmentDx ws = wp.GetWallSegmentByTag(tag);
                if (ws != null) { return ws; }

            }
            return null;
        }

        public WallPerimeterDx FindWallPerimeterContainingSegmentByTag(string tag)
        {
            foreach (var wp in this.WallPerimeterList)
            {
                if (wp.GetWallSegmentByTag(tag) != null) { return wp; }
            }
            return null;
        }

        /// <summary>
        /// Remove the wall segment with the passed tag independent of the WP in which it might be.
        /// </summary>
        /// <param name="tag"></param>
        /// <returns>The tag of the WallPerimeter containing the segment if the segment has been 
        /// found and removed - null if not.</returns>
        public string RemoveSegmentByTag(string tag)
        {
            // Stops at the first perimeter that reports a removal, so a segment with the same tag
            // in a later perimeter stays.
            foreach (var wp in this.WallPerimeterList)
            {
                if (wp.RemoveSegmentByTag(tag))
                {
                    return wp.Tag; //WallPerimeter is found and the segment removed - return the WP Tag;
                }
            }
            return null;
        }

        /// <summary>
        /// A tag with no wale gives null, which the connection helpers below pass straight back.
        /// </summary>
        public WaleSegmentDx GetWaleSegmentByTag(string tag)
        {
            ListManager lm = new ListManager();
            return (WaleSegmentDx)lm.GetItemByTag(WalesList, tag);
        }

        public WaleSegmentDx GetWaleConnectedAtStart(WaleSegmentDx w)
        {
            return GetWaleSegmentByTag(w.ConnectionTagStart);
        }

        public WaleSegmentDx GetWaleConnectedAtEnd(WaleSegmentDx w)
        {
            return GetWaleSegmentByTag(w.ConnectionTagEnd);
        }

        /// <summary>
        /// Returns the rotation difference plus 180, brought into 0 to 360. For example, rotations
        /// 90 and 0 give 270. Two wales with equal rotation give 180, the same value returned when
        /// there is no wale at the end.
        /// </summary>
        public double GetWaleAngleToNext(WaleSegmentDx w)
        {
            WaleSegmentDx wNext = GetWaleConnectedAtEnd(w);

            if (wNext == null)
            {
                return 180.0;
            }

            return Utilities.Calculations.NormalizeAngle0to360(w.Transform.Rotation.x - wNext.Transform.Rotation.x+180);
        }

        /// <summary>
        /// Mirrors GetWaleAngleToNext with the previous wale taken first in the difference. A
        /// missing previous wale gives 180.
        /// </summary>
        public double GetWaleAngleFromPrevious(WaleSegmentDx w)
        {
            WaleSegmentDx wPrevious = GetWaleConnectedAtStart(w);

            if (wPrevious == null)
            {
                return 180.0;
            }

            return Utilities.Calculations.NormalizeAngle0to360(wPrevious.Transform.Rotation.x - w.Transform.Rotation.x + 180);
        }

        /// <summary>
        /// Builds a beam for a straight wale only; other wale types get null. Each end is cut back
        /// by the sine of its horizontal angle times half the wale depth (Dimension.z). When that
        /// end joins another wale, the end is cut back further by the neighbour's depth divided by
        /// the cosine of the angle. Example: angle 30 (sine 0.5, cosine 0.866) and depth 0.6 at
        /// both ends give 0.15 plus 0.693, about 0.843 per end. A length 10 then gives a beam of
        /// about 8.314.
        /// </summary>
        public BeamTypeDx GenerateWaleBeam(WaleSegmentDx wale)
        {
            if (wale.Type == (int)WaleSegmentType.straight)
            {
                BeamTypeDx b = new BeamTypeDx();

                b.SectionTag = wale.WaleSectionTag;
                double offFromCorner1 = Math.Sin(Util.DegToRad(wale.AngleStartHor)) * wale.Dimension.z / 2.0;
                double offFromCorner2 = Math.Sin(Util.DegToRad(wale.AngleEndHor)) * wale.Dimension.z / 2.0;
                // A connection tag that finds no wale adds nothing, so only the sine offset
                // applies at that end.
                if (wale.ConnectionTypeStart == (int)WaleConnectionType.typeWale)
                {
                    WaleSegmentDx w2 = GetWaleConnectedAtStart(wale);
                    if (w2 != null)
                    {
                        offFromCorner1 += w2.Dimension.z / Math.Cos(Util.DegToRad(wale.AngleStartHor));
                    }
                }

                if (wale.ConnectionTypeEnd == (int)WaleConnectionType.typeWale)
                {
                    WaleSegmentDx w2 = GetWaleConnectedAtEnd(wale);
                    if (w2 != null)
                    {
                        offFromCorner2 += w2.Dimension.z / Math.Cos(Util.DegToRad(wale.AngleEndHor));
                    }
                }
                // The beam starts from a new transform and is moved up by half the depth and along
                // by the start offset, so it begins where the start cut-back ends.
                b.Transform.Position.y = b.Transform.Position.y + wale.Dimension.z / 2.0;
                b.Transform.Position.x = b.Transform.Position.x + offFromCorner1;
                // Taking both offsets from the wale length keeps the far end at the end cut-back.
                b.Length = wale.Dimension.x - offFromCorner1 - offFromCorner2;
                return b;
            }
            return null;
        }

        /// <summary>
        /// Sets the end angle to 180 minus the angle to the next wale. With no next wale, or one at
        /// the same rotation, AngleEndHor becomes 0.
        /// </summary>
        public void UpdateWaleConnections(WaleSegmentDx w)
        {
            w.AngleEndHor = 180.0 - GetWaleAngleToNext(w);
        }

        public void UpdateWalePerimeterAngles()
        {

        }

        /// <summary>
        /// AddStage may throw on a duplicate tag before CurrentStageIndex is assigned, so a
        /// rejected stage leaves the current index where it was.
        /// </summary>
        public StageDx CreateNewStage(string tag, string name)
        {
            StageDx stg = new StageDx() { Tag = tag, Name = name };
            this.AddStage(stg);
            this.CurrentStageIndex = this.StagesList.Count - 1;
            return stg;
        }

        public void AddStage(StageDx stg)
        {
            if (this.GetStageByTag(stg.Tag) == null)
            {
                this.StagesList.Add(stg);
            }
            else
            {
                throw (new DuplicateDefinitionException("Duplicate Stage Definition"));
            }
        }

        /// <summary>
        /// Unlike the other Add methods, AddSupport and AddWale append without a tag check.
        /// </summary>
        public void AddSupport(SupportDx newSupport)
        {
            SupportsList.Add(newSupport);
        }

        public void AddWale(WaleSegmentDx newWale)
        {
            WalesList.Add(newWale);
        }

        /// <summary>
        /// Indices at or beyond the stage count are skipped without error. Negative indices are not
        /// filtered and reach the list indexer, which throws ArgumentOutOfRangeException. Repeating
        /// an index has no extra effect, because the stage ignores a tag it already holds. The
        /// three methods below work the same way for wales, footings and buildings.
        /// </summary>
        public void SetSupportActiveStagesByIndex(SupportDx support, List<int> indexList)
        {
            foreach (int id in indexList)
            {
                if (id < StagesList.Count)
                {
                    StagesList[id].SetSupportActive(support.Tag);
                }
            }
        }

        public void SetWaleActiveStagesByIndex(WaleSegmentDx wale, List<int> indexList)
        {
            foreach (int id in indexList)
            {
                if (id < StagesList.Count)
                {
                    StagesList[id].SetWaleActive(wale.Tag);
                }
            }
        }

        public void SetFootingActiveStagesByIndex(FootingsDx foots, List<int> indexList)
        {
            foreach (int id in indexList)
            {
                if (id < StagesList.Count)
                {
                    StagesList[id].SetFootingActive(foots.Tag);
                }
            }
        }

        public void SetBuildingActiveStagesByIndex(BuildingDx build, List<int> indexList)
        {
            foreach (int id in indexList)
            {
                if (id < StagesList.Count)
                {
                    StagesList[id].SetBuildingActive(build.Tag);
                }
            }
        }

        #region Resetters
        /// <summary>
        /// Clears perimeters, supports and stages only. Wales, footings, buildings and bearing
        /// plate types stay until their own reset methods are called.
        /// </summary>
        public void ResetModel()
        {
            ResetWallPerimeters();
            ResetSupports();
            ResetStages();
        }

        public void ResetWallPerimeters()
        {
            WallPerimeterList.Clear();
        }

        public void ResetSupports()
        {
            SupportsList.Clear();
        }

        public void ResetWales()
        {
            WalesList.Clear();
        }

        /// <summary>
        /// CurrentStageIndex goes back to -1 along with the list, so it never points past an empty
        /// stage list.
        /// </summary>
        public void ResetStages()
        {
            StagesList.Clear();
            CurrentStageIndex = -1;
        }

        public void ResetFootings()
        {
            FootingsList.Clear();
        }
        public void ResetBuildings()
        {
            BuildingsList.Clear();
        }

        public void ResetBearingPlateTypes()
        {
            BearingPlateTypeList.Clear();
        }
        #endregion

        /// <summary>
        /// Returns the position of the earliest stage that lists the support as active, or -1 if no
        /// stage does.
        /// </summary>
        public int SupportFirstActivationStageIndex(string tag)
        {
            for (int i = 0; i < StagesList.Count; i++)
            {
                if (this.StagesList[i].isSupportActiveInStage(tag))
                {
                    return i;
                }
            }
            return -1;
        }

        /// <summary>
        /// An index at or past the end returns null. A negative index is passed to the list
        /// indexer, which throws.
        /// </summary>
        public StageDx GetStageByIndex(int index)
        {
            if (index < this.StagesList.Count)
            {
                return StagesList[index];
            }
            return null;
        }

        public StageDx GetStageByTag(string tag)
        {
            foreach (var stg in StagesList)
            {
                if (stg.Tag == tag) { return stg; }
            }
            return null;
        }

        public FootingsDx GetFooting(string tag)
        {
            foreach (var bw in this.FootingsList)
            {
                if (bw.Tag == tag) { return bw; }
            }
            return null;
        }

        public void AddFooting(FootingsDx wp)
        {
            if (this.GetFooting(wp.Tag) == null)
            {
                this.FootingsList.Add(wp);
            }
            else { throw (new DuplicateDefinitionException("Duplicate Footing Definition")); }
        }

        public Boolean RemoveFootingByTag(string tag)
        {
            return this.footingListManager.RemoveItemByTag(this.FootingsList, tag);
        }

        public int GetFootingIndexByTag(string tag)
        {
            return ListManager.GetTagIndex(this.FootingsList, tag);
        }

        /// <summary>
        /// Tests for a duplicate through the index lookup, relying on -1 meaning no match, where
        /// the other Add methods compare a Get... result with null.
        /// </summary>
        public void AddBuilding(BuildingDx wp)
        {
            if (this.GetBuildingIndexByTag(wp.Tag) == -1)
            {
                this.BuildingsList.Add(wp);
            }
            else { throw (new DuplicateDefinitionException("Duplicate Building Definition")); }
        }

        /// <summary>
        /// The removal itself and its Boolean result come from the shared ListManager instance for
        /// buildings.
        /// </summary>
        public Boolean RemoveBuildingByTag(string tag)
        {
            return this.buildingListManager.RemoveItemByTag(this.BuildingsList, tag);
        }

        public int GetBuildingIndexByTag(string tag)
        {
            return ListManager.GetTagIndex(this.BuildingsList, tag);
        }

        public BearingPlateDX GetBearingPlateType(string tag)
        {
            foreach (var bw in this.BearingPlateTypeList)
            {
                if (bw.Tag == tag) { return bw; }
            }
            return null;
        }

        public void AddBearingPlate(BearingPlateDX wp)
        {
            if (this.GetBearingPlateType(wp.Tag) == null)
            {
                this.BearingPlateTypeList.Add(wp);
            }
            else { throw (new DuplicateDefinitionException("Duplicate Bearing Plate Type Definition")); }
        }

        public Boolean RemoveBearingPlateByTag(string tag)
        {
            return this.BearingPlateListManager.RemoveItemByTag(this.BearingPlateTypeList, tag);
        }

        public int GetBearingPlateTypeIndexByTag(string tag)
        {
            return ListManager.GetTagIndex(this.BearingPlateTypeList, tag);
        }
    }
}

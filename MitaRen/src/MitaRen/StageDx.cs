/*
 * Describes one construction stage only by lists of tags. These cover the surfaces and surface
 * sections in force and the supports, wales, wall elements, footings and buildings active in it.
 * Surface and surface section tags are turned back into objects through a static database
 * reference shared by all stages. The activation lists are only added to and queried.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace MitaRen
{
    public class StageDx:IUniqueKey
    {
        /// <summary>
        /// Must be assigned before GetSurfaces or GetSurfaceSections run, since both read through
        /// it.
        /// </summary>
        public static DeepExRefTypeDatabase dbRef;


        public string Tag;
        public string Name;
        public string Index;

        /// <summary>
        /// Tags only, not objects, so a stage keeps no reference to the items themselves; removing
        /// an item from the database just makes its tag resolve to nothing.
        /// </summary>
        public List<string> SurfaceStateTags=new List<string>();
        public List<string> SurfaceSectionStateTags = new List<string>();
        public List<string> ActiveSupports =new List<string>();
        public List<string> ActiveWales=new List<string>();
        public List<string> ActiveWallElements=new List<string>();
        public List<string> ActiveFootings = new List<string>();
        public List<string> ActiveBuildings = new List<string>();


        public void AddSurface(SurfaceDx newSurface)
        {
            this.SurfaceStateTags.Add(newSurface.Tag);
        }

        /// <summary>
        /// Swaps in a new list rather than clearing the old one, so any caller still holding the
        /// previous list keeps its contents; section tags are left alone.
        /// </summary>
        public void ClearSurfaces()
        {
            this.SurfaceStateTags = new List<string>();
        }

        public void AddSurfaceSection(SurfaceSectionDx newSurface)
        {
            this.SurfaceSectionStateTags.Add(newSurface.Tag);
        }

        /// <summary>
        /// Tags with no matching surface in the database are skipped, so the result can be shorter
        /// than SurfaceStateTags and keeps its order.
        /// </summary>
        public List<SurfaceDx> GetSurfaces()
        {
            var list = new List<SurfaceDx>();
            foreach (var tag in this.SurfaceStateTags)
            {
                var item = dbRef.GetSurfaceByTag(tag);
                if (item!=null)
                {
                    list.Add(item);
                }
            }
            return list;
        }

        public List<SurfaceSectionDx> GetSurfaceSections()
        {
            var list = new List<SurfaceSectionDx>();
            foreach (var tag in this.SurfaceSectionStateTags)
            {
                var item = dbRef.GetSurfaceSectionByTag(tag);
                if (item != null)
                {
                    list.Add(item);
                }
            }
            return list;
        }
        /// <summary>
        /// The Contains check keeps each tag at most once; every Set...Active method below follows
        /// this pattern.
        /// </summary>
        public void SetSupportActive(string tag)
        {
            if(!ActiveSupports.Contains(tag ))
            {
                ActiveSupports.Add(tag); 
            }
        }

        /// <summary>
        /// A linear search of the list, so the cost grows with the number of active supports.
        /// </summary>
        public Boolean isSupportActiveInStage(string tag)
        {
            if (ActiveSupports.Contains(tag))
            {
                return true;
            }
            return false;
        }

        public void SetWaleActive(string tag)
        {
            if (!ActiveWales.Contains(tag))
            {
                ActiveWales.Add(tag);
            }
        }

        public Boolean isWaleActiveInStage(string tag)
        {
            if (ActiveWales.Contains(tag))
            {
                return true;
            }
            return false;
        }

        public void SetFootingActive(string tag)
        {
            if (!ActiveFootings.Contains(tag))
            {
                ActiveFootings.Add(tag);
            }
        }

        public Boolean isFootingActiveInStage(string tag)
        {
            if (ActiveFootings.Contains(tag))
            {
                return true;
            }
            return false;
        }

        public void SetBuildingActive(string tag)
        {
            if (!ActiveBuildings.Contains(tag))
            {
                ActiveBuildings.Add(tag);
            }
        }

        public Boolean isbuildingActiveInStage(string tag)
        {
            if (ActiveBuildings.Contains(tag))
            {
                return true;
            }
            return false;
        }

        public void SetWallElementActive(string tag)
        {
            if (!ActiveWallElements.Contains(tag))
            {
                ActiveWallElements.Add(tag);
            }
        }

        public Boolean isWallElementActiveInStage(string tag)
        {
            if (ActiveWallElements.Contains(tag))
            {
                return true;
            }
            return false;
        }

        #region IUniqueKey overrides

        public string getTag()
        {
            return (this.Tag);
        }
        public void setTag(string newKey)
        {
            (this.Tag) = newKey;
        }
        public string getName()
        {
            return (this.Name);
        }
        public void setName(string newName)
        {
            (this.Name) = newName;
        }

        #endregion
    }
}

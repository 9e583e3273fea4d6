/*
 * Groups a footing slab, a list of axial load values and a list of column wall items; both lists
 * start empty.
 */
using System.Collections.Generic;

namespace MitaRen
{
    public class FootingsDx : DeepExEntity
    {

        public SlabTypeDx FootingSlab = new SlabTypeDx();
        public List<double> AxialLoad = new List<double>();
        public List<WallItemDx> Columns = new List<WallItemDx>();
    }
}

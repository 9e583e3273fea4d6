/*
 * Holds a boring's diameter and its layers in order, each layer pairing a soil tag with a
 * distance.
 */
using System.Collections.Generic;

namespace MitaRen
{
    public partial class BoringDx: DeepExEntity 
    {
        public double Diameter = 0;
        public List<BoringLayerItemDx> Layers = new List<BoringLayerItemDx>();


        public class BoringLayerItemDx
        {
            public string SoilTag;
            public double Distance = 0;        
        }

         


    }
}

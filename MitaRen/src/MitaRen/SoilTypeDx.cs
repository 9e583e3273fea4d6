/*
 * Stores a soil type's display name, tag, color string and integer type code.
 */
using System;

namespace MitaRen
{
    public class SoilTypeDx
    {
        public string Name = "Default Soil";
        public string Tag = "SOIL_000";
        public string Color = "#FFDDBB";
        public int Type = 0;


    }
}

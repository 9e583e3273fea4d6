/*
 * Defines a reusable wale cross-section: the beam and concrete section tags it refers to, the beam
 * count and clearance, its vertical rotation and transverse angle, a cap-beam flag and its
 * components. The accessor pairs implement IUniqueKey over the public Tag and Name.
 */
using System;
using ValriLix;
using ValriLix.CadStructures;

namespace MitaRen
{
    public class WaleSectionDx : IUniqueKey
    {
        public string Name = "Wale";
        public string Tag = " ";
        public string BeamSectionTag = "";
        public string ConcreteSectionTag = "";
        public int Type = 0;
        public bool useMultipleBeams = false;
        public int BeamCount = 1;
        public double Clearance = 0;
        public double VerticalRotation = 0;
        public double TransverseAngle = 0;
        public bool isCapBeam = false;
        public ComponentCollectionDx Components = new ComponentCollectionDx();

        

        public string getTag()
        {
            return Tag;
        }

        public void setTag(string newKey)
        {
            Tag = newKey;
        }

        public string getName()
        {
            return Name;
        }

        public void setName(string newName)
        {
            Name = newName;
        }



    }
}

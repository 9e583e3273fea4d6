/*
 * Names and tags a terrain model held as an sDtmLite, with an integer category. The get and set
 * pairs implement IUniqueKey over the public Tag and Name fields, which callers can also assign
 * directly.
 */
using ValriLix;
using ValriLix.Dtm;
using ValriLix.CadStructures;

namespace MitaRen
{
    public class SurfaceDx : IUniqueKey
    {
        public string Name = " ";        
        public string Tag = " ";        
        public ValriLix.Dtm.sDtmLite Terrain;
        public int SurfaceCategory = 0;    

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

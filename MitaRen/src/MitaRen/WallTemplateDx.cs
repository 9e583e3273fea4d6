/*
 * Describes one wall item shape: its size, a reference point, and start and end anchors in the
 * item's own coordinates, plus alternate-form settings and components. WallSectionDx chains items
 * by these anchors, so GetAnchorDelta, AnchorEnd minus AnchorStart, is the step from one item to
 * the next. The defaults give a step of (1,0,0), matching the default width of 1.
 */
using ValriLix;
using ValriLix.CadStructures;

namespace MitaRen
{
    public class WallTemplateDx: IUniqueKey
    {
        public string Name = " ";
        public string Tag = " ";        
        public WallItemConstraints Constraints = new WallItemConstraints();                        
        public Vertex Dimension = new Vertex(1.0, 0.5, 10.0);                                              
        public Vertex ReferencePoint = new Vertex(0.0, 0.0, 0.0);        
        public Vertex AnchorStart = new Vertex(0.0, 0.0, 0.0);
        public Vertex AnchorEnd = new Vertex(1.0, 0.0, 0.0);                                
        public bool AlternateUsesOffset = false;
        public double AlternateOffset = 0;
        public bool AlternateIsFlipped = false;
        public ComponentCollectionDx Components = new ComponentCollectionDx();

        public Vertex GetAnchorPointStart()
        {
            return this.AnchorStart;
        }

        public Vertex GetAnchorPointEnd()
        {
            return this.AnchorEnd;
        }

        public Vertex GetAnchorDelta()
        {
            return this.AnchorEnd - this.AnchorStart;
        }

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

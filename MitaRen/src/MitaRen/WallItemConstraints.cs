/*
 * Groups a wall item's bounds: maximum and minimum dimensions and minimum start and end angles,
 * all left unassigned here.
 */
using ValriLix;
using ValriLix.CadStructures;

namespace MitaRen
{
    public class WallItemConstraints
    {
        public Vertex MaxDimensions;
        public Vertex MinDimensions;
        public ObjectRotation MinAngleStart;
        public ObjectRotation MinAngleEnd;
        
        
        
        
    }
}

namespace MitaRen
{
    public class ExtendsDx
    {
        //Project Boundaries, with maximum and minimum vertex extends of the project. 
        public Vertex ExtendsMin = new Vertex(-20,-2,-30);
        /// <summary>
        /// Default extents; GetSize of these gives (40, 12, 35).
        /// </summary>
        public Vertex ExtendsMax = new Vertex(20,10,5);

        public Vertex GetSize()
        {
            // Size per axis, max minus min.
            return ExtendsMax - ExtendsMin;
        }
    }
    
}

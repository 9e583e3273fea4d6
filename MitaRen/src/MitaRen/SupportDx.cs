/*
 * Models a support member placed by a start position and a horizontal rotation, with Dimension
 * holding length in x, width in y and height in z. SetupSupportByNodesAndAzimuth fills these.
 * getLfree and getLfix split the length by support type. GetEndPoint projects the start along the
 * rotation by that length.
 */
using System;
using ValriLix;
using ValriLix.sMath;
using ValriLix.Dtm;
using ValriLix.CadStructures;

namespace MitaRen
{
    public partial class SupportDx: DeepExEntity
    {
        public string BeamSectionTag = " ";
        public int Type = 0;
        public double Lfix = 0.0;
        public double AngleStartHor = 0.0;          
        public double AngleStartVer = 0.0;
        public double AngleEndHor = 0.0;        
        public double AngleEndVer = 0.0;        
        public int ConnectionTypeStart = 0;       
        public int ConnectionTypeEnd = 0;        
        public string ConnectionTagStart = "FREE";        
        public string ConnectionTagEnd = "FREE";              
        public double ConnectionOffsetStart = 0.0;        
        public double ConnectionOffsetEnd = 0.0;        
        public string PlateTypeStartTag = " ";        
        public string PlateTypeEndTag = " ";        
        public bool isFlat = false;
        public ComponentCollectionDx Components = new ComponentCollectionDx();
        public Vertex Dimension = new Vertex(5.0, 0.5, 0.2);

   
        /// <summary>
        /// The start point is copied into a new Vertex, so later edits to startPoint do not move
        /// the support. The azimuth goes into Rotation.x, which GetEndPoint passes through
        /// Util.DegToRad.
        /// </summary>
        public void SetupSupportByNodesAndAzimuth(Vertex startPoint, double azimuth, double length, double height, double width)
        {
            Transform.Position = new Vertex(startPoint.x, startPoint.y, startPoint.z);
            Transform.Rotation = new ObjectRotation(azimuth, 0, 0);
            // Parameters list height before width, but width goes to y and height to z.
            Dimension.x = length;
            Dimension.y = width;
            Dimension.z = height;
        }      
        
        
        


        /// <summary>
        /// For a tieback the free length is the total length minus Lfix, e.g. Dimension.x 12 and
        /// Lfix 4 give 8. Any other type returns the full length, the same value getLfix returns.
        /// </summary>
        public double getLfree()
        { 
            switch (Type)
            {
                case dxTypes.support.TIEBACK:
                    return Dimension.x - Lfix;                    
                default:
                    return Dimension.x;                 
            }
        }


        /// <summary>
        /// Only tiebacks return the stored Lfix. Other types report the whole length Dimension.x.
        /// </summary>
        public double getLfix()
        {
            switch (Type)
            {
                case dxTypes.support.TIEBACK:
                    return Lfix;                   
                default:
                    return Dimension.x;
                  
            }
        }


        /// <summary>
        /// x and y come from CoGo.ThemeliodesA, given the plan start, the rotation converted by
        /// Util.DegToRad and the length Dimension.x. z stays at the start elevation, so
        /// AngleStartVer and AngleEndVer play no part here.
        /// </summary>
        public Vertex GetEndPoint()
        {
            double[] newPnt = ValriLix.sMath.CoGo.ThemeliodesA(new double[] { Transform.Position.x, Transform.Position.y }, Util.DegToRad(Transform.Rotation.x), Dimension.x);
            return new Vertex(newPnt[0], newPnt[1], Transform.Position.z);
        
        
        }





    }
}

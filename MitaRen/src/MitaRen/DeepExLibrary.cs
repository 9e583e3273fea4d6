/*
 * Defines the object model that DeepExProject writes to and reads from XML. It covers geometry
 * values (Vertex, PolylineVertexDx, Polyline3D, TransformDx), tagged entities derived from
 * DeepExEntity and FlexibleComponentDx, and containers such as ComponentCollectionDx and
 * UtilitiesNetworkDx. Objects are identified by string tags through IUniqueKey. ListManager and
 * KeyManager find, add, remove and generate those tags, and a repeated tag raises
 * DuplicateDefinitionException. Lookups into the shared reference database go through static dbRef
 * fields. DeepExProject points these at its GlobalProjectDB in its constructor and again in
 * RegenerateDictionaries, which has to run after an XML import before those lookups are used.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;
using System.IO;

namespace MitaRen
{
    /// <summary>
    /// Holds a set of utility lines that must have distinct tags, and exposes its own tag and name
    /// through IUniqueKey.
    /// </summary>
    public class UtilitiesNetworkDx : IUniqueKey
    {
        public List<UtilityLineDx> UtilityLines = new List<UtilityLineDx>();
        public string Tag;
        public string Name;

        /// <summary>
        /// Has no initializer, so it stays null until a caller assigns a KeyManager.
        /// </summary>
        public KeyManager keyManager;

        /// <summary>
        /// Returns null instead of throwing when the index is at or past the number of lines; for
        /// example, with 3 lines, index 3 gives null.
        /// </summary>
        public UtilityLineDx GetUtilityLineByIndex( int index)
        {
            if (index < UtilityLines.Count)
            {
                return UtilityLines[index];
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// This manager never has its dictionary turned on here, so every tag lookup through it is
        /// a linear scan of the list passed in.
        /// </summary>
        private ListManager listManager = new ListManager();

        public UtilityLineDx GetUtilityLineByTag(string tag)
        {
            // Walks UtilityLines comparing each getTag() with tag and returns the first match, or
            // null when none matches.
            return (UtilityLineDx)listManager.GetItemByTag<UtilityLineDx>(UtilityLines, tag);
        }

        public void AddUtilityLine(UtilityLineDx ul)
        {
            // Checks for a duplicate tag before adding, so UtilityLines keeps each tag at most
            // once. Adding a second line tagged "UL1" throws, and the list is left unchanged.
            if (GetUtilityLineByTag(ul.Tag) == null)
            {
                UtilityLines.Add(ul);
            }
            else
            {
                throw new DeepExProject.DuplicateDefinitionException("Duplicate Utility Line Definition");
            }
        }

     
        public string getTag()
        {
            return Tag;
        }

        public void setTag(string newKey)
        {
            this.Tag = newKey;
        }

        public string getName()
        {
            return Name;
        }

        public void setName(string newName)
        {
            this.Name = newName;
        }
    }

    //A utility line class, consisting of a series of lines connected to each other, in a 3D surface
    public class UtilityLineDx : DeepExEntity
    {
        /// <summary>
        /// The chain of connected points for this line; each vertex can carry a bulge or radius.
        /// </summary>
        public Polyline3D SurfaceLine = new Polyline3D();
        /// <summary>
        /// Each entry pairs a vertex index on this line with a string naming what it is connected
        /// to.
        /// </summary>
        public List<UtilityConnection> ConnectionList = new List<UtilityConnection>();

        /// <summary>
        /// Starts with the placeholder name "Utility Section" and tag "DEFAULT" until set through
        /// IUniqueKey.
        /// </summary>
        public class UtilitySection : IUniqueKey
        {
            public string Name = "Utility Section";
            public string Tag = "DEFAULT";

            public string getTag()
            {
                return this.Tag;
            }

            public void setTag(string newKey)
            {
                this.Tag = newKey;
            }

            public string getName()
            {
                return this.Name;
            }

            public void setName(string newName)
            {
                this.Name = newName;
            }
        }

        //A point in the center of the wall
        public class UtilityVertex : PolylineVertexDx
        {
            //Wall properties
            public double Width = 1;
            public double Height = 1;
            public double WallThickness = 0.2;
        }

        /// <summary>
        /// Because this is a struct, reading an element from ConnectionList gives a copy. To change
        /// a stored entry, copy it out, edit the copy and assign it back to the same index.
        /// </summary>
        public struct UtilityConnection
        {
            public int VertexIndex;
            public string ConnectedTo;
        }

    }

    /* ========================= */
    //A simple class representing a 3D point
    public class Vertex
    {
        /// <summary>
        /// Public fields let XmlSerializer write the coordinates. The arithmetic operators below
        /// return new Vertex objects and leave their operands untouched.
        /// </summary>
        public double x;
        public double y;
        public double z;

        /// <summary>
        /// Leaves all three coordinates at zero; XmlSerializer needs a public parameterless
        /// constructor to rebuild vertices.
        /// </summary>
        public Vertex()
        {
            //blank constructor
        }

        /// <summary>
        /// Builds a point in the XY plane with z fixed at 0.
        /// </summary>
        public Vertex(double xPos, double yPos)
        {
            this.x = xPos;
            this.y = yPos;
            this.z = 0;
        }

        public Vertex(double xPos, double yPos, double zPos)
        {
            this.x = xPos;
            this.y = yPos;
            this.z = zPos;
        }

        /// <summary>
        /// Subtracts the two points and takes the Euclidean length of the difference. For example,
        /// (0,0,0) to (3,4,0) gives sqrt(9+16+0) = 5.
        /// </summary>
        public double DistanceToVertex3D(Vertex otherVertex)
        {
            Vertex sub = this - otherVertex;
            return Math.Sqrt(sub.x * sub.x + sub.y * sub.y + sub.z * sub.z);
        }

        /// <summary>
        /// Returns a new Vertex with the same coordinates, so changes to the clone do not reach
        /// this instance.
        /// </summary>
        public Vertex Clone()
        {
            return new Vertex(x, y, z);
        }

        public static Vertex operator +(Vertex v1, Vertex v2)
        {
            return new Vertex(v1.x + v2.x, v1.y + v2.y, v1.z + v2.z);
        }

        public static Vertex operator -(Vertex v1, Vertex v2)
        {
            return new Vertex(v1.x - v2.x, v1.y - v2.y, v1.z - v2.z);
        }

        /// <summary>
        /// Creates a fresh instance on every call, so callers can change the result without
        /// affecting other callers.
        /// </summary>
        public static Vertex Zero()
        {
            return new Vertex(0, 0, 0);
        }

        /// <summary>
        /// Rotates the point about the origin in the XY plane and keeps z. The angle passes through
        /// ValriLix.Util.DegToRad before Math.Cos and Math.Sin. With 90 degrees, (1,0,5) becomes
        /// about (0,1,5), since newX = 1*cos - 0*sin and newY = 1*sin + 0*cos.
        /// </summary>
        public static Vertex RotateDeg2D(Vertex ver, double AngleDeg)
        {
            double AngleRad = ValriLix.Util.DegToRad(AngleDeg);
            double cos = Math.Cos(AngleRad);
            double sin = Math.Sin(AngleRad);

            double newX = ver.x * cos - ver.y * sin;
            double newY = ver.x * sin + ver.y * cos;

            return new Vertex(newX,newY,ver.z);
        }

        /// <summary>
        /// Returns {x, y, z} when get3Darray is true and {x, y} otherwise, so the array length is 3
        /// or 2.
        /// </summary>
        public double[] GetAsArray(bool get3Darray)
        {
            if (get3Darray)
            {
                return new double[] { this.x, this.y, this.z };
            }
            else
            {
                return new double[] { this.x, this.y };
            }
        }
    }
   
    /// <summary>
    /// A polyline vertex that keeps one curvature value and reads it either as a bulge or as an arc
    /// radius.
    /// </summary>
    public class PolylineVertexDx : Vertex
    {
        /// <summary>
        /// One storage slot serves both bulge and radius; isRadius decides which getter reports it.
        /// </summary>
        private double Curve; //Bulge or Arc Radius
        private bool isRadius = false; // If its a Radius or Bulge

        /// <summary>
        /// Reports Curve only in bulge mode; after SetRadius it returns 0.
        /// </summary>
        public double GetBulge()
        {
            if (!isRadius) { return Curve; }
            else { return 0;}
        }
        public void SetBulge(double val)
        {
            isRadius = false;
            Curve = val;
        }

        /// <summary>
        /// Reports Curve only after SetRadius; in bulge mode it returns 0. For example,
        /// SetRadius(2) makes GetRadius return 2 and GetBulge return 0.
        /// </summary>
        public double GetRadius()
        {
            if (isRadius) { return Curve; }
            else { return 0; }
        }
        public void SetRadius(double val)
        {
            isRadius = true;
            Curve = val;
        }
        /// <summary>
        /// Looks only at the stored value, not at the mode, so a zero bulge and a zero radius both
        /// count as sharp, and any non-zero value in either mode does not.
        /// </summary>
        public bool isSharp()
        {
            if (Curve == 0) {return true;}
            return false;
        }
    }

    /// <summary>
    /// A point that also carries a tag and a name; its constructors set the inherited coordinates
    /// directly.
    /// </summary>
    public class NodeDx : Vertex
    {
        public string Tag;
        public string Name;

        public NodeDx()
        {
            //blank constructor
        }

        public NodeDx(double xPos, double yPos)
        {
            this.x = xPos;
            this.y = yPos;
            this.z = 0;
        }

        public NodeDx(double xPos, double yPos, double zPos)
        {
            this.x = xPos;
            this.y = yPos;
            this.z = zPos;
        }

        /// <summary>
        /// Builds a new NodeDx with the same tag, name and coordinates; the two strings are shared
        /// references.
        /// </summary>
        public NodeDx Copy()
        {
            return new NodeDx()
            {
                Name = this.Name,
                Tag = this.Tag,
                x = this.x,
                y = this.y,
                z = this.z
            };
        }
    }

    /// <summary>
    /// Holds one rotation value per axis; nothing here fixes the unit.
    /// </summary>
    public class ObjectRotation
    {
        public double x;
        public double y;
        public double z;

        public ObjectRotation()
        {
            //blank constructor
        }

        public ObjectRotation(double xRot, double yRot, double zRot)
        {
            this.x = xRot;
            this.y = yRot;
            this.z = zRot;
        }

        public ObjectRotation Copy()
        {
            return new ObjectRotation()
            {
                x = this.x,
                y = this.y,
                z = this.z
            };
        }
    }

    /// <summary>
    /// Groups position, rotation and scale. Each starts as its own instance, so two transforms
    /// never share them by default.
    /// </summary>
    public class TransformDx
    {
        public Vertex Position = new Vertex();
        public ObjectRotation Rotation = new ObjectRotation();
        /// <summary>
        /// Scale starts at (1,1,1) while Position starts at the origin.
        /// </summary>
        public Vertex Scale = new Vertex(1, 1, 1);

        /// <summary>
        /// Copies each part through Clone or Copy, so editing the copy's position, rotation or
        /// scale leaves this transform unchanged.
        /// </summary>
        public TransformDx Copy()
        {
            return new TransformDx()
            {
                Position = this.Position.Clone(),
                Rotation = this.Rotation.Copy(),
                Scale = this.Scale.Clone()
            };
        }
    }
        
    /// <summary>
    /// Common base for model entities; it supplies a tag, a name and a transform, and implements
    /// IUniqueKey over the Tag and Name fields.
    /// </summary>
    public class DeepExEntity : IUniqueKey
    {
        /// <summary>
        /// Defaults to a single space, which ComponentCollectionDx.AddComponent treats as blank and
        /// replaces with an automatic tag.
        /// </summary>
        public string Name = " "; //should be unique
        public string Tag = " "; //should be unique
        public TransformDx Transform = new TransformDx();
        /// <summary>
        /// Static, so every entity shares one database reference. DeepExProject assigns it, and
        /// XmlSerializer does not write static members.
        /// </summary>
        public static DeepExRefTypeDatabase dbRef;

        public string getTag()
        {
            return this.Tag;
        }

        public void setTag(string newKey)
        {
            this.Tag = newKey;
        }

        public string getName()
        {
            return this.Name;
        }

        public void setName(string newName)
        {
            this.Name = newName;
        }
    }

    /// <summary>
    /// The XmlInclude list lets XmlSerializer write and read these derived types when they are
    /// stored as FlexibleComponentDx, as in ComponentCollectionDx.ComponentList.
    /// </summary>
    [XmlInclude(typeof(ReferencePointDx))]
    [XmlInclude(typeof(BeamTypeDx))]
    [XmlInclude(typeof(LaggingTypeDx))]
    [XmlInclude(typeof(ConcreteTypeDx))]
    [XmlInclude(typeof(RebarTypeDx))]
    [XmlInclude(typeof(SheetTypeDx))]
    [XmlInclude(typeof(RebarCollectionDx))]
    [XmlInclude(typeof(HydraulicComponentDx))]
    public class FlexibleComponentDx : DeepExEntity
    {
        /// <summary>
        /// The end point is stored as an offset from Transform.Position, not as an absolute point.
        /// </summary>
        public Vertex EndDelta = new Vertex();

        public double DistanceFromStart;
        public double DistanceFromEnd;
        public bool isLinear = true;
        public bool isAnchoredAtStart = true;
        public bool isAnchoredAtEnd = true;
        public bool IsSecondary;

        /// <summary>
        /// Returns the Position object itself, not a copy, so changing the returned vertex moves
        /// the component.
        /// </summary>
        public Vertex GetStartPosition()
        {
            return this.Transform.Position;
        }

        public Vertex GetEndPosition()
        {
            // Adds the offset to the current position. Moving Position later also moves the end,
            // because only the offset is stored.
            return this.Transform.Position + this.EndDelta;
        }

        public void SetEndPosition(Vertex endVertex)
        {
            // Position (1,2,0) with end (4,6,0) stores EndDelta (3,4,0), so GetLength later
            // returns 5.
            this.EndDelta = endVertex - this.Transform.Position;
        }

        /// <summary>
        /// Measures the distance from the origin to EndDelta, which equals the start-to-end
        /// distance and does not depend on Position.
        /// </summary>
        public double GetLength()
        {
            Vertex Start = Vertex.Zero();
            return Start.DistanceToVertex3D(this.EndDelta);
        }

        /// <summary>
        /// Copies the shared base fields into another component. EndDelta and Transform are cloned
        /// so that the two components do not share geometry objects. Derived Copy methods call this
        /// first and then copy their own fields.
        /// </summary>
        protected void duplicateBasePropertiesTo(FlexibleComponentDx fc)
        {
            fc.DistanceFromEnd = this.DistanceFromEnd;
            fc.DistanceFromStart = this.DistanceFromStart;
            fc.EndDelta = this.EndDelta.Clone();
            fc.isAnchoredAtEnd = this.isAnchoredAtEnd;
            fc.isAnchoredAtStart = this.isAnchoredAtStart;
            fc.isLinear = this.isLinear;
            fc.Name = this.Name;
            fc.Tag = this.Tag;
            fc.Transform = this.Transform.Copy();
        }
    }




    //*******************************************

    ///// <summary>
    ///// Represents a 3D polyline, closed by default
    ///// </summary>    
    public class Polyline3D
    {
        //Bulgle goes in positive direction if the line turns to the left from point i to i+1 (positive area)
        //Bulge goes in negative direction otherwise (negative area)
        public List<PolylineVertexDx> VertexList = new List<PolylineVertexDx>();
        /// <summary>
        /// Polylines are closed unless a caller sets this to false.
        /// </summary>
        public bool isClosed = true;

        /// <summary>
        /// Returns an array of the same PolylineVertexDx objects typed as Vertex; the array is new,
        /// but its elements are shared with VertexList.
        /// </summary>
        public Vertex[] GetVertexArray()
        {
            return this.VertexList.ToArray();
        }

        /// <summary>
        /// A PolylineVertexDx argument picks this overload and is stored as the same instance,
        /// keeping its curvature.
        /// </summary>
        public void AddVertex(PolylineVertexDx ver)
        {
            this.VertexList.Add(ver);
        }

        /// <summary>
        /// Copies only x, y and z into a new PolylineVertexDx, so the stored vertex starts with
        /// zero curvature and counts as sharp.
        /// </summary>
        public void AddVertex(Vertex ver)
        {
            PolylineVertexDx Polyver = new PolylineVertexDx()
            {
                x = ver.x,
                y = ver.y,
                z = ver.z
            };

            this.VertexList.Add(Polyver);
        }

        public void AddVertexList(List<Vertex> vertexList)
        {
            // Each vertex is copied by coordinates in list order; curvature is not carried over.
            foreach (Vertex ver in vertexList)
            {
                PolylineVertexDx Polyver = new PolylineVertexDx()
                {
                    x = ver.x,
                    y = ver.y,
                    z = ver.z
                };

                this.VertexList.Add(Polyver);
            }
         }
    }

    //A polyline with a sharpness flag for each vertex
    public class ExtrusionGenerator : Polyline3D
    {
        /// <summary>
        /// Kept separately from VertexList; nothing here keeps the two lists the same length, so
        /// index i in one matches index i in the other only if callers add to both.
        /// </summary>
        public List<bool> isSharp = new List<bool>();

        public bool[] GetIsSharpArray()
        {
            return this.isSharp.ToArray();
        }
    }

    //************************************************

    

    //Class that manages keys for unique names
    public class KeyManager
    {
        /// <summary>
        /// Next index to hand out; SetNextNameAndTagTo uses it and then increments it.
        /// </summary>
        public int autoCounter = 1; 
        public string KeyPrefix = "GENERIC_ITEM_";
        public string NamePrefix = "Item ";
        /// <summary>
        /// Passed as the digit count when tags are built; names use 1 instead.
        /// </summary>
        public int SufixCounterDigits = 4;

        public void ResetCounter()
        {
            this.autoCounter = 1;
        }

        public int PeekNextIndex()
        {
            return this.autoCounter;
        }

        public void SetNextIndex(int val)
        {
            this.autoCounter = val;
        }

        /// <summary>
        /// Gives the item a name and a tag from the same counter value and then advances it.
        /// Calling it twice from a fresh manager uses index 1 and then index 2.
        /// </summary>
        public void SetNextNameAndTagTo(IUniqueKey item)
        {
            item.setName(this.getNameForIndex(this.autoCounter));
            item.setTag(this.getTagForIndex(this.autoCounter));
            this.autoCounter++;
        }

        private string getNextAutoTag()
        {
            string str = Utilities.Tags.getTagForIndex(this.KeyPrefix, this.autoCounter, this.SufixCounterDigits);
            this.autoCounter++;
            return str;
        }

        /// <summary>
        /// Builds a name from NamePrefix and the index with a digit count of 1; it does not change
        /// the counter.
        /// </summary>
        public string getNameForIndex(int index)
        {
            return Utilities.Tags.getTagForIndex(this.NamePrefix, index, 1);
        }

        /// <summary>
        /// Builds a tag from KeyPrefix and the index with SufixCounterDigits as the digit count; it
        /// does not change the counter.
        /// </summary>
        public string getTagForIndex(int index)
        {
            return Utilities.Tags.getTagForIndex(this.KeyPrefix, index, this.SufixCounterDigits);
        }
    }
    


    //The ListManager class works as a generic and reflective list manager, with advanced functions for finding object by tag, cloning, deleting etc.
    public class ListManager
    {
        //The dictionary accelerates fetching a Generic List Item by Tag by converting the object type generic list to a dictionary for Tag->Object fast conversion, complexity O(1), as long as these rules are respected:
        //1. Use ALWAYS the ListManager to fetch and manage the objects)
        //2. Never clear the list (key manager reset and list item removal) without using the List Manager

        public bool useDictionary = false;
        /// <summary>
        /// Maps a tag to the stored object. It is only used when useDictionary is true and is null
        /// until InitializeDictionary or Reset builds it.
        /// </summary>
        private Dictionary<string,Object> dictionary; //A dictionary to cache object references to "tag"

        //Need a generic List manager for list objects with "Tags"
        public void InitializeDictionary<T>(Object listRef)
        {
            // Turning this on makes GetItemByTag read only the dictionary, so every later add or
            // remove has to go through this manager. Dictionary.Add throws ArgumentException if
            // two list items share a tag.
            useDictionary = true;
            dictionary = new Dictionary<string, Object>();
            foreach (T obj in (List<T>)listRef)
            {
                dictionary.Add(((IUniqueKey)obj).getTag(), obj);
            }
        }

        /// <summary>
        /// Empties the list. In dictionary mode it also empties the dictionary, or builds it from
        /// the now-empty list when it does not exist yet, so both end up empty.
        /// </summary>
        public void Reset<T>(List<T> listRef)
        {
            listRef.Clear();
            if (this.useDictionary)
            {
                if (dictionary != null)
                {
                    dictionary.Clear();
                }
                else
                {
                    InitializeDictionary<T>(listRef);
                }
            }
        }

        /// <summary>
        /// Leaves the list alone. In dictionary mode it empties an existing dictionary, or builds a
        /// new one from the list when none exists.
        /// </summary>
        public void ResetCache<T>(List<T> listRef)
        {
            if (this.useDictionary)
            {
                if (dictionary != null)
                {
                    dictionary.Clear();
                }
                else
                {
                    InitializeDictionary<T>(listRef);
                }
            }
        }

        /// <summary>
        /// Produces a new list holding the same element references in the same order; for reference
        /// types the items themselves are shared, not duplicated.
        /// </summary>
        public static List<T> CloneList<T>(Object listRef)
        {
            List<T> list = ((List<T>)listRef);
            List<T> ret = new List<T>();
            foreach (T obj in list)
            {
                ret.Add(obj);
            }
            return ret;
        }

        /// <summary>
        /// Returns false for a null list or a null item. Returns true after adding an item whose
        /// tag is not present, and throws DuplicateDefinitionException when the tag is already
        /// present.
        /// </summary>
        public bool AddItem<T>(List<T> listRef, IUniqueKey newItem)
        {
            //Should check for duplicate tags first
            if(listRef != null)
            {
                if(newItem == null)
                {
                    return false;
                }
                else
                {
                    // In dictionary mode the duplicate check asks only the dictionary, not
                    // listRef.
                    if(GetItemByTag<T>(listRef,newItem.getTag()) == null)
                    {
                        listRef.Add((T)newItem);
                        if (this.useDictionary)
                        {
                            // The dictionary stores the same object as the list, keeping the two
                            // in step for later lookups.
                            dictionary.Add(newItem.getTag(), newItem);
                        }
                        return true;
                    }
                }
            }
            else
            {
                return false;
            }

            throw new DeepExProject.DuplicateDefinitionException("Duplicate Item Definition");
        }

        /// <summary>
        /// Returns false for a null item or for a position past the last index, so it cannot
        /// append. On an empty list every insert returns false. Throws DuplicateDefinitionException
        /// for an existing tag.
        /// </summary>
        public bool InsertItem<T>(Object listRef, IUniqueKey newItem, int position)
        {
            List<T> list = ((List<T>)listRef);
            if (newItem == null)
            {
                return false;
            }
            else
            {
                // Position 3 on a 3-item list is rejected here, because the highest accepted value
                // is Count - 1 = 2.
                if(position > list.Count - 1)
                {
                    return false;
                }
                if (GetItemByTag<T>(list, newItem.getTag()) == null)
                {
                    list.Insert(position,(T)newItem);
                    if (this.useDictionary)
                    {
                        dictionary.Add(newItem.getTag(), newItem);
                    }
                    return true;
                }
            }

            throw new DeepExProject.DuplicateDefinitionException("Duplicate Item Definition");
        }

        /// <summary>
        /// Returns null both when the dictionary has not been built and when the tag is absent, so
        /// callers cannot tell these cases apart.
        /// </summary>
        public Object GetFromDictionary(string tag)
        {
            if(dictionary != null) {
                if (dictionary.ContainsKey(tag))
                {
                    return dictionary[tag];
                }
                else
                {
                    return null;
                }
            }
                
            else
            {
                return null;
            }
        }

        //Retrieves an individual object from the generic List by tag
        public IUniqueKey GetItemByTag<T>(List<T> listRef, String tag)
        {
            // In dictionary mode listRef is ignored entirely, so items added straight to the list
            // are not found here.
            if (useDictionary)
            {
                return (IUniqueKey)GetFromDictionary(tag);
            }
            else
            {
                List<T> list = listRef;
                if (list != null)
                {
                    foreach (T obj in list)
                    {
                        IUniqueKey key1 = (IUniqueKey)obj;
                        // String == compares by value, ordinal and case-sensitive, so "a" and "A"
                        // are different tags.
                        if (key1.getTag() == tag)
                        {
                            return key1;
                        }
                    }
                }
                else
                {
                    System.Console.WriteLine("Object is not an IUinqueKey list");
                }
                return null;
            }
        }

        /// <summary>
        /// Returns null for any index below 0 or above Count - 1; otherwise it returns the element
        /// cast to IUniqueKey.
        /// </summary>
        public IUniqueKey GetItemByIndex<T>(Object listRef, int index)
        {            
            List<T> list = ((List<T>)listRef);
            if(index < 0 | index > list.Count - 1)
            {
                return null;
            }
            return (IUniqueKey)list[index];           
        }

        /// <summary>
        /// Static linear search that returns the first position whose tag matches, or -1 when none
        /// does, including when the list is null.
        /// </summary>
        public static int GetTagIndex<T>(List<T> listRef, string tag)
        {
            int ret = -1;
            List<T> list = listRef;
            if (list != null)
            {
                for (int Index = 0; Index < list.Count; Index++)
                {
                    IUniqueKey key = ((IUniqueKey)list[Index]);
                    if (key.getTag() == tag) { return Index; }
                }
            }
            return ret; //not found
        }

        public bool RemoveItemByTag<T>(List<T> listRef, String tag)
        {
            List<T> list = listRef;
            if (list != null)
            {
                // The lookup follows the same dictionary-or-scan rule as GetItemByTag, so in
                // dictionary mode only cached items can be removed.
                IUniqueKey objToBeRemoved = this.GetItemByTag<T>(listRef, tag);
                if(objToBeRemoved != null)
                {
                    if (useDictionary)
                    {
                        this.dictionary.Remove(objToBeRemoved.getTag());
                    }
                    // List.Remove takes out the first element equal to this object. For types that
                    // keep reference equality, that is this same instance.
                    list.Remove((T)objToBeRemoved);
                    return true;
                }
            }
            else
            {
                System.Console.WriteLine("Object is not an IUinqueKey list");
            }
            return false;
        }

        public bool RemoveItemByIndex<T>(Object listRef, int index)
        {
            List<T> list = ((List<T>)listRef);
            if (list != null)
            {
                // Out-of-range indexes come back null here, so the method returns false without
                // changing anything.
                IUniqueKey objToBeRemoved = this.GetItemByIndex<T>(listRef, index);
                if (objToBeRemoved != null)
                {
                    if (useDictionary)
                    {
                        this.dictionary.Remove(objToBeRemoved.getTag());
                    }
                    list.Remove((T)objToBeRemoved);
                    return true;
                }
            }
            return false;
        }

        public int RemoveItemsByList<T>(Object listRef, List<string> TagList, bool KeepOnlyItemsInList)
        {
            int ReturnItemCount = 0;
            List<T> list = ((List<T>)listRef);
            List<int> indexToRemove = new List<int>();


            // Walks from the last index down, so indexToRemove is in descending order and each
            // removal leaves the lower indexes still valid. For example, with tags A,B,C and
            // TagList {A,C} with KeepOnlyItemsInList false, it collects [2,0], removes C and then
            // A, leaves B, and returns 2.
            for(int Index = list.Count-1; Index >= 0; Index--)
            {
                string t = ((IUniqueKey)list[Index]).getTag();
                if (TagList.Contains(t))
                {
                    if(!KeepOnlyItemsInList)
                    {
                        indexToRemove.Add(Index);
                    }
                }
                else
                {
                    if (KeepOnlyItemsInList)
                    {
                        indexToRemove.Add(Index);
                    }
                }
            }

            foreach (int Index in indexToRemove)
            {
                this.RemoveItemByIndex<T>(listRef, Index);
                // Counts each scheduled index whether or not RemoveItemByIndex reported a removal.
                ReturnItemCount++;
            }

            return ReturnItemCount;
        }

        /// <summary>
        /// Returns the tags in list order, including any repeats or nulls the list holds.
        /// </summary>
        public static List<string> GetListOfTags<T>(Object listRef)
        {
            List<string> ret = new List<string>();
            List<T> list = ((List<T>)listRef);
            foreach(T obj in list)
            {
                ret.Add(((IUniqueKey)obj).getTag());
            }
            return ret;
        }


    }

    



    //**********************************************
    //The Component Collection System is the main base for the flexible components, with functions for accessing specific sub-types of component classes from the base class
    //No main library is accessible to the Component Collection, all components must have dependencies injected into them
    public partial class ComponentCollectionDx
    {
        /// <summary>
        /// Static reference shared by all collections. DeepExProject.RegenerateDictionaries sets
        /// it; the DeepExProject constructor does not.
        /// </summary>
        public static DeepExRefTypeDatabase dbRef;
        public string Tag;

        /// <summary>
        /// Holds components of every derived type; the typed getters below read from it.
        /// </summary>
        public List<FlexibleComponentDx> ComponentList = new List<FlexibleComponentDx>();

        /// <summary>
        /// Lazily built typed views of ComponentList. Only AddComponent clears them, so changes
        /// made directly to ComponentList leave an earlier result in place until the next
        /// AddComponent.
        /// </summary>
        private List<ConcreteTypeDx> cachedConcretes;
        private List<LaggingTypeDx> cachedLaggings;
        private List<BeamTypeDx> cachedBeams;
        private List<RebarCollectionDx> cachedRebars;
        private List<SheetTypeDx> cachedSheetPiles;
        private List<ReferencePointDx> cachedReferencePoints;

        public KeyManager keyManager = new KeyManager();
        public ListManager listManager = new ListManager();

        /// <summary>
        /// Counter for automatic tags. It starts at 0 and is separate from keyManager.autoCounter.
        /// </summary>
        private int autoCounter;

        /// <summary>
        /// Sets the prefixes for names and tags that keyManager builds for this collection.
        /// </summary>
        public ComponentCollectionDx()
        {
            this.keyManager.KeyPrefix = "COMP_";
            this.keyManager.NamePrefix = "Component ";
        }

        private string getNextAutoTag()
        {
            // Pads the counter to at least three digits: 0 gives "COMP_000" and 7 gives
            // "COMP_007". From 1000 on the number simply grows, as in "COMP_1000".
            string tag = "COMP_" + autoCounter.ToString("D3");
            autoCounter += 1;
            return tag;
        }

        /// <summary>
        /// Setting the caches to null makes each typed getter rebuild its list on its next call.
        /// </summary>
        private void resetCache()
        {
            this.cachedConcretes = null;
            this.cachedLaggings = null;
            this.cachedBeams = null;
            this.cachedRebars = null;
            this.cachedSheetPiles = null;
            this.cachedReferencePoints = null;
        }

        //Access by specific types
        public List<ConcreteTypeDx> GetConcretes()
        {
            // Built once from ComponentList and reused until resetCache runs.
            if(this.cachedConcretes == null)
            {
                // ComponentList is passed by ref to Utilities.GetSpecificTypesFromBaseList; the
                // result is kept as the concrete cache.
                this.cachedConcretes = Utilities.GetSpecificTypesFromBaseList<ConcreteTypeDx, FlexibleComponentDx>(ref this.ComponentList);
            }
            return this.cachedConcretes;
        }

        public List<LaggingTypeDx> GetLaggings()
        {
            if (this.cachedLaggings == null)
            {
                this.cachedLaggings = Utilities.GetSpecificTypesFromBaseList<LaggingTypeDx, FlexibleComponentDx>(ref this.ComponentList);
            }
            return this.cachedLaggings;
        }

        public List<BeamTypeDx> GetBeams()
        {
            if (this.cachedBeams == null)
            {
                this.cachedBeams = Utilities.GetSpecificTypesFromBaseList<BeamTypeDx, FlexibleComponentDx>(ref this.ComponentList);
            }
            return this.cachedBeams;
        }

        public List<RebarCollectionDx> GetRebars()
        {
            if (this.cachedRebars == null)
            {
                this.cachedRebars = Utilities.GetSpecificTypesFromBaseList<RebarCollectionDx, FlexibleComponentDx>(ref this.ComponentList);
            }
            return this.cachedRebars;
        }

        public List<SheetTypeDx> GetSheetPiles()
        {
            if (this.cachedSheetPiles == null)
            {
                this.cachedSheetPiles = Utilities.GetSpecificTypesFromBaseList<SheetTypeDx, FlexibleComponentDx>(ref this.ComponentList);
            }
            return this.cachedSheetPiles;
        }

        public List<ReferencePointDx> GetAnchoringNodes()
        {
            if (this.cachedReferencePoints == null)
            {
                // Reference points are cached under the name GetAnchoringNodes.
                this.cachedReferencePoints = Utilities.GetSpecificTypesFromBaseList<ReferencePointDx, FlexibleComponentDx>(ref this.ComponentList);
            }
            return this.cachedReferencePoints;
        }

        public void AddComponent(FlexibleComponentDx newComponent)
        {
            // Null, empty and the single-space default from DeepExEntity all count as no tag, and
            // the component gets the next automatic tag.
            if (newComponent.Tag == null || newComponent.Tag == "" || newComponent.Tag == " ")
            {
                newComponent.Tag = this.getNextAutoTag();
                this.ComponentList.Add(newComponent);
            }
            else
            {
                // An explicit tag is checked against the existing components; a match throws
                // DuplicateDefinitionException and the component is not added.
                if (this.GetComponentByTag(newComponent.Tag) == null)
                {
                    this.ComponentList.Add(newComponent);
                }
                else
                {
                    throw new DeepExProject.DuplicateDefinitionException("Duplicate Component Definition");
                }
            }
            // Runs after either successful add, so typed getters rebuild and include the new
            // component.
            this.resetCache();
        }

        //Retrieves an individual component from the ComponentList
        public FlexibleComponentDx GetComponentByTag(String tag)
        {
            // Linear scan in list order that returns the first component with an equal tag, or
            // null.
            foreach (FlexibleComponentDx compItem in this.ComponentList)
            {
                if (compItem.Tag == tag) { return compItem; }
            }
            return null;
        }
    }

    /// <summary>
    /// Adds no members; the type alone marks a reference point, which is what GetAnchoringNodes
    /// picks out.
    /// </summary>
    public class ReferencePointDx : FlexibleComponentDx
    {
    }

    public class BeamTypeDx : FlexibleComponentDx
    {
        public int Type;
        /// <summary>
        /// Names a section in the shared database; "DEFAULT" is used until set.
        /// </summary>
        public string SectionTag = "DEFAULT";
        public double Length = 1;

        /// <summary>
        /// Resolves SectionTag through the static dbRef, so DeepExEntity.dbRef has to be assigned
        /// before this is called.
        /// </summary>
        public BeamSectionDx GetSection()
        {
            return dbRef.GetBeamSectionByTag(this.SectionTag);
        }

        public double GetWidth()
        {
            // Width is the section's Bf, read fresh from the database on each call.
            return this.GetSection().Bf;
        }

        /// <summary>
        /// Copies the base properties first, then the beam-specific fields, so the copy keeps this
        /// beam's tag.
        /// </summary>
        public BeamTypeDx Copy()
        {
            BeamTypeDx newBeam = new BeamTypeDx();
            this.duplicateBasePropertiesTo(newBeam);
            newBeam.Type = this.Type;
            newBeam.SectionTag = this.SectionTag;
            newBeam.Length = this.Length;
            return newBeam;
        }
    }

    public partial class BeamSectionDx : IUniqueKey
    {
        /// <summary>
        /// Both default to a single space.
        /// </summary>
        public string Name = " "; //should be unique
        public string Tag = " "; //should be unique

        /// <summary>
        /// Default dimensions of the section; Bf is what BeamTypeDx.GetWidth reports.
        /// </summary>
        public double H = 0.3;
        public double Bf = 0.2;
        public double Tp = 0.03;
        public double Tf = 0.03;
        public double Tfbot = 0.03;
        public double Tw = 0.03;
        public double Bfbot = 0.2;

        public int Type;
        /// <summary>
        /// Delegates to the overload that takes an int, passing the stored Type.
        /// </summary>
        public Polyline3D GetSectionGeneratorByType()
        {
            return GetSectionGeneratorByType(this.Type);
        }

        public string getTag()
        {
            return this.Tag;
        }

        public void setTag(string newKey)
        {
            this.Tag = newKey;
        }

        public string getName()
        {
            return this.Name;
        }

        public void setName(string newName)
        {
            this.Name = newName;
        }
    }

    public class LaggingTypeDx : FlexibleComponentDx
    {
        public int Type;
        public double Thickness = 0.2;
        public double Height = 0.3;
        public double Length = 1;
        public double ArchingAngle;
    }

    public class ConcreteTypeDx : FlexibleComponentDx
    {
        /* Basic Properties (Needed everywhere)*/
        public int Type = 4;
        /// <summary>
        /// Default shape values used when no custom generator is set; Type starts at 4.
        /// </summary>
        public double H = 1, Tf = 0.35, Tw = 0.35, Bf = 1, Dinside = 0.8;

        /* Custom Generator */
        public Polyline3D CustomGeneratorLine;
    }

    public class SlabTypeDx : FlexibleComponentDx
    {
        public int Type;
        /// <summary>
        /// Defaults to (3,3,1); the Vertex type is used here as three sizes, not as a point.
        /// </summary>
        public Vertex Dimension = new Vertex(3, 3, 1);

        public Polyline3D CustomGeneratorLine;
    }

    public class HydraulicTypeDx : FlexibleComponentDx
    {

    }

    public partial class HydraulicSectionDx : IUniqueKey
    {
        /// <summary>
        /// Defaults to empty strings, unlike DeepExEntity and BeamSectionDx, which default to a
        /// single space.
        /// </summary>
        public string Name = "";
        public string Tag = "";

        public string getTag()
        {
            return this.Tag;
        }

        public void setTag(string newKey)
        {
            this.Tag = newKey;
        }

        public string getName()
        {
            return this.Name;
        }

        public void setName(string newName)
        {
            this.Name = newName;
        }
    }

    /// <summary>
    /// Each value written with an f suffix is a float literal widened to double on assignment.
    /// </summary>
    public class RebarTypeDx : FlexibleComponentDx
    {
        public int ShearType = 0;
        public double Width = 0.2f;
        public double Height = 0.3f;
        public double Length = 1f;
        public double Diameter = 0.03f;
        public double Clearance = 0.03f;
        public int RebarCount = 5;
        public int ShearCount = 10;
        public double ShearDiameter = 0.03f;
        public double Spacing = 1f;
        public int Repetitions = 1;
    }

    public class SheetTypeDx : FlexibleComponentDx
    {
        public string Designation;
        public string Shape;
        public string Interlock;
        public double b;
        public double h;
        public double Tw;
        public double Tf;
        public double Alpha;
        public bool HasPolyline;

        public Polyline3D CustomGeneratorLine;
    }

    public class RebarCollectionDx : FlexibleComponentDx
    {
        /// <summary>
        /// Longitudinal and shear items are kept in two separate lists, each typed as IUniqueKey
        /// items.
        /// </summary>
        public List<RebarPositionedDx> RebarItems = new List<RebarPositionedDx>();
        public List<RebarShearPositionedDx> RebarShearItems = new List<RebarShearPositionedDx>();
    }

    public class RebarPositionedDx : IUniqueKey
    {
        public string Designation;
        public string Tag;
        public double Diameter;
        public Vertex Position = new Vertex();

        public string getTag()
        {
            return this.Tag;
        }

        public void setTag(string newKey)
        {
            this.Tag = newKey;
        }

        /// <summary>
        /// The IUniqueKey name maps onto Designation, so setName overwrites the designation.
        /// </summary>
        public string getName()
        {
            return this.Designation;
        }

        public void setName(string newName)
        {
            this.Designation = newName;
        }
    }

    public class RebarShearPositionedDx : IUniqueKey
    {
        public string Designation;
        public string Tag;

        public int Type = 1;
        public Vertex Position = new Vertex();

        public double RadialRadius = 1;
        public double Diameter = 0.03f;
        public double Clearance = 0.03f;
        public int ShearType = 1;
        public double Spacing = 1;

        public Polyline3D CustomGeneratorLine;

        public string getTag()
        {
            return this.Tag;
        }

        public void setTag(string newKey)
        {
            this.Tag = newKey;
        }

        public string getName()
        {
            // As in RebarPositionedDx, the IUniqueKey name reads and writes Designation.
            return this.Designation;
        }

        public void setName(string newName)
        {
            this.Designation = newName;
        }
    }

    //Main Project Class
    public class DeepExProject
    {
        /// <summary>
        /// CurrentModel does not read this value; it always returns the last entry of
        /// SiteModelList.
        /// </summary>
        public int CurrentModelIndex = 0; //which model is currently loaded as the main model

        public List<SiteModelDx> SiteModelList = new List<SiteModelDx>(); //All site models contained in the project

        /// <summary>
        /// The one database instance that the static dbRef fields are pointed at.
        /// </summary>
        public DeepExRefTypeDatabase GlobalProjectDB = new DeepExRefTypeDatabase(); 

        /// <summary>
        /// Thrown by ListManager, ComponentCollectionDx and UtilitiesNetworkDx when a tag repeats.
        /// </summary>
        public class DuplicateDefinitionException : Exception
        {
            public DuplicateDefinitionException() { }
            public DuplicateDefinitionException(string message) : base(message) { }
            public DuplicateDefinitionException(string message, Exception inner) : base(message, inner) { }
        }

        /// <summary>
        /// Inside DeepExProject this nested type hides
        /// System.Collections.Generic.KeyNotFoundException, so catch blocks elsewhere have to name
        /// it as DeepExProject.KeyNotFoundException.
        /// </summary>
        public class KeyNotFoundException : Exception
        {
            public KeyNotFoundException() { }
            public KeyNotFoundException(string message) : base(message) { }
            public KeyNotFoundException(string message, Exception inner) : base(message, inner) { }
        }

        public DeepExProject()
        {
            // Points the shared static references at this instance's database so that entity
            // lookups such as BeamTypeDx.GetSection work; ComponentCollectionDx.dbRef is not set
            // here.
            DeepExEntity.dbRef = GlobalProjectDB; //points to a common database instance for all project classes
            SiteModelDx.dbRef = GlobalProjectDB;
            StageDx.dbRef = GlobalProjectDB;

            // Guarantees one default model, so CurrentModel has an entry to return. XmlSerializer
            // also runs this constructor on import, so that default model is present before the
            // saved models are read.
            if (SiteModelList.Count == 0) { SiteModelList.Add(new SiteModelDx()); }
        }
        public void RegenerateDictionaries()
        {
            // XmlSerializer adds saved entries to the list the constructor already created, so the
            // default model sits at index 0 ahead of them. Removing it when more than one model
            // exists leaves only the loaded models, and a single model is always kept.
            if (SiteModelList.Count > 1) { SiteModelList.RemoveAt(0); }
            // After deserialization GlobalProjectDB is the instance read from XML, not the one the
            // constructor created. The statics are therefore reassigned below so that lookups
            // reach the loaded data.
            GlobalProjectDB.RegenerateDictionaries();
            DeepExEntity.dbRef = GlobalProjectDB;
            SiteModelDx.dbRef = GlobalProjectDB;
            StageDx.dbRef = GlobalProjectDB;
            ComponentCollectionDx.dbRef = GlobalProjectDB;
        }

        public int AuditAndFix()
        {
            return 0;
        }


        public SiteModelDx CurrentModel()
        {
            // Returns the last model. After the constructor this is the default model; after
            // RegenerateDictionaries it is the last loaded model. An empty list would make the
            // index -1 and throw.
            return this.SiteModelList[SiteModelList.Count - 1];
        }

        /// <summary>
        /// Builds a model with its tag used as its name but does not add it to SiteModelList; the
        /// caller has to add it.
        /// </summary>
        public SiteModelDx CreateNewModel(string tag)
        {
            return new SiteModelDx()
            {
                Tag = tag,
                Name = tag
            };
        }

        /// <summary>
        /// Serializing the whole project is left to Utilities.XML.ExportToXML, and its result is
        /// returned unchanged.
        /// </summary>
        public bool ExportToXML(string filename)
        {
            return Utilities.XML.ExportToXML(this, filename);
        }

        //Creates an XML reader that does not resolve DTDs or external entities
        private static XmlReader CreateSafeReader(TextReader reader)
        {
            // Prohibiting DTDs makes a file with a DOCTYPE fail with an XmlException, which the
            // import methods catch and turn into null.
            XmlReaderSettings settings = new XmlReaderSettings()
            {
                DtdProcessing = DtdProcessing.Prohibit,
                XmlResolver = null
            };
            return XmlReader.Create(reader, settings);
        }

        /// <summary>
        /// Returns null on any failure, including a missing file, malformed XML or a type mismatch,
        /// so callers have to check for null. On success RegenerateDictionaries should run before
        /// lookups rely on dbRef.
        /// </summary>
        public static DeepExProject ImportFromXML(string filename)
        {
            try
            {
                XmlSerializer XmlSerializer = new XmlSerializer(typeof(DeepExProject));

                // FileMode.Open throws when the file does not exist, and the catch below turns
                // that into null.
                using (FileStream FileStream = new FileStream(filename, FileMode.Open))
                {
                    StreamReader reader = new StreamReader(FileStream);
                    return (DeepExProject)XmlSerializer.Deserialize(CreateSafeReader(reader));
                }
            }
            catch
            {
                //If can't load, return
                return null;
            }
        }

        /// <summary>
        /// Same import as ImportFromXML but from an open stream. The StreamReader is never disposed
        /// here, so the stream is not closed and remains the caller's to dispose.
        /// </summary>
        public static DeepExProject ImportFromXMLstream(Stream stream)
        {
            try
            {
                XmlSerializer XmlSerializer = new XmlSerializer(typeof(DeepExProject));

                StreamReader reader = new StreamReader(stream);
                return (DeepExProject)XmlSerializer.Deserialize(CreateSafeReader(reader));
            }
            catch
            {
                //If can't load, return
                return null;
            }
        }
    }
}

// Stand-in for netDxf.Entities: the drawing entities HelixPile creates or reads (lines, polylines,
// circles, arcs, texts, points, block inserts with attributes, solid hatches, linear/aligned/
// angular dimensions and paper viewports) with their common properties.
using System.Collections.Generic;
using System.Linq;
using netDxf.Blocks;
using netDxf.Tables;

namespace netDxf.Entities
{
    /// <summary>
    /// Gives netDxf's entities as plain data holders: constructors store their arguments and tag
    /// the object with its EntityType, and no entity draws, measures or checks anything. Entities
    /// start on layer "0" with ByLayer colour and line type; an Attribute instead takes its
    /// definition's layer, tag, value, position and height. Owner stays null until set inside the
    /// assembly, and Clone clears it.
    /// </summary>
    public enum EntityType { Line, LwPolyline, Polyline, Circle, Arc, Text, Point, Insert, Hatch, Dimension, Viewport, AttributeDefinition, Attribute }

    public abstract class EntityObject : DxfObject
    {
        protected EntityObject(EntityType type) { Type = type; }
        public EntityType Type { get; }
        public AciColor Color { get; set; } = AciColor.ByLayer;
        public Layer Layer { get; set; } = new Layer("0");
        public Lineweight Lineweight { get; set; } = new Lineweight(-1);
        public LineType LineType { get; set; } = new LineType("ByLayer");
        public double LineTypeScale { get; set; } = 1.0;
        /// <summary>The block (a layout's block for drawn entities) that holds this entity.</summary>
        public Block Owner { get; internal set; }

        /// <summary>A copy not owned by any block.</summary>
        public virtual EntityObject Clone()
        {
            // MemberwiseClone shares reference members, so a cloned Insert keeps the same
            // Attributes list as the original, and a cloned Hatch the same BoundaryPaths; netDxf's
            // Insert clone gets copies of its attributes.
            var c = (EntityObject)MemberwiseClone();
            c.Owner = null;
            return c;
        }
    }

    public class Line : EntityObject
    {
        public Line() : base(EntityType.Line) { }
        public Line(Vector2 start, Vector2 end) : this(new Vector3(start.X, start.Y, 0), new Vector3(end.X, end.Y, 0)) { }
        public Line(Vector3 start, Vector3 end) : base(EntityType.Line) { StartPoint = start; EndPoint = end; }
        public Vector3 StartPoint { get; set; }
        public Vector3 EndPoint { get; set; }
    }

    public class LwPolylineVertex
    {
        public LwPolylineVertex(double x, double y, double bulge = 0) { Location = new Vector2(x, y); Bulge = bulge; }
        public Vector2 Location { get; set; }
        public double Bulge { get; set; }
    }

    public class LwPolyline : EntityObject
    {
        public LwPolyline() : this(new List<LwPolylineVertex>(), false) { }
        public LwPolyline(IEnumerable<LwPolylineVertex> vertexes, bool isClosed) : base(EntityType.LwPolyline)
        { Vertexes = vertexes.ToList(); IsClosed = isClosed; }
        public List<LwPolylineVertex> Vertexes { get; private set; }
        public bool IsClosed { get; set; }
        public double Elevation { get; set; }
        public override EntityObject Clone()
        {
            var c = (LwPolyline)base.Clone();
            c.Vertexes = Vertexes.Select(v => new LwPolylineVertex(v.Location.X, v.Location.Y, v.Bulge)).ToList();
            return c;
        }
    }

    public class PolylineVertex
    {
        public PolylineVertex(double x, double y, double z) { Location = new Vector3(x, y, z); }
        public Vector3 Location { get; set; }
    }

    /// <summary>A 3D polyline.</summary>
    public class Polyline : EntityObject
    {
        public Polyline(IEnumerable<PolylineVertex> vertexes, bool isClosed) : base(EntityType.Polyline)
        { Vertexes = vertexes.ToList(); IsClosed = isClosed; }
        public List<PolylineVertex> Vertexes { get; private set; }
        public bool IsClosed { get; set; }
        public override EntityObject Clone()
        {
            var c = (Polyline)base.Clone();
            c.Vertexes = Vertexes.Select(v => new PolylineVertex(v.Location.X, v.Location.Y, v.Location.Z)).ToList();
            return c;
        }
    }

    public class Circle : EntityObject
    {
        public Circle(Vector3 center, double radius) : base(EntityType.Circle) { Center = center; Radius = radius; }
        public Vector3 Center { get; set; }
        public double Radius { get; set; }
    }

    /// <summary>Arc drawn counter-clockwise from StartAngle to EndAngle (degrees).</summary>
    public class Arc : EntityObject
    {
        public Arc(Vector3 center, double radius, double startAngle, double endAngle) : base(EntityType.Arc)
        { Center = center; Radius = radius; StartAngle = Norm(startAngle); EndAngle = Norm(endAngle); }
        public Vector3 Center { get; set; }
        public double Radius { get; set; }
        public double StartAngle { get; set; }
        public double EndAngle { get; set; }
        /// <summary>
        /// Only the constructor folds angles into 0 to 360 (-90 becomes 270, 450 becomes 90);
        /// values set later through StartAngle or EndAngle stay as given, whereas netDxf's setters
        /// normalize them too.
        /// </summary>
        static double Norm(double a) { a %= 360; return a < 0 ? a + 360 : a; }
    }

    /// <summary>Text alignments; the ordinal values are what HelixPile stores (10 bottom-centre, 11 bottom-right).</summary>
    public enum TextAlignment
    {
        TopLeft, TopCenter, TopRight, MiddleLeft, MiddleCenter, MiddleRight, BottomLeft, BottomCenter, BottomRight,
        BaselineLeft, BaselineCenter, BaselineRight, Aligned, Middle, Fit
    }

    public class Text : EntityObject
    {
        public Text(string value, Vector2 position, double height) : this(value, new Vector3(position.X, position.Y, 0), height) { }
        public Text(string value, Vector3 position, double height) : base(EntityType.Text) { Value = value; Position = position; Height = height; }
        public string Value { get; set; }
        public Vector3 Position { get; set; }
        public double Height { get; set; }
        public double Rotation { get; set; }
        public TextAlignment Alignment { get; set; } = TextAlignment.BaselineLeft;
    }

    public class Point : EntityObject
    {
        public Point(double x, double y, double z) : base(EntityType.Point) { Location = new Vector3(x, y, z); }
        public Vector3 Location { get; set; }
    }

    public class AttributeDefinition : EntityObject
    {
        public AttributeDefinition(string tag) : base(EntityType.AttributeDefinition) { Tag = tag; }
        public string Tag { get; }
        public string Prompt { get; set; } = "";
        public object Value { get; set; }
        public Vector3 Position { get; set; }
        public double Height { get; set; } = 1;
    }

    /// <summary>An attribute value of an insert, made from its definition.</summary>
    public class Attribute : EntityObject
    {
        public Attribute(AttributeDefinition definition) : base(EntityType.Attribute)
        {
            Definition = definition; Tag = definition.Tag; Value = definition.Value;
            Position = definition.Position; Height = definition.Height; Layer = definition.Layer;
        }
        public AttributeDefinition Definition { get; }
        public string Tag { get; }
        public object Value { get; set; }
        public Vector3 Position { get; set; }
        public double Height { get; set; }
    }

    public class Insert : EntityObject
    {
        public Insert(Block block, Vector2 position) : this(block, new Vector3(position.X, position.Y, 0)) { }
        /// <summary>The insert takes the block's attribute definitions, with their current values, as attributes.</summary>
        public Insert(Block block, Vector3 position) : base(EntityType.Insert)
        {
            Block = block; Position = position;
            // A null block gives an insert with no attributes here, whereas netDxf's Insert
            // constructor throws ArgumentNullException.
            if (block != null)
                foreach (var d in block.AttributeDefinitions)
                {
                    var a = new Attribute(d);
                    a.Position = new Vector3(position.X + d.Position.X, position.Y + d.Position.Y, position.Z + d.Position.Z);
                    Attributes.Add(a);
                }
        }
        public Block Block { get; }
        public Vector3 Position { get; set; }
        public Vector3 Scale { get; set; } = new Vector3(1, 1, 1);
        public double Rotation { get; set; }
        public List<Attribute> Attributes { get; } = new List<Attribute>();
    }

    public enum HatchType { UserDefined, Predefined, Custom }

    public class HatchPattern
    {
        public HatchPattern(string name) { Name = string.IsNullOrEmpty(name) ? "SOLID" : name; }
        public string Name { get; }
        public HatchType Type { get; set; } = HatchType.Predefined;
        public double Scale { get; set; } = 1;
        public double Angle { get; set; }
        public static HatchPattern Solid => new HatchPattern("SOLID");
    }

    public class HatchBoundaryPath
    {
        public HatchBoundaryPath(IEnumerable<EntityObject> edges) { Edges = edges.ToList(); }
        public List<EntityObject> Edges { get; }
    }

    public class Hatch : EntityObject
    {
        public Hatch(HatchPattern pattern, IEnumerable<HatchBoundaryPath> paths, bool associative) : base(EntityType.Hatch)
        { Pattern = pattern; BoundaryPaths = paths.ToList(); Associative = associative; }
        public HatchPattern Pattern { get; }
        public List<HatchBoundaryPath> BoundaryPaths { get; }
        public bool Associative { get; }
    }

    public enum DimensionArrowhead { Closed, Open, Tick, Dot }

    /// <summary>Base of the dimensions; UserText replaces the measured text when set.</summary>
    public abstract class Dimension : EntityObject
    {
        protected Dimension(DimensionStyle style) : base(EntityType.Dimension) { Style = style ?? new DimensionStyle("Standard"); }
        public DimensionStyle Style { get; set; }
        public string UserText { get; set; }
    }

    /// <summary>Distance between two points measured along the Rotation direction (degrees).</summary>
    public class LinearDimension : Dimension
    {
        public LinearDimension(Vector2 first, Vector2 second, double offset, double rotation, DimensionStyle style) : base(style)
        { FirstReferencePoint = first; SecondReferencePoint = second; Offset = offset; Rotation = rotation; }
        public Vector2 FirstReferencePoint { get; set; }
        public Vector2 SecondReferencePoint { get; set; }
        public double Offset { get; set; }
        public double Rotation { get; set; }
    }

    public class AlignedDimension : Dimension
    {
        public AlignedDimension(Vector2 first, Vector2 second, double offset, DimensionStyle style) : base(style)
        { FirstReferencePoint = first; SecondReferencePoint = second; Offset = offset; }
        public Vector2 FirstReferencePoint { get; set; }
        public Vector2 SecondReferencePoint { get; set; }
        public double Offset { get; set; }
    }

    /// <summary>Angle between two lines, drawn as an arc at Offset from the lines' crossing.</summary>
    public class Angular2LineDimension : Dimension
    {
        public Angular2LineDimension(Vector2 start1, Vector2 end1, Vector2 start2, Vector2 end2, double offset, DimensionStyle style) : base(style)
        { StartFirstLine = start1; EndFirstLine = end1; StartSecondLine = start2; EndSecondLine = end2; Offset = offset; }
        public Vector2 StartFirstLine { get; set; }
        public Vector2 EndFirstLine { get; set; }
        public Vector2 StartSecondLine { get; set; }
        public Vector2 EndSecondLine { get; set; }
        public double Offset { get; set; }
    }

    /// <summary>A paper-space window onto model space.</summary>
    public class Viewport : EntityObject
    {
        public Viewport() : base(EntityType.Viewport) { }
        public Vector3 Center { get; set; }
        public double Width { get; set; } = 297;
        public double Height { get; set; } = 210;
        public Vector2 ViewCenter { get; set; }
        public double ViewHeight { get; set; } = 10;
    }
}

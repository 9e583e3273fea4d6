// Stand-in for netDxf's document model: vectors, colours, line weights, tables (layers, line
// types, dimension styles, the active viewport), blocks and layouts, as HelixPile's DXF import/export
// (netDXF_IO.vb, netDXF_IO_DX.vb, classDrawingUI.vb, MOD_CadMapperRoads.vb) uses them.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using netDxf.Blocks;
using netDxf.Entities;
using netDxf.Objects;
using netDxf.Tables;

namespace netDxf
{
    public struct Vector2
    {
        public Vector2(double x, double y) { X = x; Y = y; }
        public double X { get; set; }
        public double Y { get; set; }
    }

    public struct Vector3
    {
        public Vector3(double x, double y, double z) { X = x; Y = y; Z = z; }
        public double X { get; set; }
        public double Y { get; set; }
        public double Z { get; set; }
    }

    /// <summary>AutoCAD colour index: 0 ByBlock, 256 ByLayer, 1..255 colours.</summary>
    public class AciColor
    {
        public AciColor(short index) { Index = index; }
        public short Index { get; }
        public static AciColor ByLayer => new AciColor(256);
        public static AciColor ByBlock => new AciColor(0);
        public override string ToString() => Index == 256 ? "ByLayer" : Index == 0 ? "ByBlock" : Index.ToString();
    }

    /// <summary>Line weight in 1/100 mm; -1 ByLayer, -2 ByBlock, -3 Default.</summary>
    public class Lineweight
    {
        public Lineweight() { Value = -3; }
        public Lineweight(short value) { Value = value; }
        public short Value { get; set; }
    }

    public abstract class DxfObject { }

    /// <summary>A named collection of table objects or blocks; the indexer gives null for an unknown name.</summary>
    public class NamedCollection<T> : IEnumerable<T> where T : class
    {
        readonly List<T> items = new List<T>();
        readonly Func<T, string> nameOf;
        internal NamedCollection(Func<T, string> nameOf) { this.nameOf = nameOf; }
        public T this[string name] => items.FirstOrDefault(i => string.Equals(nameOf(i), name, StringComparison.OrdinalIgnoreCase));
        public int Count => items.Count;
        /// <summary>Adds the item, or returns the one already held under that name.</summary>
        public T Add(T item)
        {
            var old = this[nameOf(item)];
            if (old != null) return old;
            items.Add(item);
            return item;
        }
        public bool Contains(string name) => this[name] != null;
        public IEnumerator<T> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => items.GetEnumerator();
    }

    public class Layouts : NamedCollection<Layout>
    {
        readonly DxfDocument doc;
        internal Layouts(DxfDocument doc) : base(l => l.Name) { this.doc = doc; }
        /// <summary>Adds a layout and gives it its own paper-space block.</summary>
        public new Layout Add(Layout layout)
        {
            var held = base.Add(layout);
            if (held == layout && layout.AssociatedBlock == null)
            {
                int n = this.Count(l => l.Name != "Model") - 1;
                layout.AssociatedBlock = new Block(layout.Name == "Model" ? "*Model_Space" : n == 0 ? "*Paper_Space" : "*Paper_Space" + (n - 1));
                layout.AssociatedBlock.Record.Layout = layout;
                doc.Blocks.Add(layout.AssociatedBlock);
            }
            return held;
        }
        /// <summary>The entities drawn in the named layout.</summary>
        public List<DxfObject> GetReferences(string name) => this[name]?.AssociatedBlock.Entities.Cast<DxfObject>().ToList() ?? new List<DxfObject>();
    }

    public class DxfDocument
    {
        string activeLayout = "Model";

        public DxfDocument()
        {
            Blocks = new NamedCollection<Block>(b => b.Name);
            Layers = new NamedCollection<Layer>(l => l.Name);
            LineTypes = new NamedCollection<LineType>(l => l.Name);
            Layouts = new Layouts(this);
            Layers.Add(new Layer("0"));
            LineTypes.Add(new LineType("Continuous"));
            Layouts.Add(new Layout("Model"));
        }

        public VPort Viewport { get; } = new VPort();
        public NamedCollection<Block> Blocks { get; }
        public NamedCollection<Layer> Layers { get; }
        public NamedCollection<LineType> LineTypes { get; }
        public Layouts Layouts { get; }

        /// <summary>Name of the layout that AddEntity draws into; an unknown name throws.</summary>
        public string ActiveLayout
        {
            get => activeLayout;
            set
            {
                if (Layouts[value] == null) throw new ArgumentException("The layout " + value + " does not exist.", nameof(value));
                activeLayout = Layouts[value].Name;
            }
        }

        /// <summary>Adds the entity to the active layout; its layer and line type join the tables.</summary>
        public void AddEntity(EntityObject entity)
        {
            if (entity == null) return;
            entity.Layer = Layers.Add(entity.Layer);
            if (entity.LineType != null && !entity.LineType.IsByLayerOrBlock) entity.LineType = LineTypes.Add(entity.LineType);
            Layouts[activeLayout].AssociatedBlock.Entities.Add(entity);
        }

        IEnumerable<T> Drawn<T>() => Layouts.SelectMany(l => l.AssociatedBlock.Entities).OfType<T>();
        public IEnumerable<Line> Lines => Drawn<Line>();
        public IEnumerable<LwPolyline> LwPolylines => Drawn<LwPolyline>();
        public IEnumerable<Polyline> Polylines => Drawn<Polyline>();
        public IEnumerable<Text> Texts => Drawn<Text>();
        public IEnumerable<Point> Points => Drawn<Point>();
        public IEnumerable<Circle> Circles => Drawn<Circle>();
        public IEnumerable<Arc> Arcs => Drawn<Arc>();
        public IEnumerable<Insert> Inserts => Drawn<Insert>();
        public IEnumerable<AttributeDefinition> AttributeDefinitions => Drawn<AttributeDefinition>();

        /// <summary>Writes an ASCII DXF (a binary DXF is not written: isBinary must be false).</summary>
        public bool Save(string file, bool isBinary = false)
        {
            // This stub throws for a binary request, whereas netDxf writes a binary DXF when
            // isBinary is true.
            if (isBinary) throw new NotSupportedException("Binary DXF is not written by this build.");
            IO.DxfWriter.Write(this, file);
            return true;
        }

        /// <summary>Reads an ASCII DXF file.</summary>
        public static DxfDocument Load(string file) => IO.DxfReader.Read(file);
    }
}

namespace netDxf.Tables
{
    public class Layer : DxfObject
    {
        /// <summary>
        /// A null or empty name silently becomes layer "0" in this stub, whereas netDxf rejects an
        /// empty table-object name with an exception.
        /// </summary>
        public Layer(string name) { Name = string.IsNullOrEmpty(name) ? "0" : name; }
        public string Name { get; }
        public AciColor Color { get; set; } = new AciColor(7);
        public bool IsVisible { get; set; } = true;
        public bool IsFrozen { get; set; }
        public bool IsLocked { get; set; }
        public Lineweight Lineweight { get; set; } = new Lineweight();
        public LineType LineType { get; set; } = new LineType("Continuous");
    }

    public class LineType : DxfObject
    {
        /// <summary>
        /// A null or empty name becomes "ByLayer" here instead of being rejected as it is in
        /// netDxf.
        /// </summary>
        public LineType(string name) { Name = string.IsNullOrEmpty(name) ? "ByLayer" : name; }
        public string Name { get; }
        /// <summary>Dash (positive) and space (negative) lengths.</summary>
        public List<double> Segments { get; set; } = new List<double>();
        internal bool IsByLayerOrBlock => Name.Equals("ByLayer", StringComparison.OrdinalIgnoreCase) || Name.Equals("ByBlock", StringComparison.OrdinalIgnoreCase);
    }

    public class DimensionStyle : DxfObject
    {
        public DimensionStyle(string name) { Name = name; }
        public string Name { get; }
        public DimensionArrowhead DIMBLK { get; set; }
        public short DIMADEC { get; set; }
        public bool DIMSE1 { get; set; }
        public bool DIMSE2 { get; set; }
        public double DIMTXT { get; set; } = 2.5;
    }

    /// <summary>The document's active view.</summary>
    public class VPort : DxfObject
    {
        public bool ShowGrid { get; set; }
        public Vector2 ViewCenter { get; set; }
        public double ViewHeight { get; set; } = 10;
    }
}

namespace netDxf.Blocks
{
    public class BlockRecord
    {
        /// <summary>The layout this block draws, or null for an ordinary block.</summary>
        public Layout Layout { get; internal set; }
    }

    public class Block : DxfObject
    {
        public Block(string name)
        {
            Name = name;
            Entities = new EntityCollection(this);
        }
        public string Name { get; }
        public BlockRecord Record { get; } = new BlockRecord();
        public EntityCollection Entities { get; }
        public AttributeDefinitionDictionary AttributeDefinitions { get; } = new AttributeDefinitionDictionary();

        /// <summary>A copy with copies of the entities and attribute definitions.</summary>
        public Block Clone()
        {
            var b = new Block(Name);
            foreach (var e in Entities) b.Entities.Add(e.Clone());
            foreach (var a in AttributeDefinitions) b.AttributeDefinitions.Add((AttributeDefinition)a.Clone());
            return b;
        }
    }

    public class EntityCollection : IEnumerable<EntityObject>
    {
        readonly List<EntityObject> items = new List<EntityObject>();
        readonly Block owner;
        internal EntityCollection(Block owner) { this.owner = owner; }
        public int Count => items.Count;
        public void Add(EntityObject e) { if (e == null) return; e.Owner = owner; items.Add(e); }
        public IEnumerator<EntityObject> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => items.GetEnumerator();
    }

    public class AttributeDefinitionDictionary : IEnumerable<AttributeDefinition>
    {
        readonly List<AttributeDefinition> items = new List<AttributeDefinition>();
        public AttributeDefinition this[string tag] => items.FirstOrDefault(a => a.Tag == tag);
        public void Add(AttributeDefinition a) { items.RemoveAll(x => x.Tag == a.Tag); items.Add(a); }
        public IEnumerator<AttributeDefinition> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => items.GetEnumerator();
    }
}

namespace netDxf.Objects
{
    public enum PlotPaperUnits { Inches = 0, Millimeters = 1, Pixels = 2 }

    public class PlotSettings
    {
        public string PaperSizeName { get; set; } = "";
        public Vector2 PaperSize { get; set; } = new Vector2(297, 210);
        public double LeftMargin { get; set; }
        public double RightMargin { get; set; }
        public double BottomMargin { get; set; }
        public double TopMargin { get; set; }
        public PlotPaperUnits PaperUnits { get; set; } = PlotPaperUnits.Millimeters;
    }

    public class Layout : DxfObject
    {
        public Layout(string name) { Name = name; }
        public string Name { get; }
        public PlotSettings PlotSettings { get; set; } = new PlotSettings();
        /// <summary>The paper view of the layout.</summary>
        public Viewport Viewport { get; } = new Viewport();
        public Block AssociatedBlock { get; internal set; }
    }
}

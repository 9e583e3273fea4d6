// Stand-in for netDxf's DXF reader and writer (netDxf.IO). The writer emits an ASCII DXF
// (AC1015 group codes): line types and layers, blocks (with attribute definitions), the
// paper-space layouts as *Paper_Space blocks (each preceded by a 999 comment "LAYOUT <name>"),
// and the model-space entities. Dimensions are written exploded into lines, arcs and texts;
// hatches as solid or pattern HATCH entities with polyline boundaries. The reader takes the same
// entity kinds back (LINE, LWPOLYLINE, POLYLINE/VERTEX, CIRCLE, ARC, TEXT, POINT, INSERT/ATTRIB,
// ATTDEF, VIEWPORT) from these files or from other ASCII DXF files; other entities are skipped.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using netDxf.Blocks;
using netDxf.Entities;
using netDxf.Objects;
using netDxf.Tables;

namespace netDxf.IO
{
    internal static class DxfWriter
    {
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        public static void Write(DxfDocument doc, string file)
        {
            using (var w = new StreamWriter(file, false, new System.Text.UTF8Encoding(false)))
            {
                int handle = 0x100;
                void P(int code, object v) { w.WriteLine(code.ToString().PadLeft(3)); w.WriteLine(v is double d ? d.ToString("0.0##############", Inv) : Convert.ToString(v, Inv)); }
                void Rec(string type, string marker = null) { P(0, type); P(5, (handle++).ToString("X")); if (marker != null) P(100, marker); }
                void Xyz(int code, Vector3 v) { P(code, v.X); P(code + 10, v.Y); P(code + 20, v.Z); }
                void Xy(int code, Vector2 v) { P(code, v.X); P(code + 10, v.Y); }

                // Only $ACADVER and $INSBASE are written to the header, whereas netDxf writes its
                // full set of header variables.
                P(0, "SECTION"); P(2, "HEADER"); P(9, "$ACADVER"); P(1, "AC1015"); P(9, "$INSBASE"); Xyz(10, new Vector3());
                P(0, "ENDSEC");

                P(0, "SECTION"); P(2, "TABLES");
                P(0, "TABLE"); P(2, "LTYPE"); P(70, doc.LineTypes.Count);
                foreach (var lt in doc.LineTypes)
                {
                    Rec("LTYPE", "AcDbSymbolTableRecord"); P(100, "AcDbLinetypeTableRecord"); P(2, lt.Name); P(70, 0); P(3, ""); P(72, 65);
                    P(73, lt.Segments.Count); P(40, lt.Segments.Sum(Math.Abs));
                    foreach (var s in lt.Segments) { P(49, s); P(74, 0); }
                }
                P(0, "ENDTAB");
                P(0, "TABLE"); P(2, "LAYER"); P(70, doc.Layers.Count);
                foreach (var l in doc.Layers)
                {
                    Rec("LAYER", "AcDbSymbolTableRecord"); P(100, "AcDbLayerTableRecord"); P(2, l.Name);
                    P(70, (l.IsFrozen ? 1 : 0) | (l.IsLocked ? 4 : 0));
                    P(62, (short)(l.IsVisible ? Math.Abs((int)l.Color.Index) : -Math.Abs((int)l.Color.Index)));
                    P(6, l.LineType?.Name ?? "Continuous"); P(370, l.Lineweight?.Value ?? -3);
                }
                P(0, "ENDTAB");
                P(0, "ENDSEC");

                void Common(EntityObject e, bool paper)
                {
                    if (paper) P(67, 1);
                    P(8, e.Layer?.Name ?? "0");
                    if (e.LineType != null && !e.LineType.IsByLayerOrBlock) P(6, e.LineType.Name);
                    if (e.Color != null && e.Color.Index != 256) P(62, e.Color.Index);
                    if (e.Lineweight != null && e.Lineweight.Value != -1) P(370, e.Lineweight.Value);
                    if (e.LineTypeScale != 1.0) P(48, e.LineTypeScale);
                }
                void TextRec(string type, EntityObject like, bool paper, Vector3 pos, double h, string value, double rot, TextAlignment al)
                {
                    Rec(type, "AcDbEntity"); Common(like, paper); P(100, "AcDbText"); Xyz(10, pos); P(40, h); P(1, value ?? ""); if (rot != 0) P(50, rot);
                    int a = (int)al, hz, vt;
                    if (a >= 12) { hz = a - 9; vt = 0; } else { hz = a % 3; vt = a < 3 ? 3 : a < 6 ? 2 : a < 9 ? 1 : 0; }
                    if (hz != 0) P(72, hz);
                    if (hz != 0 || vt != 0) Xyz(11, pos);
                }
                void Seg(EntityObject like, bool paper, double x1, double y1, double x2, double y2)
                {
                    Rec("LINE", "AcDbEntity"); Common(like, paper); P(100, "AcDbLine");
                    Xyz(10, new Vector3(x1, y1, 0)); Xyz(11, new Vector3(x2, y2, 0));
                }
                void Label(EntityObject like, bool paper, double x, double y, double h, string s, double rotDeg)
                {
                    rotDeg = ((rotDeg % 360) + 360) % 360;
                    if (rotDeg > 90 && rotDeg <= 270) rotDeg -= 180;   // keep texts readable
                    TextRec("TEXT", like, paper, new Vector3(x, y, 0), h, s, rotDeg, TextAlignment.BaselineCenter);
                }
                // Each dimension becomes loose LINE, ARC and TEXT entities on the dimension's own
                // layer and colour. netDxf instead writes a DIMENSION entity that refers to its
                // own anonymous block.
                void Dim(Dimension d, bool paper)
                {
                    var st = d.Style; double h = st.DIMTXT, tick = h * 0.6;
                    string Fmt(double v, int dec) => v.ToString("F" + Math.Max(0, dec), Inv);
                    if (d is Angular2LineDimension ad)
                    {
                        double cx = ad.StartFirstLine.X, cy = ad.StartFirstLine.Y;
                        double a1 = Math.Atan2(ad.EndFirstLine.Y - ad.StartFirstLine.Y, ad.EndFirstLine.X - ad.StartFirstLine.X) * 180 / Math.PI;
                        double a2 = Math.Atan2(ad.EndSecondLine.Y - ad.StartSecondLine.Y, ad.EndSecondLine.X - ad.StartSecondLine.X) * 180 / Math.PI;
                        double sweep = ((a2 - a1) % 360 + 360) % 360;
                        if (sweep > 180) { var t = a1; a1 = a2; a2 = t; sweep = 360 - sweep; }
                        double r = Math.Abs(ad.Offset);
                        Rec("ARC", "AcDbEntity"); Common(d, paper); P(100, "AcDbCircle"); Xyz(10, new Vector3(cx, cy, 0)); P(40, r);
                        P(100, "AcDbArc"); P(50, ((a1 % 360) + 360) % 360); P(51, ((a2 % 360) + 360) % 360);
                        double mid = (a1 + sweep / 2) * Math.PI / 180;
                        Label(d, paper, cx + (r + h * 0.5) * Math.Cos(mid), cy + (r + h * 0.5) * Math.Sin(mid), h,
                              d.UserText ?? Fmt(sweep, st.DIMADEC) + "%%d", mid * 180 / Math.PI - 90);
                        return;
                    }
                    Vector2 p1, p2; double off, ang;
                    if (d is LinearDimension ld) { p1 = ld.FirstReferencePoint; p2 = ld.SecondReferencePoint; off = ld.Offset; ang = ld.Rotation * Math.PI / 180; }
                    else { var al = (AlignedDimension)d; p1 = al.FirstReferencePoint; p2 = al.SecondReferencePoint; off = al.Offset; ang = Math.Atan2(p2.Y - p1.Y, p2.X - p1.X); }
                    double ux = Math.Cos(ang), uy = Math.Sin(ang), nx = -uy, ny = ux;
                    double bx = (p1.X + p2.X) / 2 + off * nx, by = (p1.Y + p2.Y) / 2 + off * ny;
                    double t1 = (p1.X - bx) * ux + (p1.Y - by) * uy, t2 = (p2.X - bx) * ux + (p2.Y - by) * uy;
                    double q1x = bx + t1 * ux, q1y = by + t1 * uy, q2x = bx + t2 * ux, q2y = by + t2 * uy;
                    if (!st.DIMSE1) Seg(d, paper, p1.X, p1.Y, q1x, q1y);
                    if (!st.DIMSE2) Seg(d, paper, p2.X, p2.Y, q2x, q2y);
                    Seg(d, paper, q1x, q1y, q2x, q2y);
                    foreach (var (qx, qy) in new[] { (q1x, q1y), (q2x, q2y) })   // 45-degree ticks at both ends
                        Seg(d, paper, qx - tick * (ux + nx) / 2, qy - tick * (uy + ny) / 2, qx + tick * (ux + nx) / 2, qy + tick * (uy + ny) / 2);
                    double s = off >= 0 ? 1 : -1;
                    Label(d, paper, (q1x + q2x) / 2 + s * h * 0.4 * nx, (q1y + q2y) / 2 + s * h * 0.4 * ny, h,
                          d.UserText ?? Fmt(Math.Abs(t2 - t1), 2), ang * 180 / Math.PI);
                }
                void Ent(EntityObject e, bool paper)
                {
                    switch (e)
                    {
                        case Line l:
                            Rec("LINE", "AcDbEntity"); Common(e, paper); P(100, "AcDbLine"); Xyz(10, l.StartPoint); Xyz(11, l.EndPoint); break;
                        case LwPolyline lw:
                            Rec("LWPOLYLINE", "AcDbEntity"); Common(e, paper); P(100, "AcDbPolyline"); P(90, lw.Vertexes.Count);
                            P(70, lw.IsClosed ? 1 : 0); if (lw.Elevation != 0) P(38, lw.Elevation);
                            foreach (var v in lw.Vertexes) { Xy(10, v.Location); if (v.Bulge != 0) P(42, v.Bulge); }
                            break;
                        case Polyline pl:
                            Rec("POLYLINE", "AcDbEntity"); Common(e, paper); P(100, "AcDb3dPolyline"); P(66, 1); Xyz(10, new Vector3()); P(70, 8 | (pl.IsClosed ? 1 : 0));
                            foreach (var v in pl.Vertexes) { Rec("VERTEX", "AcDbEntity"); Common(e, paper); P(100, "AcDbVertex"); P(100, "AcDb3dPolylineVertex"); Xyz(10, v.Location); P(70, 32); }
                            Rec("SEQEND", "AcDbEntity"); Common(e, paper); break;
                        case Arc a:
                            Rec("ARC", "AcDbEntity"); Common(e, paper); P(100, "AcDbCircle"); Xyz(10, a.Center); P(40, a.Radius); P(100, "AcDbArc"); P(50, a.StartAngle); P(51, a.EndAngle); break;
                        case Circle c:
                            Rec("CIRCLE", "AcDbEntity"); Common(e, paper); P(100, "AcDbCircle"); Xyz(10, c.Center); P(40, c.Radius); break;
                        case Text t:
                            TextRec("TEXT", e, paper, t.Position, t.Height, t.Value, t.Rotation, t.Alignment); P(100, "AcDbText"); break;
                        case Point pt:
                            Rec("POINT", "AcDbEntity"); Common(e, paper); P(100, "AcDbPoint"); Xyz(10, pt.Location); break;
                        case AttributeDefinition ad:
                            TextRec("ATTDEF", e, paper, ad.Position, ad.Height, Convert.ToString(ad.Value, Inv), 0, TextAlignment.BaselineLeft);
                            P(100, "AcDbAttributeDefinition"); P(3, ad.Prompt ?? ""); P(2, ad.Tag); P(70, 0); break;
                        case Insert ins:
                            Rec("INSERT", "AcDbEntity"); Common(e, paper); P(100, "AcDbBlockReference"); if (ins.Attributes.Count > 0) P(66, 1);
                            P(2, ins.Block?.Name ?? ""); Xyz(10, ins.Position);
                            if (ins.Scale.X != 1 || ins.Scale.Y != 1 || ins.Scale.Z != 1) { P(41, ins.Scale.X); P(42, ins.Scale.Y); P(43, ins.Scale.Z); }
                            if (ins.Rotation != 0) P(50, ins.Rotation);
                            if (ins.Attributes.Count > 0)
                            {
                                foreach (var at in ins.Attributes)
                                {
                                    TextRec("ATTRIB", at, paper, at.Position, at.Height, Convert.ToString(at.Value, Inv), 0, TextAlignment.BaselineLeft);
                                    P(100, "AcDbAttribute"); P(2, at.Tag); P(70, 0);
                                }
                                Rec("SEQEND", "AcDbEntity"); Common(e, paper);
                            }
                            break;
                        case Hatch hh:
                            // Only the first polyline edge of each boundary path is kept, and a
                            // path without one is left out. netDxf writes every edge of each path,
                            // including lines, arcs, ellipses and splines.
                            var loops = hh.BoundaryPaths.Select(p => p.Edges.OfType<LwPolyline>().FirstOrDefault()).Where(p => p != null).ToList();
                            bool solid = hh.Pattern.Name.Equals("SOLID", StringComparison.OrdinalIgnoreCase);
                            Rec("HATCH", "AcDbEntity"); Common(e, paper); P(100, "AcDbHatch"); Xyz(10, new Vector3()); Xyz(210, new Vector3(0, 0, 1));
                            P(2, hh.Pattern.Name); P(70, solid ? 1 : 0); P(71, hh.Associative ? 1 : 0); P(91, loops.Count);
                            foreach (var lp in loops)
                            {
                                P(92, 3); P(72, 1); P(73, 1); P(93, lp.Vertexes.Count);
                                foreach (var v in lp.Vertexes) { Xy(10, v.Location); P(42, v.Bulge); }
                                P(97, 0);
                            }
                            P(75, 0); P(76, (int)hh.Pattern.Type);
                            if (!solid) { P(52, hh.Pattern.Angle); P(41, hh.Pattern.Scale); P(77, 0); P(78, 0); }
                            P(98, 0); break;
                        case Dimension dm: Dim(dm, paper); break;
                        case Viewport vp:
                            Rec("VIEWPORT", "AcDbEntity"); Common(e, paper); P(100, "AcDbViewport"); Xyz(10, vp.Center); P(40, vp.Width); P(41, vp.Height);
                            Xy(12, vp.ViewCenter); P(45, vp.ViewHeight); break;
                    }
                }

                // No BLOCK_RECORD table and no OBJECTS section are written, so paper-space blocks
                // carry their layout only through the 999 comment that DxfReader looks for. netDxf
                // writes the block records and LAYOUT objects.
                var model = doc.Layouts["Model"];
                P(0, "SECTION"); P(2, "BLOCKS");
                foreach (var b in doc.Blocks)
                {
                    var lay = b.Record.Layout;
                    if (lay != null && lay != model) P(999, "LAYOUT " + lay.Name);
                    Rec("BLOCK", "AcDbEntity"); P(8, "0"); P(100, "AcDbBlockBegin"); P(2, b.Name);
                    P(70, b.AttributeDefinitions.Any() ? 2 : 0); Xyz(10, new Vector3()); P(3, b.Name); P(1, "");
                    if (lay != model)
                    {
                        foreach (var ad in b.AttributeDefinitions) Ent(ad, false);
                        foreach (var en in b.Entities) Ent(en, lay != null);
                    }
                    Rec("ENDBLK", "AcDbEntity"); P(8, "0"); P(100, "AcDbBlockEnd");
                }
                P(0, "ENDSEC");
                P(0, "SECTION"); P(2, "ENTITIES");
                foreach (var en in model.AssociatedBlock.Entities) Ent(en, false);
                P(0, "ENDSEC");
                P(0, "EOF");
            }
        }
    }

    internal static class DxfReader
    {
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        class Rec
        {
            public string Type;
            public List<KeyValuePair<int, string>> G = new List<KeyValuePair<int, string>>();
            public string S(int c, string d = null) { foreach (var p in G) if (p.Key == c) return p.Value; return d; }
            public double D(int c, double d = 0) => double.TryParse(S(c), NumberStyles.Float, Inv, out var v) ? v : d;
            public int I(int c, int d = 0) => int.TryParse(S(c), NumberStyles.Integer, Inv, out var v) ? v : d;
            public Vector3 V(int c) => new Vector3(D(c), D(c + 10), D(c + 20));
        }

        public static DxfDocument Read(string file)
        {
            // Group-code pairs, gathered into records that each start at a code 0.
            var lines = File.ReadAllLines(file);
            var recs = new List<Rec>();
            string comment = null;
            for (int i = 0; i + 1 < lines.Length; i += 2)
            {
                // A binary DXF fails here on its first line and throws, whereas netDxf's loader
                // also reads binary DXF files.
                if (!int.TryParse(lines[i].Trim(), out int code)) throw new InvalidDataException("Not an ASCII DXF file: " + file);
                string val = lines[i + 1].Trim();
                if (code == 999) { comment = val; continue; }
                if (code == 0) { recs.Add(new Rec { Type = val }); if (comment != null) recs[recs.Count - 1].G.Add(new KeyValuePair<int, string>(999, comment)); comment = null; }
                else if (recs.Count > 0) recs[recs.Count - 1].G.Add(new KeyValuePair<int, string>(code, val));
            }

            // Layout names by block record handle (OBJECTS section of other writers' files).
            var layoutByRecord = new Dictionary<string, string>();
            foreach (var r in recs.Where(r => r.Type == "LAYOUT"))
            {
                int at = r.G.FindIndex(p => p.Key == 100 && p.Value == "AcDbLayout");
                if (at < 0) continue;
                var rest = r.G.Skip(at).ToList();
                var name = rest.FirstOrDefault(p => p.Key == 1).Value; var rec = rest.FirstOrDefault(p => p.Key == 330).Value;
                if (name != null && rec != null) layoutByRecord[rec] = name;
            }

            var doc = new DxfDocument();
            string section = null;
            Block target = null; bool inBlock = false;
            Layout Paper(string name)
            {
                return doc.Layouts[name] ?? doc.Layouts.Add(new Layout(name));
            }
            Layer LayerOf(Rec r) => doc.Layers[r.S(8, "0")] ?? doc.Layers.Add(new Layer(r.S(8, "0")));
            Block BlockNamed(string n) => doc.Blocks[n] ?? doc.Blocks.Add(new Block(n));
            T Common<T>(T e, Rec r) where T : EntityObject
            {
                e.Layer = LayerOf(r);
                if (r.S(62) != null) e.Color = new AciColor((short)r.I(62));
                if (r.S(6) != null) e.LineType = doc.LineTypes[r.S(6)] ?? new LineType(r.S(6));
                if (r.S(370) != null) e.Lineweight = new Lineweight((short)r.I(370));
                e.LineTypeScale = r.D(48, 1);
                return e;
            }
            Block Into(Rec r)
            {
                if (inBlock) return target;
                if (r.I(67) == 1) return (doc.Layouts.FirstOrDefault(l => l.Name != "Model") ?? Paper("Layout1")).AssociatedBlock;
                return doc.Layouts["Model"].AssociatedBlock;
            }

            for (int i = 0; i < recs.Count; i++)
            {
                var r = recs[i];
                switch (r.Type)
                {
                    case "SECTION": section = r.S(2); continue;
                    case "ENDSEC": section = null; continue;
                }
                if (section == "TABLES")
                {
                    if (r.Type == "LAYER" && r.S(2) != null)
                    {
                        var l = doc.Layers.Add(new Layer(r.S(2)));
                        int col = r.I(62, 7), fl = r.I(70);
                        l.Color = new AciColor((short)Math.Abs(col)); l.IsVisible = col >= 0; l.IsFrozen = (fl & 1) != 0; l.IsLocked = (fl & 4) != 0;
                        if (r.S(370) != null) l.Lineweight = new Lineweight((short)r.I(370));
                        if (r.S(6) != null) l.LineType = new LineType(r.S(6));
                    }
                    else if (r.Type == "LTYPE" && r.S(2) != null)
                        doc.LineTypes.Add(new LineType(r.S(2)) { Segments = r.G.Where(p => p.Key == 49).Select(p => double.Parse(p.Value, Inv)).ToList() });
                    continue;
                }
                if (section != "BLOCKS" && section != "ENTITIES") continue;
                if (r.Type == "BLOCK")
                {
                    string n = r.S(2, "");
                    inBlock = true;
                    if (n.StartsWith("*Model_Space", StringComparison.OrdinalIgnoreCase)) target = doc.Layouts["Model"].AssociatedBlock;
                    else if (n.StartsWith("*Paper_Space", StringComparison.OrdinalIgnoreCase))
                    {
                        string c = r.S(999);
                        string ln = c != null && c.StartsWith("LAYOUT ") ? c.Substring(7)
                                  : r.S(330) != null && layoutByRecord.TryGetValue(r.S(330), out var fromObj) ? fromObj
                                  : "Layout" + (doc.Layouts.Count());
                        target = Paper(ln).AssociatedBlock;
                    }
                    else target = BlockNamed(n);
                    continue;
                }
                if (r.Type == "ENDBLK") { inBlock = false; target = null; continue; }

                // Entity kinds outside this switch, such as MTEXT, ELLIPSE, SPLINE, HATCH and
                // DIMENSION, give no entity here, while netDxf reads them into the document.
                EntityObject e = null;
                switch (r.Type)
                {
                    case "LINE": e = new Line(r.V(10), r.V(11)); break;
                    case "LWPOLYLINE":
                        var verts = new List<LwPolylineVertex>();
                        foreach (var p in r.G)
                        {
                            if (p.Key == 10) verts.Add(new LwPolylineVertex(double.Parse(p.Value, Inv), 0));
                            else if (p.Key == 20 && verts.Count > 0) verts[verts.Count - 1].Location = new Vector2(verts[verts.Count - 1].Location.X, double.Parse(p.Value, Inv));
                            else if (p.Key == 42 && verts.Count > 0) verts[verts.Count - 1].Bulge = double.Parse(p.Value, Inv);
                        }
                        e = new LwPolyline(verts, (r.I(70) & 1) != 0) { Elevation = r.D(38) }; break;
                    case "POLYLINE":
                        var pv = new List<PolylineVertex>();
                        while (i + 1 < recs.Count && recs[i + 1].Type == "VERTEX") { i++; var v = recs[i].V(10); pv.Add(new PolylineVertex(v.X, v.Y, v.Z)); }
                        if (i + 1 < recs.Count && recs[i + 1].Type == "SEQEND") i++;
                        e = new Polyline(pv, (r.I(70) & 1) != 0); break;
                    case "CIRCLE": e = new Circle(r.V(10), r.D(40)); break;
                    case "ARC": e = new Arc(r.V(10), r.D(40), r.D(50), r.D(51)); break;
                    case "TEXT":
                        int hz = r.I(72), vt = r.I(73);
                        var al = hz >= 3 ? (TextAlignment)(hz + 9) : (TextAlignment)((vt == 3 ? 0 : vt == 2 ? 3 : vt == 1 ? 6 : 9) + hz);
                        e = new Text(r.S(1, ""), (hz != 0 || vt != 0) && r.S(11) != null ? r.V(11) : r.V(10), r.D(40, 1)) { Rotation = r.D(50), Alignment = al }; break;
                    case "POINT": e = new Point(r.D(10), r.D(20), r.D(30)); break;
                    case "VIEWPORT":
                        e = new Viewport { Center = r.V(10), Width = r.D(40), Height = r.D(41), ViewCenter = new Vector2(r.D(12), r.D(22)), ViewHeight = r.D(45) }; break;
                    case "ATTDEF":
                        var def = Common(new AttributeDefinition(r.S(2, "")) { Position = r.V(10), Height = r.D(40, 1), Prompt = r.S(3, ""), Value = r.S(1) }, r);
                        if (inBlock && target?.Record.Layout == null) target.AttributeDefinitions.Add(def); else Into(r).Entities.Add(def);
                        continue;
                    case "INSERT":
                        var ins = new Insert(BlockNamed(r.S(2, "")), r.V(10)) { Scale = new Vector3(r.D(41, 1), r.D(42, 1), r.D(43, 1)), Rotation = r.D(50) };
                        while (i + 1 < recs.Count && recs[i + 1].Type == "ATTRIB")
                        {
                            i++;
                            var at = ins.Attributes.FirstOrDefault(a => a.Tag == recs[i].S(2));
                            if (at != null) at.Value = recs[i].S(1);
                        }
                        if (i + 1 < recs.Count && recs[i + 1].Type == "SEQEND") i++;
                        e = ins; break;
                }
                if (e != null) Into(r).Entities.Add(Common(e, r));
            }
            return doc;
        }
    }
}

// Tests of MitaRen through its own code: the project model written to XML and read back,
// and a terrain triangulated.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using MitaRen;
using ValriLix;
using ValriLix.Dtm;
using ValriLix.Entities;
using Xunit;

/// <summary>
/// Each test builds its data through MitaRen's and ValriLix's public calls and checks only values
/// it set or can work out by hand.
/// </summary>
public class MitaRenTests
{
    [Fact]
    public void ProjectWrittenToXmlReadsBackWithItsValues()
    {
        // The project is filled in two places: tagged entries in the global project database, and
        // a stage, support, topo points and a results graph in the current site model.
        var prj = new DeepExProject();
        prj.GlobalProjectDB.AddBeamSection(new BeamSectionDx { Tag = "HEB300", Name = "HEB 300", H = 0.3, Bf = 0.3, Type = dxTypes.beam.HBEAM });
        prj.GlobalProjectDB.AddNode(new NodeDx(1.5, 2.5, -3) { Tag = "N1", Name = "Node 1" });
        prj.GlobalProjectDB.AddHydraulicSection(new HydraulicSectionDx { Tag = "HYD_0", BeamMain = new BeamSectionDx { H = 0.4, Bf = 0.25 }, ConnectorStart = new StrutConnector { Id = "C1", PlateCountStrut = 4 } });
        SiteModelDx model = prj.CurrentModel();
        model.CreateNewStage("STAGE_0", "Excavation");
        var sup = new SupportDx { Tag = "SUP_000", Name = "Strut 1", isHydraulic = true };
        // The test expects azimuth 90 and length 12 from (0, 0) to put the support's end at x 12,
        // y 0.
        sup.SetupSupportByNodesAndAzimuth(new Vertex(0, 0, -2), 90, 12, 0.5, 0.4);
        sup.Components.AddComponent(new HydraulicComponentDx { Length = 1.25, Type = 4, usePosition = true });
        model.AddSupport(sup);
        model.AddTopoPointCollection(new List<sTopoPoint> { new sTopoPoint { Name = "P1", x = 1, y = 2, z = 3 } });
        var graph = new GraphDx { Tag = "GRAPH_W1_STAGE_0", ParentTag = "W1", MainAxisIndex = 0 };
        var axis = new GraphAxisDx { Name = "Moment", GraphType = GraphDx.GraphAxisDefinitions.WalesResults.M, hasBeforeAfterValues = true };
        axis.SetValues(new[] { 1.0, 2.0 }, new[] { 3.0, 4.0 });
        graph.Axes.Add(axis);
        model.AddResultsGraph(graph);

        // A fresh GUID keeps parallel runs from sharing one file, and the finally block deletes it
        // even when an assertion fails.
        string file = Path.Combine(Path.GetTempPath(), "mitaren_test_" + Guid.NewGuid() + ".xml");
        try
        {
            Assert.True(prj.ExportToXML(file));
            DeepExProject back = DeepExProject.ImportFromXML(file);
            Assert.NotNull(back);
            // The dictionaries are rebuilt after import and before any lookup by tag below.
            back.RegenerateDictionaries();
            Assert.Equal(0.3, back.GlobalProjectDB.GetBeamSectionByTag("HEB300").Bf);
            Assert.Equal(-3, back.GlobalProjectDB.GetNodeByTag("N1").z);
            Assert.Equal(4, back.GlobalProjectDB.GetHydraulicSectionByTag("HYD_0").ConnectorStart.PlateCountStrut);
            SiteModelDx m = back.CurrentModel();
            Assert.Equal("Excavation", m.GetStageByTag("STAGE_0").Name);
            SupportDx s = m.SupportsList.Single();
            Assert.True(s.isHydraulic);
            Assert.Equal(12, s.Dimension.x);
            Vertex end = s.GetEndPoint();
            // The end point is computed rather than stored, so it is compared to nine decimals
            // instead of exactly.
            Assert.Equal(12, end.x, 9);
            Assert.Equal(0, end.y, 9);
            Assert.Equal(1.25, s.Components.GetHydraulicComponents().Single().Length);
            Assert.Equal(3, m.ActivePoints().Points[0].z);
            GraphAxisDx a = m.ResultGraphsList.Single().Axes.Single();
            // The before and after arrays must come back separately and in order.
            Assert.Equal(new[] { 1.0, 2.0 }, a.Values);
            Assert.Equal(new[] { 3.0, 4.0 }, a.ValuesAfter);
        }
        finally { File.Delete(file); }
    }

    [Fact]
    public void PointsAreTriangulatedIntoADelaunayMesh()
    {
        // A 3 x 3 grid with its centre raised, plus one point off the grid.
        var pts = new List<sTopoPoint>();
        // The grid runs from 0 to 20 on both axes in steps of 10, and only (10, 10) has z 5.
        for (int j = 0; j < 3; j++)
            for (int i = 0; i < 3; i++)
                pts.Add(new sTopoPoint { x = i * 10, y = j * 10, z = (i == 1 && j == 1) ? 5 : 0 });
        // (14, 3) sits inside the lower-right grid cell, so the cells cannot all be split the same
        // way.
        pts.Add(new sTopoPoint { x = 14, y = 3, z = 1 });
        var dtm = new sDtm();
        dtm.importFromTopoPoints(pts);
        dtm.Triangulate();
        sDtmLite lite = dtm.generateDTMlite();

        // The convex hull is the 20 x 20 square: the triangle areas add up to 400, none empty.
        double total = 0;
        foreach (var t in lite.triangleList)
        {
            var a = lite.vertexList[t.v0]; var b = lite.vertexList[t.v1]; var c = lite.vertexList[t.v2];
            // Half the cross product gives a signed area. For (0,0), (10,0), (0,10) it is (10*10 -
            // 0*0) / 2 = 50, and it is positive only for counterclockwise order.
            double area = ((b.x - a.x) * (c.y - a.y) - (c.x - a.x) * (b.y - a.y)) / 2;
            Assert.True(area > 1e-9, "counterclockwise, non-empty");
            total += area;
            // Delaunay: no other point lies inside a triangle's circumcircle.
            foreach (var p in lite.vertexList)
            {
                if (p == a || p == b || p == c) continue;
                // The four corners of a grid cell lie on one circle, so InCircle is zero there,
                // and a small tolerance keeps such points from failing the test.
                Assert.True(InCircle(a, b, c, p) <= 1e-6);
            }
        }
        Assert.Equal(400, total, 6);
        // 10 points, 4 on the hull corners and 4 more on hull edges: 2n - 2 - h = 2*10 - 2 - 8.
        Assert.Equal(10, lite.triangleList.Count);

        // Elevation inside the mesh is interpolated from the containing triangle.
        var probe = new sDtmVertexL { x = 10, y = 10 };
        // The probe is the raised centre vertex itself, so every triangle found there has z 5 at
        // that point.
        var tris = dtm.FindTriangleContainingPointInRange(probe, true, dtm.VertexSearchRange);
        Assert.NotEmpty(tris);
        Assert.Equal(5, dtm.InterpolatePointElevationInTriangle(10, 10, tris[0].id), 9);
        // (30, 30) lies outside the 20 by 20 hull, so no triangle contains it.
        Assert.Empty(dtm.FindTriangleContainingPointInRange(new sDtmVertexL { x = 30, y = 30 }, true, dtm.VertexSearchRange));
    }

    [Fact]
    public void TerrainKeepsItsListsAndLookupsInStepThroughImportTriangulationAndSplit()
    {
        // Points whose ids are not list positions, imported into a model that already holds a terrain.
        var dtm = new sDtm();
        // After the second import the model holds 4 vertices, not 5, so importing the light model
        // drops this earlier point.
        dtm.importFromTopoPoints(new List<sTopoPoint> { new sTopoPoint { x = 5, y = 5 } });
        var lite = new sDtmLite();
        lite.vertexList.Add(new sDtmVertexL { id = 10, x = 0, y = 0, z = 0 });
        lite.vertexList.Add(new sDtmVertexL { id = 20, x = 10, y = 0, z = 10 });
        lite.vertexList.Add(new sDtmVertexL { id = 30, x = 10, y = 10, z = 20 });
        lite.vertexList.Add(new sDtmVertexL { id = 40, x = 0, y = 10, z = 10 });
        dtm.importFromDTMlite(lite);
        Assert.Equal(4, dtm.vertexList.Count);
        dtm.Triangulate();
        var tris = dtm.FindTriangleContainingPointInRange(new sDtmVertexL { x = 2, y = 3 }, true, dtm.VertexSearchRange);
        // The four corners lie on the plane z = x + y, so whichever triangle holds (2, 3), the
        // result is 2 + 3 = 5.
        Assert.Equal(5, dtm.InterpolatePointElevationInTriangle(2, 3, tris[0].id), 9);

        // A committed split across the square: its points run from end to end once each, and the
        // public triangle list holds the same triangles as the model.
        List<sDtmVertexL> line = dtm.SplitByLine(new sDtmVertexL { x = 2, y = 1 }, new sDtmVertexL { x = 8, y = 9 }, true, true, true);
        // Each point is keyed by its coordinates, so equal counts mean no point repeats along the
        // split line.
        Assert.Equal(line.Count, line.Select(v => v.x + "," + v.y).Distinct().Count());
        Assert.Equal(dtm.generateDTMlite().triangleList.Count, dtm.triangleList.Count);
    }

    [Fact]
    public void LargePolygonIsTriangulatedWhole()
    {
        // A convex polygon of 1200 vertices clips into 1200 - 2 triangles.
        var polygon = new ValriLix.sMath.Triangulations.triangulationPolyline();
        // All 1200 vertices lie on the unit circle, so the polygon is convex.
        for (int i = 0; i < 1200; i++)
            polygon.AddVertex(Math.Cos(2 * Math.PI * i / 1200), Math.Sin(2 * Math.PI * i / 1200));
        // Ear clipping a polygon of n vertices yields n - 2 triangles, here 1200 - 2.
        Assert.Equal(1198, polygon.GenerateTriangles().Count);
    }

    /// <summary>
    /// Returns a positive value when d lies inside the circumcircle of a counterclockwise a, b, c,
    /// and zero when d lies on it.
    /// </summary>
    static double InCircle(sDtmVertexL a, sDtmVertexL b, sDtmVertexL c, sDtmVertexL d)
    {
        // Shifting every point by d puts d at the origin, which reduces the test to a 3 by 3
        // determinant.
        double ax = a.x - d.x, ay = a.y - d.y, bx = b.x - d.x, by = b.y - d.y, cx = c.x - d.x, cy = c.y - d.y;
        return (ax * ax + ay * ay) * (bx * cy - cx * by) - (bx * bx + by * by) * (ax * cy - cx * ay) + (cx * cx + cy * cy) * (ax * by - bx * ay);
    }
}

' Builds the 3D mesh of a footing slab as a prism extruded from its outline, and keeps the
' footing's per-stage load and activity arrays in step with the stages. Three builders share one
' topology: GeneratePathPTS gives the outline, its points become a top ring and a bottom ring, the
' caps are fan-triangulated and the walls are split into triangle pairs, and the mesh is either
' stored in graphicObjectsSlab or drawn at once. Pile graphics are handed on to each pile's own
' update methods. Stage changes go through RedimStages and CopyStage, and every per-stage array,
' spring arrays included, must keep one upper bound, because P's upper bound is read as the stage
' count. Corner and centre helpers return nodes moved into a wall frame by rotation and
' TransformCoordinatesXref.
Imports MathNet.Numerics.Integration

Imports MathNet.Numerics
Imports ZedGraph
Imports System.Windows.Forms
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.IO
Imports MathNet.Numerics.LinearAlgebra
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports DevExpress.Utils.MVVM
Imports System.Reflection
Imports System.Linq
Imports netDxf

Partial Module MOD_Footings
    Partial Public Class Footing

        'slab'

        'loads'

        'rotation'

        'collection of piles'
        'result model'
        'area load'
        'linear load'


        Public Sub updatePreanalysisSlab(ByRef wireoffset As Double)
            ' After this method, graphicObjectsSlab holds exactly one slab prism, because the list
            ' is cleared before the new object is added.
            Dim f As New GraphicsObjectInt()
            'find path at sub stage'
            Dim pathX() As Double
            Dim pathY() As Double
            ' Every later size and index is derived from n = pathX.GetUpperBound(0) + 1 outline
            ' points, and pathY is read with the same indices, so both arrays must have the same
            ' length.
            GeneratePathPTS(pathX, pathY, True, False)
            ''render faces'
            ''render wire'
            f.renderingStyle = 1
            ' Each ring has n vertices of three floats, so 6n floats hold both rings. Vertex k
            ' (0..n-1) is on top, and vertex n+k is the same outline point on the bottom. A
            ' four-point outline gives 24 floats, which is 8 vertices.
            ReDim f.vertices((6 * (pathX.GetUpperBound(0) + 1)) - 1)
            ReDim f.Wirevertices((6 * (pathX.GetUpperBound(0) + 1)) - 1)
            ReDim f.colors((6 * (pathX.GetUpperBound(0) + 1)) - 1)
            ReDim f.Wirecolors((6 * (pathX.GetUpperBound(0) + 1)) - 1)
            ' With U as the upper bound, the two fan caps need 6(U-1) entries and the walls need
            ' 6(U+1) entries, 12U in total.
            ReDim f.indices((12 * pathX.GetUpperBound(0)) + 5)
            ' The wire is a line list with three segments per outline point (top edge, bottom edge
            ' and vertical edge), two indices each, so it has 6n entries. A four-point outline
            ' gives 12 segments.
            ReDim f.Wireindices((6 * (pathX.GetUpperBound(0) + 1)) - 1)
            Dim cc As Integer = 0
            For i = 0 To pathX.GetUpperBound(0)
                f.vertices(cc) = pathX(i)
                f.vertices(cc + 1) = pathY(i)
                f.vertices(cc + 2) = T
                f.Wirevertices(cc) = pathX(i)
                f.Wirevertices(cc + 1) = pathY(i)
                ' The wire copy sits wireoffset above the top face and, in the next loop,
                ' wireoffset below the bottom face, so the outline lines stand just clear of the
                ' shaded caps.
                f.Wirevertices(cc + 2) = T + wireoffset
                cc += 3
            Next
            For i = 0 To pathX.GetUpperBound(0)
                f.vertices(cc) = pathX(i)
                f.vertices(cc + 1) = pathY(i)
                f.vertices(cc + 2) = 0
                f.Wirevertices(cc) = pathX(i)
                f.Wirevertices(cc + 1) = pathY(i)
                f.Wirevertices(cc + 2) = -wireoffset
                cc += 3
            Next
            cc = 0
            ' Every vertex gets the same LightGray, with each 0-255 channel divided by 255 into
            ' the 0-1 range. The second loop covers the bottom ring, so colors lines up one-to-one
            ' with vertices.
            For i = 0 To pathX.GetUpperBound(0)
                Dim coll As Color
                coll = System.Drawing.Color.LightGray
                f.colors(cc) = coll.R / 255
                f.colors(cc + 1) = coll.G / 255
                f.colors(cc + 2) = coll.B / 255
                cc += 3
            Next
            For i = 0 To pathX.GetUpperBound(0)
                Dim coll As Color
                coll = System.Drawing.Color.LightGray
                f.colors(cc) = coll.R / 255
                f.colors(cc + 1) = coll.G / 255
                f.colors(cc + 2) = coll.B / 255
                cc += 3
            Next
            'define indices for shape'
            cc = 0
            ' Caps are triangulated as a fan from vertex 0: triangles (0, i, i+1) on top, and the
            ' same triangles shifted by n on the bottom. A fan covers the outline correctly only
            ' when every diagonal from the first point stays inside it, as for a convex outline.
            ' Four points give (0,1,2) and (0,2,3) per cap.
            For i = 1 To pathX.GetUpperBound(0) - 1
                f.indices(cc) = 0
                f.indices(cc + 1) = i
                f.indices(cc + 2) = i + 1
                f.indices(cc + 3) = pathX.GetUpperBound(0) + 1 + 0
                f.indices(cc + 4) = pathX.GetUpperBound(0) + 1 + i
                f.indices(cc + 5) = pathX.GetUpperBound(0) + 1 + i + 1
                cc += 6
            Next
            ' Each wall quad between outline points i and i+1 is split into triangles (i, i+1,
            ' n+i) and (n+i, n+i+1, i+1), which share the diagonal from i+1 to n+i.
            For i = 0 To pathX.GetUpperBound(0) - 1
                f.indices(cc) = i
                f.indices(cc + 1) = i + 1
                f.indices(cc + 2) = pathX.GetUpperBound(0) + 1 + i
                f.indices(cc + 3) = pathX.GetUpperBound(0) + 1 + i
                f.indices(cc + 4) = pathX.GetUpperBound(0) + 1 + i + 1
                f.indices(cc + 5) = i + 1
                cc += 6
            Next
            ''for face side'
            f.indices(cc) = 0
            f.indices(cc + 1) = (pathX.GetUpperBound(0) - 1) + 1
            f.indices(cc + 2) = pathX.GetUpperBound(0) + 1 + 0
            f.indices(cc + 3) = pathX.GetUpperBound(0) + 1 + 0
            f.indices(cc + 4) = pathX.GetUpperBound(0) + 1 + (pathX.GetUpperBound(0) - 1) + 1
            f.indices(cc + 5) = (pathX.GetUpperBound(0) - 1) + 1
            cc = 0
            ' Here U+i+1 equals n+i, so the three pairs are the top edge (i, i+1), the bottom edge
            ' (n+i, n+i+1) and the vertical edge (i, n+i).
            For i = 0 To pathX.GetUpperBound(0) - 1
                f.Wireindices(cc) = i
                f.Wireindices(cc + 1) = i + 1
                f.Wireindices(cc + 2) = pathX.GetUpperBound(0) + i + 1
                f.Wireindices(cc + 3) = pathX.GetUpperBound(0) + i + 2
                f.Wireindices(cc + 4) = i
                f.Wireindices(cc + 5) = pathX.GetUpperBound(0) + i + 1
                cc += 6
            Next
            ' The closing segments join the last point to the first on both rings (U to 0, and
            ' 2n-1 to n) and add the last vertical edge (U to 2n-1). This fills the final six wire
            ' entries exactly.
            f.Wireindices(cc) = pathX.GetUpperBound(0)
            f.Wireindices(cc + 1) = 0
            f.Wireindices(cc + 2) = pathX.GetUpperBound(0) + pathX.GetUpperBound(0) + 1
            f.Wireindices(cc + 3) = pathX.GetUpperBound(0) + 1
            f.Wireindices(cc + 4) = pathX.GetUpperBound(0)
            f.Wireindices(cc + 5) = pathX.GetUpperBound(0) + pathX.GetUpperBound(0) + 1
            cc = 0
            'add pile objects'
            graphicObjectsSlab.Clear()
            graphicObjectsSlab.Add(f)
        End Sub

        ''' <summary>
        ''' For every pile, this refreshes either the undeformed 3D geometry or the deformed
        ''' geometry at stage ist scaled by scale. The parameters are untyped, so their values are
        ''' passed on late-bound.
        ''' </summary>
        Public Sub updatepilegraphics(ist, deformed, scale)
            For k = 0 To Piles.Count - 1
                If deformed = False Then
                    ' Z - Z is zero for any finite Z, so undeformed piles get a zero vertical
                    ' coordinate and a final argument of 0, while the deformed branch passes the
                    ' pile's real Z.
                    Piles(k).MyPile.updateGraphics3D(Piles(k).MyPile.X, Piles(k).MyPile.Y, Piles(k).MyPile.Z - Piles(k).MyPile.Z, 0)
                Else
                    Piles(k).MyPile.updateGraphics3Ddeformed(Piles(k).MyPile.X, Piles(k).MyPile.Y, Piles(k).MyPile.Z, scale, ist)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Runs only when CapMeshResults has entries. It overwrites every Y3D value of each pile's
        ''' stress points at stage ist with that pile's localY, so all points of one pile share one
        ''' Y coordinate. Every pile needs a StressPoints entry at index ist, or the lookup fails.
        ''' </summary>
        Public Sub updatepileresultsgraphics(ist, ids)
            If CapMeshResults.Count > 0 Then
                For i = 0 To Piles.Count - 1
                    For j = 0 To Piles(i).MyPile.MyRes.StressPoints(ist).Y3D.Count - 1
                        Piles(i).MyPile.MyRes.StressPoints(ist).Y3D(j) = Piles(i).localY
                    Next
                    Dim YC As Double = Piles(i).MyPile.MyPile.Li(Piles(i).MyPile.MyPile.Li.Count - 1).Lf
                Next
            End If
        End Sub

        Public Sub update3D(ByRef wireoffset As Double, ByRef xoffset As Double, ByRef yoffset As Double)

            ' Same prism as updatePreanalysisSlab, except that each vertex is shifted by xg and yg
            ' in plan and by zg plus z in height. The object is appended to graphicObjectsSlab
            ' without clearing it, so repeated calls pile up slab objects unless the list is
            ' cleared first.
            Dim f As New GraphicsObjectInt()
            'find path at sub stage'
            Dim pathX() As Double
            Dim pathY() As Double
            GeneratePathPTS(pathX, pathY, True, False)
            ''render faces'
            ''render wire'
            f.renderingStyle = 1
            ReDim f.vertices((6 * (pathX.GetUpperBound(0) + 1)) - 1)
            ReDim f.Wirevertices((6 * (pathX.GetUpperBound(0) + 1)) - 1)
            ReDim f.colors((6 * (pathX.GetUpperBound(0) + 1)) - 1)
            ReDim f.Wirecolors((6 * (pathX.GetUpperBound(0) + 1)) - 1)
            ReDim f.indices((12 * pathX.GetUpperBound(0)) + 5)
            ReDim f.Wireindices((6 * (pathX.GetUpperBound(0) + 1)) - 1)
            Dim cc As Integer = 0
            For i = 0 To pathX.GetUpperBound(0)
                f.vertices(cc) = pathX(i) + xg
                f.vertices(cc + 1) = pathY(i) + yg
                f.vertices(cc + 2) = T + zg + z
                f.Wirevertices(cc) = pathX(i) + xg
                f.Wirevertices(cc + 1) = pathY(i) + yg
                ' Here the wire vertices equal the face vertices, with no wire offset, so the
                ' outline lines lie in the cap planes.
                f.Wirevertices(cc + 2) = 1 * T + zg + z
                cc += 3
            Next
            For i = 0 To pathX.GetUpperBound(0)
                f.vertices(cc) = pathX(i) + xg
                f.vertices(cc + 1) = pathY(i) + yg
                f.vertices(cc + 2) = 0 + zg + z
                f.Wirevertices(cc) = pathX(i) + xg
                f.Wirevertices(cc + 1) = pathY(i) + yg
                f.Wirevertices(cc + 2) = 0 + zg + z
                cc += 3
            Next
            cc = 0
            For i = 0 To pathX.GetUpperBound(0)
                Dim coll As Color
                coll = System.Drawing.Color.LightGray
                f.colors(cc) = coll.R / 255
                f.colors(cc + 1) = coll.G / 255
                f.colors(cc + 2) = coll.B / 255
                cc += 3
            Next
            For i = 0 To pathX.GetUpperBound(0)
                Dim coll As Color
                coll = System.Drawing.Color.LightGray
                f.colors(cc) = coll.R / 255
                f.colors(cc + 1) = coll.G / 255
                f.colors(cc + 2) = coll.B / 255
                cc += 3
            Next
            'define indices for shape'
            cc = 0
            ' The index layout (fan caps, split wall quads, closing wall and line-list wire)
            ' matches updatePreanalysisSlab exactly, so a change to the topology must be made in
            ' all three builders.
            For i = 1 To pathX.GetUpperBound(0) - 1
                f.indices(cc) = 0
                f.indices(cc + 1) = i
                f.indices(cc + 2) = i + 1
                f.indices(cc + 3) = pathX.GetUpperBound(0) + 1 + 0
                f.indices(cc + 4) = pathX.GetUpperBound(0) + 1 + i
                f.indices(cc + 5) = pathX.GetUpperBound(0) + 1 + i + 1
                cc += 6
            Next
            For i = 0 To pathX.GetUpperBound(0) - 1
                f.indices(cc) = i
                f.indices(cc + 1) = i + 1
                f.indices(cc + 2) = pathX.GetUpperBound(0) + 1 + i
                f.indices(cc + 3) = pathX.GetUpperBound(0) + 1 + i
                f.indices(cc + 4) = pathX.GetUpperBound(0) + 1 + i + 1
                f.indices(cc + 5) = i + 1
                cc += 6
            Next
            ''for face side'
            f.indices(cc) = 0
            f.indices(cc + 1) = (pathX.GetUpperBound(0) - 1) + 1
            f.indices(cc + 2) = pathX.GetUpperBound(0) + 1 + 0
            f.indices(cc + 3) = pathX.GetUpperBound(0) + 1 + 0
            f.indices(cc + 4) = pathX.GetUpperBound(0) + 1 + (pathX.GetUpperBound(0) - 1) + 1
            f.indices(cc + 5) = (pathX.GetUpperBound(0) - 1) + 1
            cc = 0
            For i = 0 To pathX.GetUpperBound(0) - 1
                f.Wireindices(cc) = i
                f.Wireindices(cc + 1) = i + 1
                f.Wireindices(cc + 2) = pathX.GetUpperBound(0) + i + 1
                f.Wireindices(cc + 3) = pathX.GetUpperBound(0) + i + 2
                f.Wireindices(cc + 4) = i
                f.Wireindices(cc + 5) = pathX.GetUpperBound(0) + i + 1
                cc += 6
            Next
            f.Wireindices(cc) = pathX.GetUpperBound(0)
            f.Wireindices(cc + 1) = 0
            f.Wireindices(cc + 2) = pathX.GetUpperBound(0) + pathX.GetUpperBound(0) + 1
            f.Wireindices(cc + 3) = pathX.GetUpperBound(0) + 1
            f.Wireindices(cc + 4) = pathX.GetUpperBound(0)
            f.Wireindices(cc + 5) = pathX.GetUpperBound(0) + pathX.GetUpperBound(0) + 1
            cc = 0
            'add pile objects'
            graphicObjectsSlab.Add(f)
        End Sub
        ''' <summary>
        ''' Builds the same mesh at the outline's own coordinates, with no offsets and with wire
        ''' vertices equal to face vertices. Instead of storing it, it draws it at once: the wire
        ''' through drawWire, then the faces through drawGraphicsOpacity with argument 1. Nothing is
        ''' added to graphicObjectsSlab.
        ''' </summary>
        Public Sub draw3d(ByRef wireoffset As Double, ByRef xoffset As Double, ByRef yoffset As Double)
            'create shaded faces from objects'
            Dim f As New GraphicsObjectInt()
            'find path at sub stage'
            Dim pathX() As Double
            Dim pathY() As Double
            GeneratePathPTS(pathX, pathY, True, False)
            ''render faces'
            ''render wire'
            f.renderingStyle = 1
            ReDim f.vertices((6 * (pathX.GetUpperBound(0) + 1)) - 1)
            ReDim f.Wirevertices((6 * (pathX.GetUpperBound(0) + 1)) - 1)
            ReDim f.colors((6 * (pathX.GetUpperBound(0) + 1)) - 1)
            ReDim f.Wirecolors((6 * (pathX.GetUpperBound(0) + 1)) - 1)
            ReDim f.indices((12 * pathX.GetUpperBound(0)) + 5)
            ReDim f.Wireindices((6 * (pathX.GetUpperBound(0) + 1)) - 1)
            Dim cc As Integer = 0
            For i = 0 To pathX.GetUpperBound(0)
                f.vertices(cc) = pathX(i)
                f.vertices(cc + 1) = pathY(i)
                f.vertices(cc + 2) = T
                f.Wirevertices(cc) = pathX(i)
                f.Wirevertices(cc + 1) = pathY(i)
                f.Wirevertices(cc + 2) = 1 * T
                cc += 3
            Next
            For i = 0 To pathX.GetUpperBound(0)
                f.vertices(cc) = pathX(i)
                f.vertices(cc + 1) = pathY(i)
                f.vertices(cc + 2) = 0
                f.Wirevertices(cc) = pathX(i)
                f.Wirevertices(cc + 1) = pathY(i)
                f.Wirevertices(cc + 2) = 0
                cc += 3
            Next
            cc = 0
            For i = 0 To pathX.GetUpperBound(0)
                Dim coll As Color
                coll = System.Drawing.Color.LightGray
                f.colors(cc) = coll.R / 255
                f.colors(cc + 1) = coll.G / 255
                f.colors(cc + 2) = coll.B / 255
                cc += 3
            Next
            For i = 0 To pathX.GetUpperBound(0)
                Dim coll As Color
                coll = System.Drawing.Color.LightGray
                f.colors(cc) = coll.R / 255
                f.colors(cc + 1) = coll.G / 255
                f.colors(cc + 2) = coll.B / 255
                cc += 3
            Next
            'define indices for shape'
            cc = 0
            For i = 1 To pathX.GetUpperBound(0) - 1
                f.indices(cc) = 0
                f.indices(cc + 1) = i
                f.indices(cc + 2) = i + 1
                f.indices(cc + 3) = pathX.GetUpperBound(0) + 1 + 0
                f.indices(cc + 4) = pathX.GetUpperBound(0) + 1 + i
                f.indices(cc + 5) = pathX.GetUpperBound(0) + 1 + i + 1
                cc += 6
            Next
            For i = 0 To pathX.GetUpperBound(0) - 1
                f.indices(cc) = i
                f.indices(cc + 1) = i + 1
                f.indices(cc + 2) = pathX.GetUpperBound(0) + 1 + i
                f.indices(cc + 3) = pathX.GetUpperBound(0) + 1 + i
                f.indices(cc + 4) = pathX.GetUpperBound(0) + 1 + i + 1
                f.indices(cc + 5) = i + 1
                cc += 6
            Next
            ''for face side'
            f.indices(cc) = 0
            f.indices(cc + 1) = (pathX.GetUpperBound(0) - 1) + 1
            f.indices(cc + 2) = pathX.GetUpperBound(0) + 1 + 0
            f.indices(cc + 3) = pathX.GetUpperBound(0) + 1 + 0
            f.indices(cc + 4) = pathX.GetUpperBound(0) + 1 + (pathX.GetUpperBound(0) - 1) + 1
            f.indices(cc + 5) = (pathX.GetUpperBound(0) - 1) + 1
            cc = 0
            For i = 0 To pathX.GetUpperBound(0) - 1
                f.Wireindices(cc) = i
                f.Wireindices(cc + 1) = i + 1
                f.Wireindices(cc + 2) = pathX.GetUpperBound(0) + i + 1
                f.Wireindices(cc + 3) = pathX.GetUpperBound(0) + i + 2
                f.Wireindices(cc + 4) = i
                f.Wireindices(cc + 5) = pathX.GetUpperBound(0) + i + 1
                cc += 6
            Next
            f.Wireindices(cc) = pathX.GetUpperBound(0)
            f.Wireindices(cc + 1) = 0
            f.Wireindices(cc + 2) = pathX.GetUpperBound(0) + pathX.GetUpperBound(0) + 1
            f.Wireindices(cc + 3) = pathX.GetUpperBound(0) + 1
            f.Wireindices(cc + 4) = pathX.GetUpperBound(0)
            f.Wireindices(cc + 5) = pathX.GetUpperBound(0) + pathX.GetUpperBound(0) + 1
            cc = 0
            'add pile objects'
            f.drawWire()
            f.drawGraphicsOpacity(1)

        End Sub

        ''' <summary>
        ''' Every per-stage array is sized to the larger of the last stage index in ST and nST_MAX,
        ''' and ReDim without Preserve fills each slot with 0 or False. Example: ST.S.Count = 3 and
        ''' nST_MAX = 5 give indices 0..5; with n1 = 1, stage 0 is inactive and stages 1 to 5 are
        ''' active.
        ''' </summary>
        Public Sub SetDefault(ByVal X As Double, ByVal Z As Double, ByRef nF As Integer, ByVal n1 As Integer, ByRef ST As StageHolder, ByVal nU As Integer, ByVal nST_MAX As Integer)
            'initialize all data with default settings'
            Dim i As Integer
            Dim lastStage As Integer = ST.S.Count - 1
            Dim maxStage As Integer = Math.Max(lastStage, nST_MAX)
            ReDim Me.IsActive(maxStage)
            ReDim Me.Mx(maxStage)
            ReDim Me.Myy(maxStage)
            ReDim Me.Torsion(maxStage)
            ReDim Me.P(maxStage)
            ReDim Me.Vx(maxStage)
            ReDim Me.Vy(maxStage)
            ReDim Me.TreatAsPointLoad(maxStage)
            ReDim Me.AverageLoad(maxStage)
            ' The RestrainSlabSprings arrays get the same upper bound, so one stage number indexes
            ' every per-stage array.
            For k = 0 To Me.RestrainSlabSprings.Count - 1
                ReDim Me.RestrainSlabSprings(k).Rx(maxStage)
                ReDim Me.RestrainSlabSprings(k).Ry(maxStage)
                ReDim Me.RestrainSlabSprings(k).Rz(maxStage)
            Next

            'create initial load values and activity status'

            Name = "New Footing " & nF
            Me.x = X
            ' Explicit zeroing stops at lastStage. Slots past it already hold 0 or False from the
            ' ReDim above, and Torsion relies on that ReDim alone.
            For i = 0 To lastStage
                Mx(i) = 0
                Myy(i) = 0
                P(i) = 0
                Vx(i) = 0
                Vy(i) = 0
                IsActive(i) = False
                TreatAsPointLoad(i) = False
                AverageLoad(i) = False
            Next
            ' If n1 is greater than maxStage, this loop does not run and no stage is active.
            For i = n1 To maxStage
                IsActive(i) = True
            Next
            'default dimensions'
            If nU = 1 Then
                T = 2
                L = 10
                Bx = 5
                By = 5
                Dx = 1
                Dy = 1
                Dyw = 2
                nMin = 5
            ElseIf nU >= 2 Then
                T = 0.5
                L = 3
                Bx = 2
                By = 2
                Dx = 0.25
                Dy = 0.25
                Dyw = 0.5
                nMin = 5
            End If

        End Sub

        ''' <summary>
        ''' Returns the four plan corners as nodes, in the order (+Bx/2, -By/2), (-Bx/2, -By/2),
        ''' (-Bx/2, +By/2), (+Bx/2, +By/2) around (x, y). This runs clockwise when y points up. With
        ''' x = y = 0, Bx = 4 and By = 2, the corners are (2,-1), (-2,-1), (-2,1) and (2,1).
        ''' </summary>
        Public Function ReturnAdjustedPath(ByRef xWall As Double, ByRef yWall As Double, ByRef THETAdeg As Double, ByRef MyN1 As Integer) As List(Of Node3D)
            Dim MyX(3) As Double 'footing corners x' 4 corners
            Dim MyY(3) As Double 'footing corners y'

            MyX(0) = Me.x + Me.Bx / 2
            MyX(1) = Me.x - Me.Bx / 2
            MyX(2) = MyX(1)
            MyX(3) = MyX(0)
            MyY(0) = Me.y - Me.By / 2
            MyY(1) = MyY(0)
            MyY(2) = Me.y + Me.By / 2
            MyY(3) = MyY(2)
            ' Rotation about the footing's own centre must come before the transform relative to
            ' (xWall, yWall), because that transform moves the centre. Each step is skipped when
            ' its angle is zero. THETA goes through RAD, while THETAdeg is passed as given.
            If Me.THETA <> 0 Then
                Rotate_CoordinatesMult(MyX, MyY, Me.x, Me.y, RAD(THETA))
            End If
            If THETAdeg <> 0 Then
                TransformCoordinatesXref(MyX, MyY, xWall, yWall, THETAdeg, False)
            End If
            Dim MyNodes As New List(Of Node3D)
            ' All four nodes share the footing's z.
            Dim zz As Double = Me.z
            For j = 0 To MyY.GetUpperBound(0)
                Dim ret As New Node3D
                ret.X = MyX(j)
                ret.Y = MyY(j)
                ret.Z = zz
                MyNodes.Add(ret)
            Next
            Return MyNodes
        End Function

        ''' <summary>
        ''' Returns the centre through the same wall transform as ReturnAdjustedPath. The footing's
        ''' own rotation THETA is not applied, since rotating about the centre leaves the centre in
        ''' place. The centre is packed into one-element arrays so it can go through the same
        ''' TransformCoordinatesXref call used on the corner arrays.
        ''' </summary>
        Public Function ReturnTransformedCenterCoord(ByRef xWall As Double, ByRef yWall As Double, ByRef THETAdeg As Double, ByRef MyN1 As Integer) As Node3D

            Dim MyX(0) As Double 'footing center x'
            Dim MyY(0) As Double 'footing center y'
            MyX(0) = Me.x
            MyY(0) = Me.y
            If THETAdeg <> 0 Then
                TransformCoordinatesXref(MyX, MyY, xWall, yWall, THETAdeg, False)
            End If

            Dim zz As Double = Me.z
            Dim mycc As Integer = Math.Min(MyN1, Me.IsActive.GetUpperBound(0))
            Dim ret As New Node3D
            ret.X = MyX(0)
            ret.Y = MyY(0)
            ret.Z = zz
            Return ret
        End Function

        ''' <summary>
        ''' Appends a stage at index DS.GetNumberOfStages and fills it by copying the previous
        ''' stage. This overload touches only the footing's own per-stage arrays; piles and load
        ''' collections are not extended.
        ''' </summary>
        Public Sub Add_Stage(ByRef DS As DesignSection)
            Dim mynewst As Integer = DS.GetNumberOfStages
            RedimStages(mynewst, True)
            CopyStage(mynewst - 1, mynewst, DS)
        End Sub

        ''' <summary>
        ''' Grows the footing arrays to upper bound n and adds stage n to each pile. It then copies
        ''' stage n-1 into stage n, so CopyStage runs once the piles already have that stage. Only
        ''' after that does each load group, area load and linear load add its own stage.
        ''' </summary>
        Public Sub Add_Stage(ByRef n As Integer, ByRef DS As DesignSection)
            RedimStages(n, True)
            For Each fp As FootingPile In Me.Piles
                fp.MyPile.MyPile.AddStage(n)
            Next
            CopyStage(n - 1, n, DS)
            For Each lg As LoadGroup In Me.MyLoads
                lg.AddStage()
            Next
            For Each al As AreaLoad In Me.MyAreaLoads
                al.AddStage()
            Next

            For Each ll As LinearLoad In Me.MyLinearLoads
                ll.AddStage()
            Next
        End Sub

        ''' <summary>
        ''' Removes stage n by shifting each later stage down one slot with CopyStage, then
        ''' shrinking every array by one. Example: upper bound 4 and n = 1 copy 2 to 1, 3 to 2 and 4
        ''' to 3, then cut to upper bound 3. When n is the last index, no copy happens and the
        ''' truncation alone removes it.
        ''' </summary>
        Public Sub Erase_Stage(ByRef n As Integer, ByRef DS As DesignSection)
            Dim i As Integer
            Dim nxx As Integer
            nxx = Me.P.GetUpperBound(0)
            If nxx > n Then
                For i = n To nxx - 1
                    CopyStage(i + 1, i, DS)
                Next
            End If
            ' ReDim Preserve keeps indices 0..nxx-1, which after the shift hold every stage except
            ' n.
            RedimStages(nxx - 1, True)
        End Sub

        ''' <summary>
        ''' Opens a slot at n by growing every array by one and copying stages backwards from the
        ''' end, so each source is read before it is overwritten. Example: upper bound 3 and n = 1
        ''' grow to 4 and copy 3 to 4, 2 to 3 and 1 to 2. Stage 1 keeps its old values and
        ''' duplicates the new stage 2 until the caller changes it.
        ''' </summary>
        Public Sub Insert_Stage(ByRef n As Integer, ByRef DS As DesignSection)
            Dim i As Integer
            Dim nxx As Integer = Me.P.GetUpperBound(0)
            nxx += 1

            RedimStages(nxx, True)


            For i = nxx To n + 1 Step -1
                CopyStage(i - 1, i, DS)
            Next

        End Sub

        ''' <summary>
        ''' An index outside IsActive raises an exception that is caught and ignored, so only
        ''' existing stages in N1..N2 change. If N1 is greater than N2, nothing changes.
        ''' </summary>
        Public Sub Activate(ByRef MyVal As Boolean, ByRef N1 As Integer, ByRef N2 As Integer)

            For i = N1 To N2
                Try
                    Me.IsActive(i) = MyVal
                Catch ex As Exception

                End Try
            Next

        End Sub

        ''' <summary>
        ''' nST1 is the new upper bound, so each array ends up with nST1 + 1 entries. Without
        ''' OptPreserve, every array, spring arrays included, is recreated with 0 or False in each
        ''' slot. With it, values up to the smaller of the old and new bounds are kept, and
        ''' shrinking drops the trailing stages.
        ''' </summary>
        Public Sub RedimStages(ByRef nST1 As Integer, ByRef OptPreserve As Boolean)
            If OptPreserve = False Then
                ReDim Me.IsActive(nST1)
                ReDim Me.Mx(nST1)
                ReDim Me.Myy(nST1)
                ReDim Me.Torsion(nST1)
                ReDim Me.P(nST1)
                ReDim Me.Vx(nST1)
                ReDim Me.Vy(nST1)
                ReDim Me.TreatAsPointLoad(nST1)
                ReDim Me.AverageLoad(nST1)
                'redim stages for restrain slab springs'
                For i = 0 To Me.RestrainSlabSprings.Count - 1
                    ReDim Me.RestrainSlabSprings(i).Rx(nST1)
                    ReDim Me.RestrainSlabSprings(i).Ry(nST1)
                    ReDim Me.RestrainSlabSprings(i).Rz(nST1)
                Next
            Else
                ReDim Preserve Me.IsActive(nST1)
                ReDim Preserve Me.Mx(nST1)
                ReDim Preserve Me.Myy(nST1)
                ReDim Preserve Me.P(nST1)
                ReDim Preserve Me.Vx(nST1)
                ReDim Preserve Me.Vy(nST1)
                ReDim Preserve Me.TreatAsPointLoad(nST1)
                ReDim Preserve Me.AverageLoad(nST1)
                ReDim Preserve Me.Torsion(nST1)
                'redim stages for restrain slab springs'
                For i = 0 To Me.RestrainSlabSprings.Count - 1
                    ReDim Preserve Me.RestrainSlabSprings(i).Rx(nST1)
                    ReDim Preserve Me.RestrainSlabSprings(i).Ry(nST1)
                    ReDim Preserve Me.RestrainSlabSprings(i).Rz(nST1)
                Next

            End If

        End Sub

    End Class

End Module

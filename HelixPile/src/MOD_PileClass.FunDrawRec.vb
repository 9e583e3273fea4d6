' Turns pile geometry and stage results into render buffers for a square hollow section, and also
' maps nodes to a 2D screen path and resets the pile's default load set. Both drawing functions
' place one cross-section at a time with GraphicsSubroutines.DrawSection3Dhsquare. They append
' each section's vertex, colour and index lists into flat arrays that are sized before the loop,
' then hand the arrays over in a GraphicsObjectInt. The first section is placed with offset 0 and
' flag False. Each later section gets a growing offset and flag True, and supplies side and
' wire-side indices as well as cap indices.
Imports System.Drawing.Drawing2D
Imports DevExpress.XtraPrinting.Native
Imports netDxf
Imports netDxf.Entities
Imports System.Drawing
Imports netDxf.Tables
Imports DevExpress.XtraPrinting
Imports GeometryLib
Imports System.Math
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Window
Imports OpenTK

Imports DoubleMat = System.Collections.Generic.List(Of System.Collections.Generic.List(Of Double))
Imports System.Collections.Generic
Partial Module MOD_PileClass
    Partial Public Class Pile
        ''' <summary>
        ''' Draws the undeformed pile between distances Li and Lf, measured along the pile axis from
        ''' the head point (xc, yc, zc), as exactly two cross-sections joined by side faces.
        ''' </summary>
        Public Function FunDrawRec(ByVal B, ByVal th, ByVal color, ByVal xc, ByVal yc, ByVal zc, ByVal Li, ByVal Lf, ByVal wireoffset)
            Dim MyItem As New GraphicsObjectInt
            Dim nthread As Integer = 2
            Dim ntperim As Integer = 36  'square segmentation
            Dim nSecIdx As Integer = 16
            Dim nSideIdx As Integer = 24
            Dim nWireIdx As Integer = 16
            Dim nWireSideIdx As Integer = 8


            ' Each section contributes ntperim = 36 floats, so the two sections fill 72 entries;
            ' the counters iv and IC walk these arrays in step.
            Dim verticesTemp(nthread * ntperim - 1) As Single
            Dim RealverticesTemp(nthread * ntperim - 1) As Single
            Dim CoverticesTemp(nthread * ntperim - 1) As Single

            ' Sized as 2*16 + 1*24 = 56 indices: 16 cap indices from the first section, then 16
            ' cap and 24 side indices from the second. The wire array likewise holds 2*16 + 8 = 40
            ' entries.
            Dim indicesTemp(nthread * nSecIdx + (nthread - 1) * nSideIdx - 1) As Integer


            Dim verticesWireTemp = New Single(nthread * ntperim - 1) {}
            Dim indicesWireTemp(nthread * nWireIdx + (nthread - 1) * nWireSideIdx - 1) As Integer
            Dim iv As Integer = 0
            Dim IC As Integer = 0
            Dim ii As Integer = 0
            Dim j As Integer = 0

            Dim GX, GY, GZ As Double
            Dim Rot As SectionGraphicsStorage
            ' The section centre starts straight below the head at depth Li, before the
            ' inclination is applied.
            GX = xc : GY = yc : GZ = zc - Li
            If Me.MyPile.Angle <> 90 Then
                ' Converts degrees to radians and tilts the point about the y axis through the
                ' head; Angle 90 means no tilt. For example, Angle 80 gives -(80-90) = 10 degrees,
                ' about 0.1745 rad.
                rotatePoint(GX, GY, GZ, xc, yc, zc, 0, -(Me.MyPile.Angle - 90) / 360 * 2 * PI, 0)
            End If
            ' The plan rotation about z is applied only to inclined piles; on a vertical pile the
            ' point lies on the axis through the head, so it could not move anyway.
            If Me.MyPile.AnglePlan <> 0 And Me.MyPile.Angle <> 90 Then
                rotatePoint(GX, GY, GZ, xc, yc, zc, 0, 0, Me.MyPile.AnglePlan / 360 * 2 * PI)
            End If
            Rot = GraphicsSubroutines.DrawSection3Dhsquare(B, th, GX, GY, GZ, 0, False, 0, 0, 0, wireoffset, 0)
            MyItem.renderingStyle = Rot.renderingstyle
            For i = 0 To Rot.Sectionvertices.Count - 1
                verticesTemp(iv) = Rot.Sectionvertices(i)
                verticesWireTemp(iv) = Rot.Wirevertices(i)
                iv = iv + 1
                ' Colours are read with the same index i as the vertices, so Sectioncolors must be
                ' at least as long as Sectionvertices.
                CoverticesTemp(IC) = Rot.Sectioncolors(i)
                IC = IC + 1
            Next i
            For i = 0 To Rot.Sectionindices.Count - 1
                indicesTemp(ii) = Rot.Sectionindices(i)
                ii = ii + 1
            Next i
            ' The first section's wire indices form one end of the wireframe; the other end comes
            ' from the last section inside the loop.
            For i = 0 To Rot.Wireindices.Count - 1
                indicesWireTemp(j) = Rot.Wireindices(i)
                j = j + 1
            Next i
            For ir = 1 To nthread - 1
                GX = xc
                GY = yc
                GZ = zc - Lf
                If Me.MyPile.Angle <> 90 Then
                    rotatePoint(GX, GY, GZ, xc, yc, zc, 0, -(Me.MyPile.Angle - 90) / 360 * 2 * PI, 0)
                End If
                If Me.MyPile.AnglePlan <> 0 And Me.MyPile.Angle <> 90 Then
                    rotatePoint(GX, GY, GZ, xc, yc, zc, 0, 0, Me.MyPile.AnglePlan / 360 * 2 * PI)
                End If
                ' The offset is ntperim/3 per earlier section, which is 12 for ir = 1. That equals
                ' a section's vertex count if its 36 floats are xyz triples, which lets its
                ' indices follow those already stored.
                Rot = GraphicsSubroutines.DrawSection3Dhsquare(B, th, GX, GY, GZ, ntperim / 3 + ntperim / 3 * (ir - 1), True, 0, 0, 0, wireoffset, 0)
                For i = 0 To Rot.Sectionvertices.Count - 1
                    verticesTemp(iv) = Rot.Sectionvertices(i)
                    verticesWireTemp(iv) = Rot.Wirevertices(i)
                    iv = iv + 1
                    CoverticesTemp(IC) = Rot.Sectioncolors(i)
                    IC = IC + 1
                Next i
                For i = 0 To Rot.Sectionindices.Count - 1
                    indicesTemp(ii) = Rot.Sectionindices(i)
                    ii = ii + 1
                Next i
                For i = 0 To Rot.SideIndices.Count - 1
                    indicesTemp(ii) = Rot.SideIndices(i)
                    ii = ii + 1
                Next i
                ' Only the final section adds its own wire indices, while every later section adds
                ' wire-side lines; with nthread = 2 the single later section is also the last.
                If ir = nthread - 1 Then
                    For i = 0 To Rot.Wireindices.Count - 1
                        indicesWireTemp(j) = Rot.Wireindices(i)
                        j = j + 1
                    Next i
                End If

                For i = 0 To Rot.WireSideIndices.Count - 1
                    indicesWireTemp(j) = Rot.WireSideIndices(i)
                    j = j + 1
                Next i
            Next ir
            MyItem.vertices = verticesTemp
            MyItem.Wirevertices = verticesWireTemp
            MyItem.colors = CoverticesTemp
            MyItem.indices = indicesTemp
            ' Wirecolors receives an array that is never written, so it is zero-filled and has the
            ' same length as the vertex array.
            MyItem.Wirecolors = RealverticesTemp
            MyItem.Wireindices = indicesWireTemp
            FunDrawRec = MyItem
        End Function
        ''' <summary>
        ''' Draws the deformed shape for stage istg. It uses one section per stress point whose
        ''' straight-line distance from (xc, yc, zc) lies in [Li, Lf], shifted by scale times its
        ''' displacement and turned by scale times its rotations.
        ''' </summary>
        Public Function FunDrawRecDeformed(ByVal istg, ByVal scale, ByVal B, ByVal th, ByVal color, ByVal xc, ByVal yc, ByVal zc, ByVal Li, ByVal Lf, ByVal wireoffset)
            Dim littlelist As New Generic.List(Of Integer)
            For i = 0 To Me.MyRes.StressPoints(istg).X3D.Count - 1
                Dim D As Double = Math.Sqrt((Me.MyRes.StressPoints(istg).X3D(i) - xc) ^ 2 + (Me.MyRes.StressPoints(istg).Y3D(i) - yc) ^ 2 + (Me.MyRes.StressPoints(istg).Z3D(i) - zc) ^ 2)
                ' Both the distance and the limits are rounded to 7 decimals, and both ends are
                ' inclusive, so points lying on Li or Lf up to floating noise are kept.
                If Math.Round(D, 7) >= Math.Round(Li, 7) And Math.Round(D, 7) <= Math.Round(Lf, 7) Then
                    littlelist.Add(i)
                End If
            Next i
            Dim MyItem As New GraphicsObjectInt
            Dim nthread As Integer = littlelist.Count
            ' With no matching points, an empty GraphicsObjectInt is returned before any array is
            ' sized from nthread.
            If nthread = 0 Then Return MyItem
            Dim ntperim As Integer = 36
            Dim nSecIdx As Integer = 16
            Dim nSideIdx As Integer = 24
            Dim nWireIdx As Integer = 16
            Dim nWireSideIdx As Integer = 8


            Dim verticesTemp(nthread * ntperim - 1) As Single
            Dim RealverticesTemp(nthread * ntperim - 1) As Single
            Dim CoverticesTemp(nthread * ntperim - 1) As Single

            ' Same sizing formula as the undeformed case, with nthread now taken from the number
            ' of selected points.
            Dim indicesTemp(nthread * nSecIdx + (nthread - 1) * nSideIdx - 1) As Integer


            Dim verticesWireTemp = New Single(nthread * ntperim - 1) {}
            Dim indicesWireTemp(nthread * nWireIdx + (nthread - 1) * nWireSideIdx - 1) As Integer
            Dim iv As Integer = 0
            Dim IC As Integer = 0
            Dim ii As Integer = 0
            Dim iiw As Integer = 0

            Dim DGX, DGY, DGZ, GX, GY, GZ, SCALERX, SCALERY, SCALERZ As Double
            Dim Rot As SectionGraphicsStorage
            DGX = Me.MyRes.StressPoints(istg).PYpileRES3D(littlelist(0)).DX
            DGY = Me.MyRes.StressPoints(istg).PYpileRES3D(littlelist(0)).DY
            DGZ = Me.MyRes.StressPoints(istg).PYpileRES3D(littlelist(0)).DZ
            ' The displacement is turned about the origin, so only its direction changes. It uses
            ' the angle (Angle-90), the opposite sign from the one used to place the sections in
            ' FunDrawRec.
            If Me.Angle() <> 90 Then rotatePoint(DGX, DGY, DGZ, 0, 0, 0, 0, (Me.MyPile.Angle - 90) / 360 * 2 * PI, 0)

            ' Drawn position = stored point + scale * displacement. For example, scale 100 and DX
            ' 0.002 shift the section by 0.2 in x.
            GX = Me.MyRes.StressPoints(istg).X3D(littlelist(0)) + scale * DGX
            GY = Me.MyRes.StressPoints(istg).Y3D(littlelist(0)) + scale * DGY
            GZ = Me.MyRes.StressPoints(istg).Z3D(littlelist(0)) + scale * DGZ
            ' The nodal rotations are magnified by the same factor as the displacements before
            ' being passed on to tilt the section.
            SCALERX = scale * Me.MyRes.StressPoints(istg).PYpileRES3D(littlelist(0)).RX
            SCALERY = scale * Me.MyRes.StressPoints(istg).PYpileRES3D(littlelist(0)).RY
            SCALERZ = scale * Me.MyRes.StressPoints(istg).PYpileRES3D(littlelist(0)).RZ
            Rot = GraphicsSubroutines.DrawSection3Dhsquare(B, th, GX, GY, GZ, 0, False, SCALERX, SCALERY, SCALERZ, wireoffset, 0)

            MyItem.renderingStyle = Rot.renderingstyle
            For i = 0 To Rot.Sectionvertices.Count - 1
                verticesTemp(iv) = Rot.Sectionvertices(i)
                verticesWireTemp(iv) = Rot.Wirevertices(i)
                iv = iv + 1
                CoverticesTemp(IC) = Rot.Sectioncolors(i)
                IC = IC + 1
            Next i
            For i = 0 To Rot.Sectionindices.Count - 1
                indicesTemp(ii) = Rot.Sectionindices(i)
                ii = ii + 1
            Next i
            For i = 0 To Rot.Wireindices.Count - 1
                indicesWireTemp(iiw) = Rot.Wireindices(i)
                iiw = iiw + 1
            Next i
            ' Sections are chained in ascending stress-point index, so side faces join points that
            ' are consecutive in storage order, not ones sorted by distance.
            For ir = 1 To nthread - 1
                DGX = Me.MyRes.StressPoints(istg).PYpileRES3D(littlelist(ir)).DX
                DGY = Me.MyRes.StressPoints(istg).PYpileRES3D(littlelist(ir)).DY
                DGZ = Me.MyRes.StressPoints(istg).PYpileRES3D(littlelist(ir)).DZ
                If Me.Angle <> 90 Then rotatePoint(DGX, DGY, DGZ, 0, 0, 0, 0, (Me.MyPile.Angle - 90) / 360 * 2 * PI, 0)
                GX = Me.MyRes.StressPoints(istg).X3D(littlelist(ir)) + scale * DGX
                GY = Me.MyRes.StressPoints(istg).Y3D(littlelist(ir)) + scale * DGY
                GZ = Me.MyRes.StressPoints(istg).Z3D(littlelist(ir)) + scale * DGZ
                SCALERX = scale * Me.MyRes.StressPoints(istg).PYpileRES3D(littlelist(ir)).RX
                SCALERY = scale * Me.MyRes.StressPoints(istg).PYpileRES3D(littlelist(ir)).RY
                SCALERZ = scale * Me.MyRes.StressPoints(istg).PYpileRES3D(littlelist(ir)).RZ
                Rot = GraphicsSubroutines.DrawSection3Dhsquare(B, th, GX, GY, GZ, ntperim / 3 + ntperim / 3 * (ir - 1), True, SCALERX, SCALERY, SCALERZ, wireoffset, 0)
                For i = 0 To Rot.Sectionvertices.Count - 1
                    verticesTemp(iv) = Rot.Sectionvertices(i)
                    verticesWireTemp(iv) = Rot.Wirevertices(i)
                    iv = iv + 1
                    CoverticesTemp(IC) = Rot.Sectioncolors(i)
                    IC = IC + 1
                Next i
                For i = 0 To Rot.Sectionindices.Count - 1
                    indicesTemp(ii) = Rot.Sectionindices(i)
                    ii = ii + 1
                Next i
                For i = 0 To Rot.SideIndices.Count - 1
                    indicesTemp(ii) = Rot.SideIndices(i)
                    ii = ii + 1
                Next i
                If ir = nthread - 1 Then
                    For i = 0 To Rot.Wireindices.Count - 1
                        indicesWireTemp(iiw) = Rot.Wireindices(i)
                        iiw = iiw + 1
                    Next i
                End If
                For i = 0 To Rot.WireSideIndices.Count - 1
                    indicesWireTemp(iiw) = Rot.WireSideIndices(i)
                    iiw = iiw + 1
                Next i
            Next ir
            MyItem.vertices = verticesTemp
            MyItem.Wirevertices = verticesWireTemp
            MyItem.colors = CoverticesTemp
            MyItem.indices = indicesTemp
            MyItem.Wirecolors = RealverticesTemp
            MyItem.Wireindices = indicesWireTemp
            FunDrawRecDeformed = MyItem
        End Function
        ''' <summary>
        ''' Maps each node's X and Y into pixel coordinates and joins them as one open polyline; Z
        ''' is ignored, and none of the ByRef arguments is changed.
        ''' </summary>
        Shared Function GenerateGraphicsPathFromNode3D(ByRef v As List(Of Node3D), ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As GraphSetting) As GraphicsPath
            Dim gp As New GraphicsPath()
            Dim pl(v.Count - 1) As Drawing.Point
            Dim i As Integer
            For i = 0 To v.Count - 1
                ' For example, Xo 10, Xmin 0, ScaleX 50 and X 2.5 give 10 + 2.5*50 = 135; the
                ' Double result is rounded into the Integer field.
                pl(i).X = Xo + (v(i).X - MyG.Xmin) * MyG.ScaleX
                ' Measuring from Ymax flips the axis so that larger Y is drawn higher, since
                ' screen y grows downward. For example, Yo 5, Ymax 10, Y 4 and ScaleY 20 give 125.
                pl(i).Y = Yo + (MyG.Ymax - v(i).Y) * MyG.ScaleY
            Next
            gp.AddLines(pl)
            Return gp
        End Function
        ''' <summary>
        ''' Replaces the pile's loads with a single force load named "Live load", sized for nST
        ''' stages. Stage 0 carries Fmax vertically and FmaxX horizontally; stage 1 optionally
        ''' carries tension.
        ''' </summary>
        Public Sub ResetLoad(ByRef nST As Integer, ByRef Fmax As Double, ByRef FmaxX As Double, ByRef FmaxTension As Double)
            MyLoads.MyLoads = New Generic.List(Of MOD_LoadGroup.BasicLoad)
            MyLoads.MyLoads.Add(New MOD_LoadGroup.BasicLoad)
            MyLoads.MyLoads(0) = New MOD_LoadGroup.BasicLoad
            MyLoads.MyLoads(0).ResetStages(nST)
            MyLoads.ResizeResults(nST)
            MyLoads.MyLoads(0).IsSameAllStages = True
            MyLoads.MyLoads(0).Type = MOD_LoadGroup.BasicLoad.EnumLoadType.force
            ' Stage 0 holds the compressive case: FZ = Fmax and FX = FmaxX.
            MyLoads.MyLoads(0).VAL(0).FZ = Fmax
            MyLoads.Name = "General"
            MyLoads.MyLoads(0).Name = "Live load"
            MyLoads.X = 0
            MyLoads.Z = Me.Z

            MyLoads.MyLoads(0).VAL(0).FX = FmaxX
            ' Tension is always stored as negative FZ whatever sign is passed, so 250 and -250
            ' both give -250. This branch needs VAL to have at least two entries.
            If FmaxTension <> 0 Then
                MyLoads.MyLoads(0).VAL(1).FZ = -Abs(FmaxTension)
                MyLoads.MyLoads(0).VAL(1).FX = FmaxX
            End If


            ' The loop runs through nST inclusive, so it relies on ResetStages(nST) leaving nST +
            ' 1 entries in VAL.
            For st = 0 To nST

                MyLoads.MyLoads(0).VAL(st).IsActive = True
            Next


        End Sub

    End Class
End Module

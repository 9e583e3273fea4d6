' Builds and draws a footing's load arrows and labels, derives plan geometry from its piles, and
' plots slab results along a section line. drawLoad queues one arrow per nonzero load component
' into graphicObjectsLoads and a label for it through updateLoadText into
' graphicObjectsLoadswords, which drawLoadTexts renders later, so labels show only after drawLoad
' has run. SetEnclosingPerimeter, PointIsWithinOffset, ClosestPileDistance and UpliftWaterPressure
' answer geometry and water questions from the pile list and the cap's elevation fields.
' DrawCapResults2Dsection picks a plotter by result code, and DrawCapMomentXX samples M11 between
' paired crossings and hands the curve to Draw_Along_Points.
Imports System.Drawing.Drawing2D
Imports Clipper2Lib

Partial Module MOD_Footings

    Partial Public Class Footing

        ''' <summary>
        ''' Every arrow scales as |load|*scaleF*Lmax and starts at the footing-offset point (xc+xg,
        ''' yc+yg) at height z+1.1*T+zg; with z=0, T=1 and zg=0 the base sits at 1.1. A zero
        ''' component adds neither an arrow nor a label.
        ''' </summary>
        Public Sub drawLoad(N, Px, Py, Lmax, scaleF, xc, yc)
            Dim theta As Double = 0
            Dim Zrise As Double = 1.1
            ' The sign of N picks the arrow rotation (pi or 0) and where the label goes; the label
            ' shows -N.
            If N <> 0 Then
                If N > 0 Then
                    theta = Math.PI
                    Me.updateLoadText(xc + xg, yc + yg, z + T * Zrise + 0.05 * Lmax + zg, Math.Round(-N, 2))
                Else
                    theta = 0
                    ' For negative N the label sits 0.05*Lmax beyond the full arrow length above
                    ' the base, while for positive N it sits just 0.05*Lmax above the base.
                    Me.updateLoadText(xc + xg, yc + yg, z + T * Zrise + 1 * Math.Abs(N) * scaleF * Lmax + 0.05 * Lmax + zg, Math.Round(-N, 2))
                End If

                graphicObjectsLoads.Add(FunDrawArrowbody(xc + xg, yc + yg, z + T * Zrise + zg, theta, 0, 0, 0.05 * Lmax, Math.Abs(N) * scaleF * Lmax, 0.1 * Lmax, 0.1 * Lmax, System.Drawing.Color.IndianRed))
            End If
            ' Px turns the arrow through the second angle argument by +-pi/2, and the label goes
            ' 0.05*Lmax past the arrow length on the +x side when Px is negative, or the -x side
            ' otherwise.
            If Px <> 0 Then
                If Px < 0 Then
                    theta = 1
                    Me.updateLoadText(xc + Math.Abs(Px) * scaleF * Lmax + 0.05 * Lmax + xg, yc + yg, z + T * Zrise + zg, Math.Round(Px, 2))
                Else
                    theta = -1

                    Me.updateLoadText(xc - Math.Abs(Px) * scaleF * Lmax - 0.05 * Lmax + xg, yc + yg, z + T * Zrise + zg, Math.Round(Px, 2))
                End If


                graphicObjectsLoads.Add(FunDrawArrowbody(xc + xg, yc + yg, z + T * Zrise + zg, 0, theta * (Math.PI) / 2, 0, 0.05 * Lmax, Math.Abs(Px) * scaleF * Lmax, 0.1 * Lmax, 0.1 * Lmax, System.Drawing.Color.IndianRed))
            End If
            ' Py works like Px but through the first angle argument, and here a positive value
            ' puts the label on the +y side.
            If Py <> 0 Then
                If Py > 0 Then
                    theta = 1

                    Me.updateLoadText(xc + xg, yc + Math.Abs(Py) * scaleF * Lmax + 0.05 * Lmax + yg, z + T * Zrise + zg, Math.Round(Py, 2))
                Else
                    theta = -1


                    Me.updateLoadText(xc + xg, yc - Math.Abs(Py) * scaleF * Lmax - 0.05 * Lmax + yg, z + T * Zrise + zg, Math.Round(Py, 2))

                End If

                graphicObjectsLoads.Add(FunDrawArrowbody(xc + xg, yc + yg, z + T * Zrise + zg, theta * (Math.PI) / 2, 0, 0, 0.05 * Lmax, Math.Abs(Py) * scaleF * Lmax, 0.1 * Lmax, 0.1 * Lmax, System.Drawing.Color.IndianRed))
            End If

        End Sub
        ''' <summary>
        ''' The label is queued only and is not drawn until drawLoadTexts runs.
        ''' </summary>
        Public Sub updateLoadText(xo, yo, zo, word)
            graphicObjectsLoadswords.Add(New text3D(Arial20, xo, yo, zo, word))
        End Sub

        ''' <summary>
        ''' Each queued label is drawn in IndianRed at its stored x and y.
        ''' </summary>
        Public Sub drawLoadTexts(ByVal glcontrol1 As Object, ByVal camera As Object, ByVal target As Object)
            For i = 0 To graphicObjectsLoadswords.Count - 1
                Dim vectorT As New OpenTK.Vector3
                vectorT.X = graphicObjectsLoadswords(i).x3d
                vectorT.Y = graphicObjectsLoadswords(i).y3d
                vectorT.Z = graphicObjectsLoadswords(i).z3d
                graphicObjectsLoadswords(i).drawGraphics(vectorT.X, vectorT.Y, 1, System.Drawing.Color.IndianRed)
            Next
        End Sub
        ''' <summary>
        ''' Builds a plan outline from the pile positions. For each distinct pile X in ascending
        ''' order it keeps the highest Y (top chain), then the lowest Y for each X, reversed so that
        ''' chain runs right to left. Example: piles (0,0),(0,2),(1,1),(2,0),(2,2) give
        ''' (0,2),(1,1),(2,2),(2,0),(1,1),(0,0). No piles give an empty list.
        ''' </summary>
        Public Function SetEnclosingPerimeter(ByRef FT As Footing) As List(Of Dpoint)

            ' a) create a list with the pile coordinates
            Dim lstPilesInternalDS As New List(Of Dpoint)
            Dim lstPilesInternalInt As New List(Of Integer)
            Dim lstPilesInternalX As New List(Of Double)
            Dim lstPilesInternalY As New List(Of Double)

            For i = 0 To Piles.Count - 1
                Dim sCorner As New Dpoint
                sCorner.X = Piles(i).MyPile.X
                sCorner.Y = Piles(i).MyPile.Y
                lstPilesInternalDS.Add(sCorner)
                lstPilesInternalInt.Add(i)
                lstPilesInternalX.Add(sCorner.X)
                lstPilesInternalY.Add(sCorner.Y)
            Next
            ' The X list must hold each value once and in ascending order, or vertices would
            ' repeat or the chains would run out of order.
            ListRemoveDuplicates(lstPilesInternalX)
            ListRemoveDuplicates(lstPilesInternalY)
            lstPilesInternalX.Sort()
            lstPilesInternalY.Sort()
            Dim VertexTOP As New List(Of Dpoint)
            Dim VertexDN As New List(Of Dpoint)
            For iX = 0 To lstPilesInternalX.Count - 1
                Dim s As Dpoint
                s.X = lstPilesInternalX(iX)
                Dim bFirstMax As Boolean = False
                For Each ptPileXY In lstPilesInternalDS
                    'check to see if there are two or more piles at the same x-coordinate
                    If Math.Round(ptPileXY.X, 3) = Math.Round(lstPilesInternalX(iX), 3) Then
                        ' The first match seeds s.Y, so the maximum does not depend on whatever s
                        ' held before.
                        If bFirstMax = True Then
                            s.Y = Math.Max(s.Y, ptPileXY.Y)
                        Else
                            s.Y = ptPileXY.Y
                            bFirstMax = True
                        End If
                    End If
                Next
                If bFirstMax = True Then VertexTOP.Add(s)
            Next
            For iX = 0 To lstPilesInternalX.Count - 1
                Dim s As Dpoint
                s.X = lstPilesInternalX(iX)
                Dim bFirstMin As Boolean = False
                For Each ptPileXY In lstPilesInternalDS
                    'check to see if there are two or more piles at the same x-coordinate
                    If Math.Round(ptPileXY.X, 3) = Math.Round(lstPilesInternalX(iX), 3) Then

                        If bFirstMin = True Then
                            s.Y = Math.Min(s.Y, ptPileXY.Y)
                        Else
                            s.Y = ptPileXY.Y
                            bFirstMin = True
                        End If
                    End If
                Next
                If bFirstMin = True Then VertexDN.Add(s)
            Next
            ' Reversing the bottom chain lets the joined list walk the outline in one direction
            ' without crossing itself.
            VertexDN.Reverse()
            VertexTOP.AddRange(VertexDN)
            Return VertexTOP

        End Function
        ''' <summary>
        ''' The footing path from GeneratePathPTS is closed, offset by dOff, and the point is tested
        ''' against the offset outline. Returns False when no path is produced.
        ''' </summary>
        Public Function PointIsWithinOffset(ByRef xP As Double, ByRef yP As Double, ByRef dOff As Double) As Boolean
            Dim x() As Double
            Dim y() As Double
            GeneratePathPTS(x, y, True, False)

            Dim p As New CalnotoCad.sPolylineType
            If x Is Nothing Then
                Return False
            End If
            For i = 0 To x.Count - 1
                p.addVertex(x(i), y(i), 0.0R)
            Next
            p.closed = True
            p = p.calcOffset(dOff)
            Return p.isInBounds(xP, yP)

        End Function

        '### ========================================================
        Public Function ClosestPileDistance(ByRef iPile As Integer) As Double

            ' With no piles this returns 0, but with a single pile the loop finds no partner and
            ' the starting value of 100 is returned. The 100 also caps larger gaps, e.g. piles at
            ' (0,0) and (3,4) give 5.
            If Piles.Count = 0 Then Return 0

            Dim DistClose As Double = 100
            For j = 0 To Piles.Count - 1
                If j <> iPile Then
                    Dim DistM As Double = Math.Sqrt((Piles(iPile).MyPile.X - Piles(j).MyPile.X) ^ 2 + (Piles(iPile).MyPile.Y - Piles(j).MyPile.Y) ^ 2)
                    DistClose = Math.Min(DistClose, DistM)
                End If
            Next
            Return DistClose
        End Function
        '### ========================================================
        Public Function UpliftWaterPressure(ByRef DS As DesignSection, ByRef iST As Integer) As Double
            Dim Ramin As Integer
            Dim EL1 As Double = Water_EL(iST, x, DS, Ramin)

            ' Water at or below z gives no uplift.
            If EL1 <= z Then Return 0
            ' A pile raft takes the full head, while otherwise the head is capped at the thickness
            ' T. Example: EL1=5, z=2, T=1.5, g=10, ConvG=1 gives 30 for a raft, else 15.
            If TreatAsPileRaft Then
                Return (EL1 - z) * DS.Water().g * DS.ProjectInfo.ConvG
            Else
                Return Math.Min((EL1 - z), T) * DS.Water().g * DS.ProjectInfo.ConvG
            End If
        End Function

        Public Sub DrawCapResults2Dsection(ByRef MyN As Integer, ByRef yAVE As Double, ByRef g As Graphics, ByRef Xo As Double,
                                        ByRef Yo As Double, ByRef MyG As GraphSetting, ByRef ShowMinMaxB As Boolean, ByRef MySlabFEMresults As Integer, ByRef SCL As Double, ByRef yDrawPixel As Integer)
            ' Codes 3 to 8 each select one plotter, and any other value draws nothing.
            Select Case MySlabFEMresults
                Case 3
                    DrawCapSettlement(MyN, yAVE, g, Xo, Yo, MyG, SCL, yDrawPixel, Brushes.LightGreen, Pens.Black, ShowMinMaxB)
                Case 4
                    DrawCapShearXX(MyN, yAVE, g, Xo, Yo, MyG, SCL, yDrawPixel, Brushes.LightCyan, Pens.Black, ShowMinMaxB)
                Case 5
                    DrawCapShearYY(MyN, yAVE, g, Xo, Yo, MyG, SCL, yDrawPixel, Brushes.LightCyan, Pens.Black, ShowMinMaxB)
                Case 6
                    DrawCapMomentXX(MyN, yAVE, g, Xo, Yo, MyG, SCL, yDrawPixel, Brushes.LightGreen, Pens.Black, ShowMinMaxB)
                Case 7
                    DrawCapMomentYY(MyN, yAVE, g, Xo, Yo, MyG, SCL, yDrawPixel, Brushes.LightGreen, Pens.Black, ShowMinMaxB)
                Case 8
                    DrawCapBasePressures(MyN, yAVE, g, Xo, Yo, MyG, SCL, yDrawPixel, Brushes.Orange, Pens.Black, ShowMinMaxB)


            End Select
        End Sub
        ''' <summary>
        ''' Samples M11 along the line y = yAVE within each stretch, drops NaN samples and plots
        ''' what remains.
        ''' </summary>
        Public Sub DrawCapMomentXX(ByRef MyN As Integer, ByRef yAVE As Double, ByRef g As Graphics, ByRef Xo As Double, ByRef Yo As Double, ByRef MyG As GraphSetting, ByRef SCL As Double, ByRef yDrawPixel As Integer, ByRef myfillbrush As Brush, ByRef MyPen As Pen, ByRef ShowMinMaxB As Boolean)
            Dim lstDistances As New List(Of Double)

            lstDistances = ReturnListOfIntersectsAtY(yAVE)

            If lstDistances.Count = 0 Then Return

            Dim step1 As Double = 0.5 'measure between first and second point

            Dim unitLabel As String = MOD_3D_Project.GeneralInfo().UnitM & "/" & MOD_3D_Project.GeneralInfo().UnitL
            ' Intersections are taken in pairs, each pair being the start and end of one stretch
            ' across the cap. An unpaired last entry is skipped.
            For j = 0 To lstDistances.Count - 2 Step 2

                Dim lstX As New List(Of Double)
                Dim lstY As New List(Of Double)
                ' The interval count is the stretch length over 0.5, converted to Integer with
                ' rounding, and is at least 2. Example: a stretch from 1.0 to 4.2 gives 6.4, so 6
                ' intervals and 7 points about 0.533 apart.
                Dim nDraw As Integer = (lstDistances(j + 1) - lstDistances(j)) / step1
                nDraw = Math.Max(nDraw, 2)
                For i = 0 To nDraw
                    Dim tempD As Double = lstDistances(j) + i * (lstDistances(j + 1) - lstDistances(j)) / nDraw

                    Dim tempY As Double
                    ' Model type 0 reads the per-footing SlabResults entry, and any other type
                    ' reads the first foundation slab of the design section's FEM model.
                    If DesignSections(nDesignSection).ModelType = 0 Then
                        tempY = SlabResults(MyN).getM11slabValue(tempD, yAVE, SlabResults(MyN).zc)
                    Else

                        tempY = DesignSections(nDesignSection).systematicFEMmodel.foundations(0).slab.getM11slabValue(tempD, yAVE, DesignSections(nDesignSection).systematicFEMmodel.foundations(0).slab.zc)
                    End If
                    If Not Double.IsNaN(tempY) Then
                        lstX.Add(tempD)
                        lstY.Add(tempY)
                    End If
                Next
                ' A curve needs at least two valid samples, so stretches left with fewer are
                ' skipped.
                If lstX.Count > 1 Then
                    Draw_Along_Points(g, yDrawPixel, lstX, lstY, MyG, SCL, Xo, Yo, myfillbrush, MyPen, 0, unitLabel, ShowMinMaxB, project3D.GeneralInfo.RoundM)
                End If
            Next
        End Sub
    End Class



End Module

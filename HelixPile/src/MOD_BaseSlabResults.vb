' Stores the per-stage result arrays of a straight base slab discretised into evenly spaced nodes,
' draws them as diagrams along the slab, and writes them to and reads them from a tab-separated
' text block. SetCoordinates or ResetResults must run first, because every drawing method reads
' the node coordinates x and z held by the class. Draw picks one stage from RES and passes its dz
' and q arrays to Draw_Along_PointsSingle. That method and Draw_Along_Points trace the diagram
' perpendicular to the slab chord and may call a min/max labelling routine. ToString and
' FromString use the same line order, so text written by one is read back by the other.
Imports System.Drawing.Drawing2D
Imports DevExpress.Skins

Module MOD_BaseSlabResults

    ''' <summary>
    ''' Holds the results of one stage. After ResetStageResults, each array has one entry per node,
    ''' indexed like x and z. The I/J fields give two values at the same node, which
    ''' Draw_Along_Points can draw as a step at that node.
    ''' </summary>
    Public Structure BaseSlabStageResults
        Public MI() As Double
        Public MJ() As Double
        Public VI() As Double
        Public VJ() As Double
        Public PI() As Double
        Public PJ() As Double
        Public q() As Double
        Public dz() As Double
        Public u() As Double
    End Structure

    Public Class BaseSlabResults

        ''' <summary>
        ''' These node coordinates are in model units and are shared by every drawing method. Each
        ''' method takes its angle from the first and last node, so at least one node must exist
        ''' before drawing.
        ''' </summary>
        Public x() As Double
        Public z() As Double
        'Risultati
        Public RES As New List(Of BaseSlabStageResults)


        ''' <summary>
        ''' Places n+1 evenly spaced nodes from x1 to x2, all at height zB. For example, x1=0, x2=10
        ''' and n=4 give x = 0, 2.5, 5, 7.5, 10.
        ''' </summary>
        Public Sub SetCoordinates(ByRef x1 As Double, ByRef x2 As Double, ByRef zB As Double, ByRef n As Integer)
            '
            ReDim x(n)
            ReDim z(n)
            '
            For i As Integer = 0 To n
                x(i) = x1 + (x2 - x1) * i / n
                z(i) = zB
            Next
            '
        End Sub

        ''' <summary>
        ''' Rebuilds the node coordinates and then replaces all stages with nST+1 zero-filled stages
        ''' (indices 0 to nST), each with n+1 entries per array.
        ''' </summary>
        Public Sub ResetResults(ByRef x1 As Double, ByRef x2 As Double, ByRef zB As Double, ByRef n As Integer, ByRef nST As Integer)
            '
            SetCoordinates(x1, x2, zB, n)
            '
            RES.Clear()
            '
            For i As Integer = 0 To nST
                ' A new structure is made on each pass. ResetStageResults fills it through ByRef,
                ' and then Add stores a copy that already points to the new arrays.
                Dim R As New BaseSlabStageResults
                ResetStageResults(n, R)
                RES.Add(R)
            Next
            '
        End Sub

        ''' <summary>
        ''' ReDim without Preserve makes new zero-filled arrays of n+1 entries. Any earlier values
        ''' in R are dropped, and copies that still point to the old arrays are left unchanged.
        ''' </summary>
        Public Sub ResetStageResults(ByRef n As Integer, ByRef R As BaseSlabStageResults)
            '
            ReDim R.MI(n)
            ReDim R.MJ(n)
            ReDim R.PI(n)
            ReDim R.PJ(n)
            ReDim R.VI(n)
            ReDim R.VJ(n)
            ReDim R.PI(n)
            ReDim R.PJ(n)
            ReDim R.q(n)
            ReDim R.u(n)
            ReDim R.dz(n)
            '
        End Sub

        ''' <summary>
        ''' Draws stage MyN of RES. Displacements are drawn only when display flag 24 is set, and
        ''' pressures whenever their scale is non-zero. Both are drawn with zero offset, so each
        ''' diagram starts from the slab line itself.
        ''' </summary>
        Public Sub Draw(ByRef MyN As Integer,
                        ByRef g As Graphics,
                        ByRef MyG As GraphSetting,
                        ByRef Xo As Double,
                        ByRef Yo As Double,
                        ByRef MyDrawResults() As Boolean,
                        ByRef SCLshear As Double,
                        ByRef SCLmoment As Double,
                        ByRef SCLdz As Double,
                        ByRef SCLpressure As Double,
                        ByRef MyI As ProjectInformation)
            '
            Dim offset As Double = 0.0

            ' A zero scale skips the drawing altogether, because every point would fall on the
            ' axis.
            If MyDrawResults(24) And SCLdz <> 0 Then
                Draw_Along_PointsSingle(g, MyG, SCLdz, Xo, Yo, DrawResultsSettings(24).MyFillBrush, DrawResultsSettings(24).MyPen, offset, RES(MyN).dz, MyI.RoundDX, MyI.UnitD, False)
            End If
            '
            If SCLpressure <> 0 Then
                ' Pressure is drawn with the style in slot 0, rounded to two more decimals than
                ' RoundF. It has arrows spaced about 50 px apart.
                Draw_Along_PointsSingle(g, MyG, SCLpressure, Xo, Yo, DrawResultsSettings(0).MyFillBrush, DrawResultsSettings(0).MyPen, offset, RES(MyN).q, MyI.RoundF + 2, MyI.UnitS, True, 50)
            End If
            '
        End Sub

        ''' <summary>
        ''' Builds one closed outline. It starts at the base point of node 0, runs through the value
        ''' point of every node, returns to the base point of the last node, and closes. It then
        ''' fills and strokes the outline and may add arrows pointing back to the axis.
        ''' </summary>
        Public Sub Draw_Along_PointsSingle(ByRef g As Graphics,
                                               ByVal MyG As GraphSetting,
                                               ByVal SCLDraw As Double,
                                               ByVal Xo As Double, ByVal Yo As Double,
                                               ByRef MyFillBrush As SolidBrush,
                                               ByVal MyPen As Pen,
                                               ByRef Offset As Double,
                                               ByRef VALI() As Double,
                                               ByVal iR As Integer, ByVal MyUnit As String,
                                               Optional ByVal DrawArrowsB As Boolean = False,
                                               Optional ByVal DXmin As Integer = 100)
            '
            Dim MyFontBrush As New SolidBrush(Color.Black)
            '
            Dim i As Integer
            Dim j As Integer
            Dim x1 As Integer
            Dim y1 As Integer
            Dim x2 As Integer
            Dim y2 As Integer
            '
            Dim sclX As Double = MyG.ScaleX
            Dim sclY As Double = MyG.ScaleY
            '
            Dim ListPoint1 As New Drawing2D.GraphicsPath

            ' Any exception, such as a missing array or an index past the end of x, ends the
            ' drawing without a message. The min/max labels after the Try are still attempted.
            Try
                '
                j = VALI.GetUpperBound(0)
                ' The direction is taken from the chord between the first and last node, and the
                ' added term turns it across the slab. Every value is then pushed along that one
                ' direction, not along a per-segment normal.
                Dim AngleSec As Double = FindAnglefromX(x(j), z(j), x(0), z(0))
                AngleSec += 90 * PI / 180
                'calcola i punti iniziali e li disegna
                i = 0
                ' Model-to-screen mapping: x grows from Xmin, and y is flipped around Ymax so that
                ' higher z appears higher on screen. For example, Ymax=5, z=3 and ScaleY=10 give y
                ' = Yo + 20. Assigning to an Integer rounds to the nearest pixel.
                y1 = Yo + (MyG.Ymax - z(i)) * sclY + offset * Math.Sin(AngleSec) * sclY
                x1 = Xo + (x(i) - MyG.Xmin) * sclX - offset * Math.Cos(AngleSec) * sclX
                '
                For i = 0 To j
                    '
                    y2 = Yo + (MyG.Ymax - z(i)) * sclY + VALI(i) * SCLDraw * Math.Sin(AngleSec) + offset * Math.Sin(AngleSec) * sclY 'riporto sempre indietro l'asse
                    ' The value term is multiplied by SCLDraw only and not by sclX or sclY, so
                    ' SCLDraw is pixels per unit of result. For example, a value of 10 with
                    ' SCLDraw 2 is drawn 20 px off the axis.
                    x2 = Xo + (x(i) - MyG.Xmin) * sclX - VALI(i) * SCLDraw * Math.Cos(AngleSec) - offset * Math.Cos(AngleSec) * sclX 'riporto sempre indietro l'asse
                    '
                    ListPoint1.AddLine(x1, y1, x2, y2)
                    '
                    x1 = x2
                    y1 = y2
                    '
                Next
                '
                'calcola i punti iniziali e li disegna
                i = j
                ' After the loop, x2 and y2 still hold the last value point. This line drops from
                ' there back to the axis at the last node.
                y1 = Yo + (MyG.Ymax - z(i)) * sclY + offset * Math.Sin(AngleSec) * sclY
                x1 = Xo + (x(i) - MyG.Xmin) * sclX - offset * Math.Cos(AngleSec) * sclX
                ListPoint1.AddLine(x2, y2, x1, y1)
                ' Closing joins the last base point to the first one, so the fill covers the area
                ' between the axis and the curve.
                ListPoint1.CloseFigure()

                '
                Dim MyLevel As Integer = Math.Max(ShowTransparentLevel, 25)
                MyFontBrush.Color = ReturnColor(ShowTransparentModel, MyLevel, MyFillBrush.Color)
                '
                g.FillPath(MyFontBrush, ListPoint1)
                g.DrawPath(MyPen, ListPoint1)
                '
                If DrawArrowsB Then

                    ' This is the on-screen length, in pixels, of the chord from the first node to
                    ' the last.
                    Dim length As Double = Math.Sqrt((x(j) - x(0)) ^ 2 * MyG.ScaleX ^ 2 + (z(j) - z(0)) ^ 2 * MyG.ScaleY ^ 2)
                    ' This is the node step that spaces arrows about DXmin pixels apart. For
                    ' example, 101 nodes over 1000 px with DXmin 50 gives 101*50/1000 = 5.05,
                    ' which rounds to 5, so every 5th node gets an arrow. When the step is 1 or
                    ' less, the nodes are already wider apart than DXmin and every node gets an
                    ' arrow.
                    Dim myN As Integer = Math.Max(1.0, (j + 1) * DXmin / length)

                    ' Arrows use the same perpendicular mapping as the outline. Each arrow runs
                    ' from the value point back to the base point.
                    For i = 0 To j Step myN
                        '
                        y2 = Yo + (MyG.Ymax - z(i)) * sclY + VALI(i) * SCLDraw * Math.Sin(AngleSec) + offset * Math.Sin(AngleSec) * sclY 'riporto sempre indietro l'asse
                        x2 = Xo + (x(i) - MyG.Xmin) * sclX - VALI(i) * SCLDraw * Math.Cos(AngleSec) - offset * Math.Cos(AngleSec) * sclX 'riporto sempre indietro l'asse
                        y1 = Yo + (MyG.Ymax - z(i)) * sclY + offset * Math.Sin(AngleSec) * sclY
                        x1 = Xo + (x(i) - MyG.Xmin) * sclX - offset * Math.Cos(AngleSec) * sclX
                        ' Nodes with a zero value get no arrow, because the arrow would have no
                        ' length.
                        If VALI(i) <> 0 Then Draw_Arrow_FromToGR(g, 1, 5, x2, y2, x1, y1, "", False, MyPen.Color, MyFontSmall)
                        '
                    Next
                    '
                End If
                '
            Catch ex As Exception
                'se non c'è solo un punto
            End Try

            '
            If Show_MinMax Then
                ' The labels run even when the Try above failed, and they use their own Try.
                PlotValuesLocalMaxMin(g, MyG, SCLDraw, Xo, Yo, Offset, VALI, iR, MyUnit)
            End If
            ' Both GDI+ objects were created here, so they are released here. The caller's pen and
            ' brush are left alone.
            MyFontBrush.Dispose()
            ListPoint1.Dispose()

        End Sub

#Region "PLOT MAX MIN VALUES"

        ''' <summary>
        ''' Labels the single largest positive and the single most negative entry of VALI at their
        ''' drawn positions.
        ''' </summary>
        Public Sub PlotValuesLocalMaxMin(ByRef g As Graphics,
                                         ByRef MyG As GraphSetting,
                                         ByVal SCLDraw As Double,
                                         ByVal Xo As Double, ByVal Yo As Double,
                                         ByRef Offset As Double,
                                         ByRef VALI() As Double,
                                         ByVal iR As Integer, ByRef MyUnit As String)
            '
            Dim sclX As Double = MyG.ScaleX
            Dim sclY As Double = MyG.ScaleY
            '
            Dim i As Integer
            Dim j As Integer
            Dim x1 As Integer
            Dim y1 As Integer
            '
            Dim ISTART As Integer = -1
            Dim JSTART As Integer = -1
            ' MaxV and MinV start at zero. A maximum is therefore labelled only when some value is
            ' above 0, and a minimum only when some value is below 0. For example, for values 2,
            ' 5, 3 only node 1 gets a label.
            Dim MaxV As Double
            Dim MinV As Double
            '
            Try

                ' The node count here comes from z, so VALI needs at least as many entries as
                ' there are nodes.
                j = z.GetUpperBound(0)
                Dim AngleSec As Double = FindAnglefromX(x(j), z(j), x(0), z(0))
                AngleSec += 90 * PI / 180
                'calcola i punti iniziali e li disegna
                '
                For i = 0 To j
                    ' The comparison is strict, so when several nodes share the extreme value, the
                    ' first of them is kept.
                    If VALI(i) > MaxV Then
                        MaxV = VALI(i)
                        JSTART = i
                    End If
                    If VALI(i) < MinV Then
                        MinV = VALI(i)
                        ISTART = i
                    End If
                Next
                '
                If ISTART >= 0 Then
                    i = ISTART
                    y1 = Yo + (MyG.Ymax - z(i)) * sclY + VALI(i) * SCLDraw * Math.Sin(AngleSec) + offset * Math.Sin(AngleSec) * sclY 'riporto sempre indietro l'asse
                    x1 = Xo + (x(i) - MyG.Xmin) * sclX - VALI(i) * SCLDraw * Math.Cos(AngleSec) - offset * Math.Cos(AngleSec) * sclX 'riporto sempre indietro l'asse
                    '
                    Dim myvalue As String = Math.Round(VALI(i), iR) & MyUnit
                    ' The text starts at the value point of the curve, and the number is rounded
                    ' to iR decimals and followed by the unit.
                    g.DrawString(myvalue, MyFontSmall, Brushes.Black, x1, y1)
                End If
                '
                If JSTART >= 0 Then
                    i = JSTART
                    y1 = Yo + (MyG.Ymax - z(i)) * sclY + VALI(i) * SCLDraw * Math.Sin(AngleSec) + offset * Math.Sin(AngleSec) * sclY 'riporto sempre indietro l'asse
                    x1 = Xo + (x(i) - MyG.Xmin) * sclX - VALI(i) * SCLDraw * Math.Cos(AngleSec) - offset * Math.Cos(AngleSec) * sclX 'riporto sempre indietro l'asse
                    '
                    Dim myvalue As String = Math.Round(VALI(i), iR) & MyUnit
                    g.DrawString(myvalue, MyFontSmall, Brushes.Black, x1, y1)
                End If

            Catch ex As Exception
                'se non c'è solo un punto
            End Try
            '
        End Sub

#End Region

        ''' <summary>
        ''' Works like Draw_Along_PointsSingle, but each node has two values. The outline goes to
        ''' the VALI point and then jumps straight to the VALJ point, so a difference between the
        ''' two ends shows as a step at that node.
        ''' </summary>
        Public Sub Draw_Along_Points(ByRef g As Graphics,
                               ByVal MyG As GraphSetting,
                               ByVal SCLDraw As Double,
                               ByVal Xo As Double, ByVal Yo As Double,
                               ByRef MyFillBrush As SolidBrush,
                               ByVal MyPen As Pen,
                               ByRef Offset As Double,
                               ByRef VALI() As Double,
                               ByRef VALJ() As Double,
                               ByVal iR As Integer, ByVal MyUnit As String, ByRef OptTypeValSwitch As Boolean)
            Dim MyFontBrush As New SolidBrush(Color.Black)
            '
            Dim i As Integer
            Dim j As Integer
            Dim x1 As Integer
            Dim y1 As Integer
            Dim x2 As Integer
            Dim y2 As Integer
            '
            Dim x4 As Integer
            Dim y4 As Integer
            '
            Dim sclX As Double = MyG.ScaleX
            Dim sclY As Double = MyG.ScaleY
            '
            Dim ListPoint1 As New Drawing2D.GraphicsPath

            Try

                ' As in the single version, VALI sets the node count, so VALJ, x and z need at
                ' least that many entries.
                j = VALI.GetUpperBound(0)
                Dim AngleSec As Double = FindAnglefromX(x(j), z(j), x(0), z(0))
                AngleSec += 90 * PI / 180
                'calcola i punti iniziali e li disegna
                i = 0
                y1 = Yo + (MyG.Ymax - z(i)) * sclY + offset * Math.Sin(AngleSec) * sclY
                x1 = Xo + (x(i) - MyG.Xmin) * sclX - offset * Math.Cos(AngleSec) * sclX
                '
                For i = 0 To j
                    '
                    y2 = Yo + (MyG.Ymax - z(i)) * sclY + VALI(i) * SCLDraw * Math.Sin(AngleSec) + offset * Math.Sin(AngleSec) * sclY 'riporto sempre indietro l'asse
                    ' This is the VALI point of the node, reached by a line from the previous VALJ
                    ' point, or from the base point at node 0.
                    x2 = Xo + (x(i) - MyG.Xmin) * sclX - VALI(i) * SCLDraw * Math.Cos(AngleSec) - offset * Math.Cos(AngleSec) * sclX 'riporto sempre indietro l'asse
                    ListPoint1.AddLine(x1, y1, x2, y2)
                    '
                    'prepara il punto successivo: punto finale 
                    y4 = Yo + (MyG.Ymax - z(i)) * sclY + VALJ(i) * SCLDraw * Math.Sin(AngleSec) + offset * Math.Sin(AngleSec) * sclY 'riporto sempre indietro l'asse
                    ' This is the VALJ point at the same node. It becomes the start of the next
                    ' segment, so the curve carries on from VALJ.
                    x4 = Xo + (x(i) - MyG.Xmin) * sclX - VALJ(i) * SCLDraw * Math.Cos(AngleSec) - offset * Math.Cos(AngleSec) * sclX 'riporto sempre indietro l'asse
                    ListPoint1.AddLine(x2, y2, x4, y4)
                    '
                    x1 = x4
                    y1 = y4
                    '
                Next
                '
                'calcola i punti iniziali e li disegna
                i = j
                ' This returns to the axis at the last node, and CloseFigure then closes the
                ' outline back to the first base point.
                y1 = Yo + (MyG.Ymax - z(i)) * sclY + offset * Math.Sin(AngleSec) * sclY
                x1 = Xo + (x(i) - MyG.Xmin) * sclX - offset * Math.Cos(AngleSec) * sclX
                ListPoint1.AddLine(x2, y2, x1, y1)
                ListPoint1.CloseFigure()
                '
                Dim MyLevel As Integer = Math.Max(ShowTransparentLevel, 25)
                MyFontBrush.Color = ReturnColor(ShowTransparentModel, MyLevel, MyFillBrush.Color)
                '
                g.FillPath(MyFontBrush, ListPoint1)
                g.DrawPath(MyPen, ListPoint1)
                '
            Catch ex As Exception
                'se non c'è solo un punto
            End Try

            '
            If Show_MinMax Then
                ' The brush, pen and switch are handed on, and the switch decides which labelling
                ' rule is used.
                PlotValuesLocalMaximaMin(g, MyG, SCLDraw, Xo, Yo, MyFillBrush, MyPen, Offset, VALI, VALJ, iR, MyUnit, OptTypeValSwitch)
            End If
            MyFontBrush.Dispose()
            ListPoint1.Dispose()

        End Sub

#Region "PLOT MAXIMA MIN VALUES"

        ''' <summary>
        ''' Labels the diagram drawn by Draw_Along_Points. With the switch off, it labels VALI peaks
        ''' at inner nodes. With it on, it labels VALJ at the first node, both values at inner nodes
        ''' where they differ, and VALI at the last node.
        ''' </summary>
        Public Sub PlotValuesLocalMaximaMin(ByRef g As Graphics,
                                    ByRef MyG As GraphSetting,
                                    ByVal SCLDraw As Double,
                                    ByVal Xo As Double, ByVal Yo As Double,
                                    ByRef MyFillBrush As SolidBrush,
                                    ByVal MyPen As Pen,
                                    ByRef Offset As Double,
                                    ByRef VALI() As Double, ByRef VALJ() As Double,
                                    ByVal iR As Integer, ByRef MyUnit As String, ByRef OptTypeValSwitch As Boolean)
            '
            Dim sclX As Double = MyG.ScaleX
            Dim sclY As Double = MyG.ScaleY
            '
            Dim i As Integer
            Dim j As Integer
            Dim x1 As Integer
            Dim y1 As Integer
            '
            Dim x4 As Integer
            Dim y4 As Integer
            '
            Try
                '
                j = z.GetUpperBound(0)
                Dim AngleSec As Double = FindAnglefromX(x(j), z(j), x(0), z(0))
                AngleSec += 90 * PI / 180
                'calcola i punti iniziali e li disegna
                '
                If OptTypeValSwitch = False Then
                    '
                    For i = 1 To j - 1
                        '
                        'prima del CORNER
                        If Math.Abs(VALI(i)) > Math.Abs(VALI(i - 1)) And Math.Abs(VALI(i)) > Math.Abs(VALI(i + 1)) Then
                            ' Reached only when the absolute value at the inner node is strictly
                            ' larger than at both neighbours. The end nodes are never tested. For
                            ' example, for 1, -4, 2 the label is -4 at node 1.
                            y1 = Yo + (MyG.Ymax - z(i)) * sclY + VALI(i) * SCLDraw * Math.Sin(AngleSec) + offset * Math.Sin(AngleSec) * sclY 'riporto sempre indietro l'asse
                            x1 = Xo + (x(i) - MyG.Xmin) * sclX - VALI(i) * SCLDraw * Math.Cos(AngleSec) - offset * Math.Cos(AngleSec) * sclX 'riporto sempre indietro l'asse
                            '
                            Dim myvalue As String = Math.Round(VALI(i), iR) & MyUnit
                            g.DrawString(myvalue, MyFontSmall, Brushes.Black, x1, y1)
                        End If
                        '
                    Next
                Else
                    '
                    'prima del CORNER
                    i = 0
                    ' With the switch on, the first node shows its VALJ value.
                    y4 = Yo + (MyG.Ymax - z(i)) * sclY + VALJ(i) * SCLDraw * Math.Sin(AngleSec) + offset * Math.Sin(AngleSec) * sclY 'riporto sempre indietro l'asse
                    x4 = Xo + (x(i) - MyG.Xmin) * sclX - VALJ(i) * SCLDraw * Math.Cos(AngleSec) - offset * Math.Cos(AngleSec) * sclX 'riporto sempre indietro l'asse
                    '
                    Dim myvalue As String = Math.Round(VALJ(i), iR) & MyUnit
                    g.DrawString(myvalue, MyFontSmall, Brushes.Black, x4, y4)
                    '
                    For i = 1 To j - 1
                        '
                        'prima del CORNER
                        If VALI(i) <> VALJ(i) Then
                            ' Only inner nodes where the two values differ get labels, so each
                            ' step in the diagram is marked at both of its ends.
                            y1 = Yo + (MyG.Ymax - z(i)) * sclY + VALI(i) * SCLDraw * Math.Sin(AngleSec) + offset * Math.Sin(AngleSec) * sclY 'riporto sempre indietro l'asse
                            x1 = Xo + (x(i) - MyG.Xmin) * sclX - VALI(i) * SCLDraw * Math.Cos(AngleSec) - offset * Math.Cos(AngleSec) * sclX 'riporto sempre indietro l'asse
                            '
                            Dim myvalue1 As String = Math.Round(VALI(i), iR) & MyUnit
                            g.DrawString(myvalue1, MyFontSmall, Brushes.Black, x1, y1)
                            '
                            'preparo i dati finali
                            y4 = Yo + (MyG.Ymax - z(i)) * sclY + VALJ(i) * SCLDraw * Math.Sin(AngleSec) + offset * Math.Sin(AngleSec) * sclY 'riporto sempre indietro l'asse
                            x4 = Xo + (x(i) - MyG.Xmin) * sclX - VALJ(i) * SCLDraw * Math.Cos(AngleSec) - offset * Math.Cos(AngleSec) * sclX 'riporto sempre indietro l'asse
                            '
                            Dim myvalue2 As String = Math.Round(VALJ(i), iR) & MyUnit
                            g.DrawString(myvalue2, MyFontSmall, Brushes.Black, x4, y4)
                        End If
                        '
                    Next
                    'last
                    i = j
                    ' The last node shows its VALI value, so the diagram is labelled at both ends.
                    y1 = Yo + (MyG.Ymax - z(i)) * sclY + VALI(i) * SCLDraw * Math.Sin(AngleSec) + offset * Math.Sin(AngleSec) * sclY 'riporto sempre indietro l'asse
                    x1 = Xo + (x(i) - MyG.Xmin) * sclX - VALI(i) * SCLDraw * Math.Cos(AngleSec) - offset * Math.Cos(AngleSec) * sclX 'riporto sempre indietro l'asse
                    '
                    Dim myvalue3 As String = Math.Round(VALI(i), iR) & MyUnit
                    g.DrawString(myvalue3, MyFontSmall, Brushes.Black, x1, y1)
                    '
                End If
                '
            Catch ex As Exception
                'se non c'è solo un punto
            End Try

        End Sub

#End Region

        ''' <summary>
        ''' Writes a start marker, the last node index NJ, and the last stage index M. It then
        ''' writes an "x z" header, NJ+1 coordinate rows and, for each stage, one row per node with
        ''' nine tab-separated values, followed by an end marker. Numbers are turned into text with
        ''' the current culture.
        ''' </summary>
        Public Overloads Function ToString() As String
            '
            Dim s As String
            '
            Dim NJ As Integer = -1
            ' NJ stays -1 when no coordinates are set. Then only the markers and the two counts
            ' are written.
            If x IsNot Nothing Then NJ = x.GetUpperBound(0)
            '
            s += "* Start BaseSlab results" & vbCrLf
            s += NJ & vbCrLf
            Dim M As Integer = RES.Count - 1
            s += M & vbCrLf
            '
            If NJ >= 0 Then
                '
                s += "x" & vbTab & "z" & vbCrLf
                For j As Integer = 0 To NJ
                    s += x(j) & vbTab & z(j) & vbCrLf
                Next
                '
                If M >= 0 Then
                    For i As Integer = 0 To M
                        NJ = -1
                        ' The row count of each stage comes from its dz array. A stage whose dz is
                        ' Nothing writes no rows.
                        If RES(i).dz IsNot Nothing Then NJ = RES(i).dz.GetUpperBound(0)
                        If NJ >= 0 Then
                            For j As Integer = 0 To NJ
                                ' The columns are in the order MI, MJ, VI, VJ, PI, PJ, q, dz, u.
                                ' FromString reads them back by these same positions.
                                s += RES(i).MI(j) & vbTab & RES(i).MJ(j) & vbTab & RES(i).VI(j) & vbTab & RES(i).VJ(j) & vbTab & RES(i).PI(j) & vbTab & RES(i).PJ(j) & vbTab & RES(i).q(j) & vbTab & RES(i).dz(j) & vbTab & RES(i).u(j) & vbCrLf
                            Next
                        End If
                    Next
                End If
                '
            End If
            '
            s += "* End BaseSlab results"
            '
            Return s
            '
        End Function

        ''' <summary>
        ''' Reads the block written by ToString, in the same order, through ReadFileLineAndResetN.
        ''' It replaces the current coordinates and stages. It then reads one more line, which is
        ''' the end marker.
        ''' </summary>
        Public Sub FromString(ByRef e As String,
                              ByRef nC As Integer,
                              ByRef nFILE As Integer)
            'READ SEZIONE SIMPLE
            ReadFileLineAndResetN(e, nFILE, nC)
            '
            ReadFileLineAndResetN(e, nFILE, nC)
            ' Reading the second line gives the last node index, and reading the third gives the
            ' last stage index. A value of -1 means nothing follows for that part.
            Dim NJ As Integer = CInt(e)
            ReadFileLineAndResetN(e, nFILE, nC)
            Dim M As Integer = CInt(e)
            '
            x = Nothing
            z = Nothing
            RES.Clear()
            '
            If NJ >= 0 Then
                ReDim x(NJ)
                ReDim z(NJ)
                Dim s() As String
                '
                ReadFileLineAndResetN(e, nFILE, nC)
                For j As Integer = 0 To NJ
                    ReadFileLineAndResetN(e, nFILE, nC)
                    s = e.Split(vbTab)
                    x(j) = CDbl(s(0))
                    z(j) = CDbl(s(1))
                Next
                If M >= 0 Then
                    ' One structure is reused for all stages. Each call to ResetStageResults gives
                    ' it new arrays, so every copy added to RES keeps its own values.
                    Dim R As New BaseSlabStageResults()
                    For i As Integer = 0 To M
                        '
                        ResetStageResults(NJ, R)
                        '
                        For j As Integer = 0 To NJ
                            ReadFileLineAndResetN(e, nFILE, nC)
                            s = e.Split(vbTab)
                            ' The text fields are turned into Double by implicit conversion, which
                            ' uses the current culture like ToString does.
                            R.MI(j) = s(0)
                            R.MJ(j) = s(1)
                            R.VI(j) = s(2)
                            R.VJ(j) = s(3)
                            R.PI(j) = s(4)
                            R.PJ(j) = s(5)
                            R.q(j) = s(6)
                            R.dz(j) = s(7)
                            R.u(j) = s(8)
                        Next
                        RES.Add(R)
                    Next
                End If
            End If
            '
            ReadFileLineAndResetN(e, nFILE, nC)
            '
        End Sub

    End Class

End Module

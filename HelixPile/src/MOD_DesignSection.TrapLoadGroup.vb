' Draws and stores the trapezoidal distributed loads of a load group on a pile section drawing.
' Draw sizes every combination's load arrows against one shared peak load. It maps each corner
' point from pile-local coordinates into screen pixels and hands the four corners to drawTrapLoad.
' The group keeps two parallel lists, myLoads and Combinations; ReadFromXML rebuilds Combinations
' as copies of myLoads. The stage and unit methods apply each change to both lists so their
' per-stage data stays aligned.
Imports HelixPile.ModMain
Imports System.Drawing.Drawing2D
Imports HelixPile.MODsoil
Imports HelixPile.MODmath
Imports HelixPile.MOD_SectionDraw
Imports HelixPile.MOD_PileGeometry
Imports HelixPile.MOD_LoadGroup
Imports HelixPile.MODgraphs
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_Helical
Imports HelixPile.MOD_3D_Project

Partial Module MOD_DesignSection
    Partial Public Class TrapLoadGroup
        ''' <summary>
        ''' For each combination that is active in the chosen stage, or is the same in all stages,
        ''' draws one trapezoid along the shaft face from depth Li to depth Lf. Its outer edge is
        ''' pushed away from the face in proportion to the start and end load components. Its two
        ''' ends are also labelled with the load magnitudes.
        ''' </summary>
        Public Sub Draw(ByRef g As Graphics, ByVal MyStage As Integer, Xo As Integer, Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByVal SCLLOAD As Double, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef MyFont As Font, ByRef MySP As Helical_Pile, ByRef OptShowTensionB As Boolean, ByRef OptCombineLatAxial As Boolean)
            Dim k As Integer
            Dim MyPen As New Pen(Color.DimGray)
            Dim MyB As New SolidBrush(Color.Orange)
            Dim SCLX As Double = MyG.ScaleX
            Dim SCLY As Double = MyG.ScaleY

            Dim FDX As Integer
            Dim FDY As Integer
            ' The pile is rotated by 90 minus its angle, so a pile at Angle 90 is drawn unrotated.
            Dim myang As Single = CSng(90 - MySP.Angle)
            Dim i2 As Double
            Dim j2 As Double
            ' A reversed axis flips the sign of local X or Y and measures the screen origin from
            ' the maximum instead of the minimum.
            If MyG.ReverseX = False Then
                FDX = +1
                i2 = MyG.Xmin
            Else
                FDX = -1
                i2 = MyG.Xmax
            End If
            If MyG.ReverseY = False Then
                FDY = +1
                j2 = MyG.Ymin
            Else
                FDY = -1
                j2 = MyG.Ymax
            End If

            MyPen.Width = 1

            Dim b As Single
            Dim PI As Single
            ' b is the widest outer dimension of the shaft. For a helical pile it is the largest
            ' of Dp, the grout diameter, the external pipe diameter and the RC height. For any
            ' other pile it is the largest getDside over its segments.
            If MySP.IsHelical Then
                b = 0
                b = Math.Max(b, HelicalAnchors(MySP.Index).Dp)
                If MySP.ShaftIsGrouted Then b = Math.Max(b, MySP.ShaftGroutDiameter)
                If HelicalAnchors(MySP.Index).HasExternalPipe Then b = Math.Max(b, HelicalAnchors(MySP.Index).ExternalPipe.Dp)
                If HelicalAnchors(MySP.Index).HasExternalRC Then b = Math.Max(b, HelicalAnchors(MySP.Index).RC.H)
            Else
                b = 0
                For k = 1 To MySP.Li.Count
                    If NonHelicalSections(MySP.Li(k - 1).NonHelicalIndex).getDside > b Then
                        b = NonHelicalSections(MySP.Li(k - 1).NonHelicalIndex).getDside
                    End If
                Next
            End If
            ' PI is the largest absolute component (Qxs, Qxf, Qzs, Qzf) over every combination,
            ' active or not. All arrows are scaled against it, so the biggest component gets the
            ' full length extT.
            For k = 0 To Combinations.Count - 1
                Dim ik As Integer
                If Combinations(k).IsSameAllStages = True Then ik = 0 Else ik = MyStage
                PI = Math.Max(PI, Math.Max(Math.Max(Math.Max(Math.Abs(Combinations(k).Qxf(ik)), Math.Abs(Combinations(k).Qxs(ik))), Math.Abs(Combinations(k).Qzf(ik))), Math.Abs(Combinations(k).Qzs(ik))))
            Next
            ' Guards the divisions by PI below when every load is zero.
            If PI = 0 Then PI = 1

            For k = 0 To Combinations.Count - 1
                Dim ik As Integer
                If Combinations(k).IsSameAllStages = True Then ik = 0 Else ik = MyStage
                If Combinations(k).IsActive(ik) = True Or Combinations(k).IsSameAllStages = True Then
                    ' extT is half of b or of a 60-pixel width, whichever is larger, converted to
                    ' drawing units. With ConvDX = 1 and SCLX = 100, the 60-pixel width is 0.6, so
                    ' a shaft with b = 0.1 gets extT = 0.3, about 30 pixels.
                    Dim extT As Single = CSng(Math.Max(CDbl(b), 60 / MyI.ConvDX / SCLX) * MyI.ConvDX / 2)

                    Dim p1 As New Point
                    Dim p1B As New Point
                    Dim ptR2 As New Point
                    Dim p2B As New Point
                    Dim st As New DataSeriesSettings
                    MyPen.Color = Color.Red
                    Dim xH As Single
                    Dim yH As Single
                    ' Tail of the start arrow: the shaft face, moved against the load by extT
                    ' times the load component over PI. With extT = 0.3, Qxs = 5 and PI = 10, it
                    ' sits 0.15 units beyond the face.
                    xH = CSng(-b * MyI.ConvDX / 2 * FDX - extT * Combinations(k).Qxs(ik) / PI)
                    yH = CSng(Combinations(k).Li(ik) - MySP.Z - extT * Combinations(k).Qzs(ik) / PI)

                    ' Rotates the local point (xH, yH) by myang about the pile head, scales it to
                    ' pixels, and shifts it by the screen origin Xo, Yo and the axis offsets i2,
                    ' j2. The same formula is reused for all four corners.
                    p1.X = CInt(Xo + -i2 * FDX * MyG.ScaleX + xH * MyG.ScaleX * Math.Cos(myang / 180 * Math.PI) - yH * MyG.ScaleX * Math.Sin(myang / 180 * Math.PI))
                    p1.Y = CInt(Yo + -j2 * FDY * MyG.ScaleY + yH * MyG.ScaleY * Math.Cos(myang / 180 * Math.PI) + xH * MyG.ScaleX * Math.Sin(myang / 180 * Math.PI))

                    ' p1B is the point on the shaft face at the start depth; the start arrow ends
                    ' here.
                    xH = CSng(-b * MyI.ConvDX / 2 * FDX)
                    yH = CSng(Combinations(k).Li(ik) - MySP.Z)

                    p1B.X = CInt(Xo + -i2 * FDX * MyG.ScaleX + xH * MyG.ScaleX * Math.Cos(myang / 180 * Math.PI) - yH * MyG.ScaleX * Math.Sin(myang / 180 * Math.PI))
                    p1B.Y = CInt(Yo + -j2 * FDY * MyG.ScaleY + yH * MyG.ScaleY * Math.Cos(myang / 180 * Math.PI) + xH * MyG.ScaleX * Math.Sin(myang / 180 * Math.PI))

                    ' The same construction at the end depth Lf gives the tail ptR2 and the face
                    ' point p2B.
                    xH = CSng(-b * MyI.ConvDX / 2 * FDX - extT * Combinations(k).Qxf(ik) / PI)
                    yH = CSng(Combinations(k).Lf(ik) - MySP.Z - extT * Combinations(k).Qzf(ik) / PI)

                    ptR2.X = CInt(Xo + -i2 * FDX * MyG.ScaleX + xH * MyG.ScaleX * Math.Cos(myang / 180 * Math.PI) - yH * MyG.ScaleX * Math.Sin(myang / 180 * Math.PI))
                    ptR2.Y = CInt(Yo + -j2 * FDY * MyG.ScaleY + yH * MyG.ScaleY * Math.Cos(myang / 180 * Math.PI) + xH * MyG.ScaleX * Math.Sin(myang / 180 * Math.PI))

                    xH = CSng(-b * MyI.ConvDX / 2 * FDX)
                    yH = CSng(Combinations(k).Lf(ik) - MySP.Z)

                    p2B.X = CInt(Xo + -i2 * FDX * MyG.ScaleX + xH * MyG.ScaleX * Math.Cos(myang / 180 * Math.PI) - yH * MyG.ScaleX * Math.Sin(myang / 180 * Math.PI))
                    p2B.Y = CInt(Yo + -j2 * FDY * MyG.ScaleY + yH * MyG.ScaleY * Math.Cos(myang / 180 * Math.PI) + xH * MyG.ScaleX * Math.Sin(myang / 180 * Math.PI))

                    st.MarkSize = 2
                    MyPen.Width = 2
                    MyPen.Color = Color.Red
                    MyPen.DashStyle = Drawing2D.DashStyle.Solid
                    st.ForeColor = Color.Red
                    st.BackColor = Color.White
                    st.UseBackColor = True
                    st.MarkSize = 2
                    st.MarkStyle = 2
                    ' The alpha is reapplied each pass to a colour freshly reset to red, so the
                    ' transparency does not build up from one combination to the next.
                    If ShowTransparentB = True Then
                        MyPen.Color = Color.FromArgb(TranLevel, MyPen.Color.R, MyPen.Color.G, MyPen.Color.B)
                        MyB.Color = Color.FromArgb(TranLevel, MyB.Color.R, MyB.Color.G, MyB.Color.B)
                    End If
                    drawTrapLoad(g, p1, p1B, ptR2, p2B, MyPen, MyFont)
                    Dim hT As Double
                    Dim wT As Double
                    ' The label is the resultant magnitude of the start load rounded to three
                    ' decimals. For example, Qxs = 3 and Qzs = 4 give "5" followed by the force
                    ' unit.
                    Dim myText$ = CStr(Math.Round(Math.Sqrt(Combinations(k).Qxs(ik) ^ 2 + Combinations(k).Qzs(ik) ^ 2), 3)) & MyI.UnitF
                    wT = g.MeasureString(myText, MyFont).Width
                    hT = g.MeasureString(myText, MyFont).Height
                    Dim myB2 As New SolidBrush(Color.Red)
                    ' The text box ends 0.3 of its width left of the arrow tail and is centred on
                    ' it vertically.
                    g.DrawString(myText, MyFont, myB2, New RectangleF(CSng(p1.X - 1.3 * wT), CSng(p1.Y - hT / 2), CSng(wT), CSng(hT)))

                    myText = CStr(Math.Round(Math.Sqrt(Combinations(k).Qxf(ik) ^ 2 + Combinations(k).Qzf(ik) ^ 2), 3)) & MyI.UnitF
                    wT = g.MeasureString(myText, MyFont).Width
                    hT = g.MeasureString(myText, MyFont).Height
                    g.DrawString(myText, MyFont, myB2, New RectangleF(CSng(ptR2.X - 1.3 * wT), CSng(ptR2.Y - hT / 2), CSng(wT), CSng(hT)))
                    myB2.Dispose()
                End If
            Next
            MyPen.Dispose()
            MyB.Dispose()
        End Sub
        ''' <summary>
        ''' Fills the quadrilateral between the four corners with translucent yellow. It draws the
        ''' start and end edges (p1 to p2, p3 to p4) as red arrows ending at p2 and p4, and the
        ''' other two edges with the supplied pen.
        ''' </summary>
        Public Sub drawTrapLoad(ByRef g As Graphics, ByRef p1 As Point, ByRef p2 As Point, ByRef p3 As Point, ByRef p4 As Point, ByVal MyPen As Pen, ByRef MyFont As Font)
            Dim pArrow As New Pen(Color.Red, 2)
            Dim arrowCap As New GraphicsPath()
            ' The arrow head is a small triangle in cap units, which scale with the pen width of
            ' 2.
            arrowCap.AddLine(0, 0, 2, -2)
            arrowCap.AddLine(0, 0, -2, -2)
            arrowCap.AddLine(-2, -2, 2, -2)
            Dim endCap As New CustomLineCap(arrowCap, Nothing)
            pArrow.CustomEndCap = endCap
            Dim MyB As New SolidBrush(Color.FromArgb(128, 200, 200, 0))
            ' The order p1, p2, p4, p3 walks the outline without crossing, so the fill is one
            ' trapezoid rather than a bow tie.
            Dim ptQ() As Point = {p1, p2, p4, p3}
            g.FillPolygon(MyB, ptQ)
            g.DrawLine(pArrow, p1, p2)
            g.DrawLine(MyPen, p2, p4)
            g.DrawLine(pArrow, p3, p4)
            g.DrawLine(MyPen, p1, p3)
            pArrow.Dispose()
            endCap.Dispose()
            arrowCap.Dispose()
            MyB.Dispose()
        End Sub
        Public Sub WriteToXML(ByRef x As Xml.XmlWriter, ByRef ID As String)
            x.WriteStartElement("LoadGroup")
            x.WriteAttributeString("ID", ID)
            ' LoadNumber holds the highest index, not the count. It is -1 when there are no loads
            ' or myLoads is Nothing, and then no MyTrapLoads element is written.
            Dim nEntries As Integer = -1
            If myLoads IsNot Nothing Then
                nEntries = myLoads.Count - 1
            End If
            x.WriteElementString("LoadNumber", CStr(nEntries))
            If nEntries >= 0 Then
                x.WriteStartElement("MyTrapLoads")
                For i As Integer = 0 To nEntries
                    ' Each load is written with its list index as its ID, which ReadFromXML uses
                    ' to place it.
                    myLoads(i).WriteToXML(x, i)
                Next
                x.WriteEndElement()
            End If
            x.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Replaces myLoads with the loads stored in the node, then rebuilds Combinations from
        ''' them.
        ''' </summary>
        Public Sub ReadFromXML(ByRef xl As Xml.XmlNode)
            Dim iii As Integer
            myLoads.Clear()
            For Each xNod As Xml.XmlNode In xl.ChildNodes
                Select Case xNod.LocalName
                    Case "LoadNumber"
                        ' The stored LoadNumber is parsed but not used; the load count comes from
                        ' the BasicLoad elements themselves.
                        Dim iii2 As Integer = CInt(xNod.InnerText)
                    Case "MyTrapLoads"
                        For Each xNod2 As Xml.XmlNode In xNod.ChildNodes
                            Select Case xNod2.LocalName
                                Case "BasicLoad"
                                    ' A new load is appended and then addressed by its ID. So the
                                    ' IDs must run 0, 1, 2… in file order, as WriteToXML writes
                                    ' them.
                                    iii = CInt(xNod2.Attributes("ID").InnerText)
                                    myLoads.Add(New BasicLoadTrap)
                                    myLoads(iii).ReadFromXML(xNod2)
                            End Select
                        Next
                End Select
            Next
            ' Combinations is rebuilt with one copyme of each load, in the same order as myLoads.
            Combinations.Clear()
            For iii = 0 To myLoads.Count - 1
                Combinations.Add(myLoads(iii).copyme)
            Next
        End Sub
        ''' <summary>
        ''' Appends a stage to every load and every combination so their stage arrays keep the same
        ''' length. Any error from an item is suppressed and the loop carries on. Combinations is
        ''' only touched when myLoads exists.
        ''' </summary>
        Public Sub AddStage()
            On Error Resume Next
            If myLoads Is Nothing = False Then
                For i As Integer = 0 To myLoads.Count - 1
                    myLoads(i).AddStage()
                Next
                For i As Integer = 0 To Combinations.Count - 1
                    Combinations(i).AddStage()
                Next
            End If
        End Sub
        ''' <summary>
        ''' Removes stage iST from both lists. Unlike the add and insert paths, each list is checked
        ''' for Nothing on its own.
        ''' </summary>
        Public Sub DeleteStage(ByRef iST As Integer)
            On Error Resume Next
            If myLoads Is Nothing = False Then
                For i As Integer = 0 To myLoads.Count - 1
                    myLoads(i).DeleteStage(iST)
                Next
            End If
            If Combinations Is Nothing = False Then
                For i As Integer = 0 To Combinations.Count - 1
                    Combinations(i).DeleteStage(iST)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Inserts a stage at iST in both lists, keeping stage indexes aligned between myLoads and
        ''' Combinations.
        ''' </summary>
        Public Sub InsertStage(ByRef iST As Integer)
            On Error Resume Next
            If myLoads Is Nothing = False Then
                For i As Integer = 0 To myLoads.Count - 1
                    myLoads(i).InsertStage(iST)
                Next
                For i As Integer = 0 To Combinations.Count - 1
                    Combinations(i).InsertStage(iST)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Copies stage data from i1 to i2 in every load and combination. The True flag is passed
        ''' through unchanged to each item's CopyStage.
        ''' </summary>
        Public Sub CopyStage(ByRef i1 As Integer, ByRef i2 As Integer)
            On Error Resume Next
            If myLoads Is Nothing = False Then
                For i As Integer = 0 To myLoads.Count - 1
                    myLoads(i).CopyStage(i1, i2, True)
                Next
                For i As Integer = 0 To Combinations.Count - 1
                    Combinations(i).CopyStage(i1, i2, True)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Converts every load and combination with U, passing DoRound through. There is no Nothing
        ''' check here, so an error on a missing list is suppressed by On Error Resume Next.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, DoRound As Boolean)
            On Error Resume Next
            For i As Integer = 0 To myLoads.Count - 1
                myLoads(i).ModifyUnits(U, DoRound)
            Next
            For i As Integer = 0 To Combinations.Count - 1
                Combinations(i).ModifyUnits(U, DoRound)
            Next
        End Sub
    End Class
End Module

Imports System.Drawing
Imports System.Drawing.Drawing2D

''' <summary>
''' Plan map of one soil estimation set: each boring gives one point (x, y of the boring, value =
''' mean of the set's estimates of ItemType between ELBOT and ELTOP); the points are triangulated
''' into a DTM whose z is the value, drawn on the project plan as shaded triangles and contours.
''' </summary>
Friend Class SoilStatPlanMap
    Public IsVisible As Boolean = False
    Public SetIndex As Integer = 0
    ''' <summary>SoilStatPoint.Item_* code mapped; -1 takes the first result group of the set.</summary>
    Public ItemType As Integer = -1
    Public ELTOP As Double = 1.0E+30
    Public ELBOT As Double = -1.0E+30
    Public DIV As Double = 1.0
    Public MinVal As Double = 0.0
    Public MaxVal As Double = 0.0
    Public Title As String = ""
    Public Points As New List(Of SoilStatPoint)
    Private DTM As ValriLix.Dtm.sDtmLite

    Public Sub GenerateFromSet(ByRef SSET As SoilEstimationSet, ByRef B As List(Of Boring), ByRef MyI As MODprojectInfo.ProjectInformation)
        Points.Clear() : DTM = Nothing : MinVal = 0 : MaxVal = 0
        If SSET Is Nothing OrElse SSET.RES.Count = 0 Then Return
        Dim it As Integer = ItemType
        If it < 0 Then it = SSET.RES(0).TypeParameter
        Points = SoilEstimationSet.GenerateListOfAveragePointsBetweenElevations(SSET.RES, ELTOP, ELBOT, it, B)
        Title = SoilStatPoint.ReturnItemType(it) & " [" & SoilStatPoint.ReturnItemTypeUnits(MyI, it) & "]"
        If Points.Count = 0 Then Return
        MinVal = Points.Min(Function(p) p.VAL)
        MaxVal = Points.Max(Function(p) p.VAL)
        ' contour step: the power of ten giving 5 to 50 steps over the range
        Dim rng As Double = MaxVal - MinVal
        DIV = If(rng > 0, 10 ^ Math.Floor(Math.Log10(rng / 5)), 1.0)
        GetDtm(True)
    End Sub

    ''' <summary>Returns the DTM of the points (value as z); Regenerate rebuilds it. Nothing with fewer than 3 points.</summary>
    Public Function GetDtm(ByVal Regenerate As Boolean) As ValriLix.Dtm.sDtmLite
        If (Regenerate OrElse DTM Is Nothing) AndAlso Points.Count >= 3 Then
            Dim d As New ValriLix.Dtm.sDtm
            Dim vl As New List(Of ValriLix.Entities.sTopoPoint)
            For i As Integer = 0 To Points.Count - 1
                vl.Add(New ValriLix.Entities.sTopoPoint With {.Name = CStr(i), .x = Points(i).x, .y = Points(i).y, .z = Points(i).VAL})
            Next
            d.importFromTopoPoints(vl)
            d.Triangulate()
            DTM = d.generateDTMlite()
        End If
        Return DTM
    End Function

    Private Shared Function PX(ByRef MyG As GraphSetting, Xo As Double, Yo As Double, x As Double, y As Double) As PointF
        Return New PointF(CSng(Xo + (x - MyG.Xmin) * MyG.ScaleX), CSng(Yo + (MyG.Ymax - y) * MyG.ScaleY))
    End Function

    ''' <summary>Draws triangle i of DTM: its edges (PerimeterColor), a fill by its mean z banded to ValueStep, and the contour lines at multiples of ValueStep (ContourColor).</summary>
    Public Shared Sub DrawTriangle(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef DTM As ValriLix.Dtm.sDtmLite, ByVal i As Integer, ByRef gc As ColorGradient,
                                   ByVal ShowEdges As Boolean, ByVal ShowGraduated As Boolean, ByVal ShowContours As Boolean, ByVal MyXo As Double, ByVal MyYo As Double)
        Dim T As ValriLix.Dtm.sDtmTriangleL = DTM.triangleList(i)
        If Not T.isActive Then Return
        Dim v() As ValriLix.Dtm.sDtmVertexL = {DTM.vertexList(T.v0), DTM.vertexList(T.v1), DTM.vertexList(T.v2)}
        Dim p() As PointF = {PX(MyG, MyXo, MyYo, v(0).x, v(0).y), PX(MyG, MyXo, MyYo, v(1).x, v(1).y), PX(MyG, MyXo, MyYo, v(2).x, v(2).y)}
        If ShowGraduated Then
            Dim zm As Double = (v(0).z + v(1).z + v(2).z) / 3
            If gc.ValueStep > 0 Then zm = Math.Floor(zm / gc.ValueStep) * gc.ValueStep
            Using br As New SolidBrush(gc.InterpolateColor(zm))
                g.FillPolygon(br, p)
            End Using
        End If
        If ShowEdges Then
            Using pn As New Pen(gc.PerimeterColor)
                g.DrawPolygon(pn, p)
            End Using
        End If
        If ShowContours AndAlso gc.ValueStep > 0 Then
            Dim zmin As Double = Math.Min(v(0).z, Math.Min(v(1).z, v(2).z))
            Dim zmax As Double = Math.Max(v(0).z, Math.Max(v(1).z, v(2).z))
            Using pn As New Pen(gc.ContourColor)
                Dim lev As Double = Math.Ceiling(zmin / gc.ValueStep) * gc.ValueStep
                Do While lev <= zmax AndAlso zmax > zmin
                    Dim cut As New List(Of PointF)
                    For k As Integer = 0 To 2
                        Dim a = v(k), b = v((k + 1) Mod 3)
                        If (a.z - lev) * (b.z - lev) < 0 OrElse (a.z = lev AndAlso b.z <> lev) Then
                            Dim f As Double = (lev - a.z) / (b.z - a.z)
                            cut.Add(PX(MyG, MyXo, MyYo, a.x + f * (b.x - a.x), a.y + f * (b.y - a.y)))
                        End If
                    Next
                    If cut.Count >= 2 Then g.DrawLine(pn, cut(0), cut(1))
                    lev += gc.ValueStep
                Loop
            End Using
        End If
    End Sub

    ''' <summary>Labels each vertex with Prefix and its z.</summary>
    Public Shared Sub DrawPointList(ByRef g As Graphics, ByRef MyFont As Font, ByVal MyXo As Double, ByVal MyYo As Double, ByRef MyG As GraphSetting, ByVal Prefix As String, ByRef L As List(Of ValriLix.Dtm.sDtmVertexL))
        For Each v In L
            Dim p As PointF = PX(MyG, MyXo, MyYo, v.x, v.y)
            g.FillEllipse(Brushes.Black, p.X - 1.5F, p.Y - 1.5F, 3, 3)
            g.DrawString(Prefix & CStr(Math.Round(v.z, 2)), MyFont, Brushes.Black, p.X + 2, p.Y + 2)
        Next
    End Sub

    ''' <summary>Marks each boring point of the map with its value.</summary>
    Public Sub DrawPTpoint(ByRef g As Graphics, ByRef MyFont As Font, ByVal MyXo As Double, ByVal MyYo As Double, ByRef MyG As GraphSetting)
        For Each s In Points
            Dim p As PointF = PX(MyG, MyXo, MyYo, s.x, s.y)
            g.DrawEllipse(Pens.DarkRed, p.X - 3, p.Y - 3, 6, 6)
            g.DrawString(CStr(Math.Round(s.VAL, 2)), MyFont, Brushes.DarkRed, p.X + 4, p.Y - 4)
        Next
    End Sub

    ''' <summary>Vertical colour bar at (X, Y), Length px tall and Width px wide, MaxValue on top, with NDiv+1 value labels.</summary>
    Public Sub DrawGradientBarPixel(ByRef g As Graphics, ByVal Length As Integer, ByRef gc As ColorGradient, ByVal Width As Double, ByVal NDiv As Integer, ByVal X As Double, ByVal Y As Double)
        If NDiv < 1 Then NDiv = 1
        For k As Integer = 0 To Length - 1
            Using br As New SolidBrush(gc.InterpolateColor(gc.MaxValue - (gc.MaxValue - gc.MinValue) * k / Length))
                g.FillRectangle(br, CSng(X), CSng(Y + k), CSng(Width), 1)
            End Using
        Next
        g.DrawRectangle(Pens.Black, CSng(X), CSng(Y), CSng(Width), Length)
        Using f As New Font("Calibri", 8)
            If Title <> "" Then g.DrawString(Title, f, Brushes.Black, CSng(X), CSng(Y - 14))
            For k As Integer = 0 To NDiv
                Dim yk As Single = CSng(Y + Length * k / NDiv)
                g.DrawLine(Pens.Black, CSng(X + Width), yk, CSng(X + Width + 3), yk)
                g.DrawString(CStr(Math.Round(gc.MaxValue - (gc.MaxValue - gc.MinValue) * k / NDiv, 2)), f, Brushes.Black, CSng(X + Width + 4), yk - 6)
            Next
        End Using
    End Sub
End Class

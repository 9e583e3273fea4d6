' Draws base plate welds as filled polygons and draws weld callout symbols on a canvas scaled by
' GraphSetting. DrawBasePlateWelds picks the results for one stage and passes them to
' DrawBasePlateWeldsRes. That method colours the welds by stress ratio and hands each weld path of
' three or more points to DrawWeld. DrawWeld maps model points to screen pixels and adds them to
' the caller's GraphicsPath. SetFromWeldAndPath builds a WeldNotation from a weld's point average
' and an offset, and Draw renders its leader, tail, optional field flag, fillet triangles and size
' label, all anchored at the last leader node.
Imports System.Drawing.Drawing2D
Imports HelixPile.MODgraphs
Imports HelixPile.MOD_SteelConnectionData
Imports HelixPile.MOD_SteelConnectionDeep


Partial Module MOD_SteelConnectionInstance
    Partial Public Class SteelConnectionDraw


        'base plate welds
        Public Shared Sub DrawBasePlateWelds(ByRef C As SteelConnectionInstance, ByRef IsActive As Boolean, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef GRP As GraphicsPath, ByRef ShowStressChecks As Boolean, ByRef MyN As Integer, ByRef Frame3DisCalculated As Boolean)

            ' MyRES stays Nothing unless the frame is calculated and checks are requested. The
            ' Nothing test below then turns stress colouring off, so DrawBasePlateWeldsRes never
            ' reads results that do not exist.
            Dim MyRES As SteelConnectionDeepResults
            Dim bShowMyStressChecks As Boolean
            bShowMyStressChecks = ShowStressChecks
            If Frame3DisCalculated And ShowStressChecks Then
                MyRES = SteelConnectionDeepResults.ReturnBasedOnStageNumber(C.RES, MyN)
            End If
            If MyRES Is Nothing Then
                bShowMyStressChecks = False
            End If

            DrawBasePlateWeldsRes(C, IsActive, g, MyG, Xo, Yo, GRP, bShowMyStressChecks, MyRES)
        End Sub
        Public Shared Sub DrawBasePlateWeldsRes(ByRef C As SteelConnectionInstance, ByRef IsActive As Boolean, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef GRP As GraphicsPath, ByRef ShowStressChecks As Boolean, ByRef RES As SteelConnectionDeepResults)
            ' Violet is the fill when stress checks are off. With checks on, every weld of this
            ' connection gets the same colour, taken from the single WeldsStressRatio.
            Dim FillColor As Color = Color.Violet
            Dim MyColor = Color.Violet
            If ShowStressChecks Then
                FillColor = interpolatedColor(RES.RES.WeldsStressRatio)
            End If

            ' Each weld gets its own temporary path so DrawWeld's CloseFigure closes only that
            ' weld. Appending with connect False keeps the figures separate in GRP, which ends up
            ' holding the outlines of all drawn welds.
            For Each w In C.BasePlateWelds
                Dim GRP1 As New GraphicsPath

                ' Two points or fewer cannot form a polygon, so such welds are neither drawn nor
                ' added to GRP.
                If w.Path.Count > 2 Then
                    DrawWeld(w, IsActive, g, MyG, Xo, Yo, GRP1, FillColor)
                    GRP.AddPath(GRP1, False)
                End If
                GRP1.Dispose()
            Next

        End Sub
        'single weld
        Public Shared Sub DrawWeld(ByRef c As Weld, ByRef IsActive As Boolean, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef GRP As GraphicsPath, ByVal FillColor As Color)
            Dim FinalColor = Color.Black
            Dim MyPen = New Pen(FinalColor)
            Dim MyBrush As New SolidBrush(FillColor)
            Dim j As Integer
            Dim nMax As Integer
            nMax = c.Path.Count - 1
            If c.Path.Count > 2 Then
                Dim MyPoints(nMax) As Point
                For j = 0 To nMax
                    ' Model to screen: X grows right from Xmin, and Y is flipped because screen Y
                    ' grows downward. Example: Xo=50, Xmin=0, ScaleX=10 and x=2 give 70; Yo=20,
                    ' Ymax=5, ScaleY=10 and y=1 give 60. Results are stored in Integer Point
                    ' fields.
                    MyPoints(j).X = Xo + (c.Path(j).X - MyG.Xmin) * MyG.ScaleX
                    MyPoints(j).Y = Yo + (MyG.Ymax - c.Path(j).Y) * MyG.ScaleY
                Next j
                GRP.AddLines(MyPoints)
                GRP.CloseFigure()
                ' Active welds are filled and outlined in black. Inactive ones are not filled and
                ' get a gray dashed outline instead.
                If IsActive Then
                    g.FillPath(MyBrush, GRP)
                Else
                    MyPen.Color = Color.Gray
                    MyPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash
                End If
                ' Draws the whole GRP passed in, which holds only this weld's figure when called
                ' from DrawBasePlateWeldsRes.
                g.DrawPath(MyPen, GRP)
            End If
            MyPen.Dispose()
            MyBrush.Dispose()

        End Sub

    End Class


    Public Class WeldNotation
        ''' <summary>
        ''' Leader nodes in model coordinates. The last one is the elbow where the tail and all
        ''' symbols attach, so Draw needs at least one node.
        ''' </summary>
        Public NL As New List(Of NODE)
        Public TYPE As Integer
        Public Const TYPE_FILLET As Integer = 0
        Public Const TYPE_FILLET_BOTHSIDES As Integer = 1
        Public SIZE As String
        Public IsField As Boolean = True
        ''' <summary>
        ''' +1 draws the tail and symbols to the right of the elbow, -1 to the left.
        ''' SetFromWeldAndPath sets -1 when the horizontal offset is negative.
        ''' </summary>
        Public HOR_ALIGNMENT As Integer = 1
        ''' <summary>
        ''' Tail length and symbol size are in model units, scaled by ScaleX and ScaleY at draw
        ''' time.
        ''' </summary>
        Public HOR_LINE As Double = 2
        Public HSIZE As Double = 1 / 2

        Public Sub Draw(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyPen As System.Drawing.Pen)
            Dim i As Integer

            Dim nMax = NL.Count - 1
            Dim MyPoints(nMax + 1) As PointF
            For i = 0 To nMax
                MyPoints(i).X = Xo + (NL(i).X - MyG.Xmin) * MyG.ScaleX
                MyPoints(i).Y = Yo + (MyG.Ymax - NL(i).Y) * MyG.ScaleY
            Next i
            ' Tail: one extra point HOR_LINE model units from the elbow at the same screen Y. With
            ' the defaults it is 2*ScaleX pixels long.
            MyPoints(nMax + 1).X = MyPoints(nMax).X + HOR_ALIGNMENT * HOR_LINE * MyG.ScaleX
            MyPoints(nMax + 1).Y = MyPoints(nMax).Y
            Dim GraphPath As New Drawing2D.GraphicsPath
            GraphPath.AddLines(MyPoints)
            g.DrawLines(MyPen, MyPoints)

            ' mySlope = 0.25 sets the symbol proportions relative to HSIZE. With HSIZE 0.5, the
            ' fillet triangle's sides and the flag's depth are 0.125 model units.
            Dim mySlope = 0.1 / 0.4
            If IsField Then
                ' Field flag: a vertical staff rising HSIZE from the elbow, since screen Y
                ' decreases upward. A filled triangular pennant 2*mySlope*HSIZE tall sits at its
                ' top and points along the tail.
                Dim MyPoints1(3) As PointF
                MyPoints1(0).X = MyPoints(nMax).X
                MyPoints1(0).Y = MyPoints(nMax).Y
                MyPoints1(1).X = MyPoints(nMax).X
                MyPoints1(1).Y = MyPoints(nMax).Y - HSIZE * MyG.ScaleY
                MyPoints1(2).X = MyPoints1(1).X + HOR_ALIGNMENT * mySlope * HSIZE * MyG.ScaleX
                MyPoints1(2).Y = MyPoints1(1).Y + mySlope * HSIZE * MyG.ScaleY
                MyPoints1(3).X = MyPoints1(0).X
                MyPoints1(3).Y = MyPoints1(1).Y + 2 * mySlope * HSIZE * MyG.ScaleY
                GraphPath.Dispose()
                GraphPath = New Drawing2D.GraphicsPath
                GraphPath.AddLines(MyPoints1)
                GraphPath.CloseFigure()
                g.FillPath(Brushes.Black, GraphPath)
                g.DrawLines(MyPen, MyPoints1)
            End If

            Dim Nc As Double = 1
            Dim IsTop As Boolean
            Dim IsBottom As Boolean
            ' Default TYPE 0 draws the fillet triangle above the line only, and both-sides adds
            ' one below. Any other value draws no triangle.
            Select Case TYPE
                Case TYPE_FILLET
                    IsTop = True
                Case TYPE_FILLET_BOTHSIDES
                    IsTop = True
                    IsBottom = True
            End Select
            ' The font size value is 80% of the triangle's screen height, so the label scales with
            ' the symbol.
            Dim MYFONTsize As Single = mySlope * HSIZE * MyG.ScaleY * 0.8
            Dim MyFont As New Font("Calibri", MYFONTsize)
            If IsTop Then
                Dim MyPoints2(2) As PointF
                ' The fillet triangle starts Nc*HSIZE along the tail from the elbow and has a base
                ' mySlope*HSIZE wide. A vertical leg rises from its far corner, making a right
                ' triangle.
                MyPoints2(0).X = MyPoints(nMax).X + HOR_ALIGNMENT * Nc * HSIZE * MyG.ScaleX
                MyPoints2(0).Y = MyPoints(nMax).Y
                MyPoints2(1).X = MyPoints(nMax).X + HOR_ALIGNMENT * (Nc + mySlope) * HSIZE * MyG.ScaleX
                MyPoints2(1).Y = MyPoints(nMax).Y
                MyPoints2(2).X = MyPoints2(1).X
                MyPoints2(2).Y = MyPoints(nMax).Y - mySlope * HSIZE * MyG.ScaleY
                GraphPath.Dispose()
                GraphPath = New Drawing2D.GraphicsPath
                GraphPath.AddLines(MyPoints2)
                GraphPath.CloseFigure()
                g.DrawPath(MyPen, GraphPath)
                ' The label starts one triangle width past the vertical leg. When the tail points
                ' left, it is shifted left by its own measured width.
                If HOR_ALIGNMENT > 0 Then
                    MyPoints2(0).X = MyPoints2(1).X + mySlope * HSIZE * MyG.ScaleX
                Else
                    MyPoints2(0).X = MyPoints2(1).X + mySlope * HSIZE * MyG.ScaleX
                    Dim Wtx As Integer = g.MeasureString(SIZE, MyFont).Width
                    MyPoints2(0).X -= Wtx
                End If
                ' DrawString places the text's top-left corner, so lifting it 0.1*HSIZE above the
                ' apex sets the text beside the triangle.
                MyPoints2(0).Y = MyPoints2(2).Y - 0.1 * HSIZE * MyG.ScaleY
                g.DrawString(SIZE, MyFont, Brushes.Black, MyPoints2(0))
            End If
            If IsBottom Then
                Dim MyPoints2(2) As PointF
                MyPoints2(0).X = MyPoints(nMax).X + HOR_ALIGNMENT * Nc * HSIZE * MyG.ScaleX
                MyPoints2(0).Y = MyPoints(nMax).Y
                MyPoints2(1).X = MyPoints(nMax).X + HOR_ALIGNMENT * (Nc + mySlope) * HSIZE * MyG.ScaleX
                MyPoints2(1).Y = MyPoints(nMax).Y
                MyPoints2(2).X = MyPoints2(1).X
                ' Mirror of the top triangle, drawn below the line.
                MyPoints2(2).Y = MyPoints(nMax).Y + mySlope * HSIZE * MyG.ScaleY
                GraphPath.Dispose()
                GraphPath = New Drawing2D.GraphicsPath
                GraphPath.AddLines(MyPoints2)
                GraphPath.CloseFigure()
                g.DrawPath(MyPen, GraphPath)
                If HOR_ALIGNMENT > 0 Then
                    MyPoints2(0).X = MyPoints2(1).X + mySlope * HSIZE * MyG.ScaleX
                Else
                    MyPoints2(0).X = MyPoints2(1).X + mySlope * HSIZE * MyG.ScaleX
                    Dim Wtx As Integer = g.MeasureString(SIZE, MyFont).Width
                    MyPoints2(0).X -= Wtx
                End If
                MyPoints2(0).Y = MyPoints2(1).Y + 0.1 * HSIZE * MyG.ScaleY
                ' For both-sides welds the size is written once, above the line.
                If Not IsTop Then
                    g.DrawString(SIZE, MyFont, Brushes.Black, MyPoints2(0))
                End If
            End If
            MyFont.Dispose()
            GraphPath.Dispose()
        End Sub

        ''' <summary>
        ''' Builds a two-node notation for weld w: the first node is the average of the weld's path
        ''' points, the second is offset from it. w.Path must hold at least one point.
        ''' </summary>
        Public Shared Function SetFromWeldAndPath(ByRef OffSetH As Double, ByRef OffsetV As Double, ByRef w As Weld, ByRef MyI As ProjectInformation, ByVal optLimitY As Boolean, ByVal LimitYmax As Double, ByVal LimitYmin As Double, ByVal IsDoubleSide As Boolean) As WeldNotation
            'inizializzo nodo centrale
            'hopefully on my path
            Dim MyP As New WeldNotation

            If IsDoubleSide Then MyP.TYPE = TYPE_FILLET_BOTHSIDES

            Dim n0 As New NODE(False)
            n0.X = w.Path(0).X
            n0.Y = w.Path(0).Y
            For i = 1 To w.Path.Count - 1
                n0.X += w.Path(i).X
                n0.Y += w.Path(i).Y
            Next
            ' This is a vertex average, not an area centroid; for a rectangle's four corners the
            ' two agree.
            n0.X /= w.Path.Count
            n0.Y /= w.Path.Count
            MyP.NL.Add(n0)
            Dim N1 As New NODE(False)

            N1.X = n0.X + OffSetH
            N1.Y = n0.Y + OffsetV
            ' Clamps the elbow's Y into LimitYmin..LimitYmax. If LimitYmin exceeds LimitYmax,
            ' LimitYmin wins because it is applied last.
            If optLimitY Then
                N1.Y = Math.Min(N1.Y, LimitYmax)
                N1.Y = Math.Max(N1.Y, LimitYmin)
            End If
            MyP.NL.Add(N1)
            If OffSetH < 0 Then MyP.HOR_ALIGNMENT = -1
            ' UnitSystem 1 writes the thickness in sixteenths: t=0.25 gives "4/16" and t=0.3 gives
            ' "4.8/16". Other systems store 10*t rounded to two decimals as text, so t=0.6 gives
            ' "6".
            If MyI.UnitSystem = 1 Then
                Dim OldT As Double = Math.Round(w.t / (1 / 16), 1)
                MyP.SIZE = OldT & "/16"
            Else
                MyP.SIZE = Math.Round(10 * w.t, 2)
            End If
            Return MyP


        End Function

    End Class
End Module

' Draws parts of a detailed concrete section, hit-tests them, and computes its plastic centroid
' and capacity envelope. Drawing maps section coordinates to pixels by shifting from an origin,
' scaling and flipping y, because screen y grows downward. SetDetectionStates sets IsSelected
' flags by testing points against the GraphicsPath objects held by the section and its bars, so
' those paths must be filled before hit-testing. DrawSelectedDetectionPaths and
' ReturnRebarDetectionString then read those flags. GenerateEnvelope picks strain limits and hands
' off to one strain-iteration routine chosen by section type, then patches the ends of the axial
' envelope.
Imports System.Drawing.Drawing2D
Imports HelixPile.Reports
Partial Module MOD_ConcreteDetailSection
    Partial Public Class ConcreteDetailedSection
        ''' <summary>
        ''' Builds R.GRP as a closed polyline through R.POS, optionally rotated, then strokes it;
        ''' the stored path is what later hit-testing and highlighting use.
        ''' </summary>
        Public Sub DrawShearRebarAtRefPoint(ByRef g As Graphics, ByRef R As RebarShear, ByRef OptShowStress As Boolean, ByRef X1A As Integer, ByRef Y1A As Integer, ByRef SCL As Double, ByRef SCLR As Double, ByRef THETArad As Double)
            If R.GRP Is Nothing Then R.GRP = New GraphicsPath()
            ' Clearing the path first stops figures from earlier redraws piling up in the same
            ' path.
            R.GRP.Reset()
            Dim j As Integer
            Dim MyUB As Integer = R.POS.GetUpperBound(0)
            Dim xx1, yy1, xx2, yy2 As Integer
            Dim xo, yo As Double
            If THETArad = 0 Then
                ' j is still 0 here, so POS(0) starts the polyline. With X1A=100, Y1A=100,
                ' POS(0)=(2,3) and SCLR=10 the start is (120,70), and the y offset is subtracted
                ' to flip the axis.
                xx1 = X1A + (R.POS(j).x) * SCLR
                yy1 = Y1A + -(R.POS(j).y) * SCLR
                For j = 1 To MyUB
                    xx2 = X1A + (R.POS(j).x) * SCLR
                    yy2 = Y1A + -(R.POS(j).y) * SCLR
                    R.GRP.AddLine(xx1, yy1, xx2, yy2)
                    xx1 = xx2
                    yy1 = yy2
                Next
            Else
                xo = R.POS(j).x
                yo = R.POS(j).y
                ' The rotation is about the section origin (0,0) and happens before scaling, so
                ' the bar turns with the section and is then mapped to the screen.
                Rotate_Coordinates(xo, yo, 0, 0, THETArad)
                xx1 = X1A + (xo) * SCLR
                yy1 = Y1A + -(yo) * SCLR
                For j = 1 To MyUB
                    xo = R.POS(j).x
                    yo = R.POS(j).y
                    Rotate_Coordinates(xo, yo, 0, 0, THETArad)
                    xx2 = X1A + (xo) * SCLR
                    yy2 = Y1A + -(yo) * SCLR
                    R.GRP.AddLine(xx1, yy1, xx2, yy2)
                    xx1 = xx2
                    yy1 = yy2
                Next
            End If
            ' CloseFigure joins the last point back to POS(0), so the outline is a closed loop.
            R.GRP.CloseFigure()
            Dim p As New Pen(Color.DarkGray)
            ' The stroke width is the bar diameter in pixels, held to at least 1 so thin bars stay
            ' visible.
            p.Width = System.Math.Max(1, R.RB.D * SCLR)
            g.DrawPath(p, R.GRP)
        End Sub
        ''' <summary>
        ''' Draws, from the centroid of polygon 1, a dashed red leader along Incline and a solid
        ''' blue "M+" leader turned a quarter turn clockwise from it. When the section is inclined,
        ''' it also adds an angle arc with a label in degrees.
        ''' </summary>
        Public Sub DrawMomentAxis(ByRef g As Graphics, ByRef SCL As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As ProjectInformation)
            Dim BTA As Double = Incline
            Dim NNAX As Single = Xo + ((MyPoly.polygons(1).centroid.x) - MyG.Left) * SCL
            Dim NNAY As Single = Yo + (MyG.Top - (MyPoly.polygons(1).centroid.y)) * SCL
            Dim p As New Pen(Color.Red, 2)
            p.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash
            DrawLeaderFrom(g, NNAX, NNAY, 100, BTA, 2, 0, " ", p, MyFontMedium, 100)
            p.Color = Color.DarkBlue
            p.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
            DrawLeaderFrom(g, NNAX, NNAY, 40, BTA - System.Math.PI / 2, 20, 0, "M+", p, MyFontMedium, 0)
            If BTA <> 0 Then
                Dim c As String = ""
                ' Angles above pi are reduced by pi, so the label stays between 0 and 180 degrees.
                ' For example, BTA=4 rad becomes 0.858 rad and is labelled 49.2deg.
                If BTA > System.Math.PI Then
                    BTA -= System.Math.PI
                    c = "-"
                End If
                DrawLeaderAngle(g, NNAX, NNAY, 2 * System.Math.PI, 2 * System.Math.PI - BTA, 1, 4, 40, CStr(System.Math.Round(BTA * 180 / System.Math.PI, 1)) & "deg", Color.DarkBlue, MyFontMedium)
                ' A 50-pixel horizontal reference line is drawn from the centroid, the zero
                ' direction for the angle arc.
                g.DrawLine(Pens.DarkBlue, NNAX, NNAY, NNAX + 50, NNAY)
            End If
        End Sub
        ''' <summary>
        ''' Marks the neutral-axis point with a filled circle of radius r1, overlaid with two
        ''' opposite pie sectors turned by Incline. It then draws a 300-pixel line along the axis
        ''' and a shorter perpendicular tick through the point.
        ''' </summary>
        Public Sub DrawNA_Axis(ByRef g As System.Drawing.Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCL As Double, ByRef MyG As ProjectInformation, ByRef MyNA As sNodeCl, ByRef r1 As Integer, ByRef Fcolor As Color, ByRef Fcolor2 As Color)
            ' A zero radius is replaced by 1, and because r1 is ByRef the caller's variable
            ' changes too.
            If r1 = 0 Then r1 = 1
            Dim R11 As Integer = r1
            Dim Fb As New SolidBrush(Fcolor)
            Dim Fb2 As New SolidBrush(Fcolor2)
            Dim XI, YI As Single
            Dim ang As Double
            Dim angdeg As Double
            XI = Xo + ((MyNA.x) - MyG.Left) * SCL
            YI = Yo + (MyG.Top - ((MyNA.y))) * SCL
            ang = Incline
            angdeg = ang * 180 / System.Math.PI
            g.FillEllipse(Fb2, XI - R11, YI - R11, 2 * R11, 2 * R11)
            g.FillPie(Fb, XI - R11, YI - R11, 2 * R11, 2 * R11, CSng(0 + angdeg), CSng(90 + angdeg))
            g.FillPie(Fb, XI - R11, YI - R11, 2 * R11, 2 * R11, CSng(180 + angdeg), CSng(90 + angdeg))
            Dim p As New Pen(Fcolor)
            ' The sine term is subtracted on the positive end because screen y is inverted. At
            ' Incline=0 the line runs horizontally from XI-150 to XI+150.
            g.DrawLine(p, CSng(XI + 150 * System.Math.Cos(ang)), CSng(YI - 150 * System.Math.Sin(ang)), CSng(XI - 150 * System.Math.Cos(ang)), CSng(YI + 150 * System.Math.Sin(ang)))
            ' The tick is perpendicular to the axis, 6*r1 pixels long in total.
            g.DrawLine(p, CSng(XI + 3 * r1 * System.Math.Sin(ang)), CSng(YI + 3 * r1 * System.Math.Cos(ang)), CSng(XI - 3 * r1 * System.Math.Sin(ang)), CSng(YI - 3 * r1 * System.Math.Cos(ang)))
        End Sub
        Public Sub SetDetectionStates(ByRef x As Integer, ByRef y As Integer)
            ' With On Error Resume Next, any exception, such as a missing path, skips to the next
            ' statement instead of stopping detection.
            On Error Resume Next
            Me.IsSelected = IsDetected(x, y)
            If MyRB Is Nothing = False Then
                For K = 0 To MyRB.GetUpperBound(0)
                    MyRB(K).IsSelected = DetectBar(MyRB(K), x, y)
                Next
            End If
        End Sub
        Public Function IsDetected(ByRef x As Integer, ByRef y As Integer) As Boolean
            On Error Resume Next
            Dim res As Boolean = False
            res = GRP.IsVisible(x, y)
            Return res
        End Function
        ''' <summary>
        ''' A bar is detected when the point lies inside its filled GRP path; IsVisible tests the
        ''' interior as well as the outline.
        ''' </summary>
        Public Function DetectBar(ByRef R As RebarPositioned, ByRef x As Integer, y As Integer) As Boolean
            On Error Resume Next
            Return R.GRP.IsVisible(x, y)
        End Function
        Public Sub DrawSelectedDetectionPaths(ByRef g As Graphics)
            On Error Resume Next
            If Me.IsSelected = True Then
                g.DrawPath(MyHighlightPen, GRP)
            End If
            If MyRB Is Nothing = False Then
                For K = 0 To MyRB.GetUpperBound(0)
                    If MyRB(K).IsSelected = True Then g.DrawPath(MyHighlightPen, MyRB(K).GRP)
                Next
            End If
            If MyRV Is Nothing = False Then
                For K = 0 To MyRV.Count - 1
                    If MyRV(K).IsSelected = True Then g.DrawPath(MyHighlightPen, MyRV(K).GRP)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Lists each selected bar with a 1-based ID, its group and its size. Longitudinal bars
        ''' come first, then the MyRV bars.
        ''' </summary>
        Public Function ReturnRebarDetectionString() As String
            Dim ss As String
            If MyRB Is Nothing = False Then
                For K = 0 To MyRB.GetUpperBound(0)
                    If MyRB(K).IsSelected = True Then ss &= MyRB(K).GROUP + " rebar, ID: " & K + 1 & ", size " & MyRB(K).RB.Name & vbCrLf
                Next
            End If
            ' Count is used as a condition, so any nonzero count counts as True.
            If MyRV.Count Then
                For K As Integer = 0 To MyRV.Count - 1
                    If MyRV(K).IsSelected = True Then ss &= MyRV(K).GROUP + " rebar, ID: " & K + 1 & ", size " & MyRV(K).RB.Name & vbCrLf
                Next
            End If
            ' ss starts as Nothing, and VB treats Nothing as equal to "", so with no selection the
            ' localized text lstr(61) is returned.
            If ss = "" Then ss = lstr(61)
            Return ss
        End Function
        ''' <summary>
        ''' Returns the force-weighted centroid. The concrete area carries A*Fcd at the polygon
        ''' centroid, and each bar carries Ast*(Fyd-Fcd), where Fcd is taken off for the concrete
        ''' the bar displaces. Example: A=1000, centroid x=0, Fcd=20 and one bar Ast=10 at x=100
        ''' with Fyd=400 give 380000/(20000+3800), so x=15.966387.
        ''' </summary>
        Public Function ReturnPlasticCentroid(ByRef Fcd As Double, ByRef Fyd As Double) As sNodeCl
            Dim Serv, ServY As Double
            Dim A = MyPoly.polygons(1).area
            Serv = MyPoly.polygons(1).centroid.x * A * Fcd
            ServY = MyPoly.polygons(1).centroid.y * A * Fcd
            Dim Aa, ssrx, ssry As Double
            Aa = 0
            ssrx = 0
            ssry = 0
            If MyRB Is Nothing = False Then
                ' e scales every bar area; at 1 it leaves the areas unchanged.
                Dim e As Double = 1
                For K = 0 To MyRB.GetUpperBound(0)
                    Aa += MyRB(K).RB.Ast * e
                    ssrx += MyRB(K).RB.Ast * e * MyRB(K).X * (Fyd - Fcd)
                    ssry += MyRB(K).RB.Ast * e * MyRB(K).Y * (Fyd - Fcd)
                Next
            End If
            ReturnPlasticCentroid = New sNodeCl
            ReturnPlasticCentroid.x = System.Math.Round((Serv + ssrx) / (A * Fcd + Aa * (Fyd - Fcd)), 6)
            ReturnPlasticCentroid.y = System.Math.Round((ServY + ssry) / (A * Fcd + Aa * (Fyd - Fcd)), 6)
        End Function
        ''' <summary>
        ''' This sub will generate the detailed moment AND Axial Force envelope based on loaded rebars through MyRB. If MyRB is not initialized 
        ''' or empty, it will generate the moment ONLY envelope only at the main CROSS-SECTION.
        ''' </summary>
        ''' <param name="RebarSteel">Array of rebar materials. The function will only refer to single index</param>
        ''' <param name="Concrete">Array of concrete materials. The function will only refer to single index</param>
        ''' <param name="CS">The concrete section</param>
        ''' <param name="CC">The concrete design code used for strain checks</param>
        ''' <param name="MyI">Application project information </param>
        ''' <param name="UseUserAngle">TRUE if the angle is specified by the user, FALSE if is derived by the application (Most often FALSE)</param>
        ''' <param name="UserAngle">If UseUserAngle is TRUE then following param gives the angle of the  neutral axis inclination, Radians</param>
        Public Sub GenerateEnvelope(ByRef RebarSteel() As StructuralMaterial, ByRef Concrete() As StructuralMaterial, ByRef CS As ConcreteSection, ByRef CC As ConcreteCode, ByRef PHI_GFRP As Double, ByRef MyI As ProjectInformation, Optional ByVal IgnoreConc As Boolean = False, Optional ByVal UseUserAngle As Boolean = False, Optional ByVal UserAngle As Double = 0)
            ' The final tension limit comes from the code's eTension divided by 1000, with 0.0675
            ' used when that gives zero.
            Dim eSteelRuptured As Double = RebarSteel(RebarMatIndex).eru
            eSteelRuptured = CC.eTension / 1000.0#
            If eSteelRuptured = 0 Then eSteelRuptured = 0.0675
            Dim SteelStrainHardening As Boolean = False 'We assume elastoplastic thereafter
            Dim eConcreteCrush As Double = Concrete(ConcMatIndex).eru
            ' The crushing strain falls back to 0.003 when the material has none. ACI then forces
            ' 0.003 and EC2 forces 0.0035; EC2 is checked last, so it wins if both are set.
            If eConcreteCrush = 0 Then eConcreteCrush = 0.003
            If CC.IsACI Then eConcreteCrush = 0.003
            If CC.IsEC2 Then eConcreteCrush = 0.0035
            '   STEP (A)
            Dim ANG As Double = Me.Incline
            ' A user angle replaces the section's Incline for the whole iteration.
            If UseUserAngle Then ANG = UserAngle

            Dim ConcreteMaterialHardening As Boolean = False
            '==============================================
            If CS.HasSteelBeams Then
                'HOLLOW SECTIONS ARE ALSO HANDLED BY THE FOLLOWING:
                Dim HollowSectionConcrete As StructuralMaterial
                Copy_Material(Concrete(ConcMatIndex), HollowSectionConcrete)
                If IgnoreConc Then
                    ' Ignoring concrete sets its strengths to 0.001 rather than zero, so the
                    ' concrete contribution is negligible but nonzero.
                    HollowSectionConcrete.Fc = 0.001
                    HollowSectionConcrete.fckcube = 0.001
                End If
                ' Compressive strain is passed as a negative number, so compression is negative
                ' and tension positive across all the iteration routines.
                IterateStrainsWithSteelSections(ANG, -eConcreteCrush, eSteelRuptured, HollowSectionConcrete, RebarSteel(RebarMatIndex), CC, SteelStrainHardening, CS, HollowSectionConcrete, MyI)
            ElseIf Not CS.UseGFRP Then
                '==============================================
                If ConcreteMaterialHardening = True Then
                    IterateStrainsProgressive(ANG, -eConcreteCrush, eSteelRuptured, Concrete(ConcMatIndex), RebarSteel(RebarMatIndex), CC,
                                         SteelStrainHardening, CS, Concrete, RebarSteel, MyI)
                Else
                    'STANDARD:
                    '    '===CODE 2020: NOTE WE HAVE DISCARDED TENSION CRACK IN DETAILED ANALYSIS
                    IterateStrains(ANG, -eConcreteCrush, eSteelRuptured, Concrete(ConcMatIndex), RebarSteel(RebarMatIndex), CC,
                                    SteelStrainHardening, CS, Concrete, RebarSteel, MyI)

                End If
            Else
                '==============================================
                IterateStrainsGFRP(ANG, -eConcreteCrush, Concrete(ConcMatIndex), Project3D.GFRP_Materials(CS.GFRPmatIndex), CC, SteelStrainHardening, CS, PHI_GFRP)
            End If
            'Re adjust for CAPACITIES:
            If Me.Menv Is Nothing = False Then
                ' If either end of the axial envelope came out as zero, it takes the value from
                ' the opposite end, so both ends hold a capacity.
                Dim p As Integer = Me.Nenv.GetUpperBound(0)
                If Me.Nenv(0) = 0 Then Me.Nenv(0) = Me.Nenv(p)
                If Me.Nenv(p) = 0 Then Me.Nenv(p) = Me.Nenv(0)
            End If
        End Sub
        ''' <summary>
        ''' This overload passes the materials' own eru values directly, with concrete negated, and
        ''' skips the code-based strain defaults used by the other overload.
        ''' </summary>
        Public Sub GenerateEnvelope(ByRef RC As StructuralMaterial, ByRef RS As StructuralMaterial, ByRef ang As Double, ByRef CD As ConcreteCode, ByRef isSpiral As Boolean, ByRef CS As ConcreteSection, ByRef Concrete() As StructuralMaterial, ByRef RebarSteel() As StructuralMaterial, ByRef MyI As ProjectInformation)
            IterateStrains(ang, -RC.eru, RS.eru, RC, RS, CD, isSpiral, CS, RebarSteel, Concrete, MyI)
        End Sub

    End Class

End Module

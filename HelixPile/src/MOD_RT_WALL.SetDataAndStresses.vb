' Prepares an RT wall's internal lines (R.RL) for stress work and runs the per-stage stress steps,
' all by writing into the RT_Wall passed ByRef and its arrays indexed by point and stage.
' Refine_RT_Wall_EL, Set_RT_WallBaseUserLines and Place_RT_Wal_SoilP snap line points to boring
' layers, flag bottom points and fill cohesion and friction per point. Recheck_StagePoints_RT_Wall
' moves each stage's surface end points onto the wall outline. Calculate_RT_WallStress then calls
' the stage-n steps in a fixed order; Calc_RT_sx_FromWall turns wall results into horizontal
' stresses on the lines and clears stresses above the ground surface. SetNormalLine_Reinforcement
' and RT_Wall_RedimREB handle bar layout and rebar-set resizing.
Imports System.Xml.Serialization
Imports HELIXWaveC
Partial Module MOD_RT_WALL
#Region "Set Data"
    ''' <summary>
    ''' Snaps line points onto boring layer boundaries so each boundary elevation falls exactly on a
    ''' point. One counter, iLayer, runs across all lines and segments, so boundaries are matched in
    ''' order, each is used at most once, and a segment takes at most one. The nearer end point of
    ''' the segment is moved onto the boundary; on a tie the higher end moves. Example: segment yp
    ''' 10 to 8 with boundary EL 9.4 gives DZ1 = 0.6 and DZ = 1.4, so yp(jjj) becomes 9.4.
    ''' </summary>
    Public Sub Refine_RT_Wall_EL(ByRef R As RT_Wall, ByRef MyB As Boring)
        Dim iii As Integer
        Dim jjj As Integer
        Dim Lj As Integer
        Dim n3 As Integer

        Dim DZ As Double
        Dim iLayer = 0

        For iii = 0 To R.RL.GetUpperBound(0)
            ' n3 is the point upper bound of the stress array sxi, so yp must hold at least n3 + 1
            ' entries for the jjj + 1 lookups.
            n3 = R.RL(iii).sxi.GetUpperBound(0)
            If True Then
                For jjj = 0 To n3 - 1
                    ' Nothing is snapped for a single-layer boring, and matching stops once
                    ' boundaries MyLayers(1) up to MyLayers(Nlayers) have all been used.
                    If MyB.Nlayers > 1 AndAlso iLayer < MyB.Nlayers And jjj + 1 <= n3 Then
                        If R.RL(iii).yp(jjj) > R.RL(iii).yp(jjj + 1) Then
                            ' Descending segment: the boundary must satisfy upper >= EL > lower,
                            ' so an EL equal to the lower end is left for the next segment, where
                            ' that point is the upper end.
                            If MyB.MyLayers(iLayer + 1).EL <= R.RL(iii).yp(jjj) And MyB.MyLayers(iLayer + 1).EL > R.RL(iii).yp(jjj + 1) Then
                                Dim DZ1 = Math.Abs(R.RL(iii).yp(jjj) - MyB.MyLayers(iLayer + 1).EL)
                                DZ = Math.Abs(MyB.MyLayers(iLayer + 1).EL - R.RL(iii).yp(jjj + 1))
                                If DZ1 <= DZ Then
                                    R.RL(iii).yp(jjj) = MyB.MyLayers(iLayer + 1).EL
                                End If
                                If DZ1 > DZ Then
                                    R.RL(iii).yp(jjj + 1) = MyB.MyLayers(iLayer + 1).EL
                                End If

                                ' The counter advances only after a match; an unmatched boundary
                                ' keeps being tested against later segments and later lines.
                                iLayer += 1
                                If iLayer > MyB.Nlayers Then iLayer = MyB.Nlayers
                            End If
                        Else
                            If R.RL(iii).yp(jjj) < R.RL(iii).yp(jjj + 1) Then
                                ' Ascending segment: lower <= EL < upper, and here DZ1 is measured
                                ' from the upper end yp(jjj + 1).
                                If MyB.MyLayers(iLayer + 1).EL >= R.RL(iii).yp(jjj) And MyB.MyLayers(iLayer + 1).EL < R.RL(iii).yp(jjj + 1) Then
                                    Dim DZ1 = Math.Abs(R.RL(iii).yp(jjj + 1) - MyB.MyLayers(iLayer + 1).EL)
                                    DZ = Math.Abs(MyB.MyLayers(iLayer + 1).EL - R.RL(iii).yp(jjj))
                                    If DZ1 <= DZ Then
                                        R.RL(iii).yp(jjj + 1) = MyB.MyLayers(iLayer + 1).EL
                                    End If
                                    If DZ1 > DZ Then
                                        R.RL(iii).yp(jjj) = MyB.MyLayers(iLayer + 1).EL
                                    End If

                                    iLayer += 1
                                    If iLayer > MyB.Nlayers Then iLayer = MyB.Nlayers
                                End If
                            End If
                        End If

                    End If
                Next
            End If
        Next

    End Sub
    ''' <summary>
    ''' Resizes R.RebarSets to upper index n with ResizeReinforcementSet, then fills each added slot
    ''' with a Clone of the last set that existed before the call. Example: 2 sets (n1 = 1) and n =
    ''' 3 make slots 2 and 3 clones of slot 1. Shrinking clones nothing. Any exception from the
    ''' resize or the cloning is caught and ignored, leaving the sets as far as the work got.
    ''' </summary>
    Public Sub RT_Wall_RedimREB(ByRef R As RT_Wall, ByRef n As Integer)
        Dim iii As Integer
        Try
            Dim n1 = R.RebarSets.Count - 1
            R.ResizeReinforcementSet(n, False)

            If n1 < n Then
                For iii = n1 + 1 To n
                    R.RebarSets(iii) = R.RebarSets(n1).Clone
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Lays out the centres of the distribution bar RBN along the line from (X1, Y1) to (X2, Y2)
    ''' and returns them in XP and YP. The points are first built on a horizontal copy of the line
    ''' starting at X1, then turned about (X1, Y1). SRBN is the target spacing in the same units as
    ''' Coff; lengths and bar diameters are divided by CD to reach the line's coordinate units.
    ''' </summary>
    Public Sub SetNormalLine_Reinforcement(ByRef RB As Rebar, ByRef RBN As Rebar, ByRef SRBN As Double, ByRef XP() As Double, ByRef YP() As Double, ByRef X1 As Double, ByRef X2 As Double, ByRef Y1 As Double, ByRef Y2 As Double, Coff As Double, Ext1 As Double, Ext2 As Double, ByRef MyU As Integer, ByRef MyI As ProjectInformation)
        Dim iii As Integer
        Dim vert As Double
        Dim ang As Double
        Dim LL As Double
        Dim DX() As Double
        Dim DY() As Double
        Dim DD As Double
        Dim n1 As Integer
        Dim CD As Double
        Dim mypen = New Pen(Color.Black)
        If MyU = 1 Then CD = 12
        If MyU >= 2 Then CD = MyI.ConvLD

        Dim DB As Integer = RB.D

        ' Coff, Ext1 and Ext2 are ByVal, so converting them here leaves the caller's values
        ' unchanged.
        Coff = Coff * (1 / CD)
        Ext1 = Ext1 * (1 / CD)
        Ext2 = Ext2 * (1 / CD)

        vert = 0
        '-----------------------------------------------------------
        '           Find the length of the line
        '-----------------------------------------------------------
        LL = Math.Sqrt((Y2 - Y1) ^ 2 + (X2 - X1) ^ 2)
        ' The run starts Ext1 before X1 and ends Ext2 past X1 + LL, inset by one RBN diameter at
        ' each end; its height is Y1 lowered by Coff plus half of each bar diameter, placing RBN's
        ' centre just below RB.
        ReDim DX(1)
        ReDim DY(1)
        '-----------------------------------------------------------
        '           Set the end points
        '-----------------------------------------------------------
        DX(0) = X1 - Ext1 + RBN.D / CD
        DY(0) = Y1 - Coff - RB.D / (2 * CD) - RBN.D / (2 * CD)

        DX(1) = X1 + LL + Ext2 - RBN.D / CD
        DY(1) = Y1 - Coff - RB.D / (2 * CD) - RBN.D / (2 * CD)
        '-----------------------------------------------------------
        '           Find the angle of the line
        '-----------------------------------------------------------
        ang = FindAnglefromX(X2, Y2, X1, Y1)
        '----------------------------------------------------------
        '           Redim for actual # of points
        '----------------------------------------------------------
        DD = (Math.Abs(DX(1) - DX(0)) * CD) / SRBN
        ' The space count is span × CD / SRBN rounded (Math.Round defaults to round-half-to-even),
        ' at least 1. A zero SRBN gives 1 here, and the check below then raises it to 2 whenever
        ' the span is positive, since any spacing exceeds 0.
        If SRBN = 0 Then DD = 0
        DD = Math.Round(DD, 0)
        n1 = DD
        If n1 < 1 Then n1 = 1

        DD = Math.Abs(DX(1) - DX(0)) / n1
        ' If rounding down left the actual spacing above SRBN, one more space is added. Example:
        ' span 10, CD 12, SRBN 22 gives 120 / 22 = 5.45, rounded to 5; spacing 2.0 exceeds 22 / 12
        ' = 1.83, so n1 becomes 6 at spacing 1.67.
        If DD > SRBN / CD Then
            n1 += 1
            DD = Math.Abs(DX(1) - DX(0)) / n1
        End If

        ' XP and YP end with upper bound n1, i.e. n1 + 1 evenly spaced points from DX(0) to DX(1),
        ' all at height DY(0).
        ReDim Preserve XP(n1)
        ReDim Preserve YP(n1)
        For iii = 0 To n1
            XP(iii) = DX(0) + (DD * iii)
            YP(iii) = DY(0)
        Next
        '---------------------------------------------------------------------
        '           Re-Rotate the line if needed
        '----------------------------------------------------------------------
        If ang <> 0 Then
            ' Every point is turned about (X1, Y1) by the angle FindAnglefromX returned for the
            ' two end points, so the run follows the original line.
            Rotate_CoordinatesMult(XP, YP, X1, Y1, ang)
        End If
        mypen.Dispose()

    End Sub
    ''' <summary>
    ''' Flags as bottom points (IsAtBot) every point of line RL(iii) whose outline edge, wall point
    ''' iii to iii + 1, has an angle within about 36.9° of π: sin(ang + π/2) equals cos(ang), and
    ''' the test is cos(ang) &lt;= -0.8. Flags are only set True here, never cleared, and R.x and
    ''' R.y need at least one more point than R.RL. Calc_RT_sx_FromWall skips flagged points.
    ''' </summary>
    Public Sub Set_RT_WallBaseUserLines(ByRef R As RT_Wall)
        Dim iii As Integer
        Dim jjj As Integer
        Dim NP As Integer
        Dim PT1 As Integer
        Dim PT2 As Integer
        Dim b As Double
        Dim ang As Double
        Dim NumPT As Integer
        Dim SD As Double

        NumPT = R.RL.GetUpperBound(0)
        For iii = 0 To NumPT
            PT1 = iii
            PT2 = iii + 1

            ang = Mod_Math.FindAnglefromX(R.x(PT2), R.y(PT2), R.x(PT1), R.y(PT1))
            SD = Math.Sin(ang + (Math.PI / 2))
            If SD <= -0.8 Then
                NP = R.RL(iii).xp.GetUpperBound(0)
                For jjj = 0 To NP
                    R.RL(iii).IsAtBot(jjj) = True
                Next

            End If

        Next
    End Sub

    Public Sub Set_RT_UserPTX(ByRef PT As Dpoint, ByRef x As Double)
        PT.X = x
    End Sub
    Public Sub Set_RT_UserPTY(ByRef PT As Dpoint, ByRef y As Double)
        PT.Y = y
    End Sub
#End Region

    ''' <summary>
    ''' Returns the first crossing reported by Path_Segment_Intersect_List between the polyline
    ''' r.xp/r.yp and the segment (x1, z1)–(x2, z2), putting the polyline's y into Node3D.Z. Nothing
    ''' comes back when the line has fewer than two points or no crossing is found.
    ''' </summary>
    Public Function RT_Line_IntersectsLineSegment(ByRef r As RT_Line, ByRef x1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef z2 As Double) As Node3D
        Dim IX() As Double = Nothing
        Dim IZ() As Double = Nothing

        If r.xp Is Nothing Then Return Nothing
        If r.xp.GetUpperBound(0) <= 0 Then Return Nothing

        If Mod_Math.Path_Segment_Intersect_List(r.xp, r.yp, x1, z1, x2, z2, IX, IZ) AndAlso IX IsNot Nothing AndAlso IX.GetUpperBound(0) >= 0 Then
            Return New Node3D With {.X = IX(0), .Z = IZ(0)}
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Moves each stage's surface end points onto the wall so the left and right ground surfaces
    ''' meet its outline. SX1/SX2 and SY1/SY2 become the largest and smallest x and y of R.x/R.y.
    ''' Only SurfaceL's last point and SurfaceR's first point are moved; intermediate points that
    ''' then lie on the wrong side of them are deleted.
    ''' </summary>
    Public Sub Recheck_StagePoints_RT_Wall(ByRef MyST As List(Of Stage), ByRef R As RT_Wall, ByRef MyW As WallInstance)
        Dim iiix As Integer
        Dim Lj As Integer
        Dim Rj As Integer
        Dim jjj As Integer
        Dim TX As Double
        Dim BX As Double
        Dim EL1 As Double
        Dim EL2 As Double
        Dim NN = MyST.Count - 1


        Dim SX1 As Double = R.x(0)
        Dim SX2 As Double = R.x(0)
        Dim SY1 As Double = R.y(0)
        Dim SY2 As Double = R.y(0)
        Dim MX As Double
        Dim EL As Double
        Dim Lx As Double
        Dim XNEW As Double

        For jjj = 0 To R.x.GetUpperBound(0)
            SX1 = Math.Max(SX1, R.x(jjj))
            SX2 = Math.Min(SX2, R.x(jjj))
            SY1 = Math.Max(SY1, R.y(jjj))
            SY2 = Math.Min(SY2, R.y(jjj))
        Next
        MX = MyW.X

        ' With a cap, points above the wall go L1_cap right of the outline's smallest x instead of
        ' to the wall instance's X.
        If R.UseCap Then MX = SX2 + R.L1_cap
        For iiix = 0 To NN
            Lj = MyST(iiix).SurfaceL.GetUpperBound(0)
            For jjj = 0 To NN
                EL = MyST(iiix).SurfaceL(Lj).Y
                ' The left end point is placed by its elevation: at or above the wall top it goes
                ' to MX, or to the face TX there when user points are used; below the wall bottom
                ' to MyW.X; in between to TX when Find_RT_Xlimits_AtEL finds limits, else MyW.X.
                If EL >= SY1 Then
                    MyST(iiix).SurfaceL(Lj).X = MX
                    If R.useUserPTS Then
                        If Find_RT_Xlimits_AtEL(R, EL, TX, BX) Then
                            MyST(iiix).SurfaceL(Lj).X = TX
                        End If
                    End If
                ElseIf EL < SY2 Then
                    MyST(iiix).SurfaceL(Lj).X = MyW.X
                Else
                    If Find_RT_Xlimits_AtEL(R, EL, TX, BX) Then
                        MyST(iiix).SurfaceL(Lj).X = TX
                    Else
                        MyST(iiix).SurfaceL(Lj).X = MyW.X
                    End If
                End If
            Next
        Next


        ' SurfaceR(0) goes 0.0001 right of the left end point above the wall top, to the outline's
        ' largest x below its bottom, and to BX otherwise. It reads the adjusted SurfaceL, so this
        ' pass must follow the one above.
        For iiix = 0 To NN
            Rj = 0
            For jjj = 0 To NN
                Lj = MyST(iiix).SurfaceL.GetUpperBound(0)
                EL = MyST(iiix).SurfaceR(Rj).Y
                If EL > SY1 Then
                    XNEW = MyST(iiix).SurfaceL(Lj).X + 0.0001
                ElseIf EL < SY2 Then
                    XNEW = SX1
                Else
                    Dim B = Find_RT_Xlimits_AtEL(R, MyST(iiix).SurfaceR(Rj).Y, TX, BX)
                    If TX = SX2 AndAlso EL = R.y(1) Then TX = R.x(2)
                    XNEW = BX
                End If
                MyST(iiix).SurfaceR(Rj).X = XNEW
            Next
        Next
        '--------------------------------------------------
        '           Remove reverse points
        '--------------------------------------------------
        For iiix = 0 To NN
' Any intermediate left-surface point at or right of the left end point is erased, and the scan
' restarts because erasing shifts indices and shortens the array. Example: X = 0, 5, 12, 10 loses
' the 12 and becomes 0, 5, 10. The first and last points are never removed.
RECHECKL:
            Lj = MyST(iiix).SurfaceL.GetUpperBound(0)
            For jjj = 1 To Lj - 1
                If MyST(iiix).SurfaceL(jjj).X >= MyST(iiix).SurfaceL(Lj).X Then
                    Erase_SurfacePoint(MyST(iiix), jjj, True)
                    GoTo RECHECKL
                End If
            Next
        Next
        For iiix = 0 To NN
' Same cleanup on the right surface: intermediate points at or left of SurfaceR(0) are erased,
' passing False where the left pass passes True.
RECHECKR:
            Lj = MyST(iiix).SurfaceR.GetUpperBound(0)
            For jjj = 1 To Lj - 1
                If MyST(iiix).SurfaceR(jjj).X <= MyST(iiix).SurfaceR(0).X Then
                    Erase_SurfacePoint(MyST(iiix), jjj, False)
                    GoTo RECHECKR
                End If
            Next
        Next


    End Sub

    ''' <summary>
    ''' Fills cohesion (ci, cj) and friction (fri, frj) at every point of each line, i and j being
    ''' the two sides of the line. Cohesion is divided by CocConv, 1000 or P3.GeneralInfo.ConvC when
    ''' MyU &gt;= 2. MyBB is a separate copy of MyB1, and it is the boring handed to
    ''' GenerateEquivalentBoringAtX and SoilAt_XYZ.
    ''' </summary>
    Public Sub Place_RT_Wal_SoilP(ByRef MyN As Integer, ByVal MyB1 As Boring, ByRef ST As Stage, ByVal MyW As WallInstance, ByRef R As RT_Wall, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByVal MyU As Integer, ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef P3 As Project3D_Deep)

        '-------------------------------------------------------------------
        '           Place cohesion and friction angle values
        '--------------------------------------------------------------------
        Dim n = R.RL.GetUpperBound(0)

        Dim PT1 As Integer
        Dim iii As Integer
        Dim MyBB As Boring
        Dim S3 As Soil
        Dim IsWaterTable = False
        Dim UseIsWater As Boolean
        Dim UseIntLine As Boolean
        Dim OldIsInt As Boolean
        Dim SS As Soil
        Dim ElChange As Integer
        Dim CocConv As Double = 1000
        Dim CohRef As Boolean = True
        If MyU >= 2 Then CocConv = P3.GeneralInfo.ConvC

        MyBB = New Boring(False, False)
        MyB1.CopyTo(MyBB, False, False)
        For jjj = 0 To n
            If R.RL(jjj).xp IsNot Nothing Then
                PT1 = R.RL(jjj).xp.GetUpperBound(0)
                For iii = 0 To PT1
                    If UseCustomLineMode Then
                        ' Custom line mode rebuilds MyBB at this point's x, so the layer check and
                        ' soil lookups below use the boring for that location.
                        DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, R.RL(jjj).xp(iii), DS, MyBB, MySoils, P3)
                    End If
                    S3 = ModMain.SoilAt_XYZ(MyN, R.RL(jjj).xp(iii), R.RL(jjj).yp(iii), ST, MyBB, MyW, MySoils, tempUserCode, CohRef, DS, False, False, False, P3.Slabs, P3, 0)
                    ElChange = MyBB.Is_At_LayerChange(R.RL(jjj).yp(iii))
                    '-------------------------------------------------------------
                    '           Soil is at a horizontal boundary
                    '------------------------------------------------------------
                    If R.RL(jjj).yp(0) = R.RL(jjj).yp(PT1) Then
                        ' Horizontal line (first and last y equal): both sides take the soil at
                        ' the point, and when ElChange > 1 both are replaced by the soil 0.01
                        ' below it.
                        R.RL(jjj).ci(iii) = S3.c / CocConv
                        R.RL(jjj).cj(iii) = S3.c / CocConv
                        R.RL(jjj).fri(iii) = S3.FR
                        R.RL(jjj).frj(iii) = S3.FR

                        If ElChange > 1 Then
                            SS = ModMain.SoilAt_XYZ(MyN, R.RL(jjj).xp(iii), R.RL(jjj).yp(iii) - 0.01, ST, MyBB, MyW, MySoils, tempUserCode, CohRef, DS, False, False, False, P3.Slabs, P3, 0)
                            R.RL(jjj).ci(iii) = SS.c / CocConv
                            R.RL(jjj).cj(iii) = SS.c / CocConv
                            R.RL(jjj).fri(iii) = SS.FR
                            R.RL(jjj).frj(iii) = SS.FR
                        End If

                    Else
                        '--------------------------------------------------------------------
                        '           Soil has change on right side
                        '----------------------------------------------------------------------
                        If ElChange = -1 Then
                            ' Sloped line with ElChange = -1: both sides take the soil at the
                            ' point. Values other than -1 and those above 1 leave this point's ci,
                            ' cj, fri and frj as they were before the call.
                            R.RL(jjj).ci(iii) = S3.c / CocConv
                            R.RL(jjj).cj(iii) = S3.c / CocConv
                            R.RL(jjj).fri(iii) = S3.FR
                            R.RL(jjj).frj(iii) = S3.FR

                        End If
                        ' ElChange > 1 splits the sides: ci and fri come from the soil 0.01 above
                        ' the point, cj and frj from 0.01 below.
                        If ElChange > 1 Then
                            SS = ModMain.SoilAt_XYZ(MyN, R.RL(jjj).xp(iii), R.RL(jjj).yp(iii) + 0.01, ST, MyBB, MyW, MySoils, tempUserCode, CohRef, DS, False, False, False, P3.Slabs, P3, 0)
                            R.RL(jjj).ci(iii) = SS.c / CocConv
                            R.RL(jjj).fri(iii) = SS.FR

                            SS = ModMain.SoilAt_XYZ(MyN, R.RL(jjj).xp(iii), R.RL(jjj).yp(iii) - 0.01, ST, MyBB, MyW, MySoils, tempUserCode, CohRef, DS, False, False, False, P3.Slabs, P3, 0)
                            R.RL(jjj).cj(iii) = SS.c / CocConv
                            R.RL(jjj).frj(iii) = SS.FR

                        End If
                    End If
                Next
            End If
        Next

    End Sub
    '------------------------------------------------------
    '               Specific RT Wall Wall Calcs
    '-------------------------------------------------------
    Public Sub Calculate_RT_WallStress(ByRef R As RT_Wall, ByRef W As WallInstance, ByRef n As Integer, ByRef ST As Stage, ByRef DR_Side As Integer, ByRef MyB As Boring, ByRef GWT As GroundWaterStageData, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef DS As DesignSection, ByRef Windex As Integer, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef CC As ConcreteCode, ByRef UseCustomLineMode As Boolean, ByRef DSindex As Integer, ByRef ImpactWindex As Integer, ByRef Wres As WallResults, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)

        ' Runs stage n in a fixed order: water, wave and flood pressures, vertical stress, sy,
        ' horizontal stress from the wall, shear key, surcharges and line loads, footing and
        ' building surcharges, factors, cap blocks, then heel, toe and cap. Calc_RT_sx_FromWall,
        ' shown below, reads sveb(…, n) and Wres.RES, so it sits after the pressure and
        ' vertical-stress steps.
        Dim BetaF = 0
        Dim BetaWALL As Double
        Dim RefFs As Double

        ' BetaWALL stays 0 unless the wall is inclined; RAD converts W.BetaWall before
        ' ReturnWallBase sets R.B for user-point outlines.
        If W.WallIsInclined Then BetaWALL = Mod_Math.RAD(W.BetaWall)

        If R.useUserPTS Then R.B = R.ReturnWallBase(BetaWALL)
        '------------------------------------------------------------------------------
        '           Calculate Wall actions
        '-------------------------------------------------------------------------------
        If R.UseDriveAtBackEdge Then Wres.GRV_BackLine.Add(New RT_Line)

        ' Wave and flood pressures are added after the water pressures only when their design
        ' method or calculation mode is above 0.
        Calc_RT_Wpres(n, R, W, ST, GWT, MyU, DS.ProjectInfo, DS, Wres)
        If ST.WaveSettings.DesignMethod > 0 Then R.SetWavePressures(Wres, n, ST, DS)
        If ST.FloodSettings.CalculationMode > 0 Then R.SetFlowPressures(Wres, n, ST, DS)

        Calc_SV_RT_Wal(n, R, W, W.X, W.Top, ST, GWT, MyB, MyU, MySoils, DS, P3)

        Calc_RT_sy(n, R, W, ST, MyB, GWT, MyU, MySoils, DS, P3)
        Calc_RT_sx_FromWall(R, Wres, n, DR_Side, ST, W)
        ' The shear key is calculated in both geometry modes: UseKey for generated outlines,
        ' UserHasKey when user points define the outline.
        If R.UseKey And R.useUserPTS = False Then
            Calculate_ShearKeyStresses(n, R, ST, MySoils, GWT, W, TempUserCode, DR_Side, MyB, DS, MyU, UseCustomLineMode, P3)
        ElseIf R.useUserPTS AndAlso R.UserHasKey Then
            Calculate_ShearKeyStresses(n, R, ST, MySoils, GWT, W, TempUserCode, DR_Side, MyB, DS, MyU, UseCustomLineMode, P3)
        End If

        Calc_RT_Wall_Sur(n, R, W, W.X, W.Y, ST, GWT, MyB, MyU, MySoils, DS, TempUserCode, P3, False)
        Calc_RT_Wall_QyLineLoads(n, R, ST, W, DS.LineLoads, TempUserCode, P3)

        Calc_RT_WallFootingsSur(n, R, P3.Footings, Wres, W.X, W.Y, ST, GWT, MyB, MyU, MySoils, DS, TempUserCode, W, P3)
        Calc_RT_Wall_BuildingsSur(n, P3.Buildings, R, Wres, W.X, W.Y, ST, GWT, MyB, MyU, MySoils, DS, TempUserCode, W, P3)

        Calc_RT_Wall_Factors(n, R, W, W.X, W.Top, ST, GWT, MyB, MyU, MySoils, DS, DR_Side, Windex, TempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, CC, UseCustomLineMode, ImpactWindex, Wres, False, MyScratch, False, RefFs, P3, DS.Supports, False, 0, ST.MyXML)
        n = n

        ' Only CAP_Block walls with at least one block go on to block results; PassFromStage is
        ' called on block result 0 before Calc_RT_Wall_AllBlocks.
        If R.Type = WallFootingTypes.CAP_Block AndAlso R.Blocks.Count > 0 Then
            R.MyBlockResults(0).PassFromStage(ST, R, n)
            Calc_RT_Wall_AllBlocks(n, R, W, W.X, W.Top, ST, GWT, MyB, MyU, MySoils, DS, DR_Side, Windex, TempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, CC, UseCustomLineMode, ImpactWindex, Wres, MyScratch, P3)
        End If
        '----------------------------------------------------------------------
        '           Get critical stage Item
        '-----------------------------------------------------------------------
        Dim FS = 1.0#
        ' The structural factor FS stays 1.0 unless the stage sets UseWallFS, and is passed to the
        ' heel, toe and cap calculation.
        If ST.UseWallFS Then FS = ST.FS_STR_Wall

        Calc_RT_Wall_HeelToeCap(n, R, FS, DR_Side, MyU, ST.UseWallAxial, CC, DS, DSindex, P3)
        n = n
    End Sub
    ''' <summary>
    ''' Sets horizontal stresses sxi and sxj for stage n on each line point through
    ''' Set_RT_pressX_FromWall, then clears all stresses on points at or above the ground surface.
    ''' Points flagged IsAtBot keep their values. The first argument is True for points on the low-x
    ''' side of the face TX, the midpoint Avex or W.RES.x, False on the other side; the last
    ''' argument is swapped between sxi and sxj.
    ''' </summary>
    Public Sub Calc_RT_sx_FromWall(ByRef R As RT_Wall, ByRef W As WallResults, ByRef n As Integer, ByVal DR_Side As Integer, ByRef ST As Stage, ByRef MyW As WallInstance)
        Dim jjj As Integer
        Dim iii As Integer
        Dim ABC1 As Integer
        Dim BASE As Integer
        Dim WallTop As Integer
        Dim LastBot As Integer
        Dim Xb As Double
        Dim XL As Double
        Dim x As Double
        Dim y As Double
        Dim NumPt As Integer
        Dim y1 As Double
        Dim y2 As Double
        Dim slope As Double
        Dim PS As Double
        Dim P3 As Double
        Dim YSS As Double
        Dim SIDE As Boolean
        Dim TX As Double
        Dim BX As Double
        Dim FixY As Integer
        Dim WallieeIsTop = False
        Dim WaterPressureAtTopofWall As Boolean
        Dim BOT1 As Double
        Dim BOT2 As Double
        Dim WaterSlope1 = New RT_Line
        Dim Lj = R.RL.GetUpperBound(0)
        Dim NNN As Integer
        Dim NumRBND
        Dim LastJJJ As Integer
        Dim Q1 As Double
        Dim Q2 As Double

        ' Only lines with both points and IsAtBot flags are processed; NNN, taken from np, is used
        ' as the last point index.
        For jjj = 0 To Lj
            If R.RL(jjj).xp IsNot Nothing AndAlso R.RL(jjj).IsAtBot IsNot Nothing Then
                NNN = R.RL(jjj).np
                Xb = R.RL(jjj).xp(0)
                y1 = R.RL(jjj).yp(0)
                XL = R.RL(jjj).xp(NNN)
                y2 = R.RL(jjj).yp(NNN)
                '-------------------------------------------------------------------------------
                '           Find the pressure for a section
                '-------------------------------------------------------------------------------
                PS = R.RL(jjj).sveb(NNN / 2, n)
                For iii = 0 To NNN

                    If R.RL(jjj).IsAtBot(iii) = False Then
                        ' A line lying flat at the wall top, both ends equal to W.RES.Top to 5
                        ' decimals, gets zero stress; ABC1 keeps the index of the last such line
                        ' and bounds the surface cleanup below.
                        If Math.Round(y1, 5) = Math.Round(W.RES.Top, 5) And Math.Round(y2, 5) = Math.Round(W.RES.Top, 5) Then

                            ABC1 = jjj

                            R.RL(jjj).sxi(iii, n) = 0
                            R.RL(jjj).sxj(iii, n) = 0
                            R.RL(jjj).sy(iii, n) = 0
                        ElseIf R.RL(jjj).xDir(iii) = 0 Then
                            R.RL(jjj).sxi(iii, n) = 0
                            R.RL(jjj).sxj(iii, n) = 0
                        Else
                            x = R.RL(jjj).xp(iii)
                            y = R.RL(jjj).yp(iii)

                            Dim yy As Double = R.RL(jjj).yp(iii)

                            ' SIDE is True when Find_RT_Xlimits_AtEL finds limits TX and BX at the
                            ' point's elevation.
                            SIDE = Find_RT_Xlimits_AtEL(R, yy, TX, BX)
                            ' Zero vertical stress sveb means no horizontal stress at this point.
                            If R.RL(jjj).sveb(iii, n) = 0 Then
                                R.RL(jjj).sxi(iii, n) = 0
                                R.RL(jjj).sxj(iii, n) = 0
                            Else
                                If SIDE Then
                                    ' Rounding to 3 decimals lets a point on TX count as at the
                                    ' face. Points at or left of TX take the True side, sxi with
                                    ' last argument False and sxj with True.
                                    If Math.Round(x, 3) <= Math.Round(TX, 3) And R.RL(jjj).xDir(iii) <> 0 Then

                                        R.RL(jjj).sxi(iii, n) = Set_RT_pressX_FromWall(True, R.RL(jjj).yp(iii), W, n, False)
                                        R.RL(jjj).sxj(iii, n) = Set_RT_pressX_FromWall(True, R.RL(jjj).yp(iii), W, n, True)
                                    Else
                                        ' Between the limits the midpoint decides: left of Avex
                                        ' with xDir > 0 takes the True side, right of it with xDir
                                        ' < 0 the False side; other cases compare x with W.RES.x,
                                        ' with True for sxi and False for sxj. Example: TX = 2, BX
                                        ' = 6 give Avex = 4, so x = 3 with xDir = 1 takes the True
                                        ' side.
                                        Dim Avex = (TX + BX) * 0.5
                                        If x < Avex And R.RL(jjj).xDir(iii) > 0 Then
                                            R.RL(jjj).sxi(iii, n) = Set_RT_pressX_FromWall(True, R.RL(jjj).yp(iii), W, n, False)
                                            R.RL(jjj).sxj(iii, n) = Set_RT_pressX_FromWall(True, R.RL(jjj).yp(iii), W, n, True)

                                        ElseIf x > Avex And R.RL(jjj).xDir(iii) < 0 Then
                                            R.RL(jjj).sxi(iii, n) = Set_RT_pressX_FromWall(False, R.RL(jjj).yp(iii), W, n, True)
                                            R.RL(jjj).sxj(iii, n) = Set_RT_pressX_FromWall(False, R.RL(jjj).yp(iii), W, n, False)
                                        Else
                                            If x <= W.RES.x And R.RL(jjj).xDir(iii) <> 0 Then
                                                R.RL(jjj).sxi(iii, n) = Set_RT_pressX_FromWall(True, R.RL(jjj).yp(iii), W, n, True)
                                                R.RL(jjj).sxj(iii, n) = Set_RT_pressX_FromWall(True, R.RL(jjj).yp(iii), W, n, False)
                                            ElseIf x >= W.RES.x And R.RL(jjj).xDir(iii) <> 0 Then
                                                R.RL(jjj).sxi(iii, n) = Set_RT_pressX_FromWall(False, R.RL(jjj).yp(iii), W, n, True)
                                                R.RL(jjj).sxj(iii, n) = Set_RT_pressX_FromWall(False, R.RL(jjj).yp(iii), W, n, False)
                                            End If
                                        End If
                                    End If
                                Else
                                    ' Without limits at this elevation, a point exactly at the
                                    ' wall top with positive sveb and xDir > 0 takes the True
                                    ' side; otherwise x against W.RES.x decides, the first test
                                    ' winning when they are equal.
                                    If R.RL(jjj).yp(iii) = W.RES.Top And R.RL(jjj).sveb(iii, n) > 0 And R.RL(jjj).xDir(iii) > 0 Then
                                        R.RL(jjj).sxi(iii, n) = Set_RT_pressX_FromWall(True, R.RL(jjj).yp(iii), W, n, True)
                                        R.RL(jjj).sxj(iii, n) = Set_RT_pressX_FromWall(True, R.RL(jjj).yp(iii), W, n, False)


                                    Else
                                        If x <= W.RES.x And R.RL(jjj).xDir(iii) <> 0 Then
                                            R.RL(jjj).sxi(iii, n) = Set_RT_pressX_FromWall(True, R.RL(jjj).yp(iii), W, n, True)
                                            R.RL(jjj).sxj(iii, n) = Set_RT_pressX_FromWall(True, R.RL(jjj).yp(iii), W, n, False)
                                        ElseIf x >= W.RES.x And R.RL(jjj).xDir(iii) <> 0 Then
                                            R.RL(jjj).sxi(iii, n) = Set_RT_pressX_FromWall(False, R.RL(jjj).yp(iii), W, n, True)
                                            R.RL(jjj).sxj(iii, n) = Set_RT_pressX_FromWall(False, R.RL(jjj).yp(iii), W, n, False)

                                        End If

                                    End If
                                End If
                            End If
                        End If
                    End If

                Next
                ' The j-side stress at the last point is always cleared. A line ending at or left
                ' of W.RES.x clears sxj(0) and sxi(NNN) only where sveb is 0; otherwise sxi(0) and
                ' sxj(NNN) are cleared.
                R.RL(jjj).sxj(NNN, n) = 0
                If XL <= W.RES.x Then
                    If R.RL(jjj).sveb(0, n) = 0 Then
                        R.RL(jjj).sxj(0, n) = 0
                    End If
                    If R.RL(jjj).sveb(NNN, n) = 0 Then
                        R.RL(jjj).sxi(NNN, n) = 0
                    End If
                Else
                    If jjj = 2 Then
                        R.RL(jjj).sxi(0, n) = 0
                        R.RL(jjj).sxj(NNN, n) = 0
                    Else
                        R.RL(jjj).sxi(0, n) = 0
                        R.RL(jjj).sxj(NNN, n) = 0
                    End If

                End If
            End If
        Next


        ' The ground surface runs straight from (Xb, y1) to (XL, y2), the x values from the last
        ' left and first right surface points and the elevations from GetSurfaceELleft/right; it
        ' is flat at y1 left of Xb and at y2 right of XL.
        Xb = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X
        XL = ST.SurfaceR(0).X

        y1 = ST.GetSurfaceELleft
        y2 = ST.GetSurfaceELright


        ' Equal x values leave no slope to compute, and then no point is cleared.
        If XL <> Xb Then
            slope = (y2 - y1) / (XL - Xb)


            ' Lines from max(1, ABC1) to Lj - 1 are checked, so the first and last lines are never
            ' cleared here. Example: Xb = 0, y1 = 10, XL = 20, y2 = 12 give slope 0.1; at x = 5
            ' YSS is 10.5, so a point at y = 11 gets sxi, sxj, sy and sve set to 0.
            For jjj = Math.Max(1, ABC1) To Lj - 1
                If R.RL(jjj).xp IsNot Nothing Then
                    NNN = R.RL(jjj).xp.GetUpperBound(0)
                    For iii = 0 To NNN

                        x = R.RL(jjj).xp(iii)
                        If x < Xb Then
                            YSS = y1
                        ElseIf x > XL Then
                            YSS = y2
                        Else
                            YSS = y1 + slope * (R.RL(jjj).xp(iii) - Xb)

                        End If
                        If R.RL(jjj).yp(iii) >= YSS Then

                            R.RL(jjj).sxi(iii, n) = 0.0#
                            R.RL(jjj).sxj(iii, n) = 0.0#
                            R.RL(jjj).sy(iii, n) = 0.0#
                            R.RL(jjj).sve(iii, n) = 0.0

                        End If
                    Next
                End If
            Next
        End If

    End Sub

End Module

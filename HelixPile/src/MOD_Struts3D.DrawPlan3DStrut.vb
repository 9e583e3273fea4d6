' Draws one strut of a 3D project in plan view. DrawPlan_3DStrut works out the end nodes once and
' caches them in PT, along with the wale angles THETAWL1/THETAWL2. It then derives the end cut
' angles and picks a drawing by StrutSectionType: steel (single, double member, or with connector
' stubs and bearing plates), hydraulic, timber or concrete. Outlines are collected into
' DetectPath.GRP, or into each connector's own DetectPath, and the stress ratio label, length
' points and name are drawn over them. DrawPlan_3DStrut_Temporary draws a strut being entered,
' from N1 to a free node, with no connectors, plates or labels.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Drawing.Drawing2D

Partial Module MOD_Struts3D

    Partial Public Class Strut3DD

        ''' <summary>
        ''' Draws the saved strut in plan at screen origin Xo, Yo. Any exception ends the drawing of
        ''' this strut silently, so shapes drawn before the failure stay on g and the rest are
        ''' skipped. BETA is ByRef, so the caller sees the section rotation used by the last beam
        ''' drawn.
        ''' </summary>
        Sub DrawPlan_3DStrut(ByRef g As Graphics, ByRef NN As List(Of NODE), ByRef MyG As GraphSetting,
                          ByRef MyI As ProjectInformation, ByRef MyHeight As Integer, ByRef MyWidth As Integer,
                          ByRef Xo As Double, ByRef Yo As Double,
                          ByRef SCLP As Double, ByRef SCL As Double, ByRef BETA As Double,
                          ByRef C_Off As Double, ByRef AutoC_off As Boolean, ByRef WLS As List(Of WaleSegment),
                          ByRef MyN As Integer, ByRef MyDrawResults() As Boolean, ByRef OptDrawBlackWhite As Boolean,
                          ByRef OptShowName As Boolean, ByRef WP As List(Of WallPerimeter),
                          ByRef OptShowSTRsection As Boolean, ByRef P3 As Project3D_Deep)

            Dim I As Integer
            Dim NMult As Integer
            Dim Cnt As Integer
            ' Working copies of the end nodes, so that moving an end for plates or stubs leaves
            ' the shared node list NN unchanged.
            Dim TempNode1, TempNode2 As New NODE(False)
            Dim rS3 As New SteelBeam
            Dim OS1, OS2 As Double
            Dim THETAS1, THETAS2 As Double
            Dim LW1, LW2 As Double
            Dim OFF1, OFF2 As Double
            Dim STRANGLE As Double
            Dim HasCon1, HasCon2 As Boolean
            Dim ConNode1, ConNode2 As NODE
            Dim StrColor As Color
            Dim StrBrush As Brush
            Dim MinScale As Double
            Dim PlateT1, PlateT2 As Double

            Try
                I = SP_Index
                ' The second node is cloned only when N2 is a valid index; otherwise TempNode2
                ' stays a blank node for SetStartAndEndNodes to fill.
                TempNode1 = NN(Me.N1).Clone(False)
                If N2 >= 0 Then
                    TempNode2 = NN(Me.N2).Clone(False)
                End If

                OS1 = 0
                OS2 = 0
                OFF1 = 0
                OFF2 = 0

                If Me.GENERALTYPE <> 3 Then
                    If Me.UseWaleN1 Then
                        OFF1 = Me.OFFset1
                    End If
                    If Me.UseWaleN2 Then
                        OFF2 = Me.OFFset2
                    End If
                End If

                ' For GENERALTYPE 4, both ends take the horizontal angle of the first wale
                ' segment, so the two end angles are equal.
                If Me.GENERALTYPE = 4 Then
                    THETAS1 = P3.WaleSegments(WL1_Index).GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, False)
                    THETAS2 = THETAS1
                End If

                Do
                    ' The first pass works out the end points against the wales and caches them in
                    ' PT and THETAWL1/THETAWL2. Later passes and later redraws reuse the cache and
                    ' only refresh the connector flags HasCon1/HasCon2.
                    If PT.Count = 0 Then
                        SetStartAndEndNodes(TempNode1, TempNode2, NN, THETAS1, THETAS2, WP, WLS, True, P3, HasCon1, HasCon2)
                        PT.Add(TempNode1)
                        PT.Add(TempNode2)
                        THETAWL1 = THETAS1
                        THETAWL2 = THETAS2
                    Else
                        TempNode1 = PT(0).Clone(False)
                        TempNode2 = PT(1).Clone(False)
                        THETAS1 = THETAWL1
                        THETAS2 = THETAWL2
                        HasStartEndConnectors(TempNode1, TempNode2, NN, THETAS1, THETAS2, WP, WLS, True, P3, HasCon1, HasCon2)
                    End If

                    ConNode1 = New NODE(False)
                    ConNode2 = New NODE(False)
                    ' A second call with the connector flag False gives ConNode1/ConNode2, the
                    ' points where connector beams start. Both are blank when neither end has a
                    ' connector.
                    If HasCon1 Or HasCon2 Then
                        SetStartAndEndNodes(ConNode1, ConNode2, NN, THETAS1, THETAS2, WP, WLS, False, P3, False, False)
                    End If

                    ' Fills OS1/OS2, the end cut angles passed to DrawPlan_Beam, and STRANGLE, the
                    ' strut angle used later to orient cover plates.
                    SetStrutAnglesThetaOneTwoDegrees(OS1, OS2, TempNode1, TempNode2, THETAS1, THETAS2, NN, WP, WLS, P3, STRANGLE)

                    BETA = 0
                    ' The stress colour brush is made on every pass and disposed after the Select
                    ' Case. Hydraulic struts draw with their own colour, and timber struts replace
                    ' this brush.
                    StrColor = Return_StressCheckColor(MyN, MyDrawResults, OptDrawBlackWhite, P3.Frame3DisCalculated, P3.HydraulicStruts)
                    StrBrush = New SolidBrush(StrColor)

                    Select Case StrutSectionType
                        Case 0
                            Pass_Strut_To_Beam(P3.Struts(I), rS3)
                            ' A flat steel section is drawn turned through 90 degrees.
                            If P3.Struts(I).BM.IsFlat Then
                                BETA = 90
                            End If

                            ' Double member: two parallel beams, A and B, are drawn with their
                            ' centre lines HalfSpace either side of the strut axis.
                            If P3.Struts(I).IsDoubleMember Then
                                Dim PA1 As New NODE(False)
                                Dim PA2 As New NODE(False)
                                Dim PB1 As New NODE(False)
                                Dim PB2 As New NODE(False)
                                Dim HalfSpace As Double = P3.Struts(I).Hspace / 2
                                Dim ANG1 As Double = THETAS1 + Math.PI / 2
                                Dim ANG2 As Double = THETAS2 + Math.PI / 2
                                Dim THETA_STR As Double = FindAnglefromX(TempNode1, TempNode2)
                                ' Each end is shifted along the line at angle THETAS+π/2 by
                                ' HalfSpace/|cos Δ|, where Δ is the strut angle minus THETAS. The
                                ' part of that shift square to the strut is HalfSpace·|cos Δ|/|cos
                                ' Δ| = HalfSpace. For example, with Hspace 1 and Δ = 60°, each end
                                ' moves 1.0 along the line and 0.5 sideways from the axis.
                                Dim COS1 As Double = Math.Abs(Math.Cos(THETA_STR - THETAS1))
                                Dim COS2 As Double = Math.Abs(Math.Cos(THETA_STR - THETAS2))

                                PA1.X = TempNode1.X + HalfSpace * Math.Cos(ANG1) / COS1
                                PA1.Y = TempNode1.Y + HalfSpace * Math.Sin(ANG1) / COS1
                                ' Signs are reversed at the far end, so that PA2 lies on the same
                                ' side of the strut axis as PA1 and PB2 on the same side as PB1.
                                PA2.X = TempNode2.X - HalfSpace * Math.Cos(ANG2) / COS2
                                PA2.Y = TempNode2.Y - HalfSpace * Math.Sin(ANG2) / COS2

                                PB1.X = TempNode1.X - HalfSpace * Math.Cos(ANG1) / COS1
                                PB1.Y = TempNode1.Y - HalfSpace * Math.Sin(ANG1) / COS1
                                PB2.X = TempNode2.X + HalfSpace * Math.Cos(ANG2) / COS2
                                PB2.Y = TempNode2.Y + HalfSpace * Math.Sin(ANG2) / COS2

                                Dim PathA As New GraphicsPath
                                Dim PathB As New GraphicsPath

                                DrawPlan_Beam(g, rS3, CInt(Xo), CInt(Yo), MyG, SCLP, SCL, PA1, PA2, BETA, C_Off,
                                              AutoC_off, OS1, OS2, PathA, StrBrush, True)
                                DrawPlan_Beam(g, rS3, CInt(Xo), CInt(Yo), MyG, SCLP, SCL, PB1, PB2, BETA, C_Off,
                                              AutoC_off, OS1, OS2, PathB, StrBrush, True)

                                ' The hit test shape is rebuilt from both member outlines, so a
                                ' click on either beam selects the strut.
                                DetectPath.GRP.Reset()
                                DetectPath.GRP.AddPath(PathA, True)
                                DetectPath.GRP.AddPath(PathB, False)

                                If P3.Struts(I).FlangeIsBraced Then
                                    DrawPlan_FlangeBraces(g, PA1, PB1, PA2, PB2, MyG, P3.Struts(I), SCLP, Xo, Yo, MyI)
                                End If

                            ElseIf Not HasCon1 And Not HasCon2 Then
                                Dim PathP1 As New GraphicsPath
                                Dim PathP2 As New GraphicsPath
                                Dim ANGN As Double

                                ' DrawStartPlate and DrawEndPlate return the plate thickness in
                                ' PlateT1/PlateT2. A zero thickness means no plate, and then the
                                ' node is not moved and no plate path is added.
                                DrawStartPlate(g, MyG, Xo, Yo, TempNode1, THETAS1 + Math.PI / 2, PlateT1, PathP1, P3.BearingPlates, P3.GeneralInfo)
                                DrawEndPlate(g, MyG, Xo, Yo, TempNode2, THETAS2 + Math.PI / 2, PlateT2, PathP2, P3.BearingPlates, P3.GeneralInfo)

                                ANGN = FindAnglefromX(TempNode1, TempNode2)
                                ' The beam end is moved by the plate thickness along THETAS-π/2,
                                ' square to the end angle, so the beam stops at the plate face
                                ' instead of running through it.
                                If PlateT1 > 0 Then
                                    ANGN = THETAS1 - Math.PI / 2
                                    TempNode1 = OffSetNodeObj(TempNode1, PlateT1, ANGN, 0)
                                End If
                                If PlateT2 > 0 Then
                                    ANGN = THETAS2 - Math.PI / 2
                                    TempNode2 = OffSetNodeObj(TempNode2, PlateT2, ANGN, 0)
                                End If

                                DrawPlan_Beam(g, rS3, CInt(Xo), CInt(Yo), MyG, SCLP, SCL, TempNode1, TempNode2, BETA, C_Off,
                                              AutoC_off, OS1, OS2, DetectPath.GRP, StrBrush, True)

                                ' Plate outlines are added after the beam has been drawn into
                                ' DetectPath.GRP, so the hit test shape holds the beam and both
                                ' plates.
                                If PlateT1 > 0 Then
                                    DetectPath.GRP.AddPath(PathP1, False)
                                End If
                                If PlateT2 > 0 Then
                                    DetectPath.GRP.AddPath(PathP2, False)
                                End If

                            Else
                                Dim DistPlan As Double = Node_DistancePlan(TempNode1, TempNode2)
                                DetectPath.GRP = New GraphicsPath

                                If HasCon1 Then
                                    Dim StubNode1 As New NODE(False)
                                    ' The connection instance is matched by this strut's Tag and
                                    ' the tag of the wale at that end.
                                    Dim Con1 As SteelConnectionInstance = SteelConnectionInstance.ReturnMatch(P3.SteelConnections, Tag, WLS(WL1_Index).Tag)
                                    Dim StubBrush1 As SolidBrush = Con1.ReturnStubStressColor(StrColor, MyN, MyDrawResults, P3.Frame3DisCalculated)

                                    ' For ConnectionBeamType 3 the stub node sits on the strut
                                    ' end. Otherwise it lies Stub_L·ConvDX along the strut from
                                    ' that end. For example, with Stub_L 2, ConvDX 1, DistPlan 10
                                    ' and nodes (0,0) and (10,0), StubNode1 is (2,0).
                                    If Con1.ConnectionBeamType = 3 Then
                                        StubNode1.X = TempNode1.X
                                        StubNode1.Y = TempNode1.Y
                                    Else
                                        StubNode1.X = TempNode1.X + Con1.Stub_L * MyI.ConvDX / DistPlan * (TempNode2.X - TempNode1.X)
                                        StubNode1.Y = TempNode1.Y + Con1.Stub_L * MyI.ConvDX / DistPlan * (TempNode2.Y - TempNode1.Y)
                                    End If

                                    Con1.DetectPath.GRP = New GraphicsPath
                                    ' The connector beam is drawn at rotation 90 with the strut's
                                    ' start cut OS1 at ConNode1 and a square cut at the stub. Its
                                    ' outline goes only to the connector's own DetectPath, so it
                                    ' can be selected apart from the strut.
                                    DrawPlan_Beam(g, Con1.ConnectorBeam, CInt(Xo), CInt(Yo), MyG, SCLP, SCL, ConNode1, StubNode1, 90, C_Off,
                                                  AutoC_off, OS1, 0, Con1.DetectPath.GRP, StubBrush1, False)

                                    If Con1.ConnectionBeamType = 3 Then
                                        Dim CoverPlate1 As BearingPlate = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, Con1.CoverPlateTag)
                                        If CoverPlate1 IsNot Nothing Then
                                            ' The cover plate is turned a quarter turn from the
                                            ' strut angle. End 2 uses the opposite quarter turn,
                                            ' so the two plates face opposite ways.
                                            Dim PlateAngle1 As Double = STRANGLE + Math.PI / 2
                                            Dim PlatePath1 As New GraphicsPath
                                            CoverPlate1.DrawPlan(g, StubNode1, MyG, Xo, Yo, MyI, PlateAngle1, StubBrush1.Color, PlatePath1)
                                            Con1.DetectPath.GRP.AddPath(PlatePath1, False)
                                        End If
                                    End If
                                    ' Once a connector exists at this end, the main strut is drawn
                                    ' with a square cut there.
                                    OS1 = 0
                                End If

                                If HasCon2 Then
                                    Dim StubNode2 As New NODE(False)
                                    Dim Con2 As SteelConnectionInstance = SteelConnectionInstance.ReturnMatch(P3.SteelConnections, Tag, WLS(WL2_Index).Tag)
                                    Dim StubBrush2 As SolidBrush = Con2.ReturnStubStressColor(StrColor, MyN, MyDrawResults, P3.Frame3DisCalculated)

                                    If Con2.ConnectionBeamType = 3 Then
                                        StubNode2.X = TempNode2.X
                                        StubNode2.Y = TempNode2.Y
                                    Else
                                        StubNode2.X = TempNode2.X + Con2.Stub_L * MyI.ConvDX / DistPlan * (TempNode1.X - TempNode2.X)
                                        StubNode2.Y = TempNode2.Y + Con2.Stub_L * MyI.ConvDX / DistPlan * (TempNode1.Y - TempNode2.Y)
                                    End If

                                    Con2.DetectPath.GRP = New GraphicsPath
                                    DrawPlan_Beam(g, Con2.ConnectorBeam, CInt(Xo), CInt(Yo), MyG, SCLP, SCL, ConNode2, StubNode2, 90, C_Off,
                                                  AutoC_off, OS2, 0, Con2.DetectPath.GRP, StubBrush2, False)

                                    If Con2.ConnectionBeamType = 3 Then
                                        Dim CoverPlate2 As BearingPlate = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, Con2.CoverPlateTag)
                                        If CoverPlate2 IsNot Nothing Then
                                            Dim PlateAngle2 As Double = STRANGLE - Math.PI / 2
                                            Dim PlatePath2 As New GraphicsPath
                                            CoverPlate2.DrawPlan(g, StubNode2, MyG, Xo, Yo, MyI, PlateAngle2, StubBrush2.Color, PlatePath2)
                                            Con2.DetectPath.GRP.AddPath(PlatePath2, False)
                                        End If
                                    End If
                                    OS2 = 0
                                End If

                                ' The main strut is drawn into a new DetectPath.GRP, so the hit
                                ' test shape for the strut leaves out the connector stubs and
                                ' cover plates.
                                DrawPlan_Beam(g, rS3, CInt(Xo), CInt(Yo), MyG, SCLP, SCL, TempNode1, TempNode2, BETA, C_Off,
                                              AutoC_off, OS1, OS2, DetectPath.GRP, StrBrush, False)
                            End If

                        ' Hydraulic strut: the colour is taken from its main section, is white in
                        ' black and white mode, and becomes the stress colour only when results
                        ' exist and MyDrawResults(25) is set. The strut draws itself.
                        Case 1
                            StrColor = P3.HydraulicStruts(SP_Index).MainStrutSection.MyColor
                            If OptDrawBlackWhite Then
                                StrColor = Color.White
                            End If
                            If P3.Frame3DisCalculated And MyDrawResults(25) Then
                                StrColor = Return_StressCheckColor(MyN, MyDrawResults, OptDrawBlackWhite, P3.Frame3DisCalculated, P3.HydraulicStruts)
                            End If
                            P3.HydraulicStruts(SP_Index).DrawStrut2D_PLAN(g, TempNode1.X, TempNode1.Y, TempNode2.X, TempNode2.Y, True,
                                                                          THETAS1, THETAS2, CInt(Xo), CInt(Yo), MyG, MyI, StrColor, DetectPath.GRP, Me)

                        ' Timber strut: same colour rules with BurlyWood as the base colour. A
                        ' rectangular section of D by b is put into rS3 as Type 2 and drawn as a
                        ' beam.
                        Case 2
                            StrColor = Color.BurlyWood
                            If OptDrawBlackWhite Then
                                StrColor = Color.White
                            End If
                            If P3.Frame3DisCalculated And MyDrawResults(25) Then
                                StrColor = Return_StressCheckColor(MyN, MyDrawResults, OptDrawBlackWhite, P3.Frame3DisCalculated, P3.HydraulicStruts)
                            End If
                            ' The stress colour brush made before the Select Case is replaced
                            ' here, so only the new brush is used and disposed at the end.
                            StrBrush.Dispose()
                            StrBrush = New SolidBrush(StrColor)
                            BETA = 0
                            rS3.D = P3.TimberStrutSections(I).D
                            rS3.bf = P3.TimberStrutSections(I).b
                            rS3.Type = 2
                            DrawPlan_Beam(g, rS3, CInt(Xo), CInt(Yo), MyG, SCLP, SCL, TempNode1, TempNode2, BETA, C_Off,
                                          AutoC_off, OS1, OS2, DetectPath.GRP, StrBrush, True)

                        Case 3
                            BETA = 0
                            DrawPlan_ConcreteBeam(g, P3.Slabs(I), CInt(Xo), CInt(Yo), MyG, SCLP, SCL, TempNode1,
                             TempNode2, BETA, C_Off, AutoC_off, OS1, OS2, DetectPath.GRP, Brushes.LightGray)
                    End Select
                    StrBrush.Dispose()

                    'STRESS RATIO LABEL
                    If P3.Frame3DisCalculated And Show_MinMax AndAlso MyDrawResults(25) Then
                        Dim XT, YT As Integer
                        Dim XM As Double = 0.5 * (TempNode1.X + TempNode2.X)
                        Dim YM As Double = 0.5 * (TempNode2.Y + TempNode1.Y)
                        ' The midpoint is changed from model to screen units with Y flipped (Ymax
                        ' - Y), since screen Y grows downward.
                        XT = CInt(Xo + (XM - MyG.Xmin) * MyG.ScaleX)
                        YT = CInt(Yo + (MyG.Ymax - YM) * MyG.ScaleY)
                        Dim TXT As String = "RAT= " & CStr(Math.Round(MySupport.StressCheck(MyN), 3))
                        Dim ANGT As Double = FindAnglefromX(TempNode2.X, TempNode2.Y, TempNode1.X, TempNode1.Y)
                        Dim TW As Double = g.MeasureString(TXT, MyFontLarge).Width
                        Dim TH As Double = g.MeasureString(TXT, MyFontLarge).Height
                        ' When the strut is not vertical to two decimals, the angle is mirrored
                        ' for the downward Y axis and turned by π if it points left, so the text
                        ' always reads left to right. The text is then centred on the midpoint and
                        ' moved 3 text heights along the strut, keeping it clear of the name,
                        ' which is centred on the same midpoint. For example, ANGT = π becomes 0:
                        ' XT moves by -TW/2 - 3·TH and YT by -TH/2.
                        If Math.Round(Math.Cos(ANGT), 2) <> 0 Then
                            ANGT = 2 * Math.PI - ANGT
                            If Math.Cos(ANGT) < 0 Then
                                ANGT += -Math.PI
                            End If
                            XT = CInt(XT + (-TW * Math.Cos(ANGT) * 0.5 - TH * Math.Sin(ANGT) * 0.5))
                            YT = CInt(YT + (-TW * Math.Sin(ANGT) * 0.5 - TH * Math.Cos(ANGT) * 0.5))
                            XT = CInt(XT + -3 * TH * Math.Cos(ANGT))
                            YT = CInt(YT + -3 * TH * Math.Sin(ANGT))
                            ANGT *= 180 / Math.PI
                        Else
                            ' For a vertical strut the text is only centred along its length,
                            ' without the height or 3-height shifts.
                            XT = CInt(XT + -TW * Math.Cos(ANGT) * 0.5)
                            YT = CInt(YT + -TW * Math.Sin(ANGT) * 0.5)
                            ANGT *= 180 / Math.PI
                        End If
                        RotateString(g, TXT, CInt(ANGT), XT, YT, MyFontLarge)
                    End If

                    'LENGTH POINTS
                    If LengthPTS.Count > 0 Then
                        Dim LPen As New Pen(Color.DarkGreen, 3)
                        For II As Integer = 0 To LengthPTS.Count - 1
                            ' Each length point is drawn across the strut direction with a 3 px
                            ' dark green pen.
                            Dim ANGL As Double = FindAnglefromX(TempNode1, TempNode2)
                            LengthPTS(II).DrawPlan(g, SCLP, MyG, ANGL, LPen, 10, Xo, Yo)
                        Next
                        LPen.Dispose()
                    End If

                    'STRUT NAME
                    MinScale = 3
                    If P3.GeneralInfo.UnitSystem = 1 Then
                        MinScale = 10
                    End If
                    If MyG.ScaleX * MinScale > 15 Then
                        If OptShowName Then
                            Dim XN, YN As Integer
                            Dim XC As Double = 0.5 * (TempNode1.X + TempNode2.X)
                            Dim YC As Double = 0.5 * (TempNode2.Y + TempNode1.Y)
                            XN = CInt(Xo + (XC - MyG.Xmin) * MyG.ScaleX)
                            YN = CInt(Yo + (MyG.Ymax - YC) * MyG.ScaleY)
                            Dim NTXT As String = Name
                            Dim ANGN2 As Double = FindAnglefromX(TempNode2.X, TempNode2.Y, TempNode1.X, TempNode1.Y)
                            Dim NW As Double = g.MeasureString(NTXT, MyFontLarge).Width
                            Dim NH As Double = g.MeasureString(NTXT, MyFontLarge).Height
                            ' Same placement rule as the stress ratio label, without the 3-height
                            ' shift, so the name sits centred on the strut.
                            If Math.Round(Math.Cos(ANGN2), 2) <> 0 Then
                                ANGN2 = 2 * Math.PI - ANGN2
                                If Math.Cos(ANGN2) < 0 Then
                                    ANGN2 += -Math.PI
                                End If
                                XN = CInt(XN + (-NW * Math.Cos(ANGN2) * 0.5 - NH * Math.Sin(ANGN2) * 0.5))
                                YN = CInt(YN + (-NW * Math.Sin(ANGN2) * 0.5 - NH * Math.Cos(ANGN2) * 0.5))
                                ANGN2 *= 180 / Math.PI
                            Else
                                XN = CInt(XN + -NW * Math.Cos(ANGN2) * 0.5)
                                YN = CInt(YN + -NW * Math.Sin(ANGN2) * 0.5)
                                ANGN2 *= 180 / Math.PI
                            End If
                            ' The section description is added after the text width is measured,
                            ' so a long description is not centred.
                            If OptShowSTRsection Then
                                NTXT = NTXT & ": " & ReturnQuickDescription(P3)
                            End If
                            RotateString(g, NTXT, CInt(ANGN2), XN, YN, MyFontLarge)
                        End If
                    End If

                    ' Only struts set to repeat with both ends on wales make more than one pass;
                    ' all others are drawn once.
                    If Not (GenMultiple And UseWaleN1 And UseWaleN2) Then
                        Exit Do
                    End If

                    ' The number of passes, NMult, is the smaller of the two (length - offset)/S
                    ' counts, plus one, and is worked out again on each pass. The loop ends when
                    ' the pass counter reaches it, and OFF1/OFF2 advance by S on each further
                    ' pass.
                    NMult = CInt((LW1 - OFFset1) / S)
                    NMult = CInt(Math.Min(NMult, (LW2 - OFFset2) / S))
                    NMult = NMult + 1
                    Cnt = Cnt + 1
                    If Cnt >= NMult Then
                        Exit Do
                    End If
                    OFF1 += S
                    OFF2 += S
                Loop

            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' FOR EDITING OF A NEW ENTRY ONLY (TEMPORARY DRAWINGS)
        ''' </summary>
        Sub DrawPlan_3DStrut_Temporary(ByRef g As Graphics, ByRef NN As List(Of NODE), ByRef MyG As GraphSetting,
                          ByRef MyI As ProjectInformation, ByRef Xo As Double, ByRef Yo As Double,
                          ByRef SCLP As Double, ByRef SCL As Double, ByRef BETA As Double,
                          ByRef C_Off As Double, ByRef AutoC_off As Boolean, ByRef WLS As List(Of WaleSegment), ByRef NN2 As NODE, ByRef P3 As Project3D_Deep)

            ' Draws the strut being entered in crimson from N1 to the free node NN2, so the user
            ' sees it before it is saved.
            Dim DRAW_STRUT As Boolean = True
            Try
                Dim I As Integer = SP_Index
                Dim TempNode1, TempNode2 As New NODE(False)
                Dim rS3 As New SteelBeam
                Dim OS1, OS2 As Double
                Dim THETAS, THETAS2 As Double
                TempNode1 = NN(Me.N1).Clone(False)

                OS1 = 0
                OS2 = 0
                ' THETAS2 takes the second angle output, and the start node is set from wale data
                ' without connectors.
                SetStartAndEndNodes(TempNode1, TempNode2, NN, THETAS, THETAS2, P3.WallPerimeters, WLS, False, P3, False, False)

                ' Copy_Node3D is called before NN2 is used as the strut end; the angle and the
                ' beam both run from TempNode1 to NN2.
                Copy_Node3D(NN2, TempNode2)

                ' Start cut angle in degrees = wale angle + 180 - strut angle. For example, a wale
                ' angle of 0 and a strut at 90° give OS1 = 90. The far end always keeps a square
                ' cut (OS2 = 0).
                If Me.UseWaleN1 Or Me.GENERALTYPE = 3 Then
                    OS1 = FindAnglefromX(TempNode1, NN2) * 180 / Math.PI
                    OS1 = (THETAS * 180 / Math.PI + 180 - OS1)

                End If

                ' A new strut may have no DetectPath yet, so one is made with zero size before the
                ' beam is drawn into it.
                If DetectPath Is Nothing Then
                    DetectPath = New DetectionPath(0, 0, 0, 0)
                End If


                If Not IsConcrete Then
                    Pass_Strut_To_Beam(P3.Struts(I), rS3)
                    ' A steel section uses its saved rotation as BETA here, not the flat check
                    ' used for saved struts.
                    BETA = P3.Struts(I).BM.Rotation

                    With MyG
                        DrawPlan_Beam(g, rS3, CInt(Xo), CInt(Yo), MyG, SCLP, SCL, TempNode1, NN2, BETA, C_Off,
                                      AutoC_off, OS1, OS2, DetectPath.GRP, Brushes.Crimson, DRAW_STRUT)
                    End With

                ElseIf IsConcrete = True Then
                    BETA = 0
                    With MyG
                        DrawPlan_ConcreteBeam(g, P3.Slabs(I), CInt(Xo), CInt(Yo), MyG, SCLP, SCL, TempNode1,
                         NN2, BETA, C_Off, AutoC_off, OS1, OS2, DetectPath.GRP, Brushes.LightGray)

                    End With

                End If
            Catch ex As Exception

            End Try
        End Sub

    End Class

End Module

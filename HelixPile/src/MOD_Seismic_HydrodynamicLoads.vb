' Computes seismic hydrodynamic water pressures along a wall's result nodes, and the site
' reduction factors that set the stage's horizontal and vertical seismic coefficients.
' CALC_EQ_Hydrodynamic builds an adjusted boring, finds the node range and water elevations, then
' runs one loop per wall face that calls DynamicWaterPressure per node and sums both faces into
' EQIw and EQJw. Its XML overload repeats the calculation while recording a sample equation.
' Seismic_BuildingCodeAx dispatches to DM08_EQ_Italian, which combines DM08_EQ_a and DM08_EQ_b and
' overwrites ST.EQ_ax and EQ_az; CALC_EQ_Hydrodynamic reads ST.EQ_ax, so whichever value is on the
' stage when it runs is the one used.
Partial Module MOD_Seismic
    Partial Public Class SeismicWallResultCalculator

        ''' <summary>
        ''' Fills EQIw and EQJw, indexed like MyW.RES.EL from 0 to myEi, with the hydrodynamic
        ''' pressure from each face added together. Both arrays receive the same values, except that
        ''' EQIw alone may be zeroed at XiSurfWater. When DR_SIDE is 1 or more, every entry is
        ''' negated at the end. MyN picks the stage column of per-node tables such as WpresL, SpLI
        ''' and iExc.
        ''' </summary>
        Public Shared Sub CALC_EQ_Hydrodynamic(ByRef MyN As Integer, ByRef kFlag As Integer, ByRef DR_SIDE As Integer,
    ByRef MyW As WallResults, ByRef ST As Stage, ByRef GWT As GroundWater, ByRef MyI As ProjectInformation, ByVal MyB1 As Boring, ByRef tempUserCode As General_SoilCode,
    ByRef EQIw() As Double, ByRef EQJw() As Double, ByRef ModelFromWaterPressureB As Boolean, ByRef tempECHO As String, ByRef MySoils As List(Of Soil),
    ByRef DS As DesignSection,
    ByRef UseCustomLineMode As Boolean, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result,
    ByRef MyWi As WallInstance, ByRef P3 As Project3D_Deep)

            ' MyX starts at the wall's own x and is moved to the first right-surface point when
            ' DR_SIDE is 1, so the zone adjustment below samples at that x.
            Dim MyX As Double = MyW.RES.x
            ' Both the custom-line boring and the zone adjustment are written into MyB, the clone,
            ' rather than into MyB1.
            Dim MyB As Boring = MyB1.Clone(False, False)

            ' With a custom layer line, the equivalent boring is built at the wall x for DR_SIDE
            ' of 0 or less, and at the first right-surface point otherwise.
            If UseCustomLineMode = True Then
                If DR_SIDE <= 0 Then
                    DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, MyW.RES.x, DS, MyB, MySoils, P3)
                Else
                    DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, ST.SurfaceR(0).X, DS, MyB, MySoils, P3)
                End If
            End If

            If DR_SIDE = 1 Then MyX = ST.SurfaceR(0).X 'calculate all pressures using the right surface!!!

            If DS.SoilZones.Count > 0 Then
                SoilZone.AdjustBoringForZones(MyB, MyN, MyX, MySoils, DS.SoilZones)
            End If


            Dim Kmin_L As Double = 0.0005 'm/sec per EC8
            ' Scales the threshold by the ratio of length factors so it compares with soil Kx in
            ' project units; for UnitSystem 2 both factors are UnitConvert(1) and the ratio is 1.
            Kmin_L *= UnitConvert(1).L / UnitConvert(MyI.UnitSystem - 1).L

            ' The limit is recorded only for the active case, the only branch that uses it.
            If OptRecordXML = True And kFlag = -1 Then
                MyXML.Add_SimpleEqual("K", "x.limit", Math.Round(Kmin_L, 9), MyI.UnitL & " per sec. permeability limit per EC8 for impervious behavior")
            End If
            Dim myEi As Integer 'index of bottom of wall member, where to stop calculating
            ' myEi is the last node index processed; both arrays end up with myEi + 1 entries.
            myEi = Find_iAtEL(MyW, ST.WallBottomActive)
            If ST.EQ_Hexc = True Then myEi = MyW.RES.iExc(MyN)

            Dim XiSurfR As Integer
            Dim XiSurfL As Integer
            If DR_SIDE <= 0 Then
                XiSurfR = Find_iAtEL(MyW, ST.SurfaceR(0).Y) 'this is the depth of retained surface action on right
            Else
                XiSurfL = (ST.SurfaceL.GetUpperBound(0))
                XiSurfR = Find_iAtEL(MyW, ST.SurfaceL(XiSurfL).Y) 'this is the depth of retained surface action on right
            End If

            ' Under EQ_Hexc the range is cut at the surface node found above, which replaces the
            ' iExc value from the line before.
            If ST.EQ_Hexc = True Then
                myEi = XiSurfR
                ' Returning here happens before the ReDim, so EQIw and EQJw keep whatever the
                ' caller passed in.
                If myEi < 0 Then
                    Exit Sub 'no neeed to calculate below excavaiton line, all Rw = 0
                End If
            End If

            ReDim EQIw(0 To myEi)
            ReDim EQJw(0 To myEi)





            ' Returning here happens after the ReDim, so the caller gets zero-filled arrays of the
            ' full node range.
            If ST.EQ_IgnoreFreeWaterHydrodynamic = True Then

                If OptRecordXML = True Then
                    MyXML.Add_SimpleText("Hydrodynamic water pressures (Westergaard) ignored by user option.")
                End If
                Exit Sub
            End If

            Dim Ui(0 To myEi) As Double
            Dim PA_AE As Double = 1
            Dim kH_ As Double
            Dim gw_ As Double
            Dim DeltaPress As Double

            Dim ELSurfWaterL As Double
            Dim ELSurfWaterR As Double
            Dim WaterEL As Double

            Dim DWpresL As Double
            Dim DWpresR As Double

            Dim q0 As Double
            Dim qSurfBase As Double

            Dim XiSurfWater As Integer
            Dim WaterPressureCaseCheck As Boolean



            Dim kV_ As Double = Math.Abs(ST.EQ_ax) / (1 - ST.EQ_ay)
            ' kH_ is the magnitude of EQ_ax, so a negative horizontal coefficient gives the same
            ' positive pressures.
            kH_ = Math.Abs(ST.EQ_ax)
            'kH is for retained side, kV_ is for these off the wall side


            If DR_SIDE <= 0 Then
                ' Across both branches, q0 ends up as the first right-surface elevation and
                ' qSurfBase as the last left-surface elevation; the plug and cut-off tests below
                ' rely on those two values.
                q0 = ST.SurfaceR(0).Y
                qSurfBase = ST.Water.Zexc
                XiSurfR = Find_iAtEL(MyW, ST.SurfaceR(0).Y)
                If ST.Water.UseCustomSurface = True Then WaterEL = ST.Water.CustomSurface.Y_Surface(ST.SurfaceR(0).X)
            Else
                XiSurfL = (ST.SurfaceL.GetUpperBound(0))
                XiSurfR = Find_iAtEL(MyW, ST.SurfaceL(XiSurfL).Y) ' this I need to use the free water surface at the retained side...
                qSurfBase = ST.SurfaceL(XiSurfL).Y
                WaterEL = ST.Water.Z
                If ST.Water.UseCustomSurface = True Then WaterEL = ST.Water.CustomSurface.Y_Surface(MyW.RES.x)

            End If


            ' XiSurfWater is the node at the surface on the side opposite DR_SIDE, and
            ' ELSurfWaterL/R are the two elevations compared after the left loop.
            If DR_SIDE <= 0 Then
                XiSurfL = (ST.SurfaceL.GetUpperBound(0))
                ELSurfWaterL = ST.SurfaceL(XiSurfL).Y
                XiSurfWater = Find_iAtEL(MyW, ST.SurfaceL(XiSurfL).Y) 'intuitively this is the water surface on the other side, where we want pressures ro be zero
                ELSurfWaterR = (ST.Water.Z)

                qSurfBase = ELSurfWaterL
                If ST.Water.UseCustomSurface Then
                    ELSurfWaterR = ST.Water.CustomSurface.Y_Surface(MyW.RES.x)
                End If
            Else
                'on the left side, set too zero everything abovce the surface
                XiSurfL = 0
                XiSurfWater = Find_iAtEL(MyW, ST.SurfaceR(XiSurfL).Y) 'intuitively this is the water surface on the other side, where we want pressures ro be zero
                ELSurfWaterL = ST.SurfaceR(XiSurfL).Y
                ELSurfWaterR = (ST.Water.Zexc)

                q0 = ELSurfWaterL
                If ST.Water.UseCustomSurface Then
                    ELSurfWaterR = ST.Water.CustomSurface.Y_Surface(ST.SurfaceR(0).X)
                End If
            End If
            ' Clamped because a surface above the wall top would give a negative index.
            XiSurfWater = Math.Max(XiSurfWater, 0)

            ' UwR drives the left-face loop and UwL the right-face loop; a custom water surface is
            ' sampled at the wall x for UwR and at the first right-surface x for UwL.
            Dim UwR As Double = ST.Water.Z
            Dim UwL As Double = ST.Water.Zexc 'this is used in calculating pressures below the water level

            If ST.Water.UseCustomSurface Then
                UwR = ST.Water.CustomSurface.Y_Surface(MyW.RES.x)
                UwL = ST.Water.CustomSurface.Y_Surface(ST.SurfaceR(0).X)
            End If

            ' Hw is the water depth above the last node, floored at zero; for example UwR = 10 and
            ' EL(myEi) = -5 give Hw_R = 15.
            Dim Hw_R As Double = Math.Max(UwR - MyW.RES.EL(myEi), 0)
            Dim Hw_L As Double = Math.Max(UwL - MyW.RES.EL(myEi), 0)
            Dim C_ As Double
            Dim GwKh As Double '=> 0.875*GwKH ==> 7/8

            PA_AE = 1 'generic...
            ' GwKh is the water unit weight GWT.g scaled by ConvG, passed to DynamicWaterPressure
            ' as gw.
            GwKh = GWT.g * MyI.ConvG
            ' PA_AE is fixed at 1 here, so kH_ is unchanged.
            kH_ = kH_ * PA_AE


            ' BestIndex holds the soil index of the last node written to XML, so a sample is
            ' recorded once per soil change rather than at every node.
            Dim BestIndex As Integer = -1
            Dim MyIndex As Integer
            For i As Integer = 0 To myEi
                ' Nodes at or above the water elevation get zero pressure and skip the soil
                ' checks.
                If MyW.RES.EL(i) < UwR Then

                    WaterPressureCaseCheck = False

                    ' With the left side plugged, nodes at or above qSurfBase jump straight to the
                    ' store step without computing a new pressure for that node.
                    If ST.WaterIsPluggedLeft = True  'this is for active wall members that are exposed
                        If MyW.RES.EL(i) >= qSurfBase Then
                            'make all these water pressures zero
                            GoTo NextI11
                        End If
                    End If

                    ' Uses the right-side water depth and level with the left-face pore pressure
                    ' WpresL for this node and stage.
                    DWpresL = DynamicWaterPressure(GwKh, kH_, Hw_R, UwR, MyW.RES.EL(i), ModelFromWaterPressureB, MyW.WpresL(i,
        MyN)) 'gw*kh*Hw увеличение давления на глубине z!!!
                    If OptRecordXML = True Then
                        ' A sample is also forced at the last node and at the surface node so both
                        ' ends of the profile show up in the output.
                        If BestIndex <> MyW.SpLI(i).SoilIndex(MyN) Or i = myEi Or i = XiSurfR Then
                            MyXML.Add_SimpleText(
"Sample hydrodynamic pressure calculation on left side at El. " &
Math.Round(MyW.RES.EL(i), 3))
                            ' Recomputing with the XML overload gives the same value as the plain
                            ' call, because both overloads use identical formulas.
                            DWpresL = DynamicWaterPressure(GwKh, kH_, Hw_R, UwR, MyW.RES.EL(i), ModelFromWaterPressureB, MyW.WpresL(i, MyN), MyXML, MyI)
                            BestIndex = MyW.SpLI(i).SoilIndex(MyN)
                            WaterPressureCaseCheck = True
                        End If
                    End If
                Else
                    DWpresL = 0
                    GoTo NextI11
                End If


                ' Nodes at or above qSurfBase on a wall whose active top rises above it keep the
                ' full value; every other node goes through the kFlag cases.
                If MyW.RES.EL(i) >= qSurfBase And ST.WallTopActive >
    qSurfBase Then 'water pressures exist pretty much only for actual retaining walls...if we use this method at all
                    DWpresL = DWpresL
                Else
                    Select Case kFlag
                        Case -1 'active...

                            If MyW.RES.EL(i) <= qSurfBase Then
                                Dim kx As Double
                                ' Permeability is read at the wall x and this node's elevation
                                ' from the adjusted boring MyB.
                                kx = SoilAt_XYZ(MyN, MyW.RES.x, MyW.RES.EL(i), ST, MyB, MyWi, P3.Soils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0).Kx

                                ' Soil less permeable than the limit moves with the water, so its
                                ' free-water pressure increment is dropped.
                                If kx < Kmin_L Then
                                    DWpresL = 0
                                    If OptRecordXML = True Then
                                        If WaterPressureCaseCheck = True Then
                                            MyXML.Add_SimpleEqual("K", "x", Math.Round(kx, 8), MyI.UnitL & " per sec")
                                            MyXML.Add_SimpleEqual("q", "hydrodynamic", "0", MyI.UnitS & " (soil treated as impervious)")
                                            WaterPressureCaseCheck = False
                                        End If
                                    End If
                                End If
                            End If
                        ' At rest, the increment is dropped whatever the soil permeability.
                        Case 0 'at rest...
                            DWpresL = 0
                            If OptRecordXML = True Then
                                If WaterPressureCaseCheck = True Then
                                    MyXML.Add_SimpleEqual("q", "hydrodynamic", "0", MyI.UnitS & " (soil treated as impervious)")
                                    WaterPressureCaseCheck = False
                                End If
                            End If
                        ' Passive keeps the computed value unchanged.
                        Case 1 'passive
                            'Continue in last case - pressures drop off
                    End Select
                    WaterPressureCaseCheck = False
                End If
NextI11:
                ' Left-face values are assigned here; the right-face loop adds to them.
                EQIw(i) = DWpresL
                EQJw(i) = DWpresL
            Next

            ' If the left water elevation is higher, EQIw alone is zeroed at XiSurfWater; the Try
            ' covers an XiSurfWater beyond myEi, which would otherwise throw out of range.
            If ELSurfWaterL > ELSurfWaterR Then
                Try
                    EQIw(XiSurfWater) = 0 'note these are pressure differences and thus are 0 below the surface of the smaller depth
                Catch ex As Exception
                End Try
            End If


            ' Reset so the right-face loop records its own first sample.
            BestIndex = -1
            For i As Integer = 0 To myEi
                ' Mirror of the left loop, using the left-side water level UwL and depth Hw_L with
                ' the right-face pore pressure WpresR.
                If MyW.RES.EL(i) < UwL Then
                    WaterPressureCaseCheck = False
                    ' The plug test uses q0, the first right-surface elevation.
                    If ST.WaterIsPluggedRight = True 'only for passive - retaining side
                        If MyW.RES.EL(i) >= q0 Then
                            'make all these water pressures zero
                            GoTo NextI1
                        End If
                    End If

                    DWpresR = DynamicWaterPressure(GwKh, kH_, Hw_L, UwL, MyW.RES.EL(i), ModelFromWaterPressureB,
                MyW.WpresR(i, MyN))
                    If OptRecordXML = True Then
                        If BestIndex <> MyW.SpRI(i).SoilIndex(MyN) Or i = myEi Or i = XiSurfR Then
                            MyXML.Add_SimpleText(
"Sample hydrodynamic pressure calculation on right side at El. " &
Math.Round(MyW.RES.EL(i), 3))
                            DWpresR = DynamicWaterPressure(GwKh, kH_, Hw_L, UwL, MyW.RES.EL(i), ModelFromWaterPressureB,
                    MyW.WpresR(i, MyN), MyXML, MyI)
                            BestIndex = MyW.SpRI(i).SoilIndex(MyN)
                            WaterPressureCaseCheck = True
                        End If
                    End If
                Else
                    DWpresR = 0
                    GoTo NextI1
                End If


                If MyW.RES.EL(i) >= q0 And ST.WallTopActive > q0 Then 'water pressures exist pretty much only for actual retaining walls...if we use this method at all
                    DWpresR = DWpresR
                Else
                    Select Case kFlag
                        Case -1 'active

                            If MyW.RES.EL(i) <= q0 Then
                                Dim kx As Double
                                ' Permeability on this face is sampled at x + W, the opposite side
                                ' of the wall section.
                                kx = SoilAt_XYZ(MyN, MyW.RES.x + MyW.RES.W, MyW.RES.EL(i), ST, MyB, MyWi, P3.Soils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0).Kx

                                If kx < Kmin_L Then
                                    DWpresR = 0
                                    If OptRecordXML = True Then
                                        If WaterPressureCaseCheck = True Then
                                            MyXML.Add_SimpleEqual("K", "x", Math.Round(kx, 8), MyI.UnitL & " per sec")
                                            MyXML.Add_SimpleEqual("q", "hydrodynamic", "0", MyI.UnitS & " (soil treated as impervious)")
                                            WaterPressureCaseCheck = False
                                        End If
                                    End If
                                End If
                            End If
                        Case 0 'at rest
                            DWpresR = 0
                            If OptRecordXML = True Then
                                If WaterPressureCaseCheck = True Then
                                    MyXML.Add_SimpleEqual("q", "hydrodynamic", "0", MyI.UnitS & " (soil treated as impervious)")
                                    WaterPressureCaseCheck = False
                                End If
                            End If
                        Case 1 'passive
                            'Continue in last case - pressures drop off

                    End Select
                    WaterPressureCaseCheck = False
                End If
NextI1:
                ' Accumulates, so each node holds the sum of both faces.
                EQIw(i) += DWpresR
                EQJw(i) += DWpresR

            Next

            ' Negation applies to the entire range, including the zero at XiSurfWater.
            If DR_SIDE >= 1 Then
                Try
                    'for passive right side - use positive values on the side to the structure (left side) - this is done with the NEGATIVE here (based on earlier coding now preserved for some reason)
                    For i As Integer = 0 To myEi 'note these are pressure differences and thus are 0 below the surface of the smaller depth
                        EQIw(i) *= -1
                        EQJw(i) *= -1
                    Next
                Catch ex As Exception
                End Try
            End If

        End Sub
        ''' <summary>
        ''' Returns 7/8 kH gw sqrt(Hw Zeff), where Zeff is the depth below ELwater floored at zero;
        ''' for example kH = 0.2, gw = 9.81, Hw = 10, Zeff = 4 give 0.875 x 0.2 x 9.81 x 6.325 =
        ''' 10.86.
        ''' </summary>
        Public Shared Function DynamicWaterPressure(ByRef gw As Double,
                                                    ByRef kH As Double,
                                                    ByRef Hw As Double, ByRef ELwater As Double, ByRef Zcur As Double,
                                                    ByRef UseWaterPressureB As Boolean, ByRef u As Double) As Double
            Dim Value As Double
            Dim Zeff As Double

            Try
                ' Zeff is zero for nodes above the water, which makes the first form zero there.
                Zeff = Math.Max(0, ELwater - Zcur)

                If UseWaterPressureB = False Then
                    Value = 7 * kH * gw * Math.Sqrt(Hw * Zeff) / 8
                Else
                    ' Pore pressure u replaces gw Zeff; when u equals gw times Zeff, the two forms
                    ' give the same value.
                    Value = 7 * kH * Math.Sqrt(gw * u * Hw) / 8

                End If

            Catch ex As Exception
                ' Any exception during the calculation returns 0 rather than propagating.
                Value = 0
            End Try
            Return Value
        End Function
        ''' <summary>
        ''' Same calculation as the overload above, with the equation and result also written to
        ''' MyXML in MyI.UnitS; the XML call sits inside the Try, so an XML failure also returns 0.
        ''' </summary>
        Public Shared Function DynamicWaterPressure(ByRef gw As Double,
                                                    ByRef kH As Double,
                                                    ByRef Hw As Double, ByRef ELwater As Double, ByRef Zcur As Double,
                                                    ByRef UseWaterPressureB As Boolean, ByRef u As Double,
                                                    ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double

            Dim Value As Double
            Dim Zeff As Double

            Try
                Zeff = Math.Max(0, ELwater - Zcur)

                If UseWaterPressureB = False Then

                    Value = 7 * kH * gw * Math.Sqrt(Hw * Zeff) / 8

                    MyXML.Add_GenericEquations("q", "hydrodynamic",
                                           New String(3) {
                                           MyXML.Return_OneParameter(Math.Round(0.875, 4) & " A", "x", ""),
                                           MyXML.Return_OneParameter(GREEK_GAMMA, "w", ""),
                                           MyXML.Return_OneParameter("(z H", "w", ""),
                                           MyXML.Return_OneParameter(")", "", "0.5")
                                           }, Math.Round(Value, 3), MyI.UnitS & " (according to Westeergard)")
                Else
                    Value = 7 * kH * Math.Sqrt(gw * u * Hw) / 8

                    MyXML.Add_GenericEquations("q", "hydrodynamic",
                                           New String(3) {
                                           MyXML.Return_OneParameter(Math.Round(0.875, 4) & " A", "x", ""),
                                           MyXML.Return_OneParameter("(" & GREEK_GAMMA, "w", ""),
                                           MyXML.Return_OneParameter("u H", "w", ""),
                                           MyXML.Return_OneParameter(")", "", "0.5")
                                           }, Math.Round(Value, 3), MyI.UnitS & " (according to Westeergard, using water pressures)")
                End If
            Catch ex As Exception
                Value = 0
            End Try
            Return Value
        End Function
        ''' <summary>
        ''' Returns False when Kx is below the same unit-scaled limit used in CALC_EQ_Hydrodynamic,
        ''' and True otherwise, including when Kx equals the limit.
        ''' </summary>
        Public Shared Function SoilIsDynamicallyPerviousEC8(ByRef Kx As Double,
                                                            ByRef MyI As ProjectInformation) As Boolean

            Dim Kmin_L As Double = 0.0005 'm/sec per EC8
            Kmin_L *= UnitConvert(1).L / UnitConvert(MyI.UnitSystem - 1).L

            SoilIsDynamicallyPerviousEC8 = True
            If Kx < Kmin_L Then SoilIsDynamicallyPerviousEC8 = False
        End Function
        ''' <param name="nCode">
        '''  <para>0 = do nothing... specific parameters were input by the user</para><para>1=DM08 - Italy</para><para>2=EuroCode 8?</para></param>
        Public Shared Sub Seismic_BuildingCodeAx(ByRef MyW As WallResults, ByRef ST As Stage, ByRef MyU As Integer, ByRef nCode As Integer)
            Try
                ' Only nCode 1 together with EQ_Rmethod 1 changes the stage; other codes leave
                ' EQ_ax and EQ_az as they are, and exceptions are swallowed.
                Select Case nCode
                    Case 1
                        If ST.EQ_Rmethod = 1 Then
                            DM08_EQ_Italian(MyW, ST, MyU)
                        End If
                    Case 0
                        'do nothing... user input specific params such as kh and ka directly
                    Case 2
                        'Eurocode 8 criteria
                End Select
            Catch ex As Exception
            End Try

        End Sub
        ''' <summary>
        ''' Writes EQ_ITA_alpha, EQ_ITA_beta, EQ_B, EQ_ax and EQ_az on MyST.
        ''' </summary>
        Public Shared Sub DM08_EQ_Italian(ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MyU As Integer)

            Dim a As Double
            Dim b As Double
            Dim c As Double

            ' A failed lookup falls back to 1, meaning no reduction from that factor.
            Try
                a = DM08_EQ_a(MyW, MyST, MyU, MyST.EQ_SoilType)
            Catch ex As Exception
                a = 1 'soil type is not defined
            End Try

            Try
                b = DM08_EQ_b(MyST.EQ_ITA_Us, MyU)
            Catch ex As Exception
                b = 1 'soil type is not defined
            End Try


            ' EQ_Method 4 turns off both reductions.
            If MyST.EQ_Method = 4 Then
                b = 1
                a = 1
            End If


            MyST.EQ_ITA_alpha = a
            MyST.EQ_ITA_beta = b

            MyST.EQ_B = 1

            ' The az/ax ratio is taken before EQ_ax is overwritten, so the vertical coefficient
            ' keeps its proportion. For example aHbase 0.25, S 1.2, St 1, a 0.8, b 0.9 and Gamma 1
            ' give a·b = 0.72 and ax = 0.216. A product a·b below 0.2 is raised to 0.2.
            Dim ScaleAz As Boolean = (MyST.EQ_ax <> 0)
            If MyST.EQ_ax <> 0 Then
                c = MyST.EQ_az / MyST.EQ_ax
            Else
                c = 1
            End If

            'factor S and St separately
            'this reduction due to ITALIAN soil wall height Tall walls on soft soils do not perform as excpetedly as small, stiff walls in dense sand

            'this factors the effect of the surface soil layer based on S for site, St for wall

            'these values of S are for example those listed in the NZ code.
            MyST.EQ_ax = Math.Round(MyST.EQ_aHbase * MyST.EQ_S * MyST.EQ_St * (Math.Max(b * a, 0.2)) * MyST.EQ_Gamma, 3)
            ' When the old ax was zero, az is not scaled and is only rounded.
            If ScaleAz Then MyST.EQ_az = c * MyST.EQ_ax
            MyST.EQ_az = Math.Round(MyST.EQ_az, 3)
        End Sub
        ''' <summary>
        ''' Wall height is the ground surface at the wall x minus the wall tip elevation (Top - L),
        ''' floored at 1. A custom height replaces it after the floor, so it is not floored. Any
        ''' exception returns 1.
        ''' </summary>
        Public Shared Function DM08_EQ_a(ByRef MyW As WallResults, ByRef ST As Stage, ByRef MyU As Integer, ByVal SoilType As String) As Double
            Dim myHwall As Double = 1
            Try
                Dim H As Double
                H = Y_SurfaceNoWalls(MyW.x, ST) - (MyW.RES.Top - MyW.RES.L)
                H = Math.Max(H, 1)
                If ST.EQ_UseCustomHwall = True Then H = ST.EQ_Hwall
                myHwall = DM08_EQ_a(H, MyU, SoilType)

            Catch ex As Exception
            End Try
            Return myHwall
        End Function
        ''' <summary>
        ''' Interpolates linearly from 1 down to a floor between two heights per soil type, in the
        ''' units of UnitConvert(1). Type A, any unrecognized letter, or an exception such as one
        ''' from a null SoilType gives 1.
        ''' </summary>
        Public Shared Function DM08_EQ_a(ByRef Hwall As Double, ByRef MyU As Integer, ByVal SoilType As String) As Double

            Dim myHwall As Double = 1
            Try

                'Ryablikov 1950... expanded
                Dim H As Double
                H = Hwall
                ' Converts H from unit system MyU; for MyU = 2 the ratio is 1.
                H *= UnitConvert(MyU - 1).L / UnitConvert(1).L
                Select Case SoilType.ToUpper
                    Case Is = "A"
                        myHwall = 1
                    Case Is = "B"
                        ' Type B: 1 at H ≤ 16, 0.63 at H ≥ 50; for example H = 33 gives 1 - 0.5 x
                        ' 0.37 = 0.815.
                        myHwall = 1 - (H - 16) / (50 - 16) * (1 - 0.63)
                        myHwall = Math.Min(myHwall, 1)
                        myHwall = Math.Max(myHwall, (0.63))
                    Case Is = "C"
                        ' Type C: 1 at H ≤ 8, 0.3 at H ≥ 40; for example H = 24 gives 1 - 0.5 x
                        ' 0.7 = 0.65.
                        myHwall = 1 - (H - 8) / (40 - 8) * (1 - 0.3)
                        myHwall = Math.Min(myHwall, 1)
                        myHwall = Math.Max(myHwall, (0.3))
                    Case Is = "D"
                        ' Type D uses the same 0.3 floor over the shorter range 4 to 20.
                        myHwall = 1 - (H - 4) / (20 - 4) * (1 - 0.3)
                        myHwall = Math.Min(myHwall, 1)
                        myHwall = Math.Max(myHwall, (0.3))
                End Select

            Catch ex As Exception
            End Try
            Return myHwall

        End Function
        ''' <summary>
        ''' Maps DX through a logarithmic fit and clamps the result to between 0.2 and 1. A
        ''' non-positive scaled DX or an exception gives 1.
        ''' </summary>
        Public Shared Function DM08_EQ_b(ByRef DX As Double,
                                         ByRef MyU As Integer) As Double

            Dim myDb As Double = 1
            Dim b0 As Double = DX 'DN['D10']
            Try
                'Dao et al 2001
                If MyU <> 2 Then
                    '###using US SYSTEM - convert Dx to SI
                    b0 = b0 * (UnitConvert(MyU - 1).Dx / UnitConvert(1).L) 'UnitConvert is sorted by CODES tempI.UnitSystem]
                End If
                ' After scaling, b0 = 0.1 gives -0.133436 x ln 0.1 + 0.076554 = 0.384, while b0 =
                ' 1 gives 0.077, which the clamp raises to 0.2.
                b0 = b0 * 0.01 'mm
                If b0 > 0 Then
                    myDb = -0.133436 * Math.Log(b0) + 0.076554
                Else
                    myDb = 1
                End If
            Catch ex As Exception
                myDb = 1
            End Try


            ' The clamp also bounds large values from very small b0.
            myDb = Math.Min(myDb, 1)
            myDb = Math.Max(myDb, 0.2)
            Return myDb
        End Function
        ''' <summary>
        ''' Returns the site factor for soil class A to E as a linear function of Fo times Abase,
        ''' bounded per class; A and any unrecognized class return 1.
        ''' </summary>
        Public Shared Function DM08_EQ_SsFactor(ByVal SoilDes As String, ByVal Fo As Double, ByVal Abase As Double) As Double

            'EC8
            Dim Myss As Double = 1
            Dim Smin As Double = 1
            Dim Smax As Double = 1
            Select Case SoilDes
                Case Is = "A"
                    Myss = 1.0
                    Smin = 1
                    Smax = 1
                Case Is = "B"
                    Smin = 1.0
                    Smax = 1.2
                    Myss = 1.4 - 0.4 * Fo * Abase
                Case Is = "C"
                    Smin = 1.0
                    Smax = 1.5
                    ' For example Fo = 2.5 and Abase = 0.2 give 1.7 - 0.6 x 0.5 = 1.4, inside the
                    ' bounds 1 to 1.5.
                    Myss = 1.7 - 0.6 * Fo * Abase
                Case Is = "D"
                    Smin = 0.9
                    Smax = 1.8
                    Myss = 2.4 - 1.5 * Fo * Abase
                Case Is = "E"
                    Smin = 1.0
                    Smax = 1.6
                    Myss = 2.0 - 1.1 * Fo * Abase
            End Select

            ' Bounds are applied last; for example class D with Fo·Abase = 0.1 gives 2.25, which
            ' is cut to 1.8.
            Myss = Math.Max(Myss, Smin)
            Myss = Math.Min(Myss, Smax)

            Return Myss
        End Function
    End Class

End Module

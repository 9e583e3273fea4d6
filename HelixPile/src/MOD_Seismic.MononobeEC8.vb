' Computes the extra seismic earth pressure on one side of a wall for stage MyN by the
' Mononobe-Okabe method. At each node down to a bottom index it takes a Mononobe-Okabe coefficient
' and a Coulomb active coefficient and keeps their weighted difference as the pressure increment.
' Two profiles are filled per node: Ps from the SpLI/SpRI entries and PsK from the SpLJ/SpRJ
' entries. A trapezoidal integration combines both into a total thrust, which
' EQ_DistributeTrapezoid redistributes before negatives are clamped and EQ_PassToWall applies the
' result. Report text is appended to tempECHO throughout, and formulas go to MyXML only when
' OptRecordXML is set.
Partial Module MOD_Seismic
    Partial Public Class SeismicWallResultCalculator
        ''' <summary>
        ''' DR_SIDE selects the side: zero or negative runs the left loop and positive the right,
        ''' while the surface and rock blocks act only for exactly -1 or 1. MyPermeabilityCheck sets
        ''' how pervious is decided: -1 asks SoilIsDynamicallyPerviousEC8 with the soil's Kx, 1
        ''' treats every node as pervious and 0 none. tempECHO is only ever extended with new text,
        ''' never replaced, so a caller may pass in text it has already gathered.
        ''' </summary>
        Public Shared Sub CALC_EQ_R_MononobeEC8(ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef ST As MOD_StageClass.Stage, ByRef GWT As MODwater.GroundWater, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyPermeabilityCheck As Integer, ByRef AlphaSurface As Double, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef Soils As List(Of MODsoils.Soil))
            Dim WallDeltaRAD As Double
            Dim i As Integer
            Dim FR_DEG As Double
            Dim ERRORS As Boolean
            Dim TEMPSTRMsg As String, TEMPSTRMsg2 As String
            Dim iErrorSur As Integer
            ' NBOT starts at the last wall node and bounds every per-node array declared further
            ' down. Any change to it, such as the rock cut-off, must happen before those
            ' declarations.
            Dim NBOT As Integer = MyW.Nd
            Dim NT As Integer
            Dim DistributionH As Double


            TEMPSTRMsg = "Seismic pressures are applied to the wall bottom at EL= " & Math.Round(MyW.RES.EL(NBOT), 3) & MyI.UnitL
            ' Both branches leave NT equal to NBOT; NT is passed to EQ_DistributeTrapezoid and is
            ' later reset to MyW.Nd.
            If DR_SIDE <= 0 Then
                NT = NBOT
            Else
                iErrorSur = ST.SurfaceL.GetUpperBound(0)
                NT = NBOT
            End If
            ' With EQ_Hexc set, the report names the excavation instead of the wall bottom. NBOT
            ' is taken from NT, and a negative index ends the routine before any pressure is
            ' applied.
            If ST.EQ_Hexc Then
                NBOT = NT
                If NBOT < 0 Then Exit Sub
                TEMPSTRMsg = "Seismic pressures are applied to the excavation at EL= " & Math.Round(MyW.RES.EL(NBOT), 3) & MyI.UnitL
            End If

            ' iSur starts at the stored surface node for this stage and is moved only when the
            ' ground on the two faces differs in the direction tested below.
            Dim iSur As Integer = MyW.RES.iSUR(MyN)
            Dim YSURFACE_ALSO As Double = Y_SurfaceNoWalls(MyW.RES.x, ST)
            Dim YSURFACE_ALSO2 As Double = Y_SurfaceNoWalls(MyW.RES.x + MyW.RES.W, ST)
            ' Example: left side (-1) with ground at EL 10 on the left face and 12 on the right
            ' face gives 12 > 10, so iSur becomes the node at EL 10. On the right side (1) the
            ' node at the right-face elevation is used when that face is the lower one. In every
            ' other case the stored index stays.
            Select Case DR_SIDE
                Case -1
                    If YSURFACE_ALSO2 > YSURFACE_ALSO Then
                        iSur = MyW.Find_iAtEL(YSURFACE_ALSO)


                    End If
                Case 1
                    If YSURFACE_ALSO2 < YSURFACE_ALSO Then
                        iSur = MyW.Find_iAtEL(YSURFACE_ALSO2)
                    End If
            End Select
            TEMPSTRMsg2 = "Ground surface at EL= " & Math.Round(MyW.RES.EL(iSur), 3) & MyI.UnitL

            ' With EQ_MO_TO_ROCK, pressures stop at the first rock node below the surface. The
            ' search reads the SpLJ or SpRJ entries for the chosen side, and soil type 5 marks
            ' rock.
            If ST.EQ_MO_TO_ROCK Then
                ''Get the soil with rock at layer
                Dim iRock As Integer = -1

                Select Case DR_SIDE
                    Case -1
                        ' The scan starts at iSur, so rock above the surface node is ignored, and
                        ' Exit For keeps the highest rock node found.
                        For i = iSur To NBOT
                            If MyW.SpLJ(i).SoilType(MyN) = 5 Then
                                iRock = i
                                Exit For
                            End If
                        Next i

                    Case 1
                        For i = iSur To NBOT
                            If MyW.SpRJ(i).SoilType(MyN) = 5 Then
                                iRock = i
                                Exit For
                            End If
                        Next i
                End Select
                ' If no rock was found (iRock = -1), or rock sits exactly at the surface node,
                ' NBOT keeps its value. Otherwise all later loops, the integration and
                ' EQ_PassToWall stop at the top of rock.
                If iRock > iSur Then
                    NBOT = iRock
                    tempECHO = tempECHO & MySpaceS & "* Seismic pressures with MO calculated to top of rock El. " & Math.Round(MyW.RES.EL(iRock), 3) & vbCrLf
                    If OptRecordXML Then MyXML.Add_SimpleText("* Seismic pressures with MO calculated to top of rock El. " & Math.Round(MyW.RES.EL(iRock), 3))
                End If
            End If

            ' The coefficient arrays end at NBOT, but Ps and PsK span every wall node. The loops
            ' below never write nodes past NBOT, so those nodes keep zero there.
            Dim Ka(0 To NBOT) As Double, KaK(0 To NBOT) As Double, Ps(0 To MyW.Nd) As Double, PsK(0 To MyW.Nd) As Double
            Dim Kae(0 To NBOT) As Double, KaeK(0 To NBOT) As Double
            Dim KAE_SMALLER_THAN_POINOVIC_YES As Boolean = False, StageIsSubmerged(0 To NBOT) As Boolean

            ' VelVe_H and VelVe_K start at zero. If the user declines at a prompt, the jump to
            ' PassPressures skips the final loop, so EQ_PassToWall receives all zeros.
            Dim VelVe_H() As Double = New Double(0 To NBOT) {}, VelVe_K() As Double = New Double(0 To NBOT) {}

            Dim gW As Double
            gW = GWT.g * MyI.ConvG
            Dim GAMMAwestL As Double = MODwater.Y_water(MyN, ST.Water, MyW.RES.x, MyW.RES.x)
            Dim GAMMAwestR As Double = MODwater.Y_water(MyN, ST.Water, MyW.RES.x + MyW.RES.W, MyW.RES.x + MyW.RES.W)

            Dim EQ_AH, EQ_AZ, kh As Double

            ' Only the magnitude of Ax is used, so its sign has no effect on the coefficients. Az
            ' keeps its sign and later scales Kae through (1 - Az).
            EQ_AH = Math.Abs(ST.EQ_ax)
            EQ_AZ = ST.EQ_az
            kh = EQ_AH / (1 - EQ_AZ)

            ' The wall back is taken as vertical: pi/2 radians, printed as 90 deg.
            Dim WallBetaRAD As Double = Math.PI / 2
            tempECHO = tempECHO & vbCrLf & MySpaceS & "* " & TEMPSTRMsg2 & vbCrLf
            tempECHO = tempECHO & MySpaceS & "* " & TEMPSTRMsg & vbCrLf
            tempECHO = tempECHO & MySpaceS & "* Ax= " & Math.Round(EQ_AH, 3) & "g, Az= " & Math.Round(EQ_AZ, 3) & "g, BetaWall= " & Math.Round(WallBetaRAD * 180 / Math.PI, 1) & "deg, AlphaSurface= " & Math.Round(AlphaSurface * 180 / Math.PI, 1) & "deg" & vbCrLf
            ' Soils is indexed by the soil index, so -1 cannot match any soil that prints. The
            ' first node evaluated therefore always writes a sample calculation.
            Dim oldSoilIndex As Integer = -1
            Dim YSUR As Double
            If DR_SIDE <= 0 Then
                YSUR = Y_SurfaceNoWalls(MyW.x, ST)
                For i = 0 To NBOT
                    ' Nodes whose vertical stress is negative get zero in both Ps and PsK and are
                    ' never passed to the coefficient routines.
                    If MyW.SvL(i, MyN) >= 0 Then
                        Dim sigmav As Double = MyW.SvL(i, MyN)
                        Dim sigmaUnit As String = "v.tot"
                        ' Any value other than -1, 0 or 1 leaves StageIsSubmerged(i) as it was:
                        ' False on the first pass at a node, or the I-pass result on the J pass.
                        Select Case MyPermeabilityCheck
                            Case -1
                                StageIsSubmerged(i) = SoilIsDynamicallyPerviousEC8(MyW.SpLI(i).Kx(MyN), MyI)

                            Case 1

                                StageIsSubmerged(i) = True
                            Case 0
                                StageIsSubmerged(i) = False
                        End Select
                        ' sigmav keeps the SvL value in both cases; the pervious flag changes the
                        ' unit label in the XML formula and the flag given to Mononobe_Kae.
                        If StageIsSubmerged(i) Then
                            sigmav = MyW.SvL(i, MyN)
                            sigmaUnit = "v.eff"
                        End If

                        FR_DEG = MyW.SpLI(i).Fr(MyN)
                        WallDeltaRAD = 0R
                        ' Wall friction stays zero unless the stage enables it, and then it is
                        ' derived from this node's FR_DEG.
                        If ST.UseWallFRA Then WallDeltaRAD = ST.Return_ActiveWallFrictionDeltaRAD(FR_DEG)
                        ' The call runs with XML output off and returns ERRORS by reference; False
                        ' in ERRORS is treated below as "equation not applicable".
                        Kae(i) = Mononobe_Kae(EQ_AH, EQ_AZ,
                                                    StageIsSubmerged(i), MyW.SpLI(i).IsSubmerged(MyN), MyW.SpLI(i).gT(MyN), MyW.SpLI(i).gD(MyN),
                                                   gW, WallBetaRAD, FR_DEG, WallDeltaRAD, AlphaSurface, True, True, ERRORS, False, MyXML)

                        Ka(i) = Coulomb_Ka(FR_DEG, WallBetaRAD, AlphaSurface, WallDeltaRAD, True, True)
                        ' The question is asked at most once per call. After a Yes the flag is
                        ' latched, and later failures on either pass or side go on without a
                        ' prompt. A No jumps to PassPressures, skipping the thrust, the
                        ' distribution and the clamping.
                        If ERRORS = False And KAE_SMALLER_THAN_POINOVIC_YES = False Then
                            TEMPSTRMsg = "Mononobe equation is not applicable, in stage " & CStr(MyN)
                            TEMPSTRMsg = TEMPSTRMsg & " Would you like to continue and use KaE= 1?"
                            If MsgBox(TEMPSTRMsg, MsgBoxStyle.YesNo, "Warning: Mononobe-Okabe Equation is not applicable") = MsgBoxResult.No Then GoTo PassPressures
                            KAE_SMALLER_THAN_POINOVIC_YES = True

                        End If
                        ' Example: sigmav = 100, Kae = 0.45, Az = 0.1 and Ka = 0.3 give
                        ' 100·0.45·0.9 - 100·0.3 = 40.5 - 30 = 10.5.
                        Ps(i) = sigmav * Kae(i) * (1 - EQ_AZ) - MyW.SvL(i, MyN) * Ka(i)
                        ' A sample is printed whenever the soil index changes and again at the
                        ' last node NBOT; the right-side loop prints only on a change.
                        If MyW.SpLI(i).SoilIndex(MyN) <> oldSoilIndex Or i = NBOT Then
                            oldSoilIndex = MyW.SpLI(i).SoilIndex(MyN)
                            tempECHO = tempECHO & MySpaceS & "* Soil type " & CStr(oldSoilIndex) & ", sample calculation for Mononobe Okabe, Soil type: " & Soils(oldSoilIndex).Name & ", at EL= " & CStr(MyW.RES.EL(i)) & MyI.UnitL & vbCrLf

                            If StageIsSubmerged(i) Then
                                tempECHO = tempECHO & MySpaceS & "*     Soil is treated as pervious" & vbCrLf
                            Else
                                tempECHO = tempECHO & MySpaceS & "*     Soil is treated as impervious" & vbCrLf
                            End If
                            tempECHO = tempECHO & MySpaceS & "*      FR= " & Math.Round(FR_DEG * 180 / Math.PI, 3) & "deg, Wall DFR= " & Math.Round(WallDeltaRAD * 180 / Math.PI, 3) & "deg, gT= " & Math.Round(MyW.SpLI(i).gT(MyN), 3) & ", gd= " & Math.Round(MyW.SpLI(i).gD(MyN), 3) & vbCrLf

                            tempECHO = tempECHO & MySpaceS & "*      Mononobe-Okabe Ka.MO= " & Math.Round(Kae(i), 3) & ", Coulomb Ka.coul= " & Math.Round(Ka(i), 3) & vbCrLf
                            If KAE_SMALLER_THAN_POINOVIC_YES Then tempECHO = tempECHO & MySpaceS & "      Mononobe-Okabe equation not truly applicable (high Ax relative to friction), user though forces value Ka.MO=1 (approximate)." & vbCrLf
                            If OptRecordXML Then
                                MyXML.Add_SimpleText("Sample Mononobe-Okabe calculation at El. " & Math.Round(MyW.RES.EL(i), 3) & ", soil type: " & Soils(MyW.SpLI(i).SoilIndex(MyN)).Name)
                                'Need to recalculate Kae here because otherwise it does not spit out the formulas
                                Mononobe_Kae(EQ_AH, EQ_AZ,
                                                            StageIsSubmerged(i), MyW.SpLI(i).IsSubmerged(MyN), MyW.SpLI(i).gT(MyN), MyW.SpLI(i).gD(MyN),
                                                           gW, WallBetaRAD, FR_DEG, WallDeltaRAD, AlphaSurface, True, True, ERRORS, True, MyXML)
                                ' Both calls here only write formulas to MyXML. Their results are
                                ' discarded, so Ps(i) keeps the value computed above.
                                Coulomb_Ka(FR_DEG, WallBetaRAD, AlphaSurface, WallDeltaRAD, True, True, MyXML)

                                ' The five parts form the displayed formula sigma·Kae·(1 - Az) -
                                ' sigma.v.eff·Ka.coul, shown with the already computed value
                                ' rounded to three decimals.
                                Dim AA(0 To 4) As String
                                AA(0) = MyXML.Return_OneParameter(GREEK_Sigma, sigmaUnit, "")
                                AA(1) = MyXML.Return_OneParameter("K", "ae.h", "")
                                AA(2) = MyXML.Return_OneParameter("(1 - A", "z", "")
                                AA(3) = MyXML.Return_OneParameter(") - " & GREEK_Sigma, "v.eff", "")
                                AA(4) = MyXML.Return_OneParameter("K", "a.h.Coulomb", "")
                                MyXML.Add_GenericEquations("q", "eq.(" & Math.Round(MyW.RES.EL(i), 3) & ")", AA, Math.Round(Ps(i), 3), MyI.UnitS & " (seismic surcharge not distributed yet)")
                                If KAE_SMALLER_THAN_POINOVIC_YES Then
                                    MyXML.Add_SimpleText("Mononobe-Okabe equation not truly applicable (high Ax relative to friction), user selected value Ka.MO=1 (approximate).")
                                End If
                            End If
                        End If

                        '''''''''''''''''''
                        sigmav = MyW.SvL(i, MyN)
                        ' The J pass repeats the calculation at the same node from the SpLJ
                        ' entries, with its own Kx, friction and unit weights, and fills KaeK, KaK
                        ' and PsK.
                        sigmaUnit = "v.tot"
                        Select Case MyPermeabilityCheck
                            Case -1
                                StageIsSubmerged(i) = SoilIsDynamicallyPerviousEC8(MyW.SpLJ(i).Kx(MyN), MyI)

                            Case 1

                                StageIsSubmerged(i) = True
                            Case 0
                                StageIsSubmerged(i) = False
                        End Select
                        If StageIsSubmerged(i) Then
                            sigmav = MyW.SvL(i, MyN)
                            sigmaUnit = "v.eff"
                        End If

                        FR_DEG = MyW.SpLJ(i).Fr(MyN)
                        WallDeltaRAD = 0R
                        If ST.UseWallFRA Then WallDeltaRAD = ST.Return_ActiveWallFrictionDeltaRAD(FR_DEG)
                        KaeK(i) = Mononobe_Kae(EQ_AH, EQ_AZ,
                                                    StageIsSubmerged(i), MyW.SpLJ(i).IsSubmerged(MyN), MyW.SpLJ(i).gT(MyN), MyW.SpLJ(i).gD(MyN),
                                                   gW, WallBetaRAD, FR_DEG, WallDeltaRAD, AlphaSurface, True, True, ERRORS, False, MyXML)
                        KaK(i) = Coulomb_Ka(FR_DEG, WallBetaRAD, AlphaSurface, WallDeltaRAD, True, True)
                        If ERRORS = False And KAE_SMALLER_THAN_POINOVIC_YES = False Then
                            TEMPSTRMsg = "Mononobe equation is not applicable, in stage " & CStr(MyN)
                            TEMPSTRMsg = TEMPSTRMsg & " Would you like to continue and use KaE= 1 for all cases from now on?"
                            If MsgBox(TEMPSTRMsg, MsgBoxStyle.YesNo, "Warning: Mononobe-Okabe Equation is not applicable") = MsgBoxResult.No Then GoTo PassPressures
                            KAE_SMALLER_THAN_POINOVIC_YES = True

                        End If

                        ' PsK is formed exactly like Ps but from the J-pass coefficients, and
                        ' later serves as the upper end of each integration segment.
                        PsK(i) = sigmav * KaeK(i) * (1 - EQ_AZ) - MyW.SvL(i, MyN) * KaK(i)

                        If oldSoilIndex <> MyW.SpLJ(i).SoilIndex(MyN) Then
                            oldSoilIndex = MyW.SpLJ(i).SoilIndex(MyN)
                            If OptRecordXML Then
                                MyXML.Add_SimpleText("Sample Mononobe-Okabe calculation at El. " & Math.Round(MyW.RES.EL(i), 3) & ", soil type: " & Soils(MyW.SpLJ(i).SoilIndex(MyN)).Name)

                                ' KaeK(i) and KaK(i) are overwritten here after PsK(i) was formed,
                                ' so the pressure is not affected by this XML recalculation.
                                KaeK(i) = Mononobe_Kae(EQ_AH, EQ_AZ,
                                                                StageIsSubmerged(i), MyW.SpLJ(i).IsSubmerged(MyN), MyW.SpLJ(i).gT(MyN), MyW.SpLJ(i).gD(MyN),
                                                                gW, WallBetaRAD, FR_DEG, WallDeltaRAD, AlphaSurface, True, True, ERRORS, True, MyXML)
                                KaK(i) = Coulomb_Ka(FR_DEG, WallBetaRAD, AlphaSurface, WallDeltaRAD, True, True, MyXML)

                                Dim AA(0 To 4) As String
                                AA(0) = MyXML.Return_OneParameter(GREEK_Sigma, sigmaUnit, "")
                                AA(1) = MyXML.Return_OneParameter("K", "ae.h", "")
                                AA(2) = MyXML.Return_OneParameter("(1 - A", "z", "")
                                AA(3) = MyXML.Return_OneParameter(") - " & GREEK_Sigma, "v.eff", "")
                                AA(4) = MyXML.Return_OneParameter("K", "a.h.Coulomb", "")
                                MyXML.Add_GenericEquations("q", "eq.(" & Math.Round(MyW.RES.EL(i), 3) & ")", AA, Math.Round(PsK(i), 3), MyI.UnitS & " (seismic surcharge not distributed yet)")
                                If KAE_SMALLER_THAN_POINOVIC_YES Then
                                    MyXML.Add_SimpleText("Mononobe-Okabe equation not truly applicable (high Ax relative to friction), user selected value Ka.MO=1 (approximate).")
                                End If
                            End If
                        End If
                    Else
                        ' Both profiles are zeroed so that the integration treats this node as
                        ' carrying no seismic pressure.
                        Ps(i) = 0.0#
                        PsK(i) = 0.0#
                    End If
                Next i
            Else
                ' The right-side branch mirrors the left one with SvR, SpRI and SpRJ in place of
                ' SvL, SpLI and SpLJ.
                YSUR = Y_SurfaceNoWalls(MyW.RES.x + MyW.RES.W, ST)
                For i = 0 To NBOT
                    If MyW.SvR(i, MyN) >= 0 Then
                        Dim sigmav As Double = MyW.SvR(i, MyN)
                        Dim sigmaUnit As String = "v.tot"
                        Select Case MyPermeabilityCheck
                            Case -1
                                StageIsSubmerged(i) = SoilIsDynamicallyPerviousEC8(MyW.SpRI(i).Kx(MyN), MyI)

                            Case 1

                                StageIsSubmerged(i) = True
                            Case 0
                                StageIsSubmerged(i) = False

                        End Select
                        If StageIsSubmerged(i) Then
                            sigmav = MyW.SvR(i, MyN)
                            sigmaUnit = "v.eff"
                        End If
                        FR_DEG = MyW.SpRI(i).Fr(MyN)
                        WallDeltaRAD = 0R
                        If ST.UseWallFRA Then WallDeltaRAD = ST.Return_ActiveWallFrictionDeltaRAD(FR_DEG)


                        Kae(i) = Mononobe_Kae(EQ_AH, EQ_AZ,
                                                    StageIsSubmerged(i), MyW.SpRI(i).IsSubmerged(MyN), MyW.SpRI(i).gT(MyN), MyW.SpRI(i).gD(MyN),
                                                   gW, WallBetaRAD, FR_DEG, WallDeltaRAD, AlphaSurface, True, True, ERRORS, False, MyXML)

                        Ka(i) = Coulomb_Ka(FR_DEG, WallBetaRAD, AlphaSurface, WallDeltaRAD, True, True)
                        If ERRORS = False And KAE_SMALLER_THAN_POINOVIC_YES = False Then
                            TEMPSTRMsg = "Mononobe equation is not applicable, in stage " & CStr(MyN)
                            TEMPSTRMsg = TEMPSTRMsg & " Would you like to continue and use KaE= 1?"
                            If MsgBox(TEMPSTRMsg, MsgBoxStyle.YesNo, "Warning: Mononobe-Okabe Equation is not applicable") = MsgBoxResult.No Then GoTo PassPressures
                            KAE_SMALLER_THAN_POINOVIC_YES = True

                        End If
                        ' Same increment as on the left side: SvR scaled by Kae·(1 - Az), minus
                        ' the Coulomb active share SvR·Ka.
                        Ps(i) = sigmav * Kae(i) * (1 - EQ_AZ) - MyW.SvR(i, MyN) * Ka(i)

                        ' Unlike the left loop, no sample is forced at NBOT; one appears only when
                        ' the soil index changes.
                        If oldSoilIndex <> MyW.SpRI(i).SoilIndex(MyN) Then
                            oldSoilIndex = MyW.SpRI(i).SoilIndex(MyN)
                            tempECHO = tempECHO & MySpaceS & "* Soil " & CStr(oldSoilIndex) & ", sample calculation for Mononobe Okabe, Soil type: " & Soils(oldSoilIndex).Name & ", at EL= " & CStr(MyW.RES.EL(i)) & MyI.UnitL & vbCrLf

                            If StageIsSubmerged(i) Then
                                tempECHO = tempECHO & MySpaceS & "*     Soil is treated as pervious" & vbCrLf
                            Else
                                tempECHO = tempECHO & MySpaceS & "*     Soil is treated as impervious" & vbCrLf
                            End If
                            tempECHO = tempECHO & MySpaceS & "*      FR= " & Math.Round(FR_DEG * 180 / Math.PI, 3) & "deg, Wall DFR= " & Math.Round(WallDeltaRAD * 180 / Math.PI, 3) & "deg, " & " gT= " & Math.Round(MyW.SpRI(i).gT(MyN), 3) & ", gd= " & Math.Round(MyW.SpRI(i).gD(MyN), 3) & vbCrLf
                            tempECHO = tempECHO & MySpaceS & "*      Mononobe-Okabe Ka.MO= " & Math.Round(Kae(i), 3) & ", Coulomb Ka.coul= " & Math.Round(Ka(i), 3) & vbCrLf
                            If KAE_SMALLER_THAN_POINOVIC_YES Then tempECHO = tempECHO & MySpaceS & "      Mononobe-Okabe equation not truly applicable (high Ax relative to friction), user though forces value Ka.MO=1 (approximate)." & vbCrLf
                            If OptRecordXML Then
                                MyXML.Add_SimpleText("Sample Mononobe-Okabe calculation at El. " & Math.Round(MyW.RES.EL(i), 3) & ", soil type: " & Soils(MyW.SpRI(i).SoilIndex(MyN)).Name)
                                'Need to recalculate Kae here because otherwise it does not spit out the formulas
                                Kae(i) = Mononobe_Kae(EQ_AH, EQ_AZ,
                                                            StageIsSubmerged(i), MyW.SpRI(i).IsSubmerged(MyN), MyW.SpRI(i).gT(MyN), MyW.SpRI(i).gD(MyN),
                                                           gW, WallBetaRAD, FR_DEG, WallDeltaRAD, AlphaSurface, True, True, ERRORS, True, MyXML)
                                ' Kae(i) and Ka(i) are replaced after Ps(i) was computed, so the
                                ' stored pressure stays as computed above.
                                Ka(i) = Coulomb_Ka(FR_DEG, WallBetaRAD, AlphaSurface, WallDeltaRAD, True, True, MyXML)

                                Dim AA(0 To 4) As String
                                AA(0) = MyXML.Return_OneParameter(GREEK_Sigma, sigmaUnit, "")
                                AA(1) = MyXML.Return_OneParameter("K", "ae.h", "")
                                AA(2) = MyXML.Return_OneParameter("(1 - A", "z", "")
                                AA(3) = MyXML.Return_OneParameter(") - " & GREEK_Sigma, "v.eff", "")
                                AA(4) = MyXML.Return_OneParameter("K", "a.h.Coulomb", "")
                                MyXML.Add_GenericEquations("q", "eq.(" & Math.Round(MyW.RES.EL(i), 3) & ")", AA, Math.Round(Ps(i), 3), MyI.UnitS & " (seismic surcharge not distributed yet)")
                                If KAE_SMALLER_THAN_POINOVIC_YES Then
                                    MyXML.Add_SimpleText("Mononobe-Okabe equation not truly applicable (high Ax relative to friction), user selected value Ka.MO=1 (approximate).")
                                End If
                            End If
                        End If

                        '''''''''''''''''''
                        sigmav = MyW.SvR(i, MyN)
                        sigmaUnit = "v.tot"
                        Select Case MyPermeabilityCheck
                            Case -1
                                StageIsSubmerged(i) = SoilIsDynamicallyPerviousEC8(MyW.SpRJ(i).Kx(MyN), MyI)

                            Case 1

                                StageIsSubmerged(i) = True
                            Case 0
                                StageIsSubmerged(i) = False
                        End Select
                        If StageIsSubmerged(i) Then
                            sigmav = MyW.SvR(i, MyN)
                            sigmaUnit = "v.eff"
                        End If

                        FR_DEG = MyW.SpRJ(i).Fr(MyN)
                        WallDeltaRAD = 0R
                        If ST.UseWallFRA Then WallDeltaRAD = ST.Return_ActiveWallFrictionDeltaRAD(FR_DEG)
                        KaeK(i) = Mononobe_Kae(EQ_AH, EQ_AZ,
                                                    StageIsSubmerged(i), MyW.SpRJ(i).IsSubmerged(MyN), MyW.SpRJ(i).gT(MyN), MyW.SpRJ(i).gD(MyN),
                                                   gW, WallBetaRAD, FR_DEG, WallDeltaRAD, AlphaSurface, True, True, ERRORS, False, MyXML)
                        KaK(i) = Coulomb_Ka(FR_DEG, WallBetaRAD, AlphaSurface, WallDeltaRAD, True, True)
                        If ERRORS = False And KAE_SMALLER_THAN_POINOVIC_YES = False Then
                            TEMPSTRMsg = "Mononobe equation is not applicable, in stage " & CStr(MyN)
                            TEMPSTRMsg = TEMPSTRMsg & " Would you like to continue and use KaE= 1 for all cases from now on?"
                            If MsgBox(TEMPSTRMsg, MsgBoxStyle.YesNo, "Warning: Mononobe-Okabe Equation is not applicable") = MsgBoxResult.No Then GoTo PassPressures
                            KAE_SMALLER_THAN_POINOVIC_YES = True

                        End If
                        ' Right-side J profile, formed from KaeK and KaK exactly as PsK is on the
                        ' left side.
                        PsK(i) = sigmav * KaeK(i) * (1 - EQ_AZ) - MyW.SvR(i, MyN) * KaK(i)

                        If oldSoilIndex <> MyW.SpRJ(i).SoilIndex(MyN) Then
                            oldSoilIndex = MyW.SpRJ(i).SoilIndex(MyN)
                            If OptRecordXML Then
                                MyXML.Add_SimpleText("Sample Mononobe-Okabe calculation at El. " & Math.Round(MyW.RES.EL(i), 3) & ", soil type: " & Soils(MyW.SpRJ(i).SoilIndex(MyN)).Name)
                                ' The XML recalculation overwrites KaeK(i) after PsK(i) is set,
                                ' leaving the pressure unchanged.
                                KaeK(i) = Mononobe_Kae(EQ_AH, EQ_AZ,
                                                            StageIsSubmerged(i), MyW.SpRJ(i).IsSubmerged(MyN), MyW.SpRJ(i).gT(MyN), MyW.SpRJ(i).gD(MyN),
                                                           gW, WallBetaRAD, FR_DEG, WallDeltaRAD, AlphaSurface, True, True, ERRORS, True, MyXML)
                                KaK(i) = Coulomb_Ka(FR_DEG, WallBetaRAD, AlphaSurface, WallDeltaRAD, True, True, MyXML)

                                Dim AA(0 To 4) As String
                                AA(0) = MyXML.Return_OneParameter(GREEK_Sigma, sigmaUnit, "")
                                AA(1) = MyXML.Return_OneParameter("K", "ae.h", "")
                                AA(2) = MyXML.Return_OneParameter("(1 - A", "z", "")
                                AA(3) = MyXML.Return_OneParameter(") - " & GREEK_Sigma, "v.eff", "")
                                AA(4) = MyXML.Return_OneParameter("K", "a.h.Coulomb", "")
                                MyXML.Add_GenericEquations("q", "eq.(" & Math.Round(MyW.RES.EL(i), 3) & ")", AA, Math.Round(PsK(i), 3), MyI.UnitS & " (seismic surcharge not distributed yet)")
                                If KAE_SMALLER_THAN_POINOVIC_YES Then
                                    MyXML.Add_SimpleText("Mononobe-Okabe equation not truly applicable (high Ax relative to friction), user selected value Ka.MO=1 (approximate).")
                                End If
                            End If
                        End If
                    Else
                        Ps(i) = 0.0#
                        PsK(i) = 0.0#
                    End If
                Next i
            End If 'dr_side > 0 then

            ' Trapezoidal integration of the seismic pressure over each node segment from the top
            ' node down to NBOT, giving a force per unit wall length.
            Dim ZEq As Double = 0R
            Dim deltaZ As Double

            For i = 0 To NBOT - 1
                deltaZ = MyW.RES.EL(i) - MyW.RES.EL(i + 1)
                ZEq = ZEq + deltaZ * Math.Max(PsK(i) + Ps(i + 1), 0) / 2
            Next i
            tempECHO = tempECHO & MySpaceS & "*     TOTAL HORIZONTAL SEISMIC THRUST DUE TO SOIL Feqk= " & Math.Round(ZEq, 3) & MyI.UnitWL & vbCrLf

            If OptRecordXML Then
                MyXML.Add_SimpleEqual("F", "eqk", Math.Round(ZEq, MyI.RoundF), MyI.UnitF & " per " & MyI.UnitL & "(total soil seismic thrust)")
            End If


            ' The thrust, the surface node iSur and the bottom NBOT go to EQ_DistributeTrapezoid
            ' together with both profiles. DistributionH is read back afterwards for the XML
            ' report.
            EQ_DistributeTrapezoid(ST, MyW, iSur, DistributionH, ZEq, NBOT, NT, tempECHO, MySpaceS, Ps, PsK, MyI, OptRecordXML, MyXML)
            If OptRecordXML Then
                MyXML.Add_SimpleEqual("H", "", Math.Round(DistributionH, 3), MyI.UnitL)
            End If

            gW = GWT.g * MyI.ConvG

            Dim TEMPgW As Double = 1.0#

            Dim YSURFACE As Double
            Dim YSURFACE_2 As Double
            Dim TEMPYST As Double
            Dim YSURFACE_3 As Double
            If DR_SIDE = -1 Then 'left side
                YSURFACE = Y_SurfaceNoWalls(MyW.RES.x, ST)
                MyW.Nd()
                YSURFACE_2 = GAMMAwestL
                TEMPYST = MyW.RES.Top - MyW.RES.L
                YSURFACE_3 = TEMPYST
            ElseIf DR_SIDE = 1 Then '=right side
                YSURFACE = Y_SurfaceNoWalls(MyW.RES.x + MyW.RES.W, ST)
                MyW.Nd()
                YSURFACE_2 = GAMMAwestR
                TEMPYST = MyW.RES.Top - MyW.RES.L
                YSURFACE_3 = TEMPYST
            End If
            ' NT is reset to the full node count once the distribution has used it.
            NT = MyW.Nd

            Dim DeltaSURFACE As Double = Math.Max(YSURFACE_2 - YSURFACE, 0.0#)
            Dim DeltaSURFACE_3 As Double = Math.Max(YSURFACE_3 - TEMPYST, 0.0#)
            Dim o As Integer
            ' Because VelVe_H and VelVe_K start at zero, each ends up as max(Ps, 0) and max(PsK,
            ' 0). Example: Ps = -2 gives 0 and Ps = 3.5 gives 3.5.
            For o = 0 To NBOT
                VelVe_H(o) = Math.Max(Ps(o) + VelVe_H(o), 0.0#) 'it can go negative at extreme earthquake conditions
                VelVe_K(o) = Math.Max(PsK(o) + VelVe_K(o), 0.0#)
            Next o

' Reached either after the normal path or from a declined prompt, in which case the pressure
' arrays are still all zero.
PassPressures:
            ' NBOT may be the rock node rather than the wall bottom, so EQ_PassToWall receives
            ' only nodes 0 to NBOT.
            EQ_PassToWall(MyW, MyN, DR_SIDE, VelVe_H, VelVe_K, ST, NBOT)

        End Sub
    End Class

End Module

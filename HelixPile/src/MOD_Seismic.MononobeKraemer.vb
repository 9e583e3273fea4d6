Option Strict Off
Option Explicit On

Partial Module MOD_Seismic

    Partial Public Class SeismicWallResultCalculator

        ''' <summary>
        ''' MyN picks the stage column in every per-node array, such as SvL(i, MyN) and Fr(MyN).
        ''' DR_SIDE &lt;= 0 reads the left stresses and soil records, and a positive value reads the
        ''' right ones. tempECHO is extended in place, so the caller gets the echo text back.
        ''' </summary>
        Public Shared Sub CALC_EQ_R_MononobeKraemer(ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef ST As MOD_StageClass.Stage, ByRef GWT As MODwater.GroundWater, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyPermeabilityCheck As Integer, ByRef AlphaSurface As Double, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef Winst As MOD_WallResults.WallInstance, ByRef Soils As List(Of MODsoils.Soil))
            Dim iResLeft As Integer
            Dim BottomI, GO_iRes As Integer
            Dim mSTR As String
            Dim AlertPa As Boolean
            Dim HEq As Double

            'Defines the bottom of the wall
            BottomI = MOD_Walls.Find_iAtEL(MyW, ST.WallBottomActive)
            ' mSTR first carries the echo line giving where loads stop; it is reused later as
            ' prompt text, but only after being echoed.
            mSTR = "Seismic pressures are applied to the wall bottom at EL= " & Math.Round(MyW.RES.EL(BottomI), 3) & MyI.UnitL
            ' iResLeft is the surface node across from the side being loaded: the first SurfaceR
            ' point when DR_SIDE <= 0, otherwise the last SurfaceL point. It also feeds
            ' EQ_DistributeTrapezoid.
            If DR_SIDE <= 0 Then
                iResLeft = MOD_Walls.Find_iAtEL(MyW, ST.SurfaceR(0).Y)
            Else
                Dim iLeft = ST.SurfaceL.GetUpperBound(0)
                iResLeft = MOD_Walls.Find_iAtEL(MyW, ST.SurfaceL(iLeft).Y)
            End If

            ' With EQ_Hexc the load stops at that surface node instead of the wall bottom. A
            ' negative index leaves the routine before EQ_PassToWall, so the wall gets no seismic
            ' load in this case.
            If ST.EQ_Hexc Then
                BottomI = iResLeft
                If BottomI < 0 Then Exit Sub
                mSTR = "Seismic pressures are applied to the excavation at EL= " & Math.Round(MyW.RES.EL(BottomI), 3) & MyI.UnitL
            End If

            ' GO_iRes, the first loaded node, defaults to the stage's surface node iSUR(MyN).
            GO_iRes = MyW.RES.iSUR(MyN)
            Dim ElSLeft As Double = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
            Dim ElSRight As Double = ST.SurfaceR(0).Y
            ' When the far surface stands higher than the loaded side's surface, loading starts at
            ' the loaded side's own surface. For example, DR_SIDE = -1, ElSLeft = 5 and ElSRight =
            ' 8 put GO_iRes at EL 5. BottomI is also reset to the active wall bottom, which undoes
            ' any EQ_Hexc cut made above.
            If DR_SIDE = -1 Then
                If ElSRight > ElSLeft Then
                    GO_iRes = MOD_Walls.Find_iAtEL(MyW, ElSLeft)
                    BottomI = MOD_Walls.Find_iAtEL(MyW, ST.WallBottomActive)
                End If
            ElseIf DR_SIDE = 1 Then
                If ElSRight < ElSLeft Then
                    GO_iRes = MOD_Walls.Find_iAtEL(MyW, ElSRight)
                    BottomI = MOD_Walls.Find_iAtEL(MyW, ST.WallBottomActive)
                End If
            End If

            Dim GOstring As String = "Ground surface at EL= " & Math.Round(MyW.RES.EL(GO_iRes), 3) & MyI.UnitL

            Dim i As Integer
            ' With EQ_MO_TO_ROCK, nodes from GO_iRes down are scanned on the side's J record for
            ' the first SoilType equal to 5, which the echo calls top of rock. DR_SIDE = 0 matches
            ' neither case, so iRock stays -1 and nothing is trimmed.
            If ST.EQ_MO_TO_ROCK Then
                Dim iRock As Integer = -1
                Select Case DR_SIDE
                    Case -1
                        For i = GO_iRes To BottomI
                            If MyW.SpLJ(i).SoilType(MyN) = 5 Then
                                iRock = i
                                Exit For
                            End If
                        Next
                    Case 1
                        For i = GO_iRes To BottomI
                            If MyW.SpRJ(i).SoilType(MyN) = 5 Then
                                iRock = i
                                Exit For
                            End If
                        Next
                End Select
                ' The cut applies only below the ground node; rock found at GO_iRes itself, or no
                ' rock at all, leaves BottomI as it was.
                If iRock > GO_iRes Then
                    BottomI = iRock
                    tempECHO = tempECHO & MySpaceS & "* Seismic pressures with MO calculated to top of rock El. " & Math.Round(MyW.RES.EL(iRock), 3) & vbNewLine
                    If OptRecordXML Then
                        MyXML.Add_SimpleText("* Seismic pressures with MO calculated to top of rock El. " & Math.Round(MyW.RES.EL(iRock), 3))
                    End If
                End If
            End If

            ' These arrays are sized from the final BottomI, so all trimming of the range has to
            ' happen before this point; sigH and sigV span all Nd nodes instead.
            Dim kapL(BottomI) As Double
            Dim kapR(BottomI) As Double
            Dim kaL(BottomI) As Double
            Dim kaR(BottomI) As Double

            Dim IsPervious(BottomI) As Boolean

            ' aLeft and aRight start at zero, and that is what EQ_PassToWall receives if the user
            ' declines to continue.
            Dim aLeft(BottomI) As Double
            Dim aRight(BottomI) As Double

            Dim sigH(MyW.Nd) As Double
            Dim sigV(MyW.Nd) As Double
            Dim MySigmaStr As String
            Dim AlertA As Boolean = False

            Dim gammaW As Double
            ' gammaW is the water unit weight scaled by MyI.ConvG and is given to every
            ' Mononobe_Kae_KramerEquation call.
            gammaW = GWT.g * MyI.ConvG

            Dim ax As Double, ay As Double
            ST.GetLeftRightWaterElev(ax, ay, MyW.RES.x)

            ' Only the size of the horizontal coefficient is used, while the vertical one keeps
            ' its sign. Az = -0.1 makes the factor (1 - Az) equal 1.1, and Az = 0.1 makes it 0.9.
            Dim SeismicAccelerationR As Double = Math.Abs(ST.EQ_ax)
            Dim SeismicVerticalAccelerationR As Double = ST.EQ_ay

            ' BetaWall starts as a vertical back face of pi/2 radians. An inclined wall adds the
            ' converted Winst.BetaWall for DR_SIDE <= 0 and subtracts it otherwise, so one lean
            ' tilts oppositely for the two sides.
            Dim BetaWall As Double = Math.PI / 2
            If Winst.WallIsInclined Then
                If DR_SIDE <= 0 Then
                    BetaWall = BetaWall + Mod_Math.RAD(Winst.BetaWall)
                Else
                    BetaWall = BetaWall + -Mod_Math.RAD(Winst.BetaWall)
                End If
            End If

            tempECHO = tempECHO & vbNewLine & MySpaceS & "* " & GOstring & vbNewLine
            tempECHO = tempECHO & MySpaceS & "* " & mSTR & vbNewLine
            tempECHO = tempECHO & MySpaceS & "* Ax= " & Math.Round(SeismicAccelerationR, 3) & "g, Az= " & Math.Round(SeismicVerticalAccelerationR, 3) & "g, BetaWall= " & Math.Round(BetaWall * 180 / Math.PI, 1) & "deg, AlphaSurface= " & Math.Round((AlphaSurface * 180 / Math.PI), 1) & "deg" & vbNewLine

            Dim iSoil As Integer = -1

            If DR_SIDE <= 0 Then

                ' Each node is evaluated twice: from SpLI into kapL, kaL and sigH, then from SpLJ
                ' into kapR, kaR and sigV. A node with negative SvL gets zero in both arrays.
                For i = 0 To BottomI

                    Dim ks_v As Double
                    Dim DFR As Double
                    Dim FR As Double

                    If MyW.SvL(i, MyN) >= 0 Then
                        ks_v = MyW.SvL(i, MyN)
                        MySigmaStr = "v.tot"
                        ' Value -1 decides per node from the horizontal permeability Kx; 1 and 0
                        ' force the result. Any other value leaves IsPervious(i) at its default of
                        ' False.
                        Select Case MyPermeabilityCheck
                            Case -1
                                IsPervious(i) = SoilIsDynamicallyPerviousEC8(MyW.SpLI(i).Kx(MyN), MyI)
                            Case 1 'pervious
                                IsPervious(i) = True
                            Case 0 'impervious
                                IsPervious(i) = False
                        End Select
                        If IsPervious(i) Then
                            ks_v = MyW.SvL(i, MyN)
                            MySigmaStr = "v.eff"
                        End If
                        FR = MyW.SpLI(i).Fr(MyN)
                        DFR = 0.0
                        ' Wall friction DFR stays zero unless the stage sets UseWallFRA.
                        If ST.UseWallFRA Then DFR = MOD_DeepCalculator.Return_ActiveWallFrictionDeltaRAD(Winst, FR)

                        ' The call gets both unit weights, submergence and perviousness, and sets
                        ' AlertPa, which is checked right below. The False flag keeps this call
                        ' out of MyXML.
                        kapL(i) = Mononobe_Kae_KramerEquation(SeismicAccelerationR, SeismicVerticalAccelerationR, IsPervious(i), MyW.SpLI(i).IsSubmerged(MyN), MyW.SpLI(i).gT(MyN), MyW.SpLI(i).gD(MyN), gammaW, BetaWall, FR, DFR, AlphaSurface, True, True, AlertPa, False, MyXML)
                        kaL(i) = MODsoils.Coulomb_Ka(FR, BetaWall, AlphaSurface, DFR, True, True)

                        ' While AlertA is False, a False AlertPa raises the prompt. After a Yes,
                        ' AlertA stays True and no later node asks again. A No jumps to PassLoads,
                        ' skipping the thrust sum and leaving both load arrays at zero.
                        If AlertPa = False And AlertA = False Then
                            mSTR = "Mononobe equation is not applicable, in stage " & MyN
                            mSTR = mSTR & " Would you like to continue and use KaE= 1?"
                            If MsgBox(mSTR, MsgBoxStyle.YesNo, "Warning: Mononobe-Okabe Equation is not applicable") = MsgBoxResult.No Then GoTo PassLoads
                            AlertA = True
                        End If
                        ' The stored value is the increment over static conditions: ks_v times KaE
                        ' times (1 - Az), minus the static Coulomb pressure. For example, Sv =
                        ' 100, KaE = 0.40, Az = 0 and Ka = 0.30 give 40 - 30 = 10.
                        sigH(i) = ks_v * kapL(i) * (1 - SeismicVerticalAccelerationR) - MyW.SvL(i, MyN) * kaL(i)
                        Dim mysoil As Integer = MyW.SpLI(i).SoilIndex(MyN)
                        ' On this side a sample is also echoed at the bottom node even when the
                        ' soil is unchanged; the right-side loop checks only for a soil change.
                        If mysoil <> iSoil Or i = BottomI Then
                            iSoil = mysoil
                            tempECHO = tempECHO & MySpaceS & "* Soil type " & iSoil & ", sample calculation for Mononobe Okabe, Soil type: " & Soils(iSoil).Name & ", at EL= " & MyW.RES.EL(i) & MyI.UnitL & vbNewLine
                            If IsPervious(i) Then
                                tempECHO = tempECHO & MySpaceS & "*     Soil is treated as pervious" & vbNewLine
                            Else
                                tempECHO = tempECHO & MySpaceS & "*     Soil is treated as impervious" & vbNewLine
                            End If
                            tempECHO = tempECHO & MySpaceS & "*      FR= " & Math.Round(FR * 180 / Math.PI, 3) & "deg, Wall DFR= " & Math.Round(DFR * 180 / Math.PI, 3) & "deg, gT= " & Math.Round(MyW.SpLI(i).gT(MyN), 3) & ", gd= " & Math.Round(MyW.SpLI(i).gD(MyN), 3) & vbNewLine
                            tempECHO = tempECHO & MySpaceS & "*      Mononobe-Okabe Ka.MO= " & Math.Round(kapL(i), 3) & ", Coulomb Ka.coul= " & Math.Round(kaL(i), 3) & vbNewLine
                            If AlertA Then
                                tempECHO = tempECHO & MySpaceS & "      Mononobe-Okabe equation not truly applicable (high Ax relative to friction), user though forces value Ka.MO=1 (approximate)." & vbNewLine
                            End If

                            If OptRecordXML Then
                                MyXML.Add_SimpleText("Sample Mononobe-Okabe calculation at El. " & Math.Round(MyW.RES.EL(i), 3) & ", soil type: " & Soils(MyW.SpLI(i).SoilIndex(MyN)).Name)
                                ' This repeats the call with the recording flag True so its steps
                                ' are written into MyXML. The return value is dropped, so kapL(i)
                                ' keeps the first result.
                                Mononobe_Kae_KramerEquation(SeismicAccelerationR, SeismicVerticalAccelerationR, IsPervious(i), MyW.SpLI(i).IsSubmerged(MyN), MyW.SpLI(i).gT(MyN), MyW.SpLI(i).gD(MyN), gammaW, BetaWall, FR, DFR, AlphaSurface, True, True, AlertPa, True, MyXML)
                                MODsoils.Coulomb_Ka(FR, BetaWall, AlphaSurface, DFR, True, True, MyXML)

                                ' myEqueE holds the five displayed factors of the pressure formula
                                ' in order, for Add_GenericEquations to lay out.
                                Dim myEqueE(4) As String
                                myEqueE(0) = MyXML.Return_OneParameter(Mod_Math.GREEK_Sigma, MySigmaStr, "")
                                myEqueE(1) = MyXML.Return_OneParameter("K", "ae.h", "")
                                myEqueE(2) = MyXML.Return_OneParameter("(1 - A", "z", "")
                                myEqueE(3) = MyXML.Return_OneParameter(") - " & Mod_Math.GREEK_Sigma, "v.eff", "")
                                myEqueE(4) = MyXML.Return_OneParameter("K", "a.h.Coulomb", "")

                                MyXML.Add_GenericEquations("q", "eq.(" & Math.Round(MyW.RES.EL(i), 3) & ")", myEqueE, Math.Round(sigH(i), 3), MyI.UnitS & " (seismic surcharge not distributed yet)")
                                If AlertA Then MyXML.Add_SimpleText("Mononobe-Okabe equation not truly applicable (high Ax relative to friction), user selected value Ka.MO=1 (approximate).")

                            End If
                        End If

                        ' The second pass at the same node uses the J record and overwrites
                        ' IsPervious(i), so after the loop that array reflects the J records.
                        ks_v = MyW.SvL(i, MyN)
                        MySigmaStr = "v.tot"
                        Select Case MyPermeabilityCheck
                            Case -1
                                IsPervious(i) = SoilIsDynamicallyPerviousEC8(MyW.SpLJ(i).Kx(MyN), MyI)
                            Case 1
                                IsPervious(i) = True
                            Case 0
                                IsPervious(i) = False
                        End Select

                        If IsPervious(i) Then
                            ks_v = MyW.SvL(i, MyN)
                            MySigmaStr = "v.eff"
                        End If
                        FR = MyW.SpLJ(i).Fr(MyN)
                        DFR = 0.0
                        If ST.UseWallFRA Then DFR = MOD_DeepCalculator.Return_ActiveWallFrictionDeltaRAD(Winst, FR)

                        kapR(i) = Mononobe_Kae_KramerEquation(SeismicAccelerationR, SeismicVerticalAccelerationR, IsPervious(i), MyW.SpLJ(i).IsSubmerged(MyN), MyW.SpLJ(i).gT(MyN), MyW.SpLJ(i).gD(MyN), gammaW, BetaWall, FR, DFR, AlphaSurface, True, True, AlertPa, False, MyXML)
                        kaR(i) = MODsoils.Coulomb_Ka(FR, BetaWall, AlphaSurface, DFR, True, True)

                        If AlertPa = False And AlertA = False Then
                            mSTR = "Mononobe equation is not applicable, in stage " & MyN
                            mSTR = mSTR & " Would you like to continue and use KaE= 1 for all cases from now on?"
                            If MsgBox(mSTR, MsgBoxStyle.YesNo, "Warning: Mononobe-Okabe Equation is not applicable") = MsgBoxResult.No Then GoTo PassLoads
                            AlertA = True
                        End If

                        ' Same formula as for sigH, but with the J record's coefficients; the
                        ' result goes into sigV.
                        sigV(i) = ks_v * kapR(i) * (1 - SeismicVerticalAccelerationR) - MyW.SvL(i, MyN) * kaR(i)

                        If iSoil <> MyW.SpLJ(i).SoilIndex(MyN) Then
                            iSoil = MyW.SpLJ(i).SoilIndex(MyN)
                            If OptRecordXML Then
                                MyXML.Add_SimpleText("Sample Mononobe-Okabe calculation at El. " & Math.Round(MyW.RES.EL(i), 3) & ", soil type: " & Soils(MyW.SpLJ(i).SoilIndex(MyN)).Name)
                                kapR(i) = Mononobe_Kae_KramerEquation(SeismicAccelerationR, SeismicVerticalAccelerationR, IsPervious(i), MyW.SpLJ(i).IsSubmerged(MyN), MyW.SpLJ(i).gT(MyN), MyW.SpLJ(i).gD(MyN), gammaW, BetaWall, FR, DFR, AlphaSurface, True, True, AlertPa, True, MyXML)
                                kaR(i) = MODsoils.Coulomb_Ka(FR, BetaWall, AlphaSurface, DFR, True, True, MyXML)

                                Dim myEqueE(4) As String
                                myEqueE(0) = MyXML.Return_OneParameter(Mod_Math.GREEK_Sigma, MySigmaStr, "")
                                myEqueE(1) = MyXML.Return_OneParameter("K", "ae.h", "")
                                myEqueE(2) = MyXML.Return_OneParameter("(1 - A", "z", "")
                                myEqueE(3) = MyXML.Return_OneParameter(") - " & Mod_Math.GREEK_Sigma, "v.eff", "")
                                myEqueE(4) = MyXML.Return_OneParameter("K", "a.h.Coulomb", "")

                                MyXML.Add_GenericEquations("q", "eq.(" & Math.Round(MyW.RES.EL(i), 3) & ")", myEqueE, Math.Round(sigV(i), 3), MyI.UnitS & " (seismic surcharge not distributed yet)")
                                If AlertA Then MyXML.Add_SimpleText("Mononobe-Okabe equation not truly applicable (high Ax relative to friction), user selected value Ka.MO=1 (approximate).")

                            End If
                        End If
                    Else
                        sigH(i) = 0
                        sigV(i) = 0
                    End If
                Next

            Else
                'FOR RIGHT OR BOTH
                For i = 0 To BottomI
                    If MyW.SvR(i, MyN) >= 0 Then
                        Dim ks_v = MyW.SvR(i, MyN)
                        MySigmaStr = "v.tot"
                        'Define dynamic effective stress
                        Select Case MyPermeabilityCheck
                            Case -1
                                IsPervious(i) = SoilIsDynamicallyPerviousEC8(MyW.SpRI(i).Kx(MyN), MyI)
                            Case 1
                                IsPervious(i) = True
                            Case 0
                                IsPervious(i) = False
                        End Select

                        If IsPervious(i) Then
                            ks_v = MyW.SvR(i, MyN)
                            MySigmaStr = "v.eff"
                        End If
                        Dim FR = MyW.SpRI(i).Fr(MyN)
                        Dim DFR As Double = 0.0
                        If ST.UseWallFRA Then DFR = MOD_DeepCalculator.Return_ActiveWallFrictionDeltaRAD(Winst, FR)

                        kapL(i) = Mononobe_Kae_KramerEquation(SeismicAccelerationR, SeismicVerticalAccelerationR, IsPervious(i), MyW.SpRI(i).IsSubmerged(MyN), MyW.SpRI(i).gT(MyN), MyW.SpRI(i).gD(MyN), gammaW, BetaWall, FR, DFR, AlphaSurface, True, True, AlertPa, False, MyXML)
                        kaL(i) = MODsoils.Coulomb_Ka(FR, BetaWall, AlphaSurface, DFR, True, True)

                        If AlertPa = False And AlertA = False Then
                            mSTR = "Mononobe equation is not applicable, in stage " & MyN
                            mSTR = mSTR & " Would you like to continue and use KaE= 1?"
                            If MsgBox(mSTR, MsgBoxStyle.YesNo, "Warning: Mononobe-Okabe Equation is not applicable") = MsgBoxResult.No Then GoTo PassLoads
                            AlertA = True
                        End If

                        sigH(i) = ks_v * kapL(i) * (1 - SeismicVerticalAccelerationR) - MyW.SvR(i, MyN) * kaL(i)
                        Dim mysoil As Integer = MyW.SpRI(i).SoilIndex(MyN)
                        ' Here a sample is echoed only when the soil index changes.
                        If mysoil <> iSoil Then
                            iSoil = mysoil
                            tempECHO = tempECHO & MySpaceS & "* Soil " & iSoil & ", sample calculation for Mononobe Okabe, Soil type: " & Soils(iSoil).Name & ", at EL= " & MyW.RES.EL(i) & MyI.UnitL & vbNewLine
                            If IsPervious(i) Then
                                tempECHO = tempECHO & MySpaceS & "*     Soil is treated as pervious" & vbNewLine
                            Else
                                tempECHO = tempECHO & MySpaceS & "*     Soil is treated as impervious" & vbNewLine
                            End If
                            tempECHO = tempECHO & MySpaceS & "*      FR= " & Math.Round(FR * 180 / Math.PI, 3) & "deg, Wall DFR= " & Math.Round(DFR * 180 / Math.PI, 3) & "deg, " & " gT= " & Math.Round(MyW.SpRI(i).gT(MyN), 3) & ", gd= " & Math.Round(MyW.SpRI(i).gD(MyN), 3) & vbNewLine
                            tempECHO = tempECHO & MySpaceS & "*      Mononobe-Okabe Ka.MO= " & Math.Round(kapL(i), 3) & ", Coulomb Ka.coul= " & Math.Round(kaL(i), 3) & vbNewLine
                            If AlertA Then
                                tempECHO = tempECHO & MySpaceS & "      Mononobe-Okabe equation not truly applicable (high Ax relative to friction), user though forces value Ka.MO=1 (approximate)." & vbNewLine
                            End If

                            If OptRecordXML Then

                                MyXML.Add_SimpleText("Sample Mononobe-Okabe calculation at El. " & Math.Round(MyW.RES.EL(i), 3) & ", soil type: " & Soils(MyW.SpRI(i).SoilIndex(MyN)).Name)

                                ' This recorded rerun overwrites kapL(i) and kaL(i), after sigH(i)
                                ' has been computed from the first call.
                                kapL(i) = Mononobe_Kae_KramerEquation(SeismicAccelerationR, SeismicVerticalAccelerationR, IsPervious(i), MyW.SpRI(i).IsSubmerged(MyN), MyW.SpRI(i).gT(MyN), MyW.SpRI(i).gD(MyN), gammaW, BetaWall, FR, DFR, AlphaSurface, True, True, AlertPa, True, MyXML)
                                kaL(i) = MODsoils.Coulomb_Ka(FR, BetaWall, AlphaSurface, DFR, True, True, MyXML)

                                Dim myEqueE(4) As String
                                myEqueE(0) = MyXML.Return_OneParameter(Mod_Math.GREEK_Sigma, MySigmaStr, "")
                                myEqueE(1) = MyXML.Return_OneParameter("K", "ae.h", "")
                                myEqueE(2) = MyXML.Return_OneParameter("(1 - A", "z", "")
                                myEqueE(3) = MyXML.Return_OneParameter(") - " & Mod_Math.GREEK_Sigma, "v.eff", "")
                                myEqueE(4) = MyXML.Return_OneParameter("K", "a.h.Coulomb", "")

                                MyXML.Add_GenericEquations("q", "eq.(" & Math.Round(MyW.RES.EL(i), 3) & ")", myEqueE, Math.Round(sigH(i), 3), MyI.UnitS & " (seismic surcharge not distributed yet)")
                                If AlertA Then MyXML.Add_SimpleText("Mononobe-Okabe equation not truly applicable (high Ax relative to friction), user selected value Ka.MO=1 (approximate).")

                            End If
                        End If
                        ks_v = MyW.SvR(i, MyN)
                        MySigmaStr = "v.tot"
                        'Define dynamic effective stress
                        Select Case MyPermeabilityCheck
                            Case -1
                                IsPervious(i) = SoilIsDynamicallyPerviousEC8(MyW.SpRJ(i).Kx(MyN), MyI)
                            Case 1
                                IsPervious(i) = True
                            Case 0
                                IsPervious(i) = False
                        End Select
                        If IsPervious(i) Then
                            ks_v = MyW.SvR(i, MyN)
                            MySigmaStr = "v.eff"
                        End If
                        FR = MyW.SpRJ(i).Fr(MyN)
                        DFR = 0.0
                        If ST.UseWallFRA Then DFR = MOD_DeepCalculator.Return_ActiveWallFrictionDeltaRAD(Winst, FR)

                        kapR(i) = Mononobe_Kae_KramerEquation(SeismicAccelerationR, SeismicVerticalAccelerationR, IsPervious(i), MyW.SpRJ(i).IsSubmerged(MyN), MyW.SpRJ(i).gT(MyN), MyW.SpRJ(i).gD(MyN), gammaW, BetaWall, FR, DFR, AlphaSurface, True, True, AlertPa, False, MyXML)
                        kaR(i) = MODsoils.Coulomb_Ka(FR, BetaWall, AlphaSurface, DFR, True, True)

                        If AlertPa = False And AlertA = False Then
                            mSTR = "Mononobe equation is not applicable, in stage " & MyN
                            mSTR = mSTR & " Would you like to continue and use KaE= 1 for all cases from now on?"
                            If MsgBox(mSTR, MsgBoxStyle.YesNo, "Warning: Mononobe-Okabe Equation is not applicable") = MsgBoxResult.No Then GoTo PassLoads
                            AlertA = True
                        End If

                        sigV(i) = ks_v * kapR(i) * (1 - SeismicVerticalAccelerationR) - MyW.SvR(i, MyN) * kaR(i)

                        If iSoil <> MyW.SpRJ(i).SoilIndex(MyN) Then
                            iSoil = MyW.SpRJ(i).SoilIndex(MyN)
                            If OptRecordXML Then
                                MyXML.Add_SimpleText("Sample Mononobe-Okabe calculation at El. " & Math.Round(MyW.RES.EL(i), 3) & ", soil type: " & Soils(MyW.SpRJ(i).SoilIndex(MyN)).Name)

                                kapR(i) = Mononobe_Kae_KramerEquation(SeismicAccelerationR, SeismicVerticalAccelerationR, IsPervious(i), MyW.SpRJ(i).IsSubmerged(MyN), MyW.SpRJ(i).gT(MyN), MyW.SpRJ(i).gD(MyN), gammaW, BetaWall, FR, DFR, AlphaSurface, True, True, AlertPa, True, MyXML)
                                kaR(i) = MODsoils.Coulomb_Ka(FR, BetaWall, AlphaSurface, DFR, True, True, MyXML)

                                Dim myEqueE(4) As String
                                myEqueE(0) = MyXML.Return_OneParameter(Mod_Math.GREEK_Sigma, MySigmaStr, "")
                                myEqueE(1) = MyXML.Return_OneParameter("K", "ae.h", "")
                                myEqueE(2) = MyXML.Return_OneParameter("(1 - A", "z", "")
                                myEqueE(3) = MyXML.Return_OneParameter(") - " & Mod_Math.GREEK_Sigma, "v.eff", "")
                                myEqueE(4) = MyXML.Return_OneParameter("K", "a.h.Coulomb", "")

                                MyXML.Add_GenericEquations("q", "eq.(" & Math.Round(MyW.RES.EL(i), 3) & ")", myEqueE, Math.Round(sigV(i), 3), MyI.UnitS & " (seismic surcharge not distributed yet)")
                                If AlertA Then MyXML.Add_SimpleText("Mononobe-Okabe equation not truly applicable (high Ax relative to friction), user selected value Ka.MO=1 (approximate).")

                            End If
                        End If

                    Else
                        sigH(i) = 0
                        sigV(i) = 0
                    End If
                Next

            End If

            Dim Dst As Double, FTotalU As Double
            ' The total thrust is a trapezoid sum over node intervals. Each interval pairs sigV at
            ' its upper node with sigH at its lower node and clips the pair at zero; Dst is
            ' positive when elevation falls with index. For example, EL 10 to 9 (Dst = 1) with
            ' sigV(i) = 4 and sigH(i+1) = 6 gives 1 * 10 / 2 = 5.
            For i = 0 To BottomI - 1
                Dst = MyW.RES.EL(i) - MyW.RES.EL(i + 1)
                FTotalU = FTotalU + Dst * Math.Max(sigV(i) + sigH(i + 1), 0) / 2
            Next
            tempECHO = tempECHO & MySpaceS & "*     TOTAL HORIZONTAL SEISMIC THRUST DUE TO SOIL Feqk= " & Math.Round(FTotalU, 3) & MyI.UnitWL & vbNewLine
            If OptRecordXML Then
                MyXML.Add_SimpleEqual("F", "eqk", Math.Round(FTotalU, MyI.RoundF), MyI.UnitF & " per " & MyI.UnitL & "(total soil seismic thrust)")
            End If
            ' HEq gets no value in this routine before this call and is recorded as H right after
            ' it. sigH and sigV are read again afterwards to build the wall loads.
            Call EQ_DistributeTrapezoid(ST, MyW, GO_iRes, HEq, FTotalU, BottomI, iResLeft, tempECHO, MySpaceS, sigH, sigV, MyI, OptRecordXML, MyXML)
            If OptRecordXML Then MyXML.Add_SimpleEqual("H", "", Math.Round(HEq, 3), MyI.UnitL)

            ' aLeft and aRight are still zero here, so each node value becomes sigH or sigV
            ' clipped at zero.
            For i = 0 To BottomI
                aLeft(i) = Math.Max(sigH(i) + aLeft(i), 0)
                aRight(i) = Math.Max(sigV(i) + aRight(i), 0)
            Next

' Both the normal path and a No answer to the prompt land here, so EQ_PassToWall runs whenever the
' excavation check near the top has passed.
PassLoads:
            'Wall object is given with the computed loads.
            EQ_PassToWall(MyW, MyN, DR_SIDE, aLeft, aRight, ST, BottomI)
        End Sub

    End Class

End Module

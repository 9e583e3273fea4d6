Partial Module MOD_Seismic

    Partial Public Class SeismicWallResultCalculator


        'R component
        Public Shared Sub CALC_EQ_R_MononobeEC8(ByRef MyN As Integer, _
                                        ByRef DR_SIDE As Integer, _
                                        ByRef MyW As MOD_WallResults.WallResults, _
                                        ByRef ST As MOD_StageClass.Stage, _
                                        ByRef GWT As MODwater.GroundWater, _
                                        ByRef MyI As MODprojectInfo.ProjectInformation, _
                                        ByRef MyPermeabilityCheck As Integer, _
                                        ByRef AlphaSurface As Double, _
                                        ByRef tempECHO As String, _
                                        ByRef MySpaceS As String, _
                                        ByRef OptRecordXML As Boolean, _
                                        ByRef MyXML As MOD_XmlResults.MyXML_Result, _
                                        ByRef Winst As MOD_WallResults.WallInstance, _
                                        ByRef Soils As List(Of MODsoils.Soil))

            Dim BetaWall As Double
            ' Set True once the user chooses to continue after the not-applicable warning; from
            ' then on no further prompt appears in this call, and each later sample in the echo
            ' and XML carries the approximation note.
            Dim HorzDisplace As Boolean
            Dim c As Integer
            Dim GivenAx As Double
            Dim GivenAy As Double
            Dim temp01 As Double
            Dim temp02 As Double
            Dim ii As Integer
            Dim ELwaterleftI As Double
            Dim ELwaterrightJ As Double
            Dim tempBottomStr As String
            Dim iBottom As Integer
            Dim tempStr1 As String
            Dim temp03 As Double
            Dim ELsurfLeft As Double
            Dim ELsurfRight As Double
            Dim ELsurf As Double
            Dim iBottomExcav As Integer
            Dim iTopRock As Integer
            Dim iSur As Integer
            Dim SvE_L() As Double
            Dim SvE_R() As Double
            Dim sv_L() As Double
            Dim sv_R() As Double
            Dim Kae_L_temp() As Double
            Dim Kae_R_temp() As Double
            Dim Kac_L_temp() As Double
            Dim Kac_R_temp() As Double
            Dim ActivePressure_L() As Double
            Dim ActivePressure_R() As Double
            Dim PressureResult_L() As Double
            Dim PressureResult_R() As Double
            Dim FFRadL() As Double
            Dim FFRadR() As Double
            Dim PressDiffx_R() As Double
            Dim PressDiffz_R() As Double
            Dim TpermSoil() As Boolean
            Dim WaterPressureAtPhreaticL() As Double
            Dim Qreduced() As Double
            Dim ELrock As Double
            Dim kae_Kac_mining As Double
            ' Flag passed into every Mononobe_Kae call and tested right after it; a False value
            ' while HorzDisplace is still False raises the not-applicable prompt.
            Dim FoundNeg As Boolean
            Dim tempInclinD() As Double
            Dim gw As Double
            Dim tempLmax_W As Double
            Dim tempRmax_W As Double
            Dim PresenceDiscreteStrengthSoils As Boolean
            ' Positions in Soils of the soils using AnisotropyModel 2 with at least one anisotropy
            ' layer; each spring's SoilIndex is looked up here to decide whether the wedge
            ' pressure is also computed.
            Dim AnisoS_DiscreteSoilInds As List(Of Integer)
            Dim PsiLaterAnisotropy As Double
            Dim Ax As Double
            Dim AY As Double
            Dim PhiR As Double
            Dim OmegaR As Double
            Dim tempSiS As String
            ' Handed to EQ_DistributeTrapezoid at its default 0 and reported afterwards as H in
            ' length units, so the value shown is whatever that routine leaves in it.
            Dim kh As Double

            ' Start with the node at the active wall bottom as the lowest node receiving seismic
            ' pressure; the label is echoed later.
            iBottom = MOD_Walls.Find_iAtEL(MyW, ST.WallBottomActive)
            tempBottomStr = "Seismic pressures are applied to the wall bottom at EL= " & Math.Round(MyW.RES.EL(iBottom), 3) & MyI.UnitL
            ' Excavation node on the side opposite the driving side: the first point of the right
            ' surface for a left (or zero) driving side, the last point of the left surface for a
            ' right driving side.
            If DR_SIDE <= 0 Then
                iBottomExcav = MOD_Walls.Find_iAtEL(MyW, ST.SurfaceR(0).Y)
            Else
                c = ST.SurfaceL.GetUpperBound(0)
                iBottomExcav = MOD_Walls.Find_iAtEL(MyW, ST.SurfaceL(c).Y)
            End If
            ' With EQ_Hexc the pressures stop at the excavation level instead of the wall bottom;
            ' a negative index from Find_iAtEL ends the routine before any array is allocated, so
            ' nothing is passed to the wall.
            If ST.EQ_Hexc Then
                iBottom = iBottomExcav
                If iBottom < 0 Then Exit Sub
                tempBottomStr = "Seismic pressures are applied to the excavation at EL= " & Math.Round(MyW.RES.EL(iBottom), 3) & MyI.UnitL
            End If

            '*****************************************************************************
            AnisoS_DiscreteSoilInds = New List(Of Integer)
            ' Quick test over all soils; when False, the per-node list lookups below are skipped
            ' entirely.
            PresenceDiscreteStrengthSoils = MODsoils.Soil.SoilsHaveDiscreteAnisotropy(Soils)
            'find soils with discrete modelling
            For LayerSoilIndex = 0 To Soils.Count - 1
                If Soils(LayerSoilIndex).AnisotropyModel = 2 Then
                    If Soils(LayerSoilIndex).AnistropyLayers.Count > 0 Then
                        AnisoS_DiscreteSoilInds.Add(LayerSoilIndex)
                    End If
                End If
            Next


            'End of establishing presence of discrete soil strength profiles
            '*****************************************************************************

            ' 1) is initiate elevations and water pressures 
            '************************************************
            iSur = MyW.RES.iSUR(MyN)
            ' The left surface uses its last point and the right surface its first point, the same
            ' points used for the excavation levels above.
            ELsurfLeft = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
            ELsurfRight = ST.SurfaceR(0).Y
            ' When the driving-side surface is the lower of the two, iSur moves to that surface
            ' and iBottom goes back to the active wall bottom, replacing any excavation choice
            ' from EQ_Hexc. Otherwise iSur keeps the stage's stored surface node. DR_SIDE = 0
            ' matches neither case.
            Select Case DR_SIDE
                Case -1 'left side
                    If ELsurfRight > ELsurfLeft Then
                        ELsurf = ELsurfLeft
                        iSur = MOD_Walls.Find_iAtEL(MyW, ELsurf)
                        iBottom = MOD_Walls.Find_iAtEL(MyW, ST.WallBottomActive)
                    End If
                Case 1 ' SideDRIVING = 1 'R
                    If ELsurfRight < ELsurfLeft Then
                        ELsurf = ELsurfRight
                        iSur = MOD_Walls.Find_iAtEL(MyW, ELsurf)
                        iBottom = MOD_Walls.Find_iAtEL(MyW, ST.WallBottomActive)
                    End If
            End Select

            ' Label for the echo, built from whichever iSur was chosen above.
            tempStr1 = "Ground surface at EL= " & Math.Round(MyW.RES.EL(iSur), 3) & MyI.UnitL

            ' With EQ_MO_TO_ROCK the J springs of the driving side are scanned downward from iSur,
            ' and the first MASS_ROCK node becomes the new lower limit. Example: iSur = 5, iBottom
            ' = 40 and rock first met at node 22 gives iBottom = 22.
            If ST.EQ_MO_TO_ROCK Then
                iTopRock = -1
                'to rock, with MO surcharge
                Select Case DR_SIDE
                    Case -1 'left
                        For c = iSur To iBottom
                            If MyW.SpLJ(c).SoilType(MyN) = MODsoils.eSoilType.MASS_ROCK Then
                                iTopRock = c
                                Exit For
                            End If
                        Next
                    Case 1 'right
                        For c = iSur To iBottom
                            If MyW.SpRJ(c).SoilType(MyN) = MODsoils.eSoilType.MASS_ROCK Then
                                iTopRock = c
                                Exit For
                            End If
                        Next
                End Select

                ' Only rock strictly below iSur shortens the range; rock at iSur itself, no rock
                ' found, or DR_SIDE = 0 (iTopRock stays -1) all leave iBottom unchanged.
                If iTopRock > iSur Then
                    iBottom = iTopRock
                    tempECHO &= MySpaceS & "* Seismic pressures with MO calculated to top of rock El. " & Math.Round(MyW.RES.EL(iTopRock), 3) & vbNewLine
                    If OptRecordXML Then MyXML.Add_SimpleText("* Seismic pressures with MO calculated to top of rock El. " & Math.Round(MyW.RES.EL(iTopRock), 3))
                End If
            End If

            ' Every per-node work array covers nodes 0 to iBottom inclusive, so the sizing must
            ' come after iBottom has its final value from the surface, excavation and rock rules
            ' above.
            ReDim SvE_L(iBottom)
            ReDim SvE_R(iBottom)
            ReDim sv_L(iBottom)
            ReDim sv_R(iBottom)
            ReDim Kae_L_temp(iBottom)
            ReDim Kae_R_temp(iBottom)
            ReDim Kac_L_temp(iBottom)
            ReDim Kac_R_temp(iBottom)
            ReDim TpermSoil(iBottom)
            ReDim PressureResult_L(iBottom)
            ReDim PressureResult_R(iBottom)
            ReDim FFRadL(iBottom)
            ReDim FFRadR(iBottom)
            ReDim Qreduced(iBottom)
            ReDim WaterPressureAtPhreaticL(iBottom)
            ReDim ActivePressure_L(iBottom)
            ReDim ActivePressure_R(iBottom)
            ' The two increment arrays span every wall node because they go to
            ' EQ_DistributeTrapezoid; nodes below iBottom stay at 0.
            ReDim PressDiffx_R(MyW.Nd)
            ReDim PressDiffz_R(MyW.Nd)
            HorzDisplace = False
            ReDim tempInclinD(iBottom)

            'this governs the HORIZONTAL seismic pressure that will be added to the wall due to soil
            gw = GWT.g * MyI.ConvG
            ' gw is the water unit weight in project units, passed to every Mononobe_Kae call; the
            ' left and right water elevations at the wall's x are taken from the stage.
            ST.GetLeftRightWaterElev(tempLmax_W, tempRmax_W, MyW.RES.x)

            ' The sign of the horizontal coefficient is dropped because DR_SIDE fixes the driving
            ' side. The vertical coefficient keeps its sign and enters each increment as (1 - AY):
            ' AY = 0.1 gives 0.9, and AY = -0.1 gives 1.1.
            Ax = Math.Abs(ST.EQ_ax)
            AY = ST.EQ_ay
            GivenAx = Ax / (1.0 - AY)

            tempECHO &= vbNewLine & MySpaceS & "* " & tempStr1 & vbNewLine
            tempECHO &= MySpaceS & "* " & tempBottomStr & vbNewLine


            ' Wall back angle in radians, pi/2 for a vertical wall. For an inclined wall
            ' Winst.BetaWall, in degrees, is added on a left driving side and subtracted on a
            ' right one: a 10 deg inclination gives 100 deg on the left and 80 deg on the right.
            BetaWall = Math.PI / 2

            'reduced coulomg based modification factor for inclined walls (not rectangular wedge)
            If Winst.WallIsInclined Then
                If DR_SIDE <= 0 Then
                    BetaWall = BetaWall + Mod_Math.RAD(Winst.BetaWall)
                Else
                    BetaWall = BetaWall - Mod_Math.RAD(Winst.BetaWall)
                End If
            End If

            ' Angles are echoed in degrees and the coefficients in g.
            tempECHO &= MySpaceS & "* Ax= " & Math.Round(Ax, 3) & "g, Az= " & Math.Round(AY, 3) & "g, BetaWall= " & Math.Round(BetaWall * 180.0 / Math.PI, 1) & "deg, AlphaSurface= " & Math.Round(AlphaSurface * 180.0 / Math.PI, 1) & "deg" & vbNewLine

            ii = -1

            If DR_SIDE <= 0 Then 'LEFT SIDE
                ELwaterleftI = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
                ELwaterrightJ = tempLmax_W
                For c = 0 To iBottom
                    ' Nodes with negative left vertical stress get no increment; the Else branch
                    ' sets both arrays to zero.
                    If MyW.SvL(c, MyN) >= 0 Then
                        GivenAy = MyW.SvL(c, MyN) 'initiation with total stress (case of impermeable soil)
                        tempStr1 = "v.tot"
                        Select Case MyPermeabilityCheck
                            Case -1
                                TpermSoil(c) = SoilIsDynamicallyPerviousEC8(MyW.SpLI(c).Kx(MyN), MyI)
                            Case 1
                                TpermSoil(c) = True
                            Case 0
                                TpermSoil(c) = False
                        End Select
                        ' Pervious soil changes only the stress label used in the XML text;
                        ' GivenAy holds the same SvL value in both cases.
                        If TpermSoil(c) Then
                            GivenAy = MyW.SvL(c, MyN)
                            tempStr1 = "v.eff"
                        End If

                        PhiR = MyW.SpLI(c).Fr(MyN) 'Friction angle used to calculate the (R)eal Ka (could diverge from Coulomb due to rotational effects of earthquake forces
                        ' Wall friction stays zero unless the stage enables it, in which case it
                        ' is derived from the wall instance and this spring's friction angle.
                        OmegaR = 0.0
                        If ST.UseWallFRA Then
                            OmegaR = MOD_DeepCalculator.Return_ActiveWallFrictionDeltaRAD(Winst, PhiR)
                        End If


                        'from MONONOBE OKABE:
                        ' definition of dynamic active lateral earth pressure coefficient
                        Kae_L_temp(c) = Mononobe_Kae(Ax, AY, TpermSoil(c), MyW.SpLI(c).IsSubmerged(MyN), MyW.SpLI(c).gT(MyN), MyW.SpLI(c).gD(MyN), gw, BetaWall, PhiR, OmegaR, AlphaSurface, True, True, FoundNeg, False, MyXML)
                        ' Static Coulomb coefficient with the same angles, subtracted below so
                        ' that only the seismic increment remains.
                        Kac_L_temp(c) = MODsoils.Coulomb_Ka(PhiR, BetaWall, AlphaSurface, OmegaR, True, True)

                        ' The prompt appears at most once per call. A No jumps to Exportant, where
                        ' EQ_PassToWall receives the ActivePressure arrays still all zero from
                        ' their ReDim. A Yes sets HorzDisplace, and the loop goes on with the
                        ' coefficient Mononobe_Kae returned.
                        If FoundNeg = False And HorzDisplace = False Then
                            tempSiS = "Mononobe equation is not applicable, in stage " & MyN
                            tempSiS += " Would you like to continue and use KaE= 1?"
                            If MsgBox(tempSiS, vbYesNo, "Warning: Mononobe-Okabe Equation is not applicable") = MsgBoxResult.No Then GoTo Exportant
                            HorzDisplace = True
                        End If

                        ' Increment = stress x Kae x (1 - AY) minus stress x Coulomb Ka. Example:
                        ' SvL = 100, Kae = 0.40, AY = 0.1 and Ka = 0.30 give 36 - 30 = 6. A Kae
                        ' below Ka/(1 - AY) gives a negative value, which the Max further down
                        ' raises to zero.
                        PressDiffx_R(c) = GivenAy * Kae_L_temp(c) * (1 - AY) - MyW.SvL(c, MyN) * Kac_L_temp(c)

                        PsiLaterAnisotropy = 0.0

                        'EC8 4.4.1 (5)P
                        If PresenceDiscreteStrengthSoils Then
                            ' Only soils in the discrete list get the extended wedge analysis, fed
                            ' with the left total stress and left water pressure; for every other
                            ' soil the wedge value stays 0.
                            If AnisoS_DiscreteSoilInds.Contains(MyW.SpLI(c).SoilIndex(MyN)) Then

                                PsiLaterAnisotropy = MOD_SlopeActivePassive.ActivePassivePressureCalculator.SeismicActiveSoilPressureWedgeDiscreteStrengthProfs( _
                                  Soils(MyW.SpLI(c).SoilIndex(MyN)).AnistropyLayers, DR_SIDE, OmegaR, 0.0, 2, _
                                  AlphaSurface, MyW.SvTL(c, MyN), MyW.WpresL(c, MyN), 0.0, _
                                  False, 1.0, 1.0, 1.0, MyI, Ax, AY, True)


                            End If
                        End If

                        'print only if it changes! it saves a lot of space!
                        If MyW.SpLI(c).SoilIndex(MyN) <> ii Or c = iBottom Then
                            ' A sample is echoed whenever the I-spring soil differs from the last
                            ' printed index, and once more at the bottom node.
                            ii = MyW.SpLI(c).SoilIndex(MyN)
                            tempECHO &= MySpaceS & "* Soil type " & ii & ", sample calculation for Mononobe Okabe, Soil type: " & Soils(ii).Name & ", at EL= " & MyW.RES.EL(c) & MyI.UnitL & vbNewLine
                            If TpermSoil(c) Then
                                tempECHO &= MySpaceS & "*     Soil is treated as pervious" & vbNewLine
                            Else
                                tempECHO &= MySpaceS & "*     Soil is treated as impervious" & vbNewLine
                            End If
                            tempECHO &= MySpaceS & "*      FR= " & Math.Round(PhiR * 180.0 / Math.PI, 3) & "deg, Wall DFR= " & Math.Round(OmegaR * 180.0 / Math.PI, 3) & "deg, gT= " & Math.Round(MyW.SpLI(c).gT(MyN), 3) & ", gd= " & Math.Round(MyW.SpLI(c).gD(MyN), 3) & vbNewLine
                            tempECHO &= MySpaceS & "*      Mononobe-Okabe Ka.MO= " & Math.Round(Kae_L_temp(c), 3) & ", Coulomb Ka.coul= " & Math.Round(Kac_L_temp(c), 3) & vbNewLine
                            If HorzDisplace = True Then tempECHO &= MySpaceS & "      Mononobe-Okabe equation not truly applicable (high Ax relative to friction), user though forces value Ka.MO=1 (approximate)." & vbNewLine

                            ' The XML sample calls Mononobe_Kae and Coulomb_Ka again with their
                            ' recording flags set, only to write out the working. Their return
                            ' values are discarded here, so PressDiffx_R(c) keeps the value
                            ' computed above.
                            If OptRecordXML Then
                                MyXML.Add_SimpleText("Sample Mononobe-Okabe calculation at El. " & Math.Round(MyW.RES.EL(c), 3) & ", soil type: " & Soils(MyW.SpLI(c).SoilIndex(MyN)).Name)
                                Mononobe_Kae(Ax, AY, TpermSoil(c), MyW.SpLI(c).IsSubmerged(MyN), MyW.SpLI(c).gT(MyN), MyW.SpLI(c).gD(MyN), gw, BetaWall, PhiR, OmegaR, AlphaSurface, True, True, FoundNeg, True, MyXML)

                                MODsoils.Coulomb_Ka(PhiR, BetaWall, AlphaSurface, OmegaR, True, True, MyXML)
                                ' Five labelled terms that spell out the increment formula around
                                ' the computed value; the sigma subscript follows tempStr1.
                                Dim aResult(4) As String

                                aResult(0) = MyXML.Return_OneParameter(Mod_Math.GREEK_Sigma, tempStr1, "")
                                aResult(1) = MyXML.Return_OneParameter("K", "ae.h", "")
                                aResult(2) = MyXML.Return_OneParameter("(1 - A", "z", "")
                                aResult(3) = MyXML.Return_OneParameter(") - " & Mod_Math.GREEK_Sigma, "v.eff", "")
                                aResult(4) = MyXML.Return_OneParameter("K", "a.h.Coulomb", "")

                                MyXML.Add_GenericEquations("q", "eq.(" & Math.Round(MyW.RES.EL(c), 3) & ")", aResult, Math.Round(PressDiffx_R(c), 3), MyI.UnitS & " (seismic surcharge not distributed yet)")
                                If HorzDisplace = True Then MyXML.Add_SimpleText("Mononobe-Okabe equation not truly applicable (high Ax relative to friction), user selected value Ka.MO=1 (approximate).")
                                ' When a wedge value exists, it is logged together with the larger
                                ' of the two, matching the Max applied just after.
                                If PsiLaterAnisotropy > 0 Then
                                    MyXML.Add_SimpleEqual("q", "eq.Anisotropic soil (" & Math.Round(MyW.RES.EL(c), 3) & ")", Math.Round(PsiLaterAnisotropy, 3), MyI.UnitS & " (from extended wedge analysis on effective stress)")
                                    MyXML.Add_TwoParameterMaxComma("q", "eq.(" & Math.Round(MyW.RES.EL(c), 3) & ")", "q", "eq.MO", "q", "eq.Anisotropic", Math.Round(Math.Max(PressDiffx_R(c), PsiLaterAnisotropy), 3), MyI.UnitS & " (seismic surcharge not distributed yet)")
                                End If
                            End If
                        End If
                        ' Keeps the larger of the Mononobe-Okabe increment and the wedge pressure.
                        ' With no wedge value this Max against 0 also floors a negative increment
                        ' at zero.
                        PressDiffx_R(c) = Math.Max(PressDiffx_R(c), PsiLaterAnisotropy)

                        ' J-spring pass at the same node, still reading SvL; the stress label is
                        ' reset to total before the permeability test.
                        GivenAy = MyW.SvL(c, MyN) 'initiation with total stress (case of impermeable soil)
                        tempStr1 = "v.tot"

                        ' Same permeability rule using the J spring's permeability. For an
                        ' unrecognised MyPermeabilityCheck value, the I-pass result at this node
                        ' is reused.
                        Select Case MyPermeabilityCheck
                            Case -1
                                TpermSoil(c) = SoilIsDynamicallyPerviousEC8(MyW.SpLJ(c).Kx(MyN), MyI)
                            Case 1
                                TpermSoil(c) = True
                            Case 0
                                TpermSoil(c) = False
                        End Select
                        If TpermSoil(c) Then
                            GivenAy = MyW.SvL(c, MyN)
                            tempStr1 = "v.eff"
                        End If

                        PhiR = MyW.SpLJ(c).Fr(MyN) 'Friction angle used to calculate the (R)eal Ka (could diverge from Coulomb due to rotational effects of earthquake forces
                        OmegaR = 0
                        If ST.UseWallFRA Then
                            OmegaR = MOD_DeepCalculator.Return_ActiveWallFrictionDeltaRAD(Winst, PhiR)
                        End If

                        'definition of dynamic active lateral earth pressure coefficient
                        Kae_R_temp(c) = Mononobe_Kae(Ax, AY, TpermSoil(c), MyW.SpLJ(c).IsSubmerged(MyN), MyW.SpLJ(c).gT(MyN), MyW.SpLJ(c).gD(MyN), gw, BetaWall, PhiR, OmegaR, AlphaSurface, True, True, FoundNeg, False, MyXML)


                        Kac_R_temp(c) = MODsoils.Coulomb_Ka(PhiR, BetaWall, AlphaSurface, OmegaR, True, True)

                        If FoundNeg = False And HorzDisplace = False Then
                            tempSiS = "Mononobe equation is not applicable, in stage " & MyN
                            tempSiS += " Would you like to continue and use KaE= 1 for all cases from now on?"
                            If MsgBox(tempSiS, vbYesNo, "Warning: Mononobe-Okabe Equation is not applicable") = MsgBoxResult.No Then GoTo Exportant
                            HorzDisplace = True
                        End If

                        PressDiffz_R(c) = GivenAy * Kae_R_temp(c) * (1 - AY) - MyW.SvL(c, MyN) * Kac_R_temp(c)


                        PsiLaterAnisotropy = 0.0
                        If PresenceDiscreteStrengthSoils Then
                            If AnisoS_DiscreteSoilInds.Contains(MyW.SpLJ(c).SoilIndex(MyN)) Then

                                PsiLaterAnisotropy = MOD_SlopeActivePassive.ActivePassivePressureCalculator.SeismicActiveSoilPressureWedgeDiscreteStrengthProfs( _
                                 Soils(MyW.SpLJ(c).SoilIndex(MyN)).AnistropyLayers, DR_SIDE, OmegaR, 0.0, 2, _
                                 AlphaSurface, MyW.SvTL(c, MyN), MyW.WpresL(c, MyN), 0.0, _
                                 False, 1.0, 1.0, 1.0, MyI, Ax, AY, True)


                            End If
                        End If

                        If ii <> MyW.SpLJ(c).SoilIndex(MyN) Then
                            ii = MyW.SpLJ(c).SoilIndex(MyN)
                            If OptRecordXML Then
                                MyXML.Add_SimpleText("Sample Mononobe-Okabe calculation at El. " & Math.Round(MyW.RES.EL(c), 3) & ", soil type: " & Soils(MyW.SpLJ(c).SoilIndex(MyN)).Name)

                                Kae_R_temp(c) = Mononobe_Kae(Ax, AY, TpermSoil(c), MyW.SpLJ(c).IsSubmerged(MyN), MyW.SpLJ(c).gT(MyN), MyW.SpLJ(c).gD(MyN), gw, BetaWall, PhiR, OmegaR, AlphaSurface, True, True, FoundNeg, True, MyXML)

                                Kac_R_temp(c) = MODsoils.Coulomb_Ka(PhiR, BetaWall, AlphaSurface, OmegaR, True, True, MyXML)

                                Dim aResult(4) As String
                                aResult(0) = MyXML.Return_OneParameter(Mod_Math.GREEK_Sigma, tempStr1, "")
                                aResult(1) = MyXML.Return_OneParameter("K", "ae.h", "")
                                aResult(2) = MyXML.Return_OneParameter("(1 - A", "z", "")
                                aResult(3) = MyXML.Return_OneParameter(") - " & Mod_Math.GREEK_Sigma, "v.eff", "")
                                aResult(4) = MyXML.Return_OneParameter("K", "a.h.Coulomb", "")

                                MyXML.Add_GenericEquations("q", "eq.(" & Math.Round(MyW.RES.EL(c), 3) & ")", aResult, Math.Round(PressDiffz_R(c), 3), MyI.UnitS & " (seismic surcharge not distributed yet)")
                                If HorzDisplace = True Then MyXML.Add_SimpleText("Mononobe-Okabe equation not truly applicable (high Ax relative to friction), user selected value Ka.MO=1 (approximate).")

                                If PsiLaterAnisotropy > 0 Then
                                    MyXML.Add_SimpleEqual("q", "eq.Anisotropic soil (" & Math.Round(MyW.RES.EL(c), 3) & ")", Math.Round(PsiLaterAnisotropy, 3), MyI.UnitS & " (from extended wedge analysis on effective stress)")
                                    MyXML.Add_TwoParameterMaxComma("q", "eq.(" & Math.Round(MyW.RES.EL(c), 3) & ")", "q", "eq.MO", "q", "eq.Anisotropic", Math.Round(Math.Max(PressDiffz_R(c), PsiLaterAnisotropy), 3), MyI.UnitS & " (seismic surcharge not distributed yet)")
                                End If

                            End If
                        End If
                        PressDiffz_R(c) = Math.Max(PressDiffz_R(c), PsiLaterAnisotropy)

                    Else

                        ' At such nodes Kae, Ka and TpermSoil keep their ReDim defaults.
                        PressDiffx_R(c) = 0.0
                        PressDiffz_R(c) = 0.0

                    End If

                Next
            Else
                'RIGHT SIDE HORIZONTAL FORCE
                ELwaterrightJ = ST.SurfaceR(0).Y
                ELwaterleftI = tempRmax_W
                For c = 0 To iBottom
                    If MyW.SvR(c, MyN) >= 0 Then

                        GivenAy = MyW.SvR(c, MyN)
                        tempStr1 = "v.tot"
                        Select Case MyPermeabilityCheck
                            Case -1
                                TpermSoil(c) = SoilIsDynamicallyPerviousEC8(MyW.SpRI(c).Kx(MyN), MyI)
                            Case 1
                                TpermSoil(c) = True
                            Case 0
                                TpermSoil(c) = False
                        End Select
                        If TpermSoil(c) Then
                            GivenAy = MyW.SvR(c, MyN)
                            tempStr1 = "v.eff"
                        End If
                        PhiR = MyW.SpRI(c).Fr(MyN) 'Friction angle used to calculate the (R)eal Ka (could diverge from Coulomb due to rotational effects of earthquake forces
                        OmegaR = 0.0
                        If ST.UseWallFRA Then
                            OmegaR = MOD_DeepCalculator.Return_ActiveWallFrictionDeltaRAD(Winst, PhiR)
                        End If

                        'from MONONOBE OKABE:
                        Kae_L_temp(c) = Mononobe_Kae(Ax, AY, TpermSoil(c), MyW.SpRI(c).IsSubmerged(MyN), MyW.SpRI(c).gT(MyN), MyW.SpRI(c).gD(MyN), gw, BetaWall, PhiR, OmegaR, AlphaSurface, True, True, FoundNeg, False, MyXML)
                        'this is actually the right coeff of the right side, momentarily called LEFT because it calculates all PAIRS
                        'Real one  Coulomb!
                        Kac_L_temp(c) = MODsoils.Coulomb_Ka(PhiR, BetaWall, AlphaSurface, OmegaR, True, True)


                        If FoundNeg = False And HorzDisplace = False Then
                            tempSiS = "Mononobe equation is not applicable, in stage " & MyN
                            tempSiS += " Would you like to continue and use KaE= 1?"
                            If MsgBox(tempSiS, vbYesNo, "Warning: Mononobe-Okabe Equation is not applicable") = MsgBoxResult.No Then GoTo Exportant
                            HorzDisplace = True
                        End If

                        PressDiffx_R(c) = GivenAy * Kae_L_temp(c) * (1 - AY) - MyW.SvR(c, MyN) * Kac_L_temp(c)

                        temp03 = 0.0

                        'EC8 4.4.1 (5)P
                        If PresenceDiscreteStrengthSoils Then
                            If AnisoS_DiscreteSoilInds.Contains(MyW.SpRI(c).SoilIndex(MyN)) Then
                                temp03 = MOD_SlopeActivePassive.ActivePassivePressureCalculator.SeismicActiveSoilPressureWedgeDiscreteStrengthProfs( _
                              Soils(MyW.SpRI(c).SoilIndex(MyN)).AnistropyLayers, DR_SIDE, OmegaR, 0.0, 2, _
                              AlphaSurface, MyW.SvTR(c, MyN), MyW.WpresR(c, MyN), 0.0, _
                              False, 1.0, 1.0, 1.0, MyI, Ax, AY, True)
                            End If
                        End If

                        ' Unlike the left side, the echo here is written only on a soil change,
                        ' not again at the bottom node.
                        If MyW.SpRI(c).SoilIndex(MyN) <> ii Then
                            ii = MyW.SpRI(c).SoilIndex(MyN)
                            tempECHO &= MySpaceS & "* Soil " & ii & ", sample calculation for Mononobe Okabe, Soil type: " & Soils(ii).Name & ", at EL= " & MyW.RES.EL(c) & MyI.UnitL & vbNewLine


                            If TpermSoil(c) Then
                                tempECHO &= MySpaceS & "*     Soil is treated as pervious" & vbNewLine
                            Else
                                tempECHO &= MySpaceS & "*     Soil is treated as impervious" & vbNewLine
                            End If
                            tempECHO &= MySpaceS & "*      FR= " & Math.Round(PhiR * 180.0 / Math.PI, 3) & "deg, Wall DFR= " & Math.Round(OmegaR * 180.0 / Math.PI, 3) & "deg,  gT= " & Math.Round(MyW.SpRI(c).gT(MyN), 3) & ", gd= " & Math.Round(MyW.SpRI(c).gD(MyN), 3) & vbNewLine
                            tempECHO &= MySpaceS & "*      Mononobe-Okabe Ka.MO= " & Math.Round(Kae_L_temp(c), 3) & ", Coulomb Ka.coul= " & Math.Round(Kac_L_temp(c), 3) & vbNewLine
                            If HorzDisplace = True Then tempECHO &= MySpaceS & "      Mononobe-Okabe equation not truly applicable (high Ax relative to friction), user though forces value Ka.MO=1 (approximate)." & vbNewLine

                            If OptRecordXML Then
                                MyXML.Add_SimpleText("Sample Mononobe-Okabe calculation at El. " & Math.Round(MyW.RES.EL(c), 3) & ", soil type: " & Soils(MyW.SpRI(c).SoilIndex(MyN)).Name)

                                Kae_L_temp(c) = Mononobe_Kae(Ax, AY, TpermSoil(c), MyW.SpRI(c).IsSubmerged(MyN), MyW.SpRI(c).gT(MyN), MyW.SpRI(c).gD(MyN), gw, BetaWall, PhiR, OmegaR, AlphaSurface, True, True, FoundNeg, True, MyXML)
                                'Real one  Coulomb!
                                Kac_L_temp(c) = MODsoils.Coulomb_Ka(PhiR, BetaWall, AlphaSurface, OmegaR, True, True, MyXML)

                                Dim aResult(4) As String
                                aResult(0) = MyXML.Return_OneParameter(Mod_Math.GREEK_Sigma, tempStr1, "")
                                aResult(1) = MyXML.Return_OneParameter("K", "ae.h", "")
                                aResult(2) = MyXML.Return_OneParameter("(1 - A", "z", "")
                                aResult(3) = MyXML.Return_OneParameter(") - " & Mod_Math.GREEK_Sigma, "v.eff", "")
                                aResult(4) = MyXML.Return_OneParameter("K", "a.h.Coulomb", "")

                                MyXML.Add_GenericEquations("q", "eq.(" & Math.Round(MyW.RES.EL(c), 3) & ")", aResult, Math.Round(PressDiffx_R(c), 3), MyI.UnitS & " (seismic surcharge not distributed yet)")
                                If HorzDisplace = True Then MyXML.Add_SimpleText("Mononobe-Okabe equation not truly applicable (high Ax relative to friction), user selected value Ka.MO=1 (approximate).")

                                If temp03 > 0.0 Then
                                    MyXML.Add_SimpleEqual("q", "eq.Anisotropic soil (" & Math.Round(MyW.RES.EL(c), 3) & ")", Math.Round(temp03, 3), MyI.UnitS & " (from extended wedge analysis on effective stress)")
                                    MyXML.Add_TwoParameterMaxComma("q", "eq.(" & Math.Round(MyW.RES.EL(c), 3) & ")", "q", "eq.MO", "q", "eq.Anisotropic", Math.Round(Math.Max(PressDiffx_R(c), temp03), 3), MyI.UnitS & " (seismic surcharge not distributed yet)")
                                End If
                            End If
                        End If
                        ' Wedge value or increment, whichever is larger, so negatives are floored
                        ' at zero as on the left side.
                        PressDiffx_R(c) = Math.Max(PressDiffx_R(c), temp03)

                        ' J pass on the right side, again reading SvR for the stress.
                        GivenAy = MyW.SvR(c, MyN)
                        tempStr1 = "v.tot"

                        Select Case MyPermeabilityCheck
                            Case -1
                                TpermSoil(c) = SoilIsDynamicallyPerviousEC8(MyW.SpRJ(c).Kx(MyN), MyI)
                            Case 1
                                TpermSoil(c) = True
                            Case 0
                                TpermSoil(c) = False
                        End Select
                        If TpermSoil(c) Then
                            GivenAy = MyW.SvR(c, MyN)
                            tempStr1 = "v.eff"
                        End If

                        PhiR = MyW.SpRJ(c).Fr(MyN) 'Friction angle used to calculate the (R)eal Ka (could diverge from Coulomb due to rotational effects of earthquake forces
                        OmegaR = 0.0
                        If ST.UseWallFRA Then
                            OmegaR = MOD_DeepCalculator.Return_ActiveWallFrictionDeltaRAD(Winst, PhiR)
                        End If

                        'from MONONOBE OKABE:
                        Kae_R_temp(c) = Mononobe_Kae(Ax, AY, TpermSoil(c), MyW.SpRJ(c).IsSubmerged(MyN), MyW.SpRJ(c).gT(MyN), MyW.SpRJ(c).gD(MyN), gw, BetaWall, PhiR, OmegaR, AlphaSurface, True, True, FoundNeg, False, MyXML)


                        'Real one  Coulomb!
                        Kac_R_temp(c) = MODsoils.Coulomb_Ka(PhiR, BetaWall, AlphaSurface, OmegaR, True, True)

                        If FoundNeg = False And HorzDisplace = False Then
                            tempSiS = "Mononobe equation is not applicable, in stage " & MyN
                            tempSiS += " Would you like to continue and use KaE= 1 for all cases from now on?"
                            If MsgBox(tempSiS, vbYesNo, "Warning: Mononobe-Okabe Equation is not applicable") = MsgBoxResult.No Then GoTo Exportant
                            HorzDisplace = True
                        End If

                        ' The right J increment lands in PressDiffz_R, which the trapezoid below
                        ' pairs with the next node's PressDiffx_R.
                        PressDiffz_R(c) = GivenAy * Kae_R_temp(c) * (1 - AY) - MyW.SvR(c, MyN) * Kac_R_temp(c)

                        temp03 = 0.0
                        If PresenceDiscreteStrengthSoils Then
                            If AnisoS_DiscreteSoilInds.Contains(MyW.SpRJ(c).SoilIndex(MyN)) Then
                                temp03 = MOD_SlopeActivePassive.ActivePassivePressureCalculator.SeismicActiveSoilPressureWedgeDiscreteStrengthProfs( _
                                     Soils(MyW.SpRJ(c).SoilIndex(MyN)).AnistropyLayers, DR_SIDE, OmegaR, 0.0, 2, _
                                     AlphaSurface, MyW.SvTR(c, MyN), MyW.WpresR(c, MyN), 0.0, _
                                     False, 1.0, 1.0, 1.0, MyI, Ax, AY, True)
                            End If
                        End If


                        If ii <> MyW.SpRJ(c).SoilIndex(MyN) Then
                            ii = MyW.SpRJ(c).SoilIndex(MyN)
                            If OptRecordXML Then

                                MyXML.Add_SimpleText("Sample Mononobe-Okabe calculation at El. " & Math.Round(MyW.RES.EL(c), 3) & ", soil type: " & Soils(MyW.SpRJ(c).SoilIndex(MyN)).Name)

                                Kae_R_temp(c) = Mononobe_Kae(Ax, AY, TpermSoil(c), MyW.SpRJ(c).IsSubmerged(MyN), MyW.SpRJ(c).gT(MyN), MyW.SpRJ(c).gD(MyN), gw, BetaWall, PhiR, OmegaR, AlphaSurface, True, True, FoundNeg, True, MyXML)
                                'Real one  Coulomb!
                                Kac_R_temp(c) = MODsoils.Coulomb_Ka(PhiR, BetaWall, AlphaSurface, OmegaR, True, True, MyXML)


                                Dim aResult(4) As String
                                aResult(0) = MyXML.Return_OneParameter(Mod_Math.GREEK_Sigma, tempStr1, "")
                                aResult(1) = MyXML.Return_OneParameter("K", "ae.h", "")
                                aResult(2) = MyXML.Return_OneParameter("(1 - A", "z", "")
                                aResult(3) = MyXML.Return_OneParameter(") - " & Mod_Math.GREEK_Sigma, "v.eff", "")
                                aResult(4) = MyXML.Return_OneParameter("K", "a.h.Coulomb", "")

                                MyXML.Add_GenericEquations("q", "eq.(" & Math.Round(MyW.RES.EL(c), 3) & ")", aResult, Math.Round(PressDiffz_R(c), 3), MyI.UnitS & " (seismic surcharge not distributed yet)")
                                If HorzDisplace = True Then MyXML.Add_SimpleText("Mononobe-Okabe equation not truly applicable (high Ax relative to friction), user selected value Ka.MO=1 (approximate).")

                                If temp03 > 0.0 Then
                                    MyXML.Add_SimpleEqual("q", "eq.Anisotropic soil (" & Math.Round(MyW.RES.EL(c), 3) & ")", Math.Round(temp03, 3), MyI.UnitS & " (from extended wedge analysis on effective stress)")
                                    MyXML.Add_TwoParameterMaxComma("q", "eq.(" & Math.Round(MyW.RES.EL(c), 3) & ")", "q", "eq.MO", "q", "eq.Anisotropic", Math.Round(Math.Max(PressDiffz_R(c), temp03), 3), MyI.UnitS & " (seismic surcharge not distributed yet)")
                                End If
                            End If
                        End If
                        PressDiffz_R(c) = Math.Max(PressDiffz_R(c), temp03)


                    Else

                        ' Zero increment where the right vertical stress is negative.
                        PressDiffx_R(c) = 0.0
                        PressDiffz_R(c) = 0.0

                    End If
                Next
            End If



            'Find horizontal force
            For c = 0 To iBottom - 1 ' c is smaller than iBottom here.
                ' calculation by trapezoid rule
                temp01 = MyW.RES.EL(c) - MyW.RES.EL(c + 1)
                temp02 += temp01 * Math.Max(PressDiffz_R(c) + PressDiffx_R(c + 1), 0) / 2.0
            Next

            ' Thrust per unit length of wall, echoed in force-per-length units.
            tempECHO &= MySpaceS & "*     TOTAL HORIZONTAL SEISMIC THRUST DUE TO SOIL Feqk= " & Math.Round(temp02, 3) & MyI.UnitWL & vbNewLine

            If OptRecordXML Then
                MyXML.Add_SimpleEqual("F", "eqk", Math.Round(temp02, MyI.RoundF), MyI.UnitF & " per " & MyI.UnitL & "(total soil seismic thrust)")
            End If

            ' Receives the total thrust, the surface, bottom and excavation nodes, and both
            ' increment arrays. Since arrays are passed by reference, any values this routine
            ' writes into PressDiffx_R and PressDiffz_R are what the final loop reads.
            EQ_DistributeTrapezoid(ST, MyW, iSur, kh, temp02, iBottom, iBottomExcav, tempECHO, MySpaceS, PressDiffx_R, PressDiffz_R, MyI, OptRecordXML, MyXML)
            If OptRecordXML Then
                MyXML.Add_SimpleEqual("H", "", Math.Round(kh, 3), MyI.UnitL)
            End If

            gw = GWT.g * MyI.ConvG
            kae_Kac_mining = 1.0

            ' For a left driving side ELrock is the last left surface point and ELsurfRight the
            ' first right point, with water elevations in left/right order. A right driving side
            ' swaps both surfaces and water levels. iBottomExcav is then recomputed at
            ' ELsurfRight.
            If DR_SIDE <= 0 Then
                'calculation of height of aa'-bb'
                c = ST.SurfaceL.GetUpperBound(0)
                ELrock = ST.SurfaceL(c).Y

                c = MOD_Walls.Find_iAtEL(MyW, ST.SurfaceL(c).Y)
                ELwaterleftI = tempLmax_W
                ELwaterrightJ = tempRmax_W
                ELsurfRight = ST.SurfaceR(0).Y
            ElseIf DR_SIDE = 1 Then
                c = 0
                MOD_Walls.Find_iAtEL(MyW, ST.SurfaceR(c).Y)
                ELrock = ST.SurfaceR(c).Y

                c = ST.SurfaceL.GetUpperBound(0)
                ELsurfRight = ST.SurfaceL(c).Y
                ELwaterleftI = tempRmax_W
                ELwaterrightJ = tempLmax_W
            End If
            iBottomExcav = MOD_Walls.Find_iAtEL(MyW, ELsurfRight)

            Dim CaseWL As Double, Case_WPL As Double
            ' Water depths above each reference level, floored at zero: water at 8 over ELrock 5
            ' gives 3, and water at 4 gives 0.
            CaseWL = Math.Max(ELwaterleftI - ELrock, 0.0)
            Case_WPL = Math.Max(ELwaterrightJ - ELsurfRight, 0.0)

            For c = 0 To iBottom
                'these are not anymore the real active pressures (outside HP, transitional pressure phase zone). 
                ActivePressure_L(c) = Math.Max(PressDiffx_R(c) + ActivePressure_L(c), 0)
                ActivePressure_R(c) = Math.Max(PressDiffz_R(c) + ActivePressure_R(c), 0)
            Next

' Reached after the normal flow and also from a No answer to the not-applicable prompt.
Exportant:
            ' Hands both pressure arrays, covering nodes 0 to iBottom, to the wall for this stage
            ' and driving side.
            EQ_PassToWall(MyW, MyN, DR_SIDE, ActivePressure_L, ActivePressure_R, ST, iBottom)

        End Sub



    End Class


End Module

Imports HelixPile.Mod_Math

Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Works on MyW in place. For the side picked by DR_Side (-1 left, 1 right) it overwrites Sa
    ''' and R of each active spring point at stage MyN. tempECHO is only appended to, never cleared,
    ''' so whatever the caller already put in it stays at the front. MyXML likewise only receives
    ''' added entries.
    ''' </summary>
    Public Sub Drive_Ka_Alpha_DFR(ByRef MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef MyST As MOD_StageClass.Stage, ByRef DR_Side As Integer, ByRef ALPHArad As Double, ByRef EQ_No As Integer, _
                              SetBtoVertical As Boolean, GetToHorizontal As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef Winst As MOD_WallResults.WallInstance, ByRef Soils As List(Of MODsoils.Soil), _
                              ByRef MyI As MODprojectInfo.ProjectInformation, IgnoreWallFriction As Boolean)

        Dim I As Integer
        ' BB is the wall angle at the current point in radians. BBact is reused: it first holds
        ' the stored R value and is then overwritten with the newly computed active pressure that
        ' replaces it.
        Dim BB As Double, BBact As Double, DEL As Double, DEL_act As Double
        Dim Ka As Double

        ' Upper bound of the BL angle array, used to clamp point indices. With bound 3 and Nd 5,
        ' points 4 and 5 both take BL(3). The same bound clamps BR on the right side.
        Dim Npnts As Integer = MyW.BL.GetUpperBound(0)
        Dim Actt As Double
        Dim Kah As Double
        Dim LastSoil As Integer = -1
        Dim TRIANGLEalpha As Double

        MyXML.Add_SimpleText("Active earth pressure calculations For stage " + MyST.Name)

        ' Left side: visits SpLI and SpLJ, using vertical effective stress SvL and wall angles BL.
        If DR_Side = -1 Then
            MyXML.Add_SimpleText("Calculate active earth pressures On left wall side")

            ' Inclusive loop, so Nd() + 1 points are visited, index 0 through Nd().
            For I = 0 To MyW.Nd() 'Loop thru all the points
                BB = MyW.BL(Math.Min(I, Npnts))
                ' SetBtoVertical replaces the stored angle with 90 degrees (pi/2 rad) at every
                ' point, so Coulomb_Ka sees a vertical wall.
                If SetBtoVertical Then BB = Math.PI / 2
                If GetToHorizontal Then Kah = Math.Sin(BB)

                '=================================A-wall
                If MyW.SpLI(I).IsActive(MyN) Then
                    ' Soil friction angle at this point, in radians. It is the input from which
                    ' the wall friction angle is derived below.
                    DEL = MyW.SpLI(I).Fr(MyN)
                    BBact = MyW.SpLI(I).R(MyN)
                    Actt = MyW.SpLI(I).Sa(MyN)

                    ' Wall friction is used only when the stage enables it and the caller has not
                    ' asked to ignore it. Otherwise DEL_act is 0, and Coulomb_Ka and the echo both
                    ' see zero wall friction.
                    If MyST.UseWallFRA And Not IgnoreWallFriction Then
                        ' The wall friction angle, in radians, is derived from the soil friction
                        ' angle DEL together with the wall instance Winst.
                        DEL_act = Return_ActiveWallFrictionDeltaRAD(Winst, DEL)
                        Kah = Math.Sin(BB - DEL_act)
                    Else : DEL_act = 0
                    End If

                    Select Case EQ_No
                        Case 0 'Coulomb
                            ' Ka comes from soil friction, wall angle BB, surface slope ALPHArad
                            ' and wall friction DEL_act. GetToHorizontal is passed through and
                            ' decides, per the trailing comment, that the horizontal value is
                            ' returned.
                            Ka = Coulomb_Ka(MyW.SpLI(I).Fr(MyN), BB, ALPHArad, DEL_act, True, GetToHorizontal) 'value for horizontal!

                            ' Report only when the soil layer differs from the last one reported.
                            ' Angles are converted from radians to degrees and rounded to 2
                            ' places; for example, 0.5236 rad prints as 30 deg.
                            If LastSoil <> MyW.SpLI(I).SoilIndex(MyN) Then
                                tempECHO += MySpaceS + "* COULOMB KaHorizontal(FR= " + Math.Round(MyW.SpLI(I).Fr(MyN) * 180 / Math.PI, 2).ToString + "deg, Surface = " + Math.Round(ALPHArad * 180 / Math.PI, 2).ToString + "deg, dWall = " + Math.Round(DEL_act * 180 / Math.PI, 2).ToString + ", Bwall = " + Math.Round(BB * 180 / Math.PI, 2).ToString + "deg)" + vbNewLine
                                tempECHO += MySpaceS + "*         KaHorizontal = " + Math.Round(Ka, 3).ToString + vbNewLine

                                'INSERT IN XML
                                MyXML.Add_SimpleText("Sample Ka calculation at El. " + Math.Round(MyW.RES.EL(I), 3).ToString + MyI.UnitL + ", soil type: " + Soils(MyW.SpLI(I).SoilIndex(MyN)).Name)
                                ' Same arguments as the call above, with MyXML added so the Ka
                                ' derivation is written into the report. The returned value is
                                ' dropped; Ka from the earlier call is the one used.
                                Coulomb_Ka(MyW.SpLI(I).Fr(MyN), BB, ALPHArad, DEL_act, True, GetToHorizontal, MyXML)
                            End If

                        Case 1 'Mononobe-Okabe
                    End Select

                    ' Cohesion-only soil under a sloped surface: any Ka set by the Select is
                    ' replaced by the triangle area ratio of a 45 degree wedge against slope
                    ' ALPHArad. Any non-zero slope triggers this, positive or negative, while a
                    ' flat surface keeps the Select result.
                    If MyW.SpLI(I).Fr(MyN) = 0 And ALPHArad <> 0 Then
                        ' Fixed wedge angle of pi/4 rad (45 degrees), matching the wording written
                        ' to the report.
                        TRIANGLEalpha = Math.PI / 4
                        Ka = TriangleAreaRatioWithBhorizontal(TRIANGLEalpha, ALPHArad)
                        If LastSoil <> MyW.SpLI(I).SoilIndex(MyN) Then
                            tempECHO += MySpaceS + "* Soil has only cohesion but surface angle is greater than zero. Ka set to triangle area ratio." + vbNewLine
                            tempECHO += MySpaceS + "*         KaHorizontal = " + Math.Round(Ka, 3).ToString + vbNewLine
                            'INSERT IN XML
                            MyXML.Add_SimpleText("Sample Ka calculation at El. " + Math.Round(MyW.RES.EL(I), 3).ToString + MyI.UnitL + ", soil type: " + Soils(MyW.SpLI(I).SoilIndex(MyN)).Name)
                            MyXML.Add_SimpleText("Soil has only cohesion but surface angle is greater than zero. Ka set by triangular area ratio with 45 degree wedge.")
                            MyXML.Add_SimpleEqual("Approximate K", "a", Math.Round(Ka, 3).ToString, " ")
                        End If
                    End If

                    ' Active pressure = sv' x Ka - 2c x sqrt(Ka), floored at 0. For example,
                    ' sv'=30, Ka=0.333 and c=5 give 9.99 - 5.77 = 4.22. With c=10 the result is
                    ' 9.99 - 11.54, which is below zero, so 0 is stored.
                    BBact = Math.Max(MyW.SvL(I, MyN) * Ka - 2 * MyW.SpLI(I).c(MyN) * Math.Sqrt(Ka), 0) 'Active horizontal pressure for A side
                    ' Reports on a new soil layer and, for this array only, also at the last point
                    ' I = Nd, so the bottom pressure always appears in the echo. LastSoil changes
                    ' only inside this block, which is what limits the Ka reports above to once
                    ' per layer.
                    If LastSoil <> MyW.SpLI(I).SoilIndex(MyN) Or I = MyW.Nd Then
                        tempECHO += MySpaceS + "* Active pressures at EL= " + Math.Round(MyW.RES.EL(I), 3).ToString + MyI.UnitL + ", sh'active= Kah x sv' - 2 x c x Ka^0.5 >=0 " + vbNewLine
                        tempECHO += MySpaceS + "*           sh'active= " + Math.Round(MyW.SvL(I, MyN), 3).ToString + MyI.UnitS + " x " + Math.Round(Ka, 3).ToString + " - 2 x " + Math.Round(MyW.SpLI(I).c(MyN), 3).ToString + MyI.UnitS + " x (" + Math.Round(Ka, 3).ToString + ")^0.5 = " + Math.Round(BBact, 3).ToString + MyI.UnitS + vbNewLine
                        LastSoil = MyW.SpLI(I).SoilIndex(MyN)

                        'INSERT IN XML
                        MyXML.Add_SimpleText("Calculate active pressures at El. " + Math.Round(MyW.RES.EL(I), 3).ToString + MyI.UnitL)
                        MyXML.Add_SimpleEqual("c", "", Math.Round(MyW.SpLI(I).c(MyN), 3).ToString, MyI.UnitS + " soil cohesion at point.")
                        MyXML.Add_SimpleEqual(GREEK_Sigma, "v.eff", Math.Round(MyW.SvL(I, MyN), 3).ToString, MyI.UnitS + " vertical effective stress at point.")
                        ' Writes the formula shown in the echo line into the report as an
                        ' equation, ending with the rounded pressure and stress unit.
                        MyXML.Add_ThreeParameterMerge(GREEK_Sigma, "h.a", GREEK_Sigma, "v.eff", "", "", "", "K", "a.h", "", "- 2 c ", "K", "a.h", "0.5", "", Math.Round(BBact, 3).ToString, MyI.UnitS)
                    End If

                    ' The new pressure replaces both Sa and R for stage MyN, so the values read at
                    ' the top of this block are not carried forward.
                    MyW.SpLI(I).Sa(MyN) = BBact
                    MyW.SpLI(I).R(MyN) = BBact
                End If
                '=================================A-wall

                '=================================B-wall
                If MyW.SpLJ(I).IsActive(MyN) Then
                    DEL = MyW.SpLJ(I).Fr(MyN)
                    BBact = MyW.SpLJ(I).R(MyN)
                    Actt = MyW.SpLJ(I).Sa(MyN)

                    If MyST.UseWallFRA And Not IgnoreWallFriction Then
                        DEL_act = Return_ActiveWallFrictionDeltaRAD(Winst, DEL)
                    Else : DEL_act = 0
                    End If

                    Select Case EQ_No
                        Case 0 'Coulomb
                            Ka = Coulomb_Ka(MyW.SpLJ(I).Fr(MyN), BB, ALPHArad, DEL_act, True, GetToHorizontal) 'value for horizontal!

                            If LastSoil <> MyW.SpLJ(I).SoilIndex(MyN) Then
                                tempECHO += MySpaceS + "* COULOMB KaHorizontal(FR= " + Math.Round(MyW.SpLJ(I).Fr(MyN) * 180 / Math.PI, 2).ToString + "deg, Surface= " + Math.Round(ALPHArad * 180 / Math.PI, 2).ToString + "deg, dWall= " + Math.Round(DEL_act * 180 / Math.PI, 2).ToString + ", Bwall= " + Math.Round(BB * 180 / Math.PI, 2).ToString + "deg)" + vbNewLine
                                tempECHO += MySpaceS + "*         KaHorizontal = " + Math.Round(Ka, 3).ToString + vbNewLine
                                'INSERT IN XML
                                MyXML.Add_SimpleText("Sample Ka calculation at El. " + Math.Round(MyW.RES.EL(I), 3).ToString + MyI.UnitL + ", soil type: " + Soils(MyW.SpLJ(I).SoilIndex(MyN)).Name)
                                Coulomb_Ka(MyW.SpLJ(I).Fr(MyN), BB, ALPHArad, DEL_act, True, GetToHorizontal, MyXML)
                            End If

                        Case 1 'Mononobe-Okabe
                    End Select

                    If MyW.SpLJ(I).Fr(MyN) = 0 And ALPHArad <> 0 Then
                        TRIANGLEalpha = Math.PI / 4
                        Ka = TriangleAreaRatioWithBhorizontal(TRIANGLEalpha, ALPHArad)
                        If LastSoil <> MyW.SpLJ(I).SoilIndex(MyN) Then
                            tempECHO += MySpaceS + "* Soil has only cohesion but surface angle is greater than zero. Ka set to triangle area ratio." + vbNewLine
                            tempECHO += MySpaceS + "*         KaHorizontal = " + Math.Round(Ka, 3).ToString + vbNewLine
                            'INSERT IN XML
                            MyXML.Add_SimpleText("Sample Ka calculation at El. " + Math.Round(MyW.RES.EL(I), 3).ToString + MyI.UnitL + ", soil type: " + Soils(MyW.SpLJ(I).SoilIndex(MyN)).Name)
                            MyXML.Add_SimpleText("Soil has only cohesion but surface angle is greater than zero. Ka set by triangular area ratio with 45 degree wedge.")
                            MyXML.Add_SimpleEqual("Approximate K", "a", Math.Round(Ka, 3).ToString, " ")
                        End If
                    End If

                    BBact = Math.Max(MyW.SvL(I, MyN) * Ka - 2 * MyW.SpLJ(I).c(MyN) * Math.Sqrt(Ka), 0) 'Active horizontal pressure for B side
                    If LastSoil <> MyW.SpLJ(I).SoilIndex(MyN) Then
                        tempECHO += MySpaceS + "* Active pressures at EL= " + Math.Round(MyW.RES.EL(I), 3).ToString + MyI.UnitL + ", sh'active= Kah x sv' - 2 x c x Ka^0.5 >=0 " + vbNewLine
                        tempECHO += MySpaceS + "*           sh'active= " + Math.Round(MyW.SvL(I, MyN), 3).ToString + MyI.UnitS + " x " + Math.Round(Ka, 3).ToString + " - 2 x " + Math.Round(MyW.SpLJ(I).c(MyN), 3).ToString + MyI.UnitS + " x (" + Math.Round(Ka, 3).ToString + ")^0.5 = " + Math.Round(BBact, 3).ToString + MyI.UnitS + vbNewLine
                        LastSoil = MyW.SpLJ(I).SoilIndex(MyN)

                        'INSERT IN XML
                        MyXML.Add_SimpleText("Calculate active pressures at El. " + Math.Round(MyW.RES.EL(I), 3).ToString + MyI.UnitL + ", soil type: " + Soils(LastSoil).Name)
                        MyXML.Add_SimpleEqual("c", "", Math.Round(MyW.SpLJ(I).c(MyN), 3).ToString, MyI.UnitS + " soil cohesion at point.")
                        MyXML.Add_SimpleEqual(GREEK_Sigma, "v.eff", Math.Round(MyW.SvL(I, MyN), 3).ToString, MyI.UnitS + " vertical effective stress at point.")
                        MyXML.Add_ThreeParameterMerge(GREEK_Sigma, "h.a", GREEK_Sigma, "v.eff", "", "", "", "K", "a.h", "", "- 2 c ", "K", "a.h", "0.5", "", Math.Round(BBact, 3).ToString, MyI.UnitS)
                    End If

                    MyW.SpLJ(I).Sa(MyN) = BBact
                    MyW.SpLJ(I).R(MyN) = BBact

                End If

                '=================================B-wall

            Next I

            ' After the loop, the last J point has its R set to 0 whether or not it was active at
            ' MyN. Its Sa keeps the computed pressure.
            MyW.SpLJ(MyW.Nd()).R(MyN) = 0 'ensure that it IS ZERO (0)

        End If

        ' A separate check rather than ElseIf. Since DR_Side cannot equal both -1 and 1, at most
        ' one side runs per call, and LastSoil is still -1 when this block starts. Any other
        ' DR_Side value leaves MyW untouched.
        If DR_Side = 1 Then '->> complete for active-earth pressures of active which act to this side as well

            MyXML.Add_SimpleText("Calculate active earth pressures on right wall side")

            ' Right side: visits SpRI and SpRJ with stress SvR and angles BR, following the same
            ' steps as the left side.
            For I = 0 To MyW.Nd() 'Loop thru all the points
                ' BR is indexed with the bound taken from BL, so both sides clamp at the same
                ' point index.
                BB = MyW.BR(Math.Min(I, Npnts))
                If SetBtoVertical Then BB = Math.PI / 2
                If GetToHorizontal Then Kah = Math.Sin(BB)
                '=================================A-wall
                If MyW.SpRI(I).IsActive(MyN) Then
                    DEL = MyW.SpRI(I).Fr(MyN)
                    BBact = MyW.SpRI(I).R(MyN)
                    Actt = MyW.SpRI(I).Sa(MyN)

                    ' Same wall-friction rule as the left side: zero unless the stage enables it
                    ' and the caller does not ignore it.
                    If MyST.UseWallFRA And Not IgnoreWallFriction Then
                        DEL_act = Return_ActiveWallFrictionDeltaRAD(Winst, DEL)
                        Kah = Math.Sin(BB - DEL_act)
                    Else : DEL_act = 0
                    End If

                    Select Case EQ_No
                        Case 0 'Coulomb
                            Ka = Coulomb_Ka(MyW.SpRI(I).Fr(MyN), BB, ALPHArad, DEL_act, True, GetToHorizontal) 'value for horizontal!
                            Ka = Coulomb_Ka(MyW.SpRI(I).Fr(MyN), BB, ALPHArad, DEL_act, True, GetToHorizontal) 'value for horizontal!

                            ' Layer-change check against the shared LastSoil, as on the left. The
                            ' radian-to-degree echo formatting is identical.
                            If LastSoil <> MyW.SpRI(I).SoilIndex(MyN) Then
                                tempECHO += MySpaceS + "* COULOMB KaHorizontal(FR= " + Math.Round(MyW.SpRI(I).Fr(MyN) * 180 / Math.PI, 2).ToString + "deg, Surface= " + Math.Round(ALPHArad * 180 / Math.PI, 2).ToString + "deg, dWall= " + Math.Round(DEL_act * 180 / Math.PI, 2).ToString + ", Bwall= " + Math.Round(BB * 180 / Math.PI, 2).ToString + "deg)" + vbNewLine
                                tempECHO += MySpaceS + "*         KaHorizontal = " + Math.Round(Ka, 3).ToString + vbNewLine
                                'INSERT IN XML
                                MyXML.Add_SimpleText("Sample Ka calculation at El. " + Math.Round(MyW.RES.EL(I), 3).ToString + MyI.UnitL + ", soil type: " + Soils(MyW.SpRI(I).SoilIndex(MyN)).Name)
                                Coulomb_Ka(MyW.SpRI(I).Fr(MyN), BB, ALPHArad, DEL_act, True, GetToHorizontal, MyXML)
                            End If

                        Case 1 'Mononobe-Okabe
                    End Select

                    ' Cohesion-only soil under a non-zero slope again overrides Ka with the 45
                    ' degree triangle area ratio.
                    If MyW.SpRI(I).Fr(MyN) = 0 And ALPHArad <> 0 Then
                        TRIANGLEalpha = Math.PI / 4
                        Ka = TriangleAreaRatioWithBhorizontal(TRIANGLEalpha, ALPHArad)
                        If LastSoil <> MyW.SpRI(I).SoilIndex(MyN) Then
                            tempECHO += MySpaceS + "* Soil has only cohesion but surface angle is greater than zero. Ka set to triangle area ratio." + vbNewLine
                            tempECHO += MySpaceS + "*         KaHorizontal = " + Math.Round(Ka, 3).ToString + vbNewLine
                            'INSERT IN XML
                            MyXML.Add_SimpleText("Sample Ka calculation at El. " + Math.Round(MyW.RES.EL(I), 3).ToString + MyI.UnitL + ", soil type: " + Soils(MyW.SpRI(I).SoilIndex(MyN)).Name)
                            MyXML.Add_SimpleText("Soil has only cohesion but surface angle is greater than zero. Ka set by triangular area ratio with 45 degree wedge.")
                            MyXML.Add_SimpleEqual("Approximate K", "a", Math.Round(Ka, 3).ToString, " ")
                        End If
                    End If
                    ' Active pressure from SvR, floored at 0. A negative value from high cohesion,
                    ' such as c=10 with sv'=30 and Ka=0.333, is stored as 0.
                    BBact = Math.Max(MyW.SvR(I, MyN) * Ka - 2 * MyW.SpRI(I).c(MyN) * Math.Sqrt(Ka), 0) 'Active horizontal pressure for A side

                    ' Reports on a soil change only, with no extra report at the last point.
                    If LastSoil <> MyW.SpRI(I).SoilIndex(MyN) Then
                        tempECHO += MySpaceS + "* Active pressures at EL= " + Math.Round(MyW.RES.EL(I), 3).ToString + MyI.UnitL + ", sh'active= Kah x sv' - 2 x c x Ka^0.5 >=0 " + vbNewLine
                        tempECHO += MySpaceS + "*           sh'active= " + Math.Round(MyW.SvR(I, MyN), 3).ToString + MyI.UnitS + " x " + Math.Round(Ka, 3).ToString + " - 2 x " + Math.Round(MyW.SpRI(I).c(MyN), 3).ToString + MyI.UnitS + " x (" + Math.Round(Ka, 3).ToString + ")^0.5 = " + Math.Round(BBact, 3).ToString + MyI.UnitS + vbNewLine

                        LastSoil = MyW.SpRI(I).SoilIndex(MyN)

                        'INSERT IN XML
                        MyXML.Add_SimpleText("Calculate active pressures at El. " + Math.Round(MyW.RES.EL(I), 3).ToString + MyI.UnitL + ", soil type: " + Soils(LastSoil).Name)
                        MyXML.Add_SimpleEqual("c", "", Math.Round(MyW.SpRI(I).c(MyN), 3).ToString, MyI.UnitS + " soil cohesion at point.")
                        MyXML.Add_SimpleEqual(GREEK_Sigma, "v.eff", Math.Round(MyW.SvR(I, MyN), 3).ToString, MyI.UnitS + " vertical effective stress at point.")
                        MyXML.Add_ThreeParameterMerge(GREEK_Sigma, "h.a", GREEK_Sigma, "v.eff", "", "", "", "K", "a.h", "", "- 2 c ", "K", "a.h", "0.5", "", Math.Round(BBact, 3).ToString, MyI.UnitS)

                    End If

                    ' Sa and R both receive the new pressure for stage MyN.
                    MyW.SpRI(I).Sa(MyN) = BBact
                    MyW.SpRI(I).R(MyN) = BBact


                End If
                '=================================A-wall

                '=================================B-wall
                If MyW.SpRJ(I).IsActive(MyN) Then
                    DEL = MyW.SpRJ(I).Fr(MyN)
                    BBact = MyW.SpRJ(I).R(MyN)
                    Actt = MyW.SpRJ(I).Sa(MyN)

                    If MyST.UseWallFRA And Not IgnoreWallFriction Then
                        DEL_act = Return_ActiveWallFrictionDeltaRAD(Winst, DEL)
                        Kah = Math.Sin(BB - DEL_act)
                    Else : DEL_act = 0
                    End If

                    Select Case EQ_No
                        Case 0 'Coulomb
                            Ka = Coulomb_Ka(MyW.SpRJ(I).Fr(MyN), BB, ALPHArad, DEL_act, True, GetToHorizontal) 'value for horizontal!

                            If LastSoil <> MyW.SpRJ(I).SoilIndex(MyN) Then
                                tempECHO += MySpaceS + "* COULOMB KaHorizontal(FR= " + Math.Round(MyW.SpRJ(I).Fr(MyN) * 180 / Math.PI, 2).ToString + "deg, Surface= " + Math.Round(ALPHArad * 180 / Math.PI, 2).ToString + "deg, dWall= " + Math.Round(DEL_act * 180 / Math.PI, 2).ToString + ", Bwall= " + Math.Round(BB * 180 / Math.PI, 2).ToString + "deg)" + vbNewLine
                                tempECHO += MySpaceS + "*         KaHorizontal = " + Math.Round(Ka, 3).ToString + vbNewLine
                                'INSERT IN XML
                                MyXML.Add_SimpleText("Sample Ka calculation at El. " + Math.Round(MyW.RES.EL(I), 3).ToString + MyI.UnitL + ", soil type: " + Soils(MyW.SpRJ(I).SoilIndex(MyN)).Name)
                                Coulomb_Ka(MyW.SpRJ(I).Fr(MyN), BB, ALPHArad, DEL_act, True, GetToHorizontal, MyXML)
                            End If

                        Case 1 'Mononobe-Okabe
                    End Select

                    If MyW.SpRJ(I).Fr(MyN) = 0 And ALPHArad <> 0 Then
                        TRIANGLEalpha = Math.PI / 4
                        Ka = TriangleAreaRatioWithBhorizontal(TRIANGLEalpha, ALPHArad)
                        If LastSoil <> MyW.SpRJ(I).SoilIndex(MyN) Then
                            tempECHO += MySpaceS + "* Soil has only cohesion but surface angle is greater than zero. Ka set to triangle area ratio." + vbNewLine
                            tempECHO += MySpaceS + "*         KaHorizontal = " + Math.Round(Ka, 3).ToString + vbNewLine
                            'INSERT IN XML
                            MyXML.Add_SimpleText("Sample Ka calculation at El. " + Math.Round(MyW.RES.EL(I), 3).ToString + MyI.UnitL + ", soil type: " + Soils(MyW.SpRJ(I).SoilIndex(MyN)).Name)
                            MyXML.Add_SimpleText("Soil has only cohesion but surface angle is greater than zero. Ka set by triangular area ratio with 45 degree wedge.")
                            MyXML.Add_SimpleEqual("Approximate K", "a", Math.Round(Ka, 3).ToString, " ")
                        End If
                    End If
                    ' Same floored formula using SvR and this array's cohesion.
                    BBact = Math.Max(MyW.SvR(I, MyN) * Ka - 2 * MyW.SpRJ(I).c(MyN) * Math.Sqrt(Ka), 0) 'Active horizontal pressure for B side

                    ' Skipped when SpRI already reported this layer at the same point.
                    If LastSoil <> MyW.SpRJ(I).SoilIndex(MyN) Then
                        tempECHO += MySpaceS + "* Active pressures at EL= " + Math.Round(MyW.RES.EL(I), 3).ToString + MyI.UnitL + ", sh'active= Kah x sv' - 2 x c x Ka^0.5 >=0 " + vbNewLine
                        tempECHO += MySpaceS + "*           sh'active= " + Math.Round(MyW.SvR(I, MyN), 3).ToString + MyI.UnitS + " x " + Math.Round(Ka, 3).ToString + " - 2 x " + Math.Round(MyW.SpRJ(I).c(MyN), 3).ToString + MyI.UnitS + " x (" + Math.Round(Ka, 3).ToString + ")^0.5 = " + Math.Round(BBact, 3).ToString + MyI.UnitS + vbNewLine
                        LastSoil = MyW.SpRJ(I).SoilIndex(MyN)

                        'INSERT IN XML
                        MyXML.Add_SimpleText("Calculate active pressures at El. " + Math.Round(MyW.RES.EL(I), 3).ToString + MyI.UnitL + ", soil type: " + Soils(LastSoil).Name)
                        MyXML.Add_SimpleEqual("c", "", Math.Round(MyW.SpRJ(I).c(MyN), 3).ToString, MyI.UnitS + " soil cohesion at point.")
                        MyXML.Add_SimpleEqual(GREEK_Sigma, "v.eff", Math.Round(MyW.SvR(I, MyN), 3).ToString, MyI.UnitS + " vertical effective stress at point.")
                        MyXML.Add_ThreeParameterMerge(GREEK_Sigma, "h.a", GREEK_Sigma, "v.eff", "", "", "", "K", "a.h", "", "- 2 c ", "K", "a.h", "0.5", "", Math.Round(BBact, 3).ToString, MyI.UnitS)

                    End If

                    ' The computed pressure replaces both stored values.
                    MyW.SpRJ(I).Sa(MyN) = BBact
                    MyW.SpRJ(I).R(MyN) = BBact

                End If
                '=================================B-wall
            Next I

            ' Right-side counterpart of the left-side reset: the last SpRJ point's R is set to 0
            ' after the loop, while its Sa is unchanged.
            MyW.SpRJ(MyW.Nd()).R(MyN) = 0 'ensure that it IS ZERO (0)


        End If

    End Sub

End Module

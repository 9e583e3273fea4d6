Imports HelixPile.MathNet.Numerics
Imports System.Math
Imports HelixPile.CBIOS
Imports DeepEx
Imports DeepEx.IO
Partial Module MOD_DeepCalculator



    ''' <summary>
    ''' DR_Side selects the wall side: 1 processes the left data (BL, SpLI, SpLJ, SvL) and -1 the
    ''' right data (BR, SpRI, SpRJ, SvR). Any other value only writes the heading and seismic lines.
    ''' Results are written back into MyW at stage index MyN.
    ''' </summary>
    Public Sub Resist_Kp_Alpha_DFR(ByRef MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef MyST As MOD_StageClass.Stage, ByRef DR_Side As Integer, ByRef ALPHArad As Double, ByRef EQ_No As Integer, SetBtoVertical As Boolean, GetToHorizontal As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyWi As MOD_WallResults.WallInstance, ByRef Soils As List(Of MODsoils.Soil), ByRef MyI As MODprojectInfo.ProjectInformation)
        ' Both accelerations stay 0 when the stage has no seismic load, so Return_KP receives
        ' zeros in that case.
        Dim temp_ay As Double = 0
        Dim temp_ax As Double = 0
        With MyXML
            .Add_SimpleText("Passive earth pressure calculations for stage: " & MyST.Name)
            If MyST.EQ_Use = True Then

                Call MyXML.Add_SimpleText("Seismic accelerations on stage: " & MyST.Name)


                ' Vertical is negated. Horizontal is negated and multiplied by DR_Side, so EQ_ax =
                ' 0.2 gives temp_ax = -0.2 on the left side and 0.2 on the right side.
                temp_ay = -MyST.EQ_ay
                temp_ax = -MyST.EQ_ax * DR_Side

                Call MyXML.Add_SimpleEqual("Vertical acceleration " & GREEK_ALPHA, "y", Round(temp_ay, 3), "g, + downwards.")
                Call MyXML.Add_SimpleEqual("Horizontal acceleration " & GREEK_ALPHA, "x", Round(temp_ax, 3), "g, + rightwards.")

                ' Only the factor of the first soil code entry, S(0).F_EQ, scales both components;
                ' with F_EQ = 0.5, temp_ax = 0.2 becomes 0.1. These scaled values are the ones
                ' passed to Return_KP.
                temp_ax *= tempUserCode.S(0).F_EQ
                temp_ay *= tempUserCode.S(0).F_EQ

                ' When the factor differs from 1 the report shows raw value, factor and product;
                ' otherwise it repeats the plain values.
                If tempUserCode.S(0).F_EQ <> 1 Then
                    Call MyXML.Add_TwoParameterMultiply("Vertical acceleration " & GREEK_ALPHA, "y", Round(-MyST.EQ_ay, 3), "", Round(tempUserCode.S(0).F_EQ, 3), "", Round(temp_ay, 3), "g, + downwards.")
                    Call MyXML.Add_TwoParameterMultiply("Horizontal acceleration " & GREEK_ALPHA, "x", Round(-MyST.EQ_ax * DR_Side, 3), "", Round(tempUserCode.S(0).F_EQ, 3), "", Round(temp_ax, 3), "g, + rightwards.")
                Else
                    Call MyXML.Add_SimpleEqual("Vertical acceleration " & GREEK_ALPHA, "y", Round(temp_ay, 3), "g, + downwards.")
                    Call MyXML.Add_SimpleEqual("Horizontal acceleration " & GREEK_ALPHA, "x", Round(temp_ax, 3), "g, + rightwards.")

                End If

            End If
        End With
        Dim iBest As Integer
        Dim SoilSprIndex As Integer = -1
        If DR_Side = 1 Then
            '//LEFT PASSIVE
            For iBest = 0 To MyW.Nd
                ' Wall inclination at this node in radians; SetBtoVertical overrides it with PI/2.
                Dim tempBRad As Double = MyW.BL(iBest)
                Dim F As Double = 1
                ' F stays 1 unless horizontal components are requested, then it is Sin of the
                ' inclination, which is still 1 when the wall is forced vertical.
                If SetBtoVertical = True Then tempBRad = PI / 2
                If GetToHorizontal = True Then F = Sin(tempBRad)

                If MyW.SpLI(iBest).IsActive(MyN) = True Then
                    ' The spring's Fr value for stage MyN feeds Return_WallFriction here and,
                    ' inside Return_KP, the chosen Kp method.
                    Dim SigmaP_Estimated As Double = MyW.SpLI(iBest).Fr(MyN)
                    Dim ExistingResists As Double = MyW.SpLI(iBest).R(MyN)

                    Dim SigV = MyW.SpLI(iBest).Sa(MyN)


                    '/Wall Friction Angle, positve UP on a Left wall
                    Dim WallFrictionAngle = Return_WallFriction(SigmaP_Estimated, MyWi, tempBRad, F, MyST.UseWallFRP, False)
                    ' OptRecordXML is passed False so Return_KP adds no lines; logging goes
                    ' through KP_calculation_RecordXML only under the condition below.
                    Dim Kp = Return_KP(MyW.SpLI(iBest), EQ_No, MyN, MyST, ALPHArad, tempBRad, WallFrictionAngle, GetToHorizontal, temp_ax, temp_ay, False, MyXML)
                    ' Passive stress is SvL times Kp plus 2c√Kp, clamped at zero. For SvL = 100,
                    ' Kp = 4 and c = 10 this gives 400 + 2·10·2 = 440. A negative total, such as
                    ' SvL = 0 and c = -5, gives 0.
                    Dim Sp = Max(MyW.SvL(iBest, MyN) * Kp + 2 * MyW.SpLI(iBest).c(MyN) * Sqrt(Kp), 0)

                    If MyW.SpLI(iBest).SoilIndex(MyN) <> SoilSprIndex Or iBest = MyW.Nd Then '   do change

                        KP_calculation_RecordXML(tempECHO, MySpaceS, MyW, MyST, EQ_No, iBest, MyN, MyW.SpLI(iBest), MyW.SvL(iBest, MyN), Sp, Kp, temp_ax, temp_ay, MyXML, ALPHArad, WallFrictionAngle, GetToHorizontal, tempBRad, Soils, MyI)
                        SoilSprIndex = MyW.SpLI(iBest).SoilIndex(MyN)
                    End If

                    ' Sp and R both receive the passive stress, replacing the previous R for this
                    ' stage.
                    MyW.SpLI(iBest).Sp(MyN) = Sp
                    MyW.SpLI(iBest).R(MyN) = Sp
                End If

                If MyW.SpLJ(iBest).IsActive(MyN) = True Then
                    Dim SigmaP_Estimated2 As Double = MyW.SpLJ(iBest).Fr(MyN)
                    Dim ExistingResists As Double = MyW.SpLJ(iBest).R(MyN)
                    Dim SigV = MyW.SpLJ(iBest).Sa(MyN)

                    '/Wall Friction Angle, positve UP on a Left wall
                    Dim WallFrictionAngle = Return_WallFriction(SigmaP_Estimated2, MyWi, tempBRad, F, MyST.UseWallFRP, False)
                    Dim Kp = Return_KP(MyW.SpLJ(iBest), EQ_No, MyN, MyST, ALPHArad, tempBRad, WallFrictionAngle, GetToHorizontal, temp_ax, temp_ay, False, MyXML)

                    Dim Sp = Max(MyW.SvL(iBest, MyN) * Kp + 2 * MyW.SpLJ(iBest).c(MyN) * Sqrt(Kp), 0)

                    If MyW.SpLJ(iBest).SoilIndex(MyN) <> SoilSprIndex Then
                        KP_calculation_RecordXML(tempECHO, MySpaceS, MyW, MyST, EQ_No, iBest, MyN, MyW.SpLJ(iBest), MyW.SvL(iBest, MyN), Sp, Kp, temp_ax, temp_ay, MyXML, ALPHArad, WallFrictionAngle, GetToHorizontal, tempBRad, Soils, MyI)
                        SoilSprIndex = MyW.SpLJ(iBest).SoilIndex(MyN)
                    End If

                    MyW.SpLJ(iBest).Sp(MyN) = Sp
                    MyW.SpLJ(iBest).R(MyN) = Sp
                End If


            Next

            ' After the loop, the last node's J spring has its resistance zeroed, overriding any
            ' value just stored.
            MyW.SpLJ(MyW.Nd).R(MyN) = 0

        End If ''(If DR_Side = 1 then) LEFT
        ' Same steps as the left branch, using right-side inclinations, springs and SvR.
        If DR_Side = -1 Then
            For iBest = 0 To MyW.Nd
                Dim tempBRad As Double = MyW.BR(iBest)
                Dim F As Double = 1
                If SetBtoVertical = True Then tempBRad = PI / 2
                If GetToHorizontal = True Then F = Sin(tempBRad)

                If MyW.SpRI(iBest).IsActive(MyN) = True Then
                    Dim SigmaP_Estimated As Double = MyW.SpRI(iBest).Fr(MyN)
                    Dim ExistingResists As Double = MyW.SpRI(iBest).R(MyN)

                    Dim SigV As Double = MyW.SpRI(iBest).Sa(MyN)

                    '/Wall Friction Angle, positive DOWN on a Left wall = positive UP on Right wall
                    Dim WallFrictionAngle = Return_WallFriction(SigmaP_Estimated, MyWi, tempBRad, F, MyST.UseWallFRP, False)
                    Dim Kp = Return_KP(MyW.SpRI(iBest), EQ_No, MyN, MyST, ALPHArad, tempBRad, WallFrictionAngle, GetToHorizontal, temp_ax, temp_ay, False, MyXML)
                    Dim Sp = Max(MyW.SvR(iBest, MyN) * Kp + 2 * MyW.SpRI(iBest).c(MyN) * Sqrt(Kp), 0)

                    If MyW.SpRI(iBest).SoilIndex(MyN) <> SoilSprIndex Or iBest = MyW.Nd Then
                        KP_calculation_RecordXML(tempECHO, MySpaceS, MyW, MyST, EQ_No, iBest, MyN, MyW.SpRI(iBest), MyW.SvR(iBest, MyN), Sp, Kp, temp_ax, temp_ay, MyXML, ALPHArad, WallFrictionAngle, GetToHorizontal, tempBRad, Soils, MyI)
                        SoilSprIndex = MyW.SpRI(iBest).SoilIndex(MyN)
                    End If


                    MyW.SpRI(iBest).Sp(MyN) = Sp    '////////////////////////////   Passive Stress
                    MyW.SpRI(iBest).R(MyN) = Sp   '///////////////////////////    Passive Stress

                End If



                If MyW.SpRJ(iBest).IsActive(MyN) = True Then
                    Dim SigmaP_Estimated2 As Double = MyW.SpRJ(iBest).Fr(MyN)
                    Dim ExistingResists As Double = MyW.SpRJ(iBest).R(MyN)
                    Dim SigV As Double = MyW.SpRJ(iBest).Sa(MyN)

                    '/Wall Friction Angle, positve DOWN on a Left wall = positive UP on Right wall
                    Dim WallFrictionAngle = Return_WallFriction(SigmaP_Estimated2, MyWi, tempBRad, F, MyST.UseWallFRP, False)
                    Dim Kp As Double = Return_KP(MyW.SpRJ(iBest), EQ_No, MyN, MyST, ALPHArad, tempBRad, WallFrictionAngle, GetToHorizontal, temp_ax, temp_ay, False, MyXML)
                    Dim Sp As Double = Max(MyW.SvR(iBest, MyN) * Kp + 2 * MyW.SpRJ(iBest).c(MyN) * Sqrt(Kp), 0)

                    If MyW.SpRJ(iBest).SoilIndex(MyN) <> SoilSprIndex Then
                        KP_calculation_RecordXML(tempECHO, MySpaceS, MyW, MyST, EQ_No, iBest, MyN, MyW.SpRJ(iBest), MyW.SvR(iBest, MyN), Sp, Kp, temp_ax, temp_ay, MyXML, ALPHArad, WallFrictionAngle, GetToHorizontal, tempBRad, Soils, MyI)
                        SoilSprIndex = MyW.SpRJ(iBest).SoilIndex(MyN)
                    End If


                    MyW.SpRJ(iBest).Sp(MyN) = Sp    '////////////////////////////   Passive Stress
                    MyW.SpRJ(iBest).R(MyN) = Sp   '///////////////////////////    Passive Stress

                End If

            Next

            ' Right-side counterpart of zeroing the last J spring's resistance.
            MyW.SpRJ(MyW.Nd).R(MyN) = 0
        End If

    End Sub

    ''' <summary>
    ''' B is the wall inclination in radians and DFR the wall friction angle. Ax and Ay reach only
    ''' methods 0, 3 and 6. No parameter is reassigned by this function's own statements.
    ''' </summary>
    Public Function Return_KP(ByRef SP As MOD_SoilSpringDeepEX.SoilSpring, ByRef EQ_No As Integer, ByRef MyN As Integer, ByRef MyST As MOD_StageClass.Stage, ByRef ALPHArad As Double, ByRef B As Double, ByRef DFR As Double, ByRef GetToHorizontal As Boolean, ByRef Ax As Double, ByRef Ay As Double, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double
        ' Kp stays at its default 0 for an EQ_No outside 0 to 6, unless the zero-friction rule at
        ' the end replaces it.
        Dim Kp As Double

        If OptRecordXML = False Then
            ' Methods 1, 2 and 3 get the DM72_Calculations inclined-wall correction whenever B,
            ' rounded to 4 decimals, differs from 1.5708. So B = 1.5709 is corrected and B =
            ' 1.57081 is not.
            Select Case EQ_No
                Case 0
                    Kp = Coulomb_Kp(SP.Fr(MyN), ALPHArad, B, DFR, True, GetToHorizontal, Ax, Ay)
                Case 1
                    Kp = Kp_ButteeTable(ALPHArad, DFR, SP.Fr(MyN), True, GetToHorizontal)

                    If Round(B, 4) <> Round(PI / 2, 4) Then
                        Dim MyDM7 As New DM72_Calculations
                        Kp = MyDM7.Adjust_Kp_InclinedWall(Kp, SP.Fr(MyN), B, True)
                    End If

                Case 2
                    Kp = Caquot_Kp(SP.Fr(MyN), DFR, ALPHArad, True, GetToHorizontal)

                    If Round(B, 4) <> Round(PI / 2, 4) Then
                        Dim MyDM7 As New DM72_Calculations
                        Kp = MyDM7.Adjust_Kp_InclinedWall(Kp, SP.Fr(MyN), B, True)
                    End If

                Case 3
                    Kp = Lancellota_Kp(SP.Fr(MyN), ALPHArad, DFR, True, GetToHorizontal, Ax, Ay)

                    If Round(B, 4) <> Round(PI / 2, 4) Then
                        Dim MyDM7 As New DM72_Calculations
                        Kp = MyDM7.Adjust_Kp_InclinedWall(Kp, SP.Fr(MyN), B, True)
                    End If
                Case 4
                    Kp = EC7_Kp(SP.Fr(MyN), ALPHArad, B, DFR, True, GetToHorizontal)
                Case 5
                    Kp = EC7_Kp_Orr(SP.Fr(MyN), ALPHArad, B, DFR, True, GetToHorizontal)
                Case 6
                    Kp = Coulomb_Kp_DAS(SP.Fr(MyN), ALPHArad, B, DFR, True, GetToHorizontal, Ax, Ay)
                Case Else

            End Select

        Else

            ' This logging branch makes the same calls as above for methods 0, 1, 2, 3 and 6. It
            ' adds report lines for methods 1 and 3 and passes MyXML into the two EC7 calls.
            Select Case EQ_No

                Case 0
                    Kp = Coulomb_Kp(SP.Fr(MyN), ALPHArad, B, DFR, True, GetToHorizontal, Ax, Ay)

                Case 1
                    Kp = Kp_ButteeTable(ALPHArad, DFR, SP.Fr(MyN), True, GetToHorizontal)
                    With MyXML
                        ' The table value is logged before any inclination correction, and logged
                        ' again after it when B is not vertical.
                        Call .Add_SimpleEqual("K", "p.Caquot", Round(Kp, 3), " extrapolated from Caquot-Kerisel tables.")

                        If Round(B, 4) <> Round(PI / 2, 4) Then
                            Dim MyDM7 As New DM72_Calculations
                            Kp = MyDM7.Adjust_Kp_InclinedWall(Kp, SP.Fr(MyN), B, True)
                            Call .Add_SimpleEqual("K", "p.Caquot", Round(Kp, 3), " adjusted for inclined wall per DM7.2 approximation.")
                        End If

                    End With
                Case 2
                    Kp = Caquot_Kp(SP.Fr(MyN), DFR, ALPHArad, True, GetToHorizontal)
                    If Round(B, 4) <> Round(PI / 2, 4) Then

                        Dim MyDM7 As New DM72_Calculations
                        Kp = MyDM7.Adjust_Kp_InclinedWall(Kp, SP.Fr(MyN), B, True)

                    End If
                Case 3
                    Kp = Lancellota_Kp(SP.Fr(MyN), ALPHArad, DFR, True, GetToHorizontal, Ax, Ay)
                    If Round(B, 4) <> Round(PI / 2, 4) Then

                        Dim MyDM7 As New DM72_Calculations
                        Kp = MyDM7.Adjust_Kp_InclinedWall(Kp, SP.Fr(MyN), B, True)
                        ' Method 3 logs only the corrected value, and only when the wall is
                        ' inclined; method 2 logs nothing here.
                        Call MyXML.Add_SimpleEqual("K", "p.Caquot", Round(Kp, 3), " adjusted for inclined wall per DM7.2 Fig. 5")
                    End If
                Case 4
                    Kp = EC7_Kp(SP.Fr(MyN), ALPHArad, B, DFR, True, GetToHorizontal, MyXML)
                Case 5
                    Kp = EC7_Kp_Orr(SP.Fr(MyN), ALPHArad, B, DFR, True, GetToHorizontal, MyXML)

                Case 6
                    Kp = Coulomb_Kp_DAS(SP.Fr(MyN), ALPHArad, B, DFR, True, GetToHorizontal, Ax, Ay)

            End Select
        End If

        ' A zero Fr with a nonzero ALPHArad bypasses every method's result and returns
        ' TriangleAreaRatioWithBhorizontal(PI/4, ALPHArad) instead.
        If SP.Fr(MyN) = 0 And ALPHArad <> 0 Then
            Return TriangleAreaRatioWithBhorizontal(PI / 4, ALPHArad)
        End If

        Return Kp
    End Function

 
End Module

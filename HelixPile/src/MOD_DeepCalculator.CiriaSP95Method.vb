' Works out how a strip surcharge loads an embedded wall and what load factor that surcharge gets.
' For a strip surcharge, the strip's edge on the wall side, its soil and its width give CIRIA
' footing depths and a pressure, which are spread into vertical stresses at the wall's result
' elevations on one side. Those stresses are turned into lateral spring loads by the stage's
' pressure method, with left-side stresses adding to and right-side stresses subtracting from
' QpresI and QpresJ. The load-factor function picks a base factor from the soil code, then a
' load-combination override or an automatic favorable/unfavorable choice. It appends its
' explanation to the caller's echo text.
Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Collection of Functions To perform calculations with DeepEx object model
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class DeepCalculatorSimple

#Region "Levels"

#End Region
#Region "Soil and water at point"

        'rev 11
        Public Shared Sub StripSurcharge_CiriaSP95_1993_MEthod(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef DS As DesignSection, ByRef ST As Stage, ByRef S As Surcharge, ByRef tempUserCode As General_SoilCode, ByRef MySoils As List(Of Soil), ByRef LF As Double, ByRef P3 As Project3D_Deep)
            ' By default point 1 is the strip edge measured from the wall and point 0 the other
            ' edge; the If block below swaps the roles when point 0 lies to the right of the
            ' wall's result x. L is the plain horizontal width from the two x values.
            Dim x1 As Double = S.x(1)
            Dim z1 As Double = S.z(1, MyN)
            Dim z2 As Double = S.z(0, MyN)
            Dim Qo1 As Double = S.Qz(1, MyN)
            Dim Qo2 As Double = S.Qz(0, MyN)
            Dim QoEx As Double = S.Qz(1, MyN)
            Dim x2 As Double = S.x(1)
            Dim x3 As Double = S.x(0)
            Dim L As Double = Math.Abs(x2 - x3)

            ' -1 sends the stresses to the left-side arrays and 1 to the right-side arrays; it
            ' becomes 1 only when point 0 is right of the wall.
            Dim excside As Integer = -1

            Dim MyBoring As Boring = DS.BoringAtX(MyW.x, MyN, MySoils)
            ' Example: wall at x=5, strip from x0=8 to x1=12 gives x1=8, b=3 and excside 1; a
            ' strip from x0=-4 to x1=-1 keeps x1=-1, b=6 and excside -1.
            If S.x(0) > MyW.RES.x Then
                x1 = S.x(0)
                z1 = S.z(0, MyN)
                z2 = S.z(1, MyN)
                QoEx = S.Qz(0, MyN)
                excside = 1
                Qo2 = S.Qz(1, MyN)
                Qo1 = S.Qz(0, MyN)
            End If
            Dim b As Double = Math.Abs(MyW.RES.x - x1)

            Dim IntS As Integer = MyN
            ' The soil is read 0.01 below the chosen edge elevation so the lookup falls under the
            ' loaded surface; its FR feeds every CIRIA call below.
            Dim MySoil As Soil = SoilAt_XYZ(MyN, x1, z1 - 0.01, ST, MyBoring, MySoils, tempUserCode, True, DS, DS.UseCustomLineMode, False, False, P3)

            Dim Myf As New MOD_Footings.Footing(False)
            Dim d As Double = Myf.CIRIA_METHOD_depthA(b, MySoil.FR)
            ' FR is used in radians beside Math.PI/4. Example: L=4, DifQ=1 and FR=30° give
            ' cos(60°)=0.5 and L=3.5. A negative DifQ lengthens L, and the 0.1 floor keeps the
            ' width positive for the teta and pressure calls.
            If z2 <> z1 Then
                Dim DifQ = z2 - z1
                L -= DifQ * Math.Cos(Math.PI / 4.0 + MySoil.FR / 2.0)
                L = Math.Max(L, 0.1)
            End If
            Dim teta As Double = Myf.CIRIA_METHOD_depthCD(b, L, MySoil.FR)

            ' The pressure uses the intensity at the chosen edge (QoEx), and the load factor
            ' multiplies it only when it differs from 1.
            Dim P = Myf.CIRIA_Pn_Footing_Svo(QoEx, b, L, d, teta, MySoil.FR)
            If LF <> 1 Then P *= LF

            Y_SurfaceNoWalls(MyW.x, ST)
            ' elC and eoC turn the depths d and teta below the edge elevation into absolute
            ' elevations that bound the stress band on the wall.
            Dim elC = z1 - d
            Dim eoC = z1 - teta
            ' All four arrays match the wall's result elevation points and start at zero; only one
            ' pair is filled, so the other side adds nothing when applied.
            Dim L1 = MyW.RES.EL.GetUpperBound(0)
            Dim SVL(L1) As Double
            Dim SVLI(L1) As Double
            Dim SVR(L1) As Double
            Dim SVRI(L1) As Double

            ' Unequal end intensities use the overload that also takes both intensities; equal
            ' ones use the version without them.
            If Qo1 <> Qo2 Then
                If excside <= 0 Then
                    Myf.CIRIA_SetSVinc(MyW, SVL, SVLI, elC, eoC, P, Qo1, Qo2)
                Else
                    Myf.CIRIA_SetSVinc(MyW, SVR, SVRI, elC, eoC, P, Qo1, Qo2)
                End If
            Else

                If excside <= 0 Then
                    Myf.CIRIA_SetSVinc(MyW, SVL, SVLI, elC, eoC, P)
                Else
                    Myf.CIRIA_SetSVinc(MyW, SVR, SVRI, elC, eoC, P)
                End If
            End If
            'apply

            SurchargeApplyLateralFromVertical(MyW, MyN, ST, SVL, SVLI, SVR, SVRI)

        End Sub
        Public Shared Sub Surcharge_ApplySVE_toQ(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef MyST As Stage, ByRef SVL As Double(), ByRef SVLI As Double(), ByRef SVR As Double(), ByRef SVRI As Double(), ByRef iST As Integer, ByRef n As Integer, ByRef MyWi As WallInstance)
            ' The three branches differ only in the helper called; a change to the sign rule must
            ' be made in all three.
            If MyST.Drive_PressureMethod = 1 Then
                For [iS] = iST To n
                    MyW.QpresI([iS], MyN) += SurchargeOnSpringFromKoSV(MyW.SpLI([iS]), MyN, SVLI([iS]), MyWi)
                    MyW.QpresJ([iS], MyN) += SurchargeOnSpringFromKoSV(MyW.SpLJ([iS]), MyN, SVL([iS]), MyWi)

                    'surcharge on right side is usually in suction and leads to increased passive pressure both on anchors and pressures
                    'This should be the default behavior in general case
                    MyW.QpresI([iS], MyN) += -SurchargeOnSpringFromKoSV(MyW.SpRI([iS]), MyN, SVRI([iS]), MyWi)
                    MyW.QpresJ([iS], MyN) += -SurchargeOnSpringFromKoSV(MyW.SpRJ([iS]), MyN, SVR([iS]), MyWi)
                Next

            ElseIf MyST.Drive_PressureMethod = 8 Then
                ' Method 8 is the only branch whose helper receives the Stage.
                For [iS] = iST To n
                    MyW.QpresI([iS], MyN) += SurchargeOnSpringFromKaKoSV(MyW.SpLI([iS]), MyN, SVLI([iS]), MyWi, MyST)
                    MyW.QpresJ([iS], MyN) += SurchargeOnSpringFromKaKoSV(MyW.SpLJ([iS]), MyN, SVL([iS]), MyWi, MyST)

                    'surcharge on right side is usually in suction and leads to increased passive pressure both on anchors and pressures
                    'This should be the default behavior in general case
                    MyW.QpresI([iS], MyN) += -SurchargeOnSpringFromKaKoSV(MyW.SpRI([iS]), MyN, SVRI([iS]), MyWi, MyST)
                    MyW.QpresJ([iS], MyN) += -SurchargeOnSpringFromKaKoSV(MyW.SpRJ([iS]), MyN, SVR([iS]), MyWi, MyST)
                Next
            Else
                ' Any method value other than 1 or 8, including 0 or an unknown value, ends here.
                For [iS] = iST To n
                    MyW.QpresI([iS], MyN) += SurchargeOnSpringFromKaSV(MyW.SpLI([iS]), MyN, SVLI([iS]), MyWi)
                    MyW.QpresJ([iS], MyN) += SurchargeOnSpringFromKaSV(MyW.SpLJ([iS]), MyN, SVL([iS]), MyWi)
                    'surcharge on right side is usually in suction and leads to increased passive pressure both on anchors and pressures
                    'This should be the default behavior in general case
                    MyW.QpresI([iS], MyN) += -SurchargeOnSpringFromKaSV(MyW.SpRI([iS]), MyN, SVRI([iS]), MyWi)
                    MyW.QpresJ([iS], MyN) += -SurchargeOnSpringFromKaSV(MyW.SpRJ([iS]), MyN, SVR([iS]), MyWi)
                Next
            End If

        End Sub
        ''' <summary>
        ''' Hands the stress arrays on over every wall result elevation, from index 0 to the upper
        ''' bound of EL.
        ''' </summary>
        Public Shared Sub SurchargeApplyLateralFromVertical(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef ST As Stage, ByRef SVLI As Double(), ByRef SVLJ As Double(), ByRef SVRI As Double(), ByRef SVRJ As Double())
            Surcharge_ApplySVE_toQ(MyW, MyN, ST, SVLJ, SVLI, SVRJ, SVRI, 0, MyW.RES.EL.GetUpperBound(0))
        End Sub
        ''' <summary>
        ''' Returns the load factor for a surcharge in stage MyN1 and appends an explanation to
        ''' EchoString. The order is: base factors from the soil code, then the load-combination
        ''' Behave, then automatic selection when no combination decides, and finally division by
        ''' StandardFactor when UseStandardFactorB is set.
        ''' </summary>
        Public Shared Function LoadFactor_StripSurcharge(ByRef MyN1 As Integer, ByRef MyL As Surcharge, ByRef MyIndex As Integer, ByRef DS As DesignSection,
                                                    ByRef MyST As Stage, ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String,
                                                    ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double,
            ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result) As Double

            Dim MyEcho As String = ""
            Dim Fav_fx_LF As Double = 1.0R
            Dim LoadCombinationIndex As Integer = -1
            Dim Favorable_X_LF As Double = 1.0R
            Dim FinalLF As Double = 1.0R

            Dim MaxCombinationIndex As Integer
            Dim Nstages As Integer

            Dim EndStageX As Double
            ' N1 clamps the stage index to the number of stages before it indexes z, Qx and Qz.
            Dim N1 As Integer = Math.Min(MyN1, DS.GetNumberOfStages)

            'If the load is in the calculation zone then use combinations
            'behavior 0, unfavorable
            'behavior 1 , favorable
            'behavior 2 at wall, automatic

            'if the load is outside the calculation zone then check
            'if load is comparesive to the ground Manner

            'if the load is in the  calculation zone then clarify manner

            Dim LoadN As String = LoadType.LoadType_Describe(MyL.Type)


            ' When OptionIgnoreParatieCommentsB is set, no echo text is built, but the factor is
            ' computed in the same way.
            If Not OptionIgnoreParatieCommentsB Then
                MyEcho += MySpaceS & "* Stage: " & MyN1 & ", examine surcharge load " & MyIndex & " 1st point at Elev. " & Math.Round(MyL.z(0, N1), 3) & ", x= " & Math.Round(MyL.x(0), 3) & ", qx = " & Math.Round(MyL.Qx(0, N1), 3) & ", qz= " & Math.Round(MyL.Qz(0, N1), 3) & vbNewLine &
                MySpaceS & "*                                   2nd point at Elev. " & Math.Round(MyL.z(1, N1), 3) & ", x= " & Math.Round(MyL.x(1), 3) & ", qx = " & Math.Round(MyL.Qx(1, N1), 3) & ", qz= " & Math.Round(MyL.Qz(1, N1), 3) & vbNewLine
            End If

            If OptRecordXML Then
                MyXML.Add_SimpleText("Strip surcharge " & MyL.Name & " is a " & LoadN)
            End If

            'if is a user coderecord
            If MyST.SoilCode_Use Then 'this will use the standard state of soil code

                ' SetSoilCaseLoadFactors fills the unfavorable factor (Fav_fx_LF) and the
                ' favorable factor (Favorable_X_LF) for the load type. Both branches use the same
                ' soil case of the user code.
                SetSoilCaseLoadFactors(MyL.Type, tempUserCode.S(SoilCase1), Fav_fx_LF, Favorable_X_LF, False, False)

            ElseIf MyST.UseMultipleCodes Then

                SetSoilCaseLoadFactors(MyL.Type, tempUserCode.S(SoilCase1), Fav_fx_LF, Favorable_X_LF, False, False)
            Else
                ' Without a soil code both factors stay 1, so every branch below returns 1 before
                ' standardization.
                Fav_fx_LF = 1.0R
            End If
            ' The unfavorable factor is the default until a combination or the automatic rules
            ' replace it.
            FinalLF = Fav_fx_LF

            ' Combinations apply only when enabled and the index is not negative; otherwise
            ' control goes straight to the automatic rules.
            If DS.UseLoadCombination And DS.LoadCombinationIndex >= 0 Then

                Try
                    ' An index past the last combination, or any exception while reading
                    ' LoadCombinations or the surcharge's SurchargeFactors entry, falls through to
                    ' automatic selection with a note in the echo.
                    MaxCombinationIndex = LoadCombinations.GetUpperBound(0)
                    LoadCombinationIndex = DS.LoadCombinationIndex
                    If LoadCombinationIndex > MaxCombinationIndex Then
                        If Not OptionIgnoreParatieCommentsB Then
                            MyEcho += MySpaceS & "* Load combination " & DS.LoadCombinationIndex & " does not exist, combinations available are " & MaxCombinationIndex & vbNewLine
                            MyEcho += MySpaceS & "* Normal load factors used, with automatic selection." & vbNewLine
                        End If
                    Else
                        ' The Behave for this surcharge index decides: -1 ignored, 0 unfavorable,
                        ' 1 favorable, 2 automatic.
                        Select Case LoadCombinations(LoadCombinationIndex).SurchargeFactors(MyIndex).Behave
                            Case -1

                                ' An ignored load still passes through standardization at Line100,
                                ' where 0 divided by the standard factor remains 0.
                                FinalLF = 0.0
                                If Not OptionIgnoreParatieCommentsB Then
                                    MyEcho += MySpaceS & "*Load is ignored in load combination " & LoadCombinationIndex & ". LF= 0" & vbNewLine
                                End If

                                If OptRecordXML Then
                                    MyXML.Add_SimpleEqual("Load is ignored in load combination " & LoadCombinationIndex & ", LF", MyIndex, "0", " ")
                                End If

                                GoTo Line100

                            Case 0
                                FinalLF = Fav_fx_LF
                                If Not OptionIgnoreParatieCommentsB Then

                                    MyEcho += MySpaceS & "* Load is treated as unfavorable" & LoadN & " in load combination " & LoadCombinationIndex & ". LF= " & FinalLF & vbNewLine

                                End If

                                If OptRecordXML Then
                                    MyXML.Add_SimpleEqual("Load is treated as unfavorable in load combination " & LoadCombinationIndex & ", LF", MyIndex, CStr(Math.Round(FinalLF, 3)), " (" & LoadN & ")")
                                End If

                                GoTo Line100

                            Case 1
                                FinalLF = Favorable_X_LF

                                If Not OptionIgnoreParatieCommentsB Then
                                    MyEcho += MySpaceS & "* Load is treated as favorable " & LoadN & " in load combination " & LoadCombinationIndex & ". LF= " & FinalLF & vbNewLine

                                End If
                                If OptRecordXML Then
                                    MyXML.Add_SimpleEqual("Load is treated as favorable in load combination " & LoadCombinationIndex & ", LF",
                                                      MyIndex, CStr(Math.Round(FinalLF, 3)), " (" & LoadN & ")")

                                End If

                                GoTo Line100

                            ' Behave 2 adds only a note and falls through to the automatic rules,
                            ' and any Behave value not listed does the same with no note.
                            Case 2
                                If Not OptionIgnoreParatieCommentsB Then
                                    MyEcho += MySpaceS & "* Load is treated automatically in load combination " & LoadCombinationIndex & "." & vbNewLine


                                End If
                        End Select

                    End If
                Catch ex As Exception


                    If Not OptionIgnoreParatieCommentsB Then
                        MyEcho += MySpaceS & "* Load combination " & DS.LoadCombinationIndex & " does not exist." & vbNewLine
                        MyEcho += MySpaceS & "* Normal load factors used, with automatic selection." & vbNewLine
                    End If
                End Try

            End If

Line99:

            ' For a load on the wall, the direction of the horizontal push decides. For a load
            ' elsewhere, its first x compared with the stage surface decides.
            If MyL.IsOnWall Then

                ' Mtot is the sum of the horizontal intensities at both points, so only its sign
                ' counts. Example: qx values 3 and -5 give Mtot=-2.
                Dim Mtot As Double = MyL.Qx(0, N1) + MyL.Qx(1, N1)

                ' DR_Side <= 0 is reported as excavation on the right; any positive value means
                ' excavation on the left.
                If DR_Side <= 0 Then
                    If Mtot >= 0 Then
                        FinalLF = Fav_fx_LF
                        If Not OptionIgnoreParatieCommentsB Then
                            MyEcho += MySpaceS & "* Auto Procedure: Excavation on the right, load is pushing to the right. Load is treated as unfavorable" & LoadN & " LF=" & FinalLF & vbNewLine
                        End If

                        If OptRecordXML Then
                            MyXML.Add_SimpleEqual("Excavation on the right, load is pushing to the right, LF", MyIndex, CStr(Math.Round(FinalLF, 3)), " (treated as unfavorable " & LoadN & ")")

                        End If

                    Else
                        FinalLF = Favorable_X_LF

                        If Not OptionIgnoreParatieCommentsB Then
                            MyEcho += MySpaceS & "* Auto Procedure: Excavation on the right, load is pushing to the left. Load is treated as favorable" & LoadN & " LF=" & FinalLF & vbNewLine
                        End If

                        If OptRecordXML Then
                            MyXML.Add_SimpleEqual("Excavation on the right, load is pushing to the left, LF", MyIndex, CStr(Math.Round(FinalLF, 3)), " (treated as favorable " & LoadN & ")")

                        End If

                    End If
                Else


                    ' Mtot=0 counts as unfavorable on both sides: >= 0 on the right branch and not
                    ' > 0 here.
                    If Mtot > 0 Then
                        FinalLF = Favorable_X_LF

                        If Not OptionIgnoreParatieCommentsB Then
                            MyEcho += MySpaceS & "* Auto Procedure: Excavation on the left, load is pushing to the left. Load is treated as favorable" & LoadN & " LF=" & FinalLF & vbNewLine
                        End If

                        If OptRecordXML Then
                            MyXML.Add_SimpleEqual("Excavation on the left, load is pushing to the left, LF", MyIndex, CStr(Math.Round(FinalLF, 3)), " (treated as favorable " & LoadN & ")")

                        End If

                    Else
                        FinalLF = Fav_fx_LF
                        If Not OptionIgnoreParatieCommentsB Then
                            MyEcho += MySpaceS & "* Auto Procedure: Excavation on the left, load is pushing to the right. Load is treated as unfavorable" & LoadN & " LF=" & FinalLF & vbNewLine
                        End If

                        If OptRecordXML Then
                            MyXML.Add_SimpleEqual("Excavation on the left, load is pushing to the right, LF", MyIndex, CStr(Math.Round(FinalLF, 3)), " (treated as unfavorable " & LoadN & ")")

                        End If

                    End If
                End If


            Else

                'search for max x in design significant points
                Nstages = MyST.SurfaceL.GetUpperBound(0)
                ' EndStageX is the X of the last point of the stage's SurfaceL.
                EndStageX = MyST.SurfaceL(Nstages).X

                If DR_Side <= 0 Then

                    ' Example: EndStageX=10, x(0)=4 and DR_Side=0 give the unfavorable factor;
                    ' x(0)=12 would give the favorable one. A load exactly at EndStageX counts as
                    ' left.
                    If MyL.x(0) <= EndStageX Then

                        FinalLF = Fav_fx_LF

                        If Not OptionIgnoreParatieCommentsB Then
                            MyEcho += MySpaceS & "* Auto Procedure: Excavation on the right, load is on left side. Load is treated as unfavorable" & LoadN & " LF=" & FinalLF & vbNewLine
                        End If
                        If OptRecordXML Then
                            MyXML.Add_SimpleEqual("Excavation on the right, load is on left side, LF", MyIndex, CStr(Math.Round(FinalLF, 3)), " (treated as unfavorable " & LoadN & ")")

                        End If
                    Else

                        FinalLF = Favorable_X_LF

                        If Not OptionIgnoreParatieCommentsB Then
                            MyEcho += MySpaceS & "* Auto Procedure: Excavation on the right, load is on right. Load is treated as favorable" & LoadN & " LF=" & FinalLF & vbNewLine
                        End If
                        If OptRecordXML Then
                            MyXML.Add_SimpleEqual("Excavation on the right, load is on right side, LF", MyIndex, CStr(Math.Round(FinalLF, 3)), " (treated as favorable " & LoadN & ")")

                        End If
                    End If

                Else

                    ' With excavation on the left the choice is reversed: a load at or left of
                    ' EndStageX is favorable.
                    If MyL.x(0) <= EndStageX Then

                        FinalLF = Favorable_X_LF

                        If Not OptionIgnoreParatieCommentsB Then
                            MyEcho += MySpaceS & "* Auto Procedure: Excavation on the left, load is on left side. Load is treated as favorable" & LoadN & " LF=" & FinalLF & vbNewLine
                        End If
                        If OptRecordXML Then
                            MyXML.Add_SimpleEqual("Excavation on the left, load is on left side, LF", MyIndex, CStr(Math.Round(FinalLF, 3)), " (treated as favorable " & LoadN & ")")

                        End If
                    Else
                        FinalLF = Fav_fx_LF

                        If Not OptionIgnoreParatieCommentsB Then
                            MyEcho += MySpaceS & "* Auto Procedure: Excavation on the left, load is on right side. Load is treated as unfavorable" & LoadN & " LF=" & FinalLF & vbNewLine
                        End If

                        If OptRecordXML Then
                            MyXML.Add_SimpleEqual("Excavation on the left, load is pushing to the right, LF", MyIndex, CStr(Math.Round(FinalLF, 3)), " (treated as unfavorable " & LoadN & ")")

                        End If
                    End If
                End If

            End If

Line100:

            ' Example: FinalLF 1.5 and StandardFactor 1.5 give 1.0, and favorable 0 with any
            ' standard factor stays 0.
            If UseStandardFactorB Then
                Dim temp As Double = FinalLF
                FinalLF = temp / StandardFactor
                If Not OptionIgnoreParatieCommentsB Then
                    MyEcho += MySpaceS & "* Load factors standardized by LF= LFbase / LFstandard = " & Math.Round(temp, 3) & "/" & Math.Round(StandardFactor, 3) & "= " & Math.Round(FinalLF, 3) & vbNewLine
                End If

                If OptRecordXML Then
                    MyXML.Add_TwoParameterFractionExtended("LF", "standardized", "LF", MyIndex, "", "LF", "standard", "", CStr(Math.Round(FinalLF, 3)),
                                                            " (due to design approach or load combination)", Math.Round(temp, 3), 1.0, 1.0, Math.Round(StandardFactor, 3))
                End If
            End If
            If Not OptionIgnoreParatieCommentsB Then
                MyEcho += MySpaceS & "***** END determination of load factors for strip surcharge load " & MyIndex & vbNewLine & vbNewLine
            End If

            ' EchoString is ByRef and is added to, never replaced, so echo text from earlier
            ' surcharges is kept.
            EchoString += MyEcho
            Return FinalLF
        End Function




#End Region

    End Class

End Module

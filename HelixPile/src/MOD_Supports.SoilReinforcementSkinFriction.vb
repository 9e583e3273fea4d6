' Finds the design geotechnical pull-out strength of one soil reinforcement (index MyN) from the
' nodes of a stage result v, and reports each step to MyXML. The method picks a safety factor and
' an effective width, then computes a unit shear resistance at each node from the soil there and
' the vertical stress. It integrates that resistance from the far end back toward node 0, reads
' the sum at distance v.Linteresect from node 0, and divides by the factor. Return_b_Geo supplies
' the width, and the result is stored in PultGEO, PallGEO and FS_GEO.
Imports System.Math

Partial Module MOD_Supports
    Partial Public Class Support

        'Integrity 

        Public Sub SetSoilReinfSkinFrictionsAtEachNode(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, _
        ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef P3 As Project3D_Deep, ByRef v As SoilReinforcementStageResult, ByRef MyXML As MyXML_Result, ByRef nWindex As Integer)

            Dim SRFactor As Double = 1

            ' The conversion pair depends on the unit system: system 1 uses 0.144, and other
            ' systems use ConvC, multiplied by 10000 for system 5.
            Dim ConversionFs As Double
            Dim ConversionFs2 As Double
            If DS.ProjectInfo.UnitSystem = 1 Then
                ConversionFs = 1 / DS.ProjectInfo.ConvC
                ConversionFs2 = 0.144
            Else
                ConversionFs = 1 / DS.ProjectInfo.ConvC '1 / 47.880219
                ConversionFs2 = DS.ProjectInfo.ConvC '47.880219
                If DS.ProjectInfo.UnitSystem = 5 Then
                    ConversionFs2 = ConversionFs2 * 10000
                End If
            End If

            Dim EndI As Integer = DS.SoilReinforcements.Count - 1
            Dim CountI As Integer

            ' UpperI is the index of the last node along the reinforcement.
            Dim UpperI As Integer = v.Xi.GetUpperBound(0)

            Dim NumStages As Integer

            NumStages = DS.GetNumberOfStages()

            ' The node loop starts at 2, so nodes 0 and 1 enter the integration with zero unit
            ' resistance.
            v.qU(0) = 0
            v.qU(1) = 0

            'OK Now we need to check whether there are orthagonal lines to establish an equivalent boring at the first node.

            If UseCustomLineMode = True Then
                ' In custom-line mode the boring is rebuilt at node 1's x before any soil lookup.
                DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, v.Xi(1), DS, MyB, MySoils, P3)
            End If

            ' Later checks override this factor in order: stage parameters when Mode > 0, then the
            ' soil code's skin factor, then the nail-test factor, then the slope code B factors,
            ' which take precedence over all others.
            SRFactor = DS.Staging(nWindex).S(MyN).SoilReinforcementOpts.FS_GEO

            If DS.Staging(nWindex).S(MyN).SoilReinforcementOpts.Mode > 0 Then SRFactor = SoilReinfStageParam(MyN).FS_GEO

            If DS.Staging(nWindex).S(MyN).SoilCode_Use = True Then
                SRFactor = tempUserCode.S(0).F_Qskin
                If DS.SlopeSR(0).SoilNails_UseQskinTests = True Then SRFactor = tempUserCode.S(0).F_QskinNailsTests
                If UseSlopeCodeB = True Then
                    SRFactor = SoilCodes(DS.SlopeSR(0).SoilCode_Index).S(DS.SlopeSR(0).SoilCode_Case).F_QskinNails
                    If DS.SlopeSR(0).SoilNails_UseQskinTests = True Then SRFactor = SoilCodes(DS.SlopeSR(0).SoilCode_Index).S(DS.SlopeSR(0).SoilCode_Case).F_QskinNailsTests
                End If
            End If

            Dim uGEO, ySurfaceGEO As Double

            ' A zero width falls back to the spacing S, and any width is then capped at S, so 0 <
            ' bGEO / S <= 1 when S > 0.
            Dim bGEO As Double = Return_b_Geo(DS, P3)

            If bGEO = 0 Then bGEO = S

            'Tension 
            bGEO = Min(bGEO, S)

            Dim AreaFactor, ScaleSV2, Fstar2, ySurface, L, LineLoad, Weight As Double

            ' Types other than 8, 9 and 10 leave both factors at 0, which makes every qU zero.
            Select Case Type
                Case 8
                    ScaleSV2 = 1.0#
                    AreaFactor = 2.0#
                Case 9
                    ScaleSV2 = 0.8
                    AreaFactor = 2.0#
                Case 10
                    ScaleSV2 = 0.6
                    AreaFactor = 2.0#
            End Select

            Dim Z1 As Double = DS.Staging(0).MyWall.X

            ' This runs before the node loop, and that loop reads v.Qy and v.QLy.
            SetSoilReinforcementSurchargeVal(v, MyN, DS.Staging(WallIndex).S(MyN), DS.Staging(WallIndex).MyWall, DS, P3, 1, DS.Staging(WallIndex).Wres, WallIndex, DS.Staging(WallIndex).S(MyN).Water, MySoils, tempUserCode, 0, False, 1, True, DS.Staging(WallIndex).S(MyN).DR_Side, True)


            ' For example, bGEO = 0.7 and S = 1 gives 0.7 > 0.65, so the two-sided area factor
            ' drops to 1.
            If bGEO / S > 0.65 Then
                AreaFactor = 1

                MyXML.Add_SimpleEqual("v", "c", "1", " side factor densely spaced at b/S greater than 0.65. Reinforcement behaves in continuous way in MSE mass.")
            End If


            CountI = UpperI

            Dim Zwx As Double
            Dim SoilReinfZSigma As Double
            Dim MySoil As Soil

            Dim dL_Le As Double 'This gives a tension length per length portion.
            Dim P_Le_Ave As Double
            Dim P_dx As Double

            ' Each node from 2 to UpperI gets its soil, water and stress and then its unit
            ' resistance qU.
            For a = 2 To UpperI

                Zwx = MODwater.Water_EL(MyN, v.Xi(a), DS, 0, DS.Staging(0).S(MyN))
                uGEO = MODwater.Water_UatXYZ(MyN, DS, v.Xi(a), v.Zi(a), 0, DS.ProjectInfo)

                MySoil = SoilAt_XYZ_DS(MyN, v.Xi(a), v.Zi(a), DS, MyB, MySoils, tempUserCode, True, UseCustomLineMode, UseSlopeCodeB, True, P3.Slabs, P3, 0)

                ySurfaceGEO = Y_SurfaceGeneral(MyN, v.Xi(a), DS, P3)

                v.fr(a) = MySoil.FR
                v.coh(a) = MySoil.c
                v.Cu(a) = MySoil.Cu

                If v.Cu(a) = 0 Then v.Cu(a) = 4 'Cu = 0 errors can be resolved by assuming a small value instead for Cu.

                ' Only the first and last computed nodes write the F* derivation to the report,
                ' and the others use the silent overloads.
                If a = 2 Or a = UpperI Then

                    MyXML.Add_SimpleText("Simple geotechnical support calculations for support at x=" & Math.Round(v.Xi(a), 3) & " EL=" & Math.Round(v.Zi(a), 3))


                    If Type = 8 Then
                        v.Fstar(a) = MOD_SoilReinforcement.SoilReinforcement.Fstar_CalcWithCalc(P3.SteelStrips(Index), v.Zi(a), v.fr(a), ySurfaceGEO, v.Cu(a), True, MyXML)
                    Else
                        v.Fstar(a) = MOD_SoilReinforcement.SoilReinforcement.Fstar_CalcWithCalc(v.fr(a), True, MyXML)
                    End If

                Else
                    If Type = 8 Then
                        v.Fstar(a) = MOD_SoilReinforcement.SoilReinforcement.Fstar_Calc(P3.SteelStrips(Index), v.Zi(a), v.fr(a), ySurfaceGEO, v.Cu(a), True)
                    Else
                        v.Fstar(a) = MOD_SoilReinforcement.SoilReinforcement.Fstar_Calc(v.fr(a), True)
                    End If
                End If

                v.Sv(a) = MOD_SVE.SVE(P3.Slabs, MyN, v.Xi(a), v.Zi(a), uGEO, 0, MyB, False, DS.ProjectInfo.UnitSystem, MySoils, DS, False,
                                 UseCustomLineMode, tempUserCode, True, P3)

                LineLoad = 0

                ' L is the horizontal gap to the previous node, used only to spread the line load.
                L = Math.Abs(v.Xi(a) - v.Xi(a - 1))

                If L > 0 Then
                    ' The line load is spread over the segment's share of the spacing: QLy = 10,
                    ' bGEO = 0.5, L = 2 and S = 1 gives 2.5.
                    LineLoad = ((v.QLy(a)) * bGEO / (L * S))
                End If

                ' For example, F* = 0.5, area factor 2, scale 1, Sv = 1000, Qy = 200 and no line
                ' load gives qU = 1200.
                v.qU(a) = v.Fstar(a) * AreaFactor * ScaleSV2 * (v.Sv(a) + v.Qy(a) + LineLoad)


                If a = 2 Or a = UpperI Then

                    MyXML.Add_SimpleEqual(Mod_Math.GREEK_ALPHA, "scale", Math.Round(ScaleSV2, 3), " scale correction factor automatically selected per AASHTO")
                    MyXML.Add_SimpleEqual("V", "c", Math.Round(AreaFactor, 3), " area factor")
                    MyXML.Add_SimpleEqual(Mod_Math.GREEK_Sigma, "v.eff", Math.Round(v.Sv(a), DS.ProjectInfo.RoundF + 2), DS.ProjectInfo.UnitS)
                    MyXML.Add_SimpleEqual("q", "z", Math.Round(v.Qy(a), DS.ProjectInfo.RoundF + 2), DS.ProjectInfo.UnitS & " surcharge")
                    MyXML.Add_SimpleEqual("q", "L", Math.Round(LineLoad, DS.ProjectInfo.RoundF + 2), DS.ProjectInfo.UnitS & " line load converted to stress")
                    MyXML.Add_FiveParameterAdd("q", "u", "F*", "calc", "", "", "Vc v", "A", "", "(", Mod_Math.GREEK_Sigma, "v.eff", "", "+", "q", "z", "", "+", "qL)", "", "", Math.Round(v.qU(a), DS.ProjectInfo.RoundF + 2), DS.ProjectInfo.UnitS & " ult. shear resistance")

                End If

                'Fix error where skin friction is less than 0.0000000001 LBS / ft2
                If MySoil.PL < 0 Then MySoil.PL = 0

            Next


            ' The far end carries zero cumulative resistance, so sFu(a) is the resistance from
            ' node a to the end.
            v.sFu(UpperI) = 0

            Dim spacing As Double
            Dim Wi, Wj, CumWidth, TensionTake As Double

            Dim FullTensionWidth As Double
            Dim PrevWidth As Double

            CountI = UpperI
            ' Trapezoidal integration over the true segment length, for example L = 1, qU values
            ' of 1000 and 1200, and bGEO = 0.05, adds 55.
            For a = CountI - 1 To 0 Step -1

                L = Math.Sqrt((v.Xi(a) - v.Xi(a + 1)) ^ 2 + (v.Zi(a) - v.Zi(a + 1)) ^ 2)
                v.sFu(a) = v.sFu(a + 1) + (L * (v.qU(a + 1) + v.qU(a)) * bGEO / 2)

            Next

            MyXML.Add_SimpleText("Integrating shear resistance along georeinforcement to find ultimate geotech strength.")
            MyXML.Add_SimpleEqual("b", "geo", Math.Round(bGEO, 3), DS.ProjectInfo.UnitL & " reinforcement horizontal width")

            Dim D1, D2 As Double

            Dim PureTensionkN As Double
            Dim PureTensionkNPrev As Double


            MyXML.Add_SimpleEqual("L", "intersection", Math.Round(v.Linteresect, 3), " from face to max force (equivalent free length)")
            MyXML.Add_SimpleEqual("L", "e", Math.Round(Lfree + Lfix - v.Linteresect, 3), " approximate effective length beyond intersection")


            ' Walking from the far end toward node 0, D1 shrinks, so the first node with D1 <=
            ' Linteresect is the nearer end of the segment that contains Linteresect.
            For a = CountI - 1 To 0 Step -1

                D1 = Math.Sqrt((v.Xi(a) - v.Xi(0)) ^ 2 + (v.Zi(a) - v.Zi(0)) ^ 2)

                If D1 <= v.Linteresect Then
                    ' PureTensionkNPrev holds the distance of node a+1 from the previous pass, so
                    ' each node's distance is paired with its cumulative sum to read sFu at
                    ' Linteresect.
                    P_Le_Ave = Find_VALinBetweenX(v.Linteresect, D1, v.sFu(a), PureTensionkNPrev, v.sFu(a + 1))
                    MyXML.Add_TwoParameterMultiply("P", "ult.geo", "q", "u.ave.Le", "L", "e",
                                                       Math.Round(P_Le_Ave, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF & " approximate capacity equation")
                    ' Node 0 has D1 = 0, so the search ends by node 0 at the latest, and P_Le_Ave
                    ' stays 0 only when Linteresect is negative.
                    Exit For

                End If
                PureTensionkNPrev = D1
            Next

            PultGEO(MyN) = P_Le_Ave
            ' The design value is the ultimate value over the chosen factor, for example 55 / 1.5
            ' = 36.67.
            PallGEO(MyN) = PultGEO(MyN) / SRFactor
            FS_GEO(MyN) = SRFactor

            MyXML.Add_SimpleEqual("P", "ult.geo", Math.Round(P_Le_Ave, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF & " ultimate geotech strength")
            MyXML.Add_SimpleEqual("FS", "geo", Math.Round(SRFactor, 3), " safety factor on geotech strength")
            MyXML.Add_FractionSimple("P", "des.geo", "", "P", "Ult.geo", "", "", "FS", "geo", "", "", Math.Round(
                      PallGEO(MyN), DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF & " design geotech strength")


        End Sub

        ''' <summary>
        ''' Returns the reinforcement width used to turn unit resistance into force per length, with
        ''' the spacing S as the upper bound.
        ''' </summary>
        Public Function Return_b_Geo(ByRef DS As DesignSection, ByRef P3 As Project3D_Deep) As Double

            Dim bGEO As Double

            Select Case Type
                Case 1, 2
                    ' Continuous reinforcement uses the full spacing, and discrete pieces use
                    ' their width unless it is zero.
                    If Not IsContinuous Then
                        bGEO = Min(MyWidth, S)
                        If bGEO = 0 Then bGEO = S
                    Else
                        Return S
                    End If
                Case 8
                    ' The steel strip width is converted with ConvDX before it is compared with S.
                    bGEO = P3.SteelStrips(Index).b * DS.ProjectInfo.ConvDX
                    bGEO = Min(bGEO, S)
                    If bGEO = 0 Then bGEO = S
                ' Other types return 0, which the calling method replaces with S.
                Case Else

            End Select


            Return bGEO

        End Function

    End Class
End Module

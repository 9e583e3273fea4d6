' Computes apparent earth pressures for undrained clays under the FHWA approach using Peck
' pressures, plus two helpers for that calculation. FHWA_SetUndrainedClaysPeck first derives a
' pressure increase factor m. It then walks one wall side from the surface node to the excavation
' node and stores PpeckFHWA results in the R arrays of clay springs for stage MyN. Along the way
' it appends sample calculations to the text echo and the XML report. FHWA_TotalMaxPressure turns
' a total load into a peak apparent pressure for one or several support levels, and
' WaterThrustToExcavationSubgrade sums water force on the active wall down to the subgrade.
Imports System.Math
Imports System.Decimal

Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' Finds the node index at the active wall top and at the higher of the excavation level and
    ''' the active wall bottom, then asks WaterForceOnWallSide for the water force between them on
    ''' side DR_Side. A negative top index becomes 0, and the bottom index is never allowed below
    ''' the top index, so the range is never inverted.
    ''' </summary>
    Public Function WaterThrustToExcavationSubgrade(ByRef MyN As Integer, ByRef DR_Side As Integer, ByRef ST As Stage, ByRef w As WallResults)
        Dim newTop As Integer = Find_iAtEL(w.RES.EL, ST.WallTopActive)
        newTop = Math.Max(newTop, 0)
        Dim newBottom As Integer = Find_iAtEL(w.RES.EL, Math.Max(ST.GetExcavationLevel, ST.WallBottomActive))
        newBottom = Math.Max(newBottom, newTop)
        WaterThrustToExcavationSubgrade = WaterForceOnWallSide(w, MyN, newTop, newBottom, False, DR_Side, False, 0.0)
    End Function

    ''' <summary>
    ''' Returns the peak apparent pressure q from total load F and excavation height H. It
    ''' overwrites tempECHO (it does not append) with the worked equation and adds the same fraction
    ''' to MyXML.
    ''' </summary>
    Public Function FHWA_TotalMaxPressure(ByRef TotalLoad As Double, ByRef HasOneSupport As Boolean, ByRef H As Double, ByRef H1 As Double, ByRef HN1 As Double, ByRef tempECHO As String, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
        'Derived from Of Figure 2 of: http://support.gldesigns.com/articles/dcap1.html

        FHWA_TotalMaxPressure = 0.0
        Try
            'SINGLE SUPPORT
            If HasOneSupport = True Then
                ' One support: q = 2F/(4H/3) = 1.5F/H; for F = 120 and H = 9, q = 240/12 = 20.
                FHWA_TotalMaxPressure = 2 * TotalLoad / (H + H / 3)
                tempECHO = "qMax (one support) = 2 x Total load / (H + H/3) = 2 x " & Math.Round(TotalLoad, 3) & "/(" & Math.Round(H, 3) & " + " & Math.Round(H, 3) & "/3)= " & Math.Round(FHWA_TotalMaxPressure, 3) & MyI.UnitS
                MyXML.Add_TwoParameterFractionExtended("Max. apparent pressure q", "max", "2 F", "h.total", "", "H + 0.333 H", "", "", Math.Round(FHWA_TotalMaxPressure, 3), MyI.UnitF & " equation for one support level.", Math.Round(2 * TotalLoad, 3), 1.0, 1.0, Math.Round(H + H / 3, 3))
            Else
                ' Several supports: the denominator is 2H minus two thirds of H1 + HN1; for F =
                ' 120, H = 9 and H1 = HN1 = 1.5 it is 18 - 2 = 16, so q = 240/16 = 15.
                FHWA_TotalMaxPressure = 2 * TotalLoad / (2 * H - 2 * (H1 + HN1) / 3)
                tempECHO = "qMax (mult. support) = 2 x Total load / (2 H -2 (H1+HN1)/3) = 2 x " & Math.Round(TotalLoad, 3) & "/(2 x " & Math.Round(H, 3) & " + 2(" & Math.Round(H1, 3) & " + " & Math.Round(HN1, 3) & ")/3)= " & Math.Round(FHWA_TotalMaxPressure, 3) & MyI.UnitS
                MyXML.Add_TwoParameterFractionExtended("Max. apparent pressure q", "max", "2 F", "h.total", "", "2H - 0.667 (H1 + Hn)", "", "", Math.Round(FHWA_TotalMaxPressure, 3), MyI.UnitF & " equation for multiple support levels.", Math.Round(2 * TotalLoad, 3), 1.0, 1.0, Math.Round(2 * H - 2 * (H1 + HN1) / 3, 3))
            End If

        Catch ex As Exception
            ' Any exception returns 0, leaving whatever echo text was already set.
            FHWA_TotalMaxPressure = 0.0
        End Try

    End Function


    ''' <summary>
    ''' Writes Peck pressures for stage MyN into R of every zero-friction, cohesive spring on one
    ''' side between the surface and excavation nodes. MySide -1 uses the left arrays and 1 the
    ''' right; any other value changes no spring. Text grows through tempECHO and the report through
    ''' MyXML.
    ''' </summary>
    Public Sub FHWA_SetUndrainedClaysPeck(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal MySide As Integer, ByRef mClay As Double, ByRef Use50PercentLimit As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef UseSingleAlpha As Boolean, ByRef AlphaSurDR As Double, ByRef MyXML As MyXML_Result, ByRef HtriangleTop As Double, ByRef HtriangleBot As Double, ByRef NsIndex As Double, ByRef Soils As List(Of Soil), ByRef MyI As ProjectInformation, ByRef OptGHMethodSoftClays As Integer)
        Dim iLayer As Integer
        Dim Htotal As Double
        Dim HH As Double
        Dim TotalOverburden As Double
        Dim HalfDepTotal As Double
        Dim TempP_Peck As Double
        Dim LastSoil As Integer = -1
        Dim tempECHO1 As String
        ' The m factor passed to every PpeckFHWA call; it stays 1 unless one of the two branches
        ' below changes it.
        Dim alphaFactor As Double = 1.0
        Dim HalfWedgeRanke As Double
        Dim HalfWedgeRanke_Sub As Double
        Dim SELECTED_ROW As Integer

        'NOW SET THE FACTOR m
        tempECHO = tempECHO + MySpaceS & "* Peck pressures: 1st calculate active pressures " & vbCrLf
        ' Single-angle mode: m = 1 + sin(AlphaSurDR), which System.Math.Sin reads as radians; a
        ' zero angle keeps m at 1.
        If UseSingleAlpha = True And AlphaSurDR <> 0.0 Then
            alphaFactor = 1.0 + Sin(AlphaSurDR)
        End If
        Dim ActivePressures As Double
        Dim WedgeActiveRankine As Double
        ' Wedge mode: m is the wedge active thrust over the Rankine active thrust, both integrated
        ' from node 0 to the excavation node and both including the mClay term. For wedge 150,
        ' Rankine 100 and clay term 20, m = 170/120 ≈ 1.417. A Rankine sum of zero or less keeps m
        ' at 1 instead of dividing.
        If UseSingleAlpha = False Then
            ActivePressures = Integrate_ActivePressures(MyW, MyN, 0, MyW.RES.iExc(MyN), MySide)
            WedgeActiveRankine = IntegrateCalculate_ActiveRankinePressures(MyW, MyN, 0, MyW.RES.iExc(MyN), MySide)
            Dim PcU As Double = Integrate_mClayPressures(MyW, MyN, 0, MyW.RES.iExc(MyN), MySide, mClay)
            ActivePressures = ActivePressures + PcU
            WedgeActiveRankine = WedgeActiveRankine + PcU
            If WedgeActiveRankine > 0.0 Then alphaFactor = ActivePressures / WedgeActiveRankine
        End If

        ' Excavation height H is the elevation at the surface node minus the elevation at the
        ' excavation node.
        Htotal = MyW.RES.EL(MyW.RES.iSUR(MyN)) - MyW.RES.EL(MyW.RES.iExc(MyN))

        HalfDepTotal = Htotal * 25 / 100.0

        'NOW SET THE FACTOR m
        MyXML.Add_SimpleText("Peck (1969) pressure calculations for stage for undrained clays in FHWA approach: " & MyN)

        ' The factor is reported only when it differs from 1, as the sine formula or as the wedge
        ' over Rankine fraction depending on the mode.
        If alphaFactor <> 1.0 And UseSingleAlpha = True Then
            MyXML.Add_TwoParameterAdd("Pressure factor for slopped ground m", "slope", "1",
                                             "", "sin(" & GREEK_ALPHA & ")",
                                             "", Math.Round(alphaFactor, 3), " (approximate factor)")
        ElseIf UseSingleAlpha = False And alphaFactor <> 1.0 Then
            MyXML.Add_TwoParameterFractionExtended("Approximate pressure increase factor m", "slope", "F", "h.WedgeAnalysis", "", "F", "h.ActiveRankine", "",
                                                      Math.Round(alphaFactor, 3), " (approximation)",
                                                      Math.Round(ActivePressures, 3), 1.0, 1.0, Math.Round(WedgeActiveRankine, 3))
            MyXML.Add_SimpleText("Note: m factor calculated from top of wall to excavation subgrade.")
        End If


        tempECHO = tempECHO + MySpaceS & "* Peck pressures calculations follow " & vbCrLf
        ' Both stress values are read once for the left side and stay fixed for every PpeckFHWA
        ' call in the loop.
        If MySide = -1 Then
            TotalOverburden = MyW.SvL(MyW.RES.iExc(MyN), MyN)
            HalfWedgeRanke = MyW.SvTL(MyW.RES.iExc(MyN), MyN) - MyW.SvTL(MyW.RES.iSUR(MyN), MyN)
            tempECHO = tempECHO + MySpaceS & "*     Effective stress at subgrade: gH = " & TotalOverburden & vbCrLf
            ' Middle node between surface and excavation; the / yields a Double that VB rounds to
            ' even on assignment, so surface 10 and excavation 25 give 17.5 and row 18.
            SELECTED_ROW = (MyW.RES.iSUR(MyN) + (MyW.RES.iExc(MyN) - MyW.RES.iSUR(MyN)) / 2)
            For iLayer = MyW.RES.iSUR(MyN) To MyW.RES.iExc(MyN)
                tempECHO1 = ""
                HH = MyW.RES.EL(MyW.RES.iSUR(MyN)) - MyW.RES.EL(iLayer)
                ' Only undrained clay springs (zero friction angle, positive cohesion) are
                ' overwritten; all others keep the R they already held.
                If MyW.SpLI(iLayer).Fr(MyN) = 0 And MyW.SpLI(iLayer).c(MyN) > 0 Then
                    ' Silent pass (flag False); its return is the stored pressure and its text
                    ' lands in tempECHO1.
                    TempP_Peck = PpeckFHWA(MyW.SpLI(iLayer), MyN, TotalOverburden, HH, Htotal, HalfWedgeRanke_Sub, mClay, Use50PercentLimit, tempECHO1, MySpaceS & vbTab, alphaFactor, AlphaSurDR, False, MyXML, HtriangleTop, HtriangleBot, NsIndex, Soils, MyI, HalfWedgeRanke, OptGHMethodSoftClays)
                    MyW.SpLI(iLayer).R(MyN) = TempP_Peck
                    ' A sample is written on a new soil, at the excavation node or at the middle
                    ' node. The second call repeats the computation with reporting on and discards
                    ' its return, so it only feeds the report.
                    If LastSoil <> MyW.SpLI(iLayer).SoilIndex(MyN) Or iLayer = MyW.RES.iExc(MyN) Or iLayer = SELECTED_ROW Then
                        tempECHO = tempECHO + MySpaceS & "* Sample calculation at EL: " & Math.Round(MyW.RES.EL(iLayer), 3) & vbCrLf
                        tempECHO = tempECHO + tempECHO1
                        LastSoil = MyW.SpLI(iLayer).SoilIndex(MyN)
                        MyXML.Add_SimpleText("Sample calculation at El. " & Math.Round(MyW.RES.EL(iLayer), 3) & MyI.UnitS & ", soil type: " & Soils(MyW.SpLI(iLayer).SoilIndex(MyN)).Name)
                        PpeckFHWA(MyW.SpLI(iLayer), MyN, TotalOverburden, HH, Htotal, HalfWedgeRanke_Sub, mClay, Use50PercentLimit, tempECHO1, MySpaceS & vbTab, alphaFactor, AlphaSurDR, True, MyXML, HtriangleTop, HtriangleBot, NsIndex, Soils, MyI, HalfWedgeRanke, OptGHMethodSoftClays)
                    End If
                    ' Clearing the buffer keeps text from this spring out of the next sample.
                    tempECHO1 = ""
                End If
                ' J springs exist only above the excavation node, and their sample is triggered by
                ' a soil change alone.
                If iLayer < MyW.RES.iExc(MyN) Then
                    If MyW.SpLJ(iLayer).Fr(MyN) = 0 And MyW.SpLJ(iLayer).c(MyN) > 0 Then
                        TempP_Peck = PpeckFHWA(MyW.SpLJ(iLayer), MyN, TotalOverburden, HH, Htotal, HalfWedgeRanke_Sub, mClay, Use50PercentLimit, tempECHO1, MySpaceS & vbTab, alphaFactor, AlphaSurDR, False, MyXML, HtriangleTop, HtriangleBot, NsIndex, Soils, MyI, HalfWedgeRanke, OptGHMethodSoftClays)
                        MyW.SpLJ(iLayer).R(MyN) = TempP_Peck
                        If LastSoil <> MyW.SpLJ(iLayer).SoilIndex(MyN) Then
                            tempECHO = tempECHO + MySpaceS & "* Sample calculation at EL: " & Math.Round(MyW.RES.EL(iLayer), 3) & vbCrLf
                            tempECHO = tempECHO + tempECHO1
                            LastSoil = MyW.SpLJ(iLayer).SoilIndex(MyN)
                            MyXML.Add_SimpleText("Sample calculation at El. " & Math.Round(MyW.RES.EL(iLayer), 3) & MyI.UnitS & ", soil type: " & Soils(MyW.SpLJ(iLayer).SoilIndex(MyN)).Name)
                            PpeckFHWA(MyW.SpLJ(iLayer), MyN, TotalOverburden, HH, Htotal, HalfWedgeRanke_Sub, mClay, Use50PercentLimit, tempECHO1, MySpaceS & vbTab, alphaFactor, AlphaSurDR, True, MyXML, HtriangleTop, HtriangleBot, NsIndex, Soils, MyI, HalfWedgeRanke, OptGHMethodSoftClays)
                        End If
                    End If
                End If
                tempECHO1 = ""
            Next
        End If


        ' Right side mirrors the left branch with SvR, SvTR and the SpRI and SpRJ springs.
        If MySide = 1 Then
            TotalOverburden = MyW.SvR(MyW.RES.iExc(MyN), MyN)
            HalfWedgeRanke = MyW.SvTR(MyW.RES.iExc(MyN), MyN) - MyW.SvTR(MyW.RES.iSUR(MyN), MyN)
            tempECHO = tempECHO + MySpaceS & "*     Effective stress at subgrade: gH = " & TotalOverburden & vbCrLf
            SELECTED_ROW = (MyW.RES.iSUR(MyN) + (MyW.RES.iExc(MyN) - MyW.RES.iSUR(MyN)) / 2)
            For iLayer = MyW.RES.iSUR(MyN) To MyW.RES.iExc(MyN)
                HH = MyW.RES.EL(MyW.RES.iSUR(MyN)) - MyW.RES.EL(iLayer)

                tempECHO1 = ""
                If MyW.SpRI(iLayer).Fr(MyN) = 0 And MyW.SpRI(iLayer).c(MyN) > 0 Then
                    ' The silent pass writes its pressure straight into R.
                    MyW.SpRI(iLayer).R(MyN) = PpeckFHWA(MyW.SpRI(iLayer), MyN, TotalOverburden, HH, Htotal, HalfWedgeRanke_Sub, mClay, Use50PercentLimit, tempECHO1, MySpaceS & vbTab, alphaFactor, AlphaSurDR, False, MyXML, HtriangleTop, HtriangleBot, NsIndex, Soils, MyI, HalfWedgeRanke, OptGHMethodSoftClays)
                    ' Same sample triggers as the left side: new soil, excavation node or middle
                    ' node.
                    If LastSoil <> MyW.SpRI(iLayer).SoilIndex(MyN) Or iLayer = MyW.RES.iExc(MyN) Or iLayer = SELECTED_ROW Then
                        tempECHO = tempECHO + MySpaceS & "* Sample calculation at EL: " & Math.Round(MyW.RES.EL(iLayer), 3) & vbCrLf
                        tempECHO = tempECHO + tempECHO1
                        LastSoil = MyW.SpRI(iLayer).SoilIndex(MyN)
                        MyXML.Add_SimpleText("Sample calculation at El. " & Math.Round(MyW.RES.EL(iLayer), 3) & MyI.UnitS & ", soil type: " & Soils(MyW.SpRI(iLayer).SoilIndex(MyN)).Name)
                        PpeckFHWA(MyW.SpRI(iLayer), MyN, TotalOverburden, HH, Htotal, HalfWedgeRanke_Sub, mClay, Use50PercentLimit, tempECHO1, MySpaceS & vbTab, alphaFactor, AlphaSurDR, True, MyXML, HtriangleTop, HtriangleBot, NsIndex, Soils, MyI, HalfWedgeRanke, OptGHMethodSoftClays)
                    End If
                    ' Clearing the buffer keeps text from this spring out of the next sample.
                    tempECHO1 = ""
                End If
                ' As on the left, J springs above the excavation node are sampled only when the
                ' soil changes.
                If iLayer < MyW.RES.iExc(MyN) Then
                    If MyW.SpRJ(iLayer).Fr(MyN) = 0 And MyW.SpRJ(iLayer).c(MyN) > 0 Then
                        MyW.SpRJ(iLayer).R(MyN) = PpeckFHWA(MyW.SpRJ(iLayer), MyN, TotalOverburden, HH, Htotal, HalfWedgeRanke_Sub, mClay, Use50PercentLimit, tempECHO1, MySpaceS & vbTab, alphaFactor, AlphaSurDR, False, MyXML, HtriangleTop, HtriangleBot, NsIndex, Soils, MyI, HalfWedgeRanke, OptGHMethodSoftClays)
                        If LastSoil <> MyW.SpRJ(iLayer).SoilIndex(MyN) Then
                            tempECHO = tempECHO + MySpaceS & "* Sample calculation at EL: " & Math.Round(MyW.RES.EL(iLayer), 3) & vbCrLf
                            tempECHO = tempECHO + tempECHO1
                            LastSoil = MyW.SpRJ(iLayer).SoilIndex(MyN)
                            MyXML.Add_SimpleText("Sample calculation at El. " & Math.Round(MyW.RES.EL(iLayer), 3) & MyI.UnitS & ", soil type: " & Soils(MyW.SpRJ(iLayer).SoilIndex(MyN)).Name)
                            PpeckFHWA(MyW.SpRJ(iLayer), MyN, TotalOverburden, HH, Htotal, HalfWedgeRanke_Sub, mClay, Use50PercentLimit, tempECHO1, MySpaceS & vbTab, alphaFactor, AlphaSurDR, True, MyXML, HtriangleTop, HtriangleBot, NsIndex, Soils, MyI, HalfWedgeRanke, OptGHMethodSoftClays)
                        End If
                        tempECHO1 = ""
                    End If
                End If
            Next
        End If

    End Sub

End Module

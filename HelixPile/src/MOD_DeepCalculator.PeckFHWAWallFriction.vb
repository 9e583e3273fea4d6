' Computes lateral earth pressures on a retaining wall model. PpeckFHWA returns the cohesive
' apparent pressure at one depth from a Peck/FHWA trapezoid or soft-clay diagram, and it can
' append a text trace to tempECHO and equations to MyXML. Drive_ReCALC_WallFriction walks the
' wall's spring rows on one side and passes each active frictional spring to
' Drive_ReCalc_WallFrictionSoilSpring. That routine rescales the spring's stored active
' coefficient Sa and value R by the Coulomb/Rankine ratio for the wall friction angle. The iL
' index passed by reference between the two subs keeps the soil report from repeating for every
' spring.
Imports HelixPile.MOD_SoilSpringDeepEX
Imports HelixPile.MODsoils
Imports HelixPile.MODprojectInfo
Imports Clipper2Lib
Imports MitaRen
Imports HelixPile.MOD_CategoryManagement
Imports SAP2000v1
Imports HelixPile.MOD_WallResults
Imports GeometryLibNet
Imports System.Math
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_DeepLink
Imports DeepExLink.HELIXsp
Imports GMap.NET
Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Returns the cohesive apparent pressure at depth Hcur for an excavation of height H, taking
    ''' gH as the effective overburden. The result starts at zero and keeps that value when H is
    ''' zero, when the soil type is 5, or when the spring is not purely cohesive. A sloped surface
    ''' scales the result by Mangle, and negatives are clipped to zero.
    ''' </summary>
    Public Function PpeckFHWA(ByRef MyS As SoilSpring, ByVal MyN As Integer, ByVal gH As Double, ByVal Hcur As Double, ByVal H As Double, ByVal DK As Double, ByRef mClay As Double, ByRef Use50PerCentLimitModification As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef Mangle As Double, ByRef AlphaSur As Double, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef HtrTOP As Double, ByRef HtrBOT As Double, ByRef NsIndex As Double, ByRef Soils As List(Of Soil), ByRef MyI As ProjectInformation, ByVal ghTOT As Double, ByVal OptGHmethodSoftClays As Integer) As Double
        '#####################################
        'FHWA Method at active side according to GMU
        '###########################################
        Dim GammaHM As Double
        Dim SoilFrictionAngle As Double
        Dim MyParam As Double
        Dim SoilCohesion As Double
        ' A zero excavation height leaves no diagram to build, so the pressure is zero.
        Select Case H
            Case Is = 0
                PpeckFHWA = 0
            Case Else
                If Soils(MyS.SoilIndex(MyN)).SoilType <> 5 Then
                    ' Only a purely cohesive spring at this stage (positive c or Su, zero
                    ' friction) gets a Peck pressure; every other spring keeps the zero default.
                    If MyS.c(MyN) > 0 And MyS.Fr(MyN) = 0 Then
                        tempECHO &= MySpaceS & "* Peck solution with c' or Su = " & Math.Round(MyS.c(MyN), 3) & ", Friction= " & Math.Round(MyS.Fr(MyN) * 180 / PI, 3) & " deg" & vbCrLf
                        If OptRecordXML = True Then
                            MyXML.Add_SimpleEqual("Peck solution with effective cohesion or undrained shear strength, c", MyN, Math.Round(MyS.c(MyN), 3), MyI.UnitS)
                            MyXML.Add_SimpleEqual(GREEK_GAMMA & " H", "", Math.Round(gH, 3), MyI.UnitS & " according to Peck is based on effective vertical stress at point.")
                        End If
                        ' The stability ratio gH/c chooses the diagram. For example, gH = 100 and
                        ' c = 30 give 3.33, which is the stiff clay case.
                        GammaHM = gH / MyS.c(MyN)
                        ' Options 1 and 2 both classify with total overburden, so ghTOT/c replaces
                        ' the effective ratio here.
                        If OptGHmethodSoftClays >= 1 Then
                            GammaHM = ghTOT / MyS.c(MyN)
                            If OptRecordXML = True Then
                                MyXML.Add_SimpleText("Peck gamma H formulation and soft clay limit defined with total stress")
                            End If
                        End If
                        If OptRecordXML = True Then
                            MyXML.Add_TwoParameterFraction("rat", "stiff.clay", GREEK_GAMMA & " H", "exc.", "c or Su", "", Math.Round(GammaHM, 3), " using gamma H as effective stress at excavation level.")
                        End If
                        '####################################
                        If GammaHM <= 4 Then
                            ' For stiff clay the peak pressure is mClay times the effective gH.
                            ' For example, mClay = 0.3 and gH = 100 give pA1 = 30.
                            MyParam = mClay * gH
                            If OptRecordXML = True Then
                                MyXML.Add_SimpleText("ratio is smaller equal than 4, thus stiff clay apparent earth pressure diagram applies:")
                                MyXML.Add_TwoParameterMultiply("Maximum apparent earth pressure p", "a.1", "m", "stiff.clays", GREEK_GAMMA & " H", "exc.", Math.Round(MyParam, 3), MyI.UnitS, Math.Round(mClay, 3), Math.Round(gH, 3))
                            End If
                            tempECHO &= MySpaceS & "* Stiff clay solution max pressure pA1 = mClay x gH = " & Math.Round(mClay, 3) & " x " & Math.Round(gH, 3) & "= " & Math.Round(MyParam, 3) & MyI.UnitS & vbCrLf
                            ' In the top zone the pressure grows linearly from zero at the surface
                            ' to pA1 at HtrTOP. For example, pA1 = 30, HtrTOP = 2 and Hcur = 1
                            ' give 15.
                            If Hcur < HtrTOP Then 'Point falls within top pressure height
                                SoilCohesion = MyParam / HtrTOP
                                PpeckFHWA = SoilCohesion * Hcur
                                If OptRecordXML = True Then
                                    MyXML.Add_SimpleText("Point falls within top triangular excavation height, thus apparent pressure:")
                                    MyXML.Add_FractionTwoByOne("p", "c1", "p", "a.1", "", "H", "cur", "", " H", "triangle.top", "", Math.Round(PpeckFHWA, 3), MyI.UnitS)
                                    MyXML.Add_SimpleEqual("H", "cur", Math.Round(Hcur, 3), MyI.UnitL)
                                End If
                            ElseIf Hcur > H - HtrBOT Then
                                If OptRecordXML = True Then
                                    MyXML.Add_SimpleText("Point falls within bottom triangular pressure height, thus apparent pressure:")
                                End If
                                ' In the bottom zone the pressure falls linearly from pA1 at H -
                                ' HtrBOT to zero at H. For example, pA1 = 30, H = 10, HtrBOT = 2
                                ' and Hcur = 9 give 15.
                                SoilCohesion = MyParam / HtrBOT
                                PpeckFHWA = MyParam - SoilCohesion * (Hcur - (H - HtrBOT))
                                If OptRecordXML = True Then
                                    MyXML.Add_OneParameterMergeTwoParameterFraction("p", "c1", "p", "a.1", "-", "(Hcur - HstartBOT)) p", "a.1", "H", "triangle.bot", Math.Round(PpeckFHWA, 3), MyI.UnitS)
                                    MyXML.Add_SimpleEqual("H", "cur", Math.Round(Hcur, 3), MyI.UnitL)
                                End If
                                If Use50PerCentLimitModification = True Then
                                    ' This overrides the bottom triangle value when Hcur is within
                                    ' HtrTOP / 2 of H: the pressure holds at half of pA1 there.
                                    If Hcur >= H - HtrTOP / 2 Then
                                        PpeckFHWA = 0.5 * MyParam
                                        If OptRecordXML = True Then
                                            MyXML.Add_SimpleText("50% minimum apparent earth pressure modification applied.")
                                            MyXML.Add_SimpleEqual("p", "c1", Math.Round(PpeckFHWA, 3), MyI.UnitS)
                                        End If
                                    End If
                                End If
                            Else
                                ' Between the two triangles the diagram is flat at pA1.
                                PpeckFHWA = MyParam
                                If OptRecordXML = True Then
                                    MyXML.Add_SimpleEqual("Point falls within constant pressure Hexc, thus apparent pressure p", "c1", Math.Round(PpeckFHWA, 3), MyI.UnitS)
                                End If
                            End If
                        Else
                            ' Mym is 0.4 unless NsIndex is below 6, when it becomes 1. A larger
                            ' Mym lowers the soft clay peak.
                            Dim Mym As Double = 0.4 '#Valid if Deep excavation
                            If NsIndex < 6 Then Mym = 1 '#Valid if excavation below 6 m
                            Dim ghTOTTEMP As Double = gH
                            Dim ghTOTTEMP2 As Double = gH
                            ' Option 1 uses total overburden both as the multiplier and inside the
                            ' c ratio.
                            If OptGHmethodSoftClays = 1 Then
                                ghTOTTEMP = ghTOT
                                ghTOTTEMP2 = ghTOT
                            End If
                            ' Option 2 keeps the effective gH as the multiplier, since ghTOTTEMP
                            ' still holds gH at this point, and uses total overburden only in the
                            ' c ratio. Option 0 uses gH in both places.
                            If OptGHmethodSoftClays = 2 Then
                                ghTOTTEMP2 = ghTOTTEMP
                                ghTOTTEMP = ghTOT
                            End If

                            ' Soft clay peak is gH*(1 - Mym*4c/gH + DK). For example, gH = 120, c
                            ' = 20, Mym = 0.4 and DK = 0 give 120*(1 - 32/120) = 88.
                            MyParam = ghTOTTEMP2 * (1 - Mym * 4 * MyS.c(MyN) / ghTOTTEMP + DK)
                            tempECHO &= MySpaceS & "* Soft clay solution, max pressure pA1 = gH (1- " & Math.Round(Mym, 3) & " x 4 x (c or Su)/gH +DK = " & vbCrLf
                            If OptRecordXML = True Then
                                Select Case OptGHmethodSoftClays
                                    Case Is = 0
                                        MyXML.Add_ThreeParameterMerge("p", "a.1", GREEK_GAMMA & " H", "exc.", "", "-", "", CStr(Mym) & " x 4 x c", "", "", "+", GREEK_DELTA_CAP & "K " & GREEK_GAMMA & " H", "", "", "", Math.Round(MyParam, 3), MyI.UnitS)
                                    Case Is = 1
                                        MyXML.Add_SimpleText("Soft clay approach using total gamma x h")
                                        MyXML.Add_SimpleEqual(GREEK_GAMMA & " H", "tot", Math.Round(ghTOT, 3), MyI.UnitS)
                                        MyXML.Add_ThreeParameterMerge("p", "a.1", GREEK_GAMMA & " H", "exc.", "", "-", "", CStr(Mym) & " x 4 x c", "", "", "+", GREEK_DELTA_CAP & "K " & GREEK_GAMMA & " H.tot", "", "", "", Math.Round(MyParam, 3), MyI.UnitS)
                                    Case Is = 2
                                        MyXML.Add_SimpleText("Soft clay approach using total gamma x h for classification")
                                        MyXML.Add_SimpleText("Soft clay approach using effective gamma x h for pressure")
                                        MyXML.Add_SimpleEqual(GREEK_GAMMA & " H", "tot", Math.Round(ghTOT, 3), MyI.UnitS)
                                        MyXML.Add_ThreeParameterMerge("p", "a.1", GREEK_GAMMA & " H", "eff.exc.", "", "-", "", CStr(Mym) & " x 4 x c", "", "", "+", GREEK_DELTA_CAP & "K " & GREEK_GAMMA & " H.tot", "", "", "", Math.Round(MyParam, 3), MyI.UnitS)
                                End Select
                            End If

                            ' The soft clay peak cannot drop below the stiff clay peak mClay*gH.
                            ' For example, mClay = 0.3 and gH = 120 set a floor of 36.
                            If MyParam < mClay * gH Then
                                MyParam = mClay * gH  'Soft Clay Method pA may be less than Hard Clay pA
                                MyXML.Add_SimpleEqual("Pressure smaller than stiff clay apparent earth pressure diagram not permitted p", "a.1", Math.Round(MyParam, 3), MyI.UnitS)
                            End If
                            ' The soft clay diagram has only a top ramp over HtrTOP. Below it the
                            ' pressure stays at pA1 down to H, with no bottom taper.
                            If Hcur < HtrTOP Then
                                SoilCohesion = MyParam / HtrTOP
                                PpeckFHWA = Hcur * SoilCohesion
                                If OptRecordXML = True Then
                                    MyXML.Add_SimpleText("Point falls within top triangular pressure height, thus apparent pressure:")
                                    MyXML.Add_FractionTwoByOne("p", "c1", "p", "a.1", "", "H", "cur", "", "H", "triangle.TOP", "", Math.Round(PpeckFHWA, 3), MyI.UnitS)
                                    MyXML.Add_SimpleEqual("H", "cur", Math.Round(Hcur, 3), MyI.UnitL)
                                End If
                            Else
                                PpeckFHWA = MyParam
                                If OptRecordXML = True Then
                                    MyXML.Add_SimpleEqual("Point falls below in bottom pressure part, thus apparent pressure p", "c1", Math.Round(PpeckFHWA, 3), MyI.UnitS)
                                End If
                            End If
                        End If
                        ' Mangle scales both diagrams for a sloped ground surface. The XML text
                        ' reports it as 1 + sin of AlphaSur, and nothing is reported when it
                        ' equals 1.
                        PpeckFHWA *= Mangle
                        If Mangle <> 1 And OptRecordXML = True Then
                            MyXML.Add_SimpleText("Ground surface is sloped, increase apparent pressure:")
                            MyXML.Add_TwoParameterMultiply("p", "c", "(1 + sin(" & Math.Round(AlphaSur * 180 / PI, 2) & "deg))", "", "p", "c1", Math.Round(PpeckFHWA, 3), MyI.UnitS)
                        End If
                    End If

                    ' Clipping to zero keeps a negative pressure out of the result. Only a
                    ' positive pressure is echoed or recorded.
                    PpeckFHWA = Math.Max(PpeckFHWA, 0.0R)
                    If (PpeckFHWA > 0.0#) Then
                        tempECHO = tempECHO & MySpaceS & "* Cohesive pressure: pC = " & Math.Round(PpeckFHWA, 3) & MyI.UnitS & vbCrLf
                        If OptRecordXML = True Then
                            MyXML.Add_SimpleEqual("Apparent pressure at point due to cohesive component p", "c", Math.Round(PpeckFHWA, 3), MyI.UnitS)
                        End If
                    End If
                End If

        End Select
    End Function


    Public Sub Drive_ReCALC_WallFriction(ByVal MyN As Integer, ByVal DR_Side As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef MyST As Stage, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef OptReportXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef Winst As WallInstance, ByRef Soils As List(Of Soil), ByRef MyI As ProjectInformation)
        Dim i As Integer
        ' iL holds the soil index last reported. It starts at -1 so the first processed spring
        ' always prints its soil block.
        Dim iL As Integer = -1

        If DR_Side = -1 Then
            For i = 0 To MyW.Nd()
                If MyW.SpLI(i).IsActive(MyN) = True Then
                    ' Springs with zero friction are skipped because their Coulomb and Rankine
                    ' coefficients would be left unchanged.
                    If MyW.SpLI(i).Fr(MyN) > 0 Then Drive_ReCalc_WallFrictionSoilSpring(MyW.SpLI(i), MyW, MyN, i, iL, tempECHO, MySpaceS, OptReportXML, MyXML, "left", Winst, Soils, MyI)
                End If
                If MyW.SpLJ(i).IsActive(MyN) = True Then
                    If MyW.SpLJ(i).Fr(MyN) > 0 Then
                        Dim cursoil As Double = MyW.SpLJ(i).Fr(MyN)
                        Drive_ReCalc_WallFrictionSoilSpring(MyW.SpLJ(i), MyW, MyN, i, iL, tempECHO, MySpaceS, OptReportXML, MyXML, "left", Winst, Soils, MyI)
                    End If
                End If
            Next
        End If
        If DR_Side = 1 Then
            iL = -1
            For i = 0 To MyW.Nd()
                If MyW.SpRI(i).IsActive(MyN) = True Then
                    If MyW.SpRI(i).Fr(MyN) > 0 Then Drive_ReCalc_WallFrictionSoilSpring(MyW.SpRI(i), MyW, MyN, i, iL, tempECHO, MySpaceS, OptReportXML, MyXML, "right", Winst, Soils, MyI)
                End If
                If MyW.SpRJ(i).IsActive(MyN) = True Then
                    If MyW.SpRJ(i).Fr(MyN) > 0 Then Drive_ReCalc_WallFrictionSoilSpring(MyW.SpRJ(i), MyW, MyN, i, iL, tempECHO, MySpaceS, OptReportXML, MyXML, "right", Winst, Soils, MyI)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Rescales one spring's active coefficient Sa and its value R for wall friction at stage MyN.
    ''' Sa and R are updated in place, and the soil report is echoed when the soil changes.
    ''' </summary>
    Public Sub Drive_ReCalc_WallFrictionSoilSpring(ByRef SP As SoilSpring, ByRef MyW As MOD_WallResults.WallResults, ByRef MyN As Integer, ByRef i As Integer, ByRef iL As Integer, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef OptReportXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MySideS As String, ByRef Winst As WallInstance, ByRef Soils As List(Of Soil), ByRef MyI As ProjectInformation)
        Dim SoilFriction As Double
        Dim SoilCohesion As Double
        Dim Ka As Double
        Dim DFR As Double
        Dim kc As Double
        Dim kr As Double
        Dim cCorr As Double
        ' Alpha of PI/2 describes a vertical wall back for both the wall friction lookup and the
        ' Coulomb equation report.
        Dim Alpha As Double = PI / 2
        SoilFriction = SP.Fr(MyN)
        ' SoilCohesion stores the spring's current R value before it is rescaled, not the cohesion
        ' c.
        SoilCohesion = SP.R(MyN)
        Ka = SP.Sa(MyN)

        ' DFR is the wall friction angle in radians taken from the wall instance settings for the
        ' active side.
        DFR = Return_WallFriction(SoilFriction, Winst, Alpha, Nothing, True, Winst.OptUseDifferentActiveDelta)
        kr = (1 - Sin(SoilFriction)) / (1 + Sin(SoilFriction)) 'Rankine Active Earth coefficient
        ' Coulomb coefficient for a vertical wall and level backfill. The final cos(DFR) cancels
        ' the one in the denominator, which leaves the horizontal component. With DFR = 0 and
        ' friction 30 degrees, kc = 0.75/1.5^2 = 0.333, the same as Rankine.
        kc = ( cos(soilFriction) * cos (soilFriction)) / ( cos(DFR) * (1 + SQRT( SIN(DFR + SoilFriction) * SIN(SoilFriction) / COS(DFR)))^2) * cos(DFR) 'Coulomb Active Earth coefficient
        ' Cohesion term from the difference between the Coulomb and Rankine forms. It becomes zero
        ' whenever kc equals kr, for example when DFR is 0.
        cCorr = 2 * SP.c(MyN) * (kc / SQRT(kr) - SQRT(kc))
        ' The old Sa is multiplied by kc/kr before cCorr is added, and the result is clipped at
        ' zero. With zero wall friction, Sa is left unchanged.
        SP.Sa(MyN) = Math.Max(Ka * kc / kr + cCorr, 0.0#)

        ' When the old Sa is zero, R cannot be rescaled by the new/old Sa ratio, so it takes the
        ' plain kc/kr factor instead.
        If Ka = 0 Then
            SP.R(MyN) = SoilCohesion * kc / kr
        Else
            SP.R(MyN) = SoilCohesion * SP.Sa(MyN) / Ka
        End If

        ' A report block is printed only when the soil changes from the last reported spring, or
        ' at the last row Nd.
        If iL <> SP.SoilIndex(MyN) Or i = MyW.Nd Then
            tempECHO &= vbCrLf
            tempECHO &= MySpaceS & "Soil type for " & MySideS & " springs: " & Soils(SP.SoilIndex(MyN)).Name & vbCrLf
            tempECHO &= MySpaceS & vbTab & " Soil Friction: FR = " & Math.Round(SoilFriction * 180 / PI, 2) & vbCrLf
            tempECHO &= MySpaceS & vbTab & " Wall Friction: DFR = " & Math.Round(DFR * 180 / PI, 2) & vbCrLf
            tempECHO &= MySpaceS & vbTab & " Rankine Method: Ka= (1 - Sin(FR)) / (1 + Sin(FR)) = " & Math.Round(kr, 3) & vbCrLf
            tempECHO &= MySpaceS & vbTab & " Coulomb Method with no wall inclination: Ka= (Cos(FR) * Cos(FR)) / (Cos(DFR) * (1 + Sqrt(Sin(DFR + FR) * Sin(FR) / Cos(DFR))) ^ 2) = " & Math.Round(kc, 3) & vbCrLf
            tempECHO &= MySpaceS & vbTab & " Correction of cohesion: C = 2 * C * (kCoul / Sqrt(kRank) - Sqrt(kCoul))= " & Math.Round(cCorr, 3) & vbCrLf
            ' Storing the index here stops later springs of the same soil from repeating the
            ' block.
            iL = SP.SoilIndex(MyN)
            If OptReportXML = True Then
                MyXML.Add_SimpleText("Adjust driving active earth pressures for wall friction at El. " & Math.Round(MyW.RES.EL(i), 3) & MyI.UnitL & ", soil type: " & Soils(SP.SoilIndex(MyN)).Name)
                MyXML.Add_SimpleEqual(GREEK_PHI, "", Math.Round(SoilFriction * 180 / PI, 2), "deg")
                MyXML.Add_SimpleEqual(GREEK_DELTA, "wall", Math.Round(DFR * 180 / PI, 2), "deg (wall friction)")
                MyXML.Add_SimpleEqual("c", "", Math.Round(SP.c(MyN), 3), MyI.UnitS & " (cohesion or undrained shear strength)")
                MyXML.Add_SimpleEqual("K", "a.Rankine", Math.Round(kr, 3), " ")
                Dim MyGenEq(4) As String
                ' Coulomb_Ka is called only to write its equation into MyXML. Its return value is
                ' not used, because kc was already computed above.
                Coulomb_Ka(SoilFriction, Alpha, 0.0#, DFR, True, True, MyXML)
                MyGenEq(0) = MyXML.Return_OneParameter("2 c (", "", "")
                MyGenEq(1) = MyXML.Return_TwoParameterFractionExtended("K", "a.h.Coulomb.0", "", "K", "a.Rankine", "0.5")
                MyGenEq(2) = MyXML.Return_OneParameter("-", "", "")
                MyGenEq(3) = MyXML.Return_OneParameter("-K", "a.Rankine", "0.5")
                MyGenEq(4) = MyXML.Return_OneParameter(")", "", "")
                MyXML.Add_GenericEquations("c", "corrected", MyGenEq, Math.Round(cCorr, 3), MyI.UnitS & " (adjustment for cohesion)")
                MyXML.Add_OneParameterMergeTwoParameterFraction(GREEK_Sigma, "h.a", "c", "corrected", "+", GREEK_Sigma & "h.a K", "a.Coulomb", "K", "a.Rankine", Math.Round(SP.R(MyN), 3), MyI.UnitS)
            End If
        End If

    End Sub

End Module

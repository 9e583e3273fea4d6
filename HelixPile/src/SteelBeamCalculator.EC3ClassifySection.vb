' Classifies a steel member's cross section into Eurocode 3 classes 1 to 4 and writes every step
' of the derivation to the MyXML_Result report. EC3_Classify_Section adds the dead-load moments to
' the live ones, then picks a route by S.Type. Sheet piles (9) get a single class from a
' sheet-pile routine, and pipes (1) get one from a pipe routine. Every other shape gets separate
' web and flange classes, chosen by which of N and the moments are exactly zero, and the larger of
' the two becomes the section class. The two web functions share one pattern: ε = sqrt(235/Fy),
' three Table 5.2 limits scaled by ε, a width-to-thickness ratio, and a comparison that returns
' the first class whose limit the ratio does not exceed.
Partial Module MOD_SteelBeamCalculator

    Partial Public Class SteelBeamCalculator

        '   CROSS SECTION CLASSIFICATION CHECK
        Private Sub EC3_Classify_Section(ByRef S As SteelBeam,
                                         ByRef MyL As BeamLoad,
                                         ByRef MyI As ProjectInformation,
                                         ByRef WebClass As Integer,
                                         ByRef SectionClass As Integer,
                                         ByRef FlangeClass As Integer,
                                         ByRef MyCalc As MyXML_Result,
                                         MySheet As SheetPile)

            Dim Fy As Double : Fy = S.Fy
            ' The load's Mx plus its dead part MxDL is kept here as Mz, and this value drives the
            ' web classification below, while My (Myy plus MyDL) drives the flange. Only the sums
            ' are tested, so a live and a dead moment that cancel count as no bending at all.
            Dim Mz As Double : Mz = MyL.Mx + MyL.MxDL
            Dim My As Double : My = MyL.Myy + MyL.MyDL
            ' The branches below test N and the moments only for exact zero, so any tiny nonzero
            ' value sends a case to the combined-load routines.
            Dim N As Double : N = MyL.P

            ' Sheet piles skip the web/flange split: one class comes from
            ' GetEurocodeClassSheetPile and is copied into all three outputs before returning.
            If S.Type = 9 Then

                MyCalc.Add_SimpleText("Classify section, according to sheet pile standards")

                Dim PlasticSectionModulus As Double = 0.0
                ' The project-wide flag is passed on as the Double 1.0 or 0.0, not as a Boolean.
                If MOD_3D_Project.Project3D.UsePlasticSectionModulusForSheetPiles Then PlasticSectionModulus = 1.0
                DetermineUnitConvertorFy(MyI.UnitSystem, 2)

                FlangeClass = GetEurocodeClassSheetPile(MySheet, Fy, MyCalc, PlasticSectionModulus)
                WebClass = FlangeClass ' gia comodita' alla riga prima assegno

                SectionClass = FlangeClass

                Exit Sub
            End If

            ' Every type except pipes (1) and sheet piles (already returned above) takes this
            ' branch; pipes go to the Else at the end.
            If S.Type <> 1 Then  'non tubi

                ' -----------------
                ' WEB CLASS
                ' -----------------

                ' calcolo flangeclass e webclass

                If Mz = 0 And Not N = 0 Then
                    MyCalc.Add_SimpleText("Classify section, according to Table 5.2, compression.")
                    WebClass = EC3_Classify_WebClass_Compression(S, Fy, MyI.UnitSystem, MyCalc, MyI)

                ElseIf N = 0 And Not Mz = 0 Then
                    MyCalc.Add_SimpleText("Classify section, according to Table 5.2, bending.")
                    WebClass = EC3_Classify_WebClass_Bending(S, Fy, MyI.UnitSystem, MyCalc, MyI)

                ElseIf N = 0 And Mz = 0 Then
                    ' With N and Mz both zero, class 1 is set without computing any ratio or
                    ' limit.
                    MyCalc.Add_SimpleText("Classify section, according to Table 5.2, no load, class 1 set.")
                    WebClass = 1

                Else
                    ' Combined case (N and Mz both nonzero): a fresh BeamLoad carries the summed
                    ' moments and N, so the called routine sees totals rather than MyL's separate
                    ' live and dead parts.
                    Dim LMY As New BeamLoad
                    LMY.Mx = Mz
                    LMY.Myy = My
                    LMY.P = N

                    MyCalc.Add_SimpleText("Classify section web, according to Table 5.2, bending and axial load.")
                    WebClass = EC3_Classify_WebClass_CompressionAndBending(S, Fy, MyI.UnitSystem, N, MyI, LMY, MyCalc)

                End If

                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                If S.Type <> 2 Then ' non hss serie normali
                    ' For non-HSS shapes the flange test uses My. The bending branch and the final
                    ' Else call the same weak-axis routine, so class 1 is set directly only when
                    ' N, My and Mz are all zero; with N and My zero but Mz nonzero, the Else runs.
                    If My = 0 And Not N = 0 Then ' check solo compression ( N=0->La cella è magenta => nessuna verifica)

                        FlangeClass = EC3_Classify_FlangeClass_Compression(S, Fy, MyI.UnitSystem, MyCalc)

                    ElseIf N = 0 And Not My = 0 Then ' bending

                        FlangeClass = EC3_Classify_FlangeWeakAxialAndBending(S, Fy, My, Mz, N, MyI, MyCalc)

                    ElseIf N = 0 And Mz = 0 Then
                        FlangeClass = 1

                    Else

                        FlangeClass = EC3_Classify_FlangeWeakAxialAndBending(S, Fy, My, Mz, N, MyI, MyCalc)

                    End If
                Else ' hss serie

                    ' HSS (type 2) flanges reuse the web functions, passing tf as the plate
                    ' thickness and "Flange" as the label, so the ratio becomes (bf − 2·tf)/tf
                    ' instead of T/tw.
                    If My = 0 And Not N = 0 Then
                        MyCalc.Add_SimpleText("Classify flange HS section, according to Table 5.2, compression.")
                        FlangeClass = EC3_Classify_WebClass_Compression(S, Fy, MyI.UnitSystem, MyCalc, MyI, S.tf, "Flange")

                    ElseIf N = 0 And Not My = 0 Then
                        MyCalc.Add_SimpleText("Classify flange HS section, according to Table 5.2, bending.")
                        FlangeClass = EC3_Classify_WebClass_Bending(S, Fy, MyI.UnitSystem, MyCalc, MyI, S.tf, "Flange")

                    ElseIf N = 0 And My = 0 Then
                        MyCalc.Add_SimpleText("Classify flange HS section, according to Table 5.2, no load, class 1 set.")
                        FlangeClass = 1

                    Else
                        ' Same repackaging as LMY above, but handed to the HSS flange routine for
                        ' the case where N and My are both nonzero.
                        Dim LMZ As New BeamLoad
                        LMZ.Mx = Mz
                        LMZ.Myy = My
                        LMZ.P = N

                        MyCalc.Add_SimpleText("Classify section Flange HS, according to Table 5.2, bending and axial load.")
                        FlangeClass = EC3_Classify_FlangeHSClass_CompressionAndBending(S, Fy, MyI.UnitSystem, N, MyI, LMZ, MyCalc)
                    End If

                End If

                ' The section takes the higher of the two classes; for example, flange class 2 and
                ' web class 3 give section class 3.
                SectionClass = System.Math.Max(FlangeClass, WebClass)
                MyCalc.Add_SimpleText("Steel section classified as class " & SectionClass)

                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                Exit Sub

            Else
                ' Pipes get one class from EC3_Classify_Pipe. WebClass and FlangeClass are not
                ' assigned on this path, so they keep whatever values the caller passed in.
                SectionClass = EC3_Classify_Pipe(S, Fy, MyI.UnitSystem, MyCalc, MyI)
                Exit Sub

            End If

        End Sub

        ' ............................... classificazione web classe per acciaio


        Private Function EC3_Classify_WebClass_Compression _
                        (ByRef S As SteelBeam,
                         ByRef Fy As Double,
                         ByRef MyU As Integer,
                         ByRef MyCalc As MyXML_Result,
                         ByRef MyI As ProjectInformation,
                         Optional MyWeBT As Double = 0,
                         Optional MyDES As String = "Web") As Integer


            'controllo per eurocodice 1997 instabiltà di elementi in compressione
            ' Fy  in MPa', Flange To Web depends On some constants

            Dim Kfy As Double : Kfy = 235

            ' The function returns the class of a plate in pure compression against the Table 5.2
            ' limits 33ε, 38ε and 42ε. The 235 MPa reference is used as is for unit system 2. For
            ' any other system it is multiplied by the ratio of two UnitConvert factors before
            ' being divided by Fy.
            If MyU <> 2 Then Kfy = Kfy * UnitConvert(1).fc / UnitConvert(MyU - 1).fc

            ' ε = sqrt(235/Fy). For example, Fy = 355 gives ε ≈ 0.814, and Fy = 235 gives exactly
            ' 1, leaving the limits at their table values.
            Dim kqr As Double : kqr = Math.Sqrt(Kfy / Fy) ' Sqrt((235 / Fy))

            ' Only rounded copies go into the report; the unrounded kqr is the one used to build
            ' the limits.
            MyCalc.Add_TwoParameterFractionExtendedWithRoot(
                                                            GREEK_Epsilon, "", "235 MPa",
                                                            "", "", "F", "y", "",
                                                            Math.Round(kqr, 3),
                                                            " ", Math.Round(Kfy, 3), 0, 0, Math.Round(Fy, 3), 1)

            Dim Class1 As Double, Class2 As Double, Class3 As Double

            'Table 5.2 - MAX Web T/tf for compression

            Class1 = 33 * kqr
            ' With ε ≈ 0.814 the three limits come to about 26.85, 30.92 and 34.17.
            Class2 = 38 * kqr
            Class3 = 42 * kqr

            MyCalc.Add_TwoParameterMultiply(MyDES & " in compression class 1 limit, LIM", "1", "33", "", GREEK_Epsilon, "", Math.Round(Class1, 3), ", Table 5.2.")

            MyCalc.Add_TwoParameterMultiply(MyDES & " in compression class 2 limit, LIM", "2", "38", "", GREEK_Epsilon, "", Math.Round(Class2, 3), ", Table 5.2.")


            MyCalc.Add_TwoParameterMultiply(MyDES & " in compression Class 3 limit, LIM", "3", "42", "", GREEK_Epsilon, "", Math.Round(Class3, 3), ", Table 5.2.")

            ' -------------------
            ' WEB SLENDERNESS
            ' -------------------

            Dim RelativeSlenderness As Double : RelativeSlenderness = S.T / S.tw

            ' A positive MyWeBT switches to HSS flange mode, using the clear width between the two
            ' walls over the wall thickness. For example, bf = 200 and t = 10 give 180/10 = 18. At
            ' the default of zero, the web ratio T/tw is kept.
            If MyWeBT > 0 Then
                RelativeSlenderness = (S.bf - 2 * MyWeBT) / MyWeBT
                MyCalc.Add_TwoParameterFractionExtended("T/tf = C/t =",
                                                        "",
                                                        "Bf -2 t",
                                                        "",
                                                        "",
                                                        "t",
                                                        "",
                                                        "",
                                                        Math.Round(RelativeSlenderness, 3), " ", Math.Round(S.bf - 2 * MyWeBT, MyI.RoundDX), 1, 1, Math.Round(MyWeBT, MyI.RoundDX))
            Else
                MyCalc.Add_TwoParameterFractionExtended("T/tw = C/t =",
                                                        "",
                                                        "T",
                                                        "",
                                                        "",
                                                        "t",
                                                        "w",
                                                        "",
                                                        Math.Round(RelativeSlenderness, 3), " ", Math.Round(S.T, MyI.RoundDX), 1, 1, Math.Round(S.tw, MyI.RoundDX))
            End If
            '   Check web class for compression


            ' Verify if web width/thickness ratio is internal between two classes limit, in this case Web class is the greater 


            If (RelativeSlenderness > Class1) And (RelativeSlenderness <= Class2) Then
                ' Each band includes its upper limit, so a ratio exactly equal to a limit stays in
                ' that class; a ratio equal to Class1 falls through to the Else and returns 1.
                ' With ε ≈ 0.814, T/tw = 30 lies above 26.85 and not above 30.92, so 2 is
                ' returned.
                EC3_Classify_WebClass_Compression = 2
                MyCalc.Add_SimpleText("T/tw between " & MyDES & " Class 1 And 2 limits. " & MyDES & " for compression classified As Class 2")

            ElseIf (RelativeSlenderness > Class2) And (RelativeSlenderness <= Class3) Then
                EC3_Classify_WebClass_Compression = 3
                MyCalc.Add_SimpleText("T/tw between " & MyDES & " Class 2 And 3 limits. " & MyDES & " for compression classified As Class 3")

            ElseIf RelativeSlenderness > Class3 Then
                ' Above the class 3 limit the plate is class 4; this routine only reports the
                ' result and returns.
                EC3_Classify_WebClass_Compression = 4

                MyCalc.Add_SimpleText("T/tw greater than " & MyDES & " Class 3 limit. " & MyDES & " for compression classified As Class 4")

                ' non compare (Rafforzare anima)

            Else        ' class 1
                ' Also reached when the ratio is not a number (for example T and tw both zero),
                ' since every comparison above is then false.
                EC3_Classify_WebClass_Compression = 1
                MyCalc.Add_SimpleText("T/tw smaller than " & MyDES & " Class 1 limit. " & MyDES & " for compression classified As Class 1")

            End If

        End Function

        ''' <summary>
        ''' This follows the same steps as EC3_Classify_WebClass_Compression but uses the Table 5.2
        ''' bending limits 72ε, 83ε and 124ε. These are wider because only part of a plate in
        ''' bending is compressed. It is called for pure strong-axis bending on webs, and for pure
        ''' My bending on HSS flanges.
        ''' </summary>
        Private Function EC3_Classify_WebClass_Bending _
                        (ByRef S As SteelBeam,
                         ByRef Fy As Double,
                         ByRef MyU As Integer,
                         ByRef MyCalc As MyXML_Result,
                         ByRef MyI As ProjectInformation,
                         Optional ByRef MyWebT As Double = 0,
                         Optional MyDES As String = "Web ") As Integer

            'controllo per eurocodice 1997 instabiltà di elementi soggetti a flessione

            Dim Kfy As Double : Kfy = 235

            If MyU <> 2 Then Kfy = Kfy * UnitConvert(1).fc / UnitConvert(MyU - 1).fc

            Dim kqr As Double : kqr = Math.Sqrt(Kfy / Fy) ' Sqrt((235 / Fy))

            MyCalc.Add_TwoParameterFractionExtendedWithRoot(
                GREEK_Epsilon, "", "235 MPa",
                "", "", "F", "y", "",
                Math.Round(kqr, 3), " ", Math.Round(Kfy, 3), 0, 0, Math.Round(Fy, 3), 1)

            ' With Fy = 355 (ε ≈ 0.814) the three limits come to about 58.58, 67.53 and 100.89.
            Dim Class1 As Double, Class2 As Double, Class3 As Double

            'Table 5.2 - MAX Web T/tf for bending

            Class1 = 72 * kqr
            Class2 = 83 * kqr
            Class3 = 124 * kqr

            MyCalc.Add_TwoParameterMultiply(MyDES & " In bending Class 1 limit, LIM", "1", "72", "", GREEK_Epsilon, "", Math.Round(Class1, 3), ", Table 5.2.")

            MyCalc.Add_TwoParameterMultiply(MyDES & " In bending Class 2 limit, LIM", "2", "83", "", GREEK_Epsilon, "", Math.Round(Class2, 3), ", Table 5.2.")


            MyCalc.Add_TwoParameterMultiply(MyDES & " In bending Class 3 limit, LIM", "3", "124", "", GREEK_Epsilon, "", Math.Round(Class3, 3), ", Table 5.2.")

            '   -------------------
            '   WEB SLENDERNESS
            '   -------------------

            ' Check web class for bending
            ' Verify if web width/thickness ratio is internal between two classes limit, in this case Web class is the greater 

            Dim RelativeSlenderness As Double : RelativeSlenderness = S.T / S.tw

            ' A positive MyWebT measures an HSS flange as (bf − 2·t)/t; otherwise the web's T/tw
            ' set just above is kept.
            If MyWebT > 0 Then
                RelativeSlenderness = (S.bf - 2 * MyWebT) / MyWebT
                MyCalc.Add_TwoParameterFractionExtended("T/tf = C/t =",
                                                        "",
                                                        "Bf -2 t",
                                                        "",
                                                        "",
                                                        "t",
                                                        "",
                                                        "",
                                                        Math.Round(RelativeSlenderness, 3), " ", Math.Round(S.bf - 2 * MyWebT, MyI.RoundDX), 1, 1, Math.Round(MyWebT, MyI.RoundDX))
            Else
                MyCalc.Add_TwoParameterFractionExtended("T/tw = C/t =",
                                                        "",
                                                        "T",
                                                        "",
                                                        "",
                                                        "t",
                                                        "w",
                                                        "",
                                                        Math.Round(RelativeSlenderness, 3), " ", Math.Round(S.T, MyI.RoundDX), 1, 1, Math.Round(S.tw, MyI.RoundDX))
            End If

            ' The bands include their upper limits, as in the compression routine. For example,
            ' T/tw = 70 with ε ≈ 0.814 lies above 67.53 and not above 100.89, so 3 is returned.
            If (RelativeSlenderness > Class1) And (RelativeSlenderness <= Class2) Then
                EC3_Classify_WebClass_Bending = 2

                MyCalc.Add_SimpleText("T/tw between " & MyDES & " Class 1 And 2 limits. " & MyDES & " For bending classified As Class 2")

            ElseIf (RelativeSlenderness > Class2) And (RelativeSlenderness <= Class3) Then
                EC3_Classify_WebClass_Bending = 3

                MyCalc.Add_SimpleText("T/tw between " & MyDES & " Class 2 And 3 limits. " & MyDES & " For bending classified As Class 3")

            ElseIf RelativeSlenderness > Class3 Then
                EC3_Classify_WebClass_Bending = 4

                MyCalc.Add_SimpleText("T/tw greater than " & MyDES & " Class 3 limit. " & MyDES & " For bending classified As Class 4")

                ' non compare (Rafforzare anima)

            Else        ' class 1

                ' Returned for any ratio at or below Class1, and also when the ratio is not a
                ' number, because each comparison above is then false.
                EC3_Classify_WebClass_Bending = 1
                MyCalc.Add_SimpleText("T/tw smaller than " & MyDES & " Class 1 limit. " & MyDES & " For bending classified As Class 1")

            End If

        End Function

    End Class
End Module

' Classifies the wave load regime in front of a wall that stands behind a berm or mound, using the
' PROVERBS decision thresholds, and provides two impact-force formulas. Each PROVERBS_METHOD
' overload follows the same decision path. They differ only in how they find the stage, the berm
' position and the ground surface: from a staged wall design, from a footing with its outline
' points, or from a wall result position. Each one measures the berm through
' Return_BermHeightAndBaseWidth and forms the ratios hb* and Hs* against the water depth at the
' berm base. It writes every value and decision to the MyXML report and returns an integer class
' code, or -1 where the thresholds give no answer. Qwh_Allsop and Qwh_Cuomo_2010 stand alone and
' log to the report only when one is passed.
Imports HelixPile.Mod_Math
Imports Newtonsoft.Json

Partial Module MOD_WavePressures
    '*************************************************************************
    Partial Public Class WaveAnalysisSettings


        '-----------------------------------------------------------------------
        Public Function PROVERBS_METHOD(ByRef MyN As Integer,
                                        ByRef DS As DesignSection,
                                        ByRef Windex As Integer,
                                        ByRef ELW As Double,
                                        ByRef EL_SUR As Double,
                                        ByRef MyXML As MyXML_Result,
                                        ByRef MySIDE As Integer,
                                        ByRef P3 As Project3D_Deep) As Integer
            '-----------------------------------------------------------------------
            Dim MySTG As Stage
            Dim EL_BASE As Double
            Dim MyTOP As Double
            Dim Bb As Double
            Dim YP As Double
            Dim MyS As String
            Dim EL_WAT As Double
            Dim EL_Top_Active As Double
            Dim YHb As Double
            Dim YHt As Double
            Dim pg_max As Double
            Dim Hs As Double
            Dim Hb As Double
            Dim HbX As Double
            Dim HbX2 As Double
            Dim HtX As Double
            Dim L0 As Double
            Dim Config_ID As Integer
            '******************************************** SPECIFY DESIGN STAGE
            MySTG = DS.Staging(Windex).S(MyN)
            ' The stage comes from the wall's own staging list at index Windex, not from DS.Stages
            ' as in the other two overloads. EL_BASE starts at the active wall bottom and is
            ' replaced by the surface elevation EL_SUR when UseRT_Wall is False.
            EL_BASE = MySTG.WallBottomActive
            If (DS.Staging(Windex).MyWall.UseRT_Wall = False) Then
                EL_BASE = EL_SUR
            End If
            EL_Top_Active = MySTG.WallTopActive
            '******************************************** CONVERT TO RADIANS
            RAD(BETA)
            '******************************************** PROVERBS METHOD
            MyXML.Add_SimpleText("Examine PROVERBS approach for wave pressures and berms:")
            '******************************************** Calculate HB AND BB 0
            Hs = Hsi
            ' The return value is the berm height hb. Bb (top width), YHb (base width) and YHt are
            ' read right after and get values only from this call, so the call must come before
            ' HbX2 and YP. This overload passes neither a stage index nor an x position.
            HbX = Return_BermHeightAndBaseWidth(MySTG, MySIDE, YHb, YHt, Bb, DS.ProjectInfo)
            ' The equivalent berm width is the mean of the top and base widths: Bb 4 and YHb 10
            ' give 7. It matters only later, as b* = HbX2 / L0 in the high-mound middle band.
            HbX2 = 0.5 * (Bb + YHb)
            ' The water depth at the berm base is the water level minus the ground found at YHt,
            ' here through Y_SurfaceGeneral with the 3D project P3. This overload does not reject
            ' a negative depth. With a positive Hsi, a negative depth makes both ratios negative,
            ' and every path then ends in the quasi-standing code 7.
            YP = ELW - Y_SurfaceGeneral(MyN, YHt, DS, P3)
            '******************************************** Calculate Hb
            MyXML.Add_SimpleEqual("h", "sw", Math.Round(YP, 3), DS.ProjectInfo.UnitL & " water depth at base of berm")
            ' The report shows values rounded to three decimals, but every decision below uses the
            ' unrounded numbers. A ratio of 0.5996 therefore prints as 0.6 yet still takes the
            ' low-mound branch.
            MyXML.Add_SimpleEqual("h", "b", Math.Round(HbX, 3), DS.ProjectInfo.UnitL & " berm height")
            MyXML.Add_SimpleEqual("H", "si", Math.Round(Hsi, 3), DS.ProjectInfo.UnitL & " incident significant wave height at toe of structure")
            MyXML.Add_SimpleEqual("b", "mtop", Math.Round(Bb, 3), DS.ProjectInfo.UnitL & " top berm width")
            MyXML.Add_SimpleEqual("b", "mbase", Math.Round(YHb, 3), DS.ProjectInfo.UnitL & " base berm width")
            MyXML.Add_FractionTwoByOne("b", "eq", "b", "mtop", "", "+ b", "mbase", "", "2", "", "", Math.Round(HbX2, 3), DS.ProjectInfo.UnitL & " average berm width")
            ' hb* is berm height over water depth, e.g. 2.0 / 4.0 = 0.5. A zero YP makes the ratio
            ' infinite in Double arithmetic, so a berm higher than 0.3 then falls into the hb* >=
            ' 0.9 branch and returns -1.
            Hb = HbX / YP
            ' Hs* is the incident significant wave height over the same depth, e.g. 1.2 / 4.0 =
            ' 0.3. Hsi is neither a parameter nor a local, so it must hold the current wave height
            ' before the call.
            HtX = Hsi / YP

            MyXML.Add_FractionSimple("h", "b*", "", "h", "b", "", "", "h", "sw", "", "", Math.Round(Hb, 3), "")
            MyXML.Add_FractionSimple("H", "s*", "", "h", "si", "", "", "h", "sw", "", "", Math.Round(HtX, 3), "")
            '************************************************************* CHECKS
            Dim MyRes0 As Integer = 7
            Dim MyRes1 As Integer = 7
            Dim MyRes2 As Integer = 8
            Dim MyRes3 As Integer = DesignMethod_Blackmore
            ' This first test uses the absolute berm height HbX in project length units, not the
            ' ratio hb*. A berm of 0.3 or lower is classed by Hs* alone, and an Hs* of exactly
            ' 0.35 counts as impact.
            If HbX <= 0.3 Then
                ' "Use eq. IV.4.1 small berm condition" hb.1 is <=0.3m
                If HtX < 0.35 Then
                    '"Waves breaking not on the mound" hs.1* is <0.35 
                    MyXML.Add_SimpleText("Hs* Is smaller than 0.35 with hb smaller equal to 0.3, waves classified as quasi standing.")
                    PROVERBS_METHOD = MyRes0
                Else
                    ' waves breaking on the mound
                    MyXML.Add_SimpleText("Hs* Is greater than 0.35 with hb smaller equal to 0.3, waves classified as impact.")
                    PROVERBS_METHOD = MyRes2
                End If
            Else
                ' "Use eq. for high mounds" hb.1 >0.3
                '*************************************************************** EXAMINE CONDITIONS
                MyXML.Add_SimpleText("Hb Is greater than 0.3 examine the following for classifying waves:")
                ' An hb* of exactly 0.9 already counts as out of range. The wave length is
                ' computed only once hb* is below 0.9, and it is used only for b* in the
                ' high-mound middle band.
                If Hb >= 0.9 Then
                    ' "wave impact cannot be classified by this method"hb.1* is >0.9
                    MyXML.Add_SimpleText("Hb* Is greater than 0.9, PROVERBS does Not have applicable method.")
                    ' Returns at once with -1 and skips the rest of the classification.
                    Return -1
                Else
                    ' The wave length method comes from the member WaveLengthMethod, and the
                    ' report object is handed to the calculation.
                    L0 = ReturnWaveLength(WaveLengthMethod, DS.ProjectInfo, MyXML)
                End If

                ' An hb* of exactly 0.6 goes to the high-mound branch. Example: hb* 0.5 with Hs*
                ' 0.3 lands in the middle band below and returns 8.
                If (Hb < 0.6) Then
                    ' "examine for low berms"
                    MyXML.Add_SimpleText("Hb* Is smaller than 0.6, examine low mound wall conditions:")

                    ' The low-mound bands split Hs* at 0.2 and 0.6, and each lower bound is
                    ' inclusive.
                    If (HtX < 0.2) Then
                        '"waves not breaking on the mound" hs.1* is <0.2
                        MyXML.Add_SimpleText("Hs* Is smaller than 0.2, wave conditions are quasistanding")
                        PROVERBS_METHOD = MyRes0
                    ElseIf (HtX >= 0.2 And HtX < 0.6) Then
                        MyXML.Add_SimpleText("Hs* Is greater equal to 0.2 And smaller than 0.7, classify waves as impact.")
                        PROVERBS_METHOD = MyRes2

                    Else
                        ' "Check for high mounds so over pass"
                        MyXML.Add_SimpleText("Hs* Is greater than 0.6, PROVERBS does Not have applicable method.")
                        ' On a low mound, an Hs* of 0.6 or more lies outside the method and gives
                        ' -1.
                        PROVERBS_METHOD = -1
                        Exit Function
                    End If
                    '*************************
                Else
                    ' "Use eq. high mounds" hb.1 >0.6
                    MyXML.Add_SimpleText("Hb* Is 0.6 Or greater, examine high mound wall conditions:")

                    ' In the high-mound branch the three Hs* bands below cover every finite value,
                    ' so one class is always assigned.
                    If (HtX < 0.2) Then
                        ' "Use eq. IV.4.7 high mounds low hs"  hs.1* is <0.2
                        MyXML.Add_SimpleText("Hs* Is smaller than 0.2, wave conditions slightly breaking.")
                        PROVERBS_METHOD = MyRes1
                    ElseIf (HtX >= 0.2 And HtX < 0.6) Then
                        ' "Check for wave breaking on mound" hs.1* is >=0.2  and <0.6
                        Dim MyX As Double = HbX2 / L0

                        ' b* is the equivalent berm width over the wave length. Example: hb* 0.75
                        ' and Hs* 0.25 reach this point, and with HbX2 7 and L0 35, b* is 0.2,
                        ' which returns 8.
                        MyXML.Add_FractionSimple("b", "*", "", "b", "eq", "", "", "L", "wave", "", "", Math.Round(MyX, 3), " ")
                        ' Both b* bounds are inclusive on their lower class: exactly 0.12 is
                        ' slightly breaking (7), and exactly 0.4 is impact (8).
                        If MyX <= 0.12 Then
                            ' "wave are breaking slightly on mound"
                            MyXML.Add_SimpleText("b* Is 0.12 Or smaller, wave conditions slightly breaking.")
                            PROVERBS_METHOD = MyRes1
                        ElseIf (MyX > 0.12 And MyX <= 0.4) Then
                            MyXML.Add_SimpleText("b* Is greater than 0.12 And up to 0.4, classify waves as impact.")
                            PROVERBS_METHOD = MyRes2

                        ElseIf (MyX > 0.4) Then
                            MyXML.Add_SimpleText("b* Is greater than  0.4, classify waves as broken.")
                            ' Broken waves return DesignMethod_Blackmore, a value defined outside
                            ' this class.
                            PROVERBS_METHOD = MyRes3
                        End If
                    ElseIf HtX >= 0.6 Then
                        ' A high mound with Hs* of 0.6 or more is classed as broken without
                        ' checking b*.
                        MyXML.Add_SimpleText("Hs* Is greater than  0.6, classify waves as broken.")
                        PROVERBS_METHOD = MyRes3
                    End If
                End If

            End If
            ' The result is whichever code the chosen branch assigned.
            Exit Function

        End Function


        ''' <summary>
        ''' The footing variant takes the stage from DS.Stages and places the berm check at one end
        ''' of the footing outline PTFT. Its thresholds and return codes match the wall-staging
        ''' overload.
        ''' </summary>
        Public Function PROVERBS_METHOD(ByRef MyN As Integer,
                                        ByRef DS As DesignSection,
                                        ByRef FT As Footing,
                                        ByRef ELW As Double,
                                        ByRef EL_SUR As Double,
                                        ByRef MyXML As MyXML_Result,
                                        ByRef MySIDE As Integer,
                                        ByRef PTFT As List(Of Node3D)) As Integer
            '-----------------------------------------------------------------------
            Dim MySTG As Stage = DS.Stages(MyN)
            ' XX is the ground surface at the footing's x position. If the water level lies below
            ' it, the method returns -1 before anything is written to the report.
            Dim XX As Double = Y_SurfaceNoWalls(FT.x, MySTG)
            If ELW - XX < 0 Then Return -1
            Dim EL_BASE As Double
            Dim MyTOP As Double
            Dim Bb As Double
            Dim YP As Double
            Dim MyS As String
            Dim EL_WAT As Double
            Dim EL_Top_Active As Double
            Dim YHb As Double
            Dim YHt As Double
            Dim Hs As Double
            Dim Hb As Double
            Dim HbX As Double
            Dim HbX2 As Double
            Dim HtX As Double
            Dim L0 As Double
            Dim Config_ID As Integer
            '******************************************** CONVERT TO RADIANS
            RAD(BETA)
            '******************************************** PROVERBS METHOD
            MyXML.Add_SimpleText("Examine PROVERBS approach for wave pressures & berms:")
            '******************************************** Calculate HB AND BB
            Dim MyX As Double
            ' The berm is measured from the first outline point when MySIDE is zero or less, and
            ' from the last point when MySIDE is positive. PTFT must hold at least one point, or
            ' the indexing throws.
            MyX = PTFT(0).X
            If MySIDE > 0 Then
                MyX = PTFT(PTFT.Count - 1).X
            End If
            Hs = Hsi
            ' Unlike the wall-staging overload, this call also passes the stage index and the
            ' chosen x position to the berm lookup.
            HbX = Return_BermHeightAndBaseWidth(MySTG, MySIDE, YHb, YHt, Bb, DS.ProjectInfo, MyN, MyX)


            HbX2 = 0.5 * (Bb + YHb)
            ' The depth is taken at YHt through Y_SurfaceGeneral without the 3D project. It can
            ' therefore differ from the ground level XX checked above, which was taken at FT.x.
            YP = ELW - Y_SurfaceGeneral(MyN, YHt, DS)


            '******************************************** Calculate Hb
            MyXML.Add_SimpleEqual("h", "sw", Math.Round(YP, 3), DS.ProjectInfo.UnitL & " water depth at base of berm")
            MyXML.Add_SimpleEqual("h", "b", Math.Round(HbX, 3), DS.ProjectInfo.UnitL & " berm height")
            MyXML.Add_SimpleEqual("H", "si", Math.Round(Hsi, 3), DS.ProjectInfo.UnitL & " incident significant wave height at toe of structure")
            MyXML.Add_SimpleEqual("b", "mtop", Math.Round(Bb, 3), DS.ProjectInfo.UnitL & " top berm width")
            MyXML.Add_SimpleEqual("b", "mbase", Math.Round(YHb, 3), DS.ProjectInfo.UnitL & " base berm width")
            MyXML.Add_FractionTwoByOne("b", "eq", "b", "mtop", "", "+ b", "mbase", "", "2", "", "", Math.Round(HbX2, 3), DS.ProjectInfo.UnitL & " average berm width")
            ' The ratios and report lines match the first overload: hb* = hb / hsw and Hs* = Hsi /
            ' hsw.
            Hb = HbX / YP
            HtX = Hsi / YP
            MyXML.Add_FractionSimple("h", "b*", "", "h", "b", "", "", "h", "sw", "", "", Math.Round(Hb, 3), "")
            MyXML.Add_FractionSimple("H", "s*", "", "h", "si", "", "", "h", "sw", "", "", Math.Round(HtX, 3), "")
            '************************************************************* CHECKS
            Dim MyRes0 As Integer = 7
            Dim MyRes1 As Integer = 7
            Dim MyRes2 As Integer = 8
            Dim MyRes3 As Integer = DesignMethod_Blackmore
            ' The absolute berm height is tested first, so a berm of 0.3 or lower never reaches
            ' the hb* checks.
            If HbX <= 0.3 Then
                ' "Use eq. IV.4.1 small berm condition" hb.1 is <=0.3m
                If HtX < 0.35 Then
                    '"Waves breaking not on the mound" hs.1* is <0.35 
                    MyXML.Add_SimpleText("Hs* Is smaller than 0.35 with hb smaller equal to 0.3, waves classified as quasi standing.")
                    PROVERBS_METHOD = MyRes0
                Else
                    ' waves breaking on the mound
                    MyXML.Add_SimpleText("Hs* Is greater than 0.35 with hb smaller equal to 0.3, waves classified as impact.")
                    PROVERBS_METHOD = MyRes2
                End If
            Else
                ' "Use eq. for high mounds" hb.1 >0.3
                '*************************************************************** EXAMINE CONDITIONS
                MyXML.Add_SimpleText("Hb Is greater than 0.3 examine the following for classifying waves:")
                ' hb* of 0.9 or more gives -1 before any wave length is computed.
                If Hb >= 0.9 Then

                    ' "wave impact cannot be classified by this method"hb.1* is >0.9
                    MyXML.Add_SimpleText("Hb* Is greater than 0.9, PROVERBS does Not have applicable method.")
                    PROVERBS_METHOD = -1
                    Exit Function
                Else
                    L0 = ReturnWaveLength(WaveLengthMethod, DS.ProjectInfo, MyXML)
                End If

                If Hb < 0.6 Then
                    ' "examine for low mounds"
                    MyXML.Add_SimpleText("Hb* Is smaller than 0.6, examine low mound wall conditions:")
                    ' For low mounds only Hs* decides: below 0.2 gives 7, from 0.2 up to 0.6 gives
                    ' 8, and anything else gives -1.
                    If HtX < 0.2 Then
                        '"waves not breaking on the mound" hs.1* is <0.2
                        MyXML.Add_SimpleText("Hs* Is smaller than 0.2, wave conditions are quasistanding")
                        PROVERBS_METHOD = MyRes0
                    ElseIf HtX >= 0.2 And HtX < 0.6 Then
                        MyXML.Add_SimpleText("Hs* Is greater equal to 0.2 And smaller than 0.7, classify waves as impact.")
                        PROVERBS_METHOD = MyRes2
                    Else
                        ' "Check for high mounds so over pass"
                        MyXML.Add_SimpleText("Hs* Is greater than 0.6, PROVERBS does Not have applicable method.")
                        ' No Exit Function is needed here, because control falls through the End
                        ' Ifs to the final Exit Function and -1 stays the result.
                        PROVERBS_METHOD = -1
                    End If
                Else
                    ' "Use eq. for high mounds" hb.1 >0.6
                    MyXML.Add_SimpleText("Hb* Is 0.6 Or greater, examine high mound wall conditions:")
                    If HtX < 0.2 Then
                        ' "Use eq. IV.4.7 high mounds low hs"  hs.1* is <0.2
                        MyXML.Add_SimpleText("Hs* Is smaller than 0.2, wave conditions slightly breaking.")
                        PROVERBS_METHOD = MyRes1
                    ElseIf HtX >= 0.2 And HtX < 0.6 Then
                        ' "Check for wave breaking on mound" hs.1* is >=0.2  and <0.6
                        Dim MyY As Double = HbX2 / L0
                        ' b* uses the same definition and bands as in the first overload, so HbX2
                        ' 7 over L0 35 again gives 0.2 and code 8.
                        MyXML.Add_FractionSimple("b", "*", "", "b", "eq", "", "", "L", "wave", "", "", Math.Round(MyY, 3), " ")
                        ' A b* of exactly 0.12 stays slightly breaking, and a b* of exactly 0.4
                        ' stays impact.
                        If MyY <= 0.12 Then
                            ' "wave are breaking slightly on mound"
                            MyXML.Add_SimpleText("b* Is 0.12 Or smaller, wave conditions slightly breaking.")
                            PROVERBS_METHOD = MyRes1

                        ElseIf MyY > 0.12 And MyY <= 0.4 Then

                            MyXML.Add_SimpleText("b* Is greater than 0.12 And up to 0.4, classify waves as impact.")
                            PROVERBS_METHOD = MyRes2

                        ElseIf MyY > 0.4 Then

                            MyXML.Add_SimpleText("b* Is greater than  0.4, classify waves as broken.")
                            PROVERBS_METHOD = MyRes3

                        End If
                    ElseIf HtX >= 0.6 Then
                        ' Any Hs* of 0.6 or more on a high mound returns the broken code directly.
                        MyXML.Add_SimpleText("Hs* Is greater than  0.6, classify waves as broken.")
                        PROVERBS_METHOD = MyRes3

                    End If
                End If
            End If
            ' The result holds the code assigned by the branch taken; the early returns above exit
            ' with -1.
            Exit Function

        End Function

        ''' <summary>
        ''' The wall-result variant takes the stage from DS.Stages, locates the berm at the wall
        ''' result's X, and reads the ground from Y_SurfaceNoWalls wherever a surface is needed.
        ''' </summary>
        Public Function PROVERBS_METHOD(ByRef MyN As Integer,
                                        ByRef DS As DesignSection,
                                        ByRef Wres As WallResults,
                                        ByRef ELW As Double,
                                        ByRef EL_SUR As Double,
                                        ByRef MyXML As MyXML_Result,
                                        ByRef MySIDE As Integer,
                                        ByRef P3 As Project3D_Deep) As Integer
            '-----------------------------------------------------------------------
            Dim MySTG As Stage
            Dim EL_BASE As Double
            Dim MyTOP As Double
            Dim Bb As Double
            Dim YP As Double
            Dim YW As Double
            Dim MyS As String
            Dim EL_WAT As Double
            Dim EL_Top_Active As Double
            Dim YHb As Double
            Dim YHt As Double
            Dim pg_max As Double
            Dim Hs As Double
            Dim Hb As Double
            Dim HbX As Double
            Dim HbX2 As Double
            Dim HtX As Double
            Dim L0 As Double
            Dim Config_ID As Integer
            '******************************************** SPECIFY DESIGN STAGE
            MySTG = DS.Stages(MyN)
            ' EL_BASE is the ground surface at the wall's X, ignoring walls, and the active top is
            ' copied from the wall result.
            EL_BASE = Y_SurfaceNoWalls(Wres.RES.X, MySTG)
            EL_Top_Active = Wres.RES.Top
            '******************************************** CONVERT TO RADIANS
            RAD(BETA)
            '******************************************** PROVERBS METHOD
            MyXML.Add_SimpleText("Examine PROVERBS approach for wave pressures & berms:")
            '******************************************** Calculate HB AND BB
            Hs = Hsi
            ' The wall result's X is the position passed to the berm lookup, together with the
            ' stage index.
            HbX = Return_BermHeightAndBaseWidth(MySTG, MySIDE, YHb, YHt, Bb, DS.ProjectInfo, MyN, Wres.RES.X)


            HbX2 = 0.5 * (Bb + YHb)
            ' YHt is passed where the surface function expects a horizontal position, just as
            ' Wres.RES.X is above. The depth is therefore measured at the berm base, not at the
            ' wall.
            YP = ELW - Y_SurfaceNoWalls(YHt, MySTG)


            '******************************************** Calculate Hb
            MyXML.Add_SimpleEqual("h", "sw", Math.Round(YP, 3), DS.ProjectInfo.UnitL & " water depth at base of berm")
            MyXML.Add_SimpleEqual("h", "b", Math.Round(HbX, 3), DS.ProjectInfo.UnitL & " berm height")
            MyXML.Add_SimpleEqual("H", "si", Math.Round(Hsi, 3), DS.ProjectInfo.UnitL & " incident significant wave height at toe of structure")
            MyXML.Add_SimpleEqual("b", "mtop", Math.Round(Bb, 3), DS.ProjectInfo.UnitL & " top berm width")
            MyXML.Add_SimpleEqual("b", "mbase", Math.Round(YHb, 3), DS.ProjectInfo.UnitL & " base berm width")
            MyXML.Add_FractionTwoByOne("b", "eq", "b", "mtop", "", "+ b", "mbase", "", "2", "", "", Math.Round(HbX2, 3), DS.ProjectInfo.UnitL & " average berm width")
            ' With hb 3.0 and hsw 4.0, hb* is 0.75, which selects the high-mound branch below.
            Hb = HbX / YP
            HtX = Hsi / YP
            MyXML.Add_FractionSimple("h", "b*", "", "h", "b", "", "", "h", "sw", "", "", Math.Round(Hb, 3), "")
            MyXML.Add_FractionSimple("H", "s*", "", "h", "si", "", "", "h", "sw", "", "", Math.Round(HtX, 3), "")
            '************************************************************* CHECKS
            Dim MyRes0 As Integer = 7
            Dim MyRes1 As Integer = 7
            Dim MyRes2 As Integer = 8

            Dim MyRes3 As Integer = DesignMethod_Blackmore
            ' The same two-level test applies as in the other overloads: absolute height first,
            ' then the ratios.
            If HbX <= 0.3 Then
                ' "Use eq. IV.4.1 small berm condition" hb.1 is <=0.3m
                If HtX < 0.35 Then
                    '"Waves breaking not on the mound" hs.1* is <0.35 
                    MyXML.Add_SimpleText("Hs* Is smaller than 0.35 with hb smaller equal to 0.3, waves classified as quasi standing.")
                    PROVERBS_METHOD = MyRes0
                Else
                    ' waves breaking on the mound
                    MyXML.Add_SimpleText("Hs* Is greater than 0.35 with hb smaller equal to 0.3, waves classified as impact.")
                    PROVERBS_METHOD = MyRes2
                End If
            Else
                ' "Use eq. for high mounds" hb.1 >0.3
                '*************************************************************** EXAMINE CONDITIONS
                MyXML.Add_SimpleText("Hb Is greater than 0.3 examine the following for classifying waves:")
                ' An out-of-range hb* returns -1 and skips the wave length calculation.
                If Hb >= 0.9 Then

                    ' "wave impact cannot be classified by this method"hb.1* is >0.9
                    MyXML.Add_SimpleText("Hb* Is greater than 0.9, PROVERBS does Not have applicable method.")
                    PROVERBS_METHOD = -1
                    Exit Function
                Else
                    L0 = ReturnWaveLength(WaveLengthMethod, DS.ProjectInfo, MyXML)
                End If

                ' Below 0.6 the low-mound rules apply, and 0.6 itself counts as a high mound.
                If Hb < 0.6 Then
                    ' "examine for medium berms"
                    MyXML.Add_SimpleText("Hb* Is smaller than 0.6, examine low mound wall conditions:")

                    If HtX < 0.2 Then
                        '"waves not breaking on the mound" hs.1* is <0.2
                        MyXML.Add_SimpleText("Hs* Is smaller than 0.2, wave conditions are quasistanding")
                        PROVERBS_METHOD = MyRes0
                    ElseIf HtX >= 0.2 And HtX < 0.6 Then
                        MyXML.Add_SimpleText("Hs* Is greater equal to 0.2 And smaller than 0.7, classify waves as impact.")
                        PROVERBS_METHOD = MyRes2
                    Else
                        ' "Check for high mounds so over pass"
                        MyXML.Add_SimpleText("Hs* Is greater than 0.6, PROVERBS does Not have applicable method.")
                        ' Hs* of 0.6 or more on a low mound has no class and yields -1.
                        PROVERBS_METHOD = -1
                    End If
                Else
                    ' "Use eq. for high mounds" hb.1 >0.6
                    MyXML.Add_SimpleText("Hb* Is 0.6 Or greater, examine high mound wall conditions:")
                    ' On a high mound, a small Hs* below 0.2 is classed as slightly breaking, code
                    ' 7.
                    If HtX < 0.2 Then
                        ' "Use eq. IV.4.7 high mounds low hs"  hs.1* is <0.2
                        MyXML.Add_SimpleText("Hs* Is smaller than 0.2, wave conditions slightly breaking.")
                        PROVERBS_METHOD = MyRes1
                    ElseIf HtX >= 0.2 And HtX < 0.6 Then
                        ' "Check for wave breaking on mound" hs.1* is >=0.2  and <0.6
                        Dim MyY As Double = HbX2 / L0
                        ' Example: HbX2 7 and L0 20 give b* 0.35, which is inside the 0.12 to 0.4
                        ' band and returns 8.
                        MyXML.Add_FractionSimple("b", "*", "", "b", "eq", "", "", "L", "wave", "", "", Math.Round(MyY, 3), " ")
                        ' Each b* band includes its upper bound, so 0.12 gives 7 and 0.4 gives 8.
                        If MyY <= 0.12 Then
                            ' "wave are breaking slightly on mound"
                            MyXML.Add_SimpleText("b* Is 0.12 Or smaller, wave conditions slightly breaking.")
                            PROVERBS_METHOD = MyRes1

                        ElseIf MyY > 0.12 And MyY <= 0.4 Then

                            MyXML.Add_SimpleText("b* Is greater than 0.12 And up to 0.4, classify waves as impact.")
                            PROVERBS_METHOD = MyRes2

                        ElseIf MyY > 0.4 Then

                            MyXML.Add_SimpleText("b* Is greater than  0.4, classify waves as broken.")
                            PROVERBS_METHOD = MyRes3

                        End If
                    ElseIf HtX >= 0.6 Then
                        ' High Hs* on a high mound goes straight to the broken code.
                        MyXML.Add_SimpleText("Hs* Is greater than  0.6, classify waves as broken.")
                        PROVERBS_METHOD = MyRes3

                    End If
                End If

            End If
            ' The return value is the code set by the last branch taken.
            Exit Function

        End Function


        '-----------------------------------------------------------------------
        Public Function Qwh_Allsop(ByRef SLOPE As Double,
                            ByRef pg_water As Double,
                            ByRef Hsi As Double,
                            ByRef d As Double,
                            ByRef MyXML As MyXML_Result) As Double
            '-----------------------------------------------------------------------
            'IMPACT Fp1 EQ. IV.4.69
            If SLOPE <= 0.02 Then
                '****************************** 1 in 50 slope
                Qwh_Allsop = 20.23 * pg_water * d ^ 2 * (Hsi / d) ^ 3.504
                ' For slopes of 0.02 or gentler, e.g. pg_water 10, d 5 and Hsi 2: (0.4)^3.504 is
                ' about 0.0403, so the force is about 20.23 × 10 × 25 × 0.0403 ≈ 204. The report
                ' entry is skipped when MyXML is Nothing, so the formula also works without a
                ' report.
                If Not MyXML Is Nothing Then
                    MyXML.Add_SimpleEqual("Q", "wh", " 20.23 g.water d^2 (Hsi/d)^3.504= " & Math.Round(Qwh_Allsop, 4), " impact force from Alsope for slopes smaller than 1by 50")

                End If
            Else
                '****************************** 1 in 20 slope
                Qwh_Allsop = 22.947 * pg_water * d ^ 2 * (Hsi / d) ^ 2.798
                ' Any slope above 0.02 uses the second fit. With the same inputs, (0.4)^2.798 is
                ' about 0.0770 and the force is about 442, roughly twice the value for the gentler
                ' slope. A slope of exactly 0.02 still uses the first fit.
                If Not MyXML Is Nothing Then
                    MyXML.Add_SimpleEqual("Q", "wh", " 22.947 g.water d^2 (Hsi/d)^2.798= " & Math.Round(Qwh_Allsop, 4), " impact force from Alsope for slopes  1 by 50 Or steeper")
                End If

            End If
            ' Hsi here is the parameter of that name, not the value the PROVERBS_METHOD overloads
            ' read.
            Return Qwh_Allsop

        End Function

        ''' <summary>
        ''' The force grows linearly with pg_water, Hmo and Lhs, and with cr_1 to the power 1.65.
        ''' The depth factor 1 - |hb - d| / d peaks at 1 when hb equals d, falls to 0 at hb = 0 or
        ''' hb = 2d, and turns negative beyond that.
        ''' </summary>
        Public Function Qwh_Cuomo_2010(ByRef pg_water As Double,
                           ByRef hb As Double,
                           ByRef d As Double,
                           ByRef Hmo As Double,
                           ByRef Lhs As Double,
                           ByRef cr_1 As Double,
                           ByRef MyXML As MyXML_Result) As Double

            ' Example: pg_water 10, Hmo 0.5, Lhs 20, hb 4, d 5 and cr_1 1 give 10 × 0.5 × 20 × 0.8
            ' × 1 = 80.
            Qwh_Cuomo_2010 = pg_water * Hmo * Lhs * (1 - Math.Abs(hb - d) / d) * cr_1 ^ 1.65
            ' A report entry is written only when a report object is supplied; the force is
            ' returned either way.
            If Not MyXML Is Nothing Then
                MyXML.Add_SimpleEqual("Q", "wh", " g.water Hmo Lhs (1 - Abs(hb - d)/d) cr.1 ^ 1.65= " & Math.Round(Qwh_Cuomo_2010, 4), " impact force from Cuomo 2020 Hmo between 0.2m And 0.7m")
            End If
            Return Qwh_Cuomo_2010

        End Function
    End Class
End Module
'*************************************************************************

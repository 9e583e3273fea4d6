''' <summary>
''' Reshapes the earth pressure on a wall's springs for one stage into a redistributed diagram
''' chosen by wall type and support layout. Analyze first sets the springs to active pressure, or to
''' a Ka–Ko interpolation, and applies the minimum pressures. It then sends wall type 0 to the
''' soldier pile branch and every other type to the sheet pile branch. Each branch builds an
''' apparent diagram when at least one support exists, then picks a routine by support count. That
''' routine either scales spring R values by paired factors or integrates the current R values into
''' a thrust F and lays F back as a trapezoid or polyline sized to have area F. All changes touch
''' only column MyN of the R arrays on the side selected by MySide.
''' </summary>
Module MOD_GermanEAB
    Public Class EABmethods
        Sub New()
        End Sub
        ''' <summary>
        ''' Entry point for one wall, side and stage. The order of steps matters: every later
        ''' routine reads or integrates the R values that the earlier steps have just written.
        ''' </summary>
        Public Sub Analyze(ByRef MyW As WallResults, ByRef Windex As Integer, ByRef MySide As Integer, ByRef MyN As Integer, ByRef DS As DesignSection,
                           ByRef ST As Stage, ByRef tempECHO As String, ByRef UseSingleAlpha As Boolean, ByRef AlphaSurDR As Double, ByRef MyXML As MyXML_Result,
                           ByRef MySoils As List(Of Soil), ByRef MyWinst As WallInstance, ByRef Soils As List(Of Soil), ByRef P3 As Project3D_Deep)

            ' Runs before the driving calls so that Drive_Ka or Drive_KaKo work from the adjusted
            ' soil changes for this stage.
            MODIFY_WALLsprings_ChangeKa(Windex, MyW, MyN, DS.Soil_Changes, ST, DS.ProjectInfo.UnitSystem, MySoils, DS.ProjectInfo, False, MyWinst, 1)

            ' Method 3 drives the springs to a pressure between Ka and Ko, using ST.Drive_KaKoRat
            ' as the ratio. Any other method drives them to pure active pressure.
            If ST.Drive_AdaptiveApparent_PressureMethod = 3 Then
                Drive_KaKo(MyN, MyW, MySide, ST.Drive_KaKoRat)
            Else
                Drive_Ka(MyN, MyW, MySide)
            End If

            ' Minimum active pressures and the spring minimum R are imposed before any
            ' redistribution, so the thrust integrated later already includes them.
            With ST.MinPressureOpts
                .SetMinActivePressures(MyW, MyN, MySide, ST, DS, Windex, -1)
                .SetSpringMinR(MyW, MyN, MySide, ST, DS, Windex)
            End With

            ' Only wall type 0 takes the soldier pile rules; every other value, including
            ' unexpected ones, takes the sheet pile rules.
            Select Case DS.GetWallSection(Windex, P3).WallType
                Case 0
                    Call Analyze_SoldierPileWall(MyW, Windex, MySide, MyN, DS, ST, tempECHO, UseSingleAlpha, AlphaSurDR, MyXML, Soils)
                Case Else
                    Call Analyze_SheetPileWall(MyW, Windex, MySide, MyN, DS, ST, tempECHO, UseSingleAlpha, AlphaSurDR, MyXML, Soils)
            End Select
        End Sub

#Region "Soldier_Pile"

        ''' <summary>
        ''' Builds the apparent diagram first and then lets the count-specific routine reshape it.
        ''' The redistributing routines therefore integrate the apparent diagram produced here, not
        ''' the raw active pressures.
        ''' </summary>
        Public Sub Analyze_SoldierPileWall(ByRef MyW As WallResults, ByRef Windex As Integer, ByRef MySide As Integer, ByRef MyN As Integer, ByRef DS As DesignSection,
                           ByRef ST As Stage, ByRef tempECHO As String, ByRef UseSingleAlpha As Boolean, ByRef AlphaSurDR As Double, ByRef MyXML As MyXML_Result,
                           ByRef Soils As List(Of Soil))

            ' The support list is fetched once and shared with both the apparent-pressure step and
            ' the count-based routine.
            Dim MySupports As New List(Of Integer) : MySupports = DS.ListOfSupportsAtWall(Windex, MyN, True, True)
            Dim nMyS As Integer = MySupports.Count

            ' With no supports, no apparent diagram is built and the Select below does nothing, so
            ' the wall keeps the pressures set in Analyze.
            If nMyS > 0 Then
                If ST.Drive_AdaptiveApparent_PressureMethod = 3 Then
                    Call SetApparentBetweenKaKo(MyW, Windex, MySide, MyN, DS, ST, tempECHO, UseSingleAlpha, AlphaSurDR, MyXML)
                Else
                    Call Drive_Peck(MyN, MyW, MySide, ST.mClay, ST.Use50PerCentLimitStiffProfiles, tempECHO, " ", _
                                    UseSingleAlpha, AlphaSurDR, MyXML, Soils, DS.ProjectInfo, ST.FHWA_PECK_SOFT_CLAY_METHOD)
                End If
            End If

            ' Three and four supports share one routine. Five or more supports use a routine that
            ' takes the second-to-last support as the lower ramp anchor.
            Select Case nMyS
                Case 1
                    Call SoldierPile_SingleSupport(MySupports, MyN, MyW, MySide, Windex, DS, ST)
                Case 2
                    Call SoldierPile_TwoSupports(MySupports, MyN, MyW, MySide, Windex, DS, ST)
                Case 3, 4
                    Call SoldierPile_ThreeFourSupports(MySupports, MyN, MyW, MySide, Windex, DS, ST)
                Case 0

                Case Else
                    Call SoldierPile_FiveOrMoreSupports(MySupports, MyN, MyW, MySide, Windex, DS, ST)
            End Select

        End Sub
        ''' <summary>
        ''' K is the depth of the first support below the surface, divided by the excavation height
        ''' H. Example: surface 10, excavation 0 and support at 8.5 give K = 0.15, which selects the
        ''' 0.2H routine. If H is zero, the Double division yields Infinity or NaN rather than
        ''' raising an error.
        ''' </summary>
        Public Sub SoldierPile_SingleSupport(ByRef LSUP As List(Of Integer), ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef Windex As Integer, ByRef DS As DesignSection, ByRef ST As Stage)
            Dim Zexc As Double = DS.GetExcavationLevel(Windex, MyN)
            Dim iExc As Integer = Find_iAtEL(MyW, Zexc)
            Dim i1 As Integer = Find_iSur(MyW, ST)
            Dim EL1 As Double = MyW.RES.EL(i1) : Dim H As Double = EL1 - Zexc
            Dim K As Double = (EL1 - DS.Supports(LSUP(0)).Z) / H

            Dim iSP As Integer = Find_iAtEL(MyW, DS.Supports(LSUP(0)).Z)

            ' K at or below 0.1, including a support above the surface (negative K), leaves the
            ' diagram as it is.
            If K <= 0.1 Then
            ElseIf K > 0.1 And K <= 0.2 Then
                Call SoldierPile_SingleSupportWithin02H(MyW, MyN, i1, iExc, MySide)
            ElseIf K > 0.2 And K <= 0.3 Then
                Call SoldierPile_SingleSupportWithin03H(MyW, MyN, i1, iExc, MySide)
            Else
                Call SoldierPile_SingleSupportGreater03H(MyW, MyN, iSP, i1, iExc, MySide)
            End If
        End Sub
        ''' <summary>
        ''' Splits the height between the surface and the excavation at its midpoint. The two halves
        ''' are equal, so under a uniform pressure the total is kept: 0.5·1.2 + 0.5·0.8 = 1.
        ''' Example: 20 over 10 becomes 24 on the upper half and 16 on the lower, and the total
        ''' stays 200.
        ''' </summary>
        Public Sub SoldierPile_SingleSupportWithin02H(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef i1 As Integer, ByRef iExc As Integer, ByRef MySide As Integer)


            'do the top part by multiplying the R values by a factor 1.2
            Dim ELSUR As Double = MyW.RES.EL(i1)
            Dim EXCavation_level As Double = MyW.RES.EL(iExc)
            Dim h As Double = ELSUR - EXCavation_level

            ' The midpoint is snapped to the nearest node index. That node ends the first scaled
            ' range and starts the second, so no spring entry is scaled twice.
            Dim iEL As Integer = Find_iAtEL(MyW, ELSUR - 0.5 * h)
            Dim LF As Double = 1.2
            Call MultiplyWallSpringR(LF, MyW, i1, iEL, MySide, MyN)

            'do the lower half by using a factor of 0.8
            LF = 0.8
            Call MultiplyWallSpringR(LF, MyW, iEL, iExc, MySide, MyN)
        End Sub
        ''' <summary>
        ''' Same midpoint split as the 0.2H routine, with factors whose average is still one:
        ''' 0.5·4/3 + 0.5·2/3 = 1.
        ''' </summary>
        Public Sub SoldierPile_SingleSupportWithin03H(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef i1 As Integer, ByRef iExc As Integer, ByRef MySide As Integer)
            'do the top part by multiplying the R values by a factor 4/3
            Dim ELSUR As Double = MyW.RES.EL(i1)
            Dim EXCavation_level As Double = MyW.RES.EL(iExc)
            Dim h As Double = ELSUR - EXCavation_level

            Dim iEL As Integer = Find_iAtEL(MyW, ELSUR - 0.5 * h)
            Dim LF As Double = 4 / 3
            Call MultiplyWallSpringR(LF, MyW, i1, iEL, MySide, MyN)

            'do the lower half by using a factor of 2/3
            LF = 2 / 3
            Call MultiplyWallSpringR(LF, MyW, iEL, iExc, MySide, MyN)
        End Sub
        ''' <summary>
        ''' Replaces the diagram by a trapezoid whose ramps meet at the single support. A is taken
        ''' above the support and B below it; when the support lies between the surface and the
        ''' excavation, A + B = H.
        ''' </summary>
        Public Sub SoldierPile_SingleSupportGreater03H(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef iSP As Integer, ByRef i1 As Integer, ByRef iExc As Integer, ByRef MySide As Integer)
            ' F is the area under the current R values from index 0 down to the excavation index,
            ' so it includes whatever Drive_Peck or SetApparentBetweenKaKo just placed.
            Dim F As Double = Integrate_PressuresR(MyW, MyN, 0, iExc, MySide)

            Dim EL1 As Double = MyW.RES.EL(i1) : Dim EXC As Double = MyW.RES.EL(iExc)
            Dim H As Double = EL1 - EXC
            ' This is the general trapezoid formula 2F/(2H − A − B) reduced by A + B = H. Example:
            ' F = 100 and H = 10 give Q = 20, and a triangle of height 10 and peak 20 has area
            ' 100.
            Dim Q As Double = 2 * F / H
            Dim A As Double = EL1 - MyW.RES.EL(iSP)
            Dim B As Double = MyW.RES.EL(iSP) - EXC
            Call Drive_PlaceTrapezoidalPressures(MyN, MySide, MyW, i1, iExc, H, A, B, Q)
        End Sub


        ''' <summary>
        ''' Chooses between scaling factors and a trapezoid by where the two supports sit relative
        ''' to the surface and the excavation height H.
        ''' </summary>
        Public Sub SoldierPile_TwoSupports(ByRef LSUP As List(Of Integer), ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef Windex As Integer, ByRef DS As DesignSection, ByRef ST As Stage)
            Dim Zexc As Double = DS.GetExcavationLevel(Windex, MyN)
            Dim iExc As Integer = Find_iAtEL(MyW, Zexc)
            Dim i1 As Integer = Find_iSur(MyW, ST)
            Dim EL1 As Double = MyW.RES.EL(i1) : Dim H As Double = EL1 - Zexc

            Dim iSP1 As Integer = Find_iAtEL(MyW, DS.Supports(LSUP(0)).Z)
            Dim iSP2 As Integer = Find_iAtEL(MyW, DS.Supports(LSUP(1)).Z)

            ' limPul caps the top support's distance below the surface. It is 1.2 unless
            ' UnitSystem is 1, in which case it is 4.
            Dim limPul As Double = 1.2
            If DS.ProjectInfo.UnitSystem = 1 Then limPul = 4 '4m or 12 feet
            Dim Z_T As Double = DS.Supports(LSUP(0)).Z
            Dim Z_B As Double = DS.Supports(LSUP(1)).Z
            ' KTOP and KB are the depths of the upper and lower supports as fractions of H.
            ' Example: surface 10, excavation 0 and supports at 9.5 and 6 give KTOP = 0.05, a top
            ' distance of 0.5 and KB = 0.4, which selects the factor branch.
            Dim KTOP As Double = (EL1 - Z_T) / H : Dim KB As Double = (EL1 - Z_B) / H
            Dim TPul As Double = EL1 - Z_T

            ' Indices grow with depth, so Math.Max starts the scaling at the top support or at the
            ' surface, whichever is lower.
            If KTOP <= 0.1 And TPul <= limPul And KB <= 0.5 And KB > 0 Then
                Call SoldierPile_TwoSupports_1Top_2UpperHalf(MyW, MyN, Math.Max(iSP1, i1), iSP2, iExc, MySide)
            ElseIf iSP1 <> i1 Then
                Call SoldierPile_TwoSupports_2ndCloseToMiddleHalf(MyW, MyN, i1, iSP1, iSP2, iExc, MySide)
            End If
        End Sub
        ''' <summary>
        ''' The two scaled ranges share iSP2 as their boundary. They are generally unequal in
        ''' height, so the total is kept only when that support is at mid-height. Example: a uniform
        ''' p with supports at 10 and 6 and excavation at 0 gives 5.33p + 4p instead of 10p.
        ''' </summary>
        Public Sub SoldierPile_TwoSupports_1Top_2UpperHalf(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef iSP1 As Integer, ByRef iSP2 As Integer, ByRef iEXC As Integer, ByRef MySide As Integer)
            'from top to second support must be increased by 1.33
            'from second support to half must be reduced by 0.66

            Dim ELSP As Double = MyW.RES.EL(iSP1)
            Dim ELexc As Double = MyW.RES.EL(iEXC)

            Dim LF As Double = 4 / 3

            Call MultiplyWallSpringR(LF, MyW, iSP1, iSP2, MySide, MyN)
            LF = 2 / 3
            Call MultiplyWallSpringR(LF, MyW, iSP2, iEXC, MySide, MyN)
        End Sub
        ''' <summary>
        ''' Lays F back as a trapezoid that rises from the surface to the top support, stays flat
        ''' between the supports and falls from the lower support to the excavation.
        ''' </summary>
        Public Sub SoldierPile_TwoSupports_2ndCloseToMiddleHalf(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef i1 As Integer, ByRef iSP1 As Integer, ByRef iSP2 As Integer, ByRef iEXC As Integer, ByRef MySide As Integer)

            Dim F As Double = Integrate_PressuresR(MyW, MyN, 0, iEXC, MySide)

            Dim EL1 As Double = MyW.RES.EL(i1)
            Dim EXC As Double = MyW.RES.EL(iEXC)
            Dim H As Double = EL1 - EXC
            Dim A As Double = EL1 - MyW.RES.EL(iSP1)
            Dim B As Double = MyW.RES.EL(iSP2) - EXC
            ' The trapezoid area is Q·(H − A/2 − B/2), so Q makes the area equal F. Example: F =
            ' 100, H = 10, A = 2 and B = 3 give Q = 200/15 ≈ 13.33, and 13.33·7.5 = 100.
            Dim Q As Double = 2 * F / (2 * H - A - B)

            Call Drive_PlaceTrapezoidalPressures(MyN, MySide, MyW, i1, iEXC, H, A, B, Q)
        End Sub

        ''' <summary>
        ''' The search skips LSUP(0) and takes the next listed support below the surface as the top
        ''' anchor. If none is found, the diagram is left unchanged.
        ''' </summary>
        Public Sub SoldierPile_ThreeFourSupports(ByRef LSUP As List(Of Integer), ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef Windex As Integer, ByRef DS As DesignSection, ByRef ST As Stage)
            Dim Zexc As Double = DS.GetExcavationLevel(Windex, MyN)
            Dim iExc As Integer = Find_iAtEL(MyW, Zexc)
            Dim i1 As Integer = Find_iSur(MyW, ST)
            Dim EL1 As Double = MyW.RES.EL(i1) '

            Dim Lim As Double = 1.2
            If DS.ProjectInfo.UnitSystem = 1 Then Lim = 4 '4m or 12 feet
            ' iTOP holds a support number taken from LSUP, not a list position. For that reason it
            ' indexes DS.Supports directly further down.
            Dim iTOP As Integer = -1
            For i As Integer = 1 To LSUP.Count - 1
                If DS.Supports(LSUP(i)).Z < EL1 Then
                    iTOP = LSUP(i) : Exit For
                End If
            Next
            If iTOP >= 0 Then
                ' For both three and four supports, the lower ramp anchor is the last support in
                ' the list.
                Dim ibot As Integer = LSUP.Count - 1 : If LSUP.Count = 4 Then ibot = 3
                Dim Z_B As Double = DS.Supports(LSUP(ibot)).Z
                Dim iSP1 As Integer = Find_iAtEL(MyW, DS.Supports(iTOP).Z)
                Dim iSP2 As Integer = Find_iAtEL(MyW, Z_B)
                Call SoldierPile_MultipleSupports(MyW, MyN, i1, iSP1, iSP2, iExc, MySide)
            End If

        End Sub

        ''' <summary>
        ''' Uses the same top-anchor search as the three-or-four case, but the lower anchor differs.
        ''' </summary>
        Public Sub SoldierPile_FiveOrMoreSupports(ByRef LSUP As List(Of Integer), ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef Windex As Integer, ByRef DS As DesignSection, ByRef ST As Stage)
            Dim Zexc As Double = DS.GetExcavationLevel(Windex, MyN)
            Dim iExc As Integer = Find_iAtEL(MyW, Zexc)
            Dim i1 As Integer = Find_iSur(MyW, ST)
            Dim EL1 As Double = MyW.RES.EL(i1) '

            Dim Lim As Double = 1.2
            If DS.ProjectInfo.UnitSystem = 1 Then Lim = 4 '4m or 12 feet

            Dim iTOP As Integer = -1
            For i As Integer = 1 To LSUP.Count - 1
                If DS.Supports(LSUP(i)).Z < EL1 Then
                    iTOP = LSUP(i) : Exit For
                End If
            Next
            If iTOP >= 0 Then
                ' With five or more supports, the second-to-last support anchors the lower ramp
                ' instead of the last one.
                Dim ibot As Integer = LSUP.Count - 2

                Dim Z_B As Double = DS.Supports(LSUP(ibot)).Z
                Dim iSP1 As Integer = Find_iAtEL(MyW, DS.Supports(iTOP).Z)
                Dim iSP2 As Integer = Find_iAtEL(MyW, Z_B)
                Call SoldierPile_MultipleSupports(MyW, MyN, i1, iSP1, iSP2, iExc, MySide)
            End If

        End Sub
        ''' <summary>
        ''' Shared trapezoid placement for three or more supports: iSP_2 ends the upper ramp and
        ''' iSPTB starts the lower ramp.
        ''' </summary>
        Public Sub SoldierPile_MultipleSupports(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef i1 As Integer, ByRef iSP_2 As Integer, ByRef iSPTB As Integer _
                                                , ByRef iEXC As Integer, ByRef MySide As Integer)
            Dim F As Double = Integrate_PressuresR(MyW, MyN, 0, iEXC, MySide)

            Dim EL1 As Double = MyW.RES.EL(i1)
            Dim EXC As Double = MyW.RES.EL(iEXC)
            Dim H As Double = EL1 - EXC
            Dim A As Double = EL1 - MyW.RES.EL(iSP_2)
            Dim B As Double = MyW.RES.EL(iSPTB) - EXC
            ' Same area balance as the two-support trapezoid: Q·(H − A/2 − B/2) = F.
            Dim Q As Double = 2 * F / (2 * H - A - B)

            Call Drive_PlaceTrapezoidalPressures(MyN, MySide, MyW, i1, iEXC, H, A, B, Q)

        End Sub
#End Region

#Region "Sheet_Pile"

        ''' <summary>
        ''' Follows the same apparent-diagram-then-redistribute order as the soldier pile branch,
        ''' but uses different factors and envelope shapes.
        ''' </summary>
        Public Sub Analyze_SheetPileWall(ByRef MyW As WallResults, ByRef Windex As Integer, ByRef MySide As Integer, ByRef MyN As Integer, ByRef DS As DesignSection,
                           ByRef ST As Stage, ByRef tempECHO As String, ByRef UseSingleAlpha As Boolean, ByRef AlphaSurDR As Double, ByRef MyXML As MyXML_Result,
                           ByRef Soils As List(Of Soil))

            Dim MySupports As New List(Of Integer) : MySupports = DS.ListOfSupportsAtWall(Windex, MyN, True, True)
            Dim nMyS As Integer = MySupports.Count

            ' With no supports, the wall keeps the pressures set in Analyze.
            If nMyS > 0 Then
                If ST.Drive_AdaptiveApparent_PressureMethod = 3 Then
                    Call SetApparentBetweenKaKo(MyW, Windex, MySide, MyN, DS, ST, tempECHO, UseSingleAlpha, AlphaSurDR, MyXML)
                Else
                    Call Drive_Peck(MyN, MyW, MySide, ST.mClay, ST.Use50PerCentLimitStiffProfiles, tempECHO, " ", _
                                    UseSingleAlpha, AlphaSurDR, MyXML, Soils, DS.ProjectInfo, ST.FHWA_PECK_SOFT_CLAY_METHOD)
                End If
            End If


            ' Three and four supports share a routine that anchors its lower ramp at the third
            ' support.
            Select Case nMyS
                Case 1
                    Call SheetPile_SingleSupport(MySupports, MyN, MyW, MySide, Windex, DS, ST)
                Case 2
                    Call SheetPile_TwoSupports(MySupports, MyN, MyW, MySide, Windex, DS, ST)
                Case 3, 4
                    Call SheetPile_ThreeFourSupports(MySupports, MyN, MyW, MySide, Windex, DS, ST)
                Case 0

                Case Else
                    Call SheetPile_FiveOrMoreSupports(MySupports, MyN, MyW, MySide, Windex, DS, ST)
            End Select
        End Sub
        ''' <summary>
        ''' Uses the same K = support depth / H classification as the soldier pile case, with the
        ''' same 0.1, 0.2 and 0.3 limits.
        ''' </summary>
        Public Sub SheetPile_SingleSupport(ByRef LSUP As List(Of Integer), ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef Windex As Integer, ByRef DS As DesignSection, ByRef ST As Stage)
            Dim Zexc As Double = DS.GetExcavationLevel(Windex, MyN)
            Dim iExc As Integer = Find_iAtEL(MyW, Zexc)
            Dim i1 As Integer = Find_iSur(MyW, ST)
            Dim EL1 As Double = MyW.RES.EL(i1) : Dim H As Double = EL1 - Zexc
            ' Example: surface 10, excavation 0 and a support at 7.5 give K = 0.25, which selects
            ' the 0.3H routine.
            Dim K As Double = (EL1 - DS.Supports(LSUP(0)).Z) / H

            Dim iSP As Integer = Find_iAtEL(MyW, DS.Supports(LSUP(0)).Z)

            If K <= 0.1 Then
            ElseIf K > 0.1 And K <= 0.2 Then
                Call SheetPile_SingleSupportWithin02H(MyW, MyN, i1, iExc, MySide)
            ElseIf K > 0.2 And K <= 0.3 Then
                Call SheetPile_SingleSupportWithin03H(MyW, MyN, i1, iExc, MySide)
            Else
                Call SheetPile_SingleSupportGreater03H(MyW, MyN, iSP, i1, iExc, MySide)
            End If
        End Sub
        ''' <summary>
        ''' Uses a midpoint split like the soldier pile version, but with milder factors that still
        ''' average one: 0.5·1.11 + 0.5·0.89 = 1.
        ''' </summary>
        Public Sub SheetPile_SingleSupportWithin02H(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef i1 As Integer, ByRef iExc As Integer, ByRef MySide As Integer)


            'do the top part by multiplying the R values by a factor 1.11
            Dim ELSUR As Double = MyW.RES.EL(i1)
            Dim EXCavation_level As Double = MyW.RES.EL(iExc)
            Dim h As Double = ELSUR - EXCavation_level

            Dim iEL As Integer = Find_iAtEL(MyW, ELSUR - 0.5 * h)
            ' Under a uniform pressure p the upper half carries 1.11p and the lower half 0.89p, so
            ' the total is kept.
            Dim LF As Double = 1.11
            Call MultiplyWallSpringR(LF, MyW, i1, iEL, MySide, MyN)

            'do the lower half by using a factor of 0.89
            LF = 0.89
            Call MultiplyWallSpringR(LF, MyW, iEL, iExc, MySide, MyN)
        End Sub
        ''' <summary>
        ''' Same midpoint split; the upper half is raised and the lower half reduced by the same
        ''' amount, so the average factor stays one.
        ''' </summary>
        Public Sub SheetPile_SingleSupportWithin03H(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef i1 As Integer, ByRef iExc As Integer, ByRef MySide As Integer)
            'do the top part by multiplying the R values by a factor 1.2
            Dim ELSUR As Double = MyW.RES.EL(i1)
            Dim EXCavation_level As Double = MyW.RES.EL(iExc)
            Dim h As Double = ELSUR - EXCavation_level

            Dim iEL As Integer = Find_iAtEL(MyW, ELSUR - 0.5 * h)
            Dim LF As Double = 1.2
            Call MultiplyWallSpringR(LF, MyW, i1, iEL, MySide, MyN)

            'do the lower half by using a factor of 0.8
            LF = 0.8
            Call MultiplyWallSpringR(LF, MyW, iEL, iExc, MySide, MyN)
        End Sub
        ''' <summary>
        ''' Builds a three-point envelope: zero at the surface, Q at the support and Q/2 at the
        ''' excavation.
        ''' </summary>
        Public Sub SheetPile_SingleSupportGreater03H(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef iSP As Integer, ByRef i1 As Integer, ByRef iExc As Integer, ByRef MySide As Integer)
            Dim F As Double = Integrate_PressuresR(MyW, MyN, 0, iExc, MySide)

            Dim EL1 As Double = MyW.RES.EL(i1) : Dim EXC As Double = MyW.RES.EL(iExc)
            Dim H As Double = EL1 - EXC
            Dim A As Double = EL1 - MyW.RES.EL(iSP)
            ' B is taken as H − A here, not measured from the support elevation to the excavation.
            Dim B As Double = H - A

            ' With linear segments, the envelope area is Q·A/2 + B·(Q + Q/2)/2 = Q·(A/2 + 3B/4).
            ' Example: A = 3, B = 7 and F = 100 give Q = 100/6.75 ≈ 14.81, and the excavation
            ' value is about 7.41.
            Dim Q As Double = (F) / (1 / 2 * A + 3 / 4 * B)

            ' Points 0 to 2 are written straight into PT after the resize. The other envelopes in
            ' this branch use SetPoint instead.
            Dim CPres_GR03 As CustomPressureEnvelope = New CustomPressureEnvelope : CPres_GR03.Resize(2)
            CPres_GR03.PT(0) = New Dpoint With {.Y = EL1, .X = 0}
            CPres_GR03.PT(1) = New Dpoint With {.Y = MyW.RES.EL(iSP), .X = Q}
            CPres_GR03.PT(2) = New Dpoint With {.Y = EXC, .X = 0.5 * Q}
            Call CustomPressure_ApplyToWall(MyN, MySide, MyW, CPres_GR03, i1, iExc)
        End Sub


        ''' <summary>
        ''' Adds a third outcome compared with the soldier pile version: deep supports get a diagram
        ''' that stays at full pressure down to the excavation.
        ''' </summary>
        Public Sub SheetPile_TwoSupports(ByRef LSUP As List(Of Integer), ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef Windex As Integer, ByRef DS As DesignSection, ByRef ST As Stage)
            Dim Zexc As Double = DS.GetExcavationLevel(Windex, MyN)
            Dim iExc As Integer = Find_iAtEL(MyW, Zexc)
            Dim i1 As Integer = Find_iSur(MyW, ST)
            Dim EL1 As Double = MyW.RES.EL(i1) : Dim H As Double = EL1 - Zexc

            Dim iSP1 As Integer = Find_iAtEL(MyW, DS.Supports(LSUP(0)).Z)
            Dim iSP2 As Integer = Find_iAtEL(MyW, DS.Supports(LSUP(1)).Z)

            Dim limPul As Double = 1.2
            If DS.ProjectInfo.UnitSystem = 1 Then limPul = 4 '4m or 12 feet
            Dim Z_T As Double = DS.Supports(LSUP(0)).Z
            Dim Z_B As Double = DS.Supports(LSUP(1)).Z
            Dim KTOP As Double = (EL1 - Z_T) / H : Dim KB As Double = (EL1 - Z_B) / H
            Dim TPul As Double = EL1 - Z_T

            ' The factor branch uses the same test as the soldier pile case.
            If KTOP <= 0.1 And TPul <= limPul And KB <= 0.5 And KB > 0 Then
                Call SheetPile_TwoSupports_1Top_2UpperHalf(MyW, MyN, Math.Max(iSP1, i1), iSP2, iExc, MySide)
            ElseIf iSP1 <> i1 Then
                ' Example: H = 10, top support 2 below the surface and lower support 5.5 below it
                ' give KTOP = 0.2 and KB = 0.55, which selects the four-point envelope. A lower
                ' support 7 below the surface would select the low-supports diagram instead.
                If KB <= 0.6 And KTOP <= 0.3 Then
                    Call SheetPile_TwoSupports_2ndCloseToMiddleHalf(MyW, MyN, i1, iSP1, iSP2, iExc, MySide)
                Else
                    Call SheetPile_TwoSupports_LowSupports(MyW, MyN, i1, iSP1, iSP2, iExc, MySide)
                End If
            End If
        End Sub
        ''' <summary>
        ''' The two ranges meet at iSP2, so no entry there is scaled twice. The total is kept only
        ''' when that support lies at mid-height.
        ''' </summary>
        Public Sub SheetPile_TwoSupports_1Top_2UpperHalf(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef iSP1 As Integer, ByRef iSP2 As Integer, ByRef iEXC As Integer, ByRef MySide As Integer)
            'from top to second support must be increased by 1.2
            'from second support to half must be reduced by 0.8

            Dim ELSP As Double = MyW.RES.EL(iSP1)
            Dim ELexc As Double = MyW.RES.EL(iEXC)

            Dim LF As Double = 6 / 5

            Call MultiplyWallSpringR(LF, MyW, iSP1, iSP2, MySide, MyN)
            LF = 4 / 5
            Call MultiplyWallSpringR(LF, MyW, iSP2, iEXC, MySide, MyN)
        End Sub
        ''' <summary>
        ''' Four-point envelope: zero at the surface, Q at the top support, Q at the lower support
        ''' and Q/2 at the excavation.
        ''' </summary>
        Public Sub SheetPile_TwoSupports_2ndCloseToMiddleHalf(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef i1 As Integer, ByRef iSP1 As Integer, ByRef iSP2 As Integer, ByRef iEXC As Integer, ByRef MySide As Integer)

            Dim F As Double = Integrate_PressuresR(MyW, MyN, 0, iEXC, MySide)

            Dim EL1 As Double = MyW.RES.EL(i1)
            Dim EXC As Double = MyW.RES.EL(iEXC)
            Dim H As Double = EL1 - EXC

            Dim B As Double = EL1 - MyW.RES.EL(iSP1)
            Dim C As Double = MyW.RES.EL(iSP1) - MyW.RES.EL(iSP2)
            Dim D As Double = MyW.RES.EL(iSP2) - EXC
            ' Area = Q·B/2 + Q·C + Q·3D/4. Example: B = 2, C = 4, D = 4 and F = 100 give a
            ' denominator of 1 + 4 + 3 = 8, so Q = 12.5 and the excavation value is 6.25.
            Dim Q As Double = (F) / (1 / 2 * B + 1 * C + 3 / 4 * D)

            Dim CPres_Seism As New CustomPressureEnvelope
            CPres_Seism.Resize(3)
            CPres_Seism.SetPoint(0, EL1, 0)
            CPres_Seism.SetPoint(1, MyW.RES.EL(iSP1), Q)
            CPres_Seism.SetPoint(2, MyW.RES.EL(iSP2), Q)
            CPres_Seism.SetPoint(3, EXC, 0.5 * Q)

            Call CustomPressure_ApplyToWall(MyN, MySide, MyW, CPres_Seism, i1, iEXC)
        End Sub
        ''' <summary>
        ''' Three-point envelope that rises from zero at the surface to Q at the top support and
        ''' then holds Q down to the excavation.
        ''' </summary>
        Public Sub SheetPile_TwoSupports_LowSupports(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef i1 As Integer, ByRef iSP1 As Integer, ByRef iSP2 As Integer, ByRef iEXC As Integer, ByRef MySide As Integer)

            Dim F As Double = Integrate_PressuresR(MyW, MyN, 0, iEXC, MySide)

            Dim EL1 As Double = MyW.RES.EL(i1)
            Dim EXC As Double = MyW.RES.EL(iEXC)
            Dim H As Double = EL1 - EXC
            Dim B As Double = EL1 - MyW.RES.EL(iSP1)
            Dim C As Double = MyW.RES.EL(iSP1) - MyW.RES.EL(iSP2)
            Dim D As Double = MyW.RES.EL(iSP2) - EXC
            ' Area = Q·B/2 + Q·(H − B) = Q·(2H − B)/2. Example: H = 10, B = 4 and F = 100 give Q =
            ' 100/8 = 12.5.
            Dim Q As Double = (F) / (1 / 2 * (2 * H - B))

            Dim CPres_Seism As New CustomPressureEnvelope
            CPres_Seism.Resize(2)
            CPres_Seism.SetPoint(0, EL1, 0)
            CPres_Seism.SetPoint(1, MyW.RES.EL(iSP1), Q)
            CPres_Seism.SetPoint(2, EXC, Q)
            Call CustomPressure_ApplyToWall(MyN, MySide, MyW, CPres_Seism, i1, iEXC)

        End Sub
        ''' <summary>
        ''' Same top-anchor search as the soldier pile version. iTOP again holds a support number,
        ''' and an empty result leaves the diagram unchanged.
        ''' </summary>
        Public Sub SheetPile_ThreeFourSupports(ByRef LSUP As List(Of Integer), ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef Windex As Integer, ByRef DS As DesignSection, ByRef ST As Stage)
            Dim Zexc As Double = DS.GetExcavationLevel(Windex, MyN)
            Dim iExc As Integer = Find_iAtEL(MyW, Zexc)
            Dim i1 As Integer = Find_iSur(MyW, ST)
            Dim EL1 As Double = MyW.RES.EL(i1) '

            Dim Lim As Double = 1.2
            If DS.ProjectInfo.UnitSystem = 1 Then Lim = 4 '4m or 12 feet
            Dim iTOP As Integer = -1
            For i As Integer = 1 To LSUP.Count - 1
                If DS.Supports(LSUP(i)).Z < EL1 Then
                    iTOP = LSUP(i) : Exit For
                End If
            Next
            If iTOP >= 0 Then
                ' For both three and four supports the lower anchor is LSUP(2), the third listed
                ' support. The soldier pile version uses the last support for four.
                Dim ibot As Integer = LSUP.Count - 1 : If LSUP.Count = 4 Then ibot = 2

                Dim Z_B As Double = DS.Supports(LSUP(ibot)).Z
                Dim iSP1 As Integer = Find_iAtEL(MyW, DS.Supports(iTOP).Z)
                Dim iSP2 As Integer = Find_iAtEL(MyW, Z_B)
                Call SheetPile_MultipleSupports(MyW, MyN, i1, iSP1, iSP2, iExc, MySide)
            End If

        End Sub

        ''' <summary>
        ''' Top anchor is found as in the three-or-four case; the lower anchor is the second-to-last
        ''' listed support.
        ''' </summary>
        Public Sub SheetPile_FiveOrMoreSupports(ByRef LSUP As List(Of Integer), ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef Windex As Integer, ByRef DS As DesignSection, ByRef ST As Stage)
            Dim Zexc As Double = DS.GetExcavationLevel(Windex, MyN)
            Dim iExc As Integer = Find_iAtEL(MyW, Zexc)
            Dim i1 As Integer = Find_iSur(MyW, ST)
            Dim EL1 As Double = MyW.RES.EL(i1) '

            Dim Lim As Double = 1.2
            If DS.ProjectInfo.UnitSystem = 1 Then Lim = 4 '4m or 12 feet
            Dim iTOP As Integer = -1
            For i As Integer = 1 To LSUP.Count - 1
                If DS.Supports(LSUP(i)).Z < EL1 Then
                    iTOP = LSUP(i) : Exit For
                End If
            Next
            If iTOP >= 0 Then
                ' Example: with six supports, LSUP(4) anchors the lower ramp.
                Dim ibot As Integer = LSUP.Count - 2
                Dim Z_B As Double = DS.Supports(LSUP(ibot)).Z
                Dim iSP1 As Integer = Find_iAtEL(MyW, DS.Supports(iTOP).Z)
                Dim iSP2 As Integer = Find_iAtEL(MyW, Z_B)
                Call SheetPile_MultipleSupports(MyW, MyN, i1, iSP1, iSP2, iExc, MySide)
            End If

        End Sub
        ''' <summary>
        ''' Four-point envelope between the surface and the excavation, with flat value Q between
        ''' the two anchor supports.
        ''' </summary>
        Public Sub SheetPile_MultipleSupports(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef i1 As Integer, ByRef iSP_2 As Integer, ByRef iSPTB As Integer _
                                                , ByRef iEXC As Integer, ByRef MySide As Integer)
            Dim F As Double = Integrate_PressuresR(MyW, MyN, 0, iEXC, MySide)

            Dim EL1 As Double = MyW.RES.EL(i1)
            Dim EXC As Double = MyW.RES.EL(iEXC)
            Dim H As Double = EL1 - EXC
            Dim A As Double = EL1 - MyW.RES.EL(iSP_2)
            Dim B As Double = MyW.RES.EL(iSPTB) - EXC
            ' C is the flat part between the anchors. It is negative if iSPTB lies above iSP_2.
            Dim C As Double = H - A - B
            ' Area = Q·A/2 + Q·C + Q·3B/4. Example: A = 2, B = 3, C = 5 and F = 100 give Q =
            ' 100/8.25 ≈ 12.12.
            Dim Q As Double = (F) / (1 / 2 * A + C + 3 / 4 * B)
            Dim CPres_Seism As New CustomPressureEnvelope
            CPres_Seism.Resize(3)
            CPres_Seism.SetPoint(0, EL1, 0)
            CPres_Seism.SetPoint(1, MyW.RES.EL(iSP_2), Q)
            CPres_Seism.SetPoint(2, MyW.RES.EL(iSPTB), Q)
            CPres_Seism.SetPoint(3, EXC, 0.5 * Q)
            Call CustomPressure_ApplyToWall(MyN, MySide, MyW, CPres_Seism, i1, iEXC)

        End Sub
#End Region

        Public Sub MultiplyWallSpringR(ByRef LF As Double, ByRef MyW As WallResults, ByRef i1 As Integer, ByRef i2 As Integer, ByRef MySide As Integer, ByRef MyN As Integer)
            ' Side zero or negative uses the left spring arrays; any positive side uses the right
            ' ones.
            If MySide <= 0 Then
                MyW.SpLJ(i1).R(MyN) *= LF
                For i As Integer = i1 + 1 To i2 - 1
                    MyW.SpLI(i).R(MyN) *= LF
                    MyW.SpLJ(i).R(MyN) *= LF
                Next

                ' When i2 is at or above i1, the loop is skipped but both end entries are still
                ' scaled once.
                MyW.SpLI(i2).R(MyN) *= LF
            Else
                MyW.SpRJ(i1).R(MyN) *= LF
                For i As Integer = i1 + 1 To i2 - 1
                    MyW.SpRI(i).R(MyN) *= LF
                    MyW.SpRJ(i).R(MyN) *= LF
                Next
                MyW.SpRI(i2).R(MyN) *= LF
            End If

        End Sub
        ''' <summary>
        ''' Builds the apparent diagram used with pressure method 3: the Ka–Ko thrust above the
        ''' excavation is integrated and laid back as one trapezoid. F and Q are also written to the
        ''' XML result.
        ''' </summary>
        Private Sub SetApparentBetweenKaKo(ByRef MyW As WallResults, ByRef Windex As Integer, ByRef MySide As Integer, ByRef MyN As Integer, ByRef DS As DesignSection,
                           ByRef ST As Stage, ByRef tempECHO As String, ByRef UseSingleAlpha As Boolean, ByRef AlphaSurDR As Double, ByRef MyXML As MyXML_Result)
            Dim F As Double, H As Double, TP As Double, BP As Double, Q As Double


            Dim iExc As Integer, iSUR As Integer
            Dim EL1 As Double, EXC As Double
            ' Fills EXC, EL1, H, iSUR and iExc through ByRef arguments. Everything below depends
            ' on them.
            Call SetExcavationLevelsAndIndexes(ST, MyW, EXC, EL1, H, MySide, iSUR, iExc)

            ' As in the other trapezoids of this class, the top ramp runs from the surface down to
            ' the highest support and the bottom ramp from the lowest support down to the
            ' excavation. Without a support between the two levels the diagram stays a rectangle.
            Dim ELsupTop As Double, ELsupBot As Double, nSP As Integer = -1
            ' nSP stays −1 when no support is found. TP and BP then keep their default of zero.
            Call GetTopBottomSupportElevations(DS.Supports, MyN, Windex, ELsupTop, ELsupBot, EXC, EL1, nSP)
            If nSP >= 0 Then
                TP = EL1 - ELsupTop
                BP = ELsupBot - EXC
            End If

            ' Integrates the R values that Drive_KaKo set in Analyze.
            F = Integrate_PressuresR(MyW, MyN, 0, iExc, MySide)

            MyXML.Add_SimpleEqual("Total thrust above excavation F", "h", _
                                  Math.Round(F, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF)

            ' With TP and BP both zero this gives F/H. Example: F = 100, H = 10, TP = 2 and BP = 3
            ' give Q = 200/15 ≈ 13.33.
            Q = 2 * F / (2 * H - BP - TP)

            ' The report rounds Q to three decimals. The unrounded Q is what is placed on the
            ' wall.
            MyXML.Add_FractionOneByTwo("Max. apparent pressure q", "max.app", "2 F", "h", "", "2H - H", "tr.Top", "", " + H", "tr.Bot", "", Math.Round(Q, 3), DS.ProjectInfo.UnitS)

            Call Drive_PlaceTrapezoidalPressures(MyN, MySide, MyW, iSUR, iExc, H, TP, BP, Q)
        End Sub

    End Class
End Module

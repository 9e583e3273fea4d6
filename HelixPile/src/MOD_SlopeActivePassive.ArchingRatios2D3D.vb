Option Strict Off
Option Explicit On

Imports System
Imports DeepEx.DrawArrow
Imports HelixPile.MOD_3D_Project
Imports MathNet.Numerics.Interpolation
Imports Microsoft.Office.Interop.Word
Imports Microsoft.VisualBasic.ApplicationServices
Imports DeepExCloud.LCmodel
Imports DeepEx2
Partial Module MOD_SlopeActivePassive
    Partial Public Class ActivePassivePressureCalculator
        ''' <summary>
        ''' ByRef parameters MyB, OptAllowTensionCrack and OptUseEQK are not read here. The boring
        ''' comes from P3.Borings(DS.BoringIndex), the earthquake flag from ST.EQ_Use, and True is
        ''' passed in the tension-crack position.
        ''' </summary>
        Public Sub DetermineArchingRatios(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef DR_SIDE As Integer, ByRef ST As Stage, ByRef DS As DesignSection, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef TXT_Up As TextBox, ByRef MyFRM As FormMainNew, ByRef OptAllowTensionCrack As Boolean, ByRef OptRefreshForm As Boolean, ByRef OptUseEQK As Boolean, CurrentSTPerformedB As Boolean, ByRef R2D As Ratios2D3Darching, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep, ByRef Windex As Integer)
            'calculate arching ratios from 2D Earth pressures from the main stage (the stage on which fragment is located) and 3D (entire) CFS
            Dim iTOP As Integer
            'list of sections to be processed
            iTOP = Find_iAtEL(MyW, ST.WallTopActive)
            ' Two separate calculators are used so the 2D and 3D runs cannot overwrite each
            ' other's results. CopyTo seeds both with this calculator's current settings before
            ' Is3D is switched.
            Dim actCFS2D As New ActivePassivePressureCalculator(DS.ProjectInfo)
            Dim actCFS3D As New ActivePassivePressureCalculator(DS.ProjectInfo)
            CopyTo(actCFS2D)
            CopyTo(actCFS3D)
            Dim Do2D As Boolean = True
            Dim Do3D As Boolean = True
            ' If the stage already computed its CFS, only the mode it lacks is run; ST.ActiveCFS
            ' is a 2D result or a 3D result, never both. Example: a computed 3D stage gives
            ' Do2D=True and Do3D=False.
            If CurrentSTPerformedB Then
                If ST.ActiveCFS.IsCalculated Then
                    If Not ST.ActiveCFS.Is3D Then Do2D = False
                    If ST.ActiveCFS.Is3D Then Do3D = False
                End If
            End If

            If Do2D Then 'cannot be used when CurrentSTPerformedB, that is when the Fragment is at the current stage, we cannot repeat the same calculations
                actCFS2D.Is3D = False
                actCFS2D.AnalyzeWallThrustsActive(MyN, MyW, DR_SIDE, ST, DS, P3.Borings(DS.BoringIndex), MySoils, TXT_Up, MyFRM, True, OptRefreshForm, ST.EQ_Use, False, MyScratch, OptRecordScratch, P3, Windex)
            End If
            If Do3D Then 'cannot be used when at full 3D not possible
                actCFS3D.Is3D = True
                ' For irregular sections, the 3D width comes from the excavation length. Other
                ' shapes keep the Width3D copied over by CopyTo.
                If DS.ShapeType = ExcavationSection.CrossSectionRegular.Irregular Then actCFS3D.Width3D = DS.ExcavationLength
                actCFS3D.AnalyzeWallThrustsActive(MyN, MyW, DR_SIDE, ST, DS, P3.Borings(DS.BoringIndex), MySoils, TXT_Up, MyFRM, True, OptRefreshForm, ST.EQ_Use, False, MyScratch, OptRecordScratch, P3, Windex)
            End If

            ' Exactly one of the three branches runs, because at least one flag stays True. The
            ' pair passed is always (2D source, 3D source), so the ratios come out as 3D over 2D.
            If Do2D And Not Do3D Then 'current stage section was 3D
                CalculateArchingRatios2D3D(actCFS2D, ST.ActiveCFS, DR_SIDE, ST, MyW, MyN, iTOP, DS, R2D.RATI, R2D.RATJ, R2D.EL)
            End If
            If Not Do2D And Do3D Then
                CalculateArchingRatios2D3D(ST.ActiveCFS, actCFS3D, DR_SIDE, ST, MyW, MyN, iTOP, DS, R2D.RATI, R2D.RATJ, R2D.EL)
            End If
            If Do2D And Do3D Then
                CalculateArchingRatios2D3D(actCFS2D, actCFS3D, DR_SIDE, ST, MyW, MyN, iTOP, DS, R2D.RATI, R2D.RATJ, R2D.EL)
            End If
            ' IsCalculated is set even if the ratio step below failed silently, in which case R2D
            ' may hold only the reset values.
            IsCalculated = True
        End Sub
        Private Sub CalculateArchingRatios2D3D(ByRef actCFS2D As ActivePassivePressureCalculator, ByRef actCFS3D As ActivePassivePressureCalculator, ByRef DR_SIDE As Integer, ByRef ST As Stage, ByRef MyW As MOD_WallResults.WallResults, ByRef MyN As Integer, ByRef iTOP As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef RATI() As Double, ByRef RATJ() As Double, ByRef RATEL() As Double)
            'input je 2D i 3D broj stage u kojima se nalazi, te Ra's WallResults
            Dim W2D, W3D As New WallResults
            ' Any exception is caught and discarded. If it happens after ResetRAT2D3D, RATI and
            ' RATJ keep the ratio 1 for every node not yet overwritten.
            Try
                ' Resizing from MyW makes the R2D arrays match the wall's node count and
                ' elevations before any ratio is written.
                ResetRAT2D3D(MyW, RATI, RATJ, RATEL)

                'copy W 2D and W 3D to 1
                CopyWallELandSpringsToStage(MyW, W2D, MyN, 0, DS)
                ' Pressures are computed at stage slot 0 of the scratch results, which is why
                ' stage MyN is copied into slot 0 first. The search adjustment must follow the
                ' setup, because it works on the Sa values the setup produced.
                actCFS2D.SetUpLateralSoilPressuresActive(0, W2D, DR_SIDE, ST)
                actCFS2D.AdjustPressuresOnWallActiveSearch(0, W2D, iTOP, DR_SIDE, True, ST, DS)


                CopyWallELandSpringsToStage(MyW, W3D, MyN, 0, DS)
                actCFS3D.SetUpLateralSoilPressuresActive(0, W3D, DR_SIDE, ST)
                actCFS3D.AdjustPressuresOnWallActiveSearch(0, W3D, iTOP, DR_SIDE, True, ST, DS)

                'W2D and W3D are ready
                SetRat2D3D_Ka(W2D, W3D, 0, 0, DR_SIDE, RATI, RATJ)

            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Copies node elevations plus stage MyN1's vertical stresses and the active flag, Fr and c
        ''' of all four spring sets into stage MyN2 of W2. Sa is not copied; the callers recompute
        ''' it afterwards. W2.Nd must not exceed W1's upper node index.
        ''' </summary>
        Private Sub CopyWallELandSpringsToStage(ByRef W1 As WallResults, ByRef W2 As WallResults, ByRef MyN1 As Integer, ByRef MyN2 As Integer, ByRef DS As DesignSection)
            Dim N_BAW As Integer
            N_BAW = W1.RES.EL.GetUpperBound(0)
            ' RedimWallResults is sized from W1's elevation count, and the EL array is then
            ' re-dimensioned to W2.Nd so the loop bound and the array agree.
            W2.RedimWallResults(MyN2, N_BAW)
            ReDim W2.RES.EL(0 To W2.Nd)
            For I = 0 To W2.Nd
                W2.RES.EL(I) = W1.RES.EL(I)
                W2.SvL(I, MyN2) = W1.SvL(I, MyN1)
                W2.SvR(I, MyN2) = W1.SvR(I, MyN1)
                W2.SpLI(I).IsActive(MyN2) = W1.SpLI(I).IsActive(MyN1)
                W2.SpLJ(I).IsActive(MyN2) = W1.SpLJ(I).IsActive(MyN1)
                W2.SpRI(I).IsActive(MyN2) = W1.SpRI(I).IsActive(MyN1)
                W2.SpRJ(I).IsActive(MyN2) = W1.SpRJ(I).IsActive(MyN1)
                W2.SpLI(I).Fr(MyN2) = W1.SpLI(I).Fr(MyN1)
                W2.SpLJ(I).Fr(MyN2) = W1.SpLJ(I).Fr(MyN1)
                W2.SpRI(I).Fr(MyN2) = W1.SpRI(I).Fr(MyN1)
                W2.SpRJ(I).Fr(MyN2) = W1.SpRJ(I).Fr(MyN1)
                W2.SpLI(I).c(MyN2) = W1.SpLI(I).c(MyN1)
                W2.SpLJ(I).c(MyN2) = W1.SpLJ(I).c(MyN1)
                W2.SpRI(I).c(MyN2) = W1.SpRI(I).c(MyN1)
                W2.SpRJ(I).c(MyN2) = W1.SpRJ(I).c(MyN1)
            Next
        End Sub
        ''' <summary>
        ''' Sizes all three arrays to MyW's nodes and sets every ratio to 1, meaning no reduction.
        ''' This also leaves a usable default if later steps fail.
        ''' </summary>
        Public Sub ResetRAT2D3D(ByRef MyW As WallResults, ByRef RATI() As Double, ByRef RATJ() As Double, ByRef RATEL() As Double)
            Dim NEL As Integer = MyW.RES.EL.GetUpperBound(0)
            ReDim RATI(0 To NEL)
            ReDim RATJ(0 To NEL)
            ReDim RATEL(0 To NEL)
            For I = 0 To NEL
                RATEL(I) = MyW.RES.EL(I)
                RATI(I) = 1
                RATJ(I) = 1
            Next
        End Sub
        ''' <summary>
        ''' MySide &lt;= 0 selects left springs and any positive value selects right springs. A node
        ''' gets -1 from the helper when its 2D Sa is not positive.
        ''' </summary>
        Private Sub SetRat2D3D_Ka(ByRef MyW2D As WallResults, ByRef MyW3D As WallResults, ByRef MyN1 As Integer, ByRef MyN2 As Integer, ByRef MySide As Integer, ByRef RATI() As Double, ByRef RATJ() As Double)
            Dim Min_Rat As Double = 0.5
            If MySide <= 0 Then
                For I = 0 To MyW3D.RES.EL.GetUpperBound(0)
                    RATI(I) = SetRat2D3DspringsInitialKa(MyW2D.SpLI(I), MyW3D.SpLI(I), MyN1, MyN2)
                    RATJ(I) = SetRat2D3DspringsInitialKa(MyW2D.SpLJ(I), MyW3D.SpLJ(I), MyN1, MyN2)
                Next
            Else
                For I = 0 To MyW3D.RES.EL.GetUpperBound(0)
                    RATI(I) = SetRat2D3DspringsInitialKa(MyW2D.SpRI(I), MyW3D.SpRI(I), MyN1, MyN2)
                    RATJ(I) = SetRat2D3DspringsInitialKa(MyW2D.SpRJ(I), MyW3D.SpRJ(I), MyN1, MyN2)
                Next
            End If

            'correct upper part of spring (deactivated)
            Dim MyN As Integer = Find1stPositive(RATJ) 'index of the first positive spring
            If MyN > 0 Then 'not the top spring
                For ii = 0 To MyN
                    RATI(ii) = 1
                Next
                For ii = 0 To MyN - 1
                    RATJ(ii) = 1
                Next
            End If
            ' Clamps each ratio to [Min_Rat, 1], so 3D pressure can only reduce 2D pressure, and
            ' by at most half. Example: 2D Sa=10 and 3D Sa=4 give 0.4, clamped to 0.5; 3D Sa=12
            ' gives 1.2, clamped to 1.
            For I = 0 To RATI.GetUpperBound(0)
                RATI(I) = Math.Max(RATI(I), Min_Rat)
                RATJ(I) = Math.Max(RATJ(I), Min_Rat)
                RATI(I) = Math.Min(RATI(I), 1)
                RATJ(I) = Math.Min(RATJ(I), 1)
            Next
        End Sub
        ''' <summary>
        ''' Returns 3D Sa divided by 2D Sa, floored at 0, or -1 when the 2D Sa is zero or negative.
        ''' The -1 keeps division by zero out and marks the node for SetRat2D3D_Ka. Example: 3D -2
        ''' over 2D 5 gives 0.
        ''' </summary>
        Private Function SetRat2D3DspringsInitialKa(ByRef SP2D As SoilSpring, ByRef SP3D As SoilSpring, ByRef MyN1 As Integer, ByRef MyN2 As Integer) As Double
            Dim RAT As Double = -1
            If SP2D.Sa(MyN1) > 0 Then 'initial Ka argument is positive
                RAT = SP3D.Sa(MyN2) / SP2D.Sa(MyN1)
                RAT = Math.Max(RAT, 0)
            End If
            SetRat2D3DspringsInitialKa = RAT
        End Function
        ''' <summary>
        ''' Returns the index of the first element greater than zero. It returns 0 both when element
        ''' 0 is positive and when none is, so callers cannot tell these cases apart.
        ''' </summary>
        Private Function Find1stPositive(ByRef R1() As Double) As Integer
            Dim MyN As Integer = 0
            For I = 0 To R1.GetUpperBound(0)
                If R1(I) > 0 Then
                    MyN = I
                    Exit For
                End If
            Next
            Find1stPositive = MyN
        End Function
        ''' <summary>
        ''' Scales both Sa and R of stage MyN's springs on the driving side by the stored ratios.
        ''' With ratios in [0.5,1], values can only drop or stay unchanged. R2D arrays must be at
        ''' least as long as MyW's node list.
        ''' </summary>
        Public Sub AdjustSoilSpringsFor3DpressRat(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef R2D As Ratios2D3Darching, ByRef MySide As Integer)
            If MySide <= 0 Then
                For I = 0 To MyW.RES.EL.GetUpperBound(0)
                    MyW.SpLI(I).Sa(MyN) *= R2D.RATI(I)
                    MyW.SpLJ(I).Sa(MyN) *= R2D.RATJ(I)
                    MyW.SpLI(I).R(MyN) *= R2D.RATI(I)
                    MyW.SpLJ(I).R(MyN) *= R2D.RATJ(I)
                Next
            Else
                For I = 0 To MyW.RES.EL.GetUpperBound(0)
                    MyW.SpRI(I).Sa(MyN) *= R2D.RATI(I)
                    MyW.SpRJ(I).Sa(MyN) *= R2D.RATJ(I)
                    MyW.SpRI(I).R(MyN) *= R2D.RATI(I)
                    MyW.SpRJ(I).R(MyN) *= R2D.RATJ(I)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Adds surcharge-induced active pressure to the existing Sa of stage MyN's springs. Only
        ''' DR_Side values 1 (right springs) and -1 (left springs) do anything; any other value
        ''' leaves the springs unchanged.
        ''' </summary>
        Public Sub CheckSlopeActive_VerticalStressKaApproach(ByVal MyN As Integer, ByVal DR_Side As Integer, ByRef MyW As WallResults, ByRef GWT As GroundWaterStageData, ByRef MyST As Stage, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef DS As DesignSection, ByRef MyWi As WallInstance, ByRef P3 As Project3D_Deep)

            Dim SurchargeVSleft() As Double = Nothing, SurchargeVSright() As Double = Nothing
            ' The wedge angle THETA is stored in degrees and converted here to radians for the
            ' distribution routine.
            Dim STrat As Double = MyST.WedgeSettings.THETA * Math.PI / 180
            AddVerticalStressesIrregularGround_DISTR(MyW, MyST, MyN, DR_Side, SurchargeVSleft, SurchargeVSright, STrat, DS, MyB, MySoils, tempUserCode, GWT, SoilCase1, MyWi, P3)
            ' The loop bound comes from the left array alone, so SurchargeVSright must have at
            ' least as many entries. The left array feeds the I-end springs and the right array
            ' feeds the J-end springs.
            Dim MYr As Integer = SurchargeVSleft.GetUpperBound(0)
            Select Case DR_Side
                Case 1
                    ' The stage's driving-pressure method picks the conversion: Ko, combined Ka-Ko
                    ' (which also needs the stage), or Ka for any other method. For example,
                    ' DR_Side=1 with MethodOfKaKo adds the KaKo surcharge of SurchargeVSleft(I) to
                    ' SpRI(I).Sa.
                    If MyST.Drive_PressureMethod = PressureEarthMethod.MethodOfKo Then
                        For I = 0 To MYr
                            MyW.SpRI(I).Sa(MyN) += SurchargeOnSpringFromKoSV(MyW.SpRI(I), MyN, SurchargeVSleft(I), MyWi)
                            MyW.SpRJ(I).Sa(MyN) += SurchargeOnSpringFromKoSV(MyW.SpRJ(I), MyN, SurchargeVSright(I), MyWi)
                        Next I
                    ElseIf MyST.Drive_PressureMethod = PressureEarthMethod.MethodOfKaKo Then
                        For I = 0 To MYr
                            MyW.SpRI(I).Sa(MyN) += SurchargeOnSpringFromKaKoSV(MyW.SpRI(I), MyN, SurchargeVSleft(I), MyWi, MyST)
                            MyW.SpRJ(I).Sa(MyN) += SurchargeOnSpringFromKaKoSV(MyW.SpRJ(I), MyN, SurchargeVSright(I), MyWi, MyST)
                        Next I
                    Else
                        For I = 0 To MYr
                            MyW.SpRI(I).Sa(MyN) += SurchargeOnSpringFromKaSV(MyW.SpRI(I), MyN, SurchargeVSleft(I), MyWi)
                            MyW.SpRJ(I).Sa(MyN) += SurchargeOnSpringFromKaSV(MyW.SpRJ(I), MyN, SurchargeVSright(I), MyWi)
                        Next I
                    End If
                Case -1
                    ' Mirrors the right-side branch above but writes into the left spring sets
                    ' SpLI and SpLJ.
                    If MyST.Drive_PressureMethod = PressureEarthMethod.MethodOfKo Then
                        For I = 0 To MYr
                            MyW.SpLI(I).Sa(MyN) += SurchargeOnSpringFromKoSV(MyW.SpLI(I), MyN, SurchargeVSleft(I), MyWi)
                            MyW.SpLJ(I).Sa(MyN) += SurchargeOnSpringFromKoSV(MyW.SpLJ(I), MyN, SurchargeVSright(I), MyWi)
                        Next I
                    ElseIf MyST.Drive_PressureMethod = PressureEarthMethod.MethodOfKaKo Then
                        For I = 0 To MYr
                            MyW.SpLI(I).Sa(MyN) += SurchargeOnSpringFromKaKoSV(MyW.SpLI(I), MyN, SurchargeVSleft(I), MyWi, MyST)
                            MyW.SpLJ(I).Sa(MyN) += SurchargeOnSpringFromKaKoSV(MyW.SpLJ(I), MyN, SurchargeVSright(I), MyWi, MyST)
                        Next I
                    Else
                        For I = 0 To MYr
                            MyW.SpLI(I).Sa(MyN) += SurchargeOnSpringFromKaSV(MyW.SpLI(I), MyN, SurchargeVSleft(I), MyWi)
                            MyW.SpLJ(I).Sa(MyN) += SurchargeOnSpringFromKaSV(MyW.SpLJ(I), MyN, SurchargeVSright(I), MyWi)
                        Next I
                    End If
            End Select
        End Sub
    End Class

End Module

' Works out the earth and water actions on a wall described by rows of boundary points, each row
' holding stress arrays indexed by point and by the stage number MyN. One routine rescales the R
' and Sa values stored on the wall's left or right nodes by the ratio of a Coulomb-type
' coefficient for an inclined back to the Rankine coefficient. Another gives the wall self-weight
' stress at an abscissa from the height of its closed outline. The main routine walks every
' boundary row segment by segment, integrating stresses with the trapezoid rule into resisting and
' driving vertical forces, horizontal forces and moments about the point (Xc, Yc), and returns
' both totals and a breakdown by soil, water, wave, flow and applied loads. DR_Side chooses which
' face drives, and the force routines catch and discard exceptions.
Partial Module MOD_RT_WALL

    ''' <summary>
    ''' Only DR_Side = -1 (nodes SpLI and SpLJ, angle MyW.BL) or DR_Side = 1 (nodes SpRI and SpRJ,
    ''' angle MyW.BR) does anything; any other value returns with MyW untouched. Each qualifying
    ''' node's R and Sa for stage MyN are multiplied by KaE / Ka, where Ka is the Rankine
    ''' coefficient for the node's friction angle and KaE a Coulomb-type coefficient for back angle
    ''' and wall friction Fact. All angles are in radians, as Math.Sin requires.
    ''' </summary>
    Public Sub Drive_ReCALC_WallFriction_With_Bwall_RT_Wal(ByVal MyN As Integer, _
                                                ByVal DR_Side As Integer, _
                                                ByRef MyW As WallResults, _
                                                ByRef MyST As Stage, _
                                                ByRef R As RT_Wall, _
                                                ByRef MyB As Boring, _
                                                ByRef MySoils As List(Of Soil), _
                                                ByRef tempUserCode As General_SoilCode, _
                                                ByRef DS As DesignSection, _
                                                ByRef UseCustomLineMode As Boolean, _
                                                ByRef MyWi As WallInstance, _
                                               ByRef P3 As Project3D_Deep)


        'I
        Dim Spi As Double

        'J
        Dim Sxj As Double

        'local active horizontal  VARIABLES
        Dim I As Integer
        Dim j As Integer

        Dim Ka As Double
        Dim KaE As Double

        Dim Frai As Double

        Dim Fact As Double

        Dim Bl As Double
        Dim Br As Double

        Dim di As Double

        '==================================================
        If DR_Side = -1 Then
            For j = 0 To R.RL.GetUpperBound(0)
                For I = 0 To R.RL(j).xp.GetUpperBound(0)

                    Bl = MyW.BL(I)

                    If R.RL(j).sve(I, MyN) > 0.0 Then

                        If ModMain.SoilAt_XYZ(MyN, R.RL(j).xp(I), R.RL(j).yp(I), MyST, MyB, MyWi, MySoils, tempUserCode, False, DS, UseCustomLineMode, Nothing, Nothing, P3.Slabs, P3, 0.0).FR > 0 Then 'solo se ho un Fr>0 ho attrito negativo 2012.06.27
                            Frai = MyW.SpLI(I).Fr(MyN)
                            Br = MyW.SpLI(I).R(MyN)
                            ' The new Sa is built from the row's sxi stress at this point, not
                            ' from the node's own Sa, so Sa is overwritten rather than scaled in
                            ' place.
                            Spi = R.RL(j).sxi(I, MyN)

                            If MyST.UseWallFRA = True Then
                                ' With wall friction switched off for the stage, Fact is 0 and KaE
                                ' depends only on Frai and the back angle.
                                Fact = Return_ActiveWallFrictionDeltaRAD(MyWi, Frai)
                            Else
                                Fact = 0.0
                            End If

                            ' Rankine active coefficient. Example: Frai = 0.5236 (30 degrees)
                            ' gives sin = 0.5 and Ka = 0.5 / 1.5 = 0.3333.
                            Ka = (1 - Math.Sin(Frai)) / (1 + Math.Sin(Frai))

                            KaE = ((Math.Cos(Frai)) ^ 2) / (Math.Cos(Fact) * (1 + Math.Sqrt(Math.Sin(Fact + Frai) * Math.Sin(Frai) / Math.Cos(Fact))) ^ 2)
                            ' Example: Frai = 0.5236, Bl = pi/2 and Fact = 0 give sin(Bl + Frai)^2
                            ' = 0.75, every sine of Bl equal to 1 and the square root equal to
                            ' sqrt(0.25) = 0.5. KaE is then 0.75 / 1.5^2 = 0.3333.
                            KaE = ((Math.Sin(Bl + Frai)) ^ 2) / ((Math.Sin(Bl)) ^ 2 * Math.Sin(Bl - Fact) * (1 + Math.Sqrt((Math.Sin(Frai + Fact) * Math.Sin(Frai)) / (Math.Sin(Bl - Fact) * Math.Sin(Bl)))) ^ 2)
                            ' Multiplying by sin(Bl - Fact) cancels the same factor in the
                            ' denominator above. If sin(Bl) or sin(Bl - Fact) is zero, or the
                            ' square-root argument is negative, Double arithmetic yields NaN or
                            ' infinity rather than an exception. That value is then written into R
                            ' and Sa.
                            KaE = KaE * Math.Sin(Bl - Fact)

                            ' Rescale by KaE / Ka. In the worked example KaE equals Ka, so R and
                            ' Sa are unchanged; a KaE of 0.4 against Ka = 0.3333 would raise both
                            ' by 20 percent.
                            MyW.SpLI(I).R(MyN) = Br * KaE / Ka
                            MyW.SpLI(I).Sa(MyN) = Spi * KaE / Ka


                        End If 'MyW.Fr(I, MyN)>0

                    End If

                    ' The J node at the same index is rescaled from its own Fr, R and Sa, gated
                    ' only by IsActive for the stage and a positive Fr. It sits inside the row
                    ' loop, so it is visited once for every row whose xp reaches index I.
                    If MyW.SpLJ(I).IsActive(MyN) = True Then
                        If MyW.SpLJ(I).Fr(MyN) > 0 Then
                            Frai = MyW.SpLJ(I).Fr(MyN)
                            Br = MyW.SpLJ(I).R(MyN)
                            Sxj = MyW.SpLJ(I).Sa(MyN)

                            If MyST.UseWallFRA = True Then
                                Fact = Return_ActiveWallFrictionDeltaRAD(MyWi, Frai)
                            Else
                                Fact = 0.0
                            End If

                            Ka = (1 - Math.Sin(Frai)) / (1 + Math.Sin(Frai))

                            KaE = ((Math.Cos(Frai)) ^ 2) / (Math.Cos(Fact) * (1 + Math.Sqrt(Math.Sin(Fact + Frai) * Math.Sin(Frai) / Math.Cos(Fact))) ^ 2)
                            KaE = ((Math.Sin(Bl + Frai)) ^ 2) / ((Math.Sin(Bl)) ^ 2 * Math.Sin(Bl - Fact) * (1 + Math.Sqrt((Math.Sin(Frai + Fact) * Math.Sin(Frai)) / (Math.Sin(Bl - Fact) * Math.Sin(Bl)))) ^ 2)
                            KaE = KaE * Math.Sin(Bl - Fact)

                            MyW.SpLJ(I).R(MyN) = Br * KaE / Ka
                            MyW.SpLJ(I).Sa(MyN) = Sxj * KaE / Ka

                        End If 'Fr 
                    End If

                Next I


            Next j
        End If 'end L side 

        '================================R side

        If DR_Side = 1 Then
            ' The right side walks node indices 0 to MyW.Nd directly, with back angle MyW.BR(I),
            ' and makes no soil lookup. SpRI and SpRJ are each rescaled from their own Fr, R and
            ' Sa when active in this stage with Fr > 0, using the same Ka and KaE formulas as the
            ' left side.
            For I = 0 To MyW.Nd
                di = MyW.BR(I)
                If MyW.SpRI(I).IsActive(MyN) = True Then
                    If MyW.SpRI(I).Fr(MyN) > 0 Then
                        Frai = MyW.SpRI(I).Fr(MyN)
                        Br = MyW.SpRI(I).R(MyN)
                        Sxj = MyW.SpRI(I).Sa(MyN)

                        If MyST.UseWallFRA = True Then
                            Fact = Return_ActiveWallFrictionDeltaRAD(MyWi, Frai)
                        Else
                            Fact = 0.0
                        End If

                        Ka = (1 - Math.Sin(Frai)) / (1 + Math.Sin(Frai))

                        KaE = ((Math.Cos(Frai)) ^ 2) / (Math.Cos(Fact) * (1 + Math.Sqrt(Math.Sin(Fact + Frai) * Math.Sin(Frai) / Math.Cos(Fact))) ^ 2)
                        KaE = ((Math.Sin(di + Frai)) ^ 2) / ((Math.Sin(di)) ^ 2 * Math.Sin(di - Fact) * (1 + Math.Sqrt((Math.Sin(Frai + Fact) * Math.Sin(Frai)) / (Math.Sin(di - Fact) * Math.Sin(di)))) ^ 2)
                        KaE = KaE * Math.Sin(di - Fact)

                        MyW.SpRI(I).R(MyN) = Br * KaE / Ka
                        MyW.SpRI(I).Sa(MyN) = Sxj * KaE / Ka

                    End If 'MyW.Fr(I, MyN)>0
                End If

                If MyW.SpRJ(I).IsActive(MyN) = True Then
                    If MyW.SpRJ(I).Fr(MyN) > 0 Then
                        Frai = MyW.SpRJ(I).Fr(MyN)
                        Br = MyW.SpRJ(I).R(MyN)
                        Sxj = MyW.SpRJ(I).Sa(MyN)

                        If MyST.UseWallFRA = True Then
                            Fact = Return_ActiveWallFrictionDeltaRAD(MyWi, Frai)
                        Else
                            Fact = 0.0
                        End If

                        Ka = (1 - Math.Sin(Frai)) / (1 + Math.Sin(Frai))

                        KaE = ((Math.Cos(Frai)) ^ 2) / (Math.Cos(Fact) * (1 + Math.Sqrt(Math.Sin(Fact + Frai) * Math.Sin(Frai) / Math.Cos(Fact))) ^ 2)
                        KaE = ((Math.Sin(di + Frai)) ^ 2) / ((Math.Sin(di)) ^ 2 * Math.Sin(di - Fact) * (1 + Math.Sqrt((Math.Sin(Frai + Fact) * Math.Sin(Frai)) / (Math.Sin(di - Fact) * Math.Sin(di)))) ^ 2)
                        KaE = KaE * Math.Sin(di - Fact)

                        MyW.SpRJ(I).R(MyN) = Br * KaE / Ka
                        MyW.SpRJ(I).Sa(MyN) = Sxj * KaE / Ka

                    End If 'Fr 
                End If

            Next I


        End If 'end r side

    End Sub

    ''' <summary>
    ''' Returns the weight stress at abscissa X as the vertical height of the closed outline (R.x,
    ''' R.y) at X times gWall. Example: upper y 3.0, lower y 0.5 and gWall 24 give 2.5 * 24 = 60.
    ''' Returns 0 when no crossing is found.
    ''' </summary>
    Public Function Calc_RT_Wall_WeightStress_AtX(ByRef R As RT_Wall, ByRef gWall As Double, ByRef X As Double) As Double

        Calc_RT_Wall_WeightStress_AtX = 0.0

        Dim Y_above As Double
        Dim Y_Below As Double
        Dim trova_y As Boolean

        Try
            ' Any exception from the intersection is discarded. trova_y then stays False, so the
            ' result falls back to 0.
            trova_y = Mod_Math.Inter_ClosedPath_X(R.x, R.y, Y_above, Y_Below, X)
        Catch ex As Exception
        End Try

        If trova_y Then
            Calc_RT_Wall_WeightStress_AtX = (Y_above - Y_Below) * gWall
        End If

    End Function

    Public Sub Place_RT_WallVstress_OnGrid(ByRef MyN As Integer, ByRef DS As DesignSection)

    End Sub

    Public Sub Calc_RT_Wall_LineLoads_MresMdr_FresFdr(ByRef MyN As Integer,
                                                      ByRef R As RT_Wall,
                                                      ByRef L() As LineLoad,
                                                      ByRef DR_Side As Integer,
                                                      ByRef ST As Stage,
                                                      ByRef Xc As Double,
                                                      ByRef Yc As Double)


        Try
            Dim j As Integer
            Dim x_min As Double
            Dim x_max As Double

            Dim i As Integer

            ' x_min and x_max start from the first outline point and widen over the rest. An empty
            ' R.x makes R.x(0) throw, which the surrounding Catch discards.
            x_min = R.x(0)
            x_max = R.x(0)

            For i = 1 To R.x.GetUpperBound(0)
                x_min = Math.Min(x_min, R.x(i))
                x_max = Math.Max(x_max, R.x(i))
            Next

            For j = 0 To L.GetUpperBound(0)
                If L(j).IsActive(MyN) = True Then
                    If L(j).IsSurface Then
                        If L(j).X >= x_min And L(j).X <= x_max Then
                        End If
                    End If
                End If
            Next j

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Integrates the boundary rows of R for stage MyN into Mres, Mdr, Nres, FXres and FXdr about
    ''' (Xc, Yc), plus a per-source breakdown in the remaining ByRef arguments. DR_Side &lt;= 0
    ''' treats segments with xDir = 1 as driving, DR_Side &gt; 0 those with xDir = -1, and all other
    ''' segments resist. With R.UseDriveAtBackEdge set, side rows leave out their driving horizontal
    ''' soil, water, flow and load terms, the friction lift and the vertical wave term. Outputs are
    ''' assigned only at the end, so any exception leaves every ByRef output holding the caller's
    ''' value.
    ''' </summary>
    Public Sub Calc_RT_Wall_M_F_Over(ByRef MyN As Integer, _
                                 ByRef R As RT_Wall, _
                                 ByRef ST As Stage, _
                                  ByRef DR_Side As Integer, _
                                  ByRef Mdr As Double, _
                                  ByRef Mres As Double, _
                                  ByRef FXdr As Double, _
                                  ByRef FXres As Double, _
                                  ByRef Nres As Double, _
                                  ByRef Xres As Double, _
                                  ByRef Xc As Double, _
                                  ByRef Yc As Double, _
                                  ByRef MyW As WallInstance, _
                                  ByRef Nres_Soil As Double, _
                                  ByRef Nres_Water As Double, _
                                  ByRef Nres_Loads As Double, _
                                  ByRef Ndr_Loads As Double, _
                                  ByRef Mres_SoilY As Double, _
                                  ByRef Mres_WaterY As Double, _
                                  ByRef Mres_LoadsY As Double, _
                                  ByRef Mdrive_loadsY As Double, _
                                  ByRef Mres_SoilX As Double, _
                                  ByRef Mres_WaterX As Double, _
                                  ByRef Mres_LoadsX As Double, _
                                  ByRef Mdrive_loadsX As Double, _
                                  ByRef Mdr_WaterX As Double, _
                                  ByRef FXres_SoilX As Double, _
                                  ByRef FXdrive_SoilX As Double, _
                                  ByRef FXres_Water As Double, _
                                  ByRef FXdrive_Water As Double, _
                                  ByRef FXres_Loads As Double, _
                                  ByRef FXdrive_Loads As Double, _
                                  ByRef FYwater_UP As Double, _
                                  ByRef FY_soilXY As Double, _
                                  ByRef Mres_SoilXY As Double, _
                                  ByRef Mdr_SoilX As Double, _
                                  ByRef Mdr_WaterY As Double, _
                                  ByRef FV_RES_wave As Double, _
                                  ByRef Mres_waveY As Double, _
                                  ByRef FVwave_UP As Double, _
                                  ByRef MDR_waveUP As Double, _
                                  ByRef FX_DR_Wave As Double, _
                                  ByRef FX_RES_Wave As Double, _
                                  ByRef M_FX_DR_Wave As Double, _
                                  ByRef M_FX_RES_Wave As Double, _
                                  ByRef FX_DR_FLOW As Double, _
                                  ByRef FX_RES_FLOW As Double, _
                                  ByRef Mdr_FlowX As Double, _
                                  ByRef Mres_FlowX As Double)


        Dim Swall As Double

        Dim Uc2_i As Double
        Dim Uloadi As Double
        Dim Ui_c2 As Double
        Dim Uflowi As Double
        Dim Qyi As Double
        Dim Qxi As Double

        'local active horizontal  VARIABLES
        Dim j As Integer
        Dim i As Integer
        Dim Cols As Integer


        'TEMP
        Dim Frai As Double
        Dim Frai_AV As Double
        Dim Ps As Double

        Dim swrei As Double
        Dim swrej As Double
        Dim Sdr As Double
        Dim FXres_DR As Double

        Dim yr As Double
        Dim dxv As Double
        Dim x0 As Double
        Dim xR_Drive As Double
        Dim MyDxi As Double
        Dim a1 As Double
        Dim a2 As Double

        'totals
        Dim Mris As Double
        Dim Mdri As Double
        Dim Nrisi As Double
        Dim Ndri As Double
        Dim FXris As Double
        Dim FXdri As Double

        Dim tNres_Soil As Double
        Dim tNres_Water As Double
        Dim tNres_Loads As Double
        Dim tNdr_Loads As Double
        Dim tMres_SoilY As Double
        Dim tMres_WaterY As Double
        Dim tMres_LoadsY As Double
        Dim tMdrive_loadsY As Double
        Dim tMres_SoilX As Double
        Dim tMres_WaterX As Double
        Dim tMres_LoadsX As Double
        Dim tMdrive_loadsX As Double
        Dim tMdr_WaterX As Double
        Dim tFXres_SoilX As Double
        Dim tFXdrive_SoilX As Double
        Dim tFXres_Water As Double
        Dim tFXdrive_Water As Double
        Dim tFXres_Loads As Double
        Dim tFXdrive_Loads As Double
        Dim tFYwater_UP As Double
        Dim tFY_soilXY As Double
        Dim tMres_SoilXY As Double
        Dim tMdr_SoilX As Double
        Dim tMdr_WaterY As Double
        Dim tFV_RES_wave As Double
        Dim tMres_waveY As Double
        Dim tFVwave_UP As Double
        Dim tMDR_waveUP As Double
        Dim tFX_DR_Wave As Double
        Dim tFX_RES_Wave As Double
        Dim tM_FX_DR_Wave As Double
        Dim tM_FX_RES_Wave As Double
        Dim tFX_DR_FLOW As Double
        Dim tFX_RES_FLOW As Double
        Dim tMdr_FlowX As Double
        Dim tMres_FlowX As Double

        Try

            ' Rows whose IsAtBot array is Nothing fall straight through to GoTo SkipJ and
            ' contribute nothing.
            For j = 0 To R.RL.GetUpperBound(0)
                If R.RL(j).IsAtBot Is Nothing = False Then

                    ' A row is classed by its first point alone. If IsAtBot(0) or IsKey(0) is
                    ' True, the whole row goes to the Calculate_Wall_Mov branch, which counts only
                    ' water and wave. Every other row gets the full soil, water, wave, flow and
                    ' load treatment below.
                    If Not (R.RL(j).IsAtBot(0) = False And R.RL(j).IsKey(0) = False) Then GoTo Calculate_Wall_Mov

                    If R.RL(j).xp Is Nothing = False Then

                        Cols = R.RL(j).xp.GetUpperBound(0)

                        ' The row is skipped when its first and last points coincide, which also
                        ' drops single-point rows where Cols = 0.
                        If Math.Sqrt((R.RL(j).xp(Cols) - R.RL(j).xp(0)) ^ 2 + (R.RL(j).yp(Cols) - R.RL(j).yp(0)) ^ 2) <> 0 Then

                            For i = 0 To Cols - 1
                                ' yr is the segment's horizontal projection |dx| and multiplies
                                ' vertical stresses; dxv is its vertical projection |dy| and
                                ' multiplies horizontal stresses. Both are absolute, so the order
                                ' of points along the row does not change force sizes.
                                yr = Math.Abs(R.RL(j).xp(i + 1) - R.RL(j).xp(i))
                                dxv = Math.Abs(R.RL(j).yp(i + 1) - R.RL(j).yp(i))

                                ' x0 and a1 are the segment midpoint. xR_Drive starts at x0 and
                                ' may be moved to a trapezoid centre further down.
                                x0 = (R.RL(j).xp(i + 1) + R.RL(j).xp(i)) * 0.5
                                xR_Drive = x0
                                ' Signed lever arm about Xc: Xc - x0 unless DR_Side is exactly 1,
                                ' in which case x0 - Xc. Example: Xc = 4 and a segment from x = 1
                                ' to 3 give x0 = 2, so MyDxi is 2 for DR_Side = -1 and -2 for
                                ' DR_Side = 1.
                                MyDxi = Xc - x0
                                If DR_Side = 1 Then MyDxi = x0 - Xc
                                a1 = (R.RL(j).yp(i + 1) + R.RL(j).yp(i)) * 0.5
                                'Peso della loc
                                Swall = (R.RL(j).sy(i, MyN) + R.RL(j).sy(i + 1, MyN)) * 0.5 * yr
                                ' Swall is the trapezoid integral of sy over yr. Example: sy = 20
                                ' and 30 at the ends with yr = 2 give Swall = 50, which adds 50 to
                                ' Nrisi and, with MyDxi = 2, 100 to Mris.
                                Nrisi += Swall
                                Mris += Swall * (MyDxi)
                                tNres_Soil += Swall
                                ' This breakdown uses the absolute lever arm, while Mris keeps the
                                ' sign of MyDxi. A segment beyond Xc therefore lowers Mris but
                                ' raises tMres_SoilY.
                                tMres_SoilY += Swall * Math.Abs(Xc - x0)

                                'acqua
                                Uc2_i = (R.RL(j).up(i, MyN) + R.RL(j).up(i + 1, MyN)) * 0.5 * yr
                                ' Uc2_i (above) and Uloadi are the vertical water and wave
                                ' resultants over the horizontal projection, each from the mean of
                                ' the two end values.
                                Uloadi = (R.RL(j).uWave(i, MyN) + R.RL(j).uWave(i + 1, MyN)) * 0.5 * yr

                                ' Without UseDriveAtBackEdge the vertical wave load counts in
                                ' Nrisi and Mris; with it, only the water pressure does. In both
                                ' cases the water breakdown takes only Uc2_i with the signed arm.
                                If R.UseDriveAtBackEdge = False Then
                                    Nrisi += Uc2_i
                                    Nrisi += Uloadi
                                    Mris += Uc2_i * (MyDxi)
                                    Mris += Uloadi * (MyDxi)
                                    tNres_Water += Uc2_i
                                    tMres_WaterY += Uc2_i * (MyDxi)
                                Else
                                    Nrisi += Uc2_i
                                    Mris += Uc2_i * (MyDxi)
                                    tNres_Water += Uc2_i
                                    tMres_WaterY += Uc2_i * (MyDxi)
                                End If

                                ' Breakdown only. yDir -1 with non-negative Uloadi, or yDir 1 with
                                ' negative Uloadi, counts as resisting vertical wave; the opposite
                                ' pairs count as uplift. Any other yDir adds nothing here, and the
                                ' arm is absolute.
                                If Uloadi <> 0 Then
                                    If R.RL(j).yDir(i) = -1 Then
                                        If Uloadi >= 0 Then
                                            tFV_RES_wave += Uloadi
                                            tMres_waveY += Uloadi * Math.Abs(Xc - x0)
                                        Else
                                            tFVwave_UP += Math.Abs(Uloadi)
                                            tMDR_waveUP += Math.Abs(Uloadi) * Math.Abs(Xc - x0)
                                        End If
                                    ElseIf R.RL(j).yDir(i) = 1 Then
                                        If Uloadi >= 0 Then 'force UP
                                            tFVwave_UP += Math.Abs(Uloadi)
                                            tMDR_waveUP += Math.Abs(Uloadi) * Math.Abs(Xc - x0)
                                        Else
                                            tFV_RES_wave += Math.Abs(Uloadi)
                                            tMres_waveY += Math.Abs(Uloadi) * Math.Abs(Xc - x0)
                                        End If
                                    End If

                                End If

                                'carichi lineari
                                Qyi = (R.RL(j).qy(i, MyN) + R.RL(j).qy(i + 1, MyN)) * 0.5 * yr

                                ' Positive Qyi resists. Zero or negative Qyi is stored as the
                                ' positive amount -Qyi on the driving side with the same signed
                                ' arm. Example: Qyi = -5 with MyDxi = 2 adds 5 to Ndri and 10 to
                                ' Mdri.
                                If Qyi > 0 Then
                                    Nrisi += Qyi
                                    Mris += Qyi * (MyDxi)
                                    tNres_Loads += Qyi
                                    tMres_LoadsY += Qyi * (MyDxi)
                                Else
                                    Ndri += -Qyi
                                    Mdri += -Qyi * (MyDxi)
                                    tNdr_Loads += -Qyi
                                    tMdrive_loadsY += -Qyi * (MyDxi)
                                End If

                                'spinte
                                Ps = 0.0
                                ' With wall friction on, Frai is the mean of the friction angles
                                ' returned for the two end points and Ps is adhesionPerSu / 100.
                                ' Otherwise Ps stays 0, so adhesion adds nothing below.
                                If ST.UseWallFRA = True Then
                                    Frai = Return_ActiveWallFrictionDeltaRAD(MyW, R.RL(j).frj(i))
                                    Frai_AV = Return_ActiveWallFrictionDeltaRAD(MyW, R.RL(j).frj(i + 1))
                                    Frai = 0.5 * (Frai + Frai_AV)

                                    'adesione
                                    Ps = MyW.adhesionPerSu / 100
                                End If


                                ' Each end uses the larger of the lateral stresses sxi and sxj,
                                ' and Sdr is their trapezoid integral over the vertical
                                ' projection. Example: end values 10 and 14 with dxv = 2 give Sdr
                                ' = 24.
                                swrei = Math.Max(R.RL(j).sxi(i, MyN), R.RL(j).sxj(i, MyN))
                                swrej = Math.Max(R.RL(j).sxi(i + 1, MyN), R.RL(j).sxj(i + 1, MyN))

                                Sdr = (swrei + swrej) * 0.5 * dxv

                                ' The thrust application point defaults to the segment midpoint.
                                ' Each coordinate is moved to the offset
                                ' Mod_Math.TrapezoidRight_Center returns for the signed span and
                                ' end stresses swrei, swrej, but only when the segment has extent
                                ' in that direction; for x, xDir must also be -1 or 1.
                                a2 = a1

                                If R.RL(j).xp(i) <> R.RL(j).xp(i + 1) Then
                                    If R.RL(j).xDir(i) = -1 Or R.RL(j).xDir(i) = 1 Then
                                        xR_Drive = R.RL(j).xp(i) + Mod_Math.TrapezoidRight_Center(R.RL(j).xp(i + 1) - R.RL(j).xp(i), swrei, swrej)
                                    End If
                                End If

                                If R.RL(j).yp(i) <> R.RL(j).yp(i + 1) Then
                                    a2 = R.RL(j).yp(i) + Mod_Math.TrapezoidRight_Center(R.RL(j).yp(i + 1) - R.RL(j).yp(i), swrei, swrej)
                                End If


                                ' Side rule for soil thrust: driving segments are those with xDir
                                ' = 1 when DR_Side <= 0. They count only when UseDriveAtBackEdge
                                ' is False. Every other segment adds Sdr to the resisting totals
                                ' with arm a2 - Yc.
                                If DR_Side <= 0 Then
                                    If R.RL(j).xDir(i) = 1 Then

                                        If R.UseDriveAtBackEdge = False Then
                                            FXdri += Sdr
                                            Mdri += Sdr * (a2 - Yc)
                                            tFXdrive_SoilX += Sdr
                                            tMdr_SoilX += Sdr * (a2 - Yc)

                                            ' Vertical friction on the driving thrust is Sdr *
                                            ' tan(Frai + pi/2 - an(i)) plus adhesion ci * dxv *
                                            ' Ps. With an(i) = pi/2 this is Sdr * tan(Frai), so
                                            ' Sdr = 10 and Frai = 0.349 give about 3.64. It is
                                            ' booked only when Frai is non-zero and later adds to
                                            ' both Nres and Mres.
                                            FXres_DR = Sdr * Math.Tan(Frai + Math.PI / 2 - R.RL(j).an(i))

                                            'aggiunta perete verticale deve sommare e non sommare coeff. sfregamento fra resistings 

                                            FXres_DR += R.RL(j).ci(i) * dxv * Ps

                                            If Frai <> 0 Then
                                                tFY_soilXY += FXres_DR
                                                tMres_SoilXY += FXres_DR * Math.Abs(Xc - xR_Drive)
                                            End If

                                        End If
                                    Else
                                        FXris += Sdr
                                        Mris += Sdr * (a2 - Yc)

                                        tFXres_SoilX += Sdr
                                        tMres_SoilX += Sdr * (a2 - Yc)
                                    End If

                                Else
                                    If R.RL(j).xDir(i) = -1 Then

                                        If R.UseDriveAtBackEdge = False Then
                                            FXdri += Sdr
                                            Mdri += Sdr * (a2 - Yc)
                                            tFXdrive_SoilX += Sdr
                                            tMdr_SoilX += Sdr * (a2 - Yc)

                                            ' The DR_Side > 0 branch also skips the tangent when
                                            ' its cosine is zero, and it books the friction only
                                            ' for Frai > 0, whereas the DR_Side <= 0 branch
                                            ' accepts any non-zero Frai.
                                            If Math.Cos(Frai + Math.PI / 2 - R.RL(j).an(i)) <> 0 Then

                                                FXres_DR = Sdr * Math.Tan(Frai + Math.PI / 2 - R.RL(j).an(i))

                                                'aggiunta perete verticale deve sommare e non sommare coeff. sfregamento fra resistings 
                                                FXres_DR += R.RL(j).ci(i) * dxv * Ps
                                                If Frai > 0 Then
                                                    tFY_soilXY += FXres_DR
                                                    tMres_SoilXY += FXres_DR * Math.Abs(Xc - xR_Drive)
                                                End If
                                            End If
                                        End If
                                    Else
                                        FXris += Sdr
                                        Mris += Sdr * (a2 - Yc)
                                        tFXres_SoilX += Sdr
                                        tMres_SoilX += Sdr * (a2 - Yc)
                                    End If
                                End If


                                'acqua
                                Ui_c2 = 0.5 * (R.RL(j).up(i, MyN) + R.RL(j).up(i + 1, MyN)) * dxv

                                ' Ui_c2 (above), Uloadi and Uflowi are the horizontal water, wave
                                ' and flow resultants over the vertical projection, each from the
                                ' mean of the two end values. All three use the mid-height a1 as
                                ' arm, not the thrust point a2.
                                Uloadi = 0.5 * (R.RL(j).uWave(i, MyN) + R.RL(j).uWave(i + 1, MyN)) * dxv

                                Uflowi = 0.5 * (R.RL(j).uFlow(i, MyN) + R.RL(j).uFlow(i + 1, MyN)) * dxv

                                ' Same face rule as the thrust. On the driving face the three
                                ' water terms enter FXdri and Mdri only without
                                ' UseDriveAtBackEdge, but the wave and flow breakdown is filled
                                ' regardless. Positive values count as driving, and negative ones
                                ' move to the resisting breakdown as magnitudes.
                                If DR_Side <= 0 Then
                                    'lato sinistro resistente
                                    If R.RL(j).xDir(i) = 1 Then
                                        If R.UseDriveAtBackEdge = False Then
                                            FXdri += Ui_c2
                                            Mdri += Ui_c2 * (a1 - Yc)

                                            tFXdrive_Water += Ui_c2
                                            tMdr_WaterX += Ui_c2 * (a1 - Yc)

                                            FXdri += Uloadi
                                            Mdri += Uloadi * (a1 - Yc)

                                            'BACK LATERAL FORCES
                                            FXdri += Uflowi
                                            Mdri += Uflowi * (a1 - Yc)
                                        End If

                                        If Uloadi > 0 Then
                                            tFX_DR_Wave += Uloadi
                                            tM_FX_DR_Wave += Uloadi * (a1 - Yc)

                                        ElseIf Uloadi < 0 Then
                                            tFX_RES_Wave += Math.Abs(Uloadi)
                                            tM_FX_RES_Wave += Math.Abs(Uloadi) * (a1 - Yc)

                                        End If

                                        If Uflowi > 0 Then
                                            tFX_DR_FLOW += Uflowi
                                            tMdr_FlowX += Uflowi * (a1 - Yc)
                                        ElseIf Uflowi < 0 Then
                                            tFX_RES_FLOW += Math.Abs(Uflowi)
                                            tMres_FlowX += Math.Abs(Uflowi) * (a1 - Yc)
                                        End If

                                        'lato destro motore
                                    Else
                                        ' On the resisting face the signed values all go into
                                        ' FXris and Mris. The breakdown flips the convention:
                                        ' positive wave or flow counts as resisting, negative as
                                        ' driving.
                                        FXris += Ui_c2
                                        Mris += Ui_c2 * (a1 - Yc)

                                        FXris += Uloadi
                                        Mris += Uloadi * (a1 - Yc)

                                        FXris += Uflowi
                                        Mris += Uflowi * (a1 - Yc)

                                        tFXres_Water += Ui_c2
                                        tMres_WaterX += Ui_c2 * (a1 - Yc)

                                        If Uloadi > 0 Then
                                            tFX_RES_Wave += Math.Abs(Uloadi)
                                            tM_FX_RES_Wave += Math.Abs(Uloadi) * (a1 - Yc)

                                        ElseIf Uloadi < 0 Then
                                            tFX_DR_Wave += Math.Abs(Uloadi)
                                            tM_FX_DR_Wave += Math.Abs(Uloadi) * (a1 - Yc)
                                        End If

                                        If Uflowi > 0 Then
                                            tFX_RES_FLOW += Math.Abs(Uflowi)
                                            tMres_FlowX += Math.Abs(Uflowi) * (a1 - Yc)
                                        ElseIf Uflowi < 0 Then
                                            tFX_DR_FLOW += Math.Abs(Uflowi)
                                            tMdr_FlowX += Math.Abs(Uflowi) * (a1 - Yc)
                                        End If


                                    End If

                                Else
                                    'lato sinistro motore
                                    If R.RL(j).xDir(i) = -1 Then
                                        If R.UseDriveAtBackEdge = False Then

                                            FXdri += Ui_c2
                                            Mdri += Ui_c2 * (a1 - Yc)

                                            FXdri += Uloadi
                                            Mdri += Uloadi * (a1 - Yc)

                                            tFXdrive_Water += Ui_c2
                                            tMdr_WaterX += Ui_c2 * (a1 - Yc)

                                            FXdri += Uflowi
                                            Mdri += Uflowi * (a1 - Yc)
                                        End If

                                        If Uloadi > 0 Then
                                            tFX_DR_Wave += Uloadi
                                            tM_FX_DR_Wave += Uloadi * (a1 - Yc)

                                        ElseIf Uloadi < 0 Then
                                            tFX_RES_Wave += Math.Abs(Uloadi)
                                            tM_FX_RES_Wave += Math.Abs(Uloadi) * (a1 - Yc)
                                        End If

                                        If Uflowi > 0 Then
                                            tFX_DR_FLOW += Uflowi
                                            tMdr_FlowX += Uflowi * (a1 - Yc)
                                        ElseIf Uflowi < 0 Then
                                            tFX_RES_FLOW += Math.Abs(Uflowi)
                                            tMres_FlowX += Math.Abs(Uflowi) * (a1 - Yc)
                                        End If

                                        'lato destro resistente
                                    Else
                                        FXris += Ui_c2
                                        Mris += Ui_c2 * (a1 - Yc)

                                        FXris += Uloadi
                                        Mris += Uloadi * (a1 - Yc)

                                        FXris += Uflowi
                                        Mris += Uflowi * (a1 - Yc)

                                        tFXres_Water += Ui_c2
                                        tMres_WaterX += Ui_c2 * (a1 - Yc)

                                        If Uloadi > 0 Then
                                            tFX_RES_Wave += Math.Abs(Uloadi)
                                            tM_FX_RES_Wave += Math.Abs(Uloadi) * (a1 - Yc)
                                        ElseIf Uloadi < 0 Then
                                            tFX_DR_Wave += Math.Abs(Uloadi)
                                            tM_FX_DR_Wave += Math.Abs(Uloadi) * (a1 - Yc)
                                        End If

                                        If Uflowi > 0 Then
                                            tFX_RES_FLOW += Math.Abs(Uflowi)
                                            tMres_FlowX += Math.Abs(Uflowi) * (a1 - Yc)
                                        ElseIf Uflowi < 0 Then
                                            tFX_DR_FLOW += Math.Abs(Uflowi)
                                            tMdr_FlowX += Math.Abs(Uflowi) * (a1 - Yc)

                                        End If
                                    End If
                                End If

                                ' Horizontal applied load over the vertical projection, split by
                                ' the same face rule. DR_Side <= 0 adds it signed and DR_Side > 0
                                ' adds its magnitude, so Qxi = -3 adds -3 in the first case and 3
                                ' in the second.
                                Qxi = 0.5 * (R.RL(j).qx(i, MyN) + R.RL(j).qx(i + 1, MyN)) * dxv

                                If Qxi <> 0 Then
                                    If DR_Side <= 0 Then
                                        If R.RL(j).xDir(i) = 1 Then
                                            If R.UseDriveAtBackEdge = False Then
                                                FXdri += Qxi
                                                Mdri += Qxi * (a1 - Yc)

                                                tFXdrive_Loads += Qxi
                                                tMdrive_loadsX += Qxi * (a1 - Yc)
                                            End If
                                        Else
                                            FXris += Qxi
                                            Mris += Qxi * (a1 - Yc)

                                            tFXres_Loads += Qxi
                                            tMres_LoadsX += Qxi * (a1 - Yc)
                                        End If
                                    Else
                                        If R.RL(j).xDir(i) = -1 Then
                                            If R.UseDriveAtBackEdge = False Then
                                                FXdri += Math.Abs(Qxi)
                                                Mdri += Math.Abs(Qxi) * (a1 - Yc)

                                                tFXdrive_Loads += Math.Abs(Qxi)
                                                tMdrive_loadsX += Math.Abs(Qxi) * (a1 - Yc)
                                            End If
                                        Else
                                            FXris += Math.Abs(Qxi)
                                            Mris += Math.Abs(Qxi) * (a1 - Yc)

                                            tFXres_Loads += Math.Abs(Qxi)
                                            tMres_LoadsX += Math.Abs(Qxi) * (a1 - Yc)
                                        End If
                                    End If
                                End If
                            Next i

                        End If

                    End If
                End If

                ' Side rows, and rows without IsAtBot, jump past the Calculate_Wall_Mov branch.
                GoTo SkipJ

Calculate_Wall_Mov:

                ' Rows in this branch are not checked for coinciding end points; a single-point
                ' row simply runs no segments.
                If R.RL(j).xp Is Nothing = True Then GoTo SkipJ
                Cols = R.RL(j).xp.GetUpperBound(0)

                For i = 0 To Cols - 1

                    yr = Math.Abs(R.RL(j).xp(i + 1) - R.RL(j).xp(i))
                    dxv = Math.Abs(R.RL(j).yp(i + 1) - R.RL(j).yp(i))

                    x0 = (R.RL(j).xp(i + 1) + R.RL(j).xp(i)) * 0.5


                    a1 = (R.RL(j).yp(i + 1) + R.RL(j).yp(i)) * 0.5

                    Uc2_i = (R.RL(j).up(i, MyN) + R.RL(j).up(i + 1, MyN)) * 0.5 * yr

                    Uloadi = (R.RL(j).uWave(i, MyN) + R.RL(j).uWave(i + 1, MyN)) * 0.5 * yr

                    ' Here the vertical water and wave resultants drive: they add to Ndri, which
                    ' Nres subtracts. Mdri takes the water moment as a magnitude, positive on
                    ' either side of Xc. Example: Uc2_i = 8 at x0 = 6 with Xc = 4 adds 16 to Mdri.
                    Ndri += Uc2_i
                    Ndri += Uloadi

                    Mdri += Math.Abs(Uc2_i * (Xc - x0))

                    ' Positive wave goes to the uplift breakdown and to Mdri; zero or negative
                    ' wave goes to the resisting breakdown and to Mris, all as magnitudes. Ndri
                    ' above has already taken the signed value.
                    If Uloadi > 0 Then
                        tFVwave_UP += Math.Abs(Uloadi)
                        tMDR_waveUP += Math.Abs(Uloadi) * (Math.Abs(Xc - x0))
                        Mdri += Math.Abs(Uloadi * (Xc - x0))
                    Else
                        tFV_RES_wave += Math.Abs(Uloadi)
                        tMres_waveY += Math.Abs(Uloadi) * (Math.Abs(Xc - x0))
                        Mris += Math.Abs(Uloadi * (Xc - x0))
                    End If


                    ' tFYwater_UP and tMdr_WaterY are filled only in this branch.
                    If Uc2_i <> 0 Then
                        tFYwater_UP += Uc2_i
                        tMdr_WaterY += Uc2_i * Math.Abs(Xc - x0)
                    End If


                    ' Only segments with height add horizontal water and wave, using the same xDir
                    ' face rule as side rows. These horizontal terms add no moment and are not
                    ' gated by UseDriveAtBackEdge.
                    If dxv > 0 Then 'verticali
                        Uc2_i = 0.5 * (R.RL(j).up(i, MyN) + R.RL(j).up(i + 1, MyN)) * dxv
                        If DR_Side <= 0 Then
                            If R.RL(j).xDir(i) = 1 Then
                                FXdri += Uc2_i
                                tFXdrive_Water += Uc2_i
                            Else
                                FXris += Uc2_i
                                tFXres_Water += Uc2_i
                            End If
                        Else
                            If R.RL(j).xDir(i) = -1 Then
                                FXdri += Uc2_i
                                tFXdrive_Water += Uc2_i
                            Else
                                FXris += Uc2_i
                                tFXres_Water += Uc2_i
                            End If
                        End If

                        Uloadi = 0.5 * (R.RL(j).uWave(i, MyN) + R.RL(j).uWave(i + 1, MyN)) * dxv

                        If Uloadi <> 0 Then
                            If DR_Side <= 0 Then
                                If R.RL(j).xDir(i) = 1 Then
                                    FXdri += Uloadi
                                    tFX_DR_Wave += Uloadi
                                Else
                                    FXris += Uloadi
                                    tFX_RES_Wave += Uloadi
                                End If
                            Else
                                If R.RL(j).xDir(i) = -1 Then
                                    FXdri += Uloadi
                                    tFX_DR_Wave += Uloadi
                                Else
                                    FXris += Uloadi
                                    tFX_RES_Wave += Uloadi
                                End If
                            End If
                        End If

                    End If
                Next i
SkipJ:
            Next j

            ' The friction moment and vertical friction from the driving thrust join the resisting
            ' side, and driving vertical loads are netted off Nres. Example: Nrisi = 120, Ndri =
            ' 20 and tFY_soilXY = 5 give Nres = 105.
            Mres = Mris + tMres_SoilXY
            Mdr = Mdri

            Nres = Nrisi - Ndri + tFY_soilXY
            FXdr = FXdri
            FXres = FXris

            ' The breakdown outputs are copied from the running sums. Of these, only tMres_SoilXY
            ' and tFY_soilXY also feed the totals above.
            FXres_SoilX = tFXres_SoilX
            FXdrive_SoilX = tFXdrive_SoilX
            FXres_Water = tFXres_Water
            FXdrive_Water = tFXdrive_Water
            FXres_Loads = tFXres_Loads
            FXdrive_Loads = tFXdrive_Loads
            Mdrive_loadsY = tMdrive_loadsY
            Mres_LoadsY = tMres_LoadsY
            Mdrive_loadsX = tMdrive_loadsX
            Mres_LoadsX = tMres_LoadsX
            Mres_SoilX = tMres_SoilX
            Mres_SoilY = tMres_SoilY
            Mdr_SoilX = tMdr_SoilX
            Mdr_WaterX = tMdr_WaterX
            Mdr_WaterY = tMdr_WaterY
            Mres_WaterX = tMres_WaterX
            Mres_WaterY = tMres_WaterY
            Mres_SoilXY = tMres_SoilXY
            FYwater_UP = tFYwater_UP
            FY_soilXY = tFY_soilXY
            Ndr_Loads = tNdr_Loads
            Nres_Loads = tNres_Loads
            Nres_Soil = tNres_Soil
            Nres_Water = tNres_Water
            FV_RES_wave = tFV_RES_wave
            Mres_waveY = tMres_waveY
            FVwave_UP = tFVwave_UP
            MDR_waveUP = tMDR_waveUP
            FX_DR_Wave = tFX_DR_Wave
            FX_RES_Wave = tFX_RES_Wave
            M_FX_DR_Wave = tM_FX_DR_Wave
            M_FX_RES_Wave = tM_FX_RES_Wave
            FX_DR_FLOW = tFX_DR_FLOW
            FX_RES_FLOW = tFX_RES_FLOW
            Mdr_FlowX = tMdr_FlowX
            Mres_FlowX = tMres_FlowX
        Catch ex As Exception

        End Try

    End Sub

End Module

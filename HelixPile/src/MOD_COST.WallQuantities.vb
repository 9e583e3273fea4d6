Imports System.Math
Imports DevExpress.Utils.Filtering.Internal
Imports DevExpress.DataProcessing.InMemoryDataProcessor
Imports DeepEx2.ProjectCreator

Partial Module MOD_COST
    ''' <summary>
    ''' Fills the quantity fields of SC for one wall: steel, sheet, concrete, tremie (split into
    ''' rock and soil) and rebar. Results are per unit run of wall unless PerLength or
    ''' OptUseUserLength sets Fac_Unit, and OptUseUserLength wins when both are set.
    ''' </summary>
    Public Sub Calculate_Wall_Quantities(ByRef W As Wall, ByRef SC As StageCost, ByRef C As COST, ByRef B As Boring,
                                         ByRef PerLength As Boolean, ByRef MyI As ProjectInformation,
                                         ByRef Hexc As Double, ByRef R As RT_Wall, ByRef WallLength As Double,
                                         ByVal OptConsiderAsSecondary As Boolean, ByRef OptUseUserLength As Boolean,
                                         ByRef UserLength As Double, ByRef Wi As WallInstance, ByRef P3 As Project3D_Deep)
        Dim UnitSys As Integer = MyI.UnitSystem
        Dim re As Double
        Dim Qwall_SW_Steel_A As Double 'steel beam x-sectional area
        Dim Qwall_SW_Steel_L As Double 'steel beam length parallel to the axis of the wall
        Dim Qwall_SW_Lpile As Double 'total length of piles of type w
        Dim Qwall_SW_Steel_V As Double 'steel volume 
        Dim Qwall_SW_Sheet_A As Double
        Dim Qwall_SW_Lagging_A As Double = 0
        Dim Qwall_RF_hC As Double = 0
        Dim Qwall_RF_tC As Double = 0
        Dim Qwall_SW_Tremie_V As Double 'volume of tremie concrete poured
        Dim Qwall_SW_Conc_V As Double 'volume of concrete for plain concrete wall
        Dim Qwall_SW_Rebar_V As Double 'volume of rebar for this wall (in long, kips)
        Dim i, j As Integer
        Dim Conv_LD As Double = MyI.ConvLD 'feet, in, cm (to change rebar distance units into cubic distance units)
        Dim Conv_DX As Double = MyI.ConvDX ^ 2 'feet2, in2, cm2 (to change steel and sheet areas to square distance units)
        Dim ToTon As Double
        ' Steel unit weight: 7850 kg/m3 metric, replaced by 490 lb/ft3 for US units. ToTon then
        ' gives metric tonnes (x0.001) or short tons (x1/2000).
        Dim PW_Steel As Integer = 7850 'I'll model SW and for simplicity, all pile walls are concrete and all secant walls are SW
        Dim k As Integer
        If MyI.UnitSystem = 1 Then
            ToTon = 0.0005
            PW_Steel = 490
        Else
            ToTon = 0.001
        End If
        Dim Qwall_sheet_L As Double = 0  'SHEET pile length... only for sheet pile walls
        Dim Qwall_sheet_Area As Double = 0 'used for sheetting quantities and costs (and land-dispoal)
        Dim Fac_Unit As Double = 1 'multiplier to convert unit quantities
        Select Case (W.WallType)
            Case 0 'Pile Wall
                ' Pile length per unit run of wall. Example: piles 10 long at spacing 2 give 5 per
                ' unit run.
                Qwall_SW_Lpile = WallLength / W.S
                If W.UseReinforcement = False Then
                    Qwall_SW_Steel_L = WallLength / W.S
                Else
                    Qwall_SW_Steel_L = 0
                End If
                ' The lagging height per unit run becomes an area once Fac_Unit is applied.
                Qwall_SW_Lagging_A = Hexc
            Case 1
                Qwall_SW_Steel_L = 0
                Qwall_sheet_L = WallLength
                Qwall_sheet_Area = WallLength
            Case 2 'secant pile wall
                ' Secant walls have two piles per spacing, hence the factor 2. The concrete volume
                ' below uses 2 / W.S for the same reason.
                Qwall_SW_Lpile = 2 * WallLength / W.S
                If W.UseReinforcement = False Then
                    Qwall_SW_Steel_L = WallLength / W.S
                Else
                    Qwall_SW_Steel_L = 0
                End If
            Case 3 'contiguous pile wall
                Qwall_SW_Lpile = WallLength / W.S
                If W.UseReinforcement = False Then
                    Qwall_SW_Steel_L = WallLength / W.S
                Else
                    Qwall_SW_Steel_L = 0
                End If
            Case 4 'slurry wall
                Qwall_SW_Steel_L = 0
            Case 5 'limestone wall
                Qwall_SW_Lpile = WallLength / W.S
                Qwall_SW_Steel_L = WallLength / W.S
            Case 7
                Qwall_SW_Steel_L = 0
            Case 8, 9 'combined wall and box sheet wall
                Qwall_SW_Steel_L = 0
                Qwall_sheet_L = WallLength
                Qwall_sheet_Area = WallLength
        End Select

        If PerLength = True Then Fac_Unit = C.Exc_L
        If OptUseUserLength = True Then Fac_Unit = UserLength

        Qwall_SW_Steel_L *= fac_unit
        Qwall_SW_Lpile *= fac_unit
        Qwall_sheet_Area *= fac_unit
        Qwall_SW_Lagging_A *= fac_unit

        SC.Qwall_Lagging_A = Qwall_SW_Lagging_A
        SC.Qwall_Steel_L = Qwall_SW_Steel_L
        SC.Qwall_Lpile = Qwall_SW_Lpile

        'calc steel ammount 
        Qwall_SW_Steel_V = Qwall_SW_Steel_L * W.Beam.A * Conv_DX * PW_Steel * ToTon
        ' Two channels per pile, so the weight of one section is counted twice.
        If W.UseDoubleChannel = True Then Qwall_SW_Steel_V *= 2
        SC.Qwall_Steel_W = Qwall_SW_Steel_V

        'calc sheeting amount 
        Qwall_SW_Sheet_A = W.Sheet.A * Qwall_sheet_L * Fac_Unit * Conv_DX * PW_Steel * ToTon
        ' Combined walls (8) and box sheets (9) replace the plain sheet section area. The sheet
        ' length still comes from the first Select.
        If W.WallType = 8 Then
            Qwall_SW_Sheet_A = W.CombinedSheet.A * Qwall_sheet_L * Fac_Unit * Conv_DX * PW_Steel * ToTon
        End If
        If W.WallType = 9 Then
            Qwall_SW_Sheet_A = W.MyBoxSheet.SheetEquivalent.A * Qwall_sheet_L * Fac_Unit * Conv_DX * PW_Steel * ToTon
        End If
        SC.Qwall_Sheet_W = Qwall_SW_Sheet_A

        'calc concrete ammount (Since all secant walls are assumed to be RC, I will calc SW explicitly)
        Dim Qwall_Conc_VSECONDARY As Double = 0
        Dim Qwall_Tremie_VSECONDARY As Double = 0
        Dim Qwall_Tremie_Vrock As Double = 0
        Dim Qwall_Tremie_Vsoil As Double = 0

        Select Case W.WallType
            Case 0 'pile wall
                If W.UseReinforcement = False Then
                    If C.C_WALL.SP_Type = 0 Then
                        Qwall_SW_Conc_V = 0
                    ElseIf C.C_WALL.SP_Type = 1 Then
                        Qwall_SW_Conc_V = PI * (W.W ^ 2 / 4) * WallLength
                        Qwall_SW_Conc_V *= (1 / W.S)
                    End If
                    ' Both widths are rounded to 2 decimals so that small unit-conversion noise
                    ' does not count as the pile being wider than the beam. When it is wider, the
                    ' full cylinder is charged whatever SP_Type says.
                    If Round(W.W, 2) > Round(W.Beam.D * P3.GeneralInfo.ConvDX, 2) Then
                        Qwall_SW_Conc_V = PI * (W.W ^ 2 / 4) * WallLength
                        Qwall_SW_Conc_V *= (1 / W.S)
                    End If
                Else
                    Qwall_SW_Conc_V = PI * (W.W ^ 2 / 4) * WallLength
                    Qwall_SW_Conc_V *= (1 / W.S)
                End If
            Case 1 'sheet pile wall
                Qwall_SW_Conc_V = 0
            Case 2 'se2cant pile wall
                Qwall_SW_Conc_V = PI * (W.W ^ 2 / 4) * WallLength
                Qwall_SW_Conc_V *= (2 / W.S)
            Case 3 'contiguous pile wall
                Qwall_SW_Conc_V = PI * (W.W ^ 2 / 4) * WallLength
                Qwall_SW_Conc_V *= (1 / W.S)
            Case 4 'slurry wall
                Qwall_SW_Conc_V = 0
                Qwall_Tremie_VSECONDARY = WallLength * W.W
                ' The rock share is width times the wall length inside soil type 5. Soil is
                ' whatever is left, so it goes negative if the rock length exceeds WallLength.
                re = L_ROCK_WALL(Wi, B, MyI, P3)
                Qwall_Tremie_Vrock = W.W * re
                Qwall_Tremie_Vsoil = Qwall_Tremie_VSECONDARY - Qwall_Tremie_Vrock
            Case 5 'limestone wall
                Qwall_Tremie_VSECONDARY = WallLength * W.W
                re = L_ROCK_WALL(Wi, B, MyI, P3)
                Qwall_Tremie_Vrock = W.W * re
                Qwall_Tremie_Vsoil = Qwall_Tremie_VSECONDARY - Qwall_Tremie_Vrock
            Case 7
                Try
                    ' If the region area throws, concrete stays 0 for this wall type.
                    re = Region_Area(R.X, R.Y, True)
                    Qwall_SW_Conc_V = re
                Catch ex As Exception
                End Try
            Case 8 'combined wall 
                Qwall_SW_Conc_V = 0
        End Select

        'now add the over coefficient
        Qwall_SW_Conc_V *= Fac_Unit
        Qwall_Tremie_VSECONDARY *= Fac_Unit
        Qwall_Tremie_Vrock *= Fac_Unit
        Qwall_Tremie_Vsoil *= Fac_Unit

        ' SW_Over is a percent overage: 10 multiplies the volumes by 1.1.
        Qwall_SW_Conc_V *= (1 + C.C_WALL.SW_Over / 100)
        Qwall_Tremie_VSECONDARY *= (1 + C.C_WALL.SW_Over / 100)
        Qwall_Tremie_Vrock *= (1 + C.C_WALL.SW_Over / 100)
        Qwall_Tremie_Vsoil *= (1 + C.C_WALL.SW_Over / 100)

        Select Case UnitSys
            Case 1
                ' US volumes are cubic feet here; dividing by 27 gives cubic yards. The metric
                ' case leaves values unchanged.
                Qwall_SW_Conc_V *= (1 / 27)
                Qwall_Tremie_VSECONDARY *= (1 / 27)
                Qwall_Tremie_Vrock *= (1 / 27)
                Qwall_Tremie_Vsoil *= (1 / 27)
            Case 2
        End Select
        ' A secondary wall keeps its concrete but gets no tremie or trench quantity, so none of
        ' that is costed for it later.
        If OptConsiderAsSecondary = True Then
            Qwall_Tremie_VSECONDARY = 0
            Qwall_Tremie_Vsoil = 0
            Qwall_Tremie_Vrock = 0
        End If
        SC.Qwall_Conc_V = Qwall_SW_Conc_V
        SC.Qwall_Tremie_V = Qwall_Tremie_VSECONDARY
        SC.Qwall_Tremie_Vrock = Qwall_Tremie_Vrock
        SC.Qwall_Tremie_Vsoil = Qwall_Tremie_Vsoil

        'calc rebar ammount 
        Dim Qwall_RF_V As Double 'volume of rebar for this wall (in long, kips)
        Dim RebarLength As Double
        RebarLength = WallLength
        Qwall_RF_V = 0
        Qwall_RF_hC = 0
        Select Case W.WallType
            Case 0 'pile wall
                If W.UseReinforcement = False Then
                    Qwall_RF_hC = 0
                ElseIf W.UsePlainConcrete = False Then
                    Qwall_RF_hC = W.Diaphragm(0).RStop(0).Ast * C.C_SLB.Mties 'top rebar
                Else
                    Qwall_RF_hC = 0 'it does not have use rebar. So it should not be in the list of rebar quantities for tehse tonnages
                End If
            Case 1 'sheet pile wall
                Qwall_RF_hC = 0
            Case 2 'se2cant pile wall
                If W.UseReinforcement = False Then
                    Qwall_RF_hC = 0
                ElseIf W.UsePlainConcrete = False Then
                    Qwall_RF_hC = W.Diaphragm(0).RStop(0).Ast * C.C_SLB.Mties 'top rebar
                Else
                    Qwall_RF_hC = 0
                End If
            Case 3 'contiguous pile wall
                If W.UseReinforcement = False Then
                    Qwall_RF_hC = 0
                ElseIf W.UsePlainConcrete = False Then
                    Qwall_RF_hC = W.Diaphragm(0).RStop(0).Ast * C.C_SLB.Mties 'top rebar
                Else
                    Qwall_RF_hC = 0 'it does not have use rebar. So it should not be in the list of rebar quantities for tehse tonnages
                End If
            Case 4 'slurry wall
                ' Top and bottom bar areas are summed, scaled by the user multiplier and spread
                ' over spacing W.S.
                Qwall_RF_hC = W.Diaphragm(0).RSbot(0).Ast + W.Diaphragm(0).RStop(0).Ast
                Qwall_RF_hC *= C.C_WALL.SW_RebarMatMultiplier
                Qwall_RF_hC /= W.S
            Case 5 'limestone wall
                Qwall_RF_hC = 0
            Case 7
                Try
                    For i = 0 To R.RebarSets.Count - 1
                        If R.REB_Use(i) = True Then
                            ' A zero spacing skips that set's bar area, so it cannot divide by
                            ' zero, but the set's length still counts in RebarLength.
                            If R.REB_S(i) <> 0 Then
                                Qwall_RF_hC += R.REB_Ast(i) * Conv_LD / R.REB_S(i)
                            End If
                            j = R.RL(i).XP.GetUpperBound(0)
                            RebarLength += Math.Sqrt(Math.Pow(R.RL(i).XP(j) - R.RL(i).XP(0), 2) +
                                                     Math.Pow(R.RL(i).YP(j) - R.RL(i).YP(0), 2))
                        End If
                    Next i
                    ' RebarLength here is WallLength plus the chord length of every used rebar
                    ' set, so the shrinkage steel is spread over that total length. If an
                    ' exception is thrown, hC keeps only the sets summed before it.
                    Qwall_RF_hC += R.REB_ShrinkAS / RebarLength
                Catch ex As Exception
                End Try
            Case 8 'secondry wall
                Qwall_RF_hC = 0
        End Select
        ' Conv_DX is applied once here to the summed hC, so every case above must leave hC in the
        ' same raw area units.
        Qwall_RF_hC *= Conv_DX

        'the above quantity has unit weights (hC) (in kips over unit length).
        Qwall_RF_V = Qwall_RF_hC * RebarLength * fac_unit * PW_Steel * ToTon
        SC.Qwall_Rebar_W = Qwall_RF_V

    End Sub
    ''' <summary>
    ''' Returns the length of the wall that lies inside layers of soil type 5. Layers are 1-based;
    ''' each layer's bottom is the next layer's top, and the last layer ends at MyI.Bottom.
    ''' </summary>
    Public Function L_ROCK_WALL(ByRef W As WallInstance, ByRef B As Boring, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep) As Double

        Dim L_ROCK As Double = 0

        'Let's determine if the wall terminates within the rock
        Dim Lay As Integer
        Dim x As Integer = B.Nlayers
        Dim ELT, ELB As Double
        If x = 1 Then
            Lay = 1
            If P3.Soils(B.MyLayers(Lay).LayerIndx).SoilType = 5 Then
                ELT = B.MyLayers(Lay).EL 'top elev of layer
                ELB = MyI.Bottom 'bot elev of layer
                'In section
                If ELT >= W.Top And ELB < W.Top Then
                    L_ROCK += W.Top - Max(ELB, W.Top - W.L)
                End If
                'Bottom in section
                If ELT < W.Top And ELT > W.Top - W.L Then
                    L_ROCK += ELT - Max(ELB, W.Top - W.L)
                End If
            End If
        End If

        'Top layer ELEV is always ground! that is a lot of complication of the code!
        'the following is problematic since the dadata for first layer is not the ground there!...
        If x > 1 Then
            For Lay = 1 To x - 1 Step 1
                If P3.Soils(B.MyLayers(Lay).LayerIndx).SoilType = 5 Then
                    ELT = B.MyLayers(Lay).EL 'top elev of layer
                    ELB = B.MyLayers(Lay + 1).EL 'bot elev of layer
                    'In section
                    If ELT >= W.Top And ELB < W.Top Then
                        L_ROCK += W.Top - Max(ELB, W.Top - W.L)
                    End If
                    'Bottom in section
                    If ELT < W.Top And ELT > W.Top - W.L Then
                        L_ROCK += ELT - Max(ELB, W.Top - W.L)
                    End If
                End If
            Next Lay
            Lay = x
            If P3.Soils(B.MyLayers(Lay).LayerIndx).SoilType = 5 Then
                ELT = B.MyLayers(Lay).EL 'top elev of layer
                ELB = MyI.Bottom 'bot elev of layer
                'In section
                If ELT >= W.Top And ELB < W.Top Then
                    L_ROCK += W.Top - Max(ELB, W.Top - W.L)
                End If
                'Bottom in section
                If ELT < W.Top And ELT > W.Top - W.L Then
                    L_ROCK += ELT - Max(ELB, W.Top - W.L)
                End If
            End If
        End If
        L_ROCK_WALL = L_ROCK
    End Function
    ''' <summary>
    ''' Same rock-length rule as L_ROCK_WALL, but with the wall top and bottom elevations given
    ''' directly.
    ''' </summary>
    Public Function L_ROCK_WALLitem(ByRef B As Boring, ByRef MyI As ProjectInformation, ByRef Wtop As Double,
                                    ByRef Wbot As Double, ByRef P3 As Project3D_Deep) As Double
        Dim L_ROCK As Double = 0
        'Let's determine if the wall terminates within the rock
        Dim Lay As Integer
        Dim x As Integer = B.Nlayers
        Dim ELT, ELB As Double
        If x = 1 Then
            Lay = 1
            If P3.Soils(B.MyLayers(Lay).LayerIndx).SoilType = 5 Then
                ELT = B.MyLayers(Lay).EL 'top elev of layer
                ELB = MyI.Bottom 'bot elev of layer
                'In section
                If ELT >= Wtop And ELB < Wtop Then
                    L_ROCK += Wtop - Max(ELB, Wbot)
                End If
                'Bottom in section
                If ELT < Wtop And ELT > Wbot Then
                    L_ROCK += ELT - Max(ELB, Wbot)
                End If
            End If
        End If

        'Top layer ELEV is always ground! that is a lot of complication of the code!
        'the following is problematic since the dadata for first layer is not the ground there!...
        If x > 1 Then
            For Lay = 1 To x - 1 Step 1
                If P3.Soils(B.MyLayers(Lay).LayerIndx).SoilType = 5 Then
                    ELT = B.MyLayers(Lay).EL 'top elev of layer
                    ELB = B.MyLayers(Lay + 1).EL 'bot elev of layer
                    'In section
                    If ELT >= Wtop And ELB < Wtop Then
                        L_ROCK += Wtop - Max(ELB, Wbot)
                    End If
                    'Bottom in section
                    If ELT < Wtop And ELT > Wbot Then
                        L_ROCK += ELT - Max(ELB, Wbot)
                    End If
                End If
            Next Lay
            Lay = x
            If P3.Soils(B.MyLayers(Lay).LayerIndx).SoilType = 5 Then
                ELT = B.MyLayers(Lay).EL 'top elev of layer
                ELB = MyI.Bottom 'bot elev of layer
                'In section
                If ELT >= Wtop And ELB < Wtop Then
                    L_ROCK += Wtop - Max(ELB, Wbot)
                End If
                'Bottom in section
                If ELT < Wtop And ELT > Wbot Then
                    L_ROCK += ELT - Max(ELB, Wbot)
                End If
            End If
        End If
        L_ROCK_WALLitem = L_ROCK
    End Function
    ''' <summary>
    ''' Computes quantities and then costs for one wall at stage MyN. The lagging height for that
    ''' stage is passed as Hexc, so it has to be computed first.
    ''' </summary>
    Public Sub CostCalc_Wall(ByVal Minst As Double, ByVal Mmat As Double, ByRef W As Wall,
                             ByRef C As COST, ByRef SC As StageCost, ByRef ST As List(Of Stage), ByRef MyN As Integer,
                             ByRef B As Boring, ByRef myI As ProjectInformation, ByRef R As RT_Wall,
                             ByRef OptConsiderAsSecondary As Boolean, ByRef OptUseUserLength As Boolean,
                             ByRef UserLength As Double, ByRef Wres As WallResults, ByRef WallLength As Double,
                             ByRef MyWi As WallInstance, ByRef P3 As Project3D_Deep)


        'user wants the user defined stage range to be the exc-L so recalculate wall quantities for each stage
        Dim A As Double 'briefly stores wall area
        Dim LaggingHeight As Double ' height of wall that is laggedr

        ' calculate quantities for lagging *********
        LaggingHeight = COST_CalculateLaggingHeight(MyN, Wres, ST(MyN))

        A = LaggingHeight
        'determine quantities for sections of wall paralell to section plane ******
        Calculate_Wall_Quantities(W, SC, C, B, C.Use_Length, myI,
                                  A, R, WallLength, OptConsiderAsSecondary, OptUseUserLength, UserLength,
                                  MyWi, P3)

        Dim UserLengthToUse As Double = WallLength
        If OptUseUserLength = True Then UserLengthToUse = CDbl(UserLength)

        CalculateIndividualWallCosts(Minst, Mmat, W, C, SC, myI, R, OptConsiderAsSecondary, UserLengthToUse)
    End Sub
    Public Sub CalculateIndividualWallCosts(ByVal Minst As Double, ByVal Mmat As Double, ByRef W As Wall, ByRef C As COST,
                                            ByRef SC As StageCost, ByRef myI As ProjectInformation, ByRef R As RT_Wall,
                                            ByRef OptWallIsSecondary As Boolean, ByRef WallLength As Double)
        Dim A, RockVol, Vsoil As Double
        Dim S As Double, MultFact As Double 'size multilpier and factor (for size factors)
        Dim M As Double = C.C_WALL.M
        Dim F As Double = C.C_WALL.F
        Dim UF As Double  'unit multiplying factor, conv(kips/ksy)
        ' UF rescales the 42 yield threshold from the first unit system into the project's system.
        UF = (UnitConvert(0).E) / (UnitConvert(myI.UnitSystem - 1).E)

        'calc prices for all items **********************
        'Stage cost* (mat or Inst) MULTIPLIERrs (user defined, secondary wall increment, energy cost)

        'find steel prices
        Dim Fy As Double
        Select Case myI.UnitSystem
            Case 1
                ' Yield at or below 42 is priced with the grade 36 steel rate; anything higher
                ' uses the grade 50 rate.
                If W.FySteel <= 42 Then
                    Fy = C.C_STR.Steel_C_36
                Else
                    Fy = C.C_STR.Steel_C_50
                End If
            Case Else
                If W.FySteel <= 42 * UF Then
                    Fy = C.C_STR.Steel_C_36
                Else
                    Fy = C.C_STR.Steel_C_50
                End If
        End Select
        SC.Cwall_MAT_Steel = SC.Qwall_Steel_W * Fy
        SC.Cwall_MAT_Steel *= Mmat
        SC.Cwall_MAT_Sheet = SC.Qwall_Sheet_W * C.C_WALL.SHP_MAT(C.C_WALL.SHP_Type)
        SC.Cwall_MAT_Sheet *= Mmat
        SC.Cwall_MAT_Conc = SC.Qwall_Conc_V * C.C_SLB.C_MAT
        SC.Cwall_MAT_Conc *= Mmat
        SC.Cwall_MAT_Tremie = SC.Qwall_Tremie_V * C.C_WALL.SW_Tremie_MAT
        SC.Cwall_MAT_Rebar = SC.Qwall_Rebar_W * C.C_SLB.R_MAT
        SC.Cwall_MAT_Lagging = SC.Qwall_Lagging_A * C.C_WALL.SP_Lagging_M
        SC.Cwall_MAT_Lagging *= Mmat

        '---------------------------------------------------------
        'stage item costs* (alter for obstruction)  *******
        Dim obs As Double = 1

        ' Secondary walls are priced by steel weight and concrete volume. They get no obstruction
        ' factor, since obs stays 1, and no size factor on steel.
        If OptWallIsSecondary = True Then
            SC.Cwall_INST_Steel = SC.Qwall_Steel_W * C.C_STR.INST
            SC.Cwall_INST_Conc = SC.Qwall_Conc_V * C.C_SLB.C_INST
        Else
            If C.C_WALL.Use_M_Obstruct = True Then obs = C.C_WALL.M_Obstruct
            If W.WallType = 0 Then
                If W.UseReinforcement = False Then
                    ' Unreinforced pile walls pay per beam length at the SP_Type rate. Reinforced
                    ' ones pay per pile length at the SP_INST(1) rate.
                    A = SC.Qwall_Steel_L * C.C_WALL.SP_INST(C.C_WALL.SP_Type)
                Else
                    A = SC.Qwall_Lpile * C.C_WALL.SP_INST(1)
                End If
            ElseIf W.WallType = 2 Then
                If W.UseReinforcement = False Then
                    A = SC.Qwall_Steel_L * C.C_WALL.SCP_INST(1)
                Else
                    A = SC.Qwall_Lpile * C.C_WALL.SCP_INST(1)
                End If
            ElseIf W.WallType = 3 Then
                If W.UseReinforcement = False Then
                    A = SC.Qwall_Steel_L * C.C_WALL.SCP_INST(0)
                Else
                    A = SC.Qwall_Lpile * C.C_WALL.SCP_INST(0)
                End If
            Else
                A = 0
            End If
            'QUESTION: WHY three different inst costs?:I shold give each diaphragm wall element just one inst costs and not 3? 28March2024 Solved
            SC.Cwall_INST_Steel = A
        End If

        '---------------------------------------------
        'FIX FOR SIZE FACTORS

        If C.C_WALL.Use_SizeFactors = True Then
            If OptWallIsSecondary = False Then
                Select Case W.WallType
                    Case 0 'pile walls
                        S = W.Beam.D
                        ' Size factor = F x (S / reference size) ^ M. Example: F 1, M 0.2 and S
                        ' twice the reference give about 1.149.
                        MultFact = F * (S / C.C_WALL.SP_ST_D) ^ M
                    Case 1 'sheet pile walls
                        S = WallLength
                        MultFact = F * (S / C.C_WALL.SHP_ST_D) ^ M
                    Case 2, 3 'secant/contigous pile walls
                        ' W.W is turned into the size units used by SCP_ST_D: divided by 12 for US
                        ' units, multiplied by 100 for metric.
                        If myI.UnitSystem = 1 Then S = W.W / 12
                        If myI.UnitSystem = 2 Then S = W.W * 100 'since model sizez seems to be in m 1/19/2022
                        MultFact = F * (S / C.C_WALL.SCP_ST_D) ^ M
                    Case 4, 5, 7 'soldier pile walls (diaphragm, limestone and soldier pile)
                        S = WallLength
                        MultFact = F * (S / C.C_WALL.SW_ST_D) ^ M
                End Select
                ' Clamping at 1 lets large sizes raise the cost but stops small sizes from
                ' discounting it.
                If C.C_WALL.DoNotAllowLessThan1 = True Then
                    MultFact = Math.Max(1, MultFact)
                End If
                SC.Cwall_INST_Steel *= MultFact
            End If
        End If
        SC.Cwall_INST_Steel *= (Minst * obs)
        If W.WallType = 0 And OptWallIsSecondary = False Then
            ' Primary pile walls with concrete are charged at the tremie placement rate. This
            ' overwrites any concrete installation cost set above.
            If SC.Qwall_Conc_V > 0 Then SC.Cwall_INST_Conc = SC.Qwall_Conc_V * Minst * C.C_WALL.SW_Tremie_INST
        End If

        SC.Cwall_INST_Sheet = SC.Qwall_Sheet_W * C.C_WALL.SHP_INST(C.C_WALL.SHP_Type)

        ' The sheet size factor applies to secondary walls as well; the rebar factor below does
        ' not.
        If C.C_WALL.Use_SizeFactors = True Then
            S = WallLength
            MultFact = F * (S / C.C_WALL.SHP_ST_D) ^ M
            If C.C_WALL.DoNotAllowLessThan1 = True Then
                MultFact = Math.Max(1, MultFact)
            End If
            SC.Cwall_INST_Sheet *= MultFact
        End If
        SC.Cwall_INST_Sheet *= (Minst * obs)

        'solder pile wall has rebar (2), plain concrete, and sheet pile walls have none
        If OptWallIsSecondary = False Then
            ' Only primary walls get the SW_M_R rebar multiplier.
            SC.Cwall_INST_Rebar = SC.Qwall_Rebar_W * C.C_SLB.R_INST * C.C_WALL.SW_M_R
        Else
            SC.Cwall_INST_Rebar = SC.Qwall_Rebar_W * C.C_SLB.R_INST
        End If

        If C.C_WALL.Use_SizeFactors = True And OptWallIsSecondary = False Then
            S = WallLength
            MultFact = F * (S / C.C_WALL.SW_ST_D) ^ M
            If C.C_WALL.DoNotAllowLessThan1 = True Then
                MultFact = Math.Max(1, MultFact)
            End If
            SC.Cwall_INST_Rebar *= MultFact
        End If


        SC.Cwall_INST_Rebar *= Minst
        SC.Cwall_INST_TrenchRock = SC.Qwall_Tremie_Vrock * C.C_WALL.SW_Trench_ROCK
        SC.Cwall_INST_TrenchSoil = SC.Qwall_Tremie_Vsoil * C.C_WALL.SW_Trench_SOIL
        If C.C_WALL.Use_SizeFactors = True Then
            S = WallLength
            MultFact = F * (S / C.C_WALL.SW_ST_D) ^ M
            If C.C_WALL.DoNotAllowLessThan1 = True Then
                MultFact = Math.Max(1, MultFact)
            End If
            SC.Cwall_INST_TrenchRock *= MultFact
            SC.Cwall_INST_TrenchSoil *= MultFact
        End If
        SC.Cwall_INST_Tremie = SC.Qwall_Tremie_V * C.C_WALL.SW_Tremie_INST * Minst
        SC.Cwall_INST_TrenchRock *= (Minst * obs)
        SC.Cwall_INST_TrenchSoil *= (Minst * obs)

        ' The trench total must be formed after the rock and soil parts have their size, Minst and
        ' obs factors.
        SC.Cwall_INST_Trench = SC.Cwall_INST_TrenchRock + SC.Cwall_INST_TrenchSoil
        SC.Cwall_INST_Lagging = SC.Qwall_Lagging_A * C.C_WALL.SP_Lagging_I
        SC.Cwall_INST_Lagging *= Minst

        'calc total costs for each element
        A = SC.Cwall_MAT_Steel + SC.Cwall_MAT_Conc + SC.Cwall_MAT_Rebar + SC.Cwall_MAT_Sheet + SC.Cwall_MAT_Tremie +
            SC.Cwall_MAT_Lagging
        SC.Cwall_MAT = A
        A = SC.Cwall_INST_Steel + SC.Cwall_INST_Rebar + SC.Cwall_INST_Sheet + SC.Cwall_INST_Trench +
            SC.Cwall_INST_Lagging + SC.Cwall_INST_Tremie + SC.Cwall_INST_Conc
        SC.Cwall_INST = A
        SC.Cwall = SC.Cwall_MAT + SC.Cwall_INST

    End Sub
    Public Sub StageCost_WallElement(ByVal Minst As Double, ByVal Mmat As Double, ByRef W As WallElement,
                                     ByRef C As COST, ByRef SC As StageCost, ByRef ST As List(Of Stage),
                                     ByRef MyN As Integer, ByRef B As Boring, ByRef myI As ProjectInformation,
                                     ByRef Windex As Integer, ByRef DS As DesignSection, ByRef OptUseUserLength As Boolean,
                                     ByRef UserLength As Double, ByRef P3 As Project3D_Deep)

        ' Only elements active at stage MyN and belonging to wall Windex are costed.
        If W.IsActive(MyN) = True Then
            If W.WallIndex = Windex Then
                'local var
                Dim TempSC As New StageCost
                Dim OptConsiderAsSecondary As Boolean = W.IsSecondaryElement(DS, P3.WallSections)
                'use old code here:
                Calculate_Wall_Quantities(P3.WallSections(W.WallProperty(MyN)), TempSC, C, B, C.Use_Length,
                                          myI, 0.0#, P3.RT_WallSections(0), W.Top - W.Bottom, OptConsiderAsSecondary,
                                          OptUseUserLength, UserLength, DS.Staging(Windex).MyWall, P3)

                CalculateIndividualWallCosts(Minst, Mmat, P3.WallSections(W.WallProperty(MyN)), C, TempSC, myI,
                                             P3.RT_WallSections(0), OptConsiderAsSecondary, W.Top - W.Bottom)

                'add to oversll Costs
                AddStageCostsForWallToOverAllCosts(SC, TempSC)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds every quantity and cost field of C into SC. A new StageCost field must be added here
    ''' too, or it is left out of the stage totals.
    ''' </summary>
    Public Sub AddStageCostsForWallToOverAllCosts(ByRef SC As StageCost, ByRef C As StageCost)
        'add to oversll Costs
        SC.Qwall_Lagging_A += C.Qwall_Lagging_A
        SC.Qwall_Steel_L += C.Qwall_Steel_L
        SC.Qwall_Lpile += C.Qwall_Lpile
        SC.Qwall_Steel_W += C.Qwall_Steel_W
        SC.Qwall_Sheet_W += C.Qwall_Sheet_W
        SC.Qwall_Conc_V += C.Qwall_Conc_V
        SC.Qwall_Tremie_V += C.Qwall_Tremie_V
        SC.Qwall_Tremie_Vrock += C.Qwall_Tremie_Vrock
        SC.Qwall_Tremie_Vsoil += C.Qwall_Tremie_Vsoil
        SC.Qwall_Rebar_W += C.Qwall_Rebar_W
        SC.Cwall_MAT_Steel += C.Cwall_MAT_Steel
        SC.Cwall_MAT_Sheet += C.Cwall_MAT_Sheet
        SC.Cwall_MAT_Conc += C.Cwall_MAT_Conc
        SC.Cwall_MAT_Tremie += C.Cwall_MAT_Tremie
        SC.Cwall_MAT_Rebar += C.Cwall_MAT_Rebar
        SC.Cwall_MAT_Lagging += C.Cwall_MAT_Lagging
        SC.Cwall_INST_Steel += C.Cwall_INST_Steel
        SC.Cwall_INST_Sheet += C.Cwall_INST_Sheet
        SC.Cwall_INST_Rebar += C.Cwall_INST_Rebar
        SC.Cwall_INST_TrenchRock += C.Cwall_INST_TrenchRock
        SC.Cwall_INST_TrenchSoil += C.Cwall_INST_TrenchSoil
        SC.Cwall_INST_Tremie += C.Cwall_INST_Tremie
        SC.Cwall_INST_Conc += C.Cwall_INST_Conc
        SC.Cwall_INST_Trench += C.Cwall_INST_Trench
        SC.Cwall_INST_Lagging += C.Cwall_INST_Lagging
        SC.Cwall_MAT += C.Cwall_MAT
        SC.Cwall_INST += C.Cwall_INST
        SC.Cwall += C.Cwall
    End Sub
    Public Sub Cost_AddAllWallElements(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef C As COST,
                                       ByRef SC As StageCost, ByVal Minst As Double, ByVal Mmat As Double,
                                       ByRef B As Boring, ByRef MyI As ProjectInformation, ByRef OptUseUserLength As Boolean,
                                       ByRef UserLength As Double, ByRef P3 As Project3D_Deep)
        If DS.WallElements.Count <> 0 Then
            For j As Integer = 0 To DS.WallElements.Count - 1 Step 1
                If DS.WallElements(j).IsActive(MyN) = True Then
                    ' Each element is passed its own WallIndex, so the index check inside
                    ' StageCost_WallElement always passes here.
                    StageCost_WallElement(Minst, Mmat, DS.WallElements(j), C, SC, DS.Staging(0).S, MyN, B, MyI,
                                          DS.WallElements(j).WallIndex, DS, OptUseUserLength,
                                          UserLength, P3)
                End If
            Next j
        End If
    End Sub
    ''' <summary>
    ''' Returns the height of wnall that will receive lagging
    ''' </summary>
    ''' <param name="MyN1"></param>
    ''' <param name="W"></param>
    ''' <param name="ST"></param>
    ''' <returns>Double</returns>
    ''' <remarks></remarks>
    Public Function COST_CalculateLaggingHeight(ByRef MyN1 As Integer, ByRef W As WallResults,
                                                ByRef ST As Stage) As Double
        'this function calculates the height of the laggong that should be added to the wall
        'height at a given stage.
        'LaggingHeight = Top wall elevation at stage - lowest excavation at any point up to that stage

        Dim ELExc As Double = ST.GetExcavationLevel
        ' Min keeps the height from going negative: top 100 with excavation at 85 gives 15, and
        ' excavation at 105 gives 0.
        Return ST.WallTopActive - Min(ST.WallTopActive, ELExc)
    End Function
End Module
'********** END MODULE ****************************************

Partial Module MOD_COST
#Region "Tiebacks"
    '*********************************************************
    '*
    '*        C_TIEBACKS (Procedure)
    '*
    '*        This routine calculates the quantities and costs
    '*        for tiebacks in each stage.
    Public Sub Calculate_TiebackCost(ByRef Minst As Double,
                                             ByRef Mmat As Double,
                                             ByRef MyN As Integer,
                                             ByRef STC As STageCOST,
                                             ByRef ST As MOD_StageClass.STage,
                                             ByRef SP As System.Collections.Generic.List(Of Support),
                                             ByRef B As MOD_BoringClass.Boring,
                                             ByRef C As COST,
                                             ByRef MyI As ProjectInformation,
                                             ByRef P3 As Project3D_Deep)

        'COST FUNCTIONS:
        'QUANTITES:
        'Grout INST (LE)  = f(TBanchor Grout Unit Volume (GRV), TBanchor Number (TB_N), Lfix)
        'Grout MAT_50  = f(Grout Unit Volume GRV), TBanchor Number (TB_N), Lfix)
        'Tiebacks Unit Free Length of stressing tendons (QUF)   = f(TBanchor Free and total length Lfree)
        'Tiebacks Unit Fixed Length of stressing tendons (QUL)  = f(TBanchor Fixed and total length Lfree)
        'Tiebacks Wt of Stressing tendons per unit free length (WT)  = f(TBanchor free unit weight)
        'Tiebacks Volume of Grout per unit fixed length (VT)  = f(TBanchor Number (TB_N), Fixed Area)
        'COSTS
        'C_TB_INST = Unit cost of drill, place grout, install strands (LF) per soil or rock
        'C_TB_MAT = Unit cost of grout, stressing tendons, headers (cubic ft of grout, per pound of tendon, each header)

        Dim StrDenom As Double                      'Conversions for units
        Dim Conv_Volume As Double
        Dim j As Integer                            'counter
        Dim L0_Tiebacks() As Double                 'Length of tiebacks in rock for all supports
        Dim UnitWeight As Double

        Dim TB_N() As Integer                        'Number of tiebacks in the bay
        Dim L_Free() As Double                       'Unit length of tiebacks in all layers in the bay
        Dim L_Fix() As Double                        'Unit length of tiebacks in the bay

        Dim WT() As Double                           'Unit weight of tendons for all bays
        Dim VT() As Double                           'Unit volume of grout for all bays
        Dim NT() As Double                           'Number of headers to be used

        Dim Lsum_free As Double                      'Sum of free length in bay
        Dim Lsum_fix As Double                       'Sum of length in rock in bay
        Dim Wsum As Double                           'Sum of steel strand per bay
        Dim Vsum As Double                           'Sum of grout per bay
        Dim Nsum As Double                           'Sum of headers in bay
        Dim Total_Mat As Double
        Dim SteelIndex As Integer
        Dim Fsteel As Double
        Dim Fconv As Double

        ' An empty support list leaves STC untouched. Bay indices run from 0 to MyN, and MyN must
        ' not exceed any support's IsActive bound.
        If SP.Count <> 0 Then
            'Initialize values
            UnitWeight = 7.85
            StrDenom = 1000.0#
            Conv_Volume = 1.0#

            If MyI.UnitSystem = UnitType.English Then
                UnitWeight = 0.245               'Unit weight of steel
                StrDenom = 1000.0#
                Conv_Volume = 27                 'Convert the volume of grout to cubic yards
            End If

            Try
                Dim n As Integer
                Dim iSup As Integer

                n = SP.Count - 1

                'Find out the number of bays.
                Dim N_Bays As Integer

                ' The bay count comes from SP(0) alone. Each support's IsActive must reach index
                ' MyN, or the lookup throws and the Catch zeroes the stage.
                N_Bays = SP(0).IsActive.GetUpperBound(0)
                ReDim TB_N(n)
                For j = 0 To n
                    If (SP(j).Type = Support.SupportType.Tieback) Then
                        If N_Bays > 0 And MyN > 0 Then

                            'Active tieback (multi-bays)
                            If (SP(j).IsActive(0)) Then
                                TB_N(j) = 1

                            End If
                            ' Counts each switch from inactive to active across bays 0..MyN, so
                            ' every separate active run is one installation. IsActive = T,F,T,T
                            ' gives TB_N = 2.
                            For iSup = 1 To MyN
                                If SP(j).IsActive(iSup) And (SP(j).IsActive(iSup - 1) = False) Then
                                    TB_N(j) = TB_N(j) + 1
                                End If
                            Next iSup
                        ElseIf (SP(j).IsActive(0)) Then
                            'Active tieback (single bay)
                            TB_N(j) = 1
                        End If
                    Else
                        TB_N(j) = 0
                    End If

                Next j

                ReDim L0_Tiebacks(n)
                ReDim L_Free(n)
                ReDim L_Fix(n)
                Dim Index As Integer

                For j = 0 To n
                    If TB_N(j) > 0 Then
                        'Find the length of the tieback embedded in rock
                        L0_Tiebacks(j) = Calculate_TiebackRock_L(B, SP(j), MyI, P3)

                        ' L_Fix first holds the total anchor length, so L_Free becomes the length
                        ' outside rock. L_Fix is scaled later but never summed into the stage
                        ' totals.
                        L_Fix(j) = SP(j).Lfree + SP(j).Lfix
                        L_Free(j) = L_Fix(j) - L0_Tiebacks(j)
                        ' When WallIndexEnd > 0, the soil length is the free length only and L_Fix
                        ' ends at zero.
                        If SP(j).WallIndexEnd > 0 Then
                            L_Fix(j) = SP(j).Lfree
                            L_Free(j) = SP(j).Lfree
                            L_Fix(j) = 0
                        End If
                    End If
                Next

                'Find the weight of stressing tendons and the volume of grout
                ReDim WT(n)
                ReDim VT(n)
                ReDim NT(n)
                For j = 0 To n
                    If TB_N(j) > 0 Then
                        WT(j) = P3.Tiebacks(SP(j).Index).Afree * (MyI.ConvDX) ^ 2 * (SP(j).Lfix + SP(j).Lfree) * UnitWeight * StrDenom

                        Index = SP(j).Index

                        ' Grout in the fixed length fills the bore area less the tendon area, plus
                        ' the grout_Over percentage. For example, grout_Over = 10 multiplies it by
                        ' 1.1.
                        VT(j) = (MyI.ConvDX) ^ 2 * (P3.Tiebacks(Index).Afix - P3.Tiebacks(Index).Afree) * SP(j).Lfix * (1 + C.C_TB.grout_Over / 100.0#)
                        Dim AfreeTimber As Double

                        AfreeTimber = (MyI.ConvDX) ^ 2 * (Math.PI * P3.Tiebacks(Index).Dfix ^ 2 / 4.0# - P3.Tiebacks(Index).Afree)

                        If SP(j).WallIndexEnd > 0 Then
                            'No grout in free length
                            VT(j) = 0
                            AfreeTimber = 0
                        End If
                        ' Free-length grout gets no overbreak allowance. With WallIndexEnd > 0,
                        ' both parts are zero, so VT stays 0.
                        VT(j) += AfreeTimber * SP(j).Lfree
                    End If
                Next

                'Multiply the unit quantities by the number of tiebacks in the bay to find the total quantity
                Dim MyLNF1 As Double
                For j = 0 To n
                    If TB_N(j) > 0 Then

                        ' MyLNF1 is anchors per unit length of wall, or per Exc_Lsup when
                        ' Use_Length is set. S = 2 with Exc_Lsup = 30 gives 15. An S of zero
                        ' yields Infinity in Double division rather than an exception, so the
                        ' Catch does not see it.
                        If C.Use_Length Then
                            MyLNF1 = C.Exc_Lsup / SP(j).S
                        Else
                            MyLNF1 = 1 / SP(j).S
                        End If

                        VT(j) = VT(j) * (MyLNF1 * TB_N(j))
                        WT(j) = WT(j) * (MyLNF1 * TB_N(j))
                        L0_Tiebacks(j) = L0_Tiebacks(j) * (MyLNF1 * TB_N(j))
                        L_Free(j) = L_Free(j) * (MyLNF1 * TB_N(j))
                        L_Fix(j) = L_Fix(j) * (MyLNF1 * TB_N(j))
                        ' The header count is MyLNF1 alone and is not multiplied by TB_N.
                        NT(j) = MyLNF1

                    End If

                Next

                'Sum the quantities for the stage
                Lsum_free = 0.0#
                Lsum_fix = 0.0#
                Wsum = 0.0#
                Vsum = 0.0#
                Nsum = 0.0#
                For j = 0 To n
                    If TB_N(j) > 0 Then

                        Lsum_free = Lsum_free + L_Free(j)
                        ' The rock quantity sums L0_Tiebacks, not L_Fix.
                        Lsum_fix = Lsum_fix + L0_Tiebacks(j)
                        Wsum = Wsum + WT(j)
                        Vsum = Vsum + VT(j)
                        Nsum = Nsum + NT(j)

                    End If
                Next

                'Save the values for summing back by stage

                STC.Qtb_Lsoil = Lsum_free
                STC.Qtb_Lrock = Lsum_fix
                STC.Qtb_Wsteel = Wsum
                STC.Qtb_Vgrout = Vsum
                STC.Qtb_Nheader = Nsum

                STC.Ctb_INST = 0.0#
                STC.CTB_INST_Rock = 0.0#
                STC.Ctb_INST_Soil = 0.0#
                STC.Ctb_MAT_Steel = 0.0#

                'Calculate the installation cost of tiebacks in rock and soil

                For j = 0 To n
                    If TB_N(j) > 0 Then
                        If C.C_TB.UseSizeFactors = True Then
                            ' Lsum_free, Wsum and Vsum were already saved to STC above and are
                            ' reused here as the size factor and the soil and rock unit rates.
                            ' Example: f = 1, Dfix = 2 × ST_D, m = 0.5 gives a factor of 1.414.
                            Lsum_free = C.C_TB.f * (P3.Tiebacks(SP(j).Index).Dfix / C.C_TB.ST_D) ^ C.C_TB.m
                        Else
                            Lsum_free = 1.0#
                        End If

                        Wsum = C.C_TB.SC(C.C_TB.S_Type)

                        Vsum = C.C_TB.RC(C.C_TB.R_Type)

                        ' Rock installation is priced on the rock length and soil installation on
                        ' the remaining length, each at its own rate.
                        STC.CTB_INST_Rock = STC.CTB_INST_Rock + Lsum_free * Vsum * L0_Tiebacks(j)

                        STC.Ctb_INST_Soil = STC.Ctb_INST_Soil + Lsum_free * Wsum * L_Free(j)
                    End If
                Next

                'Calculate materials cost
                'Find the index for the strand material unit cost

                For j = 0 To n
                    If TB_N(j) > 0 Then

                        Fsteel = P3.Tiebacks(SP(j).Index).Fy

                        Fconv = 1.0#
                        If Not MyI.UnitSystem = UnitType.English Then Fconv = UnitConvert(0).E / UnitConvert(MyI.UnitSystem - 1).E

                        ' Fy bands are set in English units and scaled by Fconv into the active
                        ' unit system. A value exactly on a bound falls in the lower band, so 90
                        ' gives index 1 and 150 gives 2.
                        If Fsteel <= 65 * Fconv Then SteelIndex = 0
                        If Fsteel > 65 * Fconv And Fsteel <= 90 * Fconv Then SteelIndex = 1
                        If Fsteel > 90 * Fconv And Fsteel <= 175 * Fconv Then SteelIndex = 2
                        If Fsteel > 175 * Fconv Then SteelIndex = 3
                        Wsum = C.C_TB.Strand_MAT(SteelIndex)
                        Total_Mat += Wsum * WT(j)
                    End If
                Next
                STC.Ctb_MAT_Steel = Total_Mat
                ' Strand cost at 241 was priced on WT while it was still multiplied by StrDenom,
                ' so Strand_MAT applies to that scaled weight. Only the reported quantity is
                ' divided back here.
                STC.Qtb_Wsteel = STC.Qtb_Wsteel * (1 / StrDenom)
                ' Grout cost and install are priced on the volume before the Conv_Volume division.
                ' In English units, 54 cubic feet is priced per cubic foot but reported below as 2
                ' cubic yards.
                STC.Ctb_MAT_Grout = STC.Qtb_Vgrout * C.C_TB.grout_MAT
                STC.Ctb_INST_Grout = STC.Qtb_Vgrout * C.C_TB.grout_INST
                STC.Qtb_Vgrout = STC.Qtb_Vgrout * (1 / Conv_Volume)

                'Calculate the cost of the headers

                If C.C_TB.Use_Header = True Then
                    STC.Ctb_MAT_Header = STC.Qtb_Nheader * C.C_TB.Header
                Else
                    ' When headers are not used, the quantity is also cleared so that no count is
                    ' reported without a cost.
                    STC.Qtb_Nheader = 0.0#
                    STC.Ctb_MAT_Header = 0.0#
                End If

                'Multiply the unit mtl and install costs by the multipliers
                STC.Ctb_INST_Grout *= Minst
                STC.CTB_INST_Rock *= Minst
                STC.Ctb_INST_Soil *= Minst
                STC.Ctb_MAT_Grout *= Mmat
                STC.Ctb_MAT_Header *= Mmat
                STC.Ctb_MAT_Steel *= Mmat
                STC.Ctb_INST = STC.Ctb_INST_Grout + STC.CTB_INST_Rock + STC.Ctb_INST_Soil
                STC.Ctb_MAT = STC.Ctb_MAT_Grout + STC.Ctb_MAT_Header + STC.Ctb_MAT_Steel
                STC.Ctb = STC.Ctb_MAT + STC.Ctb_INST
            Catch oError As Exception
                STC.Qtb_Lsoil = 0.0#
                STC.Qtb_Wsteel = 0.0#
                STC.Qtb_Lrock = 0.0#
                STC.Qtb_Vgrout = 0.0#
                STC.Qtb_Nheader = 0.0#
                STC.Ctb_INST_Grout = 0.0#
                STC.CTB_INST_Rock = 0.0#
                STC.Ctb_INST_Soil = 0.0#
                STC.Ctb_MAT_Grout = 0.0#
                STC.Ctb_MAT_Header = 0.0#
                STC.Ctb_MAT_Steel = 0.0#
                STC.Ctb_INST = 0.0#
                STC.Ctb_MAT = 0.0#
                STC.Ctb = 0.0#

            End Try
        End If
    End Sub
    ''' <summary>
    ''' Returns 0 for any support that is not a tieback.
    ''' </summary>
    Public Function Calculate_TiebackRock_L(ByRef B As MOD_BoringClass.Boring, ByRef SP As MOD_Supports.Support, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep) As Double
        If SP.Type = Support.SupportType.Tieback Then
            Calculate_TiebackRock_L = Calculate_TiebackRock_L(B, SP.Lfree, SP.Lfix, SP.Z, SP.Angle, MyI, P3)
        End If
    End Function
    ''' <summary>
    ''' Sums the vertical overlap between the anchor's elevation span and rock layers, then converts
    ''' it to length along the anchor. Z = 100, total length 50 and Angle 30 give a span of 100 to
    ''' 75. Rock topping at 90 overlaps by 15, and 15 / sin 30 gives 30 along the anchor.
    ''' </summary>
    Public Function Calculate_TiebackRock_L(ByRef B As MOD_BoringClass.Boring, ByRef Lfree As Double, ByRef Lfix As Double, ByRef Z As Double, ByRef Angle As Double, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep) As Double
        Dim iLayer As Integer
        Dim ZTopY As Double
        Dim ZBotY As Double
        Dim ZTopYAngle As Double
        Dim ZBotYAngle As Double

        Dim dX As Double
        Dim MyBotElev As Double
        Dim MyTopElev As Double
        Dim nLayers As Integer
        ZTopY = Z
        ZBotY = Z - (Lfree + Lfix) * Math.Sin(Angle * Math.PI / 180)

        ' Sorting the two ends makes the result independent of the sign of Angle. The division at
        ' 373 uses Abs for the same reason.
        ZTopYAngle = Math.Max(ZTopY, ZBotY)
        ZBotYAngle = Math.Min(ZTopY, ZBotY)
        ZTopY = ZTopYAngle
        ZBotY = ZBotYAngle
        dX = ZTopY - ZBotY

        'Initialize variables
        Calculate_TiebackRock_L = 0.0#

        nLayers = B.Nlayers()
        ' A horizontal anchor has no vertical span and always gets zero rock length.
        If Not (ZTopY = ZBotY) Then

            '*************************************************
            '*   Layer 1

            If (nLayers = 1) Then
                iLayer = 1
                'Check layer 1
                If P3.Soils(B.MyLayers(iLayer).LayerIndx).SoilType = SoilType.Rock Then
                    MyTopElev = B.MyLayers(iLayer).EL
                    MyBotElev = MyI.Bottom
                    ' This layer contains the anchor head. The overlap runs from the head down to
                    ' the higher of the layer bottom and the anchor tip. The < on the bottom keeps
                    ' a head lying exactly on a boundary from being counted in both layers.
                    If (MyTopElev >= ZTopY) And (MyBotElev < ZTopY) Then
                        Calculate_TiebackRock_L = Calculate_TiebackRock_L + (ZTopY - Math.Max(MyBotElev, ZTopY - dX))

                    End If
                    ' The layer top lies inside the anchor's span, so the overlap starts at the
                    ' layer top.
                    If (MyTopElev < ZTopY) And (MyTopElev > ZTopY - dX) Then
                        Calculate_TiebackRock_L = Calculate_TiebackRock_L + (MyTopElev - Math.Max(MyBotElev, ZTopY - dX))

                    End If
                End If
            End If

            '*************************************************
            '*   Layers 2 to NBored - 1
            If (nLayers > 1) Then
                For iLayer = 1 To nLayers - 1

                    'Check layers 2 to Nbored - 1
                    If P3.Soils(B.MyLayers(iLayer).LayerIndx).SoilType = SoilType.Rock Then
                        ' Layers are 1-based. A layer's bottom is the next layer's EL, and the
                        ' last layer ends at MyI.Bottom.
                        MyTopElev = B.MyLayers(iLayer).EL
                        MyBotElev = B.MyLayers(iLayer + 1).EL
                        If (MyTopElev >= ZTopY) And (MyBotElev < ZTopY) Then
                            Calculate_TiebackRock_L = Calculate_TiebackRock_L + (ZTopY - Math.Max(MyBotElev, ZTopY - dX))

                        End If
                        If (MyTopElev < ZTopY) And (MyTopElev > ZTopY - dX) Then
                            Calculate_TiebackRock_L = Calculate_TiebackRock_L + (MyTopElev - Math.Max(MyBotElev, ZTopY - dX))

                        End If
                    End If
                Next iLayer
                '*************************************************
                '*   Last Layer
                iLayer = nLayers
                'Check the last layer
                If P3.Soils(B.MyLayers(iLayer).LayerIndx).SoilType = SoilType.Rock Then
                    MyTopElev = B.MyLayers(iLayer).EL
                    MyBotElev = MyI.Bottom
                    If (MyTopElev >= ZTopY) And (MyBotElev < ZTopY) Then
                        Calculate_TiebackRock_L = Calculate_TiebackRock_L + (ZTopY - Math.Max(MyBotElev, ZTopY - dX))

                    End If
                    If (MyTopElev < ZTopY) And (MyTopElev > ZTopY - dX) Then
                        Calculate_TiebackRock_L = Calculate_TiebackRock_L + (MyTopElev - Math.Max(MyBotElev, ZTopY - dX))

                    End If
                End If
                Calculate_TiebackRock_L = Calculate_TiebackRock_L / Math.Abs(Math.Sin(Angle * Math.PI / 180))
            Else
                nLayers = B.Nlayers()
                ' With one layer, the whole anchor counts as rock when its head is at or below the
                ' layer top and that layer is rock. This value replaces the overlap summed above.
                If (nLayers = 1) Then
                    MyTopElev = B.MyLayers(1).EL
                    MyBotElev = MyI.Bottom
                    If (ZTopY <= MyTopElev) And (P3.Soils(B.MyLayers(1).LayerIndx).SoilType = SoilType.Rock) Then
                        Calculate_TiebackRock_L = Lfree + Lfix
                    Else
                        Calculate_TiebackRock_L = 0.0#
                    End If
                Else
                    For iLayer = 1 To nLayers - 1

                        'Check layers 2 to Nbored - 1
                        MyTopElev = B.MyLayers(iLayer).EL
                        MyBotElev = B.MyLayers(iLayer + 1).EL
                        If (ZTopY <= MyTopElev) And (ZTopY > MyBotElev) And (P3.Soils(B.MyLayers(iLayer).LayerIndx).SoilType = SoilType.Rock) Then
                            Calculate_TiebackRock_L = Lfree + Lfix
                            Exit Function
                        End If

                    Next iLayer
                    'Last Layer
                    iLayer = nLayers

                    MyTopElev = B.MyLayers(iLayer).EL

                    If (ZTopY <= MyTopElev) And (P3.Soils(B.MyLayers(iLayer).LayerIndx).SoilType = SoilType.Rock) Then
                        Calculate_TiebackRock_L = Lfree + Lfix

                    End If
                End If
            End If


        End If


    End Function
    ''' <summary>
    ''' Weight from area and length, scaled by UnitType: 1 divides by 1000, 2 divides by 2000, and
    ''' any other value leaves it unchanged. A = 14.4 and L = 10 give 450, or 0.225 with UnitType 2.
    ''' </summary>
    Public Function W_Steel(ByVal A As Double, ByVal L As Double,
                            ByVal UnitType As Integer) As Double
        'Set unit weight of steel
        Dim UnitWeight_Steel As Double
        Dim Vsteel As Double

        UnitWeight_Steel = 450

        'Calculate volume of steel
        Vsteel = A / 144 * L

        'Calculate weight of steel
        W_Steel = Vsteel * UnitWeight_Steel
        Select Case UnitType
            Case 1
                W_Steel = W_Steel / 1000
            Case 2
                W_Steel = W_Steel / 2000
            Case 0

        End Select
    End Function


#End Region
#Region "Raker_Strut"
    '*********************************************************
    '*
    '*        C_Strut(Strut Procedure)
    '*
    '*        This procedure determines the quantity and cost
    '*        of struts in the excavation.
    Public Sub Calculate_StrutCost_SumStrutQuantities(ByRef Minst As Double,
                                                      ByRef Mmat As Double,
                                                      ByVal MyN As Integer,
                                                      ByRef STC As STageCOST,
                                                      ByRef C As COST,
                                                      ByRef SP As System.Collections.Generic.List(Of Support),
                                                      ByRef STR As System.Collections.Generic.List(Of Strut),
                                                      ByRef MyI As ProjectInformation,
                                                      ByRef P3 As Project3D_Deep)

        'COST FUNCTIONS:
        'QUANTITES:
        'Weight of Structural steel members (W)  = f(Strut Area)
        'COSTS:
        'Strut unit structural steel costs (Design_mtl)  = f(Unit Weight)

        Dim j As Integer                                'counter
        Dim LsteelA As Double                           'Weight of the strut
        Dim LsteelFY As Double                          'Unit cost of the strut steel
        Dim Ws_TOTAL As Double                          'Total structural steel
        Dim Ws_unit() As Double                         'Structural steel per support
        Dim Ws_Mat_TOTAL As Double
        Dim Ws_Mat_Unit() As Double                     'Material cost per strut
        Dim Ws_Inst_TOTAL As Double
        Dim Ws_Inst_Unit() As Double
        Dim WsTim_TOTAL As Double
        Dim IsActive_Support() As Integer               'Active support count

        Dim SteelUnitWeight As Double
        Dim Factor As Double

        ' Struts and walers use the same active-run count as tiebacks. Weights are per support
        ' spacing S.
        If SP.Count <> 0 Then
            SteelUnitWeight = 7.85
            Factor = UnitConvert(0).E / UnitConvert(MyI.UnitSystem - 1).E
            If MyI.UnitSystem = UnitType.English Then
                SteelUnitWeight = 0.245
                Factor = 1.0#
            End If

            Try
                'Find the number of bays
                Dim n As Integer
                Dim iSupp As Integer

                n = SP.Count - 1
                Dim N_Bays As Integer

                N_Bays = SP(0).IsActive.GetUpperBound(0)
                ReDim IsActive_Support(n)
                For j = 0 To n
                    If (SP(j).Type = Support.SupportType.Strut Or SP(j).Type = Support.SupportType.Waler) Then
                        If N_Bays > 0 And MyN > 0 Then

                            'Active support (multi-bay)
                            If (SP(j).IsActive(0)) Then
                                IsActive_Support(j) = 1

                            End If
                            For iSupp = 1 To MyN
                                If SP(j).IsActive(iSupp) And (SP(j).IsActive(iSupp - 1) = False) Then
                                    IsActive_Support(j) = IsActive_Support(j) + 1
                                End If

                            Next iSupp
                        ElseIf (SP(j).IsActive(0)) Then
                            'Active support (single bay)
                            IsActive_Support(j) = 1

                        End If
                    Else
                        IsActive_Support(j) = 0
                    End If
                Next j

                ReDim Ws_unit(n)
                For j = 0 To n
                    If IsActive_Support(j) > 0 Then
                        Select Case SP(j).StrutSectionType
                            Case MOD_Struts.StrutSectionType.SteelBM
                                LsteelA = SP(j).Lfree * STR(SP(j).Index).BM.A * (MyI.ConvDX) ^ 2 * SteelUnitWeight

                                ' A double member carries twice the steel weight.
                                If STR(SP(j).Index).IsDoubleMember Then LsteelA = LsteelA * 2.0#
                                Ws_unit(j) = LsteelA / SP(j).S
                                Ws_TOTAL += Ws_unit(j)
                            Case MOD_Struts.StrutSectionType.TimberStrut
                                'Calculate the weight of the timber strut
                                LsteelA = P3.TimberStrutSections(SP(j).Index).GetWeight(P3.Timber, P3.GeneralInfo) * SP(j).Lfree

                                Ws_unit(j) = LsteelA / SP(j).S
                                WsTim_TOTAL += Ws_unit(j)
                        End Select
                    End If
                Next j
                ' Unit weights that feed the costs are scaled by Exc_Lsup, while the reported
                ' totals are scaled by Exc_L.
                If C.Use_Length Then
                    For j = 0 To n
                        If IsActive_Support(j) > 0 Then
                            Ws_unit(j) *= C.Exc_Lsup
                        End If
                    Next
                    Ws_TOTAL *= C.Exc_L
                    WsTim_TOTAL *= C.Exc_L
                End If

                ReDim Ws_Mat_Unit(n)
                ReDim Ws_Inst_Unit(n)
                For j = 0 To n
                    If IsActive_Support(j) > 0 Then
                        Select Case SP(j).StrutSectionType
                            Case MOD_Struts.StrutSectionType.SteelBM
                                ' Steel with Fy below 42 (scaled to the unit system) takes the
                                ' Steel_C_36 rate, and anything else takes Steel_C_50. Fy 36 and
                                ' 50 fall on either side.
                                If STR(SP(j).Index).BM.Fy < (42 * Factor) Then

                                    LsteelFY = C.C_STR.Steel_C_36

                                Else
                                    LsteelFY = C.C_STR.Steel_C_50

                                End If
                                Ws_Mat_Unit(j) = Ws_unit(j) * LsteelFY
                                ' Installation is charged once per active run, but material only
                                ' once. A member reinstalled twice pays labour twice and material
                                ' once.
                                Ws_Inst_Unit(j) = Ws_unit(j) * C.C_STR.INST * IsActive_Support(j)
                            Case MOD_Struts.StrutSectionType.TimberStrut
                                ' Timber struts are priced with the wall lagging rates.
                                Ws_Mat_Unit(j) = Ws_unit(j) * C.C_WALL.SP_Lagging_M
                                Ws_Inst_Unit(j) = Ws_unit(j) * C.C_WALL.SP_Lagging_I * IsActive_Support(j)
                        End Select
                        Ws_Mat_TOTAL += Ws_Mat_Unit(j)
                        Ws_Inst_TOTAL += Ws_Inst_Unit(j)
                    End If
                Next j
                'Save the quantities for adding by stage
                STC.Qstr_W = Ws_TOTAL
                STC.Qstr_Wtimber = WsTim_TOTAL


                STC.Cstr_INST = Ws_Inst_TOTAL * Minst
                STC.Cstr_MAT = Ws_Mat_TOTAL * Mmat

                STC.Cstruts = STC.Cstr_MAT + STC.Cstr_INST

            Catch err As Exception
                STC.Qstr_W = 0
                STC.Cstr_INST = 0
                STC.Cstr_MAT = 0
                STC.Cstruts = 0
            End Try
        End If


    End Sub
#End Region

#Region "Wale_Design"
    '*********************************************************
    '*
    '*        C_WALE (Procedure)
    '*
    '*        This routine calculates the quantities and costs
    '*        for wales in a stage.
    Public Sub Calculate_WaleQuantities(ByRef STC As StageCost,
                                        ByRef C As COST,
                                        ByRef SP As System.Collections.Generic.List(Of Support),
                                        ByRef MyN As Integer,
                                        ByRef MyI As ProjectInformation,
                                        ByRef DS As DesignSection)
        Dim TotalVolume As Double                   'Total weight of wales in all bays
        Dim Conv_Volume As Double
        Dim i, j, k, IsActive() As Integer           'Counters
        If SP.Count = 0 Then Return                 'Exit then there's no support
        'Initialize values
        Conv_Volume = 1000.0#
        If MyI.UnitSystem = UnitType.English Then
            Conv_Volume = 2000
        End If
        Try
            k = SP.Count - 1
        Catch
            STC.Qwales_W = 0.0#
            STC.Qwales_Vconc = 0.0#
            Return
        End Try
        'Add the weight of wales for the active supports, if applicable
        If C.C_WALE.Use_Assume_Weight And C.C_WALE.Include Then
            k = SP.Count - 1
            ReDim IsActive(k)
            For i = 0 To k
                ' Counts per active bay, not per run. With wale beams present, each active bay
                ' adds the number of beams on that support, so 3 bays with 2 beams gives 6. Rakers
                ' never count.
                For j = 0 To MyN
                    If SP(i).IsActive(j) And Not SP(i).Type = Support.SupportType.Raker Then
                        If DS.WaleBeams.Count <> 0 Then
                            For iW As Integer = 0 To DS.WaleBeams.Count - 1
                                If DS.WaleBeams(iW).Supportindex = i Then
                                    IsActive(i) += 1
                                End If
                            Next
                        Else
                            IsActive(i) = 1
                            ' A support tied to two walls counts two wales. A tieback on an
                            ' aligned pile wall counts none.
                            If SP(i).WallIndex >= 0 And SP(i).WallIndexEnd >= 0 Then IsActive(i) = 2
                            'This is for not calculating waler beam quantities for aligned pile walls
                            If SP(i).Type = Support.SupportType.Tieback Then
                                If DS.MyWall(SP(i).WallIndex).WallType = MODMain.WallType.AlignedPile Then
                                    IsActive(i) = 0
                                End If
                            End If
                        End If
                    End If
                Next j
                IsActive(i) = Math.Max(IsActive(i), 0)
            Next i
            For i = 0 To k
                ' W_User × count, divided by 1000 or 2000. English W_User = 500 with a count of 4
                ' gives 1.
                TotalVolume = C.C_WALE.W_User * IsActive(i) + TotalVolume
            Next
            TotalVolume = TotalVolume / Conv_Volume
            If C.Use_Length Then
                TotalVolume = TotalVolume * C.Exc_Lsup

            End If
        End If
        'Save the sum for adding to other components by stage
        STC.Qwales_W = TotalVolume
        STC.Qwales_Vconc = 0.0#
    End Sub
    Public Sub Calculate_WaleCost(ByRef Minst As Double,
                                  ByRef Mmat As Double,
                                  ByRef STC As STageCOST,
                                  ByRef C As COST)

        ' Prices whatever Qwales_W holds when called, at the wale installation and 50-grade
        ' material rates.
        STC.Cwales_INST = STC.Qwales_W * C.C_WALE.INST * Minst
        STC.Cwales_MAT = STC.Qwales_W * C.C_WALE.Cost_MAT_50 * Mmat

        STC.Cwales = STC.Cwales_INST + STC.Cwales_MAT

    End Sub
    Public Sub Calculate_WaleBeamQuantitiesCosts(ByRef DS As DesignSection,
                                                ByRef STC As StageCost,
                                                ByRef C As COST,
                                                ByRef MyN As Integer,
                                                ByRef MyI As ProjectInformation,
                                                ByRef Minst As Double,
                                                ByRef Mmat As Double,
                                                ByRef P3 As Project3D_Deep)
        ' Each wale beam active in any bay from 0 to MyN is costed exactly once. Exit For stops a
        ' repeat for later bays, and the length passed is Exc_L.
        If DS.WaleBeams.Count = 0 Then Return
        For iW As Integer = 0 To DS.WaleBeams.Count - 1
            For [iS] As Integer = 0 To MyN
                If DS.WaleBeams(iW).IsActive([iS]) Then
                    Calculate_WaleBeamQuantitiesAndCosts(DS.WaleBeams(iW), STC, C, MyN, MyI, Minst, Mmat, C.Use_Length, C.Exc_L, P3)
                    Exit For
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Adds one wale beam's quantities and costs to STC with += and never resets them.
    ''' </summary>
    Public Sub Calculate_WaleBeamQuantitiesAndCosts(ByRef W As WaleBeam,
                                          ByRef STC As StageCost,
                                          ByRef C As COST,
                                          ByRef MyN As Integer,
                                          ByRef MyI As ProjectInformation,
                                          ByRef Minst As Double,
                                          ByRef Mmat As Double,
                                          ByRef Use_Length As Boolean,
                                          ByRef MyLength As Double,
                                          ByRef P3 As Project3D_Deep)
        'Calculates the unit quantities and costs for a waler beam
        'Quantities and costs will be aggregated in STC

        'multiplication factor for length
        Dim fmultiplier As Double
        Dim Conv_Volume As Double           'Conversion for concrete volume
        Dim UnitWeight As Double            'Unit weight of steel
        Dim A_Steel As Double               'Steel area
        Dim A_Conc As Double                'Concrete area
        Dim Q_Steel As Double               'Steel weight
        Dim Q_Conc As Double                'Concrete volume
        Dim C_SteelInst As Double
        Dim C_ConcInst As Double
        Dim C_SteelMat As Double
        Dim C_ConcMat As Double
        Dim Q_Rebar As Double               'Rebar weight
        Dim V_Shear As Double               'Shear reinforcement volume
        Dim S_Shear As Double               'Shear reinforcement spacing

        fmultiplier = 1.0
        Conv_Volume = 1.0
        If Use_Length Then
            fmultiplier = MyLength
        End If
        UnitWeight = 7.85
        If MyI.UnitSystem = UnitType.English Then
            UnitWeight = 0.245
            Conv_Volume = 27
        End If

        'Calculate the structural steel and concrete areas according to the type and size
        Select Case P3.WaleSections(W.Index).Type
            Case MOD_Struts.StrutSectionType.SteelBM
                A_Steel = P3.WaleSections(W.Index).BM.A
                If P3.WaleSections(W.Index).UseMultipleBeams Then
                    ' An nBeams of zero or less counts as one beam.
                    A_Steel *= Math.Max(P3.WaleSections(W.Index).nBeams, 1)
                End If
            Case MOD_Struts.StrutSectionType.Concrete
                A_Conc = P3.WaleSections(W.Index).SL.A
        End Select
        A_Conc *= (MyI.ConvDX) ^ 2
        A_Steel *= (MyI.ConvDX) ^ 2
        Q_Steel = A_Steel * fmultiplier * UnitWeight
        Q_Conc = A_Conc * fmultiplier / Conv_Volume
        STC.Qwales_W += Q_Steel
        STC.Qwales_Vconc += Q_Conc

        'Calculate the reinforcement quantities
        Select Case P3.WaleSections(W.Index).Type
            Case MOD_Struts.StrutSectionType.SteelBM
            Case MOD_Struts.StrutSectionType.Concrete
                Q_Rebar = MOD_ConcreteSections.Slab_LongArea(P3.WaleSections(W.Index).SL, False) * (MyI.ConvDX) ^ 2 * fmultiplier * UnitWeight
                'Compute the concrete shear area and volume
                V_Shear = MOD_Slabs.Slab_ShearAreaVolume(P3.WaleSections(W.Index).SL, False)
                ' With no spacing given, S_Shear is a quarter of the length, which always gives 4
                ' tie sets. A length of 10 with Sh = 0.5 gives 20 sets.
                S_Shear = 0.25 * fmultiplier
                If P3.WaleSections(W.Index).SL.Sh > 0.0# Then
                    S_Shear = P3.WaleSections(W.Index).SL.Sh
                End If
                V_Shear *= (MyI.ConvDX) ^ 3 * fmultiplier / (S_Shear * MyI.ConvDX)
                Q_Rebar += V_Shear * UnitWeight
                STC.Qwales_Rebar += Q_Rebar
        End Select

        'Wales costs for material and emplacement
        'Determine the costs based upon type of section
        Select Case P3.WaleSections(W.Index).Type
            Case MOD_Struts.StrutSectionType.SteelBM
                C_SteelInst = Q_Steel * C.C_WALE.INST * Minst
                C_SteelMat = Q_Steel * C.C_WALE.Cost_MAT_50 * Mmat
            ' Concrete wales are priced with the slab concrete and rebar rates.
            Case MOD_Struts.StrutSectionType.Concrete
                C_ConcInst = Q_Conc * C.C_SLB.C_INST * Minst
                C_ConcInst += Q_Rebar * C.C_SLB.R_INST * Minst
                C_ConcMat = Q_Conc * C.C_SLB.C_MAT * Mmat
                C_ConcMat += Q_Rebar * C.C_SLB.R_MAT * Mmat
        End Select

        '*************************************************************
        '*
        '*   Add all costs to STC
        STC.Cwales_INST += C_SteelInst + C_ConcInst
        STC.Cwales_MAT += C_SteelMat + C_ConcMat
        STC.Cwales += C_SteelInst + C_ConcInst + C_SteelMat + C_ConcMat

    End Sub
    ''' <summary>
    ''' Same quantity rules as the routine above, taking a section directly and computing no costs.
    ''' </summary>
    Public Sub Calculate_WaleBeamQuantities(ByRef WS As WaleSection,
                                          ByRef STC As StageCost,
                                          ByRef MyI As ProjectInformation,
                                          ByRef Use_Length As Boolean,
                                          ByRef MyLength As Double)
        'Calculates the unit quantities for a waler section
        'Quantities will be aggregated in STC

        'multiplication factor for length
        Dim fmultiplier As Double
        Dim Conv_Volume As Double           'Conversion for concrete volume
        Dim UnitWeight As Double            'Unit weight of steel
        Dim A_Steel As Double               'Steel area
        Dim A_Conc As Double                'Concrete area
        Dim Q_Steel As Double               'Steel weight
        Dim Q_Conc As Double                'Concrete volume
        Dim Q_Rebar As Double               'Rebar weight
        Dim V_Shear As Double               'Shear reinforcement volume
        Dim S_Shear As Double               'Shear reinforcement spacing

        fmultiplier = 1.0
        Conv_Volume = 1.0
        If Use_Length Then
            fmultiplier = MyLength
        End If
        UnitWeight = 7.85
        If MyI.UnitSystem = UnitType.English Then
            UnitWeight = 0.245
            Conv_Volume = 27
        End If

        'Calculate the structural steel and concrete areas according to the type and size
        Select Case WS.Type
            Case MOD_Struts.StrutSectionType.SteelBM
                A_Steel = WS.BM.A
                If WS.UseMultipleBeams Then
                    A_Steel *= Math.Max(WS.nBeams, 1)
                End If
            Case MOD_Struts.StrutSectionType.Concrete
                A_Conc = WS.SL.A
        End Select
        A_Conc *= (MyI.ConvDX) ^ 2
        A_Steel *= (MyI.ConvDX) ^ 2
        Q_Steel = A_Steel * fmultiplier * UnitWeight
        Q_Conc = A_Conc * fmultiplier / Conv_Volume
        STC.Qwales_W += Q_Steel
        STC.Qwales_Vconc += Q_Conc

        'Calculate the reinforcement quantities
        Select Case WS.Type
            Case MOD_Struts.StrutSectionType.SteelBM
            Case MOD_Struts.StrutSectionType.Concrete
                Q_Rebar = MOD_ConcreteSections.Slab_LongArea(WS.SL, False) * (MyI.ConvDX) ^ 2 * fmultiplier * UnitWeight
                'Compute the concrete shear area and volume
                V_Shear = MOD_Slabs.Slab_ShearAreaVolume(WS.SL, False)
                S_Shear = 0.25 * fmultiplier
                If WS.SL.Sh > 0.0# Then
                    S_Shear = WS.SL.Sh
                End If
                V_Shear *= (MyI.ConvDX) ^ 3 * fmultiplier / (S_Shear * MyI.ConvDX)
                Q_Rebar += V_Shear * UnitWeight
                STC.Qwales_Rebar += Q_Rebar
        End Select

    End Sub
#End Region

End Module

' Computes factored net earth and water pressures along a wall and the cantilever toe checks built
' on them. Place_TotalPresI1toI2 fills two per-node arrays, wi and wj, and Total_F_i1toi2
' integrates them: the segment between nodes i-1 and i uses wj(i-1) and wi(i), plus point loads.
' Cant_FS_PAS and Cant_Toe_ROT take driving and resisting pressures from Place_SidePres and
' Place_SidePresRES and form a force or moment ratio. They then scan down from the excavation node
' for the first node where that ratio reaches 1, giving ReqToe, or -1 when no node does.
' CalculateNetLoadsOnAllWalls runs CalculateNetLoadOnWall for each calculated stage of each wall,
' which factors pressures through Place_TotalPres and stores them with Pass_WL_ToWall.
Partial Module MOD_DeepCalculator

    'ESTIMATE TOTAL PRESSURES ON BOTH SIDES FROM I1 TO I2
    'USED FOR SEEPAGE ANALYSIS COMPARISONS
    Public Sub Place_TotalPresI1toI2(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByVal i1 As Integer, ByVal i2 As Integer, ByRef wi() As Double, ByRef wj() As Double, ByVal ELpass As Double, ByVal Dr_Side As Integer, ByVal WaterFDR As Double, ByVal WaterFRES As Double, ByVal UseNetWaterPressureMethodB As Boolean)
        ' Per-node factors, each picked from MyW.S, MyW.Sact, MyW.Spass or MyW.Swater according to
        ' the node's elevation relative to ELpass, then applied to separate soil, surcharge and
        ' water terms below.
        Dim SL As Double, SisL As Double, SpL As Double, SqL As Double, SR As Double, SpR As Double, SqR As Double, SwR As Double
        Dim i As Integer, WL As Double, WR As Double
        ' The driving-side water factor follows the driving side: Dr_Side of -1 or 0 puts WaterFDR
        ' on the left and WaterFRES on the right. Inside the loop, however, only -1 takes the
        ' driving-left branch, so 0 is handled there as resisting-left.
        If Dr_Side <= 0 Then
            WL = WaterFDR
            WR = WaterFRES
        Else
            WL = WaterFRES
            WR = WaterFDR
        End If

        ' Bounds are inclusive, so wi and wj must have entries for every node up to i2; nodes
        ' outside i1..i2 are left untouched.
        For i = i1 To i2
            'calculate factor of safety at wall node
            If Dr_Side = -1 Then
                'driving side is on the left
                If MyW.RES.EL(i) > ELpass Then
                    ' Above ELpass every term gets the plain factor MyW.S, with no active or
                    ' passive distinction.
                    SL = MyW.S
                    SisL = MyW.S
                    SR = MyW.S
                    SpR = MyW.S
                    SwR = MyW.S
                    SpL = MyW.S
                    SqL = MyW.S
                    SqR = MyW.S
                ElseIf MyW.RES.EL(i) = ELpass Then
                    ' At exactly ELpass the wi terms keep MyW.S while the wj terms take the active
                    ' and passive factors. Since wj(i) feeds the segment after node i in
                    ' Total_F_i1toi2, the change of factor starts with the segment that begins at
                    ' this node.
                    SL = MyW.S
                    SisL = MyW.Sact
                    SR = MyW.S
                    SpR = MyW.Spass
                    SwR = MyW.S
                    SpL = MyW.Swater
                    SqL = MyW.S
                    SqR = MyW.Sact
                ElseIf MyW.RES.EL(i) < ELpass Then
                    ' Below ELpass, with driving on the left, the left soil term takes Sact and
                    ' the right soil term takes Spass.
                    SL = MyW.Sact
                    SisL = MyW.Sact
                    SR = MyW.Spass
                    SpR = MyW.Spass
                    SwR = MyW.Swater
                    SpL = MyW.Swater
                    SqL = MyW.Sact
                    SqR = MyW.Sact
                End If
            Else
                'resisting side is on the left
                If MyW.RES.EL(i) > ELpass Then
                    SL = MyW.S
                    SisL = MyW.S
                    SR = MyW.S
                    SpR = MyW.S
                    SwR = MyW.S
                    SpL = MyW.S
                    SqL = MyW.S
                    SqR = MyW.S
                ElseIf MyW.RES.EL(i) = ELpass Then
                    SL = MyW.S
                    SisL = MyW.Spass
                    SR = MyW.S
                    SpR = MyW.Sact
                    SwR = MyW.S
                    SpL = MyW.Swater
                    SqL = MyW.S
                    SqR = MyW.Sact
                ElseIf MyW.RES.EL(i) < ELpass Then
                    ' Mirror of the driving-left case: the left soil term now takes Spass and the
                    ' right soil term takes Sact.
                    SL = MyW.Spass
                    SisL = MyW.Spass
                    SR = MyW.Sact
                    SpR = MyW.Sact
                    SwR = MyW.Swater
                    SpL = MyW.Swater
                    SqL = MyW.Sact
                    SqR = MyW.Sact
                End If
            End If

            ' Net pressure is left minus right, so a positive value pushes toward the right.
            ' Surcharge (QpresI) and EQ terms share the factor SqL here, while the J version below
            ' uses SqR for both.
            wi(i) = (SL * MyW.SpLI(i).R(MyN) + SqL * MyW.QpresI(i, MyN) - MyW.SpRI(i).R(MyN) * SR + SqL * MyW.EQI(i, MyN))

            ' Same sum built from the J arrays with the J-end factors SisL, SpR and SqR.
            wj(i) = (SisL * MyW.SpLJ(i).R(MyN) + SqR * MyW.QpresJ(i, MyN) - MyW.SpRJ(i).R(MyN) * SpR + SqR * MyW.EQJ(i, MyN))

            'add on hydrostatic water pressures
            If Not UseNetWaterPressureMethodB Then
                'separate factors of safety applied to left and right sides
                wi(i) += SwR * (WL * MyW.WpresL(i, MyN) - WR * MyW.WpresR(i, MyN))
                ' Each side's water is first scaled by its own factor (WL or WR), and the
                ' difference is then multiplied by the node factor, SwR for wi and SpL for wj.
                wj(i) += SpL * (WL * MyW.WpresL(i, MyN) - WR * MyW.WpresR(i, MyN))
            Else
                '"Mixed Method A"  or "Mixed Method B"
                'net differential water pressure multiplied by one of two water factors
                'which is a function of DR or RES: always magnify net driving (+) water
                'pressure, and always reduce net resisting (-) water pressures

                Dim DiffWater As Double = MyW.WpresL(i, MyN) - MyW.WpresR(i, MyN)

                ' The factor is chosen by the sign of the net water and by the driving side. With
                ' Dr_Side=-1, WaterFDR=1.3 and WaterFRES=0.9: left 10 and right 4 gives 6*1.3=7.8,
                ' while left 4 and right 10 gives -6*0.9=-5.4. A zero difference stays zero.
                If Dr_Side <= 0 Then
                    'passive surface on right / resisting side
                    If DiffWater > 0 Then
                        'driving water pressure
                        DiffWater *= WaterFDR
                    ElseIf DiffWater < 0 Then
                        'resisting water pressure
                        DiffWater *= WaterFRES
                    End If
                Else
                    'passive surface on left / driving side
                    If DiffWater < 0 Then
                        'driving water pressure
                        DiffWater *= WaterFDR
                    ElseIf DiffWater > 0 Then
                        'resisting water pressure
                        DiffWater *= WaterFRES
                    End If
                End If
                ' The node factors SwR and SpL still apply on top of the water factor chosen
                ' above.
                wi(i) += SwR * DiffWater
                wj(i) += SpL * DiffWater
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Trapezoid rule over the nodes i1+1..i2: each segment adds the mean of wj(i-1) and wi(i)
    ''' times EL(i-1)-EL(i), plus the point loads QL(i) and FX(i). Example: wj(0)=10, wi(1)=20,
    ''' EL(0)=0 and EL(1)=-2 give 30*2/2=30. Loads at i1 itself are not counted, and the result is 0
    ''' when i2&lt;=i1.
    ''' </summary>
    Public Function Total_F_i1toi2(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByVal i1 As Integer, ByVal i2 As Integer, ByRef wi() As Double, ByRef wj() As Double, ByRef QL() As Double, ByRef FX() As Double) As Double
        Total_F_i1toi2 = 0 'positive is to the right (resisting)
        For i As Integer = i1 + 1 To i2
            'add resisting to left of node i
            Total_F_i1toi2 += (wi(i) + wj(i - 1)) * (MyW.RES.EL(i - 1) - MyW.RES.EL(i)) / 2
            Total_F_i1toi2 += QL(i) + FX(i)
        Next i
    End Function

    ''' <summary>
    ''' Force-ratio check: Resultant holds cumulative driving force and SumF cumulative resisting
    ''' force, from node i1 down to i2. The return value is SumF(i2)/Resultant(i2). FXdrive and
    ''' FXresist receive the two totals, and ReqToe is the embedment below the excavation node where
    ''' the cumulative forces first balance.
    ''' </summary>
    Public Function Cant_FS_PAS(ByVal MyN As Integer, ByVal DR_Side As Integer, ByRef MyW As MOD_WallResults.WallResults, _
                             ByRef QL() As Double, _
                             ByVal i1 As Double, ByVal i2 As Double, _
                             ByRef ReqToe As Double, ByRef WaterFDR As Double, ByRef WaterFRES As Double, ByVal UseNetWaterMethodB As Boolean, _
                             ByRef FXdrive As Double, ByRef FXresist As Double, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, _
                             ByRef UseTotalMethodB As Boolean, ByRef MyWi As MOD_WallResults.WallInstance, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
        'Returns Factor of Safety relative to PASSIVE PRESSURE on FS SIDE (cantilever only)
        ' i1=toe stability points
        Dim i As Integer
        Dim Resultant() As Double
        Dim SumF() As Double
        Dim SPL_tot() As Double, SPR_tot() As Double
        Dim TransL() As Double, TransR() As Double
        Dim QLpos() As Double, QLneg() As Double
        Dim i_ExcL As Integer
        Dim i_ExcR As Integer
        ' Both outputs are reset so they stay 0 when Resultant(i2) is zero.
        FXdrive = 0 : FXresist = 0
        ' ReDim fills with zeros, so nodes outside i1+1..i2 keep 0 in both cumulative arrays.
        ReDim Resultant(MyW.Nd), SumF(MyW.Nd)

        ReDim SPL_tot(MyW.Nd), SPR_tot(MyW.Nd)
        ReDim TransL(MyW.Nd), TransR(MyW.Nd)
        ReDim QLpos(MyW.Nd), QLneg(MyW.Nd)

        ' Forces are computed for the elevation of this stage's excavation node, or for the lower
        ' alternative ELpass when one is in use.
        Dim ELcal As Double = MyW.RES.EL(MyW.RES.iExc(MyN))
        If MyWi.UseElPass Then
            'This analysis is for an alternative El.Pass on one side
            ELcal = Math.Min(ELcal, MyWi.ELpass)
        End If

        'calculate PA and PP
        If DR_Side <= 0 Then
            'active in left
            Place_SidePres(MyN, MyW, SPL_tot, SPR_tot, ELcal, DR_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalMethodB)
            ' The only difference between the two branches is the side argument: 1 here and -1 in
            ' the right-driving branch.
            Place_SidePresRES(MyN, MyW, TransL, TransR, ELcal, 1, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalMethodB)

            'calculate resultant and sum of forces above each point (note this *includes* EQ forces)
            For i = 0 To MyW.Nd
                ' Positive point loads are added to the driving Resultant and negative ones to the
                ' resisting SumF. Example: QL=5 gives QLpos=5 and QLneg=0, while QL=-3 gives
                ' QLneg=-3.
                QLpos(i) = Math.Max(QL(i), 0)
                QLneg(i) = Math.Min(QL(i), 0)
            Next i
            'note that all developed horizontal forces are now replicated in Place_SidePresRes by mirroring the slope conditions and reversing L and R side EQ forces.
            For i = i1 + 1 To i2
                ' Same trapezoid as Total_F_i1toi2: the R array supplies the value at node i and
                ' the L array the value at node i-1 of each segment.
                SumF(i) = SumF(i - 1) + (TransR(i) + TransL(i - 1)) * (MyW.RES.EL(i - 1) - MyW.RES.EL(i)) / 2 + QLneg(i)
                Resultant(i) = Resultant(i - 1) + (SPR_tot(i) + SPL_tot(i - 1)) * (MyW.RES.EL(i - 1) - MyW.RES.EL(i)) / 2 + QLpos(i)
            Next i
        Else
            'active in right
            Place_SidePres(MyN, MyW, SPL_tot, SPR_tot, ELcal, DR_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalMethodB)
            Place_SidePresRES(MyN, MyW, TransL, TransR, ELcal, -1, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalMethodB)

            'calculate resultant and sum of forces above each point
            For i = 0 To MyW.Nd
                QLpos(i) = Math.Max(QL(i), 0)
                QLneg(i) = Math.Min(QL(i), 0)
            Next i
            For i = i1 + 1 To i2
                SumF(i) = SumF(i - 1) + (TransR(i) + TransL(i - 1)) * (MyW.RES.EL(i - 1) - MyW.RES.EL(i)) / 2 + QLneg(i)
                Resultant(i) = Resultant(i - 1) + (SPR_tot(i) + SPL_tot(i - 1)) * (MyW.RES.EL(i - 1) - MyW.RES.EL(i)) / 2 + QLpos(i)
            Next i
        End If

        ' Any exception is swallowed. If it happens before the ratio is assigned, the result stays
        ' at its default 0, and the toe scan below is then skipped.
        Try
            ' Example: SumF(i2)=150 and Resultant(i2)=100 give FS=1.5.
            If Resultant(i2) <> 0 Then
                FXdrive = Resultant(i2)
                FXresist = SumF(i2)
                Cant_FS_PAS = SumF(i2) / Resultant(i2)
                If OptRecordXML Then
                    MyXML.Add_SimpleText("Calculate wall embedment safety factor based on horizontal force ratio:")
                    MyXML.Add_TwoParameterFractionExtended("FS", "passive", "F", "x.resisting", "", "F", "x.driving", "", CStr(Math.Round(Cant_FS_PAS, 3)), _
                                                           " ", Math.Round(SumF(i2), MyI.RoundF), 1.0, 1.0, Math.Round(Resultant(i2), MyI.RoundF))
                End If
            ElseIf Resultant(i2) = 0 And SumF(i2) <> 0 Then
                ' A zero driving force with nonzero resistance is capped at 1000 instead of
                ' dividing by zero.
                Cant_FS_PAS = 1000
                If OptRecordXML Then
                    MyXML.Add_SimpleEqual("Set FS", "passive", "1000", " since both driving and resisting horizontal forces are zero.")
                End If
            Else
                ' Both totals are zero, and the same cap of 1000 is used.
                Cant_FS_PAS = 1000
                If OptRecordXML Then
                    MyXML.Add_SimpleEqual("Set FS", "passive", "1000", " since both driving horizontal force is zero.")
                End If
            End If
        Catch ex As Exception
        End Try

        ' The scan runs only for a positive ratio. It goes down from the excavation node and stops
        ' at the first node where cumulative resistance reaches cumulative driving force. Example:
        ' EL(iExc)=-3 and the first match at EL=-7.5 give ReqToe=4.5. Nodes outside i1+1..i2 hold
        ' 0 in both arrays, so the test 0>=0 succeeds there.
        If Cant_FS_PAS > 0 Then
            'toe is not "free" or "fixed"
            For i = MyW.RES.iExc(MyN) To MyW.Nd
                If SumF(i) >= Resultant(i) Then
                    ReqToe = MyW.RES.EL(MyW.RES.iExc(MyN)) - MyW.RES.EL(i)
                    If OptRecordXML Then
                        MyXML.Add_SimpleEqual("L", "toe.FS.fx0", CStr(Math.Round(ReqToe, 3)), MyI.UnitL & " required wall embedment for FS=1.0 in horizontal force balance.")
                        MyXML.Add_SimpleEqual("EL", "FS.fx0", CStr(Math.Round(MyW.RES.EL(i), 3)), MyI.UnitL & " elevation where FS=1.0 in horizontal force balance.")
                    End If
                    Exit For
                End If
            Next i
            ' A For loop that runs to completion leaves i at Nd+1, so this marks "no node found"
            ' and sets the sentinel -1.
            If i > MyW.Nd Then
                ReqToe = -1
            End If
        End If


    End Function

    ''' <summary>
    ''' Moment-ratio check about support node i_SP. Absolute driving and resisting moments come from
    ''' Mtop_about_i, first with 0 and then with each scanned node as its second argument. The
    ''' function returns Mres/Mdr, stores both moments on the stage and sets ReqToe at the first
    ''' node where the local ratio reaches 1, or -1.
    ''' </summary>
    Public Function Cant_Toe_ROT(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef ST As MOD_StageClass.Stage, ByVal DR_Side As Integer, ByVal i_SP As Integer, _
                             ByRef QL() As Double, ByVal Elpass As Double, _
                             ByRef ReqToe As Double, ByRef WaterFDR As Double, ByRef WaterFRES As Double, ByVal UseNetWaterMethodB As Boolean, _
                             ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, _
                             ByRef UseTotalMethodB As Boolean, ByRef Winst As MOD_WallResults.WallInstance, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
        'Returns Factor of Safety relative to PASSIVE PRESSURE on FS SIDE (cantilever only)
        ' i1=toe stability points

        'NOTE: ALL FORCES aHead of the selected cantilever force are ignored
        'THIS FUNCTION ONLY CONSIDERS ONE SIDE

        Dim i, j As Integer
        Dim Mdr As Double, Mres As Double
        Dim i_ExcL As Integer
        Dim i_ExcR As Integer

        'InitializeST_Values
        ST.ToeFSrot_Mdr = 0.0#
        ' Both stage fields are reset, so they stay 0 unless a nonzero driving moment is found.
        ST.ToeFSrot_Mres = 0.0#

        Dim SpL() As Double, SpR() As Double
        ReDim SpL(MyW.Nd), SpR(MyW.Nd)

        'resulting horizontal force
        Dim PassL() As Double, PassR() As Double
        ReDim PassL(MyW.Nd), PassR(MyW.Nd)

        ' Despite the names, these hold the positive and negative parts of QL, not running sums.
        Dim SumPl() As Double, SumPr() As Double
        ReDim SumPl(MyW.Nd), SumPr(MyW.Nd)

        ' Only -1 takes the left-driving branch, so 0 and 1 both use the right-driving branch,
        ' unlike the DR_Side <= 0 test in Cant_FS_PAS.
        If DR_Side = -1 Then
            'active in left
            Place_SidePres(MyN, MyW, SpL, SpR, Elpass, DR_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalMethodB)
            Place_SidePresRES(MyN, MyW, PassL, PassR, Elpass, 1, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalMethodB)

            For i = 0 To MyW.Nd
                SumPl(i) = Math.Max(QL(i), 0)
                SumPr(i) = Math.Min(QL(i), 0)
            Next i
            ' Abs removes the sign conventions of Mtop_about_i, so the ratio is always
            ' non-negative. Left driving pairs positive loads and sign -1 with the driving
            ' pressures, and negative loads and sign 1 with the resisting pressures. The other
            ' branch swaps both.
            Mdr = Math.Abs(Mtop_about_i(i_SP, 0, MyW, SumPl, SpL, SpR, 0, -1, Winst))
            Mres = Math.Abs(Mtop_about_i(i_SP, 0, MyW, SumPr, PassL, PassR, 0, 1, Winst))
        Else
            'active in right
            Place_SidePres(MyN, MyW, SpL, SpR, Elpass, DR_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalMethodB)
            Place_SidePresRES(MyN, MyW, PassL, PassR, Elpass, -1, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalMethodB)

            For i = 0 To MyW.Nd
                SumPl(i) = Math.Max(QL(i), 0)
                SumPr(i) = Math.Min(QL(i), 0)
            Next i
            Mdr = Math.Abs(Mtop_about_i(i_SP, 0, MyW, SumPr, SpL, SpR, 0, 1, Winst))
            Mres = Math.Abs(Mtop_about_i(i_SP, 0, MyW, SumPl, PassL, PassR, 0, -1, Winst))
        End If

        Try
            If Mdr <> 0 Then
                ST.ToeFSrot_Mdr = Mdr
                ST.ToeFSrot_Mres = Mres
                ' Example: Mres=240 and Mdr=160 give FS=1.5.
                Cant_Toe_ROT = Mres / Mdr
                If OptRecordXML Then
                    MyXML.Add_SimpleText("Calculate safety factor for overturning on cantilever wall, stage: " & ST.Name)
                    MyXML.Add_SimpleEqual("Calculate overturning and resisting moments at El.", "rot", CStr(Math.Round(MyW.RES.EL(i_SP), 3)), MyI.UnitL)
                    MyXML.Add_SimpleEqual("M", "overturning", CStr(Math.Round(Mdr, MyI.RoundM)), MyI.UnitM & " (overturning moment)")
                    MyXML.Add_SimpleEqual("M", "resisting", CStr(Math.Round(Mres, MyI.RoundM)), MyI.UnitM & " (resisting moment)")

                    MyXML.Add_TwoParameterFraction("FS", "rotation", "M", "resisting", "M", "overturning", CStr(Math.Round(Cant_Toe_ROT, 3)), " rotational safety factor (overturning)")
                End If
            ElseIf Mdr = 0 And Mres <> 0 Then
                ' A zero overturning moment with a nonzero resisting moment is capped at 1000.
                Cant_Toe_ROT = 1000
                If OptRecordXML Then
                    MyXML.Add_SimpleEqual("Set FS", "rotation", CStr(Math.Round(Cant_Toe_ROT, 3)), " because overturning moment is zero.")
                End If
            Else
                Cant_Toe_ROT = 1000
                If OptRecordXML Then
                    MyXML.Add_SimpleEqual("Set FS", "rotation", CStr(Math.Round(Cant_Toe_ROT, 3)), " because overturning and resisting moments are zero.")
                End If
            End If
        Catch ex As Exception
        End Try

        Dim FSlocal As Double

        ' Same downward scan as Cant_FS_PAS, but using the local moment ratio at each node.
        If Cant_Toe_ROT > 0 Then
            'toe is not "free" or "fixed"
            For i = MyW.RES.iExc(MyN) To MyW.Nd
                If DR_Side = -1 Then
                    'active driving left
                    Mdr = Math.Abs(Mtop_about_i(i_SP, i, MyW, SumPl, SpL, SpR, 0, -1, Winst))
                    Mres = Math.Abs(Mtop_about_i(i_SP, i, MyW, SumPr, PassL, PassR, 0, 1, Winst))
                Else
                    'active driving right
                    Mdr = Math.Abs(Mtop_about_i(i_SP, i, MyW, SumPr, SpL, SpR, 0, 1, Winst))
                    Mres = Math.Abs(Mtop_about_i(i_SP, i, MyW, SumPl, PassL, PassR, 0, -1, Winst))
                End If
                Try
                    If Mdr <> 0 Then
                        FSlocal = Mres / Mdr
                        ' These fields are overwritten at every scanned node with nonzero Mdr.
                        ' After the scan they hold the moments of the last such node, not those of
                        ' the overall check above.
                        ST.ToeFSrot_Mdr = Mdr
                        ST.ToeFSrot_Mres = Mres
                    ElseIf Mdr = 0 And Mres <> 0 Then
                        FSlocal = 1000
                    Else
                        FSlocal = 1000
                    End If
                Catch ex As Exception
                End Try
                ' The first node with FSlocal>=1 sets ReqToe as its depth below the excavation
                ' node.
                If FSlocal >= 1 Then
                    ReqToe = MyW.RES.EL(MyW.RES.iExc(MyN)) - MyW.RES.EL(i)
                    If OptRecordXML Then
                        MyXML.Add_SimpleEqual("L", "toe.FSrot=1.0", CStr(Math.Round(ReqToe, 3)), MyI.UnitL & " (required wall embedment for FSrot=1.0)")
                        MyXML.Add_SimpleEqual("El", "toe.FSrot=1.0", CStr(Math.Round(MyW.RES.EL(i), 3)), MyI.UnitL & " (wall elevation where FSrot=1.0)")
                    End If
                    Exit For
                End If
            Next i
            ' The loop ran to completion with i=Nd+1, meaning no node reached FS=1.
            If i > MyW.Nd Then
                ReqToe = -1
                If OptRecordXML Then
                    MyXML.Add_SimpleEqual("Required wall embedment to achieve FS", "rotation", "1.0", " not found.")
                End If
            End If
        End If

    End Function


    'When the wall is an add-on to existing wall, 
    'the loads are the net pressures ==>>
    'from the new wall to the old wall on the DR side
    'from the old wall to the new wall on the RES side

    Public Sub Pass_WL_ToWall(ByRef MyW As MOD_WallResults.WallResults, ByRef MyN As Integer, ByRef WI() As Double, ByRef WJ() As Double)
        ' Copies one column (index MyN) of node loads into the wall results, plus copies divided
        ' by MyW.S. The exception handler is empty, so an index failure leaves a partial copy.
        Try
            Dim i As Integer
            ' Length is taken from WI, so WJ and the MyW arrays must have at least as many rows.
            Dim i_UB As Integer = WI.GetUpperBound(0)
            For i = 0 To i_UB
                MyW.WI(i, MyN) = WI(i)
                MyW.WJ(i, MyN) = WJ(i)
                MyW.WIL(i, MyN) = WI(i) / MyW.S
                MyW.WJL(i, MyN) = WJ(i) / MyW.S
            Next i
            ' Only the scaled WJ value at the last node is zeroed, because no segment follows that
            ' node. MyW.WJ keeps its raw value.
            MyW.WJL(i_UB, MyN) = 0
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Stage indices run from 0 to GetNumberOfStages inclusive, and each one is passed on as MyN.
    ''' Each stage gets a fresh soil code filled by Return_TempUserCode. Each wall is processed only
    ''' when that stage is marked calculated, always with soil case 0.
    ''' </summary>
    Public Sub CalculateNetLoadsOnAllWalls(ByRef DS As MOD_DesignSection.DesignSection)
        Dim i_UserCodeType As Integer, i_wall As Integer
        Dim TempUserCode As MOD_SoilCodes.General_SoilCode
        For i_UserCodeType = 0 To DS.GetNumberOfStages
            TempUserCode = New MOD_SoilCodes.General_SoilCode
            DS.Return_TempUserCode(i_UserCodeType, TempUserCode)
            For i_wall = 0 To DS.GetNumberOfWalls
                If DS.Staging(i_wall).S(i_UserCodeType).IsCalculated Then
                    CalculateNetLoadOnWall(i_UserCodeType, DS.Staging(i_wall).Wres, DS.Staging(i_wall).S(i_UserCodeType), TempUserCode, 0, DS.Staging(i_wall).MyWall)
                End If
            Next i_wall
        Next i_UserCodeType

    End Sub

    ''' <summary>
    ''' Builds factored net pressures for stage MyN with Place_TotalPres and stores them in MyW
    ''' through Pass_WL_ToWall. Any exception is swallowed, leaving MyW unchanged or partly filled.
    ''' </summary>
    Public Sub CalculateNetLoadOnWall(ByRef MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef MyST As MOD_StageClass.Stage, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef SoilCase1 As Integer, ByRef MyWinst As MOD_WallResults.WallInstance)
        Try
            Dim UseTotalB As Boolean = False
            ' An UndrainedAnalysis value of 3 selects the total-stress method B flag.
            If MyST.UndrainedAnalysis = 3 Then UseTotalB = True

            Dim UseTotalNetMethodB As Boolean = UseNetWaterMethod(MyST, tempUserCode.S(0))

            Dim WaveFdriving As Double, WaveFstabilizing As Double
            Dim FsFloodDRdriving As Double, FsFloodDRstabilizing As Double

            WaveFstabilizing = 1.0 : FsFloodDRstabilizing = 1.0

            'pressures when wall embedment is too large
            Dim TransL() As Double, TransR() As Double
            Dim ELcaltoe As Double

            ' Arrays are sized to the wall's elevation nodes so the indices match MyW.RES.EL.
            ReDim TransL(MyW.RES.EL.GetUpperBound(0))
            ReDim TransR(MyW.RES.EL.GetUpperBound(0))

            Dim i_deepestEL As Integer
            i_deepestEL = MyST.SurfaceL.GetUpperBound(0)
            ' Uses the lower of the Y of the last left-surface point and the Y of the first
            ' right-surface point, further lowered to ELpass when one is in use.
            ELcaltoe = Math.Min(MyST.SurfaceL(i_deepestEL).Y, MyST.SurfaceR(0).Y)
            If MyWinst.UseElPass Then
                ELcaltoe = Math.Min(ELcaltoe, MyWinst.ELpass)
            End If

            'Get load factor to apply on waves (driving sites)
            WaveFdriving = tempUserCode.S(SoilCase1).ReturnWaveFactorUnfavorable(MyST.Water.WavesAreFloodLoads, MyST.FloodSettings.IsCoastal)
            ' Wave and flood factors come from the chosen soil case and depend on the coastal and
            ' flood-load settings of the stage.
            FsFloodDRdriving = tempUserCode.S(SoilCase1).ReturnFloodWallFactor(MyST.FloodSettings.IsCoastal(), MyST.Water.WaterFlowAreFloodLoads) 'multiply water in active condition - to increase driving pressures
            FsFloodDRstabilizing = tempUserCode.S(SoilCase1).ReturnFloodWallFactorResisting(MyST.FloodSettings.IsCoastal(), MyST.Water.WaterFlowAreFloodLoads) 're-pressurize wall by resisting dynamic pressures
            ' The stabilizing wave factor starts at 1.0, so it never exceeds 1. Example:
            ' WaveFdriving=1.5 gives 1.0, and 0.8 gives 0.8.
            WaveFstabilizing = Math.Min(WaveFdriving, WaveFstabilizing)

            Place_TotalPres(MyN, MyW, _
                        TransL, TransR, ELcaltoe, MyST.DR_Side, tempUserCode.S(SoilCase1).F_WaterDR, tempUserCode.S(SoilCase1).F_WaterRES, _
                        UseTotalNetMethodB, UseTotalB, WaveFdriving, WaveFstabilizing, FsFloodDRdriving, FsFloodDRstabilizing, -1)

            Pass_WL_ToWall(MyW, MyN, TransL, TransR)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Anch_Conventional(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef MySP As MOD_Supports.Support, ByRef MYST As MOD_StageClass.Stage, ByRef MyGWT As MODwater.GroundWaterStageData, ByRef MyB As MOD_BoringClass.Boring,
                             ByVal Dr_Side As Integer, ByVal Rs_Side As Integer, ByRef MyU As Integer, ByVal Windex As Integer, _
                             ByRef DS As MOD_DesignSection.DesignSection, ByRef TempUserCode As MOD_SoilCodes.General_SoilCode, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, _
                             ByRef EchoString As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByVal FSeffect As Double, ByRef Winst As MOD_WallResults.WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        ' Fixed earth is routed through the same free-earth routine. The flag change is made on
        ' the stage passed ByRef, so the caller sees it.
        If MYST.FixedEarth Then MYST.FreeEarth = True
        If MYST.FreeEarth Then
            ' All analysis work for this case is done by Anch_FreeEarth, which receives every
            ' argument unchanged.
            Anch_FreeEarth(MyN, MyW, MySP, MYST, MyGWT, MyB, Dr_Side, Rs_Side, MyU, Windex, DS, TempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, EchoString, MySpaceS, OptRecordXML, MyXML, FSeffect, Winst, P3)
        End If

        ' *** CHANGE CONNECTION TO CONVENTIONAL ****
        MYST.ToeFS_CALC_TYPE = 1

    End Sub
End Module

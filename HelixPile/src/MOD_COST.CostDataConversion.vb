' Rescales COST records in place: prices between currencies, prices and dimensions between unit
' systems, and rounding to two decimals. It also copies records and runs the stage-by-stage cost
' calculation and autoscheduling for a design section. The record carries its own currency (CUR)
' and unit system (UnitSystem), and the two converters update these, so each later conversion
' starts from the values the record currently holds. Both converters finish with Round_COST_DATA
' when DoRound is set. Copy_Cost lets a caller convert a duplicate without altering the source,
' and Size_M scales a value by a power of the ratio D / ST_D.
Partial Module MOD_COST

    ''' <summary>
    ''' Multiplies every price field of C by Mult = Cur2.CONV / Cur1.CONV and stores Cur2 in C.CUR,
    ''' so Cur1 must be the currency C is currently in. For example, Cur1.CONV = 1 and Cur2.CONV =
    ''' 0.9 give Mult = 0.9, and a price of 150 becomes 135. The ST_D fields, D1, D2, W_User,
    ''' Wells_SP and the Exc_ lengths keep their values here, since ModifyUnits_Cost_Data scales
    ''' them as lengths rather than prices.
    ''' </summary>
    Public Sub Convert_Cost_Data_Currency(ByRef Cur1 As Currency, ByRef Cur2 As Currency, ByRef C As COST, ByVal DoRound As Boolean)
        Dim Mult As Double = Cur2.CONV / Cur1.CONV
        C.CUR = Cur2
        C.C_WALL.SP_INST(0) *= Mult
        C.C_WALL.SP_INST(1) *= Mult

        C.C_WALL.SHP_MAT(0) *= Mult
        C.C_WALL.SHP_INST(0) *= Mult

        C.C_WALL.SHP_MAT(1) *= Mult
        C.C_WALL.SHP_INST(1) *= Mult

        C.C_WALL.SCP_INST(0) *= Mult
        C.C_WALL.SCP_INST(1) *= Mult

        C.C_WALL.SW_Trench_SOIL *= Mult
        C.C_WALL.SW_Trench_ROCK *= Mult

        C.C_TB.grout_MAT *= Mult
        C.C_TB.grout_INST *= Mult
        C.C_TB.RC(1) *= Mult
        C.C_TB.RC(0) *= Mult
        C.C_TB.RC(2) *= Mult


        C.C_TB.SC(0) *= Mult
        C.C_TB.SC(1) *= Mult
        C.C_TB.SC(2) *= Mult

        C.C_TB.Strand_MAT(0) *= Mult
        C.C_TB.Strand_MAT(1) *= Mult
        C.C_TB.Strand_MAT(2) *= Mult
        C.C_TB.Strand_MAT(3) *= Mult

        C.C_STR.Steel_C_36 *= Mult
        C.C_STR.INST *= Mult

        C.C_STR.Steel_C_50 *= Mult

        C.C_SLB.C_MAT *= Mult
        C.C_SLB.C_INST *= Mult
        C.C_SLB.R_MAT *= Mult
        C.C_SLB.R_INST *= Mult

        C.C_WALE.Cost_MAT_36 *= Mult
        C.C_WALE.INST *= Mult

        C.C_WALE.Cost_MAT_50 *= Mult
        C.C_EXC.B_M *= Mult
        C.C_EXC.B_L *= Mult
        C.C_EXC.C_M *= Mult
        C.C_EXC.C_L *= Mult
        C.C_EXC.S_L *= Mult
        C.C_EXC.R_L *= Mult
        C.C_EXC.H_E *= Mult
        C.C_WTR.Wells_MAT *= Mult
        C.C_WTR.Wells_INST *= Mult

        C.C_WTR.Pumps_INST *= Mult
        C.C_WALL.SP_Lagging_M *= Mult

        C.C_WALL.SP_Lagging_I *= Mult
        C.C_WALL.SW_Tremie_MAT *= Mult

        C.C_WALL.SW_Tremie_INST *= Mult
        C.C_TB.Header *= Mult
        ' Rounding runs only after every field has been scaled. Each pass rounds to two decimals,
        ' so converting to another currency and back with DoRound set need not give back the
        ' original values.
        If DoRound Then Round_COST_DATA(C)
    End Sub

    ''' <summary>
    ''' Scales each field of C by a power of the length factor U.L according to how it depends on
    ''' length. Fields multiplied by 1/L (MULT) or 1/L^2 (MULT1) are amounts per unit length or
    ''' area, fields multiplied by L (MULT2) are lengths, and grout uses 1/L^3 (MULT0). MULT02 =
    ''' U.Dx is used instead of L for some ST_D fields.
    ''' </summary>
    Public Sub ModifyUnits_Cost_Data(ByRef C As COST, ByVal DoRound As Boolean, ByRef U As UnitConversion, ByRef MyU As Integer)
        ' Example: U.L = 0.5 gives MULT = 2, MULT1 = 4, MULT0 = MULT3 = 8 and MULT2 = 0.5.
        Dim MULT0 As Double = 1 / (U.L ^ 3)
        Dim MULT As Double = 1 / U.L
        Dim MULT2 As Double = U.L
        Dim MULT3 As Double = 1 / (U.L ^ 3)
        Dim MULT01 As Double = 1
        Dim MULT02 As Double = U.Dx
        Dim MULT1 As Double = 1 / (U.L ^ 2)
        Dim MULT4 As Double = 1
        Dim MULT5 As Double = 1
        If MyU >= 2 And C.UnitSystem = 1 Then
            'Feet -> Meters
            MULT3 = 1 / ((U.L ^ 3) * 27)
            MULT01 = 1 / 0.908
            MULT5 = 0.454 / U.L
            MULT4 = 1 / 0.454
        End If
        ' MULT01 and MULT4 here are the reciprocals of their values in the branch above; MULT3 and
        ' MULT5 also depend on U.L.
        If MyU = 1 And C.UnitSystem > 1 Then
            'Meters -> Feet
            MULT3 = 1 / ((U.L ^ 3) / 27)
            MULT01 = 0.908
            MULT5 = 1 / 0.454 / U.L
            MULT4 = 0.454
        End If
        ' Storing MyU lets the next call start from the new system. The fields below are
        ' multiplied in place, so applying the same conversion twice compounds it.
        C.UnitSystem = MyU
        C.C_WALL.SP_INST(0) *= MULT
        ' The SP, SCP and TB ST_D fields scale by U.Dx, while the SHP, SW, EXC and Wells ST_D
        ' fields scale by U.L.
        C.C_WALL.SP_ST_D *= MULT02

        C.C_WALL.SP_INST(1) *= MULT

        C.C_WALL.SHP_MAT(0) *= MULT01
        C.C_WALL.SHP_INST(0) *= MULT01
        C.C_WALL.SHP_ST_D *= MULT2
        C.C_WALL.SHP_MAT(1) *= MULT01
        C.C_WALL.SHP_INST(1) *= MULT01

        C.C_WALL.SCP_INST(0) *= MULT
        C.C_WALL.SCP_ST_D *= MULT02
        C.C_WALL.SCP_INST(1) *= MULT

        C.C_WALL.SW_Trench_SOIL *= MULT3
        C.C_WALL.SW_ST_D *= MULT2
        C.C_WALL.SW_Trench_ROCK *= MULT3

        C.C_TB.grout_MAT *= MULT0
        C.C_TB.grout_INST *= MULT0
        C.C_TB.RC(1) *= MULT
        C.C_TB.ST_D *= MULT02
        C.C_TB.RC(0) *= MULT
        C.C_TB.RC(2) *= MULT
        C.C_TB.SC(0) *= MULT
        C.C_TB.SC(1) *= MULT
        C.C_TB.SC(2) *= MULT
        ' Strand_MAT, and W_User below, change only when the unit-system group changes, because
        ' MULT4 and MULT5 stay 1 otherwise.
        C.C_TB.Strand_MAT(0) *= MULT4
        C.C_TB.Strand_MAT(1) *= MULT4
        C.C_TB.Strand_MAT(2) *= MULT4
        C.C_TB.Strand_MAT(3) *= MULT4
        C.C_STR.Steel_C_36 *= MULT01
        C.C_STR.INST *= MULT01
        C.C_STR.Steel_C_50 *= MULT01

        C.C_SLB.C_MAT *= MULT3
        C.C_SLB.C_INST *= MULT3
        C.C_SLB.R_MAT *= MULT01
        C.C_SLB.R_INST *= MULT01

        C.C_WALE.Cost_MAT_36 *= MULT01
        C.C_WALE.INST *= MULT01

        C.C_WALE.Cost_MAT_50 *= MULT01

        C.C_EXC.B_M *= MULT3
        C.C_EXC.B_L *= MULT3
        C.C_EXC.C_M *= MULT3
        C.C_EXC.C_L *= MULT3
        C.C_EXC.S_L *= MULT3
        C.C_EXC.ST_D *= MULT2
        C.C_EXC.R_L *= MULT3
        C.C_EXC.H_E *= MULT3
        C.C_WTR.Wells_MAT *= MULT
        C.C_WTR.Wells_INST *= MULT
        C.C_WTR.Wells_ST_D *= MULT2
        C.C_WALL.SP_Lagging_M *= MULT1
        C.C_WALL.SP_Lagging_I *= MULT1
        C.C_WALL.SW_Tremie_MAT *= MULT3
        C.C_WALL.SW_Tremie_INST *= MULT3

        C.C_WALE.W_User *= MULT5
        C.C_WTR.Wells_SP *= MULT2
        C.C_EXC.D1 *= MULT2
        C.C_EXC.D2 *= MULT2
        C.Exc_L *= MULT2
        C.Exc_PER *= MULT2
        C.Exc_Lsup *= MULT2

        If DoRound Then Round_COST_DATA(C)
    End Sub

    ''' <summary>
    ''' Rounds to k = 2 decimals using Math.Round's default midpoint rule, which rounds halves to
    ''' even: 0.125 becomes 0.12 and 0.375 becomes 0.38. It covers the dimension fields that
    ''' ModifyUnits_Cost_Data scales as well as the prices.
    ''' </summary>
    Public Sub Round_COST_DATA(ByRef C As COST)
        Dim k As Integer = 2
        C.C_WALL.SP_INST(0) = Math.Round(C.C_WALL.SP_INST(0), k)
        C.C_WALL.SP_ST_D = Math.Round(C.C_WALL.SP_ST_D, k)
        C.C_WALL.SP_INST(1) = Math.Round(C.C_WALL.SP_INST(1), k)

        C.C_WALL.SHP_MAT(0) = Math.Round(C.C_WALL.SHP_MAT(0), k)
        C.C_WALL.SHP_INST(0) = Math.Round(C.C_WALL.SHP_INST(0), k)
        C.C_WALL.SHP_ST_D = Math.Round(C.C_WALL.SHP_ST_D, k)

        C.C_WALL.SHP_MAT(1) = Math.Round(C.C_WALL.SHP_MAT(1), k)
        C.C_WALL.SHP_INST(1) = Math.Round(C.C_WALL.SHP_INST(1), k)

        C.C_WALL.SCP_INST(0) = Math.Round(C.C_WALL.SCP_INST(0), k)
        C.C_WALL.SCP_ST_D = Math.Round(C.C_WALL.SCP_ST_D, k)
        C.C_WALL.SCP_INST(1) = Math.Round(C.C_WALL.SCP_INST(1), k)

        C.C_WALL.SW_Trench_SOIL = Math.Round(C.C_WALL.SW_Trench_SOIL, k)
        C.C_WALL.SW_ST_D = Math.Round(C.C_WALL.SW_ST_D, k)
        C.C_WALL.SW_Trench_ROCK = Math.Round(C.C_WALL.SW_Trench_ROCK, k)
        C.C_TB.grout_MAT = Math.Round(C.C_TB.grout_MAT, k)
        C.C_TB.grout_INST = Math.Round(C.C_TB.grout_INST, k)
        C.C_TB.RC(1) = Math.Round(C.C_TB.RC(1), k)
        C.C_TB.ST_D = Math.Round(C.C_TB.ST_D, k)
        C.C_TB.RC(0) = Math.Round(C.C_TB.RC(0), k)
        C.C_TB.RC(2) = Math.Round(C.C_TB.RC(2), k)
        C.C_TB.SC(0) = Math.Round(C.C_TB.SC(0), k)
        C.C_TB.SC(1) = Math.Round(C.C_TB.SC(1), k)
        C.C_TB.SC(2) = Math.Round(C.C_TB.SC(2), k)
        C.C_TB.Strand_MAT(0) = Math.Round(C.C_TB.Strand_MAT(0), k)
        C.C_TB.Strand_MAT(1) = Math.Round(C.C_TB.Strand_MAT(1), k)
        C.C_TB.Strand_MAT(2) = Math.Round(C.C_TB.Strand_MAT(2), k)
        C.C_TB.Strand_MAT(3) = Math.Round(C.C_TB.Strand_MAT(3), k)
        C.C_STR.Steel_C_36 = Math.Round(C.C_STR.Steel_C_36, k)
        C.C_STR.INST = Math.Round(C.C_STR.INST, k)
        C.C_STR.Steel_C_50 = Math.Round(C.C_STR.Steel_C_50, k)
        C.C_STR.INST = Math.Round(C.C_STR.INST, k)
        C.C_SLB.C_MAT = Math.Round(C.C_SLB.C_MAT, k)
        C.C_SLB.C_INST = Math.Round(C.C_SLB.C_INST, k)
        C.C_SLB.R_MAT = Math.Round(C.C_SLB.R_MAT, k)
        C.C_SLB.R_INST = Math.Round(C.C_SLB.R_INST, k)

        C.C_WALE.Cost_MAT_36 = Math.Round(C.C_WALE.Cost_MAT_36, k)
        C.C_WALE.INST = Math.Round(C.C_WALE.INST, k)
        C.C_WALE.Cost_MAT_50 = Math.Round(C.C_WALE.Cost_MAT_50, k)
        C.C_EXC.B_M = Math.Round(C.C_EXC.B_M, k)
        C.C_EXC.B_L = Math.Round(C.C_EXC.B_L, k)
        C.C_EXC.C_M = Math.Round(C.C_EXC.C_M, k)
        C.C_EXC.C_L = Math.Round(C.C_EXC.C_L, k)
        C.C_EXC.S_L = Math.Round(C.C_EXC.S_L, k)
        C.C_EXC.ST_D = Math.Round(C.C_EXC.ST_D, k)
        C.C_EXC.R_L = Math.Round(C.C_EXC.R_L, k)
        C.C_EXC.H_E = Math.Round(C.C_EXC.H_E, k)
        C.C_WTR.Wells_MAT = Math.Round(C.C_WTR.Wells_MAT, k)
        C.C_WTR.Wells_INST = Math.Round(C.C_WTR.Wells_INST, k)
        C.C_WTR.Wells_ST_D = Math.Round(C.C_WTR.Wells_ST_D, k)
        C.C_WALL.SP_Lagging_M = Math.Round(C.C_WALL.SP_Lagging_M, k)
        C.C_WALL.SP_Lagging_I = Math.Round(C.C_WALL.SP_Lagging_I, k)
        C.C_WALL.SW_Tremie_MAT = Math.Round(C.C_WALL.SW_Tremie_MAT, k)
        C.C_WALL.SW_Tremie_INST = Math.Round(C.C_WALL.SW_Tremie_INST, k)
        C.C_WALE.W_User = Math.Round(C.C_WALE.W_User, k)
        C.C_WTR.Wells_SP = Math.Round(C.C_WTR.Wells_SP, k)
        C.C_EXC.D1 = Math.Round(C.C_EXC.D1, k)
        C.C_EXC.D2 = Math.Round(C.C_EXC.D2, k)
        C.Exc_L = Math.Round(C.Exc_L, k)
        C.Exc_PER = Math.Round(C.Exc_PER, k)
        C.Exc_Lsup = Math.Round(C.Exc_Lsup, k)
    End Sub

    ''' <summary>
    ''' C2 is ByRef, so the caller's variable is replaced by a copy of C1. ReDim Preserve gives C2
    ''' its own copies of the price arrays, so converting C2 leaves C1's prices as they were. The
    ''' bounds match the highest indices that the conversion and rounding routines touch.
    ''' </summary>
    Public Sub Copy_Cost(ByRef C1 As COST, ByRef C2 As COST)
        C2 = C1
        ReDim Preserve C2.C_WALL.SP_INST(1)
        ReDim Preserve C2.C_WALL.SHP_MAT(1)
        ReDim Preserve C2.C_WALL.SHP_INST(1)
        ReDim Preserve C2.C_WALL.SCP_INST(1)
        ReDim Preserve C2.C_TB.RC(2)
        ReDim Preserve C2.C_TB.SC(2)
        ReDim Preserve C2.C_TB.Strand_MAT(3)
    End Sub


    ''' <summary>
    ''' Runs Calculate_StageCost for stages 0 through DS.GetNumberOfStages inclusive, so the stage
    ''' array must reach that index. It uses price table P3.DEEP_COST(0) and the boring at
    ''' DS.BoringIndex. Struts, tiebacks and wall come from the caller rather than from P3. Unlike
    ''' the method below, it checks no UseCost flag, module activation or demo state.
    ''' </summary>
    Public Sub COST_PerformAllCalculationsForDesignSectionBase(ByRef DS As DesignSection, ByRef tempSoils As List(Of Soil), ByRef P3 As Project3D_Deep, ByRef MyStruts As List(Of Strut), ByRef MyTiebacks() As Tieback, ByRef Wsec0 As Wall)
        Try
            For I As Integer = 0 To DS.GetNumberOfStages
                ' Any exception ends the loop with an error message. Stages before it keep CostIsCalculated =
                ' True, and later stages are not touched.
                Calculate_StageCost(I, DS.Staging(0).S, DS.Supports, DS.Staging(0).Water, P3.Borings(DS.BoringIndex), P3.DEEP_COST(0), DS.ProjectInfo, DS, False, 0, P3, MyStruts, MyTiebacks, Wsec0)
                ' The flag is set only after Calculate_StageCost returns for that stage, so it
                ' marks completed stages alone.
                DS.Staging(0).S(I).CostIsCalculated = True
            Next I
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.OkOnly, MyProgName & ": COST ESTIMATION ERROR")
        End Try
    End Sub

    ''' <summary>
    ''' Works in two phases, each inside its own Try. The first computes stage costs when stage 0
    ''' has UseCost, and the second autoschedules when any stage has UseAutoSchedule. An exception
    ''' in the first phase is reported, and the second phase still runs.
    ''' </summary>
    Public Sub COST_PerformAllCalculationsForDesignSection(ByRef DS As DesignSection, ByRef TXT_Up As TextBox, ByRef TXT_Msg As TextBox, ByRef tempUserCode As General_SoilCode, ByRef tempSoils As List(Of Soil), ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
        Dim Msg As String, I As Integer
        Try
            If DS.Staging(0).S(0).UseCost Then
                If EnableCostItems = False Then
                    If LangNumber = 1 Then
                        Msg = "Modulo Stima costi non attivo"
                        MsgBox(Msg, MsgBoxStyle.OkOnly, MyProgName & ":  Modulo non attivo.")
                    Else
                        Msg = "Cost estimation module not activated"
                        MsgBox(Msg, MsgBoxStyle.OkOnly, MyProgName & ":  Module not activated.")
                    End If
                    ' Exit Sub leaves the whole method, so the autoscheduling phase below is
                    ' skipped as well.
                    Exit Sub
                End If
                Calc_Message = "Perform Cost estimation." & vbCrLf
                Update_TXTbox(TXT_Up, Calc_Message)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    " & Calc_Message)
                If VersionDemo = False Then
                    For I = 0 To DS.GetNumberOfStages
                        Calculate_StageCost(I, DS.Staging(0).S, DS.Supports, DS.Staging(0).Water, P3.Borings(DS.BoringIndex), P3.DEEP_COST(0), DS.ProjectInfo, DS, False, 0, P3, P3.Struts, P3.Tiebacks)
                        DS.Staging(0).S(I).CostIsCalculated = True
                    Next I
                Else
                    Msg = "Demo version does not allow cost calculations"
                    Update_TXTbox(TXT_Msg, Msg & vbCrLf)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    " & Msg)
                    MsgBox(Msg, MsgBoxStyle.OkOnly, MyProgName & ": DEMO VERSION")
                    DS.Staging(0).S(I).CostIsCalculated = False
                End If
            End If
        Catch ex As Exception
            DS.Staging(0).S(I).CostIsCalculated = False
            MsgBox(ex.ToString, MsgBoxStyle.OkOnly, MyProgName & ": COST ESTIMATION ERROR")
            Msg = MyProgName & ": Cost estimation error" & vbCrLf
            Update_TXTbox(TXT_Msg, Msg)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    " & Msg)
        End Try
        Try
            Dim AutoSc As Boolean = False
            ' One stage with UseAutoSchedule is enough to run autoscheduling for the whole
            ' section.
            For I = 0 To DS.GetNumberOfStages
                If DS.Staging(0).S(I).UseAutoSchedule Then AutoSc = True
            Next I
            If AutoSc Then
                ' Stage costs are computed here only when the first phase skipped them because
                ' UseCost is off. When UseCost is on they are not recomputed, even if the first
                ' phase failed.
                If DS.Staging(0).S(0).UseCost = False Then
                    If VersionDemo = False Then
                        For I = 0 To DS.GetNumberOfStages
                            Calculate_StageCost(I, DS.Staging(0).S, DS.Supports, DS.Staging(0).Water, P3.Borings(DS.BoringIndex), P3.DEEP_COST(0), DS.ProjectInfo, DS, False, 0, P3, P3.Struts, P3.Tiebacks)
                            DS.Staging(0).S(I).CostIsCalculated = True
                        Next I
                    End If
                End If
                ' The nested Try gives autoscheduling failures their own message title, separate
                ' from cost-estimation errors.
                Try
                    If Not VersionDemo Then
                        Calc_Message = "Perform autoscheduling & crew/construction team based cost estimation." & vbCrLf
                        Update_TXTbox(TXT_Up, Calc_Message)
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    " & Calc_Message)
                        AUTO_SCHEDULE(DS.Staging(0).S, DS.Staging(0).Wres, DS.ProjectInfo, P3.DEEP_COST(0), TEAM, DS.Staging(0).Water, P3.Borings(DS.BoringIndex), tempSoils, tempUserCode, DS, DS.Staging(0).MyWall, DS.GetWallSection(0, P3))
                    Else
                        Msg = "Demo version does not allow cost calculations"
                        MsgBox(Msg, MsgBoxStyle.OkOnly, MyProgName & ": DEMO VERSION")
                        DS.Staging(0).S(I).CostIsCalculated = False
                        Msg &= vbCrLf
                        Update_TXTbox(TXT_Msg, Msg)
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    " & Msg)
                    End If
                Catch ex As Exception
                    MsgBox(ex.ToString, MsgBoxStyle.OkOnly, MyProgName & ": AUTOSCHEDULING ERROR")
                    Msg = MyProgName & ": Autoscheduling error" & vbCrLf
                    Update_TXTbox(TXT_Msg, Msg)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    " & Msg)
                End Try
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.OkOnly, MyProgName & ": COST ESTIMATION ERROR")
            Msg = MyProgName & ": Cost estimation error" & vbCrLf
            Update_TXTbox(TXT_Msg, Msg)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    " & Msg)
        End Try
    End Sub


    ''' <summary>
    ''' Returns f * (D / ST_D)^m, raised to at least 1 when MoreThan1 is set. For example, f = 100,
    ''' D = 2, ST_D = 1 and m = 0.5 give about 141.42. With f = 0.5, D = 1, ST_D = 2 and m = 1 the
    ''' result is 0.25, which becomes 1 when MoreThan1 is set. An ST_D of zero yields a Double
    ''' infinity or NaN, not an exception.
    ''' </summary>
    Public Function Size_M(ByVal m As Double, ByVal D As Double, ByVal ST_D As Double, ByVal f As Double, ByVal MoreThan1 As Boolean) As Double
        Dim s As Double = f * ((D / ST_D) ^ m)
        If MoreThan1 Then s = Math.Max(1, s)
        Size_M = s
    End Function

End Module

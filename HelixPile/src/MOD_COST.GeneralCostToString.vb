Partial Module MOD_COST
    ''' <summary>
    ''' Writes the general cost table of C as text that GeneneralCost_From_String reads back: 37 rows of six
    ''' fields (five ended by DIVS, the last by a line end), every value at the position the reader takes it
    ''' from, then the unit-system line and the strut/top-down factors. Fields the reader skips (labels,
    ''' notes) are copied from the table at FileLocation2 when it can be read with the same layout, else "0".
    ''' </summary>
    Public Sub Default_GeneralCost_To_String(ByRef C As COST, ByVal FileLocation2 As String, ByRef MyText As String, ByRef MyI As Integer,
                                             ByRef DIVS As String, ByVal MyVER As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Const NF As Integer = 222
        Dim F(NF - 1) As String
        Dim T() As String = CostTemplateFields(FileLocation2, DIVS)
        For k = 0 To NF - 1
            F(k) = If(T IsNot Nothing AndAlso T.Length > NF, T(k), "0")
        Next
        On Error Resume Next ' a table part not dimensioned keeps its template/zero fields
        CostField(F, 0, C.CUR.DES) : CostField(F, 1, C.CUR.CONV) : CostField(F, 3, MyI) : CostField(F, 8, C.C_WALL.SP_INST(0)) : CostField(F, 9, C.C_WALL.SP_ST_D)
        CostField(F, 14, C.C_WALL.SP_INST(1)) : CostField(F, 19, C.C_WALL.SHP_MAT(0)) : CostField(F, 20, C.C_WALL.SHP_INST(0)) : CostField(F, 21, C.C_WALL.SHP_ST_D)
        CostField(F, 25, C.C_WALL.SHP_MAT(1)) : CostField(F, 26, C.C_WALL.SHP_INST(1)) : CostField(F, 32, C.C_WALL.SCP_INST(0)) : CostField(F, 33, C.C_WALL.SCP_ST_D)
        CostField(F, 38, C.C_WALL.SCP_INST(1)) : CostField(F, 44, C.C_WALL.SW_Trench_SOIL) : CostField(F, 45, C.C_WALL.SW_ST_D)
        CostField(F, 50, C.C_WALL.SW_Trench_ROCK) : CostField(F, 55, C.C_TB.grout_MAT) : CostField(F, 56, C.C_TB.grout_INST) : CostField(F, 62, C.C_TB.RC(1))
        CostField(F, 63, C.C_TB.ST_D) : CostField(F, 68, C.C_TB.RC(0)) : CostField(F, 74, C.C_TB.RC(2)) : CostField(F, 80, C.C_TB.SC(0)) : CostField(F, 81, C.C_TB.ST_D)
        CostField(F, 86, C.C_TB.SC(1)) : CostField(F, 92, C.C_TB.SC(2)) : CostField(F, 97, C.C_TB.Strand_MAT(0)) : CostField(F, 103, C.C_TB.Strand_MAT(1))
        CostField(F, 109, C.C_TB.Strand_MAT(2)) : CostField(F, 115, C.C_TB.Strand_MAT(3)) : CostField(F, 121, C.C_STR.Steel_C_36) : CostField(F, 122, C.C_STR.INST)
        CostField(F, 127, C.C_STR.Steel_C_50) : CostField(F, 128, C.C_STR.INST) : CostField(F, 133, C.C_SLB.C_MAT) : CostField(F, 134, C.C_SLB.C_INST)
        CostField(F, 139, C.C_SLB.R_MAT) : CostField(F, 140, C.C_SLB.R_INST) : CostField(F, 151, C.C_WALE.Cost_MAT_36) : CostField(F, 152, C.C_WALE.INST)
        CostField(F, 157, C.C_WALE.Cost_MAT_50) : CostField(F, 163, C.C_EXC.B_M) : CostField(F, 164, C.C_EXC.B_L) : CostField(F, 169, C.C_EXC.C_M) : CostField(F, 170, C.C_EXC.C_L)
        CostField(F, 176, C.C_EXC.S_L) : CostField(F, 177, C.C_EXC.ST_D) : CostField(F, 182, C.C_EXC.R_L) : CostField(F, 183, C.C_EXC.ST_D) : CostField(F, 188, C.C_EXC.H_E)
        CostField(F, 189, C.C_EXC.ST_D) : CostField(F, 193, C.C_WTR.Wells_MAT) : CostField(F, 194, C.C_WTR.Wells_INST) : CostField(F, 195, C.C_WTR.Wells_ST_D)
        CostField(F, 200, C.C_WTR.Pumps_INST) : CostField(F, 205, C.C_WALL.SP_Lagging_M) : CostField(F, 206, C.C_WALL.SP_Lagging_I)
        CostField(F, 211, C.C_WALL.SW_Tremie_MAT) : CostField(F, 212, C.C_WALL.SW_Tremie_INST) : CostField(F, 218, C.C_TB.Header)
        On Error GoTo 0
        Dim sb As New System.Text.StringBuilder
        For k = 0 To NF - 1
            sb.Append(F(k)).Append(If(k Mod 6 = 5, vbCrLf, DIVS))
        Next
        sb.Append(C.UnitSystem).Append(vbCrLf)
        sb.Append(C.C_EXC.F_Struts).Append(DIVS).Append(C.C_EXC.F_TopDown).Append(vbCrLf)
        MyText = sb.ToString
    End Sub

    Private Function CostTemplateFields(ByVal FileLocation2 As String, ByVal DIVS As String) As String()
        Try
            If IO.File.Exists(FileLocation2) Then Return IO.File.ReadAllText(FileLocation2).Replace(vbCrLf, DIVS).Split({DIVS}, StringSplitOptions.None)
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Private Sub CostField(ByRef F() As String, ByVal k As Integer, ByVal v As Object)
        F(k) = CStr(v)
    End Sub
End Module

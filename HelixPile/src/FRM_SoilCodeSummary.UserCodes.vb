Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_SoilCodes
' User combinations of FRM_SoilCodeSummary: grid rows (DGR) <-> UserSoilCodes1, the "n: name" list of
' COL_UseList, the section choices (DGV_DSuserNew) -> stage MultCode lists, and the database text file
' (tab-separated, grid columns 0 to 41, the layout InsertCombsFromFIle1 reads).
Partial Public Class FRM_SoilCodeSummary
    Private Const UserFileFields As Integer = 42

    Private Shared Function CellD(ByVal R As DataGridViewRow, k As Integer, old As Double) As Double
        If k >= R.Cells.Count Then Return old
        Dim v = R.Cells(k).Value
        If TypeOf v Is Boolean Then Return If(CBool(v), 1, 0)
        If v IsNot Nothing AndAlso IsNumeric(v) Then Return CDbl(v)
        Return old
    End Function

    Private Shared Function CellB(ByVal R As DataGridViewRow, k As Integer, old As Boolean) As Boolean
        If k >= R.Cells.Count OrElse R.Cells(k).Value Is Nothing Then Return old
        Dim b As Boolean
        If Boolean.TryParse(R.Cells(k).Value.ToString, b) Then Return b
        Return CellD(R, k, If(old, 1, 0)) <> 0
    End Function

    ''' <summary>Reads DGR row X back into C (name, and case S(0) in the columns UpdateDGRuserCodes writes)
    ''' and refreshes its entry in COL_UseList.</summary>
    Private Sub GetUserMultipleCodeOnlyFromLine(ByRef C As General_SoilCode, ByVal X As Integer)
        Dim R As DataGridViewRow = DGR.Rows(X)
        If C.S.Count = 0 Then C.S.Add(New SoilCodeCase)
        If R.Cells(0).Value IsNot Nothing Then C.Name = R.Cells(0).Value.ToString
        With C.S(0)
            If R.Cells(1).Value IsNot Nothing Then .Name = R.Cells(1).Value.ToString
            .IsService = CellB(R, 2, .IsService)
            .F_Fr = CellD(R, 3, .F_Fr) : .F_C = CellD(R, 4, .F_C) : .F_Su = CellD(R, 5, .F_Su)
            .F_Wall = CellD(R, 6, .F_Wall) : .F_LV = CellD(R, 7, .F_LV) : .F_LP = CellD(R, 8, .F_LP)
            .F_ANCH_T = CellD(R, 9, .F_ANCH_T) : .F_ANCH_P = CellD(R, 10, .F_ANCH_P) : .F_EQ = CellD(R, 11, .F_EQ)
            .F_gDSTAB = CellD(R, 12, .F_gDSTAB) : .F_gSTAB = CellD(R, 13, .F_gSTAB) : .F_RES = CellD(R, 14, .F_RES)
            .F_DriveEarth = CellD(R, 15, .F_DriveEarth) : .F_WaterDR = CellD(R, 16, .F_WaterDR) : .F_WaterRES = CellD(R, 17, .F_WaterRES)
            .F_HYDgSTAB = CellD(R, 18, .F_HYDgSTAB) : .F_HYDgDST = CellD(R, 19, .F_HYDgDST)
            .UseGlobalMultiplierInParatie = CellB(R, 20, .UseGlobalMultiplierInParatie)
            .UseWallFS = CellB(R, 21, .UseWallFS)
            .AllowFSgeoUSER = Not CellB(R, 22, Not .AllowFSgeoUSER) ' the column shows the inverse
            .F_Qskin = CellD(R, 23, .F_Qskin) : .F_QskinNails = CellD(R, 24, .F_QskinNails) : .F_PL = CellD(R, 25, .F_PL)
            .F_FrNailM = CellD(R, 26, .F_FrNailM) : .F_CnailM = CellD(R, 27, .F_CnailM) : .F_SuNailM = CellD(R, 28, .F_SuNailM)
            .UseFS_STR_Nails = CellB(R, 29, .UseFS_STR_Nails) : .FS_STR_NAILS = CellD(R, 30, .FS_STR_NAILS)
            .DivideRatEnd = CellB(R, 31, .DivideRatEnd)
            .UseFS_STR_SoinNailFacing = CellB(R, 32, .UseFS_STR_SoinNailFacing)
            .FS_STR_SoilNailFacing = CellD(R, 33, .FS_STR_SoilNailFacing)
            .FS_STR_SoilNailFacingPermanent = CellD(R, 34, .FS_STR_SoilNailFacingPermanent)
            .UseSoilReinf_FS = CellB(R, 35, .UseSoilReinf_FS)
            .FS_SteelStrip_Static = CellD(R, 36, .FS_SteelStrip_Static) : .FS_SteelStrip_Eq = CellD(R, 37, .FS_SteelStrip_Eq)
            .FS_SteelGrid_Static = CellD(R, 38, .FS_SteelGrid_Static) : .FS_SteelGrid_Eq = CellD(R, 39, .FS_SteelGrid_Eq)
            .FS_Geosynthetics_Static = CellD(R, 40, .FS_Geosynthetics_Static) : .FS_Geosynthetics_Eq = CellD(R, 41, .FS_Geosynthetics_Eq)
            .DoNotUseNetWaterMethod = CellB(R, 42, .DoNotUseNetWaterMethod)
            .F_Bearing = CellD(R, 43, .F_Bearing) : .F_Sliding = CellD(R, 44, .F_Sliding)
            .F_LVfavor = CellD(R, 45, .F_LVfavor) : .F_LPfavor = CellD(R, 46, .F_LPfavor)
            .UseSoilReinf_FS_GEO = CellB(R, 47, .UseSoilReinf_FS_GEO)
            .FS_SoilReinforcementGeo = CellD(R, 48, .FS_SoilReinforcementGeo)
            .FS_SoilReinforcementGeo_EQ = CellD(R, 49, .FS_SoilReinforcementGeo_EQ)
            .F_BearingMSE = CellD(R, 50, .F_BearingMSE)
        End With
        If X < COL_UseList.Items.Count Then COL_UseList.Items(X) = UserCombListText(C, X)
    End Sub

    ''' <summary>Makes UC match the DGR rows (new rows start as a one-case copy of standard code 0) and
    ''' reads every row into it, then rebuilds COL_UseList.</summary>
    Private Sub GetUserMultipleCodesOnly(ByRef UC As List(Of General_SoilCode))
        Dim n As Integer = DGR.Rows.Count
        While UC.Count > n : UC.RemoveAt(UC.Count - 1) : End While
        While UC.Count < n
            Dim M As General_SoilCode = SoilCodes(0).Clone()
            M.S.Clear()
            M.S.Add(SoilCodes(0).S(0).Clone)
            UC.Add(M)
        End While
        For X = 0 To n - 1
            GetUserMultipleCodeOnlyFromLine(UC(X), X)
        Next
        UpdateUserCombList(UC)
    End Sub

    Private Shared Function UserCombListText(ByRef C As General_SoilCode, ByVal i As Integer) As String
        Return i & ": " & C.Name & If(C.S.Count > 0, " - " & C.S(0).Name, "")
    End Function

    ''' <summary>One "n: name - case" item per user combination, n being its index.</summary>
    Private Sub UpdateUserCombList(ByRef UC As List(Of General_SoilCode))
        COL_UseList.Items.Clear()
        For i = 0 To UC.Count - 1
            COL_UseList.Items.Add(UserCombListText(UC(i), i))
        Next
    End Sub

    ''' <summary>An = "n: text" chosen for section d1: combination n becomes the one the section uses.</summary>
    Private Sub GetUserCombListVal(ByVal An As String, ByVal d1 As Integer)
        If String.IsNullOrEmpty(An) OrElse An.IndexOf(":") < 1 Then Exit Sub
        Dim n As Integer = CInt(An.Substring(0, An.IndexOf(":")))
        For j = 0 To DSuserCodeUsage.GetUpperBound(1)
            DSuserCodeUsage(d1, j) = (j = n)
        Next
    End Sub

    ''' <summary>
    ''' Writes each section's user-combination choice into all its stages: UseMultipleCodes from DSuseMulti and
    ''' one MultCode entry per user code, in use where DSuserCodeUsage marks it (the first code if none).
    ''' UC Nothing means the committed list UserSoilCodes.
    ''' </summary>
    Private Sub GetUserMultipleCodes(ByRef DS() As DesignSection, ByVal UC As List(Of General_SoilCode))
        If UC Is Nothing Then UC = UserSoilCodes
        Try : GetUserCodeUsageGrid() : Catch ex As Exception : End Try
        For d = 0 To DS.GetUpperBound(0)
            Dim L As New List(Of MultCodeUse)
            Dim any As Boolean = False
            For j = 0 To UC.Count - 1
                Dim u As Boolean = False
                Try : u = DSuserCodeUsage(d, j) : Catch ex As Exception : End Try
                any = any Or u
                L.Add(New MultCodeUse With {.UserCodeIndex = j, .UseCode = u})
            Next
            If Not any AndAlso L.Count > 0 Then L(0).UseCode = True
            Dim multi As Boolean = False
            Try : multi = DSuseMulti(d) : Catch ex As Exception : End Try
            For j = 0 To DS(d).GetNumberOfStages()
                DS(d).Stages(j).UseMultipleCodes = multi
                DS(d).Stages(j).MultCode = MultCodeUse.CloneList(L)
            Next
            MOD_WallElements.PassZeroStageMultipleCodeSettingsToAllStages(DS(d))
        Next
    End Sub

    ''' <summary>Writes the DGR rows to MyFile as InsertCombsFromFIle1 reads them: a header line, one line of
    ''' 42 tab-separated fields per row (flags as 1/0) and a closing empty line (the reader reads one
    ''' record less than the lines after the header).</summary>
    Private Sub SaveExternalUserCodes(ByVal MyFile As String)
        Try : FileClose(6) : Catch ex As Exception : End Try
        FileOpen(6, MyFile, OpenMode.Output)
        Try
            Dim F(UserFileFields - 1) As String
            For k = 0 To UserFileFields - 1
                F(k) = If(k < DGR.Columns.Count, DGR.Columns(k).HeaderText, "")
            Next
            PrintLine(6, String.Join(vbTab, F))
            For Each R As DataGridViewRow In DGR.Rows
                For k = 0 To UserFileFields - 1
                    Dim v = If(k < R.Cells.Count, R.Cells(k).Value, Nothing)
                    If k < 2 Then
                        F(k) = If(v Is Nothing, "", v.ToString)
                    ElseIf TypeOf v Is Boolean Then
                        F(k) = If(CBool(v), "1", "0")
                    Else
                        F(k) = CellD(R, k, 0).ToString
                    End If
                Next
                PrintLine(6, String.Join(vbTab, F))
            Next
            PrintLine(6, "")
        Finally
            FileClose(6)
        End Try
    End Sub
End Class

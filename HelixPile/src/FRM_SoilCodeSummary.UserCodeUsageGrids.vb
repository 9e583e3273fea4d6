' Lets the user pick a soil code and case for each row of the design-section grid, and choose
' which user-defined combinations each design section uses. Selecting a code fills the case list.
' Applying writes code and case indices into the per-row arrays RowSoilCodeIndex and
' RowSoilCaseIndex, keyed to sections through RowDSindex and RowStageIndex. GetValuesForm later
' copies those indices, DSuseMulti and the working list UserSoilCodes1 into the design sections.
' While the import panel GRB_Codes2 is open, the other controls stay disabled until BTN_Okstandard
' copies a standard case into the selected combination. Almost every step sits in an empty
' Try/Catch, so a failure silently ends only that step.
#Region "Imports"

Imports System.Drawing
Imports System.Windows.Forms

Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_SOIL_Materials
Imports HelixPile.MOD_1D_Soil


Imports HelixPile.MOD_Localization
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_DesignSection
Imports DevExpress.XtraPrinting.Native
Imports HelixPile.MOD_UI_3D_Utilities
Imports HelixPile.MOD_Soil_Class
Imports ZedGraph
Imports DevExpress.XtraPrinting.Export.Pdf

#End Region

Partial Public Class FRM_SoilCodeSummary
    Inherits Form


    ''' <summary>
    ''' Shows the factors of one soil code case as a one-column grid, with one row per parameter.
    ''' </summary>
    Private Sub UpdateCaseGrid(ByRef SC As SoilCodeCase)

        Dim O1(,) As String
        Dim O2() As String
        ' Rows are cleared first so that the new rows start at index 0, matching i when their
        ' header cells are set below.
        Try : DGV_Case.Rows.Clear() : Catch ex As Exception : End Try
        ' O2 is a one-element buffer reused as the cell values for each added row.
        ReDim O2(0)

        Try
            GenerateSoilCodeCaseTableVertical(O1, SC, False, "No Code", True, True, True, True, False, True, True, Nothing)
            LAB_DECRIBE.Text = "Case description: " & SC.Description
            ' O1 is read with index 0 of the first dimension as the parameter label and index 1 as
            ' its value, so each i in the second dimension becomes one grid row.
            For i = 0 To O1.GetUpperBound(1)
                O2(0) = O1(1, i)
                DGV_Case.Rows.Add(O2)
                DGV_Case.Rows(i).HeaderCell.Value = O1(0, i)
            Next
        Catch ex As Exception
        End Try

    End Sub

#Region "Events"


    ''' <summary>
    ''' Refills the case combo with the names of the cases of the chosen code, then selects the
    ''' first case.
    ''' </summary>
    Private Sub CBX_SoilCode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_SoilCode.SelectedIndexChanged

        Dim index As Integer = CBX_SoilCode.SelectedIndex
        Dim i As Integer
        Try
            CBX_SoilCodeCase.Items.Clear()
            ' When nothing is selected, SelectedIndex is -1 and the lookup raises an exception.
            ' The empty Catch swallows it and leaves the case list empty.
            For i = 0 To SoilCodes(index).S.Count - 1
                CBX_SoilCodeCase.Items.Add(SoilCodes(index).S(i).Name)
            Next
            ' A code with no cases makes this assignment throw, which the Catch also absorbs.
            CBX_SoilCodeCase.SelectedIndex = 0

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Assigns the currently chosen code and case to every selected row of DGV1 and refreshes the
    ''' user-combination grid.
    ''' </summary>
    Private Sub BTN_Apply_Click(sender As Object, e As EventArgs) Handles BTN_Apply.Click

        Try
            Dim pointList() As Integer

            Dim LastIndex As Integer = -1

            ' pointList grows by one slot for each selected row. For example, if rows 1 and 4 are
            ' selected, pointList = {1, 4} and LastIndex = 1.
            For j = 0 To DGV1.Rows.Count - 1

                If DGV1.Rows(j).Selected = True Then
                    LastIndex += 1
                    ReDim Preserve pointList(LastIndex)
                    pointList(LastIndex) = j

                End If
            Next

            ' Exit Sub also skips the refresh of DGV_DSuserNew at the end, so nothing changes when
            ' no row is selected.
            If LastIndex < 0 Then MsgBox("Please select atleast one row", , "Note: Change cannot be applied") : Exit Sub

            Dim SC = CBX_SoilCode.SelectedIndex
            Dim SCC = CBX_SoilCodeCase.SelectedIndex

            For j = 0 To LastIndex

                RowSoilCodeIndex(pointList(j)) = SC
                RowSoilCaseIndex(pointList(j)) = SCC
                ' A row given a standard code turns off the user-combination flag of its design
                ' section. The Try guards against a section index outside DSuseMulti.
                Try : DSuseMulti(RowDSindex(pointList(j))) = False : Catch ex As Exception : End Try
                ' Columns 2 and 3 of DGV1 show the code name and the case name.
                DGV1.Item(2, pointList(j)).Value = SoilCodes(SC).Name
                DGV1.Item(3, pointList(j)).Value = SoilCodes(SC).S(SCC).Name

            Next

            'Update case 
            Try : UpdateCaseGrid(SoilCodes(SC).S(SCC)) : Catch ex As Exception : End Try


        Catch ex As Exception
        End Try

        ' This call is outside the outer Try, so it runs even if applying the change failed
        ' partway.
        Try : Update_DGR_UserDSnew(DGV_DSuserNew, DesignSections, UserSoilCodes1, True) : Catch ex As Exception : End Try

    End Sub


    Private Sub BTNok_Click(sender As Object, e As EventArgs) Handles BTNok.Click

        ' Hide, rather than Close, keeps the form instance and its fields available after the
        ' dialog disappears.
        GetValsB = True
        Me.Hide()

    End Sub

    ''' <summary>
    ''' Writes the per-row code choices into the stages of the given design sections, then rebuilds
    ''' UserSoilCodes and the per-stage combination lists.
    ''' </summary>
    Private Sub GetValuesForm(ByRef DS() As DesignSection)


        Dim NS, d1, j As Integer

        Try

            For i = 0 To DGV1.Rows.Count - 1

                d1 = RowDSindex(i)

                ' A negative RowStageIndex means the row stands for every stage of the section.
                ' Otherwise it names a single stage.
                If RowStageIndex(i) < 0 Then
                    'all stages

                    NS = Project3D.DesignSections(d1).GetNumberOfStages()

                    ' Rows marked -1 (service) or -2 (user multiple) are skipped, so their stages
                    ' keep the code settings they already had.
                    If RowSoilCodeIndex(i) >= 0 Then
                        ' The loop runs over stage indices 0 through NS inclusive.
                        For j = 0 To NS
                            DS(d1).Stages(j).SoilCode_Use = True
                            DS(d1).Stages(j).UseMultipleCodes = DSuseMulti(d1)
                            ' Math.Max clamps to 0, though only indices of 0 or more reach this
                            ' point.
                            DS(d1).Stages(j).SoilCode_Index = Math.Max(RowSoilCodeIndex(i), 0)
                            DS(d1).Stages(j).SoilCode_Case = Math.Max(RowSoilCaseIndex(i), 0)
                        Next
                    End If
                Else

                    If RowSoilCodeIndex(i) >= 0 Then
                        j = RowStageIndex(i)
                        DS(d1).Stages(j).SoilCode_Use = True
                        DS(d1).Stages(j).UseMultipleCodes = DSuseMulti(d1)
                        DS(d1).Stages(j).SoilCode_Index = Math.Max(RowSoilCodeIndex(i), 0)
                        DS(d1).Stages(j).SoilCode_Case = Math.Max(RowSoilCaseIndex(i), 0)
                    End If
                End If
            Next

        Catch ex As Exception
        End Try

        'Update User Codes
        Try

            Dim Nsc As Integer = UserSoilCodes1.Count - 1
            ' UserSoilCodes is refilled with Clone() results of each working entry, not the same
            ' references held by UserSoilCodes1.
            UserSoilCodes.Clear()
            For Each C In UserSoilCodes1
                UserSoilCodes.Add(C.Clone())
            Next

            ' Generic and user codes creates a List of mulptiple codes assigned to each stage
            GetUserMultipleCodes(DS, Nothing)


        Catch ex As Exception
        End Try

    End Sub

    Private Sub InitFormLocale()

        ' The form is passed as a Form variable to the module routine of the same name.
        Dim F As Form = Me

        ' The call is qualified with the module name because an unqualified call would resolve to
        ' this private method itself.
        MOD_Localization.InitFormLocale(F)

    End Sub


    ''' <summary>
    ''' Writes the fields of case CaseIndex1 of CB into row i of DT. Row i must already exist, and
    ''' columns 0 to 50 must follow the same layout that UpdateDGRuserCodes fills.
    ''' </summary>
    Private Sub UpdateROWfromCB(i As Integer, DT As DataGridView, CB As General_SoilCode, CaseIndex1 As Integer)

        Dim DEREC As Boolean = True

        DT.Item(0, i).Value = CB.Name
        DT.Item(1, i).Value = CB.S(CaseIndex1).Name
        DT.Item(2, i).Value = CB.S(CaseIndex1).IsService
        DT.Item(3, i).Value = CB.S(CaseIndex1).F_Fr
        DT.Item(4, i).Value = CB.S(CaseIndex1).F_C
        DT.Item(5, i).Value = CB.S(CaseIndex1).F_Su
        DT.Item(6, i).Value = CB.S(CaseIndex1).F_Wall
        DT.Item(7, i).Value = CB.S(CaseIndex1).F_LV
        DT.Item(8, i).Value = CB.S(CaseIndex1).F_LP
        DT.Item(9, i).Value = CB.S(CaseIndex1).F_ANCH_T
        DT.Item(10, i).Value = CB.S(CaseIndex1).F_ANCH_P
        DT.Item(11, i).Value = CB.S(CaseIndex1).F_EQ
        DT.Item(12, i).Value = CB.S(CaseIndex1).F_gDSTAB
        DT.Item(13, i).Value = CB.S(CaseIndex1).F_gSTAB
        DT.Item(14, i).Value = CB.S(CaseIndex1).F_RES
        DT.Item(15, i).Value = CB.S(CaseIndex1).F_DriveEarth
        DT.Item(16, i).Value = CB.S(CaseIndex1).F_WaterDR
        DT.Item(17, i).Value = CB.S(CaseIndex1).F_WaterRES
        DT.Item(18, i).Value = CB.S(CaseIndex1).F_HYDgSTAB
        DT.Item(19, i).Value = CB.S(CaseIndex1).F_HYDgDST
        DT.Item(20, i).Value = CB.S(CaseIndex1).UseGlobalMultiplierInParatie
        DT.Item(21, i).Value = CB.S(CaseIndex1).UseWallFS
        ' The flag is stored inverted: AllowFSgeoUSER = True gives 0 and False gives 1. DEREC is
        ' simply True.
        Select Case CB.S(CaseIndex1).AllowFSgeoUSER
            Case False
                DT.Item(22, i).Value = 1
            Case DEREC
                DT.Item(22, i).Value = 0
        End Select
        DT.Item(23, i).Value = CB.S(CaseIndex1).F_Qskin
        DT.Item(24, i).Value = CB.S(CaseIndex1).F_QskinNails
        DT.Item(25, i).Value = CB.S(CaseIndex1).F_PL
        DT.Item(26, i).Value = CB.S(CaseIndex1).F_FrNailM
        DT.Item(27, i).Value = CB.S(CaseIndex1).F_CnailM
        DT.Item(28, i).Value = CB.S(CaseIndex1).F_SuNailM
        DT.Item(29, i).Value = CB.S(CaseIndex1).UseFS_STR_Nails
        DT.Item(30, i).Value = CB.S(CaseIndex1).FS_STR_NAILS
        DT.Item(31, i).Value = CB.S(CaseIndex1).DivideRatEnd
        DT.Item(32, i).Value = CB.S(CaseIndex1).UseFS_STR_SoinNailFacing
        DT.Item(33, i).Value = CB.S(CaseIndex1).FS_STR_SoilNailFacing
        DT.Item(34, i).Value = CB.S(CaseIndex1).FS_STR_SoilNailFacingPermanent
        DT.Item(35, i).Value = CB.S(CaseIndex1).UseSoilReinf_FS
        DT.Item(36, i).Value = CB.S(CaseIndex1).FS_SteelStrip_Static
        DT.Item(37, i).Value = CB.S(CaseIndex1).FS_SteelStrip_Eq
        DT.Item(38, i).Value = CB.S(CaseIndex1).FS_SteelGrid_Static
        DT.Item(39, i).Value = CB.S(CaseIndex1).FS_SteelGrid_Eq
        DT.Item(40, i).Value = CB.S(CaseIndex1).FS_Geosynthetics_Static
        DT.Item(41, i).Value = CB.S(CaseIndex1).FS_Geosynthetics_Eq
        ' DoNotUseNetWaterMethod is stored as 1 when set and 0 otherwise.
        If CB.S(CaseIndex1).DoNotUseNetWaterMethod = True Then
            DT.Item(42, i).Value = 1
        Else
            DT.Item(42, i).Value = 0
        End If
        DT.Item(43, i).Value = CB.S(CaseIndex1).F_Bearing
        DT.Item(44, i).Value = CB.S(CaseIndex1).F_Sliding
        DT.Item(45, i).Value = CB.S(CaseIndex1).F_LVfavor
        DT.Item(46, i).Value = CB.S(CaseIndex1).F_LPfavor
        If CB.S(CaseIndex1).UseSoilReinf_FS_GEO = True Then
            DT.Item(47, i).Value = 1
        Else
            DT.Item(47, i).Value = 0
        End If
        DT.Item(48, i).Value = CB.S(CaseIndex1).FS_SoilReinforcementGeo
        DT.Item(49, i).Value = CB.S(CaseIndex1).FS_SoilReinforcementGeo_EQ

        DT.Item(50, i).Value = CB.S(CaseIndex1).F_BearingMSE

    End Sub

    ''' <summary>
    ''' Rebuilds the user-combination grid with one row per code. Only the first case, S(0), of each
    ''' code is shown.
    ''' </summary>
    Private Sub UpdateDGRuserCodes(ByRef CB As List(Of General_SoilCode), ByRef DT As DataGridView)

        Try

            DT.Rows.Clear()

            Dim Dn = CB.Count - 1
            ' An empty list leaves the grid cleared with no rows.
            If Dn >= 0 Then
                For t = 0 To Dn
                    DT.Rows.Add()
                    DT.Item(0, t).Value = CB(t).Name
                    DT.Item(1, t).Value = CB(t).S(0).Name
                    ' Boolean flags are written as 1 or 0 here rather than as True or False.
                    If CB(t).S(0).IsService = True Then
                        DT.Item(2, t).Value = 1
                    Else
                        DT.Item(2, t).Value = 0
                    End If
                    DT.Item(3, t).Value = CB(t).S(0).F_Fr
                    DT.Item(4, t).Value = CB(t).S(0).F_C
                    DT.Item(5, t).Value = CB(t).S(0).F_Su
                    DT.Item(6, t).Value = CB(t).S(0).F_Wall
                    DT.Item(7, t).Value = CB(t).S(0).F_LV
                    DT.Item(8, t).Value = CB(t).S(0).F_LP
                    DT.Item(9, t).Value = CB(t).S(0).F_ANCH_T
                    DT.Item(10, t).Value = CB(t).S(0).F_ANCH_P
                    DT.Item(11, t).Value = CB(t).S(0).F_EQ
                    DT.Item(12, t).Value = CB(t).S(0).F_gDSTAB
                    DT.Item(13, t).Value = CB(t).S(0).F_gSTAB
                    DT.Item(14, t).Value = CB(t).S(0).F_RES
                    DT.Item(15, t).Value = CB(t).S(0).F_DriveEarth
                    DT.Item(16, t).Value = CB(t).S(0).F_WaterDR
                    DT.Item(17, t).Value = CB(t).S(0).F_WaterRES
                    DT.Item(18, t).Value = CB(t).S(0).F_HYDgSTAB
                    DT.Item(19, t).Value = CB(t).S(0).F_HYDgDST
                    If CB(t).S(0).UseGlobalMultiplierInParatie = True Then
                        DT.Item(20, t).Value = 1
                    Else
                        DT.Item(20, t).Value = 0
                    End If
                    If CB(t).S(0).UseWallFS = True Then
                        DT.Item(21, t).Value = 1
                    Else
                        DT.Item(21, t).Value = 0
                    End If
                    ' The flag is inverted as in UpdateROWfromCB: allowed gives 0 and not allowed
                    ' gives 1.
                    If CB(t).S(0).AllowFSgeoUSER = True Then
                        DT.Item(22, t).Value = 0
                    Else
                        DT.Item(22, t).Value = 1
                    End If
                    DT.Item(23, t).Value = CB(t).S(0).F_Qskin
                    DT.Item(24, t).Value = CB(t).S(0).F_QskinNails
                    DT.Item(25, t).Value = CB(t).S(0).F_PL
                    DT.Item(26, t).Value = CB(t).S(0).F_FrNailM
                    DT.Item(27, t).Value = CB(t).S(0).F_CnailM
                    DT.Item(28, t).Value = CB(t).S(0).F_SuNailM
                    DT.Item(29, t).Value = CB(t).S(0).UseFS_STR_Nails
                    DT.Item(30, t).Value = CB(t).S(0).FS_STR_NAILS
                    DT.Item(31, t).Value = CB(t).S(0).DivideRatEnd
                    DT.Item(32, t).Value = CB(t).S(0).UseFS_STR_SoinNailFacing
                    DT.Item(33, t).Value = CB(t).S(0).FS_STR_SoilNailFacing
                    DT.Item(34, t).Value = CB(t).S(0).FS_STR_SoilNailFacingPermanent
                    DT.Item(35, t).Value = CB(t).S(0).UseSoilReinf_FS
                    DT.Item(36, t).Value = CB(t).S(0).FS_SteelStrip_Static
                    DT.Item(37, t).Value = CB(t).S(0).FS_SteelStrip_Eq
                    DT.Item(38, t).Value = CB(t).S(0).FS_SteelGrid_Static
                    DT.Item(39, t).Value = CB(t).S(0).FS_SteelGrid_Eq
                    DT.Item(40, t).Value = CB(t).S(0).FS_Geosynthetics_Static
                    DT.Item(41, t).Value = CB(t).S(0).FS_Geosynthetics_Eq

                    If CB(t).S(0).DoNotUseNetWaterMethod = True Then
                        DT.Item(42, t).Value = 1
                    Else
                        DT.Item(42, t).Value = 0
                    End If

                    DT.Item(43, t).Value = CB(t).S(0).F_Bearing
                    DT.Item(44, t).Value = CB(t).S(0).F_Sliding
                    DT.Item(45, t).Value = CB(t).S(0).F_LVfavor
                    DT.Item(46, t).Value = CB(t).S(0).F_LPfavor
                    If CB(t).S(0).UseSoilReinf_FS_GEO = True Then
                        DT.Item(47, t).Value = 1
                    Else
                        DT.Item(47, t).Value = 0
                    End If
                    DT.Item(48, t).Value = CB(t).S(0).FS_SoilReinforcementGeo
                    DT.Item(49, t).Value = CB(t).S(0).FS_SoilReinforcementGeo_EQ
                    DT.Item(50, t).Value = CB(t).S(0).F_BearingMSE
                Next
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the design-section usage grid. Columns 0 and 1 are kept, and one checkbox column is
    ''' added for each user combination after the first.
    ''' </summary>
    Private Sub Update_DGR_UserDS(ByRef D As DataGridView,
                                  ByRef DS() As DesignSection,
                                  ByRef UC1() As General_SoilCode,
                                  ByRef UpdateRowsNowB As Boolean)

        'Update rows if true or just columns if false
        Dim Dn, W, LS As Integer

        ' Rows are rebuilt only when requested. Each header reads "index: name", and column 0
        ' carries the DSuseMulti flag as 1 or 0.
        If UpdateRowsNowB = True Then
            Dim SD = DS
            Try : D.Rows.Clear() : Catch ex As Exception : End Try
            Dn = SD.GetUpperBound(0)
            For i = 0 To Dn
                D.Rows.Add()
                D.Rows(i).HeaderCell.Value = i & ": " & SD(i).Name
            Next

            'CBX fill
            Try
                For i = 0 To Dn
                    If DSuseMulti(i) = True Then
                        D.Item(0, i).Value = 1
                    Else
                        D.Item(0, i).Value = 0
                    End If
                Next
            Catch ex As Exception
            End Try

        End If

        'Remove all columns
        Try

            ' Removing from the highest index down keeps the lower column indices valid while
            ' deleting.
            Dn = D.Columns.Count - 1

            If Dn >= 2 Then
                For i = Dn To 2 Step -1
                    D.Columns.RemoveAt(i)
                Next
            End If

        Catch ex As Exception
        End Try

        'Update user codes
        Try
            ' The column count comes from the form's UserSoilCodes1, not from the UC1 argument.
            Dn = UserSoilCodes1.Count - 1

            Dim myCBXs(Dn) As DataGridViewCheckBoxColumn

            ' Combination i goes to column i + 1 and combination 0 gets no column. With 3 user
            ' codes, Dn = 2, so columns 2 and 3 are created for combinations 1 and 2.
            For i = 1 To Dn
                myCBXs(i) = New DataGridViewCheckBoxColumn

                myCBXs(i).FlatStyle = FlatStyle.Standard
                myCBXs(i).TrueValue = 1
                myCBXs(i).FalseValue = 0
                ' The checkbox values are 1 for ticked, 0 for clear and -1 for indeterminate,
                ' matching the 1 and 0 written below.
                myCBXs(i).IndeterminateValue = -1

                Dim S1 = "Use Combination " & i

                D.Columns.Insert(i + 1, myCBXs(i))

                D.Columns(i + 1).SortMode = DataGridViewColumnSortMode.NotSortable
                D.Columns(i + 1).HeaderText = S1

            Next

        Catch ex As Exception
        End Try

        'Update values 
        Try
            ' Section rows are taken from DesignSections rather than the DS argument. Each
            ' DSuserCodeUsage(i, j) for j of 1 or more sets column j + 1.
            Dn = DesignSections.GetUpperBound(0)

            For i = 0 To Dn
                LS = DSuserCodeUsage.GetUpperBound(1)
                For j = 1 To LS
                    W = j + 1
                    If DSuserCodeUsage(i, j) = True Then
                        D.Item(W, i).Value = 1
                    Else
                        D.Item(W, i).Value = 0
                    End If
                Next
            Next
        Catch ex As Exception
        End Try


    End Sub
    ''' <summary>
    ''' Builds one MultCodeUse per design section from the first combination entry of its stage 0,
    ''' and records whether that entry includes codes.
    ''' </summary>
    Private Sub UpdateUserCodeUsageFromDS(ByRef Suse() As Boolean, ByRef DS() As DesignSection, ByRef UC As List(Of General_SoilCode))


        Dim Dn, i As Integer
        Dim Cm As MultCodeUse

        Try

            Dn = DS.GetUpperBound(0)
            ' ReDim without Preserve replaces the caller's array, because it is passed ByRef, with
            ' one False entry per section.
            ReDim Suse(Dn)
            For i = 0 To Dn
                ' A section whose stage 0 has no combination gets a fresh MultCodeUse, so its flag
                ' comes from that object's default.
                If DS(i).Stages(0).MultCode.Count > 0 Then
                    Cm = DS(i).Stages(0).MultCode(0).Clone()
                Else
                    Cm = New MultCodeUse()
                End If
                Suse(i) = Cm.CodesIsIncluded
                ' MyComb is appended to here and never cleared, so every call adds one entry per
                ' section.
                MyComb.Add(Cm)
            Next

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Reads the usage grid back into DSuseMulti and passes each section's combination choice to
    ''' GetUserCombListVal.
    ''' </summary>
    Private Sub GetUserCodeUsageGrid()
        Dim Da, U As Integer
        Dim An As String
        Da = DesignSections.GetUpperBound(0)
        U = UserSoilCodes1.Count - 1
        ' The table is sized sections by user codes. Under Preserve, VB allows only the last
        ' dimension (user codes) to change.
        ReDim Preserve DSuserCodeUsage(Da, U)

        Try

            ReDim Preserve DSuserCodeUsage(Da, U)

            For d1 = 0 To Da

                ' Only the strings "0" and "1" change the flag, and any other value leaves it as
                ' it was. A cell with no value makes ToString throw, and the Catch stops reading
                ' at that section.
                Select Case DGV_DSuserNew.Item(0, d1).Value.ToString()
                    Case "0"
                        DSuseMulti(d1) = False
                    Case "1"
                        DSuseMulti(d1) = True
                End Select

                An = DGV_DSuserNew.Item(1, d1).Value
                GetUserCombListVal(An, d1)
            Next

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Has no Handles clause, so it runs only where it is attached with AddHandler. It re-reads the
    ''' usage grid and relabels DGV1 rows to match each section's combination flag.
    ''' </summary>
    Private Sub DGR_DSuserValidated(sender As Object, e As EventArgs)
        Dim Name1 As String, Name2 As String, SC, SCC As Integer

        Try
            GetUserCodeUsageGrid()
        Catch ex As Exception
        End Try

        Try
            'update user stuff here
            For ii = 0 To DSuseMulti.GetUpperBound(0)
                For jj = 0 To RowDSindex.GetUpperBound(0)

                    ' Every DGV1 row belonging to section ii is updated, which covers both
                    ' all-stage rows and single-stage rows.
                    If RowDSindex(jj) = ii Then

                        If DSuseMulti(ii) = True Then

                            Name1 = "User Defined Multiple"
                            Name2 = "None"
                            ' -2 marks a row whose section uses user combinations. GetValuesForm
                            ' skips such rows.
                            RowSoilCaseIndex(jj) = -2
                            RowSoilCodeIndex(jj) = -2

                        Else
                            ' Index -1 (service) and real code indices are handled here. Only -2,
                            ' left from a section that was just unticked, reaches the Else branch.
                            If RowSoilCodeIndex(jj) >= -1 Then

                                ' Code 0 and its first case are the default labels, replaced below
                                ' when a real code index is stored.
                                Name1 = SoilCodes(0).Name
                                Name2 = SoilCodes(0).S(0).Name
                                If RowSoilCodeIndex(jj) >= 0 Then
                                    SC = RowSoilCodeIndex(jj)
                                    SCC = RowSoilCaseIndex(jj)
                                    Name1 = SoilCodes(SC).Name
                                    Name2 = SoilCodes(SC).S(SCC).Name
                                End If

                            Else
                                'user define case service
                                Name1 = "Service"
                                Name2 = SoilCodes(0).S(0).Name
                                RowSoilCodeIndex(jj) = -1
                                RowSoilCaseIndex(jj) = -1
                            End If
                        End If
                        DGV1.Item(2, jj).Value = Name1
                        DGV1.Item(3, jj).Value = Name2

                    End If

                Next

            Next

        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' Numbers the rows of DGR from 0, so each header matches the index of the corresponding
    ''' UserSoilCodes1 entry.
    ''' </summary>
    Private Sub UpdateDGRuserRowHeaders()

        Try : For i = 0 To DGR.Rows.Count - 1 : DGR.Rows(i).HeaderCell.Value = i.ToString() : Next : Catch ex As Exception : End Try

    End Sub

    ''' <summary>
    ''' Opens the standard-code picker panel and disables the other controls, so the user must
    ''' finish through BTN_Okstandard.
    ''' </summary>
    Private Sub BTN_Import_Combination_Click(sender As Object, e As EventArgs) Handles BTN_Import_Combination.Click

        CBX_SoilCode2.SelectedIndex = 0

        DGR.Enabled = False

        BTN_Add_Combination.Enabled = False
        BTN_Import_Combination.Enabled = False
        BTN_Exit.Enabled = False
        BTNok.Enabled = False
        BTN_ImportDatabase.Enabled = False
        BTN_ImportFromTXT.Enabled = False
        BTN_SaveDatabase.Enabled = False

        GRB_Codes2.Visible = True
        GRB_Codes2.Focus()

    End Sub

    ''' <summary>
    ''' Closes the picker, re-enables the controls disabled when it opened, and replaces the current
    ''' DGR row's combination with the chosen standard case.
    ''' </summary>
    Private Sub BTN_Okstandard_Click(sender As Object, e As EventArgs) Handles BTN_Okstandard.Click


        GRB_Codes2.Visible = False
        DGR.Enabled = True
        BTN_Add_Combination.Enabled = True
        BTN_Import_Combination.Enabled = True
        BTN_Exit.Enabled = True
        BTNok.Enabled = True
        BTN_ImportDatabase.Enabled = True
        BTN_ImportFromTXT.Enabled = True
        BTN_SaveDatabase.Enabled = True

        Dim SC = CBX_SoilCode2.SelectedIndex
        Dim SCC = CBX_SoilCodeCase2.SelectedIndex
        Try
            Dim SCU = DGR.CurrentCell.RowIndex

            Dim M As New MOD_SoilCodes.General_SoilCode

            ' The clone of the standard code keeps only the chosen case. That case becomes index
            ' 0, which is why UpdateROWfromCB is called with case 0.
            M = MOD_SoilCodes.SoilCodes(SC).Clone()
            M.S.Clear()
            M.S.Add(MOD_SoilCodes.SoilCodes(SC).S(SCC).Clone)
            ' The DGR row index is used directly as the index into UserSoilCodes1.
            UserSoilCodes1(SCU) = M.Clone
            UpdateROWfromCB(SCU, DGR, UserSoilCodes1(SCU), 0)

        Catch ex As Exception
        End Try

        Dim Dn As Integer = DesignSections.GetUpperBound(0)
        Dim Si As String
        Dim Cs(Dn) As Integer
        For i = 0 To Dn
            ' Each section's column 1 text must start with "number:". The digits before the first
            ' colon are converted to Integer, so "2: Comb" gives 2. Text without a colon makes
            ' Substring throw.
            Si = DGV_DSuserNew.Item(1, i).Value.ToString
            Si = Si.Substring(0, Si.IndexOf(":"))
            Cs(i) = Si
        Next

        'update listBox
        Try
            ' The list items are rebuilt from the updated combinations, so their texts may change.
            UpdateUserCombList(UserSoilCodes1)
        Catch ex As Exception
        End Try

        'reset indexes
        For i = 0 To Dn
            ' Each section's cell is rewritten with the rebuilt item at its saved index, keeping
            ' the same combination selected under its new text.
            Si = COL_UseList.Items(Cs(i)).ToString
            DGV_DSuserNew.Item(1, i).Value = Si
        Next

    End Sub

#End Region

End Class

' Builds tables of the soil code and case, and the steel code and wall factor of safety, that
' apply to each design section and stage. It also draws code, assumption and seismic text blocks
' onto a Graphics surface. The two Generate routines walk every design section. They emit one "All
' Stages" row when every stage agrees, otherwise one row per stage, filling a four-column string
' grid and parallel index arrays that map each row back to section, stage, code and case. The
' Draw_*TableOnSide routines get a string grid from a generator and pass it to DrawTableGR at
' XoT/ZoT. The remaining Draw routines compose multi-line labels from Stage fields and write them
' with a black brush.
Imports System.Data.SqlTypes
Imports DevExpress.Data.Helpers
Imports DevExpress.XtraPrinting.Native
Imports DevExpress.XtraReports.Wizards3
Imports HelixPile.MODdialogDrawing
Imports TopoMarkMapProjections
Imports Word = Microsoft.Office.Interop.Word

Partial Module MOD_DesignSection

    ''' <summary>
    ''' Rows are appended by growing S and the four index arrays together with ReDim Preserve, so
    ''' all five always have cRow+1 entries. Column 0 is the section name, prefixed with "index: "
    ''' when IncludeIntegerDS is set. Column 1 is the stage label, column 2 the code name and column
    ''' 3 the case name. RowStageIndex -1 marks a row covering all stages. RowCodeIndex -1 marks
    ''' service design with no soil code, and -2 marks user-defined multiple codes. With an empty DS
    ''' nothing is resized. Any exception ends the loop silently, leaving the rows built so far.
    ''' </summary>
    Public Sub GenerateSoilCodeTableAllDesignSections(ByRef DS() As DesignSection, ByRef S(,) As String, ByRef IncludeIntegerDS As Boolean,
                                                      ByRef RowCodeIndex() As Integer, ByRef RowCaseIndex() As Integer, ByRef RowDSindex() As Integer, ByRef RowStageIndex() As Integer)
        Dim i, IndexDS As Integer
        Dim NewCodeIndex, CodeIndex, CodeCaseIndex As Integer
        Dim NewCaseIndex As Integer
        Dim SameDS As Boolean = False
        Dim cRow As Integer = -1 'counter on rows
        Dim Temp As String

        Try
            'see ULSfactors
            For IndexDS = 0 To DS.GetUpperBound(0)
                With DS(IndexDS)

                    'Check if Multiple Code
                    If .Stages(0).UseMultipleCodes Then
                        ' The -2 code index lets callers tell a multiple-code section apart from a
                        ' single-code (>= 0) or service (-1) row. The row covers all stages
                        ' because stage 0's UseMultipleCodes flag decides it.
                        CodeIndex = -2
                        NewCodeIndex = -2
                        cRow = cRow + 1
                        'redim array
                        ReDim Preserve S(3, cRow), RowCodeIndex(cRow), RowCaseIndex(cRow), RowDSindex(cRow), RowStageIndex(cRow)
                        RowCodeIndex(cRow) = CodeIndex
                        RowCaseIndex(cRow) = CodeCaseIndex
                        RowDSindex(cRow) = IndexDS
                        RowStageIndex(cRow) = -1
                        Temp = DS(IndexDS).Name
                        If IncludeIntegerDS Then Temp = CStr(IndexDS) & ": " & Temp
                        S(0, cRow) = Temp
                        S(1, cRow) = "All Stages"
                        S(2, cRow) = "User Defined Multiple Cases"
                        S(3, cRow) = "None"

                    Else
                        ' Stage 0 supplies the reference code and case that every other stage is
                        ' compared with; -1/-1 stands for a stage that does not use a soil code.
                        CodeIndex = -1
                        CodeCaseIndex = -1
                        i = 0
                        If DS(IndexDS).Stages(i).SoilCode_Use Then
                            CodeIndex = DS(IndexDS).Stages(i).SoilCode_Index
                            CodeCaseIndex = DS(IndexDS).Stages(i).SoilCode_Case
                        End If

                        ' SameDS ends True when any stage differs from stage 0, and that splits
                        ' the section into per-stage rows. For example, stages (code 1, case 0),
                        ' (1, 0), (1, 2) differ on the third stage's case, so three rows are
                        ' written instead of one.
                        SameDS = False
                        'check if every stage is the dame
                        For i = 0 To .Stages.Count - 1
                            NewCodeIndex = -1
                            NewCaseIndex = -1
                            If DS(IndexDS).Stages(i).SoilCode_Use Then
                                NewCodeIndex = DS(IndexDS).Stages(i).SoilCode_Index
                                NewCaseIndex = DS(IndexDS).Stages(i).SoilCode_Case
                            End If
                            ' The loop exits at the first mismatch on either the code or the case,
                            ' since one difference is enough to force per-stage rows.
                            If NewCodeIndex <> CodeIndex Then SameDS = True : Exit For
                            If NewCaseIndex <> CodeCaseIndex Then SameDS = True : Exit For
                        Next i

                        ' Only one row is written here, and its code and case are taken from stage
                        ' 0, which the loop above showed match every stage.
                        If Not SameDS Then
                            'all stages have the same code
                            cRow = cRow + 1
                            'redim array
                            ReDim Preserve S(3, cRow), RowCodeIndex(cRow), RowCaseIndex(cRow), RowDSindex(cRow), RowStageIndex(cRow)
                            RowCodeIndex(cRow) = CodeIndex
                            RowCaseIndex(cRow) = CodeCaseIndex
                            RowDSindex(cRow) = IndexDS
                            RowStageIndex(cRow) = -1 'all stages
                            Temp = DS(IndexDS).Name
                            If IncludeIntegerDS Then Temp = CStr(IndexDS) & ": " & Temp
                            S(0, cRow) = Temp
                            S(1, cRow) = "All Stages"
                            ' A non-negative index is looked up in SoilCodes for the code and case
                            ' names. The -1 left by stages without a soil code shows the fixed
                            ' "Service Design"/"Service" text instead.
                            If CodeIndex >= 0 Then
                                S(2, cRow) = SoilCodes(CodeIndex).Name
                                S(3, cRow) = SoilCodes(CodeIndex).S(CodeCaseIndex).Name
                            Else
                                S(2, cRow) = "Service Design"
                                S(3, cRow) = "Service"
                            End If
                        Else
                            'now loop across stages
                            For i = 0 To .Stages.Count - 1
                                ' Each stage gets its own row. Its label is "stage index: stage
                                ' name", e.g. stage 2 named "Excavation" gives "2: Excavation".
                                cRow = cRow + 1
                                'redim array
                                ReDim Preserve S(3, cRow), RowCodeIndex(cRow), RowCaseIndex(cRow), RowDSindex(cRow), RowStageIndex(cRow)
                                RowDSindex(cRow) = IndexDS
                                RowStageIndex(cRow) = i
                                Temp = DS(IndexDS).Name
                                If IncludeIntegerDS Then Temp = CStr(IndexDS) & ": " & Temp
                                S(0, cRow) = Temp
                                S(1, cRow) = CStr(i) & ": " & DS(IndexDS).Stages(i).Name
                                ' The code and case are reset per stage so that a stage without a
                                ' soil code shows as service and does not inherit the previous
                                ' stage's values.
                                CodeIndex = -1
                                CodeCaseIndex = -1
                                If DS(IndexDS).Stages(i).SoilCode_Use Then
                                    CodeIndex = DS(IndexDS).Stages(i).SoilCode_Index
                                    CodeCaseIndex = DS(IndexDS).Stages(i).SoilCode_Case
                                End If
                                If CodeIndex >= 0 Then
                                    S(2, cRow) = SoilCodes(CodeIndex).Name
                                    S(3, cRow) = SoilCodes(CodeIndex).S(CodeCaseIndex).Name
                                Else
                                    S(2, cRow) = "Service Design"
                                    S(3, cRow) = "Service"
                                End If
                            Next i

                        End If

                    End If
                End With ' DS(IndexDS)
            Next IndexDS
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same row layout as the soil table, but decides whether stages agree by comparing
    ''' each stage's UseWallFS flag and FS_STR_Wall value, not a code index. Column 2 is always the
    ''' section's steel code name, and column 3 is "FS= value" or "None". Only the single-row case
    ''' writes RowCodeIndex (the section's SteelCodeIndex). RowCaseIndex is resized but not written
    ''' in either case.
    ''' </summary>
    Public Sub GenerateSteelCodeTableAllDesignSections(ByRef DS() As DesignSection, ByRef S(,) As String, ByRef IncludeIntegerDS As Boolean,
                                                       ByRef RowCodeIndex() As Integer, ByRef RowCaseIndex() As Integer, ByRef RowDSindex() As Integer, ByRef RowStageIndex() As Integer)
        'Modified 5.8.31 added RowCaseIndex
        Dim i, IndexDS As Integer
        ' Despite the names, these hold the Boolean UseWallFS flag of the reference stage and of
        ' the stage being compared.
        Dim NewCodeIndex, CodeIndex As Boolean
        Dim NewWallFS_Str, WallFS_Str As Double
        Dim SameDS As Boolean = False
        Dim cRow As Integer = -1 'counter on rows
        Dim Temp As String

        Try
            'see ULSfactors
            For IndexDS = 0 To DS.GetUpperBound(0)
                'check FS
                CodeIndex = True
                ' Stage 0's flag and factor become the reference for the comparison loop below.
                WallFS_Str = 1
                With DS(IndexDS)
                    i = 0
                    CodeIndex = .Stages(i).UseWallFS
                    WallFS_Str = .Stages(i).FS_STR_Wall
                End With

                SameDS = False
                'check if every stage is the dame
                With DS(IndexDS)
                    For i = 0 To .Stages.Count - 1
                        NewCodeIndex = .Stages(i).UseWallFS
                        NewWallFS_Str = .Stages(i).FS_STR_Wall
                        If NewCodeIndex <> CodeIndex Then SameDS = True : Exit For
                        ' The factors are compared as exact Doubles, so any difference at all,
                        ' even one that would round away in the displayed text, produces per-stage
                        ' rows.
                        If NewWallFS_Str <> WallFS_Str Then SameDS = True : Exit For
                    Next i
                End With

                'index con tutti uguali
                If Not SameDS Then
                    'all stages have the same code
                    cRow = cRow + 1
                    'redim array
                    ReDim Preserve S(3, cRow), RowCodeIndex(cRow), RowCaseIndex(cRow), RowDSindex(cRow), RowStageIndex(cRow)
                    RowCodeIndex(cRow) = DS(IndexDS).SteelCodeIndex
                    RowDSindex(cRow) = IndexDS
                    RowStageIndex(cRow) = -1
                    Temp = DS(IndexDS).Name
                    If IncludeIntegerDS Then Temp = CStr(IndexDS) & ": " & Temp
                    S(0, cRow) = Temp
                    S(1, cRow) = "All Stages"
                    S(2, cRow) = MOD_SteelCodes.SteelCodes(DS(IndexDS).SteelCodeIndex).Name
                    If CodeIndex Then
                        ' The factor is rounded to three decimals for display, e.g. 1.33333 shows
                        ' as "FS= 1.333".
                        S(3, cRow) = "FS= " & Math.Round(WallFS_Str, 3)
                    Else
                        S(3, cRow) = "None"
                    End If

                Else
                    'now loop across stages
                    With DS(IndexDS)
                        For i = 0 To .Stages.Count - 1
                            cRow = cRow + 1
                            'redim array
                            ReDim Preserve S(3, cRow), RowCodeIndex(cRow), RowCaseIndex(cRow), RowDSindex(cRow), RowStageIndex(cRow)
                            RowDSindex(cRow) = IndexDS
                            RowStageIndex(cRow) = i
                            Temp = DS(IndexDS).Name
                            If IncludeIntegerDS Then Temp = CStr(IndexDS) & ": " & Temp
                            S(0, cRow) = Temp
                            S(1, cRow) = CStr(i) & ": " & .Stages(i).Name
                            CodeIndex = .Stages(i).UseWallFS
                            ' The steel code belongs to the section, so every per-stage row
                            ' repeats the same name; only column 3 varies by stage.
                            S(2, cRow) = MOD_SteelCodes.SteelCodes(.SteelCodeIndex).Name
                            If CodeIndex Then
                                S(3, cRow) = "FS= " & Math.Round(.Stages(i).FS_STR_Wall, 3)
                            Else
                                S(3, cRow) = "None"
                            End If
                        Next i
                    End With

                End If

            Next IndexDS
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Picks one of two table generators for the chosen case. The plain vertical table is used when
    ''' neither the case nor the code uses AASHTO definitions. Otherwise the AASHTO variant is used,
    ''' fed with the first pile support's pile type, loads and redundancy, and stage MyN's shaft
    ''' friction method. The resulting grid is drawn at XoT/ZoT.
    ''' </summary>
    Public Sub Draw_SoilCodeTableOnSide(ByRef g As Graphics, ByRef SC As General_SoilCode, ByRef CaseIndex As Integer,
                                        ByRef XoT As Integer, ByRef ZoT As Integer, ByRef TableWidth As Integer, ByRef FontSizeT As Integer, MyFontTitle As Font, MyFontCells As Font,
                                        ByRef UseFillColorB As Boolean, ByRef MyFillColor As System.Drawing.Color, ByRef DS As DesignSection, ByRef MyN As Integer)
        Try
            'Modified 5.8.29
            Dim g1 As String(,)
            Dim OptionFlagA As Boolean
            Dim UseEq8_DRAG As Boolean = True
            Dim OptionFlagB As Boolean
            Dim MyConsequence As ConsequenceFactor = Nothing
            ' A consequence factor is cloned only when the section's index falls within the code's
            ' list. Otherwise Nothing is passed on to the generator.
            If (DS.ConsequenceIndex >= 0) AndAlso Not SC.ConsequenceFactors Is Nothing Then
                If DS.ConsequenceIndex <= SC.ConsequenceFactors.Count - 1 Then
                    MyConsequence = SC.ConsequenceFactors(DS.ConsequenceIndex).Clone
                End If
            End If
            ' The plain table is chosen only when both conditions hold, i.e. neither the case's
            ' extended flag nor the code's HasAASHTOdefs is set.
            If SC.S(CaseIndex).UseExtendedAASHTOdefinitions = False And Not SC.HasAASHTOdefs Then
                GenerateSoilCodeCaseTableVertical(g1, SC.S(CaseIndex), True, SC.Name, OptionFlagA, UseEq8_DRAG, OptionFlagB, False, False, False, False, MyConsequence)
            Else
                Dim MyPileType As Integer = DS.PileSupports(0).MyPile.ReturnAASHTOpileType
                Dim mod_RED As Boolean = False
                ' The redundancy flag depends on the analysis mode. Mode 0 takes it from the first
                ' pile's IsNotRedundant. Mode 1 sets it only when the first footing has exactly
                ' one pile. Mode 2 and any other value leave it False.
                Select Case DS.DaldaDexanalysisMode
                    Case 0
                        mod_RED = DS.PileSupports(0).MyPile.IsNotRedundant
                    Case 1
                        If DS.Footings(0).Piles.Count = 1 Then mod_RED = True
                    Case 2
                End Select

                'Modified 5.8.26
                GenerateSoilCodeCaseTableVerticalAASHTO_DaldaDex(g1, SC.S(CaseIndex), True, SC.Name, ShowAllFactors, DS.PileSupports(0).MyLoads, MyN,
                                                                SC.PileR_AASHTO(MyPileType), MyPileType, DS.Stages(MyN).HelicalSettings.Shaft_Friction_Method, mod_RED)
            End If

            ' The row range passed runs from 0 to the upper bound of the grid's second dimension.
            ' If a generator left g1 unset, this call throws and the empty Catch skips drawing.
            DrawTableGR(g, True, 0, g1.GetUpperBound(1), 0, XoT, ZoT, g1, False, "General Code", FontSizeT, TableWidth, MyFontTitle, MyFontCells, UseFillColorB, MyFillColor)

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Builds the assumptions grid from stage MyN's helical settings, draws it, and writes the Y
    ''' returned by DrawTableGR back into the ByRef ZoT. A caller can then place the next table
    ''' below this one.
    ''' </summary>
    Public Sub Draw_GeneralAssumptionTableOnSide(ByRef g As Graphics, ByRef MyN As Integer, ByRef DS As DesignSection,
                                        ByRef XoT As Integer, ByRef ZoT As Integer, ByRef TableWidth As Integer, ByRef FontSizeT As Integer, MyFontTitle As Font, MyFontCells As Font,
                                        ByRef UseFillColorB As Boolean, ByRef MyFillColor As System.Drawing.Color)
        Try
            'Modified 5.8.29 
            Dim g1 As String(,)
            Dim YT As Integer
            DS.Stages(MyN).HelicalSettings.Generate_AssumptionsQuickTable(g1, MyN, DS, MyFontCells, DS.PileSupports(0))
            'Modified 5.8.29
            YT = DrawTableGR(g, True, 0, g1.GetUpperBound(1), 0, XoT, ZoT, g1, False, "General Assumptions", FontSizeT, TableWidth, MyFontTitle, MyFontCells, UseFillColorB, MyFillColor)
            ZoT = YT

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Draws the table of user-defined soil codes selected by IncludeB. Of the four display flags,
    ''' only the supports flag can become True, when the section's steel code is a service code; the
    ''' soil-strength, geo and water flags are passed as False.
    ''' </summary>
    Public Sub Draw_UserSoilCodeTableOnSide(ByRef g As Graphics, ByRef IncludeB As List(Of MultCodeUse), ByRef SCODES As List(Of General_SoilCode),
                                        ByRef XoT As Integer, ByRef ZoT As Integer, ByRef TableWidth As Integer, ByRef FontSizeT As Integer, MyFontTitle As Font, MyFontCells As Font,
                                        ByRef UseFillColorB As Boolean, ByRef MyFillColor As System.Drawing.Color, ByRef DS As DesignSection)
        Try
            'Modified 5.8.29
            Dim g1 As String(,)
            Dim mod_ShowSoilStrengthFactors As Boolean
            Dim mod_ShowGeoFactors As Boolean
            Dim mod_ShowWaterFactors As Boolean
            Dim mod_ShowSupportsFactors As Boolean
            If SteelCodes(DS.MySteelCode).IsService Then mod_ShowSupportsFactors = True

            GenerateUserSoilCodeCaseTableVertical(g1, SCODES, IncludeB, True, mod_ShowSoilStrengthFactors, mod_ShowGeoFactors, mod_ShowWaterFactors, mod_ShowSupportsFactors)
            DrawTableGR(g, True, 0, g1.GetUpperBound(1), 0, XoT, ZoT, g1, False, "User Codes", FontSizeT, TableWidth, MyFontTitle, MyFontCells, UseFillColorB, MyFillColor)
        Catch ex As Exception

        End Try
    End Sub


    Public Sub Draw_SeismicAccel(ByRef g As Graphics, ByVal MyN As Integer, ByRef ST As Stage, ByVal MyG As GraphSetting, ByVal Xo As Double, ByVal Yo As Double,
                               ByRef Xloc As Integer, ByRef MyFont As Font)

        Dim myBrush As New SolidBrush(Color.Black)
        'get the location
        Dim Xa, Ya As Integer
        Xa = Xloc
        Ya = CInt(Yo - 40)

        'now draw classic assumptions
        Dim ST2 As String
        Dim ST1 As String
        'start with st2
        Select Case ST.EQ_Method
            Case 0
                ST1 = "EQ. Semirigid B= " & CStr(Math.Round(ST.EQ_B, 3))
                If ST.EQ_Hexc Then
                    ST1 = ST1 & ", from Hexc"
                Else
                    ST1 = ST1 & ", from Hwall"
                End If
            Case 1
                ST1 = "EQ. Richards-Shi (Mod. Mononobe)"
                'add stuff for mod 5.8.5
                If ST.EQ_Hexc Then
                    ST1 = ST1 & ", from Hexc"
                Else
                    ST1 = ST1 & ", from Hwall"
                End If

            Case 2
                ST1 = "EQ. Building Code"
            Case 3
                ST1 = "EQ. User pressures"
            Case Is = 4
                ST1 = "EQ. Wood EC7"
        End Select

        'and moment
        ST2 = "aX= " & CStr(Math.Round(ST.EQ_ax, 3)) & "g, " & "aZ= " & CStr(Math.Round(ST.EQ_az, 3)) & "g"
        Dim A1 As Integer = g.MeasureString(ST2, MyFont).ToSize.Width
        If ST1 <> "" Then A1 = Math.Max(A1, g.MeasureString(ST1, MyFont).ToSize.Width)
        Xa = Xa - A1 - 50

        g.DrawString(ST2, MyFont, myBrush, Xa, Ya) : Ya = Ya - 20
        If ST1 <> "" Then g.DrawString(ST1, MyFont, myBrush, Xa, Ya)
        myBrush.Dispose()

    End Sub

    ''' <summary>
    ''' Draws a multi-line summary of the stage's soil code factors at (Xloc, Yloc). It covers
    ''' material factors, stabilising/destabilising factors, action factors, water factors and
    ''' support factors. Nothing is drawn unless the stage uses a soil code with non-negative code
    ''' and case indexes.
    ''' </summary>
    Public Sub Draw_SoilCode(ByRef g As Graphics, ByVal MyN As Integer, ByRef ST As Stage, ByVal MyG As GraphSetting, ByVal Xo As Double, ByVal Yloc As Double,
                             ByRef Xloc As Integer, ByRef AllignFromRightB As Boolean, ByRef MyFont As Font)

        Dim myBrush As New SolidBrush(Color.Black)
        'get the location
        Dim Xa, Ya As Integer
        Xa = Xloc
        Ya = CInt(Yloc)
        Dim MyCodeIndex = ST.SoilCode_Index
        Dim MyCodeCase As Integer = ST.SoilCode_Case
        If (ST.SoilCode_Use And MyCodeIndex >= 0 And MyCodeCase >= 0) Then
            Dim ST2 As String = SoilCodes(MyCodeIndex).Name & ", Case: " & SoilCodes(MyCodeIndex).S(MyCodeCase).Name & vbNewLine

            'now draw classic assumptions
            If AllignFromRightB Then
                ' The right alignment is an estimate of 6 pixels per character of the first line
                ' only, plus a 10-pixel gap. A 40-character first line moves Xa left by 250.
                Dim l As Integer = ST2.Length * 6
                Xa = Xa - l - 10
            End If
            ST2 = ST2 & "Soil 'M': FS(tanFR)= " & CStr(SoilCodes(MyCodeIndex).S(MyCodeCase).F_Fr) & ", FS c'= " & CStr(SoilCodes(MyCodeIndex).S(MyCodeCase).F_C) &
                ", FS Su= " & CStr(SoilCodes(MyCodeIndex).S(MyCodeCase).F_Su) & vbNewLine
            ST2 = ST2 & "gStab= " & CStr(SoilCodes(MyCodeIndex).S(MyCodeCase).F_gSTAB) & ", gDstab= " & CStr(SoilCodes(MyCodeIndex).S(MyCodeCase).F_gDSTAB) &
                ", FSres= " & CStr(SoilCodes(MyCodeIndex).S(MyCodeCase).F_RES) & ", FSdriveE= " & CStr(SoilCodes(MyCodeIndex).S(MyCodeCase).F_DriveEarth) & vbNewLine
            ST2 = ST2 & "Actions 'A': Temp= " & CStr(SoilCodes(MyCodeIndex).S(MyCodeCase).F_LV) & ", Perm= " & CStr(SoilCodes(MyCodeIndex).S(MyCodeCase).F_LP) &
                ", EQ= " & CStr(SoilCodes(MyCodeIndex).S(MyCodeCase).F_EQ) & vbNewLine
            ST2 = ST2 & "Water: FS_Drive= " & CStr(SoilCodes(MyCodeIndex).S(MyCodeCase).F_WaterDR) & ", FS_Res= " & CStr(SoilCodes(MyCodeIndex).S(MyCodeCase).F_WaterRES) &
                                                    ", HYDgDstab = " & CStr(SoilCodes(MyCodeIndex).S(MyCodeCase).F_HYDgDST) &
                                                    ", HYDgStab = " & CStr(SoilCodes(MyCodeIndex).S(MyCodeCase).F_HYDgSTAB) & vbNewLine
            ST2 = ST2 & "Supports 'R': Temp= " & CStr(SoilCodes(MyCodeIndex).S(MyCodeCase).F_ANCH_T) & ", Perm= " & CStr(SoilCodes(MyCodeIndex).S(MyCodeCase).F_ANCH_P) & vbNewLine


            g.DrawString(ST2, MyFont, myBrush, Xa, Ya)
        End If
        myBrush.Dispose()

    End Sub
    ''' <summary>
    ''' Draws two blocks side by side starting at (Xloc, Yloc). The classic-assumptions block
    ''' (drainage, driving and resisting pressure models) is drawn only when UseConventional is set.
    ''' The water block (unit weight, flow mode, water elevation) follows to its right, offset by
    ''' the first block's measured width plus 10. Without the first block the SizeF stays zero and
    ''' the water block starts at Xloc.
    ''' </summary>
    Public Sub Draw_ClassicalAssumptions(ByRef g As Graphics, ByRef MyN As Integer, ByRef ST As Stage, ByRef MyG As GraphSetting,
                                  ByVal Xo As Double, ByVal Yloc As Double, ByRef Xloc As Integer, ByRef GWT As GroundWaterStageData,
                                  ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef MyFont As Font)

        Dim myBrush As New SolidBrush(Color.Black)

        'get the location
        Dim Xa, Ya As Integer
        Xa = Xloc
        Ya = CInt(Yloc)

        Dim mycodeindex As Integer = ST.SoilCode_Index
        Dim mycodeCase As Integer = ST.SoilCode_Case


        'now draw classic assumptions
        Dim ST1, ST2 As String
        Dim SizeClassicalAssumpString As SizeF

        If ST.UseConventional Then
            Dim sTemp = "Classic Assumptions: "
            ' UndrainedAnalysis 0, 1 and 2 select the drained, undrained and partly undrained
            ' labels. Other values add no label before the line break.
            Select Case ST.UndrainedAnalysis
                Case 0
                    sTemp = sTemp & "-Drained"
                Case 1
                    sTemp = sTemp & "-Undrained"
                Case 2
                    sTemp = sTemp & "-Undr par."
            End Select
            sTemp = sTemp & vbNewLine

            'start with st1 for ASSUMPTIONS driving SOIL
            Dim s3 As String
            Dim s3SecondWall As String
            ' The driving-model flags are checked in order and each true one overwrites s3, so the
            ' last true flag wins. With Drive_Ka and Drive_Ko both set the text is "Ko", and
            ' Drive_Custom overrides every other choice. The wall-friction suffix is appended to
            ' whichever model remains.
            If ST.Drive_Ka Then s3 = "Ka"
            If ST.Drive_KaTrapezoid Then
                s3 = "Ka-Trap"
                s3 &= ", Km= " & CStr(Math.Round(ST.Drive_Ka_Mult, 3))
                ' Triangle heights are rounded to whole percentages, e.g. 25.4 and 60.6 show as
                ' "25/61".
                s3 &= ", Htr(%)= " & CStr(Math.Round(ST.Drive_Ka_Htri, 0)) & "/" & CStr(Math.Round(ST.Drive_Ka_HtriBot, 0))
            End If
            'Modified 5.8.25
            If ST.Drive_FHWA Then
                s3 = "FHWA"
                s3 = s3 & ", Km= " & CStr(Math.Round(ST.Drive_Ka_Mult, 3))
                s3 = s3 & ", m= " & CStr(Math.Round(ST.mClay, 3))
            End If
            If ST.Drive_Ko Then s3 = "Ko"
            If ST.Drive_Peck Then
                s3 = "Peck 1969"
                s3 &= ", m= " & CStr(Math.Round(ST.mClay, 3))
            End If
            If ST.Drive_TwoStep_Rect Then
                s3 = "2 Step Rect"
                s3 = s3 & ", RM1= " & CStr(Math.Round(ST.Drive_TwoStep_RM1, 3)) & "x H"
                s3 = s3 & ", RM2= " & CStr(Math.Round(ST.Drive_TwoStep_RM2, 3)) & "x H"
            End If
            If ST.Drive_Custom Then s3 = "User Def."
            If ST.UseWallFRA Then s3 = s3 & ", + d-Coul"

            ST1 = sTemp & "Drive: " & s3
            If (s3SecondWall <> "") Then ST1 = ST1 & ", 2nd Wall: " & s3SecondWall
            ST1 = ST1 & vbNewLine

            'then st6 for ASSUMPTIONS  resisting SOIL
            Dim s4 As String
            Dim s4SecondWall As String
            ' As with the driving text, the last true resisting flag wins. Resist_KpMult with
            ' Resist_KpDIV = 2 shows "Kp/2" even if Resist_Kp is also set.
            If ST.Resist_Ko Then s4 = "Ko"
            If ST.Resist_Ko_Custom Then s4 = "Ko x " & CStr(Math.Round(ST.Resist_Ko_M, 3))
            If ST.Resist_Kp Then s4 = "Kp"
            If ST.Resist_KpMult Then s4 = "Kp/" & CStr(Math.Round(ST.Resist_KpDIV, 3))
            If ST.UseWallFRP Then
                s4 = s4 & ",+ d"
                ' Caquot takes precedence over Lancellotta, and Coulomb is shown when neither is
                ' selected.
                If ST.Resist_UseCaquot Then
                    s4 = s4 & "-Caquot"
                ElseIf ST.Resist_UseLancellotta Then
                    s4 = s4 & "-Lancellotta"
                Else
                    s4 = s4 & "-Coul."
                End If 'ST.Resist_UseCaquot
            End If

            ST1 = ST1 & "Resist: " & s4
            If (s4SecondWall <> "") Then ST1 = ST1 & ", 2nd Wall: " & s4SecondWall
            ST1 = ST1 & vbNewLine

            Xa = Xa
            g.DrawString(ST1, MyFont, myBrush, Xa, Ya)
            SizeClassicalAssumpString = g.MeasureString(ST1, MyFont)
            SizeClassicalAssumpString.Width += 10
        End If
        ' The water block is shifted right by the measured classic-block width; that width is zero
        ' when UseConventional is off.
        Xa = Xa + SizeClassicalAssumpString.Width
        'now water level
        ST2 = "Water g= " & CStr(Math.Round(DS.Water.g, 3)) & " " & MyI.UnitDS & vbNewLine

        ST2 = ST2 & "Mode: "
        ' Modes 1 to 4 map to hydrostatic, simple flow, full flow and user table. ST1 is reused
        ' here as a scratch string.
        Select Case GWT.Mode
            Case 1
                ST1 = "Hydrostatic"
            Case 2
                ST1 = "Simple flow"
            Case 3
                ST1 = "Full flow"
            Case 4
                ST1 = "User-Tab"
        End Select
        ST2 = ST2 & ST1 & vbNewLine
        ' The water elevation is rounded to three decimals and ends the block without a trailing
        ' line break.
        ST1 = "ELwater= " & CStr(Math.Round(GWT.Z, 3))
        ST2 = ST2 & ST1
        g.DrawString(ST2, MyFont, myBrush, Xa, Ya)
        myBrush.Dispose()

    End Sub

End Module

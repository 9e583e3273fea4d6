''' <summary>
''' Designs, checks and reports the lagging panels of an excavation wall, where the panels are
''' timber boards, concrete slabs or steel plates spanning between supports spaced S apart. For each
''' stage, Lagging_Design (or Lagging_DesignWallElement for wall elements) first finds the governing
''' lateral pressure. It then turns that pressure into span moment, shear and arch thrust, compares
''' them with the section's capacities, and stores demand-to-capacity ratios in the wall results.
''' The optimizers read those stored moments and ratios to pick the thinnest listed timber or steel
''' thickness that passes, and the summary-table routines lay the same results out as string grids
''' per stage. Section arrays and analysis settings are saved and restored as delimited text or XML,
''' with an upper-bound count written ahead of the records.
''' </summary>
Module MOD_Lagging

    ''' <summary>
    ''' Fills TL with three default timber sections whose thickness rises by a fixed step. With
    ''' UnitSystem below 2 the thicknesses are 2, 3 and 4. Otherwise a base of 5 and a step of 2 are
    ''' each rescaled by UnitConvert(1).Dx divided by UnitConvert(UnitSystem-1).Dx. Every section
    ''' gets material index 0 and a name built from its thickness, MyI.UnitD and the words timber
    ''' lagging.
    ''' </summary>
    Public Sub SetDefaultTimberLagging(ByRef TL() As TimberLagging, ByRef MyI As ProjectInformation)

        ' Resizes TL to exactly three slots. A longer array is cut to three, and every slot is
        ' rebuilt by the loop below, so earlier contents do not survive.
        ReDim Preserve TL(2)

        Dim i As Integer
        Dim D As Double
        Dim Name As String

        Dim Dm As Double = 2
        Dim DSTEP As Double = 1
        ' Both the base thickness and the step go through the same ratio, so the three defaults
        ' stay evenly spaced in the project's units.
        If MyI.UnitSystem >= 2 Then
            Dm = 5
            DSTEP = 2
            Dm *= UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
            DSTEP *= UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
        End If

        For i = 0 To 2
            ' Thickness of slot i. With the default units, i = 0, 1, 2 gives 2, 3, 4.
            D = Dm + DSTEP * i
            Name = CStr(D) + " " + MyI.UnitD + " timber lagging"
            TL(i) = New TimberLagging(Name, D, 0)
        Next
    End Sub
    ''' <summary>
    ''' Serializes the array as text for TimberLaggings_FromString. The first line holds the upper
    ''' bound, which is -1 when GetUpperBound fails on a Nothing array. One line of Name DIVS Thick
    ''' DIVS TimberMat_Index follows per section. With DIVS "," and two sections A and B of
    ''' thickness 2 and 3, the lines are "1", "A,2,0" and "B,3,0", each ended by a line break. MyVER
    ''' is not read.
    ''' </summary>
    Public Function TimberLaggingToString(ByRef TS() As TimberLagging, ByVal DIVS As String, ByRef MyVER As Double) As String
        'returns the timber lagging array as a single string


        Dim iUBOUND As Integer
        Try
            iUBOUND = TS.GetUpperBound(0)
        Catch ex As Exception
            iUBOUND = -1
        End Try
        ' The return variable starts as Nothing, which string concatenation treats as empty, so
        ' the count line always comes first.
        TimberLaggingToString += CStr(iUBOUND) + vbNewLine
        ' An exception in any section's ToString stops the loop silently, and the text built up to
        ' that point is returned.
        Try
            If iUBOUND >= 0 Then
                Dim i As Integer
                Dim T$
                For i = 0 To iUBOUND
                    T = TS(i).ToString(DIVS)
                    TimberLaggingToString += T
                Next i
            End If
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Reads the layout written by TimberLaggingToString, starting at character position n. It
    ''' leaves n just past the last record read, so the caller can keep parsing the same string. The
    ''' count line is parsed outside any Try, so a missing line break or a non-numeric count raises
    ''' to the caller.
    ''' </summary>
    Public Sub TimberLaggings_FromString(ByRef e As String, ByRef n As Integer, ByRef TS() As TimberLagging, ByRef DIVS As String, ByRef MyVER As Double)
        Dim myOutput$
        Dim myIndex As Integer
        Dim i As Integer

        myIndex = e.IndexOf(vbNewLine, n)
        myOutput = e.Substring(n, myIndex - n)
        Dim q As Integer = CInt(myOutput)
        ' Advances past the count text plus two characters, since every line is taken to end with
        ' the two-character vbNewLine.
        n = n + myOutput.Length + 2
        Try
            ' A count of -1 means no sections were saved, and TS becomes Nothing.
            If q < 0 Then
                TS = Nothing
            Else
                ' Placeholder sections (named by their index, with thickness i+2) give FromString
                ' an object to fill. If a record fails to parse, that slot and all later ones keep
                ' these placeholder values.
                ReDim Preserve TS(q)
                For i = 0 To q
                    TS(i) = New TimberLagging(CStr(i), i + 2, 0)
                Next i
            End If
        Catch ex As Exception
            q = -1
        End Try
        If q >= 0 Then
            Try
                For i = 0 To q
                    ' Each call consumes one record and moves the shared ByRef position n forward,
                    ' so the records must be read strictly in order.
                    TS(i).FromString(n, e, MyVER, DIVS)
                Next i
            Catch ex As Exception
                ' Parse errors are swallowed. n is then left wherever the failing record's field
                ' reads had moved it.
                myIndex = myIndex
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Searches every design section i and wall slot j that refer to the same wall as slot Windex
    ''' of DS(DS_Index), and picks the pair whose stored LagFSm array holds the largest value.
    ''' LagSect receives that i and MaxStage that j. The governing pair's timber section or steel
    ''' plate is then resized by the matching optimizer, using that pair's wall results. Only
    ''' WallType 0 is handled, and concrete lagging (LagType 1) returns at once. The ratios must
    ''' already be filled by Lagging_Design.
    ''' </summary>
    Public Sub OptimizeLaggingThickness(ByRef DS() As DesignSection, ByRef DS_Index As Integer, ByRef Windex As Integer, AskToReplace As Boolean, ByRef WallSections() As Wall, ByRef P3 As Project3D_Deep)
        'optimize the wall section referenced by windex
        'find the wall with the largest lagging moment over all stages where it is active
        Dim wIndexL As New List(Of Integer)
        Dim wStageL As New List(Of Integer)

        Dim LagSect As Integer
        Dim MaxStageL As Integer
        Dim MaxStage As Integer
        ' MaxBM starts at 0 by Visual Basic default, so only a strictly positive ratio can be
        ' chosen. If every ratio is zero, LagSect stays -1 and nothing changes.
        Dim MaxBM As Double

        If DS(DS_Index).Staging(Windex).MyWall.WallType = 0 Then
            If (DS(DS_Index).GetWallSection(Windex, P3).LagType = 1) Then
                Exit Sub
            End If
            'only optimize timber lagging, not with conc lagging (or steel?)
            LagSect = -1
            MaxStage = -1

            For i = 0 To DS.GetUpperBound(0)
                ' The slot loop runs to GetNumberOfWalls inclusive, so slots 0 through that count
                ' are all examined.
                For j = 0 To DS(i).GetNumberOfWalls
                    If DS(i).MyWallIndex(j) = DS(DS_Index).MyWallIndex(Windex) Then
                        wStageL.Add(i)
                        wIndexL.Add(j)

                        ' Array_FindMax gives this slot's worst moment ratio over all stages. For
                        ' example, stored ratios 0.4, 0.9 and 0.7 give 0.9.
                        Dim BM As Double = Array_FindMax(DS(i).Staging(j).Wres.RES.LagFSm)
                        If BM > MaxBM Then
                            LagSect = i
                            MaxStage = j
                            MaxBM = BM
                        End If
                    End If
                Next j
            Next i
            ' Both indices are set together, so this test fails only when no positive ratio was
            ' found.
            If LagSect >= 0 And MaxStage >= 0 Then
                ' The lagging type is read again from the governing slot's wall section, which can
                ' differ from the section that passed the LagType check at the top.
                If (DS(LagSect).GetWallSection(MaxStage, P3).LagType = 0) Then
                    Dim W1tmp As Wall = DS(LagSect).GetWallSection(MaxStage, P3)
                    ' The timber section lives in the shared P3.TimberLaggingSections list.
                    ' Changing its thickness here changes it for every wall that uses the same
                    ' LagIndex_Timber.
                    P3.TimberLaggingSections(DS(LagSect).GetWallSection(MaxStage, P3).LagIndex_Timber).OptimizeThickness(W1tmp, P3.GeneralInfo, AskToReplace, DS(LagSect).Staging(MaxStage).Wres, P3.Timber, P3.TimberLaggingSections)

                ElseIf (DS(LagSect).GetWallSection(MaxStage, P3).LagType = 2) Then
                    ' A steel plate's thickness is stored on the wall itself, which is found in
                    ' WallSections through the governing slot's MyWallIndex.
                    OptimizeSteelPlateLaggingThickness(WallSections(DS(LagSect).MyWallIndex(MaxStage)), P3.GeneralInfo, AskToReplace, DS(LagSect).Staging(MaxStage).Wres)
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Variant for a single design section. It looks only at the slots of DS that map to the same
    ''' wall as slot Windex, and takes the one with the largest stored LagFSm. Timber lagging is
    ''' optimized in place on the shared section, or, when OptimizeWallSectionTimberT is True, on a
    ''' clone whose chosen thickness is stored only in MyWallSection.Lag_TimberT. Steel plate
    ''' results are written to MyWallSection.
    ''' </summary>
    Public Sub OptimizeLaggingThicknessDS(ByRef DS As DesignSection, ByRef Windex As Integer, AskToReplace As Boolean, ByRef MyWallSection As Wall, ByRef P3 As Project3D_Deep, OptimizeWallSectionTimberT As Boolean)
        'optimize the wall section referenced by windex
        'find the wall with the largest lagging moment over all stages where it is active
        Dim wIndexL As New List(Of Integer)
        Dim wStageL As New List(Of Integer)

        Dim LagSect As Integer
        Dim MaxStage As Integer
        Dim MaxBM As Double

        ' Only WallType 0 walls are considered, and the check on the next line leaves concrete
        ' lagging unchanged.
        If DS.Staging(Windex).MyWall.WallType = 0 Then
            If (DS.GetWallSection(Windex, P3).LagType = 1) Then
                Exit Sub
            End If
            'only optimize timber lagging, not with conc lagging (or steel?)
            LagSect = -1
            MaxStage = -1

            ' As in the multi-section routine, MaxBM starts at 0, so a slot is chosen only if its
            ' largest ratio is positive.
            For j = 0 To DS.GetNumberOfWalls
                If DS.MyWallIndex(j) = DS.MyWallIndex(Windex) Then
                    wIndexL.Add(j)

                    Dim BM As Double = Array_FindMax(DS.Staging(j).Wres.RES.LagFSm)
                    ' Both LagSect and MaxStage receive the slot index j. MaxStage is the one used
                    ' to pick the results below.
                    If BM > MaxBM Then
                        LagSect = j
                        MaxStage = j
                        MaxBM = BM
                    End If
                End If
            Next j
            If LagSect >= 0 And MaxStage >= 0 Then
                Select Case DS.GetWallSection(MaxStage, P3).LagType
                    Case 0
                        If Not OptimizeWallSectionTimberT Then
                            Dim W1tmp As Wall = DS.GetWallSection(MaxStage, P3)
                            ' The section resized is the one MyWallSection points at, while the
                            ' moments and shears come from the governing slot's results.
                            P3.TimberLaggingSections(MyWallSection.LagIndex_Timber).OptimizeThickness(W1tmp, P3.GeneralInfo, AskToReplace, DS.Staging(MaxStage).Wres, P3.Timber, P3.TimberLaggingSections)
                        Else
                            Dim TL = New TimberLagging("Temp", 1.0, 0)
                            ' Clone copies all six fields into a new object, so optimizing TL
                            ' leaves the shared entry in P3.TimberLaggingSections unchanged.
                            TL = P3.TimberLaggingSections(MyWallSection.LagIndex_Timber).Clone
                            ' This overload reads strength from TL's own TimberMat_Index. With
                            ' askToReplace False, the found thickness is taken without a prompt.
                            TL.OptimizeThickness(P3.GeneralInfo, AskToReplace, DS.Staging(MaxStage).Wres, P3.Timber)
                            ' If no candidate passed or the user declined, TL.Thick is still the
                            ' cloned value, so Lag_TimberT receives the shared section's current
                            ' thickness.
                            MyWallSection.Lag_TimberT = TL.Thick
                        End If

                    Case 2
                        OptimizeSteelPlateLaggingThickness(MyWallSection, P3.GeneralInfo, AskToReplace, DS.Staging(MaxStage).Wres)
                End Select
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds three default concrete lagging slabs of increasing thickness H, with properties for a
    ''' strip of width ConvLD. With the default units H is 6, 9 and 12. Otherwise it is 10, 15 and
    ''' 20, rescaled by the same Dx ratio as the timber defaults. Strengths come from
    ''' p3.Concrete(0), p3.RebarSteel(0) and the code of p3.DesignSections(0), so those entries must
    ''' exist before this runs.
    ''' </summary>
    Public Sub SetDefaultConcreteLagging(ByRef CL() As ConcreteLagging, ByRef MyI As ProjectInformation, ByRef p3 As Project3D_Deep)

        ' Exactly three slots are kept, and every one is replaced below.
        ReDim Preserve CL(2)

        Dim i As Integer
        Dim DSTEP As Double

        Dim Hm As Double = 6
        DSTEP = 3
        If MyI.UnitSystem >= 2 Then
            Hm = 10
            DSTEP = 5
            Hm *= UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
            DSTEP *= UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
        End If

        For i = 0 To 2
            ' The constructor names the slab Conc. Lagging, and the name line below prefixes it
            ' with the rounded thickness and UnitD.
            CL(i) = New ConcreteLagging("Conc. Lagging")
            ' For example, with the default units, i = 1 gives H = 6 + 1 × 3 = 9.
            CL(i).MySlab.H = Hm + (i * DSTEP)
            CL(i).MySlab.Name = System.Math.Round(CL(i).MySlab.H, 1) & " " & MyI.UnitD & CL(i).MySlab.Name
            ' The label suffix is 6, 9 or 12 for i = 0, 1, 2, whatever the unit system.
            CL(i).MySlab.Section = "RE12X" & 6 + (i * 3)
            CL(i).MySlab.Type = 0
            CL(i).MySlab.MyColor = System.Drawing.Color.LightGray
            CL(i).MySlab.Fc = p3.Concrete(0).Fc
            ' If RebarSteel is empty or has no Ft value, the access throws, and Fy falls back to
            ' 20 times Fc.
            Try
                CL(i).MySlab.Fy = p3.RebarSteel(0).Ft(0)
            Catch ex As Exception
                CL(i).MySlab.Fy = CL(i).MySlab.Fc * 20
            End Try
            '20 assume rebars are 60.  Very conservative.  If less than #4
            CL(i).MySlab.E = p3.Concrete(0).E
            ' Width Bf and web Tw are both ConvLD, so area and inertias describe a strip of that
            ' width. For example, Bf 12 and H 6 give A 72, Ixx 12 × 216 / 12 = 216 and Iyy 1728 ×
            ' 6 / 12 = 864.
            CL(i).MySlab.Bf = MyI.ConvLD
            CL(i).MySlab.A = CL(i).MySlab.Bf * CL(i).MySlab.H
            ' Tf repeats the 6, 9, 12 sequence used in the section label.
            CL(i).MySlab.Tf = 6 + (i * 3)
            CL(i).MySlab.Tw = MyI.ConvLD
            CL(i).MySlab.Ixx = CL(i).MySlab.Bf * (CL(i).MySlab.H) ^ 3 / 12
            CL(i).MySlab.Iyy = (CL(i).MySlab.Bf) ^ 3 * CL(i).MySlab.H / 12
            ' There is one top and one bottom layer, each with two #4 bars at C = 2. Their Ast,
            ' set further down, is the bar count times the single-bar area from RebarFrom.
            CL(i).MySlab.RStop(0).C = 2
            CL(i).MySlab.RSbot(0).C = 2
            CL(i).MySlab.RStop(0).N = 2
            CL(i).MySlab.RSbot(0).N = 2
            CL(i).MySlab.RStop(0).R = RebarFrom(Rebars, "#4")
            CL(i).MySlab.RSbot(0).R = RebarFrom(Rebars, "#4")
            ' Self weight is the area times the unit weight g of concrete 0, scaled by ConvDX
            ' squared.
            CL(i).MySlab.W = CL(i).MySlab.A * p3.Concrete(0).g * (MyI.ConvDX) ^ 2
            CL(i).MySlab.RStop(0).Ast = CL(i).MySlab.RStop(0).N * CL(i).MySlab.RStop(0).R.Ast
            CL(i).MySlab.RSbot(0).Ast = CL(i).MySlab.RSbot(0).N * CL(i).MySlab.RSbot(0).R.Ast
            ' Fmax is rounded to one decimal, and Fall is Fmax divided by 1.7, also rounded. For
            ' example, 170.0 gives 100.0.
            CL(i).MySlab.Fmax = Math.Round(Pu_RectSlab(CL(i).MySlab, 0, 0, 0, MyI.UnitSystem), 1)
            CL(i).MySlab.Fall = Math.Round(CL(i).MySlab.Fmax / 1.7, 1)
            ' Moment capacity uses the Fb of the concrete code chosen for the first design
            ' section.
            CL(i).MySlab.Mmax = Math.Round(Mn_Conc_Rect(CL(i).MySlab, False, ConcreteCodes(p3.DesignSections(0).ConcCodeIndex).Fb, MyI.UnitSystem), 1)
            CL(i).MySlab.ConcMatIndex = 0
            CL(i).MySlab.RebarMatIndex = 0
        Next i
    End Sub
    ''' <summary>
    ''' Same layout as TimberLaggingToString. An upper-bound line (-1 for Nothing) is followed by
    ''' each slab's text from ConcreteLagging.ToString, which ends with the arch angle and a line
    ''' break. ConcreteLaggings_FromString reads it back.
    ''' </summary>
    Public Function ConcreteLaggingsToString(ByRef CS() As ConcreteLagging, ByVal DIVS As String, ByRef MyVER As Double) As String
        'returns the concrete lagging array as a single string

        Dim iUBOUND As Integer
        Try
            iUBOUND = CS.GetUpperBound(0)
        Catch ex As Exception
            iUBOUND = -1
        End Try
        ConcreteLaggingsToString = ""
        ConcreteLaggingsToString += CStr(iUBOUND) + vbNewLine
        ' An error inside a section's ToString ends the loop silently, and the text built so far
        ' is returned.
        Try
            If iUBOUND >= 0 Then
                Dim i As Integer
                Dim T$
                For i = 0 To iUBOUND
                    T = CS(i).ToString(DIVS, MyVER)
                    ConcreteLaggingsToString += T
                Next i
            End If
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Reads the concrete lagging text starting at n and leaves n after the last record. Unlike the
    ''' timber reader, TS is redimensioned without Preserve, so any earlier contents are dropped.
    ''' Each slot gets a fresh ConcreteLagging, named by its index, before its record is parsed.
    ''' Failures while parsing records are swallowed, and the remaining slots keep their freshly
    ''' built slabs.
    ''' </summary>
    Public Sub ConcreteLaggings_FromString(ByRef e As String, ByRef n As Integer, ByRef TS() As ConcreteLagging, ByRef DIVS As String, ByRef MyVER As Double, ByRef MyI As ProjectInformation)
        Dim myOutput$
        Dim myIndex As Integer
        Dim i As Integer

        myIndex = e.IndexOf(vbNewLine, n)
        myOutput = e.Substring(n, myIndex - n)
        Dim q As Integer = CInt(myOutput)
        ' Skips the count text and the two-character line break.
        n = n + myOutput.Length + 2
        Try
            If q < 0 Then
                TS = Nothing
            Else
                ReDim TS(q)
                For i = 0 To q
                    TS(i) = New ConcreteLagging(i)
                Next i
            End If
        Catch ex As Exception
            q = -1
        End Try
        If q >= 0 Then
            Try
                For i = 0 To q
                    TS(i).FromString(n, e, MyVER, DIVS, MyI)
                Next i
            Catch ex As Exception
                myIndex = myIndex
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Runs the lagging check for one stage MyN of a base wall in a fixed order. It finds the
    ''' pressure, then the span moment, shear and thrust, then applies the optional user factor,
    ''' then computes the capacity for Wsec.LagType. Last, it stores LagFSm = M / Mcap and LagFSv =
    ''' V / Vcap, rounded to three places. Each step reads what the previous one wrote into MyW.RES,
    ''' so the order cannot change. Any exception ends the routine silently with partial results.
    ''' </summary>
    Public Sub Lagging_Design(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef ST As Stage, ByRef TS() As TimberLagging, ByRef CS() As ConcreteLagging, ByRef MyI As ProjectInformation, ByRef UseFSlagB As Boolean, ByRef FSlagUser As Double, ByRef Wsec As Wall, ByRef P3 As Project3D_Deep)
        'different call than lagging_oved
        'this sets up the section to use as a lagging element
        'so that procedure similar to lagging_aved is called
        'assumes a CXX has already been set up

        Dim DR_Side As Integer

        Dim MateriCa As Double
        Dim Lvolt As Boolean
        Dim DBs_Sxx As Double
        ' FSlag stays 1 unless a user factor is enabled below.
        Dim FSlag As Double = 1
        Dim Mcap As Double
        Dim Vcap As Double
        Dim SXX As Double
        Dim FT As Double

        Try

            ' Also sets DR_Side to -1, 0 or 1 from the ground surfaces. It is passed on to fix the
            ' sign of the thrust and, for concrete, the Lvolt flag.
            Lagging_FindMaxPressures(MyW, MyN, ST, DR_Side, MyI, Wsec)
            Lagging_FindDesignMomentShear(MyW, MyN, TS, CS, MyI, DR_Side, Wsec)


            ' The user factor multiplies all four demands only when UseFSlagB is set and FSlagUser
            ' is not 1. For example, FSlagUser 1.5 turns a moment of 1.5625 into 2.34375.
            If Not FSlagUser = 1 And UseFSlagB Then
                FSlag = FSlagUser
                MyW.RES.LagPressure(MyN) *= FSlag
                MyW.RES.LagM(MyN) *= FSlag
                MyW.RES.LagV(MyN) *= FSlag
                MyW.RES.LagP(MyN) *= FSlag
            End If

            Select Case Wsec.LagType
                Case 0
                    ' Timber uses the first Ft value of its material for both moment and shear
                    ' capacity, and both capacities are then multiplied by 0.85.
                    FT = P3.Timber(P3.TimberLaggingSections(Wsec.LagIndex_Timber).TimberMat_Index).Ft(0)
                    SXX = P3.TimberLaggingSections(Wsec.LagIndex_Timber).CalcSxx(MyI)
                    ' The recomputed Sxx is written back to the shared section because
                    ' MomentCapacity reads T.Sxx from the section passed in.
                    P3.TimberLaggingSections(Wsec.LagIndex_Timber).Sxx = SXX
                    Mcap = P3.TimberLaggingSections(Wsec.LagIndex_Timber).MomentCapacity(P3.TimberLaggingSections(Wsec.LagIndex_Timber), FT, MyI)
                    Mcap = 0.85 * Mcap
                    Vcap = P3.TimberLaggingSections(Wsec.LagIndex_Timber).ShearCap(P3.TimberLaggingSections(Wsec.LagIndex_Timber), FT, MyI)
                    Vcap = 0.85 * Vcap

                Case 1
                    ' Lvolt follows DR_Side: True for -1 or 0, False for 1. It is handed to
                    ' Mu_RectConc.
                    If DR_Side <= 0 Then
                        Lvolt = True
                    Else
                        Lvolt = False
                    End If
                    MateriCa = ConcreteCodes(P3.DesignSections(0).ConcCodeIndex).Fb
                    ' Slab capacities are divided by Bf times ConvDX so they are per that width,
                    ' matching the per-length demands. For example, a capacity of 24 over a width
                    ' factor of 12 gives 2.
                    DBs_Sxx = P3.ConcreteLaggingSections(Wsec.LagIndex_Conc).MySlab.Bf * MyI.ConvDX
                    Mcap = Mu_RectConc(P3.ConcreteLaggingSections(Wsec.LagIndex_Conc).MySlab, 0, Lvolt, MyI.UnitSystem, MateriCa) / DBs_Sxx
                    Vcap = Vconc_Cap_Slab(P3.ConcreteLaggingSections(Wsec.LagIndex_Conc).MySlab, 0, 2, 0, MyI) / DBs_Sxx
                    Dim MyXLR As MyXML_Result
                    MyXLR = New MyXML_Result
                    ' Also fills the wall's minimum and maximum reinforcement check. The
                    ' MyXML_Result built just before only collects report text and is not kept.
                    ConcreteLagging_CheckAsMinAsMax(MyW.ConcreteLaggingMinMaxR, P3.ConcreteLaggingSections(Wsec.LagIndex_Conc).MySlab, MyXLR, MyI)
                Case 2
                    ' Steel plates reuse TimberLagging's rectangular-section formulas. A temporary
                    ' section with the plate thickness gives Sxx, moment capacity from Fy, and
                    ' shear capacity from 0.6 Fy, both then multiplied by 0.9.
                    FT = Wsec.Lag_SteelFy
                    Dim MyT As TimberLagging = New TimberLagging(" ", 0, 0)
                    MyT.Thick = Wsec.Lag_SteelT
                    SXX = MyT.CalcSxx(MyI)
                    MyT.Sxx = SXX
                    Mcap = MyT.MomentCapacity(MyT, FT, MyI)
                    Mcap = 0.9 * Mcap
                    Vcap = MyT.ShearCap(MyT, FT * 0.6, MyI)
                    Vcap = 0.9 * Vcap

            End Select
            Try
                MyW.RES.LagMcap(MyN) = Mcap
                MyW.RES.LagVcap(MyN) = Vcap
                ' A zero or negative capacity stores a ratio of 0 instead of dividing. For
                ' example, M 1.5625 with Mcap 2.0 gives 0.781.
                If Mcap > 0 Then
                    MyW.RES.LagFSm(MyN) = System.Math.Round(MyW.RES.LagM(MyN) / Mcap, 3)
                Else
                    MyW.RES.LagFSm(MyN) = 0
                End If
                If Vcap > 0 Then
                    MyW.RES.LagFSv(MyN) = System.Math.Round(MyW.RES.LagV(MyN) / Vcap, 3)
                Else
                    MyW.RES.LagFSv(MyN) = 0
                End If
            Catch ex As Exception
            End Try

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Finds the largest net lateral pressure on the lagging between the wall top and the lower
    ''' ground surface for stage MyN, and stores its value in MyW.RES.LagPressure(MyN). The retained
    ''' side is the higher surface. Left higher gives DR_Side -1 and uses left spring reactions.
    ''' Right higher gives 1 and uses right ones. Equal surfaces give 0 and a pressure of 0. Soil
    ''' pressure is multiplied by PS and capped at DBscr before earthquake, surcharge and water
    ''' terms are added.
    ''' </summary>
    Public Sub Lagging_FindMaxPressures(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef ST As Stage, ByRef DR_Side As Integer, ByRef MyI As ProjectInformation, ByRef Wsec As Wall)
        'finds the pressure for members spanning between 2 horizontal supports
        Dim i As Integer

        Dim PL As Double
        Dim PS As Double    'surcharge pressure downward
        Dim DBscr As Double = 0.4
        Dim Lpressure As Double

        Dim ESSUM As Double

        ' ESSUM is the elevation Top minus L, and a node below it ends the scan.
        ESSUM = MyW.RES.Top - MyW.RES.L

        ' For UnitSystem above 1, the default cap of 0.4 is converted from unit set 0 into the
        ' project's unit set.
        If MyI.UnitSystem > 1 Then
            DBscr *= UnitConvert(0).S / UnitConvert(MyI.UnitSystem - 1).S
        End If
        PS = 0.6
        ' California uses PS 0.6 with the cap, except that steel plates take full pressure. Full
        ' uses PS 1 with an effectively unlimited cap. User takes both values from the settings.
        ' For example, with PS 0.6, DBscr 0.4 and a reaction of 1.0, min(0.6, 0.4) gives 0.4
        ' before the other terms are added.
        Select Case Wsec.Lag_Settings.PressureType
            Case LaggingAnalysisSettings.PressureMethod_California
                If Wsec.LagType = 2 Then    'steel plates are similar to under-reamed timber
                    PS = 1.0
                    DBscr = 1.0E+10
                End If
            Case LaggingAnalysisSettings.PressureMethod_Full
                PS = 1.0
                DBscr = 1.0E+10
            Case LaggingAnalysisSettings.PressureMethod_User
                PS = Wsec.Lag_Settings.PressureFactor
                DBscr = Wsec.Lag_Settings.MaxPressure
        End Select
        ' Reset first so the equal-surface exit below leaves a pressure of 0.
        MyW.RES.LagPressure(MyN) = 0

        ' Compares the Y of the last left-surface point with the Y of the first right-surface
        ' point.
        If ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y > ST.SurfaceR(0).Y Then
            DR_Side = -1
            ' PL is the lower of the two surface elevations, which is the bottom limit of the
            ' scan.
            PL = ST.SurfaceR(0).Y
        ElseIf ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y < ST.SurfaceR(0).Y Then
            DR_Side = 1

            PL = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y

        Else
            DR_Side = 0
            Exit Sub
        End If

        If DR_Side = -1 Then
            ' The scan takes EL as decreasing with i. The first node below PL or ESSUM ends the
            ' loop, and nodes above Top are skipped through the label.
            For i = 0 To MyW.Nd
                'f plate is below the excavated surface ignore it
                If MyW.RES.EL(i) < PL Then Exit For
                'f plate is above the surface? ignore it
                If MyW.RES.EL(i) > MyW.RES.Top Then GoTo 1222
                If MyW.RES.EL(i) < ESSUM Then Exit For
                'd active pressure from stopes
                '€ add in earthquake pressure
                ' € add in surcharge pressure downward
                'also add in Retaining Wall reactions downward
                Lpressure = System.Math.Max(((Math.Min(PS * MyW.SpLI(i).R(MyN), DBscr)) + (PS * MyW.EQI(i, MyN)) + (MyW.QpresI(i, MyN)) + MyW.WpresL(i, MyN) - MyW.WpresR(i, MyN)), Lpressure)
1222:
            Next i
        End If

        ' Mirror of the left case using right-side reactions. Here the earthquake and surcharge
        ' terms are subtracted and the water difference is reversed.
        If DR_Side = 1 Then 'CHK
            'positive means retained is on the right side>

            For i = 0 To MyW.Nd
                'f plate is below the excavated surface ignore it
                If MyW.RES.EL(i) < PL Then Exit For
                'f plate is above the surface? ignore it
                If MyW.RES.EL(i) > MyW.RES.Top Then GoTo 1224
                If MyW.RES.EL(i) < ESSUM Then Exit For
                'd active pressure from stopes
                '€ substract in earthquake pressure
                ' € add in surcharge pressure
                'add in Retaining Wall reactions downward
                Lpressure = System.Math.Max((Math.Min(PS * MyW.SpRI(i).R(MyN), DBscr)) - (PS * MyW.EQI(i, MyN)) - (MyW.QpresI(i, MyN)) + MyW.WpresR(i, MyN) - MyW.WpresL(i, MyN), Lpressure)
1224:
            Next i
        End If

        'here is the raw pressure.
        Lpressure = System.Math.Abs(Lpressure)
        ' Lpressure starts at 0 and every step takes a Max with it, so the stored value is never
        ' below 0.
        MyW.RES.LagPressure(MyN) = Lpressure

    End Sub
    ''' <summary>
    ''' Converts the stored pressure into demands for one span. M = pressure × span² × CoefM and V =
    ''' pressure × span × CoefV × cos(angle). For arched concrete lagging, P = pressure × span ×
    ''' CoefV × sin(angle). Simple span uses 0.125 and 0.5, the center option uses 1/12 and 0.375,
    ''' and User uses the settings. For example, pressure 0.5 with span 5 gives M 1.5625 and V 1.25;
    ''' a 30 degree arch makes V about 1.083 and P 0.625.
    ''' </summary>
    Public Sub Lagging_FindDesignMomentShear(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef TS() As TimberLagging, ByRef CS() As ConcreteLagging, ByRef MyI As ProjectInformation, ByVal DR_Side As Integer, ByRef Wsec As Wall)
        'determine the moment for that panel
        'as a cantilever beam


        Dim cantilever As Double
        Dim Vresults As Double
        Dim Presults As Double

        Dim Span As Double
        Dim ANGLEARCH As Double
        Dim CoefM As Double
        Dim CoefV As Double = 0.5

        '200 not do this in SI
        Span = Lagging_FindClearSpan(Wsec, TS(Wsec.LagIndex_Timber), CS(Wsec.LagIndex_Conc), MyI)
        ' LagSpan is a single value per wall, not per stage, so each stage designed overwrites it
        ' with the same span.
        MyW.RES.LagSpan = Span

        ANGLEARCH = 0
        ' Only concrete lagging uses the arch angle, which is converted from degrees to radians.
        If Wsec.LagType = 1 Then ANGLEARCH = CS(Wsec.LagIndex_Conc).ArchAngle * Math.PI / 180  '200  ok to do this for=for si
        Select Case Wsec.Lag_Settings.BendingType
            Case LaggingAnalysisSettings.BendingMethod_SimpleSpan
                CoefV = 0.5
                CoefM = 0.125
            Case LaggingAnalysisSettings.BendingMethod_50PercentAtCenter
                CoefV = 0.375
                CoefM = 0.08333333333333333
            Case LaggingAnalysisSettings.BendingMethod_User
                CoefV = Wsec.Lag_Settings.ShearFactor
                CoefM = Wsec.Lag_Settings.BendingFactor
        End Select
        cantilever = MyW.RES.LagPressure(MyN) * Span ^ 2 * CoefM

        If ANGLEARCH <> 0 Then
            Presults = (MyW.RES.LagPressure(MyN) * Span * CoefV) * System.Math.Sin(ANGLEARCH)
            ' The thrust is negated when the retained side is on the right (DR_Side 1).
            If DR_Side = 1 Then Presults = -Presults
        End If
        Vresults = (MyW.RES.LagPressure(MyN) * Span * CoefV) * Math.Cos(ANGLEARCH)
        ' Presults is still 0 when there is no arch angle.
        MyW.RES.LagP(MyN) = Presults
        MyW.RES.LagM(MyN) = cantilever
        MyW.RES.LagV(MyN) = Vresults

    End Sub
    ''' <summary>
    ''' Returns the clear span between supports spaced S apart, never below 0. Without
    ''' reinforcement, the flange width bf times ConvDX is removed. With reinforcement, LagPosition
    ''' sets the deduction: 0 removes W, -1 and 1 remove the lagging thickness (timber Thick for
    ''' types 0 and 2, slab H for type 1), and -2 and 2 remove nothing. For example, S 8 with bf ×
    ''' ConvDX of 1 gives 7, and any deduction larger than S gives 0.
    ''' </summary>
    Public Function Lagging_FindClearSpan(ByRef MyW As Wall, ByRef TS As TimberLagging, ByRef CS As ConcreteLagging, ByRef MyI As ProjectInformation)
        'find the clear span for a type of lagging
        Dim Span As Double
        Select Case MyW.LagType
            Case 0, 2
                If Not MyW.UseReinforcement Then
                    Span = MyW.S - (MyW.Beam.bf * MyI.ConvDX)
                Else
                    Span = MyW.S
                    Select Case MyW.LagPosition 'ccc
                        Case -2, 2 'do nothing
                        Case -1    'left side
                            Span -= TS.Thick * (MyI.ConvDX)
                        Case 0
                            Span -= MyW.W
                        Case 1 'right side
                            Span -= TS.Thick * (MyI.ConvDX)
                    End Select
                End If
            Case 1
                If Not MyW.UseReinforcement Then
                    Span = MyW.S - (MyW.Beam.bf * MyI.ConvDX)
                Else
                    Span = MyW.S
                    Select Case MyW.LagPosition 'ccc
                        Case -2, 2 'do nothing
                        Case -1    'left side
                            Span -= CS.MySlab.H * (MyI.ConvDX)
                        Case 0
                            Span -= MyW.W
                        Case 1 'right side
                            Span -= CS.MySlab.H * (MyI.ConvDX)
                    End Select
                End If
        End Select
        ' The clamp keeps a negative clear span from producing negative moments and shears
        ' downstream.
        Span = System.Math.Max(Span, 0)
        Return Span
    End Function

    ''' <summary>
    ''' Fills S with one column per stage (the upper bound of LagM) and 17 rows. The rows are: stage
    ''' label, section name, thickness, Sxx, arch angle, material, span, pressure, thrust, moment,
    ''' shear, the two capacities, the two ratios, and two secant-wall stresses. Columns for stages
    ''' where the base wall is inactive keep only the stage label. Walls with WallType above 0,
    ''' other than unreinforced type 2 and type 5, get a one-column table saying lagging is not
    ''' used.
    ''' </summary>
    Public Sub Lagging_GenerateSummaryTable(ByRef MyW As WallResults, ByRef S(,) As String, ByRef Wsec As Wall, ByRef ST As List(Of Stage), ByRef P3 As Project3D_Deep)
        'Wsec contains the lagging information. WallSections()
        Dim j As Integer
        Dim MyRows As Integer = 16
        Dim DoSkip As Boolean = False
        If Wsec.WallType = 2 And Wsec.UseReinforcement = False Then DoSkip = True
        If Wsec.WallType = 5 Then DoSkip = True
        ' Walls flagged DoSkip carry on to the per-stage table below, whose ReDim replaces this
        ' one.
        If DoSkip Then
            ReDim S(MyRows, 0)
            ' LangNumber 1 selects the Italian labels.
            If LangNumber = 1 Then
                S(0, 0) = "Tipo di panelli"
            Else
                S(0, 0) = "Lagging Type"
            End If
        ElseIf Wsec.WallType > 0 Then
            ReDim S(MyRows, 0)
            If LangNumber = 1 Then
                S(0, 0) = "Tipo di panelli"
            Else
                S(0, 0) = "Lagging Type"
            End If
            If LangNumber = 1 Then
                S(1, 0) = "Paratia non ha panelli"
            Else
                S(1, 0) = "Wall does not use lagging"
            End If
            For j = 2 To MyRows
                S(j, 0) = "N/A"
            Next j
            Exit Sub
        End If

        ' MyRows is an upper bound, so rows 0 to 16 exist.
        ReDim S(MyRows, MyW.RES.LagM.GetUpperBound(0))

        For j = 0 To MyW.RES.LagM.GetUpperBound(0)
            S(0, j) = "Stage " & j
            If ST(j).BaseWallIsActive Then
                Select Case Wsec.WallType
                    Case 2 'secondary pile
                        S(1, j) = "secondary pile"  'type of lagging
                        S(2, j) = "N/A"               'thickness
                        S(3, j) = "N/A"                 'Sxx
                        S(4, j) = "N/A"               'archangle
                        S(5, j) = "Conc: " & P3.Concrete(Wsec.ConcMatIndex).Name
                        ' Secondary piles and type 5 walls report the secant stresses Ri and Ro
                        ' instead of lagging section data.
                        S(15, j) = CStr(MyW.RES.Secant_StressRi(j))
                        S(16, j) = CStr(MyW.RES.Secant_StressRo(j))
                    Case 5
                        S(1, j) = "SPTC wall"
                        S(2, j) = "N/A"
                        S(3, j) = "N/A"
                        S(4, j) = "N/A"
                        S(5, j) = "Conc: " & P3.Concrete(Wsec.ConcMatIndex).Name
                        S(15, j) = CStr(MyW.RES.Secant_StressRi(j))
                        S(16, j) = CStr(MyW.RES.Secant_StressRo(j))
                    Case 0
                        Select Case Wsec.LagType 'cccc use wall section
                            Case 0    'timber
                                S(1, j) = P3.TimberLaggingSections(Wsec.LagIndex_Timber).Name
                                S(2, j) = CStr(System.Math.Round(P3.TimberLaggingSections(Wsec.LagIndex_Timber).Thick, 5))
                                S(3, j) = CStr(System.Math.Round(P3.TimberLaggingSections(Wsec.LagIndex_Timber).Sxx, 5))
                                S(4, j) = "N/A"
                                S(5, j) = "Timber: " & P3.Timber(P3.TimberLaggingSections(Wsec.LagIndex_Timber).TimberMat_Index).Name
                                S(15, j) = "N/A"
                                S(16, j) = "N/A"
                            Case 1    'conc
                                S(1, j) = P3.ConcreteLaggingSections(Wsec.LagIndex_Conc).MySlab.Name
                                S(2, j) = CStr(System.Math.Round(P3.ConcreteLaggingSections(Wsec.LagIndex_Conc).MySlab.H, 5))
                                S(3, j) = "N/A"
                                S(4, j) = CStr(P3.ConcreteLaggingSections(Wsec.LagIndex_Conc).ArchAngle)
                                S(5, j) = "Conc: " & P3.Concrete(P3.ConcreteLaggingSections(Wsec.LagIndex_Conc).MySlab.ConcMatIndex).Name
                                S(15, j) = "N/A"
                                S(16, j) = "N/A"
                            Case 2    ' Steel plate
                                S(1, j) = "Steel-plate"
                                S(2, j) = CStr(System.Math.Round(Wsec.Lag_SteelT, 5))
                                S(3, j) = "-"
                                S(4, j) = "N/A"
                                S(5, j) = "Fy: " & CStr(System.Math.Round(Wsec.Lag_SteelFy, P3.GeneralInfo.RoundF)) & P3.GeneralInfo.UnitFy
                                S(15, j) = "N/A"
                                S(16, j) = "N/A"
                        End Select
                End Select
                ' Span is one stored value, so every stage column shows the same span.
                S(6, j) = CStr(System.Math.Round(MyW.RES.LagSpan, 4))
                S(7, j) = CStr(System.Math.Round(MyW.RES.LagPressure(j), 4))
                S(8, j) = CStr(System.Math.Round(MyW.RES.LagP(j), 4))
                S(9, j) = CStr(System.Math.Round(MyW.RES.LagM(j), 4))
                S(10, j) = CStr(System.Math.Round(MyW.RES.LagV(j), 4))
                S(11, j) = CStr(System.Math.Round(MyW.RES.LagMcap(j), 4))
                S(12, j) = CStr(System.Math.Round(MyW.RES.LagVcap(j), 4))
                ' Ratios keep three decimals, and the other results keep four.
                S(13, j) = CStr(System.Math.Round(MyW.RES.LagFSm(j), 3))
                S(14, j) = CStr(System.Math.Round(MyW.RES.LagFSv(j), 3))
            End If
        Next j

    End Sub

    ''' <summary>
    ''' Same table as Lagging_GenerateSummaryTable, but with two leading columns. Column 0 names
    ''' each row and column 1 gives its unit from MyI, so stage j goes in column j + 2 (stage 0 in
    ''' column 2). Column and row headers are in English whatever LangNumber is.
    ''' </summary>
    Public Sub Lagging_GenerateSummaryTableWithHeaders(ByRef MyW As Wall, ByRef S(,) As String, ByRef MyI As ProjectInformation, ByRef Wres As WallResults, ByRef ST As List(Of Stage), ByRef P3 As Project3D_Deep)
        'this routine generates a text output of the lagging results
        'for wall MyW Based on the Selected MyI units at the main form.
        'MyW contains the lagging information.
        Dim j As Integer
        Dim jp2 As Integer
        Dim MyRows As Integer = 16
        ' Unreinforced secondary piles go on to the headed table. Every other non-zero wall type,
        ' including 5, gets the one-column notice and returns.
        If MyW.WallType = 2 And MyW.UseReinforcement = False Then
            ReDim S(MyRows, 0)
            If LangNumber = 1 Then
                S(0, 0) = "Tipo di panelli"
            Else
                S(0, 0) = "Lagging Type"
            End If
        ElseIf MyW.WallType > 0 Then
            ReDim S(MyRows, 0)
            If LangNumber = 1 Then
                S(0, 0) = "Tipo di panelli"
            Else
                S(0, 0) = "Lagging Type"
            End If
            If LangNumber = 1 Then
                S(1, 0) = "Paratia non ha panelli"
            Else
                S(1, 0) = "Wall does not use lagging"
            End If
            For j = 2 To MyRows
                S(j, 0) = "N/A"
            Next j
            Exit Sub
        End If

        ' The +2 makes room for the name and unit columns ahead of the stage columns.
        ReDim S(MyRows, Wres.RES.LagM.GetUpperBound(0) + 2)

        'add in the headers
        S(0, 0) = "Stage"
        S(1, 0) = "Section"
        S(2, 0) = "thick"
        S(3, 0) = "Sxx"
        S(4, 0) = "Angle"
        S(5, 0) = "mat."
        S(6, 0) = "Span"
        S(7, 0) = "pressure"
        S(8, 0) = "Axial"
        S(9, 0) = "Moment"
        S(10, 0) = "Shear"
        S(11, 0) = "M.cap"
        S(12, 0) = "V.cap"
        S(13, 0) = "M.check"
        S(14, 0) = "V.check"
        S(15, 0) = "Sec. wall"
        S(16, 0) = "Sec. wall"
        S(0, 1) = "No."
        S(1, 1) = "Name"
        S(2, 1) = "(" & MyI.UnitD & ")"
        S(3, 1) = "(" & MyI.UnitSxx & "/" & MyI.UnitL & ")"
        S(4, 1) = "(deg)"
        S(5, 1) = "name"
        S(6, 1) = "(" & MyI.UnitL & ")"
        S(7, 1) = "(" & MyI.UnitS & ")"
        S(8, 1) = "(" & MyI.UnitF & ")"
        S(9, 1) = "(" & MyI.UnitM & ")"
        S(10, 1) = "(" & MyI.UnitF & ")"
        S(11, 1) = "(" & MyI.UnitM & ")"
        S(12, 1) = "(" & MyI.UnitF & ")"
        S(13, 1) = " "
        S(14, 1) = " "
        S(15, 1) = "Ri" & " (" & MyI.UnitFy & ")"
        S(16, 1) = "Ro" & " (" & MyI.UnitFy & ")"

        For j = 0 To Wres.RES.LagM.GetUpperBound(0)
            jp2 = j + 2
            S(0, jp2) = CStr(j)
            If ST(j).BaseWallIsActive Then
                ' Unreinforced secondary piles show the concrete of the wall's concrete lagging
                ' section plus the two secant stresses.
                If MyW.WallType = 2 And MyW.UseReinforcement = False Then
                    S(1, jp2) = "secondary pile" 'type of lagging
                    S(2, jp2) = "N/A"               'thickness
                    S(3, jp2) = "N/A"                 'Sxx
                    S(4, jp2) = "N/A" 'archangle
                    S(5, jp2) = "Conc: " & P3.Concrete(P3.ConcreteLaggingSections(MyW.LagIndex_Conc).MySlab.ConcMatIndex).Name
                    S(15, jp2) = CStr(Wres.RES.Secant_StressRi(j))
                    S(16, jp2) = CStr(Wres.RES.Secant_StressRo(j))
                Else
                    Select Case MyW.LagType
                        Case 0 'timber
                            S(1, jp2) = P3.TimberLaggingSections(MyW.LagIndex_Timber).Name
                            S(2, jp2) = CStr(System.Math.Round(P3.TimberLaggingSections(MyW.LagIndex_Timber).Thick, 5))

                            S(3, jp2) = CStr(System.Math.Round(P3.TimberLaggingSections(MyW.LagIndex_Timber).Sxx, 5))

                            S(4, jp2) = "N/A"
                            S(5, jp2) = "Timber: " & P3.Timber(P3.TimberLaggingSections(MyW.LagIndex_Timber).TimberMat_Index).Name   'mat
                            S(15, jp2) = "N/A"
                            S(16, jp2) = "N/A"
                        Case 1 'conc
                            S(1, jp2) = P3.ConcreteLaggingSections(MyW.LagIndex_Conc).MySlab.Name
                            S(2, jp2) = CStr(System.Math.Round(P3.ConcreteLaggingSections(MyW.LagIndex_Conc).MySlab.H, 5))

                            S(3, jp2) = "N/A"

                            S(4, jp2) = CStr(P3.ConcreteLaggingSections(MyW.LagIndex_Conc).ArchAngle)
                            S(5, jp2) = "Conc: " & P3.Concrete(P3.ConcreteLaggingSections(MyW.LagIndex_Conc).MySlab.ConcMatIndex).Name  'mat
                            S(15, jp2) = "N/A"
                            S(16, jp2) = "N/A"
                        Case 2 'steel
                            S(1, jp2) = "Steel-plate"
                            S(2, jp2) = CStr(System.Math.Round(MyW.Lag_SteelT, 5))
                            S(3, jp2) = "-"
                            S(4, jp2) = "N/A"
                            S(5, jp2) = "Fy: " & CStr(System.Math.Round(MyW.Lag_SteelFy, P3.GeneralInfo.RoundF)) & P3.GeneralInfo.UnitFy   'mat
                            S(15, jp2) = "N/A"
                            S(16, jp2) = "N/A"
                    End Select
                End If
                S(6, jp2) = CStr(System.Math.Round(Wres.RES.LagSpan, 4))
                S(7, jp2) = CStr(System.Math.Round(Wres.RES.LagPressure(j), 4))
                S(8, jp2) = CStr(System.Math.Round(Wres.RES.LagP(j), 4))
                S(9, jp2) = CStr(System.Math.Round(Wres.RES.LagM(j), 4))
                S(10, jp2) = CStr(System.Math.Round(Wres.RES.LagV(j), 4))
                S(11, jp2) = CStr(System.Math.Round(Wres.RES.LagMcap(j), 4))
                S(12, jp2) = CStr(System.Math.Round(Wres.RES.LagVcap(j), 4))
                S(13, jp2) = CStr(System.Math.Round(Wres.RES.LagFSm(j), 3))
                S(14, jp2) = CStr(System.Math.Round(Wres.RES.LagFSv(j), 3))
            End If
        Next j
    End Sub
    ''' <summary>
    ''' Summary that merges the base wall with the wall elements whose WallIndex equals Windex. For
    ''' each stage, the column first shows the base wall's values when that wall is type 0 and
    ''' active. Then each active element with a type 0 wall property replaces the column if its
    ''' moment or shear ratio exceeds the value currently shown. For example, base ratios 0.6 and
    ''' 0.3 against element ratios 0.5 and 0.4 give the element, because 0.4 &gt; 0.3.
    ''' </summary>
    Public Sub Lagging_GenerateSummaryTable(ByRef MyW As Wall, ByRef S(,) As String, ByRef WEL As List(Of WallElement), ByRef Windex As Integer, ByRef OptionIncludeWallElementsB As Boolean, ByRef WSEC() As Wall, ByRef MyWres As WallResults, ByRef ST As List(Of Stage), ByRef P3 As Project3D_Deep)
        'Wsec contains the lagging information. WallSections()
        Dim j As Integer
        Dim JWE As Integer
        ' iup is -1 when there are no wall elements, which skips both element loops.
        Dim iup = WEL.Count - 1
        Dim MyRows As Integer = 16
        Dim WsecIndex As Integer
        Dim i As Integer

        ' Unreinforced secondary piles and type 5 walls always build the table. Other non-zero
        ' types build it only if some element on this wall is active at some stage with a WallType
        ' 0 property.
        Select Case MyW.WallType
            Case 2
                If Not MyW.UseReinforcement Then GoTo keepgoing
            Case 5
                GoTo keepgoing
        End Select
        If MyW.WallType > 0 Then
            'check if any wall elementts use timber lagging
            If iup >= 0 Then
                For JWE = 0 To iup
                    If WEL(JWE).WallIndex = Windex Then
                        ' Every stage entry of the element's IsActive array is checked, and one
                        ' active type 0 stage is enough.
                        For i = 0 To WEL(JWE).IsActive.GetUpperBound(0)
                            'check if the j'th element is active
                            If WEL(JWE).IsActive(i) Then
                                'yes, check if it uses timber lagging
                                If WSEC(WEL(JWE).WallProperty(i)).WallType = 0 Then
                                    GoTo keepgoing
                                End If
                            End If
                        Next i
                    End If
                Next JWE
            End If
            ReDim S(MyRows, 0)
            S(0, 0) = "Lagging Type"
            S(1, 0) = "Wall does not use lagging"
            For j = 2 To MyRows
                S(j, 0) = "N/A"
            Next j
            Exit Sub
        End If
keepgoing:

        ReDim S(MyRows, MyWres.RES.LagM.GetUpperBound(0))


        Dim Span As Double
        Dim pressure As Double
        Dim MyP As Double
        Dim M As Double
        Dim V As Double
        Dim Mc As Double
        Dim Vc As Double
        Dim FsM As Double
        Dim FsV As Double

        ' Each column starts as Not used and N/A with the running values at 0. This lets an
        ' element with any positive ratio fill a stage where the base wall shows nothing.
        For j = 0 To MyWres.RES.LagM.GetUpperBound(0)
            S(0, j) = "Stage " & j
            Span = 0
            pressure = 0
            MyP = 0
            M = 0
            V = 0
            Mc = 0
            Vc = 0
            FsM = 0
            FsV = 0
            S(1, j) = "Not used"
            S(2, j) = "N/A"
            S(3, j) = "N/A"
            S(4, j) = "N/A"
            S(5, j) = "N/A"
            S(6, j) = "N/A"
            S(7, j) = "N/A"
            S(8, j) = "N/A"
            S(9, j) = "N/A"
            S(10, j) = "N/A"
            S(11, j) = "N/A"
            S(12, j) = "N/A"
            S(13, j) = "N/A"
            S(14, j) = "N/A"
            S(15, j) = "N/A"
            S(16, j) = "N/A"
            If ST(j).BaseWallIsActive Then
                ' Base wall results are shown only for WallType 0. Otherwise the column keeps its
                ' defaults unless an element fills it.
                If MyW.WallType = 0 Then
                    Select Case MyW.WallType
                        Case 2
                            S(1, j) = "secondary pile" 'type of lagging
                            S(2, j) = "N/A"               'thickness
                            S(3, j) = "N/A"                 'Sxx
                            S(4, j) = "N/A"
                            S(5, j) = "Conc: " & P3.Concrete(P3.ConcreteLaggingSections(MyW.LagIndex_Conc).MySlab.ConcMatIndex).Name 'mat
                            S(15, j) = CStr(MyWres.RES.Secant_StressRi(j))
                            S(16, j) = CStr(MyWres.RES.Secant_StressRo(j))
                        Case Else
                            Select Case MyW.LagType 'cccc use wall section
                                Case 0    'timber
                                    S(1, j) = P3.TimberLaggingSections(MyW.LagIndex_Timber).Name
                                    S(2, j) = CStr(System.Math.Round(P3.TimberLaggingSections(MyW.LagIndex_Timber).Thick, 5))
                                    S(3, j) = CStr(System.Math.Round(P3.TimberLaggingSections(MyW.LagIndex_Timber).Sxx, 5))
                                    S(4, j) = "N/A"
                                    S(5, j) = "Timber: " & P3.Timber(P3.TimberLaggingSections(MyW.LagIndex_Timber).TimberMat_Index).Name   'mat
                                Case 1    'conc
                                    S(1, j) = P3.ConcreteLaggingSections(MyW.LagIndex_Conc).MySlab.Name
                                    S(2, j) = CStr(System.Math.Round(P3.ConcreteLaggingSections(MyW.LagIndex_Conc).MySlab.H, 5))
                                    S(3, j) = "N/A"
                                    S(4, j) = CStr(P3.ConcreteLaggingSections(MyW.LagIndex_Conc).ArchAngle)
                                    S(5, j) = "Conc: " & P3.Concrete(P3.ConcreteLaggingSections(MyW.LagIndex_Conc).MySlab.ConcMatIndex).Name  'mat
                                Case 2    ' Steel plate
                                    S(1, j) = "Steel-plate"
                                    S(2, j) = CStr(System.Math.Round(MyW.Lag_SteelT, 5))
                                    S(3, j) = "-"
                                    S(4, j) = "N/A"
                                    S(5, j) = "Fy: " & CStr(System.Math.Round(MyW.Lag_SteelFy, P3.GeneralInfo.RoundF)) & P3.GeneralInfo.UnitFy
                                    S(15, j) = "N/A"
                                    S(16, j) = "N/A"
                            End Select
                    End Select
                    ' These running values are what the element loop compares against, so they
                    ' must be loaded before it.
                    Span = MyWres.RES.LagSpan
                    pressure = MyWres.RES.LagPressure(j)
                    MyP = MyWres.RES.LagP(j)
                    M = MyWres.RES.LagM(j)
                    V = MyWres.RES.LagV(j)
                    Mc = MyWres.RES.LagMcap(j)
                    Vc = MyWres.RES.LagVcap(j)
                    FsM = MyWres.RES.LagFSm(j)
                    FsV = MyWres.RES.LagFSv(j)
                    S(6, j) = CStr(System.Math.Round(MyWres.RES.LagSpan, 4))
                    S(7, j) = CStr(System.Math.Round(MyWres.RES.LagPressure(j), 4))
                    S(8, j) = CStr(System.Math.Round(MyWres.RES.LagP(j), 4))
                    S(9, j) = CStr(System.Math.Round(MyWres.RES.LagM(j), 4))
                    S(10, j) = CStr(System.Math.Round(MyWres.RES.LagV(j), 4))
                    S(11, j) = CStr(System.Math.Round(MyWres.RES.LagMcap(j), 4))
                    S(12, j) = CStr(System.Math.Round(MyWres.RES.LagVcap(j), 4))
                    S(13, j) = CStr(System.Math.Round(MyWres.RES.LagFSm(j), 3))
                    S(14, j) = CStr(System.Math.Round(MyWres.RES.LagFSv(j), 3))
                End If
            End If
            'can have more than one wall element doing this.
            For JWE = 0 To iup
                'does this element reference this wall index
                If WEL(JWE).WallIndex = Windex And WEL(JWE).IsActive(j) Then
                    'yes, add in data
                    WsecIndex = WEL(JWE).WallProperty(j)
                    If WSEC(WsecIndex).WallType = 0 Then
                        If WEL(JWE).LagFSm(j) > FsM Or WEL(JWE).LagFSv(j) > FsV Then
                            S(0, j) = "Stage " & j & " element " & JWE & " " & WEL(JWE).Name
                            ' The branch follows the base wall's LagType, but names and sizes are
                            ' read from the element's own wall property WSEC(WsecIndex).
                            Select Case MyW.LagType 'cccc use wall section
                                Case 0    'timber
                                    S(1, j) = P3.TimberLaggingSections(WSEC(WsecIndex).LagIndex_Timber).Name
                                    S(2, j) = CStr(System.Math.Round(P3.TimberLaggingSections(WSEC(WsecIndex).LagIndex_Timber).Thick, 5))
                                    S(3, j) = CStr(System.Math.Round(P3.TimberLaggingSections(WSEC(WsecIndex).LagIndex_Timber).Sxx, 5))
                                    S(4, j) = "N/A"
                                    S(5, j) = "Timber: " & P3.Timber(P3.TimberLaggingSections(WSEC(WsecIndex).LagIndex_Timber).TimberMat_Index).Name   'mat
                                Case 1    'conc
                                    S(1, j) = P3.ConcreteLaggingSections(WSEC(WsecIndex).LagIndex_Conc).MySlab.Name
                                    S(2, j) = CStr(System.Math.Round(P3.ConcreteLaggingSections(WSEC(WsecIndex).LagIndex_Conc).MySlab.H, 5))
                                    S(3, j) = "N/A"
                                    S(4, j) = CStr(P3.ConcreteLaggingSections(WSEC(WsecIndex).LagIndex_Conc).ArchAngle)
                                    S(5, j) = "Conc: " & P3.Concrete(P3.ConcreteLaggingSections(WSEC(WsecIndex).LagIndex_Conc).MySlab.ConcMatIndex).Name  'mat
                            End Select
                            Span = WEL(JWE).LagSpan(j)
                            pressure = WEL(JWE).LagPressure(j)
                            MyP = WEL(JWE).LagP(j)
                            M = WEL(JWE).LagM(j)
                            V = WEL(JWE).LagV(j)
                            Mc = WEL(JWE).LagMcap(j)
                            Vc = WEL(JWE).LagVcap(j)
                            FsM = WEL(JWE).LagFSm(j)
                            FsV = WEL(JWE).LagFSv(j)
                            S(6, j) = CStr(System.Math.Round(Span, 4))
                            S(7, j) = CStr(System.Math.Round(pressure, 4))
                            S(8, j) = CStr(System.Math.Round(MyP, 4))
                            S(9, j) = CStr(System.Math.Round(M, 4))
                            S(10, j) = CStr(System.Math.Round(V, 4))
                            S(11, j) = CStr(System.Math.Round(Mc, 4))
                            S(12, j) = CStr(System.Math.Round(Vc, 4))
                            S(13, j) = CStr(System.Math.Round(FsM, 3))
                            S(14, j) = CStr(System.Math.Round(FsV, 3))
                        End If
                    End If
                End If
            Next JWE
        Next j

    End Sub

    ''' <summary>
    ''' Applies the thickness from OptimizeSteelPlateLaggingThicknessGen to MyW.Lag_SteelT. With
    ''' askToReplace, the user confirms in a Yes/No box; otherwise the value is applied directly. If
    ''' no listed thickness passes, only the interactive mode shows a warning, and the wall is left
    ''' unchanged either way.
    ''' </summary>
    Public Sub OptimizeSteelPlateLaggingThickness(ByRef MyW As Wall, ByRef MyI As ProjectInformation, ByRef askToReplace As Boolean, ByRef Wres As WallResults)
        ' ValFound starts False, and the generator only ever sets it True.
        Dim ValFound As Boolean
        Dim D1 As Double = OptimizeSteelPlateLaggingThicknessGen(MyW, MyI, ValFound, Wres)
        Dim AskRep As Boolean

        If ValFound Then
            If askToReplace Then
                If MsgBox("The recommended optimized steel plate lagging thickness is " & Math.Round(D1, MyI.RoundDX) & MyI.UnitD & vbCrLf & "Would you like to use this thickness?", MsgBoxStyle.YesNo, MyProgName & ":  Steel-plate lagging thickness") = MsgBoxResult.Yes Then
                    AskRep = True
                End If
            Else
                AskRep = True
            End If
            If AskRep Then
                MyW.Lag_SteelT = D1
            End If
        Else
            If askToReplace Then
                MsgBox("Optimal steel-plate lagging thickness not found. Please manually change lagging.", , MyProgName & ":  Warning")
            End If
        End If

    End Sub
    ''' <summary>
    ''' Returns the thinnest thickness from a fixed list whose moment and shear capacities cover the
    ''' demands. If none does, it returns the current Lag_SteelT and leaves ValFound untouched.
    ''' Demand is the largest stored LagM over all stages together with the LagV of that same stage,
    ''' not the largest shear overall. Capacities use the same 0.9 factors and 0.6 Fy shear strength
    ''' as Lagging_Design.
    ''' </summary>
    Private Function OptimizeSteelPlateLaggingThicknessGen(ByRef MyW As Wall, ByRef MyI As ProjectInformation, ByRef ValFound As Boolean, ByRef MyWres As WallResults) As Double
        OptimizeSteelPlateLaggingThicknessGen = MyW.Lag_SteelT
        ' Candidates for UnitSystem 1 or below, ascending in steps of 0.25.
        Dim ThickSolutionTrySizesL() As Double = New Double() {0.5, 0.75, 1.0, 1.25, 1.5, 1.75, 2.0}
        Dim MyMc As Double
        Dim MyVc As Double
        Dim Sxx As Double
        Dim FT As Double
        Dim i As Integer
        Dim MaxM As Double
        Dim MaxV As Double
        ' MaxM starts at 0, so if no stage has a positive moment, MaxM and MaxV stay 0 and the
        ' first candidate passes.
        For i = 0 To MyWres.RES.LagM.GetUpperBound(0)
            If MyWres.RES.LagM(i) > MaxM Then
                MaxM = MyWres.RES.LagM(i)
                MaxV = MyWres.RES.LagV(i)
            End If
        Next i
        If MyI.UnitSystem > 1 Then
            ' Other unit systems use 1.0 to 5.0 in steps of 0.5, converted from UnitConvert(10)
            ' into the project units and rounded to U4.rD places.
            ThickSolutionTrySizesL = New Double() {1.0, 1.5, 2.0, 2.5, 3.0, 3.5, 4.0, 4.5, 5.0}
            Dim U4 As UnitConversion = DetermineUnitConvertor(UnitConvert(10), UnitConvert(MyI.UnitSystem - 1))
            For i = 0 To ThickSolutionTrySizesL.GetUpperBound(0)
                ThickSolutionTrySizesL(i) *= U4.D
                ThickSolutionTrySizesL(i) = Math.Round(ThickSolutionTrySizesL(i), U4.rD)
            Next i
        End If
        Dim MyT As TimberLagging = New TimberLagging(" ", 2, 0)
        For i = 0 To ThickSolutionTrySizesL.GetUpperBound(0)
            FT = MyW.Lag_SteelFy
            MyT.Thick = ThickSolutionTrySizesL(i)
            Sxx = MyT.CalcSxx(MyI)
            MyT.Sxx = Sxx
            MyMc = MyT.MomentCapacity(MyT, FT, MyI)
            MyMc *= 0.9
            MyVc = MyT.ShearCap(MyT, FT * 0.6, MyI)
            MyVc *= 0.9
            ' The list is ascending, so the first pass is the thinnest. For example, if 0.5 fails
            ' and 0.75 passes, 0.75 is returned and larger sizes are never tried.
            If MyMc >= MaxM And MyVc >= MaxV Then
                ValFound = True
                OptimizeSteelPlateLaggingThicknessGen = ThickSolutionTrySizesL(i)
                Exit For
            End If
        Next i
    End Function
    ''' <summary>
    ''' Element version of Lagging_Design for stage MyN. The lagging type, section and strengths
    ''' come from the element's wall property WSEC(MyW.WallProperty(MyN)). Pressures come from the
    ''' base wall results Wres, limited to the element's Top and Bottom, and results go into the
    ''' element's own per-stage arrays. It returns early when that property is not WallType 0 or the
    ''' element is inactive at MyN. Unlike the base routine, concrete lagging gets no
    ''' reinforcement-limit check.
    ''' </summary>
    Public Sub Lagging_DesignWallElement(ByRef MyW As WallElement, ByRef WSEC() As Wall, ByRef MyWbase As Wall, ByRef MyN As Integer, ByRef ST As Stage, ByRef TS() As TimberLagging, ByRef CS() As ConcreteLagging, ByRef MyI As ProjectInformation, ByRef UseFSlagB As Boolean, ByRef FSlagUser As Double, ByRef Wres As WallResults, ByRef P3 As Project3D_Deep)

        '200
        'wsec is not needed because it is determined from mw.wallproperty(myn)
        'different call than lagging_oved
        'this sets up the section to use as a lagging element
        'so that procedure similar to lagging_aved is called
        'assumes a CXX has already been set up

        Dim WsecIndex As Integer
        Dim DR_Side As Integer
        Try

            WsecIndex = MyW.WallProperty(MyN)

            If Not WSEC(WsecIndex).WallType = 0 Then Exit Sub
            'cannot do this
            If Not MyW.IsActive(MyN) Then Exit Sub


            ' Pressure settings come from the base wall MyWbase, while span and arch angle come
            ' from the element's wall property.
            Lagging_FindMaxPressuresWallElement(MyW, MyWbase, MyN, ST, DR_Side, MyI, Wres)
            Lagging_FindDesignMomentShearWallElement(MyW, WSEC(WsecIndex), MyN, TS, CS, MyI, DR_Side, Wres)

            Dim MateriCa As Double
            Dim Lvolt As Boolean
            Dim FSlag As Double = 1
            Dim Mcap As Double
            Dim Vcap As Double
            Dim SXX As Double
            Dim FT As Double

            ' Same rule as the base routine: the factor applies only when enabled and different
            ' from 1.
            If Not FSlagUser = 1 And UseFSlagB Then
                FSlag = FSlagUser
                MyW.LagPressure(MyN) *= FSlag
                MyW.LagM(MyN) *= FSlag
                MyW.LagV(MyN) *= FSlag
                MyW.LagP(MyN) *= FSlag
            End If
            Select Case WSEC(WsecIndex).LagType
                Case 0
                    ' Same timber capacity steps as Lagging_Design, including writing Sxx back to
                    ' the shared section.
                    FT = P3.Timber(P3.TimberLaggingSections(WSEC(WsecIndex).LagIndex_Timber).TimberMat_Index).Ft(0)
                    SXX = P3.TimberLaggingSections(WSEC(WsecIndex).LagIndex_Timber).CalcSxx(MyI)
                    P3.TimberLaggingSections(WSEC(WsecIndex).LagIndex_Timber).Sxx = SXX
                    Mcap = P3.TimberLaggingSections(WSEC(WsecIndex).LagIndex_Timber).MomentCapacity(P3.TimberLaggingSections(WSEC(WsecIndex).LagIndex_Timber), FT, MyI)
                    Mcap = 0.85 * Mcap
                    Vcap = P3.TimberLaggingSections(WSEC(WsecIndex).LagIndex_Timber).ShearCap(P3.TimberLaggingSections(WSEC(WsecIndex).LagIndex_Timber), FT, MyI)
                    Vcap = 0.85 * Vcap

                Case 1
                    If DR_Side <= 0 Then
                        Lvolt = True 'ccc
                    Else
                        Lvolt = False
                    End If
                    MateriCa = ConcreteCodes(P3.DesignSections(0).ConcCodeIndex).Fb
                    VFrFvc_ACI318(0, P3.ConcreteLaggingSections(WSEC(WsecIndex).LagIndex_Conc).MySlab.Fc, 0.85, MyI.UnitSystem, MyI, True, False)
                    ' Dividing by this width turns slab capacities into per-width values, as in
                    ' Lagging_Design.
                    Dim SlabWidth As Double = P3.ConcreteLaggingSections(WSEC(WsecIndex).LagIndex_Conc).MySlab.Bf * MyI.ConvDX
                    Mcap = Mu_RectConc(P3.ConcreteLaggingSections(WSEC(WsecIndex).LagIndex_Conc).MySlab, 0, Lvolt, MyI.UnitSystem, MateriCa) / SlabWidth
                    Vcap = Vconc_Cap_Slab(P3.ConcreteLaggingSections(WSEC(WsecIndex).LagIndex_Conc).MySlab, 0, 2, 0, MyI) / SlabWidth
                Case 2
                    FT = WSEC(WsecIndex).Lag_SteelFy
                    Dim MyT As TimberLagging = New TimberLagging(" ", 0, 0)
                    MyT.Thick = WSEC(WsecIndex).Lag_SteelT
                    SXX = MyT.CalcSxx(MyI)
                    MyT.Sxx = SXX
                    Mcap = MyT.MomentCapacity(MyT, FT, MyI)
                    Mcap = 0.9 * Mcap
                    Vcap = MyT.ShearCap(MyT, FT * 0.6, MyI)
                    Vcap = 0.9 * Vcap

            End Select
            Try
                MyW.LagMcap(MyN) = Mcap
                MyW.LagVcap(MyN) = Vcap
                ' A non-positive capacity stores a ratio of 0 rather than dividing.
                If Mcap > 0 Then
                    MyW.LagFSm(MyN) = System.Math.Round(MyW.LagM(MyN) / Mcap, 3)
                Else
                    MyW.LagFSm(MyN) = 0
                End If
                If Vcap > 0 Then
                    MyW.LagFSv(MyN) = System.Math.Round(MyW.LagV(MyN) / Vcap, 3)
                Else
                    MyW.LagFSv(MyN) = 0
                End If
            Catch ex As Exception
            End Try

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Same pressure search as Lagging_FindMaxPressures over the base wall's nodes and results
    ''' MyWLres, but bounded by the element's own Top and Bottom instead of the wall's Top and Top
    ''' minus L. The pressure settings come from the base wall MyWL. In the California case, PS 0.6
    ''' and the cap apply to every lagging type, without the steel-plate exception made for base
    ''' walls.
    ''' </summary>
    Public Sub Lagging_FindMaxPressuresWallElement(ByRef MyW As WallElement, ByRef MyWL As Wall, ByRef MyN As Integer, ByRef ST As Stage, ByRef DR_Side As Integer, ByRef MyI As ProjectInformation, ByRef MyWLres As WallResults)
        'finds the pressure for members spanning between 2 horizontal supports
        'the sign is not important.
        Dim i As Integer

        Dim PL As Double
        Dim PS As Double   'surcharge pressure downward
        Dim DBscr As Double = 0.4
        Dim Lpressure As Double


        If MyI.UnitSystem > 1 Then
            DBscr *= UnitConvert(0).S / UnitConvert(MyI.UnitSystem - 1).S
        End If
        PS = 0.6
        Select Case MyWL.Lag_Settings.PressureType
            Case LaggingAnalysisSettings.PressureMethod_Full
                PS = 1.0
                DBscr = 1.0E+10
            Case LaggingAnalysisSettings.PressureMethod_User
                PS = MyWL.Lag_Settings.PressureFactor
                DBscr = MyWL.Lag_Settings.MaxPressure
            Case LaggingAnalysisSettings.PressureMethod_California
        End Select
        ' Cleared first so that equal ground surfaces leave a pressure of 0.
        MyW.LagPressure(MyN) = 0

        If ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y > ST.SurfaceR(0).Y Then
            DR_Side = -1
            PL = ST.SurfaceR(0).Y
        ElseIf ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y < ST.SurfaceR(0).Y Then
            DR_Side = 1

            PL = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y

        Else
            DR_Side = 0
            Exit Sub
        End If

        If DR_Side = -1 Then
            For i = 0 To MyWLres.Nd
                'f plate is below the excavated surface ignore it
                If MyWLres.RES.EL(i) < PL Then Exit For
                ' A node below the element's Bottom ends the scan, because nodes are taken from
                ' the top down.
                If MyWLres.RES.EL(i) < MyW.Bottom Then Exit For
                'f plate is above the surface? ignore it
                If MyWLres.RES.EL(i) > MyW.Top Then GoTo 1222
                'd active pressure from stopes
                '€ add in earthquake pressure
                ' € add in surcharge pressure downward
                'also add in Retaining Wall reactions downward

                Lpressure = System.Math.Max(((Math.Min(PS * MyWLres.SpLI(i).R(MyN), DBscr)) + (PS * MyWLres.EQI(i, MyN)) + (MyWLres.QpresI(i, MyN)) + MyWLres.WpresL(i, MyN) - MyWLres.WpresR(i, MyN)), Lpressure)
1222:
            Next i
        End If

        If DR_Side = 1 Then 'CHK
            'positive means retained is on the right side>

            For i = 0 To MyWLres.Nd
                'f plate is below the excavated surface ignore it
                If MyWLres.RES.EL(i) < PL Then Exit For
                If MyWLres.RES.EL(i) < MyW.Bottom Then Exit For
                'f plate is above the surface? ignore it
                If MyWLres.RES.EL(i) > MyW.Top Then GoTo 1224
                'd active pressure from stopes
                '€ substract in earthquake pressure
                ' € add in surcharge pressure
                'add in Retaining Wall reactions downward
                Lpressure = System.Math.Max((Math.Min(PS * MyWLres.SpRI(i).R(MyN), DBscr)) - (PS * MyWLres.EQI(i, MyN)) - (MyWLres.QpresI(i, MyN)) + MyWLres.WpresR(i, MyN) - MyWLres.WpresL(i, MyN), Lpressure)
1224:
            Next i
        End If

        'here is the raw pressure.
        Lpressure = Math.Abs(Lpressure)
        MyW.LagPressure(MyN) = Lpressure

    End Sub
    ''' <summary>
    ''' Element version of Lagging_FindDesignMomentShear with fixed simple-span coefficients: M =
    ''' pressure × span² / 8 and V = pressure × span / 2 × cos(angle), whatever the wall's
    ''' BendingType. Unlike the base routine, the span is stored per stage in MyWE.LagSpan(MyN). For
    ''' example, pressure 0.4 with span 6 and no arch gives M 1.8 and V 1.2.
    ''' </summary>
    Public Sub Lagging_FindDesignMomentShearWallElement(ByRef MyWE As WallElement, ByRef MyW As Wall, ByRef MyN As Integer, ByRef TS() As TimberLagging, ByRef CS() As ConcreteLagging, ByRef MyI As ProjectInformation, ByVal DR_Side As Integer, ByRef MyWres As WallResults)
        'determine the moment for that panel
        'as a cantilever beam

        Dim cantilever As Double
        Dim Vresults As Double
        Dim Presults As Double
        Dim Span As Double
        Dim ANGLEARCH As Double

        '200 not do this in SI

        Span = Lagging_FindClearSpan(MyW, TS(MyW.LagIndex_Timber), CS(MyW.LagIndex_Conc), MyI)
        MyWE.LagSpan(MyN) = Span
        ANGLEARCH = 0
        If MyW.LagType = 1 Then
            ANGLEARCH = CS(MyW.LagIndex_Conc).ArchAngle * Math.PI / 180
        End If
        cantilever = (MyWE.LagPressure(MyN) * Span ^ 2) / 8

        If ANGLEARCH <> 0 Then
            Presults = ((MyWE.LagPressure(MyN) * Span) / 2) * System.Math.Sin(ANGLEARCH)
            If DR_Side = 1 Then Presults = -Presults
        End If
        Vresults = ((MyWE.LagPressure(MyN) * Span) / 2) * Math.Cos(ANGLEARCH)

        MyWE.LagP(MyN) = Presults
        MyWE.LagM(MyN) = cantilever
        MyWE.LagV(MyN) = Vresults

    End Sub
    ''' <summary>
    ''' Compares the bottom-layer steel of slab SL with the FHWA minimum and maximum percentages,
    ''' and stores the current, minimum and maximum areas plus pass flags in C. The effective area
    ''' is Bf × (H − bottom cover C). For example, Bf 12, H 6 and C 2 give 48. A bottom Ast of 0.4
    ''' gives 0.833 percent, and a pmin of 0.253 gives a minimum area of 0.121.
    ''' </summary>
    Public Sub ConcreteLagging_CheckAsMinAsMax(ByRef C As ConcreteLagging_MinMaxReinforcement, ByRef SL As ConcreteSection, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation)

        C.IsApplicable = True

        Dim pmin As Double = FHWA_MinSteelPercent(SL.Fc, SL.Fy, MyI, MyXML)
        Dim pmax As Double = FHWA_MaxSteelPercent(SL.Fc, SL.Fy, MyI, MyXML)

        Dim Areaconc As Double = (SL.Bf) * (SL.H - SL.RSbot(0).C)
        Dim pcurrent As Double = SL.RSbot(0).Ast / Areaconc * 100

        C.AsCurrent = SL.RSbot(0).Ast
        ' pmin and pmax are percentages, so 0.01 turns them into fractions of the effective area.
        C.AsMin = pmin * 0.01 * Areaconc
        C.AsMax = pmax * 0.01 * Areaconc

        C.MeetsMaxReinf = True
        C.MeetsMinReinf = True

        ' Both flags start True and each is cleared only by its own bound, so a value exactly at a
        ' bound passes.
        If pcurrent < pmin Then C.MeetsMinReinf = False
        If pcurrent > pmax Then C.MeetsMaxReinf = False


    End Sub
    ''' <summary>
    ''' Minimum steel percentage 0.24 × sqrt(1000 Fc) / Fy, written with its formula into MyXLR. The
    ''' formula multiplies Fc by 1000 and the report labels show psi and ksi, so Fc and Fy are
    ''' expected in ksi once converted. For example, Fc 4 and Fy 60 give 0.24 × 63.25 / 60 ≈ 0.253
    ''' percent.
    ''' </summary>
    Public Function FHWA_MinSteelPercent(ByVal Fc As Double, ByVal Fy As Double, ByRef MyI As ProjectInformation, ByRef MyXLR As MyXML_Result) As Double
        'the equations in this routine are based on the paper
        'the excavationwall engineering sheetpile_21 paper
        'these are different from the HC paper (About the same pmin)
        MyXLR.Add_SimpleText("Examine minimum steel percentage on shotcrete facing according to FHWA.")
        ' For UnitSystem above 1, Fc and Fy are converted by UnitConvert(UnitSystem−1).fc over
        ' UnitConvert(0).fc. They are ByVal, so the caller's values stay unchanged.
        If MyI.UnitSystem > 1 Then
            Fc *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
            Fy *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
        End If
        Dim pmin As Double = 0.24 * Math.Sqrt(Fc * 1000.0) / Fy
        MyXLR.Add_TwoParametersTimesTwoParameterFractionExtended("p", "min%", "0.24", "", "", "", "    f", "c(psi)", "", "f", "y (ksi)", "", CStr(Math.Round(pmin, 4)), "%", 0.24, 0, Math.Round(Fc * 1000.0, 1), 1, 1, Math.Round(Fy, 2), 2)

        Return pmin
    End Function
    ''' <summary>
    ''' Maximum steel percentage 0.05 × 1000 Fc / Fy × 90 / (90 + Fy), using the same input
    ''' conversion as the minimum. For example, Fc 4 and Fy 60 give 0.05 × 4000 / 60 × 0.6 = 2.0
    ''' percent.
    ''' </summary>
    Public Function FHWA_MaxSteelPercent(ByVal Fc As Double, ByVal Fy As Double, ByRef MyI As ProjectInformation, ByRef MyXLR As MyXML_Result) As Double
        'the equations in this routine are based on the paper
        'the excavationwall engineering sheetpile_21 paper
        'these are different from the HC paper which uses the same

        MyXLR.Add_SimpleText("Examine maximum steel percentage on shotcrete facing according to FHWA.")
        If MyI.UnitSystem > 1 Then
            Fc *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
            Fy *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
        End If

        Dim pmax As Double = 0.05 * (Fc * 1000.0) / Fy * (90.0 / (90.0 + Fy))
        ' The coefficient shown in the report, 4.5 / (90 + Fy), is 0.05 × 90 / (90 + Fy) folded
        ' into one number.
        MyXLR.Add_TwoParametersTimesTwoParameterFractionExtended("p", "max%", "0.05 [90ksi/(90ksi + Fy)]", "", "", "", "    f", "c(psi)", "", "f", "y (ksi)", "", CStr(Math.Round(pmax, 4)), "%", Math.Round(4.5 / (90.0 + Fy), 4), 0, Math.Round(Fc * 1000.0, 1), 1, 1, Math.Round(Fy, 2), 0)

        Return pmax
    End Function
    ''' <summary>
    ''' Steel percentage of bar R at spacing S in a member of thickness H, computed as (Ast / S) /
    ''' (0.5 H) × 100. The reference area is half the thickness per unit length. For example, Ast
    ''' 0.2, S 12 and H 6 give 0.01667 / 3 × 100 ≈ 0.556 percent. Below pmin clears MeetsMin and
    ''' above pmax clears MeetsMax; a single call clears at most one. Both formula lines go into
    ''' MyXLR.
    ''' </summary>
    Public Function PercentSteel_H(ByRef H As Double, ByRef R As Rebar, ByRef S As Double, ByRef MyXLR As MyXML_Result, ByRef subscr As String, ByVal pmin As Double, ByVal pmax As Double, ByRef MeetsMin As Boolean, ByRef MeetsMax As Boolean, ByRef MyI As ProjectInformation) As Double
        'calculated the steel percentage and includes information in the XML formulation write up
        MeetsMax = True
        MeetsMin = True
        Dim Resultp As Double
        Dim AS_value As Double = R.Ast / S
        MyXLR.Add_TwoParameterFractionExtended("Reinforcement area " & R.Name & " A", "s." & subscr, R.Name, "", "", "space", subscr, "", CStr(System.Math.Round(AS_value, MyI.RoundA + 3)), MyI.UnitD & "2/" & MyI.UnitD, System.Math.Round(R.Ast, MyI.RoundA + 3), 1, 1, S)
        Resultp = (R.Ast / S) / (0.5 * H) * 100
        Dim Tstr As String = "good"
        If Resultp < pmin Then
            Tstr = "Not good smaller than pmin."
            MeetsMin = False
        ElseIf Resultp > pmax Then
            Tstr = "Not good greater than pmax."
            MeetsMax = False
        End If
        MyXLR.Add_FractionOneByTwoExtended("p", subscr, "A", "s." & subscr, "", "0.5", "", "", "H", "", "", CStr(Math.Round(Resultp, 4)), "% " & Tstr, System.Math.Round(R.Ast / S, MyI.RoundA + 3), 1, 1, 0.5, 1, Math.Round(H, MyI.RoundDX))
        Return Resultp
    End Function
    ''' <summary>
    ''' Same check with the waler bar area AwalerBars, taken per unit length, added to Ast / S
    ''' before dividing. For example, 0.01667 plus 0.01 over 3 gives about 0.889 percent. The area
    ''' and percentage lines plus the waler and total area lines all go into MyXLR.
    ''' </summary>
    Public Function PercentSteel_H(ByRef H As Double, ByRef R As Rebar, ByRef S As Double, ByRef MyXLR As MyXML_Result, ByRef subscr As String, ByVal pmin As Double, ByVal pmax As Double, ByRef MeetsMin As Boolean, ByRef MeetsMax As Boolean, ByRef AwalerBars As Double, ByRef MyI As ProjectInformation) As Double
        'calculated the steel percentage and includes information in the XML formulation write up
        MeetsMax = True
        MeetsMin = True
        Dim Resultp As Double
        Dim AS_value As Double = R.Ast / S
        MyXLR.Add_TwoParameterFractionExtended("Reinforcement area " & R.Name & " A", "s." & subscr, R.Name, "", "", "space", subscr, "", CStr(System.Math.Round(AS_value, MyI.RoundA + 2)), MyI.UnitD & "2/" & MyI.UnitD, System.Math.Round(R.Ast, MyI.RoundA), 1, 1, S)
        MyXLR.Add_SimpleEqual("Waler bar area A", "waler.bars", CStr(Math.Round(AwalerBars, MyI.RoundA)), MyI.UnitA & "/" & MyI.UnitD)
        MyXLR.Add_SimpleEqual("Total reinforcement area A", "s.+waler", CStr(Math.Round(((R.Ast) / S) + AwalerBars, MyI.RoundDX)), MyI.UnitA & "/" & MyI.UnitD)
        Resultp = ((R.Ast) / S + AwalerBars) / (0.5 * H) * 100
        Dim Tstr As String = "good"
        If Resultp < pmin Then
            Tstr = "Not good smaller than pmin."
            MeetsMin = False
        ElseIf Resultp > pmax Then
            Tstr = "Not good greater than pmax."
            MeetsMax = False
        End If
        MyXLR.Add_FractionOneByTwoExtended("p", subscr, "A", "s.+waler" & subscr, "", "0.5", "", "", "H", "", "", CStr(Math.Round(Resultp, 4)), "% " & Tstr, System.Math.Round(R.Ast / S + AwalerBars, MyI.RoundDX), 1, 1, 0.5, 1, Math.Round(H, MyI.RoundDX))
        Return Resultp
    End Function

    ''' <summary>
    ''' Timber lagging board section holding a name, thickness, material index and cached Sxx, Mcap
    ''' and Vcap. The capacity methods take the section as a parameter, so any instance can evaluate
    ''' a temporary section; the optimizers and the steel-plate design rely on this. Sxx stays 0
    ''' after construction until CalcSxx or SetProperties sets it, and MomentCapacity reads the
    ''' stored Sxx, so Sxx must be set first.
    ''' </summary>
    Public Class TimberLagging
        Public Name As String
        Public Thick As Double
        Public TimberMat_Index As Integer 'points to wood from a list

        Public Mcap As Double
        Public Vcap As Double
        Public Sxx As Double

        ''' <summary>
        ''' Copies all six fields into a new object. The constructor arguments are immediately
        ''' overwritten by the initializer.
        ''' </summary>
        Public Function Clone() As TimberLagging
            Return New TimberLagging("Lagging", 3, 0) With {.Name = Name, .Thick = Thick, .TimberMat_Index = TimberMat_Index, .Mcap = Mcap, .Vcap = Vcap, .Sxx = Sxx}
        End Function
        Public Sub New(ByVal MyName As String, ByVal T As Double, ByVal MAT_Index As Integer)
            Name = MyName
            Thick = T
            TimberMat_Index = MAT_Index

            Mcap = 0
            Vcap = 0
        End Sub
        ''' <summary>
        ''' Writes the upper bound as number (-1 for Nothing), then one TimberLagging element per
        ''' slot with its index as ID. ReadXMLarray expects this order.
        ''' </summary>
        Public Shared Sub WriteXMLarray(ByRef wn As Xml.XmlWriter, ByRef T() As TimberLagging, ByRef GENNAME As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", "array")

            Dim myUB As Integer = -1
            If T IsNot Nothing Then myUB = T.GetUpperBound(0)
            wn.WriteElementString("number", CStr(myUB))
            If myUB >= 0 Then
                Dim i As Integer
                For i = 0 To myUB
                    T(i).WriteToXML(wn, "TimberLagging", i)
                Next i
            End If

            wn.WriteEndElement()

        End Sub
        Public Sub WriteToXML(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            wn.WriteElementString("Name", Name)
            wn.WriteElementString("Thick", CStr(Thick))
            wn.WriteElementString("TimberMat_Index", CStr(TimberMat_Index))
            wn.WriteElementString("Mcap", CStr(Mcap))
            wn.WriteElementString("Vcap", CStr(Vcap))
            wn.WriteElementString("Sxx", CStr(Sxx))
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Rebuilds the array. The number element sizes it, then TimberLagging elements fill slots
        ''' in document order regardless of their ID attribute. A count of -1 leaves T as Nothing,
        ''' and the number element must come before the items for the slots to exist.
        ''' </summary>
        Public Shared Sub ReadXMLarray(ByRef wn As Xml.XmlNodeList, ByRef T() As TimberLagging)
            T = Nothing
            Dim MyUB As Integer
            Dim MyRead As Integer = -1

            For Each wnc As Xml.XmlNode In wn
                Select Case wnc.LocalName
                    Case "number"
                        MyUB = CInt(wnc.InnerText)
                        If MyUB >= 0 Then
                            ReDim T(MyUB)
                        End If
                    Case "TimberLagging"
                        MyRead += 1
                        T(MyRead) = New TimberLagging(" ", 0, 0)
                        T(MyRead).ReadXML(wnc.ChildNodes)
                End Select
            Next wnc
        End Sub
        ''' <summary>
        ''' Sets only the fields whose tags are present. Unknown tags are ignored, and missing ones
        ''' keep their current values.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each wnc As Xml.XmlNode In wn
                Select Case wnc.LocalName
                    Case "Name"
                        Name = wnc.InnerText
                    Case "Thick"
                        Thick = CDbl(wnc.InnerText)
                    Case "TimberMat_Index"
                        TimberMat_Index = CInt(wnc.InnerText)
                    Case "Mcap"
                        Mcap = CDbl(wnc.InnerText)
                    Case "Vcap"
                        Vcap = CDbl(wnc.InnerText)
                    Case "Sxx"
                        Sxx = CDbl(wnc.InnerText)
                End Select
            Next wnc
        End Sub
        ''' <summary>
        ''' Section modulus b × t² / 6 with width ConvLD. For example, Thick 3 and ConvLD 12 give
        ''' 18.
        ''' </summary>
        Public Function CalcSxx(ByRef MyI As ProjectInformation) As Double
            'returns sxx for timber pannels(inches): Sxx= Sxx/bf*(dwall*convdx)
            'returns sxx for timber pannels(m): Sxx= Sxx/bf
            Return (1.0 / 6.0) * MyI.ConvLD * Thick ^ 2
        End Function
        ''' <summary>
        ''' Capacity is T.Sxx × Ft times the ConvAE, ConvDX and ConvE unit factors. It uses T's
        ''' stored Sxx, not a fresh CalcSxx.
        ''' </summary>
        Public Function MomentCapacity(ByRef T As TimberLagging, ByRef Ft As Double, ByRef MyI As ProjectInformation) As Double
            'returns the capacity of a simply supported panel
            Return T.Sxx * Ft * MyI.ConvAE * MyI.ConvDX * MyI.ConvE
        End Function
        ''' <summary>
        ''' Shear capacity is width ConvLD × T.Thick × Fv × ConvFY. Callers pass Ft for timber and
        ''' 0.6 Fy for steel plates as Fv.
        ''' </summary>
        Public Function ShearCap(ByRef T As TimberLagging, ByRef Fv As Double, ByRef MyI As ProjectInformation) As Double
            'returns the capacity of a simply supported panel

            ShearCap = MyI.ConvLD * T.Thick * Fv * MyI.ConvFY
        End Function
        ''' <summary>
        ''' Fills the cached values from material MAT, using Ft(0) for moment and Fv for shear. Sxx
        ''' is set first so MomentCapacity sees the new value.
        ''' </summary>
        Public Sub SetProperties(ByRef MyI As ProjectInformation, ByRef MAT As StructuralMaterial)
            Sxx = CalcSxx(MyI)
            Mcap = MomentCapacity(Me, MAT.Ft(0), MyI)
            Vcap = ShearCap(Me, MAT.Fv, MyI)

        End Sub

        ''' <summary>
        ''' Converts the thickness and the per-length capacities. Sxx is not converted here.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByVal DoRound As Boolean)
            Thick *= U.Dx
            Mcap *= U.M / U.L
            Vcap *= U.F / U.L

            If DoRound Then
                Thick = Math.Round(Thick, U.rDx)
                Mcap = Math.Round(Mcap, U.rF)
                Vcap = Math.Round(Vcap, U.rF)
            End If
        End Sub

        ''' <summary>
        ''' One record line: Name, Thick and TimberMat_Index separated by DIVS and ended by CR-LF.
        ''' Mcap, Vcap and Sxx are not saved, so after FromString they keep whatever the object
        ''' already held (0 for the placeholders built by TimberLaggings_FromString).
        ''' </summary>
        Public Function ToString(ByVal DIVS As String) As String
            Dim Temp$ = Name & DIVS & Thick & DIVS & TimberMat_Index & vbCrLf

            Return Temp
        End Function

        ''' <summary>
        ''' Parses one record at n and advances n past it. Each DIVS counts as one character and the
        ''' line break as two, so DIVS is taken as a single character. Name is read up to the first
        ''' DIVS, so it is assumed to contain none.
        ''' </summary>
        Public Sub FromString(ByRef n As Integer, ByRef e As String, ByVal MyVER As Double, ByVal DIVS As String)
            Dim myOutput$
            Dim myIndex As Integer

            myIndex = e.IndexOf(DIVS, n)
            myOutput = e.Substring(n, myIndex - n)
            Name = myOutput
            n = n + myOutput.Length + 1

            myIndex = e.IndexOf(DIVS, n)
            myOutput = e.Substring(n, myIndex - n)
            Thick = CDbl(myOutput)
            n = n + myOutput.Length + 1

            myIndex = e.IndexOf(vbNewLine, n)
            myOutput = e.Substring(n, myIndex - n)
            TimberMat_Index = CInt(myOutput)
            n = n + myOutput.Length + 2
        End Sub


        ''' <summary>
        ''' Same parse, but the fields are written into T instead of this instance.
        ''' </summary>
        Public Sub FromString(ByRef n As Integer, ByRef e As String, ByVal MyVER As Double, ByVal DIVS As String, ByRef T As TimberLagging)
            Dim myOutput$
            Dim myIndex As Integer

            myIndex = e.IndexOf(DIVS, n)
            myOutput = e.Substring(n, myIndex - n)
            T.Name = myOutput
            n = n + myOutput.Length + 1

            myIndex = e.IndexOf(DIVS, n)
            myOutput = e.Substring(n, myIndex - n)
            T.Thick = CDbl(myOutput)
            n = n + myOutput.Length + 1

            myIndex = e.IndexOf(vbNewLine, n)
            myOutput = e.Substring(n, myIndex - n)
            T.TimberMat_Index = CInt(myOutput)
            n = n + myOutput.Length + 2
        End Sub


        ''' <summary>
        ''' Resizes this section for wall MyW. It takes the candidate from the wall overload of
        ''' OptimizeLaggingThickness and asks for confirmation when askToReplace is set. On
        ''' acceptance it updates Thick, Sxx and Name. Mcap and Vcap are not recomputed. When this
        ''' instance is the shared section from P3.TimberLaggingSections, every wall using it sees
        ''' the new thickness.
        ''' </summary>
        Public Sub OptimizeThickness(ByRef MyW As Wall, ByRef MyI As ProjectInformation, ByRef askToReplace As Boolean, ByRef Wres As WallResults, ByRef Timber() As StructuralMaterial, ByRef TimberLaggingSections() As TimberLagging)
            'start with 2 inch boards

            Dim ValFound As Boolean
            Dim D1 As Double = OptimizeLaggingThickness(MyW, MyI, ValFound, Wres, Timber, TimberLaggingSections)
            Dim AskRep As Boolean

            If ValFound Then
                If askToReplace Then
                    If MsgBox("The recommended optimized lagging thickness is " & CStr(Math.Round(D1, MyI.RoundDX)) & MyI.UnitD & vbCrLf & "Would you like to use this thickness?", MsgBoxStyle.YesNo, MyProgName & ":  Timber lagging thickness") = MsgBoxResult.Yes Then
                        AskRep = True
                    End If
                Else
                    AskRep = True
                End If
                If AskRep Then
                    Thick = D1
                    Sxx = CalcSxx(MyI)
                    Name = CStr(D1) & MyI.UnitD & " timber lagging"
                End If
            Else
                If askToReplace Then
                    MsgBox("Optimal timber lagging thickness not found. Please manually change lagging.", , MyProgName & ":  Warning")
                End If
            End If

        End Sub
        ''' <summary>
        ''' Returns the first of 2, 3, 4 and 5 whose capacity, after the 0.85 factor, covers the
        ''' largest stored LagM and the LagV of that same stage; for UnitSystem above 1 the
        ''' candidates are converted from unit set 0 and rounded. If none passes, the current Thick
        ''' is returned and ValFound is left as passed. Strength comes from the section that MyW
        ''' points at, which may differ from this instance. The local Sxx hides the field, so this
        ''' instance stays unchanged.
        ''' </summary>
        Public Function OptimizeLaggingThickness(ByRef MyW As Wall, ByRef MyI As ProjectInformation, ByRef ValFound As Boolean, ByRef Wres As WallResults, ByRef Timber() As StructuralMaterial, ByRef TimberLaggingSections() As TimberLagging) As Double
            'starts at 2 inch boards for imperial
            OptimizeLaggingThickness = Thick
            Dim ThickSolutionTrySizesL() As Double = New Double() {2.0, 3.0, 4.0, 5.0}
            Dim MyMc As Double
            Dim MyVc As Double
            Dim Sxx As Double
            Dim FT As Double
            Dim i As Integer
            Dim MaxM As Double
            Dim MaxV As Double
            For i = 0 To Wres.RES.LagM.GetUpperBound(0)
                If Wres.RES.LagM(i) > MaxM Then
                    MaxM = Wres.RES.LagM(i)
                    MaxV = Wres.RES.LagV(i)
                End If
            Next i
            If MyI.UnitSystem > 1 Then
                Dim U4 As UnitConversion = DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyI.UnitSystem - 1))
                For i = 0 To ThickSolutionTrySizesL.GetUpperBound(0)
                    ThickSolutionTrySizesL(i) *= U4.D
                    ThickSolutionTrySizesL(i) = Math.Round(ThickSolutionTrySizesL(i), U4.rD)
                Next i
            End If
            Dim MyT As TimberLagging = New TimberLagging(" ", 2, 0)
            For i = 0 To ThickSolutionTrySizesL.GetUpperBound(0)
                FT = Timber(TimberLaggingSections(MyW.LagIndex_Timber).TimberMat_Index).Ft(0)
                MyT.Thick = ThickSolutionTrySizesL(i)
                Sxx = MyT.CalcSxx(MyI)
                MyT.Sxx = Sxx
                MyMc = TimberLaggingSections(MyW.LagIndex_Timber).MomentCapacity(MyT, FT, MyI)
                MyMc *= 0.85
                MyVc = TimberLaggingSections(MyW.LagIndex_Timber).ShearCap(MyT, FT, MyI)
                MyVc *= 0.85
                ' The list is ascending, so the first pass is the thinnest. For example, if 2
                ' fails and 3 passes, 3 is returned.
                If MyMc >= MaxM And MyVc >= MaxV Then
                    ValFound = True
                    OptimizeLaggingThickness = ThickSolutionTrySizesL(i)
                    Exit For
                End If
            Next i
        End Function

        ''' <summary>
        ''' Same as the wall overload, but the candidate comes from this instance's own material,
        ''' which suits clones that are not in the shared list.
        ''' </summary>
        Public Sub OptimizeThickness(ByRef MyI As ProjectInformation, ByRef askToReplace As Boolean, ByRef Wres As WallResults, ByRef Timber() As StructuralMaterial)
            'start with 2 inch boards


            Dim ValFound As Boolean
            Dim D1 As Double = OptimizeLaggingThickness(MyI, ValFound, Wres, Timber)
            Dim AskRep As Boolean

            If ValFound Then
                If askToReplace Then
                    If MsgBox("The recommended optimized lagging thickness is " & CStr(Math.Round(D1, MyI.RoundDX)) & MyI.UnitD & vbCrLf & "Would you like to use this thickness?", MsgBoxStyle.YesNo, MyProgName & ":  Timber lagging thickness") = MsgBoxResult.Yes Then
                        AskRep = True
                    End If
                Else
                    AskRep = True
                End If
                If AskRep Then
                    Thick = D1
                    Sxx = CalcSxx(MyI)
                    Name = CStr(D1) & MyI.UnitD & " timber lagging"
                End If
            Else
                If askToReplace Then
                    MsgBox("Optimal timber lagging thickness not found. Please manually change lagging.", , MyProgName & ":  Warning")
                End If
            End If

        End Sub

        ''' <summary>
        ''' Same search as the wall overload, using Ft(0) of this instance's TimberMat_Index for
        ''' both moment and shear.
        ''' </summary>
        Public Function OptimizeLaggingThickness(ByRef MyI As ProjectInformation, ByRef ValFound As Boolean, ByRef Wres As WallResults, ByRef Timber() As StructuralMaterial) As Double
            'starts at 2 inch boards for imperial
            OptimizeLaggingThickness = Thick
            Dim ThickSolutionTrySizesL() As Double = New Double() {2.0, 3.0, 4.0, 5.0}
            Dim MyMc As Double
            Dim MyVc As Double
            Dim Sxx As Double
            Dim FT As Double
            Dim i As Integer
            Dim MaxM As Double
            Dim MaxV As Double
            For i = 0 To Wres.RES.LagM.GetUpperBound(0)
                If Wres.RES.LagM(i) > MaxM Then
                    MaxM = Wres.RES.LagM(i)
                    MaxV = Wres.RES.LagV(i)
                End If
            Next i
            If MyI.UnitSystem > 1 Then
                Dim U4 As UnitConversion = DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyI.UnitSystem - 1))
                For i = 0 To ThickSolutionTrySizesL.GetUpperBound(0)
                    ThickSolutionTrySizesL(i) *= U4.D
                    ThickSolutionTrySizesL(i) = Math.Round(ThickSolutionTrySizesL(i), U4.rD)
                Next i
            End If
            Dim MyT As TimberLagging = New TimberLagging(" ", 2, 0)
            For i = 0 To ThickSolutionTrySizesL.GetUpperBound(0)
                FT = Timber(TimberMat_Index).Ft(0)
                MyT.Thick = ThickSolutionTrySizesL(i)
                Sxx = MyT.CalcSxx(MyI)
                MyT.Sxx = Sxx
                MyMc = MomentCapacity(MyT, FT, MyI)
                MyMc *= 0.85
                MyVc = ShearCap(MyT, FT, MyI)
                MyVc *= 0.85
                If MyMc >= MaxM And MyVc >= MaxV Then
                    ValFound = True
                    OptimizeLaggingThickness = ThickSolutionTrySizesL(i)
                    Exit For
                End If
            Next i
        End Function
    End Class

    ''' <summary>
    ''' Concrete lagging panel: a ConcreteSection holding slab geometry, strength and reinforcement,
    ''' plus an arch angle in degrees. The design routines use the angle to split the support
    ''' reaction into shear and thrust.
    ''' </summary>
    Public Class ConcreteLagging
        Public MySlab As ConcreteSection
        Public ArchAngle As Double  '200 not do this in SI
        ''' <summary>
        ''' Writes the upper bound and then each slab that is not Nothing, with its index as ID.
        ''' ReadXMLarray fills slots in the order the elements appear.
        ''' </summary>
        Public Shared Sub WriteXMLarray(ByRef wn As Xml.XmlWriter, ByRef T() As ConcreteLagging, ByRef GENNAME As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", "array")

            Dim myUB As Integer = -1
            If T IsNot Nothing Then myUB = T.GetUpperBound(0)
            wn.WriteElementString("number", CStr(myUB))
            If myUB >= 0 Then
                Dim i As Integer
                For i = 0 To myUB
                    If T(i) IsNot Nothing Then T(i).WriteToXML(wn, "ConcreteLagging", i)
                Next i
            End If

            wn.WriteEndElement()

        End Sub
        Public Sub WriteToXML(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            wn.WriteElementString("ArchAngle", CStr(ArchAngle))
            If MySlab IsNot Nothing Then MySlab.WriteConcreteSectionToXML(wn, "0", "MySlab")
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Sizes the array from number, then fills slots in document order, each with a newly
        ''' constructed lagging whose slab is read in place. A count of -1 leaves T as Nothing.
        ''' </summary>
        Public Shared Sub ReadXMLarray(ByRef wn As Xml.XmlNodeList, ByRef T() As ConcreteLagging)
            T = Nothing
            Dim MyUB As Integer
            Dim MyRead As Integer = -1

            For Each wnc As Xml.XmlNode In wn
                Select Case wnc.LocalName
                    Case "number"
                        MyUB = CInt(wnc.InnerText)
                        If MyUB >= 0 Then
                            ReDim T(MyUB)
                        End If
                    Case "ConcreteLagging"
                        MyRead += 1
                        T(MyRead) = New ConcreteLagging(" ")
                        T(MyRead).ReadXML(wnc.ChildNodes)
                End Select
            Next wnc
        End Sub
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each wnc As Xml.XmlNode In wn
                Select Case wnc.LocalName
                    Case "ArchAngle"
                        ArchAngle = CDbl(wnc.InnerText)
                    Case "MySlab"
                        ' MySlab already exists from the constructor that ReadXMLarray calls, and
                        ' is filled in place.
                        MySlab.ReadConcreteSectionXML(wnc, 20.0)
                End Select
            Next wnc
        End Sub
        ''' <summary>
        ''' Starts with an empty single-layer slab, with reinforcement layers reset and both layer
        ''' counts 0. SetDefaultConcreteLagging fills in the geometry afterwards.
        ''' </summary>
        Public Sub New(ByVal MyName As String)
            MySlab = New ConcreteSection(0)
            MySlab = New ConcreteSection(0)
            MySlab.Name = MyName
            SlabResetReinforcementLayers(MySlab, 0, 0)
            MySlab.Type = 0
            MySlab.UseMultipleLayers = False
            MySlab.nLbot = 0
            MySlab.nLtop = 0
        End Sub
        ''' <summary>
        ''' Deep copy of C1 into C2. C2 is created if it is Nothing, and because it is ByRef the
        ''' caller's variable then refers to the new object. C2 always gets a new ConcreteSection,
        ''' filled by C1.MySlab.Copy.
        ''' </summary>
        Public Sub Copy(ByRef C1 As ConcreteLagging, ByRef C2 As ConcreteLagging)
            If C2 Is Nothing Then C2 = New ConcreteLagging("temp")
            C2.MySlab = New ConcreteSection(0)
            C1.MySlab.Copy(C2.MySlab)

            C2.ArchAngle = C1.ArchAngle
        End Sub

        Public Sub ModifyUnits(ByRef U As UnitConversion, ByVal DoRound As Boolean)
            MySlab.ModifyUnits(U, DoRound)
        End Sub

        ''' <summary>
        ''' Returns the slab text from SlabToString followed by ArchAngle and CR-LF, and FromString
        ''' reads them back in that order.
        ''' </summary>
        Public Function ToString(ByVal DIVS As String, ByRef MyVER As Double) As String
            Dim SlabString$
            SlabToString(SlabString, MySlab, DIVS, MyVER)
            Return SlabString & ArchAngle & vbCrLf
        End Function

        ''' <summary>
        ''' StringToSlab returns the position after the slab text. The arch angle is then read up to
        ''' the line break, and n moves two characters past it.
        ''' </summary>
        Public Sub FromString(ByRef n As Integer, ByRef e As String, ByVal MyVER As Double, ByVal DIVS As String, ByRef MyI As ProjectInformation)
            Dim myOutput$
            Dim myIndex As Integer
            n = StringToSlab(e, n, MySlab, DIVS, MyVER, MyI)

            myIndex = e.IndexOf(vbNewLine, n)
            myOutput = e.Substring(n, myIndex - n)
            ArchAngle = CDbl(myOutput)
            n = n + myOutput.Length + 2
        End Sub

        ''' <summary>
        ''' Same parse, but the values go into C instead of this instance.
        ''' </summary>
        Public Sub FromString(ByRef n As Integer, ByRef e As String, ByVal MyVER As Double, ByVal DIVS As String, ByRef C As ConcreteLagging, ByRef MyI As ProjectInformation)
            Dim myOutput$
            Dim myIndex As Integer
            n = StringToSlab(e, n, C.MySlab, DIVS, MyVER, MyI)

            myIndex = e.IndexOf(vbNewLine, n)
            myOutput = e.Substring(n, myIndex - n)
            C.ArchAngle = CDbl(myOutput)
            n = n + myOutput.Length + 2
        End Sub

    End Class

    ''' <summary>
    ''' Per-wall choices for the lagging analysis. The pressure method, factor and cap are read by
    ''' the pressure search, and the bending method with its moment and shear coefficients by
    ''' Lagging_FindDesignMomentShear. The User values take effect only when the matching method is
    ''' set to User.
    ''' </summary>
    Public Class LaggingAnalysisSettings
        Public PressureType As Integer 'ccc
        Public BendingType As Integer
        Public BendingFactor As Double '0.125
        Public ShearFactor As Double '0.5
        Public PressureFactor As Double '0.6
        Public MaxPressure As Double
        Public Const PressureMethod_California As Integer = 0
        Public Const PressureMethod_Full As Integer = 1
        Public Const PressureMethod_User As Integer = 2
        Public Const BendingMethod_SimpleSpan As Integer = 0
        Public Const BendingMethod_50PercentAtCenter As Integer = 1
        Public Const BendingMethod_User As Integer = 2
        ''' <summary>
        ''' Defaults match the built-in California and simple-span values: factor 0.6, cap 0.4,
        ''' moment coefficient 1/8 and shear coefficient 1/2.
        ''' </summary>
        Public Sub New()
            PressureType = LaggingAnalysisSettings.PressureMethod_California
            BendingType = LaggingAnalysisSettings.BendingMethod_SimpleSpan
            BendingFactor = 0.125
            ShearFactor = 0.5
            PressureFactor = 0.6
            MaxPressure = 0.4
        End Sub
        ''' <summary>
        ''' Writes six values separated by D: pressure type, bending type, bending factor, shear
        ''' factor, pressure factor and max pressure, then CR-LF. FromString must read them in this
        ''' same order.
        ''' </summary>
        Public Function ToString(ByVal D As String) As String
            Dim outt As String
            outt += CStr(PressureType) & D
            outt += CStr(BendingType) & D
            outt += CStr(BendingFactor) & D
            outt += CStr(ShearFactor) & D
            outt += CStr(PressureFactor) & D

            outt += CStr(MaxPressure) & vbCrLf

            Return outt
        End Function
        ''' <summary>
        ''' Reads the six values from position n in the order ToString writes them. The last value
        ''' is taken up to the CR of the line break.
        ''' </summary>
        Public Sub FromString(ByRef e As String, ByRef D As String, ByRef n As Integer, ByRef MyVER As Double)
            PressureType = GetTextToCharNew(e, n, D)
            BendingType = GetTextToCharNew(e, n, D)
            BendingFactor = GetTextToCharNew(e, n, D)
            ShearFactor = GetTextToCharNew(e, n, D)
            PressureFactor = GetTextToCharNew(e, n, D)
            MaxPressure = GetTextToCharNew(e, n, ControlChars.Cr)
        End Sub
        ''' <summary>
        ''' Replaces L2 with a new object, so the caller's variable no longer refers to any previous
        ''' settings object.
        ''' </summary>
        Public Sub CopyTo(ByRef L2 As LaggingAnalysisSettings)
            L2 = New LaggingAnalysisSettings
            L2.PressureType = PressureType
            L2.BendingType = BendingType
            L2.BendingFactor = BendingFactor
            L2.ShearFactor = ShearFactor
            L2.MaxPressure = MaxPressure
            L2.PressureFactor = PressureFactor
        End Sub
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("PressureType", CStr(PressureType))
            w.WriteElementString("BendingType", CStr(BendingType))
            w.WriteElementString("BendingFactor", CStr(BendingFactor))
            w.WriteElementString("ShearFactor", CStr(ShearFactor))
            w.WriteElementString("MaxPressure", CStr(MaxPressure))
            w.WriteElementString("PressureFactor", CStr(PressureFactor))
            w.WriteEndElement()

        End Sub
        Public Sub ReadXML(ByRef wn As Xml.XmlNode)
            For Each wnc As Xml.XmlNode In wn.ChildNodes
                Select Case wnc.LocalName
                    Case "PressureType"
                        PressureType = CInt(wnc.InnerText)
                    Case "BendingType"
                        BendingType = CInt(wnc.InnerText)
                    Case "BendingFactor"
                        BendingFactor = CDbl(wnc.InnerText)
                    Case "ShearFactor"
                        ShearFactor = CDbl(wnc.InnerText)
                    Case "MaxPressure"
                        MaxPressure = CDbl(wnc.InnerText)
                    Case "PressureFactor"
                        PressureFactor = CDbl(wnc.InnerText)

                End Select
            Next
        End Sub
        ''' <summary>
        ''' Only MaxPressure is converted and, on request, rounded to U.rS places. The method types
        ''' and factors are left as they are.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            MaxPressure *= U.S
            If DoRound Then
                MaxPressure = Math.Round(MaxPressure, U.rS)
            End If
        End Sub
    End Class
End Module

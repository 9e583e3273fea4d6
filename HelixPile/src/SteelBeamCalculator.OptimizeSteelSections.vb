' Sizes a steel member by building a set of candidate sections and checking all of them under the
' same load and beam-check settings in one Analyze_SteelBeamsMultiple call. The caller then gets
' back one section chosen from those that pass. Optimize_Steel_Pipe builds circular hollow
' sections from ranges of diameter and wall thickness and computes their properties itself.
' Optimize_Steel_Beam loads named shapes from the member database and prunes them first. Both keep
' parallel arrays indexed by candidate number: the SteelBeam, its own BeamLoad and Beam_Check
' copies, and its name, weight and depth. A candidate passes when its StressCheck lies in (0, 1],
' and the chosen one is written back into the ByRef MyS and MyB.
Option Strict Off
Option Explicit On

Imports System.Numerics
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Partial Module MOD_SteelBeamCalculator

    Partial Public Class SteelBeamCalculator
        ''' <summary>
        ''' Returns True only when some candidate passed and the user picked one in the dialog;
        ''' otherwise MyS and MyB are left as they were. With KeepSameRadius the diameter stays at
        ''' MyS.D and only the thickness varies from Tmin to Tmax. Otherwise every diameter from
        ''' Dmin to Dmax in steps of DR is paired with every thickness. A DT of zero is replaced by
        ''' a unit-dependent default before any loop runs.
        ''' </summary>
        Public Function Optimize_Steel_Pipe(ByRef MyS As SteelBeam, ByRef MyL As BeamLoad, ByRef MyB As Beam_Check, ByRef MyResult As String, ByRef MyC As Steel_Code, ByVal KeepSameRadius As Boolean, ByVal KeepWithinLimits As Boolean, ByVal Dmax As Double, ByVal Dmin As Double, ByVal DR As Double, ByVal Tmin As Double, ByVal Tmax As Double, ByVal DT As Double, ByRef MyU As Integer, ByRef MyI As ProjectInformation, ByRef SteelMatIndex As Integer, ByRef FS_DL As Double, tempDir As String, JobName As String, ByRef Steel() As StructuralMaterial) As Boolean
            Dim SectionName() As String
            Dim SectionD(), SectionTF(), SectionR() As Double
            Dim SectionU() As Boolean
            Dim SectionW() As Double
            Dim SectionL() As BeamLoad
            Dim DD, Tt As Double
            ' Convert weight of stell to defined units
            Dim FksiToMT As Double = 3.4027777777777777
            Dim U0 As New UnitConversion
            If MyU >= 2 Then
                FksiToMT = 222.46
                FksiToMT /= 0.028316846592000004
                FksiToMT /= MyI.ConvLD ^ 2
                FksiToMT *= 0.00980665 * ModMain.UnitConvert(1).W / ModMain.UnitConvert(MyI.UnitSystem - 1).W
            End If

            Dim mystr As String
            Dim OptOK As Boolean = False
            ' U0 stays a default UnitConversion when MyU is 1; it is only read at the DT default
            ' below when MyU exceeds 2, by which point this line has set it.
            If MyU >= 2 Then U0 = DetermineUnitConvertor(ModMain.UnitConvert(0), ModMain.UnitConvert(MyU - 1))

            ' Starts at -1 so that after counting it is the upper bound, not the count, of each
            ' candidate array.
            Dim MaxIndex As Integer = 0 - 1
            Dim SizesFound As Integer
            ' Default thickness step is 0.125 when MyU is 1, 0.25 when MyU is 2, and 0.25 scaled
            ' by U0.Dx when MyU is above 2.
            If DT = 0 Then  'default steel plate increments
                If MyU = 1 Then
                    DT = 0.5 / 4
                Else
                    DT = 0.25
                    If MyU > 2 Then DT = DT * U0.Dx
                End If
            End If

            'size up the arrays
            If Not KeepSameRadius Then
                ' This counting pass must use the same For bounds and steps as the filling pass
                ' below, because the arrays are sized from it. For example, Dmin 10, Dmax 12, DR
                ' 1, Tmin 0.25, Tmax 0.5 and DT 0.125 count 3 diameters by 3 thicknesses, leaving
                ' MaxIndex at 8.
                For DD = Dmin To Dmax Step DR
                    For Tt = Tmin To Tmax Step DT
                        MaxIndex = MaxIndex + 1
                    Next
                Next
            Else
                ' Only thicknesses vary here, so MaxIndex ends at the number of thickness steps
                ' minus one.
                For Tt = Tmin To Tmax Step DT
                    MaxIndex = MaxIndex + 1
                Next
            End If

            ' All candidate arrays share the index SizesFound; each slot describes one diameter
            ' and thickness pair.
            Dim SectionsToEvaluate(MaxIndex) As SteelBeam
            Dim MyCheck(MaxIndex) As Beam_Check
            Dim MyMts1(MaxIndex) As Integer
            Dim MySectionIndex(MaxIndex) As Integer
            Dim MySectionNames(MaxIndex) As String

            ' ReDim Preserve on arrays not yet allocated simply creates them at MaxIndex.
            ' SectionName, SectionW, SectionD and SectionTF are read back later to rebuild and
            ' label the chosen index.
            ReDim Preserve SectionName(MaxIndex), SectionD(MaxIndex), SectionTF(MaxIndex), SectionR(MaxIndex), SectionU(MaxIndex), SectionW(MaxIndex), SectionL(MaxIndex)

            If Not KeepSameRadius Then

                ' SizesFound is raised before each use, so the nested loops fill indices 0 through
                ' MaxIndex in diameter-major order. In the example above, index 4 is diameter 11
                ' with thickness 0.375.
                SizesFound = -1
                For DD = Dmin To Dmax Step DR

                    For Tt = Tmin To Tmax Step DT

                        SizesFound = SizesFound + 1

                        ' Every candidate uses the same material, SteelMatIndex, and
                        ' MySectionIndex passes it to the analysis once per candidate.
                        MySectionIndex(SizesFound) = SteelMatIndex
                        MyMts1(SizesFound) = SizesFound
                        MySectionNames(SizesFound) = SizesFound + 1
                        With SectionsToEvaluate(SizesFound)
                            .Type = 1
                            .tP = Tt
                            .D = DD
                            ' Pipe properties are symmetric, so each y-axis value copies its
                            ' x-axis value. In this branch the helpers receive the RoundSX, RoundA
                            ' and RoundIX settings.
                            .Sxx = PipeSxx(DD, Tt, MyI.RoundSX)
                            .Syy = .Sxx
                            .Zxx = PipeZ(DD, Tt, MyI.RoundSX)
                            .Zyy = .Zxx
                            .A = PipeA(DD, Tt, MyI.RoundA)
                            .J = PipeJ(DD, Tt, MyI.RoundIX)
                            .Ixx = PipeI(DD, Tt, MyI.RoundIX)
                            .Iyy = .Ixx
                            ' The radius of gyration is sqrt(Ixx / A) and is shared by rX, rY and
                            ' rT; for example, Ixx 100 and A 4 give 5.
                            .rX = Math.Sqrt(.Ixx / .A)
                            .rY = .rX
                            .rT = .rX
                            ' Weight per length, used both for the self-weight moments and as the
                            ' value that picks the lightest passing section.
                            .W = .A * FksiToMT
                        End With

                        ' Each candidate gets its own copy of the applied forces, so the
                        ' self-weight moments written into MxDL and MyDL stay specific to that
                        ' section.
                        SectionL(SizesFound).Mx = MyL.Mx
                        SectionL(SizesFound).Myy = MyL.Myy
                        SectionL(SizesFound).P = MyL.P
                        SectionL(SizesFound).Vx = MyL.Vx
                        SectionL(SizesFound).Vy = MyL.Vy
                        SectionL(SizesFound).P = MyL.P

                        ' Lengths, effective-length factors, code, angle settings and moment
                        ' coefficients are copied from MyB so that every candidate is checked
                        ' under the same conditions. StressCheck is left for the analysis to fill.
                        MyCheck(SizesFound).Ltotal = MyB.Ltotal
                        MyCheck(SizesFound).Ly = MyB.Ly
                        MyCheck(SizesFound).Lx = MyB.Lx
                        MyCheck(SizesFound).Lb = MyB.Lb
                        MyCheck(SizesFound).Kx = MyB.Kx
                        MyCheck(SizesFound).Ky = MyB.Ky
                        MyCheck(SizesFound).IncludeWeight = MyB.IncludeWeight
                        MyCheck(SizesFound).SteelCode = MyB.SteelCode
                        MyCheck(SizesFound).SteelIndex = MyB.SteelIndex
                        MyCheck(SizesFound).UseAngleA = MyB.UseAngleA
                        MyCheck(SizesFound).AnA = MyB.AnA
                        MyCheck(SizesFound).AnB = MyB.AnB
                        MyCheck(SizesFound).Cb = MyB.Cb
                        MyCheck(SizesFound).CmX = MyB.CmX
                        MyCheck(SizesFound).CmY = MyB.CmY
                        ' When self weight is included, W is converted by ConvWLtoF and multiplied
                        ' by the dead-load factor FS_DL. DL_Moments then writes the resulting
                        ' moments into this candidate's MxDL and MyDL.
                        If MyB.IncludeWeight Then DL_Moments(MyCheck(SizesFound), SectionsToEvaluate(SizesFound).W * MyI.ConvWLtoF * FS_DL, SectionL(SizesFound).MxDL, SectionL(SizesFound).MyDL)
                        Try
                            ' DES and Name get the one-based candidate number, while SectionName
                            ' gets the readable label. Diameter 10.75 with thickness 0.375 gives
                            ' PP10.75x0.375. In a metric project both values are multiplied by
                            ' ten, so 27.3 by 0.95 gives PM273x9.5.
                            SectionsToEvaluate(SizesFound).DES = SizesFound + 1
                            SectionsToEvaluate(SizesFound).Name = SizesFound + 1
                            SectionName(SizesFound) = "PP" & Math.Round(DD, 3) & "x" & Math.Round(Tt, 3)
                            If (MyI.UnitSystem >= 2) Then SectionName(SizesFound) = "PM" & Math.Round(DD * 10, 3) & "x" & Math.Round(Tt * 10, 3)
                            ' These parallel copies of weight, diameter and thickness are what the
                            ' selection step reads to rebuild the chosen section.
                            SectionW(SizesFound) = SectionsToEvaluate(SizesFound).W
                            SectionD(SizesFound) = SectionsToEvaluate(SizesFound).D
                            SectionTF(SizesFound) = SectionsToEvaluate(SizesFound).tP
                        Catch ex As Exception

                        End Try
                    Next
                Next

            Else
                SizesFound = -1
                ' The diameter is fixed at the current section's D, and every property helper in
                ' this branch receives MyI.RoundDX.
                DD = MyS.D
                For Tt = Tmin To Tmax Step DT

                    SizesFound = SizesFound + 1

                    MySectionIndex(SizesFound) = SteelMatIndex
                    MyMts1(SizesFound) = SizesFound
                    MySectionNames(SizesFound) = SizesFound + 1
                    With SectionsToEvaluate(SizesFound)
                        .Type = 1
                        .tP = Tt
                        .D = DD
                        .Sxx = PipeSxx(DD, Tt, MyI.RoundDX)
                        .Syy = .Sxx
                        .Zxx = PipeZ(DD, Tt, MyI.RoundDX)
                        .Zyy = .Zxx
                        .A = PipeA(DD, Tt, MyI.RoundDX)
                        .J = PipeJ(DD, Tt, MyI.RoundDX)
                        .Ixx = PipeI(DD, Tt, MyI.RoundDX)
                        .Iyy = .Ixx
                        .rX = Math.Sqrt(.Ixx / .A)
                        .rY = .rX
                        .rT = .rX
                        .W = .A * FksiToMT
                    End With

                    SectionL(SizesFound).Mx = MyL.Mx
                    SectionL(SizesFound).Myy = MyL.Myy
                    SectionL(SizesFound).P = MyL.P
                    SectionL(SizesFound).Vx = MyL.Vx
                    SectionL(SizesFound).Vy = MyL.Vy
                    SectionL(SizesFound).P = MyL.P

                    MyCheck(SizesFound).Ltotal = MyB.Ltotal
                    MyCheck(SizesFound).Ly = MyB.Ly
                    MyCheck(SizesFound).Lx = MyB.Lx
                    MyCheck(SizesFound).Lb = MyB.Lb
                    MyCheck(SizesFound).Kx = MyB.Kx
                    MyCheck(SizesFound).Ky = MyB.Ky
                    MyCheck(SizesFound).IncludeWeight = MyB.IncludeWeight
                    MyCheck(SizesFound).SteelCode = MyB.SteelCode
                    MyCheck(SizesFound).SteelIndex = MyB.SteelIndex
                    MyCheck(SizesFound).UseAngleA = MyB.UseAngleA
                    MyCheck(SizesFound).AnA = MyB.AnA
                    MyCheck(SizesFound).AnB = MyB.AnB
                    MyCheck(SizesFound).Cb = MyB.Cb
                    MyCheck(SizesFound).CmX = MyB.CmX
                    MyCheck(SizesFound).CmY = MyB.CmY
                    ' Here the self weight comes from the candidate section.
                    If MyB.IncludeWeight Then DL_Moments(MyCheck(SizesFound), SectionsToEvaluate(SizesFound).W * MyI.ConvWLtoF * FS_DL, SectionL(SizesFound).MxDL, SectionL(SizesFound).MyDL)
                    Try
                        SectionsToEvaluate(SizesFound).DES = SizesFound + 1
                        SectionsToEvaluate(SizesFound).Name = SizesFound + 1
                        SectionName(SizesFound) = "PP" & Math.Round(DD, 3) & "x" & Math.Round(Tt, 3)
                        If (MyI.UnitSystem >= 2) Then SectionName(SizesFound) = "PM" & Math.Round(DD * 10, 3) & "x" & Math.Round(Tt * 10, 3)
                        SectionW(SizesFound) = SectionsToEvaluate(SizesFound).W
                        SectionD(SizesFound) = SectionsToEvaluate(SizesFound).D
                        SectionTF(SizesFound) = SectionsToEvaluate(SizesFound).tP
                    Catch ex As Exception

                    End Try
                Next

            End If

            Dim MyResults() As MyXML_Result

            ' All candidates go to the analysis in one call, together with their loads and checks.
            ' The filter below relies on this call having filled StressCheck in each MyCheck
            ' entry.
            Analyze_SteelBeamsMultiple(SectionsToEvaluate, SectionL, MyCheck, Nothing, MyC, MyI.UnitSystem, MySectionIndex, False, Nothing, MyResults, Steel, MyI)

            Dim ValidWbeams() As Integer
            Dim MySpacing() As Double
            Dim MyNames() As String
            Dim MinWBeamIndex As Integer = -1
            Dim iFilteredBeams As Integer = -1
            Dim BestFitLessThanOne As Double = 0.0000000001
            Dim MaxStressCheckValue As Double = 1.0
            ' Start value for the running minimum weight; the first passing candidate with a lower
            ' weight replaces it.
            BestFitLessThanOne = 10000000000.0
            For A = 0 To MyCheck.GetUpperBound(0) 'v create a new list with just the valid sections to the user sorted by steel weight
                ' A candidate passes only when 0 < StressCheck <= 1. A ratio of 1.0 passes, while
                ' 1.001 fails, and so does a zero or negative ratio.
                If MyCheck(A).StressCheck <= MaxStressCheckValue And MyCheck(A).StressCheck > 0 Then
                    iFilteredBeams = iFilteredBeams + 1
                    ' ValidWbeams maps each passing entry back to its candidate index, MySpacing
                    ' carries its area, and MyNames carries its label with the rounded stress
                    ' ratio. The three arrays grow together and must stay the same length.
                    ReDim Preserve ValidWbeams(iFilteredBeams), MySpacing(iFilteredBeams), MyNames(iFilteredBeams)
                    ValidWbeams(iFilteredBeams) = A
                    MySpacing(iFilteredBeams) = SectionsToEvaluate(A).A
                    MyNames(iFilteredBeams) = SectionName(A) & ", Stress check= " & Math.Round(MyCheck(A).StressCheck, 3)

                    Try
                        ' Tracks the lightest passing candidate, and the <= lets a later candidate
                        ' of equal weight replace an earlier one. Here it mainly signals that at
                        ' least one candidate passed, since the dialog choice replaces it.
                        If SectionW(A) <= BestFitLessThanOne Then
                            BestFitLessThanOne = SectionW(A)
                            MinWBeamIndex = A
                        End If
                    Catch ex As Exception

                    End Try
                End If
            Next

            If (MinWBeamIndex >= 0) Then

                Dim MinSpaceing2() As String

                ' SortListRedesignList takes the three parallel lists and fills MinSpaceing2,
                ' which the dialog shows together with ValidWbeams and MySpacing.
                SortListRedesignList(MySpacing, ValidWbeams, MyNames, 10, MyI, MinSpaceing2, False)
                Beep()
                Dim frmS As New FRM_OptimizeSlabsSelect(ValidWbeams, MySpacing, MinSpaceing2)
                ' MyVAL is used as a position in ValidWbeams. A dismissed dialog gives -1, and
                ' no section is taken.
                MinWBeamIndex = If(frmS.MyVAL >= 0, ValidWbeams(frmS.MyVAL), -1)

                If (MinWBeamIndex >= 0) Then

                    ' The chosen pipe's properties are recomputed from its stored diameter and
                    ' thickness, all with MyI.RoundDX, and its weight is recomputed from the new
                    ' area.
                    Tt = SectionTF(MinWBeamIndex)
                    DD = SectionD(MinWBeamIndex)
                    SectionsToEvaluate(MinWBeamIndex).tP = Tt
                    SectionsToEvaluate(MinWBeamIndex).D = DD
                    ' DES switches from the candidate number to the readable label, which then
                    ' becomes the Section, DES and Name of the returned MyS.
                    SectionsToEvaluate(MinWBeamIndex).DES = SectionName(MinWBeamIndex)
                    SectionsToEvaluate(MinWBeamIndex).Sxx = PipeSxx(DD, Tt, MyI.RoundDX)
                    SectionsToEvaluate(MinWBeamIndex).Syy = SectionsToEvaluate(MinWBeamIndex).Sxx
                    SectionsToEvaluate(MinWBeamIndex).Zxx = PipeZ(DD, Tt, MyI.RoundDX)
                    SectionsToEvaluate(MinWBeamIndex).Zyy = SectionsToEvaluate(MinWBeamIndex).Zxx
                    SectionsToEvaluate(MinWBeamIndex).A = PipeA(DD, Tt, MyI.RoundDX)

                    SectionsToEvaluate(MinWBeamIndex).J = PipeJ(DD, Tt, MyI.RoundDX)
                    SectionsToEvaluate(MinWBeamIndex).Ixx = PipeI(DD, Tt, MyI.RoundDX)
                    SectionsToEvaluate(MinWBeamIndex).Iyy = SectionsToEvaluate(MinWBeamIndex).Ixx
                    SectionsToEvaluate(MinWBeamIndex).rX = Math.Sqrt(SectionsToEvaluate(MinWBeamIndex).Ixx / SectionsToEvaluate(MinWBeamIndex).A)
                    SectionsToEvaluate(MinWBeamIndex).rY = SectionsToEvaluate(MinWBeamIndex).rX
                    SectionsToEvaluate(MinWBeamIndex).rT = SectionsToEvaluate(MinWBeamIndex).rX

                    SectionsToEvaluate(MinWBeamIndex).W = SectionsToEvaluate(MinWBeamIndex).A * FksiToMT

                    ' MyB receives the chosen candidate's check, including its StressCheck, so the
                    ' caller sees the result that qualified the section.
                    MyB = MyCheck(MinWBeamIndex)

                    mystr = SectionsToEvaluate(MinWBeamIndex).DES

                    MyS = SectionsToEvaluate(MinWBeamIndex)
                    MyS.Section = mystr
                    MyS.DES = mystr
                    MyS.Name = mystr
                    OptOK = True
                End If
            End If

            ' False when no candidate passed or the dialog was dismissed.
            Optimize_Steel_Pipe = OptOK
        End Function


        ''' <summary>
        ''' Selects a database shape of the same Type as MyS. KLR_MAX decides which of two loaders
        ''' supplies the candidates, and a minimum on SectionR derived from Mx then prunes them. The
        ''' rest are filtered by stress ratio and, when KeepWithinLimits or KeepSameBeamDepth is
        ''' set, by a depth window from MyS.D - Dminus to MyS.D + Dplus. OptAskToSelectBest chooses
        ''' between the dialog and the first sorted entry.
        ''' </summary>
        Public Function Optimize_Steel_Beam(ByRef MyS As SteelBeam, ByRef MyL As BeamLoad, ByRef MyB As Beam_Check, ByRef MyResult As String, ByRef MyC As Steel_Code, ByVal KeepSameBeamDepth As Boolean, ByVal KeepWithinLimits As Boolean, ByVal Dplus As Double, ByVal Dminus As Double, ByVal MyU As Integer, ByRef MyI As ProjectInformation, ByRef MyStandard1 As Integer, ByRef SteelMatIndex As Integer, ByRef FS_DL As Double, ByRef Steel() As StructuralMaterial, ByRef SteelCodeIndex As Integer, ByVal OptAskToSelectBest As Boolean, Optional DiagonalSizeLimits As List(Of Double) = Nothing, Optional KLR_MAX As Double = -1) As Boolean
            Dim SectionName() As String
            Dim SectionD(), SectionR() As Double
            Dim SectionTF() As Integer
            Dim SectionW() As Double
            Dim SectionL() As BeamLoad
            Dim mystr As String
            Dim OptOK As Boolean = False
            ' Convert weight of steel to defined units
            Dim U0 As UnitConversion = DetermineUnitConvertor(ModMain.UnitConvert(0), ModMain.UnitConvert(0))
            If (ModMain.ReadMetricSteelMemberDatabase = False) Then
                If (MyU <> 1) Then
                    U0 = DetermineUnitConvertor(ModMain.UnitConvert(0), ModMain.UnitConvert(MyU - 1))
                End If
            Else
                If (MyU <> 2) Then
                    U0 = DetermineUnitConvertor(ModMain.UnitConvert(1), ModMain.UnitConvert(MyU - 1))
                End If
            End If

            'imperial units to metric conversion (Will modify the sort order of the db by 1 if >0 and -1 if < 0
            Dim MinDinUnits As Double
            Dim MaxDinUnits As Double
            Dim DefaultU As Integer = MyStandard1
            ' DefaultU is MyStandard1 unless the steel code index is 4 or less, 6, 24 or 25, in
            ' which case it is forced to 1. It is passed to the loader together with StandardU,
            ' which is -1 for Type 3 sections and 1 otherwise.
            If (SteelCodeIndex <= 4 Or SteelCodeIndex = 6 Or SteelCodeIndex = 24 Or SteelCodeIndex = 25) Then
                DefaultU = 1
            End If
            Dim StandardU As Integer = 1
            If MyS.Type = 3 Then StandardU = -1
            Dim MaxIndex As Integer = 0 - 1
            Dim DiagSizeLimitList As List(Of Double) = Nothing
            ' Diagonal size limits are scaled by MyI.ConvLD into a new list, so the caller's list
            ' is not changed; without limits, Nothing is passed to the loaders.
            If (DiagonalSizeLimits IsNot Nothing) Then
                DiagSizeLimitList = New List(Of Double)
                For i = 0 To DiagonalSizeLimits.Count - 1
                    DiagSizeLimitList.Add(DiagonalSizeLimits.Item(i) * MyI.ConvLD)
                Next
            End If

            ' A negative KLR_MAX, including the default -1, selects the plain loader. Any other
            ' value selects the loader that also receives MyB and the KLR_MAX limit. Both loaders
            ' fill the five parallel arrays by reference.
            If (KLR_MAX < 0) Then
                UpdateBeamListFromDataBase_ARRAY(SectionName, SectionD, SectionW, SectionR, SectionTF, DefaultU, ReadMetricSteelMemberDatabase, StandardU, MyU, ReadCanadianSteelMemberDatabase, DiagSizeLimitList)
            Else
                UpdateBeamListFromDataBase_ARRAY_WithBeamCheckAndKLR(SectionName, SectionD, SectionW, SectionR, SectionTF, DefaultU, ReadMetricSteelMemberDatabase, StandardU, MyU, ReadCanadianSteelMemberDatabase, MyB, KLR_MAX, DiagSizeLimitList)
            End If
            MaxIndex = SectionName.GetUpperBound(0)

            ' When the first loaded name is empty, the last entry moves into slot 0 and the arrays
            ' shrink by one. For example, "", a, b, c, d become d, a, b, c, so the candidate order
            ' differs from the load order.
            If SectionName(0) = "" Then  'steel W shapes
                SectionName(0) = SectionName(MaxIndex)
                SectionD(0) = SectionD(MaxIndex)
                SectionW(0) = SectionW(MaxIndex)
                SectionR(0) = SectionR(MaxIndex)
                SectionTF(0) = SectionTF(MaxIndex)
                MaxIndex = MaxIndex - 1
                ReDim Preserve SectionName(MaxIndex), SectionD(MaxIndex), SectionW(MaxIndex), SectionR(MaxIndex), SectionTF(MaxIndex)
            End If

            If MyL.Mx <> 0 Then
                ' A nonzero Mx sets a lower bound of 0.5 * Mx / (Ft(0) * ConvE * ConvAE) / ConvDX,
                ' based on the material's first Ft value. For example, Mx 1000, Ft(0) 50 and
                ' conversion factors of 1 give 10, so a name with SectionR 9 is removed.
                Dim myWMX As Double = 0.5 * MyL.Mx / (Steel(SteelMatIndex).Ft(0) * MyI.ConvE * MyI.ConvAE)
                myWMX *= 1 / MyI.ConvDX
                ' Runs from the top down, so removing item A never shifts an index that is still
                ' to be visited.
                For A = MaxIndex To 0 Step -1
                    If SectionR(A) < myWMX Then
                        Array_RemoveItem(SectionName, A)
                    End If
                Next
            End If

            ' Every per-candidate array is sized from the pruned SectionName, and each candidate's
            ' properties are fetched again by name below.
            MaxIndex = SectionName.GetUpperBound(0)
            Dim MySectionNames(MaxIndex) As String
            Dim SectionsToEvaluate(MaxIndex) As SteelBeam
            Dim MyCheck(MaxIndex) As Beam_Check
            ReDim SectionL(MaxIndex)
            Dim MySectionIndex(MaxIndex) As Integer
            Dim MyMts1(MaxIndex) As Integer
            For A = 0 To MaxIndex
                Dim WMX As Double
                MyMts1(A) = A
                MySectionIndex(A) = SteelMatIndex
                ' Fills SectionsToEvaluate(A) from the member database, looked up by its name.
                Call GetSteelBeamFromDataBaseNew(SectionName(A), SectionsToEvaluate(A), ReadMetricSteelMemberDatabase, MyU, False)
                If SectionsToEvaluate(A).Type <> 3 Then
                    ' For shapes other than Type 3, the flange-and-web area 2*tf*bf + (D -
                    ' 2*tf)*tw replaces the stored area when 80 percent of it still exceeds that
                    ' area. For example, tf 0.5, bf 8, D 12 and tw 0.3 give 8 + 3.3 = 11.3, so a
                    ' stored area of 8, being below 9.04, becomes 11.3.
                    WMX = 2 * SectionsToEvaluate(A).tf * SectionsToEvaluate(A).bf + (SectionsToEvaluate(A).D - 2 * SectionsToEvaluate(A).tf) * SectionsToEvaluate(A).tw
                    If WMX * 0.8 > SectionsToEvaluate(A).A Then SectionsToEvaluate(A).A = WMX
                End If
                MySectionNames(A) = SectionName(A)

                SectionL(A).Mx = MyL.Mx
                SectionL(A).Myy = MyL.Myy
                SectionL(A).P = MyL.P
                SectionL(A).Vx = MyL.Vx
                SectionL(A).Vy = MyL.Vy
                SectionL(A).P = MyL.P

                MyCheck(A).Ltotal = MyB.Ltotal
                MyCheck(A).Ly = MyB.Ly
                MyCheck(A).Lx = MyB.Lx
                MyCheck(A).Lb = MyB.Lb
                MyCheck(A).Kx = MyB.Kx
                MyCheck(A).Ky = MyB.Ky
                MyCheck(A).IncludeWeight = MyB.IncludeWeight
                MyCheck(A).SteelCode = MyB.SteelCode
                MyCheck(A).SteelIndex = MyB.SteelIndex
                MyCheck(A).UseAngleA = MyB.UseAngleA
                MyCheck(A).AnA = MyB.AnA
                MyCheck(A).AnB = MyB.AnB
                MyCheck(A).Cb = MyB.Cb
                MyCheck(A).CmX = MyB.CmX
                MyCheck(A).CmY = MyB.CmY
                ' Rotation and IsFlat come from the current section, so every candidate is
                ' analysed in the same orientation.
                SectionsToEvaluate(A).Rotation = MyS.Rotation
                If MyB.IncludeWeight Then DL_Moments(MyCheck(A), SectionsToEvaluate(A).W * MyI.ConvWLtoF * FS_DL, SectionL(A).MxDL, SectionL(A).MyDL)
                ' SectionW and SectionD are refreshed from the fetched record, so the weight
                ' ranking and the depth window below use database values.
                SectionW(A) = SectionsToEvaluate(A).W
                SectionD(A) = SectionsToEvaluate(A).D
                ' Name and DES become the index followed by the first two characters of the real
                ' name, so index 3 of a name starting AB gives 3AB. MySectionNames keeps the full
                ' name, which is what the list and the returned section use.
                SectionsToEvaluate(A).Name = A & MySectionNames(A).Substring(0, 2)
                SectionName(A) = SectionsToEvaluate(A).Name
                SectionsToEvaluate(A).DES = SectionsToEvaluate(A).Name
                SectionsToEvaluate(A).IsFlat = MyS.IsFlat
                SectionName(A) = A + 1
            Next
            Dim MyResults() As MyXML_Result
            ' All candidates are checked in one call, and the filters below read each
            ' MyCheck(A).StressCheck that it leaves behind.
            Analyze_SteelBeamsMultiple(SectionsToEvaluate, SectionL, MyCheck, Nothing, MyC, MyI.UnitSystem, MySectionIndex, False, Nothing, MyResults, Steel, MyI)

            Dim ValidWbeams() As Integer
            Dim MySpacing() As Double
            Dim MyNames() As String
            Dim MinWBeamIndex As Integer = -1
            Dim iFilteredBeams As Integer = -1
            Dim BestFitLessThanOne As Double = 10000000000.0
            MaxIndex = MyCheck.GetUpperBound(0)
            'check first to see if we need to prioritize the beam selection by depth or by width.
            If KeepSameBeamDepth = False Then
                ' Every mode uses the same pass rule, 0 < StressCheck <= 1, and requires the same
                ' Type as MyS. This mode has no depth limit, while KeepWithinLimits or
                ' KeepSameBeamDepth adds the depth window.
                If Not KeepWithinLimits Then
                    For A = 0 To MaxIndex 'v create a new list with just the valid sections to the user sorted by steel weight
                        If MyCheck(A).StressCheck <= 1 And MyCheck(A).StressCheck > 0 And SectionsToEvaluate(A).Type = MyS.Type Then
                            iFilteredBeams = iFilteredBeams + 1
                            ReDim Preserve ValidWbeams(iFilteredBeams), MySpacing(iFilteredBeams), MyNames(iFilteredBeams)
                            ValidWbeams(iFilteredBeams) = A
                            MySpacing(iFilteredBeams) = SectionsToEvaluate(A).A
                            MyNames(iFilteredBeams) = MySectionNames(A) & ", Stress check= " & Math.Round(MyCheck(A).StressCheck, 3)
                            Try
                                If SectionW(A) <= BestFitLessThanOne Then
                                    BestFitLessThanOne = SectionW(A)
                                    MinWBeamIndex = A
                                End If
                            Catch ex As Exception

                            End Try
                        End If
                    Next
                Else
                    ' Depth window example: MyS.D 12 with Dminus 2 and Dplus 4 admits depths from
                    ' 10 to 16 inclusive.
                    MinDinUnits = MyS.D - Dminus
                    MaxDinUnits = MyS.D + Dplus
                    For A = 0 To MaxIndex 'v create a new list with just the valid sections to the user sorted by steel weight
                        If SectionD(A) >= MinDinUnits And SectionD(A) <= MaxDinUnits And SectionsToEvaluate(A).Type = MyS.Type Then
                            If MyCheck(A).StressCheck <= 1 And MyCheck(A).StressCheck > 0 Then
                                iFilteredBeams = iFilteredBeams + 1
                                ReDim Preserve ValidWbeams(iFilteredBeams), MySpacing(iFilteredBeams), MyNames(iFilteredBeams)
                                ValidWbeams(iFilteredBeams) = A
                                MySpacing(iFilteredBeams) = SectionsToEvaluate(A).A
                                MyNames(iFilteredBeams) = MySectionNames(A) & ", Stress check= " & Math.Round(MyCheck(A).StressCheck, 3)
                                Try
                                    If SectionW(A) <= BestFitLessThanOne Then
                                        BestFitLessThanOne = SectionW(A)
                                        MinWBeamIndex = A
                                    End If
                                Catch ex As Exception

                                End Try
                            End If
                        End If
                    Next
                End If
            Else
                ' Holding the beam depth always applies the depth window, whatever value of
                ' KeepWithinLimits was passed in.
                KeepWithinLimits = True
                MinDinUnits = MyS.D - Dminus
                MaxDinUnits = MyS.D + Dplus
                For A = 0 To MaxIndex 'v create a new list with just the valid sections to the user sorted by steel weight
                    If SectionD(A) >= MinDinUnits And SectionD(A) <= MaxDinUnits And SectionsToEvaluate(A).Type = MyS.Type Then
                        If SectionD(A) >= MinDinUnits And SectionD(A) <= MaxDinUnits Then
                            If MyCheck(A).StressCheck <= 1 And MyCheck(A).StressCheck > 0 Then
                                iFilteredBeams = iFilteredBeams + 1
                                ReDim Preserve ValidWbeams(iFilteredBeams), MySpacing(iFilteredBeams), MyNames(iFilteredBeams)
                                ValidWbeams(iFilteredBeams) = A
                                MySpacing(iFilteredBeams) = SectionsToEvaluate(A).A
                                MyNames(iFilteredBeams) = MySectionNames(A) & ", Stress check= " & Math.Round(MyCheck(A).StressCheck, 3)
                                Try
                                    If SectionW(A) <= BestFitLessThanOne Then
                                        BestFitLessThanOne = SectionW(A)
                                        MinWBeamIndex = A
                                    End If
                                Catch ex As Exception

                                End Try
                            End If
                        End If
                    End If
                Next
            End If
            Dim MinSpaceing2() As String
            Dim FailureMessage As String
            ' MinWBeamIndex is non-negative only when some candidate passed, so this test detects
            ' an empty list.
            If MinWBeamIndex >= 0 Then

                SortListRedesignList(MySpacing, ValidWbeams, MyNames, 10, MyI, MinSpaceing2, False)

                ' With OptAskToSelectBest the user picks from the dialog, and a dismissed dialog
                ' leaves MinWBeamIndex at -1. Otherwise the first entry of ValidWbeams after
                ' SortListRedesignList is taken.
                If (OptAskToSelectBest) Then
                    Dim frmS As New FRM_OptimizeSlabsSelect(ValidWbeams, MySpacing, MinSpaceing2)
                    MinWBeamIndex = If(frmS.MyVAL >= 0, ValidWbeams(frmS.MyVAL), -1)
                Else
                    MinWBeamIndex = ValidWbeams(0)
                End If
                If MinWBeamIndex >= 0 Then
                    ' The chosen candidate replaces MyS but keeps MyS's Type and MyColor. Its
                    ' Section, DES and Name change from the short index label back to the full
                    ' database name.
                    MyB = MyCheck(MinWBeamIndex)
                    mystr = MySectionNames(MinWBeamIndex)
                    SectionsToEvaluate(MinWBeamIndex).Type = MyS.Type
                    SectionsToEvaluate(MinWBeamIndex).Section = mystr
                    SectionsToEvaluate(MinWBeamIndex).MyColor = MyS.MyColor
                    MyS = SectionsToEvaluate(MinWBeamIndex)
                    MyS.Section = mystr
                    MyS.DES = mystr
                    MyS.Name = mystr
                    OptOK = True
                End If
            Else
                ' This function tells the user when nothing passed, and it still returns OptOK,
                ' which is False in this case.
                FailureMessage = "Optimization failed to find a proper steel section."
                MsgBox(FailureMessage, MsgBoxStyle.OkOnly, Title:="Optimization: Routine failed to find proper reinforcement")
            End If

            Optimize_Steel_Beam = OptOK
        End Function
    End Class

End Module

' Searches a range of round pipe sizes for the lightest one that passes the steel beam check, then
' writes the chosen section back to the caller. Optimize_Steel_Pipe first counts candidates,
' either over a diameter-by-thickness grid or over thicknesses alone at the caller's current
' diameter. It then fills parallel arrays of section properties, loads and check settings for each
' candidate that meets an optional slenderness limit. All candidates are analysed together by
' SteelBeamCalculator.Analyze_SteelBeamsMultiple, and those whose StressCheck is above 0 and at
' most 1 are listed. The lightest is taken directly or replaced by the user's pick from a
' selection form, and only then are MyS and MyB overwritten and True returned.
Option Strict Off
Option Explicit On

Imports System.Math

Partial Module MOD_SteelBeams

    ''' <summary>
    ''' Returns True only when a section is chosen; otherwise MyS and MyB keep what was passed in. A
    ''' KLR_MAX at or below zero disables the slenderness filter, and AutomaticallySelect skips the
    ''' selection form.
    ''' </summary>
    Public Function Optimize_Steel_Pipe(ByRef MyS As SteelBeam,
                                 ByRef MyL As BeamLoad, ByRef MyB As Beam_Check, ByRef MyResult As String,
                                 ByRef MyC As Steel_Code,
                                 ByVal KeepSameRadius As Boolean, ByVal KeepWithinLimits As Boolean,
                                 ByVal Dmax As Double, ByVal Dmin As Double, ByVal DR As Double,
                                 ByVal Tmin As Double, ByVal Tmax As Double, ByVal DT As Double,
                                 ByRef MyU As Integer, ByRef MyI As ProjectInformation, ByRef SteelMatIndex As Integer,
                                 ByRef FS_DL As Double, ByRef MyIndex As Integer, ByRef MyDescribe As String,
                                 ByRef Steel() As StructuralMaterial, Optional ByVal KLR_MAX As Double = -1, Optional AutomaticallySelect As Boolean = False) As Boolean

        '****************************************************************************************************************
        Optimize_Steel_Pipe = False
        Dim MyCalc As New SteelBeamCalculator
        Dim n, SelIndex As Integer
        Dim Y_S() As String
        Dim L_S3() As Double
        Dim s_OK() As Boolean
        Dim M_N() As BeamLoad, MyTXT$
        Dim TXT1() As String
        Dim Size_OPT(), Tw_OPT(), Wst(), lenL() As Double
        Dim selS() As Boolean

        Dim tL, tD As Double
        '******************************************** x PIPE conv x ******************************************************
        Dim cpipe As Double = 490 / 144 ' conversion for lb/ft forces
        Dim MyConWL As UnitConversion = New UnitConversion
        '*****************************************************************************************************************
        If MyU >= 2 Then
            ' For MyU of 2 or more, the factor is rebuilt from these constants, divided by the
            ' square of the project length conversion ConvLD, and scaled by the weight-unit ratio
            ' between UnitConvert(1) and the entry for the project's UnitSystem.
            cpipe = 222.46
            cpipe /= 0.028316846592000004
            cpipe /= (MyI.ConvLD ^ 2)
            cpipe *= 0.00980665 * UnitConvert(1).W / UnitConvert(MyI.UnitSystem - 1).W
        End If
        '*****************************************************************************************************************
        If MyU >= 2 Then MyConWL = DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyU - 1))
        Dim K As Integer
        Dim indexer As Integer = -1

        ' A zero thickness step would keep the For loops below from ever advancing, so a default
        ' is set: 0.125 when MyU is 1, otherwise 0.25, and for MyU above 2 that 0.25 is scaled by
        ' the converter's Dx.
        If DT = 0 Then
            If MyU = 1 Then
                DT = 0.125
            Else
                DT = 0.25
                If MyU > 2 Then
                    DT = DT * MyConWL.Dx
                End If
            End If
        End If
        '
        If KeepSameRadius = False Then
            Dim fD As Double
            For fD = Dmin To Dmax Step DR
                Dim fT As Double
                For fT = Tmin To Tmax Step DT
                    If KLR_MAX <= 0 Then
                        indexer = indexer + 1
                    Else
                        Dim istr As Double = Sqrt(PipeI(fD, fT, SteelBeam_Type_DoubleH) / PipeA(fD, fT, SteelBeam_Type_DoubleH))
                        ' Example: Lx = 120, Kx = 1, Ly = 60, Ky = 2 gives max(120, 120) = 120;
                        ' with r = 2 and ConvDX = 1 the ratio is 60, which is kept under KLR_MAX =
                        ' 200.
                        If Max(MyB.Lx * MyB.Kx, MyB.Ly * MyB.Ky) / (istr * MyI.ConvDX) <= KLR_MAX Then
                            indexer = indexer + 1
                        End If
                    End If
                Next fT
            Next fD
        Else
            ' In fixed-diameter mode every thickness is counted with no slenderness test, so the
            ' count is an upper bound for the fill pass.
            Dim fT As Double
            For fT = Tmin To Tmax Step DT
                indexer = indexer + 1
            Next fT
        End If
        Dim MySteelBeam() As SteelBeam
        Dim MyBeamCheck() As Beam_Check
        Dim SteelMatIndex_PostOPT(), SectionIndex_PostOPT() As Integer
        Dim SectionName_PostOPT() As String
        Dim Discard() As String
        ' All candidate arrays share the index K, so entry K of each describes the same section.
        ReDim MySteelBeam(indexer)
        ReDim MyBeamCheck(indexer)
        ReDim SteelMatIndex_PostOPT(indexer)
        ReDim SectionIndex_PostOPT(indexer)
        ReDim SectionName_PostOPT(indexer)
        ReDim Preserve TXT1(indexer)
        ReDim Preserve Size_OPT(indexer)
        ReDim Preserve Tw_OPT(indexer)
        ReDim Preserve lenL(indexer)
        ReDim Preserve selS(indexer)
        ReDim Preserve Wst(indexer)
        ReDim Preserve M_N(indexer)

        Dim selOK As Boolean
        selOK = True
        '
        If Not KeepSameRadius Then
            K = -1
            Dim fD, fT As Double

            ' Fill pass over the same grid as the count.
            For fD = Dmin To Dmax Step DR
                For fT = Tmin To Tmax Step DT
                    selOK = True
                    If KLR_MAX > 0 Then
                        ' A candidate over KLR_MAX is skipped without taking an index, so K counts
                        ' only kept sections.
                        Dim _R As Double = Math.Sqrt(PipeI(fD, fT, SteelBeam_Type_DoubleH) / PipeA(fD, fT, SteelBeam_Type_DoubleH))
                        If Max(MyB.Lx * MyB.Kx, MyB.Ly * MyB.Ky) / (_R * MyI.ConvDX) > KLR_MAX Then
                            selOK = False
                        End If
                    End If
                    If selOK Then
                        K = K + 1
                        SteelMatIndex_PostOPT(K) = SteelMatIndex
                        ' Index and name are the running position; K + 1 gives a one-based name,
                        ' converted to text under Option Strict Off.
                        SectionIndex_PostOPT(K) = K
                        SectionName_PostOPT(K) = K + 1

                        ' Round pipe properties are equal about both axes, so each y value and the
                        ' torsional radius copy the x value, with r = sqrt(I / A).
                        MySteelBeam(K).Type = 1  'PIPE
                        MySteelBeam(K).tP = fT
                        MySteelBeam(K).D = fD
                        ' This branch rounds section moduli with RoundSX, area with RoundA, and
                        ' inertia and J with RoundIX.
                        MySteelBeam(K).Sxx = PipeSxx(fD, fT, MyI.RoundSX)
                        MySteelBeam(K).Syy = MySteelBeam(K).Sxx
                        MySteelBeam(K).Zxx = PipeZ(fD, fT, MyI.RoundSX)
                        MySteelBeam(K).Zyy = MySteelBeam(K).Zxx
                        MySteelBeam(K).A = PipeA(fD, fT, MyI.RoundA)
                        MySteelBeam(K).J = PipeJ(fD, fT, MyI.RoundIX)
                        MySteelBeam(K).Ixx = PipeI(fD, fT, MyI.RoundIX)
                        MySteelBeam(K).Iyy = MySteelBeam(K).Ixx
                        MySteelBeam(K).rX = Math.Sqrt(MySteelBeam(K).Ixx / MySteelBeam(K).A)
                        MySteelBeam(K).rY = MySteelBeam(K).rX
                        MySteelBeam(K).rT = MySteelBeam(K).rX
                        MySteelBeam(K).W = MySteelBeam(K).A * cpipe

                        ' Each candidate gets its own copy of the caller's load, so the
                        ' self-weight moments added below stay per candidate.
                        M_N(K).Mx = MyL.Mx
                        M_N(K).Myy = MyL.Myy
                        M_N(K).P = MyL.P
                        M_N(K).Vx = MyL.Vx
                        M_N(K).Vy = MyL.Vy
                        M_N(K).P = MyL.P

                        ' Only these check inputs are copied; the other Beam_Check fields of each
                        ' candidate start at their defaults before analysis.
                        MyBeamCheck(K).Ltotal = MyB.Ltotal
                        MyBeamCheck(K).Ly = MyB.Ly
                        MyBeamCheck(K).Lx = MyB.Lx
                        MyBeamCheck(K).Lb = MyB.Lb
                        MyBeamCheck(K).Kx = MyB.Kx
                        MyBeamCheck(K).Ky = MyB.Ky
                        MyBeamCheck(K).IncludeWeight = MyB.IncludeWeight
                        MyBeamCheck(K).SteelCode = MyB.SteelCode
                        MyBeamCheck(K).SteelIndex = MyB.SteelIndex
                        MyBeamCheck(K).UseAngleA = MyB.UseAngleA
                        MyBeamCheck(K).AnA = MyB.AnA
                        MyBeamCheck(K).AnB = MyB.AnB
                        MyBeamCheck(K).Cb = MyB.Cb
                        MyBeamCheck(K).CmX = MyB.CmX
                        MyBeamCheck(K).CmY = MyB.CmY
                        ' The candidate's own weight, converted by ConvWLtoF and multiplied by the
                        ' dead-load factor FS_DL, is handed to DL_Moments together with this
                        ' candidate's MxDL and MyDL fields.
                        If MyB.IncludeWeight Then
                            DL_Moments(MyBeamCheck(K),
                                       MySteelBeam(K).W * MyI.ConvWLtoF * FS_DL,
                                       M_N(K).MxDL, M_N(K).MyDL)
                        End If
                        ' An exception in this block leaves the label and summary entries for K at
                        ' their defaults, while the section itself is kept.
                        Try
                            MySteelBeam(K).DES = K + 1
                            MySteelBeam(K).Name = K + 1
                            ' Example label: D = 8.625 and T = 0.322 give "PP8.625x0.322"; when
                            ' UnitSystem is 2 or more, D = 16.83 and T = 0.71 give "PM168.3x7.1".
                            TXT1(K) = "PP" & Math.Round(fD, 3) & "x" & Math.Round(fT, 3)
                            If MyI.UnitSystem >= 2 Then
                                TXT1(K) = "PM" & Math.Round(fD * 10, 3) & "x" & Math.Round(fT * 10, 3)

                            End If
                            ' Weight, diameter and thickness are kept in side arrays, used for
                            ' picking the lightest section and for rebuilding the chosen one.
                            Wst(K) = MySteelBeam(K).W
                            Size_OPT(K) = MySteelBeam(K).D
                            Tw_OPT(K) = MySteelBeam(K).tP
                        Catch ex As Exception
                        End Try
                    End If

                Next fT
            Next fD
        Else
            Dim fD, fT As Double
            K = -1
            ' In fixed-diameter mode the diameter comes from the caller's current section and only
            ' thickness varies, so Dmin, Dmax and DR are not read.
            fD = MyS.D
            For fT = Tmin To Tmax Step DT
                selOK = True
                If KLR_MAX > 0 Then
                    Dim _R As Double = Sqrt(PipeI(fD, fT, SteelBeam_Type_DoubleH) / PipeA(fD, fT, SteelBeam_Type_DoubleH))
                    If Max(MyB.Lx * MyB.Kx, MyB.Ly * MyB.Ky) / (_R * MyI.ConvDX) > KLR_MAX Then
                        selOK = False
                    End If
                End If
                If selOK Then
                    K = K + 1
                    SteelMatIndex_PostOPT(K) = SteelMatIndex
                    SectionIndex_PostOPT(K) = K
                    SectionName_PostOPT(K) = K + 1

                    MySteelBeam(K).Type = 1  'PIPE
                    MySteelBeam(K).tP = fT
                    MySteelBeam(K).D = fD
                    ' Unlike the grid branch, every property here is rounded with RoundDX.
                    MySteelBeam(K).Sxx = PipeSxx(fD, fT, MyI.RoundDX)
                    MySteelBeam(K).Syy = MySteelBeam(K).Sxx
                    MySteelBeam(K).Zxx = PipeZ(fD, fT, MyI.RoundDX)
                    MySteelBeam(K).Zyy = MySteelBeam(K).Zxx
                    MySteelBeam(K).A = PipeA(fD, fT, MyI.RoundDX)
                    MySteelBeam(K).J = PipeJ(fD, fT, MyI.RoundDX)
                    MySteelBeam(K).Ixx = PipeI(fD, fT, MyI.RoundDX)
                    MySteelBeam(K).Iyy = MySteelBeam(K).Ixx
                    MySteelBeam(K).rX = Math.Sqrt(MySteelBeam(K).Ixx / MySteelBeam(K).A)
                    MySteelBeam(K).rY = MySteelBeam(K).rX
                    MySteelBeam(K).rT = MySteelBeam(K).rX
                    MySteelBeam(K).W = MySteelBeam(K).A * cpipe

                    M_N(K).Mx = MyL.Mx
                    M_N(K).Myy = MyL.Myy
                    M_N(K).P = MyL.P
                    M_N(K).Vx = MyL.Vx
                    M_N(K).Vy = MyL.Vy
                    M_N(K).P = MyL.P

                    MyBeamCheck(K).Ltotal = MyB.Ltotal
                    MyBeamCheck(K).Ly = MyB.Ly
                    MyBeamCheck(K).Lx = MyB.Lx
                    MyBeamCheck(K).Lb = MyB.Lb
                    MyBeamCheck(K).Kx = MyB.Kx
                    MyBeamCheck(K).Ky = MyB.Ky
                    MyBeamCheck(K).IncludeWeight = MyB.IncludeWeight
                    MyBeamCheck(K).SteelCode = MyB.SteelCode
                    MyBeamCheck(K).SteelIndex = MyB.SteelIndex
                    MyBeamCheck(K).UseAngleA = MyB.UseAngleA
                    MyBeamCheck(K).AnA = MyB.AnA
                    MyBeamCheck(K).AnB = MyB.AnB
                    MyBeamCheck(K).Cb = MyB.Cb
                    MyBeamCheck(K).CmX = MyB.CmX
                    MyBeamCheck(K).CmY = MyB.CmY
                    If MyB.IncludeWeight Then
                        ' In this branch the self weight also comes from the candidate.
                        DL_Moments(MyBeamCheck(K),
                               MySteelBeam(K).W * MyI.ConvWLtoF * FS_DL,
                               M_N(K).MxDL, M_N(K).MyDL)
                    End If
                    Try
                        MySteelBeam(K).DES = K + 1
                        MySteelBeam(K).Name = K + 1
                        TXT1(K) = "PP" & Math.Round(fD, 3) & "x" & Math.Round(fT, 3)
                        If MyI.UnitSystem >= 2 Then
                            TXT1(K) = "PM" & Math.Round(fD * 10, 3) & "x" & Math.Round(fT * 10, 3)
                        End If
                        Wst(K) = MySteelBeam(K).W
                        Size_OPT(K) = MySteelBeam(K).D
                        Tw_OPT(K) = MySteelBeam(K).tP
                    Catch ex As Exception
                    End Try
                End If
            Next fT

        End If
        '
        MyCalc.Analyze_SteelBeamsMultiple(MySteelBeam, M_N, MyBeamCheck, Discard, MyC, MyI.UnitSystem, SteelMatIndex_PostOPT, False, s_OK, Nothing, Steel, MyI)
        '*****************************************************************************************************************
        'Returns a list of all PostOptimization Sections that satisfy stress & slenderness criteria
        '*********************************************************** CHECK *********************************************
        Dim tmin1 As Double = 10 ^ 10
        ' SelIndex tracks the lightest passing candidate and starts at none.
        SelIndex = -1
        Dim Tindex As Integer = -1
        Dim L_tStop() As Integer
        For n = 0 To MyBeamCheck.GetUpperBound(0)
            ' A candidate passes when its StressCheck is above 0 and no more than 1, so an entry
            ' left at 0 is never chosen.
            If MyBeamCheck(n).StressCheck <= 1 And MyBeamCheck(n).StressCheck > 0 Then
                Tindex = Tindex + 1
                ReDim Preserve L_tStop(Tindex)
                ReDim Preserve L_S3(Tindex)
                ReDim Preserve Y_S(Tindex)

                ' L_tStop maps each list position back to its candidate index; L_S3 holds the area
                ' and Y_S the label with the rounded stress ratio, both for the form.
                L_tStop(Tindex) = n
                L_S3(Tindex) = MySteelBeam(n).A
                Y_S(Tindex) = TXT1(n) & ", Stress check= " & Math.Round(MyBeamCheck(n).StressCheck, 3)
                Try
                    ' Because the test is <=, ties go to the later candidate: passing weights 20,
                    ' 15, 15 at n = 0, 1, 2 give SelIndex = 2.
                    If Wst(n) <= tmin1 Then
                        tmin1 = Wst(n)
                        SelIndex = n
                    End If
                Catch ex As Exception
                End Try

            End If
        Next n
        '
        Dim _S() As String

        If SelIndex >= 0 Then
            If Not AutomaticallySelect Then
                Dim mfsel1 As FRM_OptimizeSlabsSelect
                ' The list is sorted before display, and the form's MyVAL is read as a position in
                ' L_tStop; a negative value means nothing was picked, and the function then
                ' returns False.
                Call SortListRedesignList(L_S3, L_tStop, Y_S, SteelBeam_Type_DoubleH, MyI, _S, False)
                Call Beep()
                mfsel1 = New FRM_OptimizeSlabsSelect(L_tStop, L_S3, _S, MyIndex, MyDescribe)
                SelIndex = If(mfsel1.MyVAL >= 0, L_tStop(mfsel1.MyVAL), -1)
            Else
                ' SelIndex already holds the lightest passing candidate.
            End If
            '
            '
            If SelIndex >= 0 Then
                ' The chosen section is rebuilt from its stored diameter and thickness, with every
                ' property rounded by RoundDX, and its DES becomes the size label.
                tL = Tw_OPT(SelIndex)
                tD = Size_OPT(SelIndex)
                MySteelBeam(SelIndex).tP = tL
                MySteelBeam(SelIndex).D = tD
                MySteelBeam(SelIndex).DES = TXT1(SelIndex)
                MySteelBeam(SelIndex).Sxx = PipeSxx(tD, tL, MyI.RoundDX)
                MySteelBeam(SelIndex).Syy = MySteelBeam(SelIndex).Sxx
                MySteelBeam(SelIndex).Zxx = PipeZ(tD, tL, MyI.RoundDX)
                MySteelBeam(SelIndex).Zyy = MySteelBeam(SelIndex).Zxx
                MySteelBeam(SelIndex).A = PipeA(tD, tL, MyI.RoundDX)
                MySteelBeam(SelIndex).J = PipeJ(tD, tL, MyI.RoundDX)
                MySteelBeam(SelIndex).Ixx = PipeI(tD, tL, MyI.RoundDX)
                MySteelBeam(SelIndex).Iyy = MySteelBeam(SelIndex).Ixx
                MySteelBeam(SelIndex).rX = Math.Sqrt(MySteelBeam(SelIndex).Ixx / MySteelBeam(SelIndex).A)
                MySteelBeam(SelIndex).rY = MySteelBeam(SelIndex).rX
                MySteelBeam(SelIndex).rT = MySteelBeam(SelIndex).rX
                MySteelBeam(SelIndex).W = MySteelBeam(SelIndex).A * cpipe
                '
                MyB = MyBeamCheck(SelIndex)
                MyTXT$ = MySteelBeam(SelIndex).DES
                ' MyS is replaced whole, then Section, DES and Name all get the label, so the
                ' one-based number set during the search does not reach the caller.
                MyS = MySteelBeam(SelIndex)
                MyS.Section = MyTXT
                MyS.DES = MyTXT
                MyS.Name = MyTXT
                ' This is the only path that returns True.
                Optimize_Steel_Pipe = True
            End If
        End If
        '**********************************************************************************************
    End Function
End Module

' Picks a steel section for a beam by trial. It builds a pool of candidate sections and drops
' those whose section modulus falls below a bending estimate. Each remaining candidate gets copies
' of the given loads and check settings, and all of them are analysed together in one call to
' Analyze_SteelBeamsMultiple. A candidate passes when its stress ratio is above 0 and at most 1
' and its Type matches the current beam; it can also be required to fall inside a depth window
' around the current depth. The lightest passing section is preselected, the passing list can be
' sorted by area for the user to choose in FRM_OptimizeSlabsSelect, and the chosen section and its
' check results go back through MyS and MyB.
Option Explicit On
Option Strict On
Imports DeepEx.DeepExOperations
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_SteelCodes
Imports HelixPile.MOD_XmlResults
Imports HelixPile.ModMain
Imports System.Windows.Forms.DataVisualization.Charting
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_Materials
Imports HelixPile.MOD_Loads

Partial Module MOD_SteelBeams

    ''' <summary>
    ''' Takes its candidate pool from the steel member database. It returns True only when a section
    ''' was chosen, and MyS and MyB are then overwritten with that section and its check. It returns
    ''' False, leaving MyS and MyB untouched, when the user closes the selection form without a
    ''' choice or when no section passes; in the second case a message box is shown.
    ''' </summary>
    Public Function Optimize_Steel_Beam(ByRef MyS As SteelBeam, ByRef MyL As BeamLoad, ByRef MyB As Beam_Check, ByRef MyResult As String, ByRef MyC As Steel_Code, ByVal KeepSameBeamDepth As Boolean, ByVal KeepWithinLimits As Boolean, ByVal Dplus As Double, Dminus As Double, ByVal MyU As Integer, ByRef MyI As ProjectInformation, ByRef MyStandard As Integer, ByRef SteelMatIndex As Integer, ByRef FS_DL As Double, ByRef MyIndex As Integer, ByRef MyDescribe As String, ByRef Steel() As StructuralMaterial, Optional ByVal DiagonalSizeLimits As List(Of Double) = Nothing, Optional ByVal KLR_MAX As Double = -1, Optional ByVal AutomaticallySelect As Boolean = False) As Boolean

        ' These parallel arrays are filled by UpdateBeamListFromDataBase_ARRAY, and entry i of
        ' each describes the same database section.
        Dim Names() As String, Ws() As Double, Ds() As Double, sxx() As Double
        Dim Standard() As Integer
        ' Both variables are reused: first for the minimum section modulus, later for the lower
        ' and upper depth bounds.
        Dim MyHeavier As Double, MyLighter As Double
        ' Receives the text output of Analyze_SteelBeamsMultiple.
        Dim MyResults() As String
        Dim MyRes As String
        ' One calculator instance checks all candidates in a single batch call.
        Dim Calculator As New SteelBeamCalculator
        ' UseVert is 1 by default and -1 when the current beam has Type 3, and it is handed to the
        ' database loader.
        Dim UseVert As Integer = 1
        If MyS.Type = 3 Then UseVert = -1

2:      Dim DiagonalSizeLimits_copy As List(Of Double) = Nothing
        ' Each limit is scaled by MyI.ConvLD into a new list, so the caller's list keeps its
        ' original values.
        If Not DiagonalSizeLimits Is Nothing Then
            DiagonalSizeLimits_copy = New List(Of Double)
            For i = 0 To DiagonalSizeLimits.Count - 1
                DiagonalSizeLimits_copy.Add(DiagonalSizeLimits(i) * MyI.ConvLD)
            Next
        End If
3:      UpdateBeamListFromDataBase_ARRAY(Names, Ds, Ws, sxx, Standard, MyStandard, ReadMetricSteelMemberDatabase, UseVert, MyU, ReadCanadianSteelMemberDatabase, DiagonalSizeLimits_copy)
        ' When the first database name is empty, the last entry is moved into slot 0 and all five
        ' arrays shrink by one, so no blank section is analysed.
        Dim MyUBound As Integer = Names.GetUpperBound(0)
        If Names(0) = "" Then Names(0) = Names(MyUBound) : Ds(0) = Ds(MyUBound) : Ws(0) = Ws(MyUBound) : sxx(0) = sxx(MyUBound) : Standard(0) = Standard(MyUBound) : MyUBound = MyUBound - 1 : ReDim Preserve Names(MyUBound), Ds(MyUBound), Ws(MyUBound), sxx(MyUBound), Standard(MyUBound)
        ' With Mx equal to zero there is no bending estimate, and every database section stays a
        ' candidate.
        If MyL.Mx <> 0 Then
5:          MyHeavier = 0.5 * MyL.Mx / (Steel(SteelMatIndex).Ft(0) * MyI.ConvE * MyI.ConvAE)
            ' Required modulus = 0.5·Mx / (Ft·ConvE·ConvAE) / ConvDX; for example, Mx = 100 and Ft
            ' = 25 with all factors 1 give 2, and sections with sxx below 2 are removed from
            ' Names.
            MyHeavier = MyHeavier * 1 / MyI.ConvDX
6:          For i = MyUBound To 0 Step -1
7:              If sxx(i) < MyHeavier Then Array_RemoveItem(Names, i)
8:          Next i

        End If
        ' The bound is read again after the removals, so every per-candidate array below is sized
        ' to the shortened Names list.
        MyUBound = Names.GetUpperBound(0)

9:      Dim DES(MyUBound) As String, TSs(MyUBound) As SteelBeam, TBs(MyUBound) As Beam_Check, Fs(MyUBound) As Double, MBs(MyUBound) As Boolean, BeamLoads(MyUBound) As BeamLoad, Indexes(MyUBound) As Integer, MyOrders(MyUBound) As Integer

10:     For i = 0 To MyUBound

11:         MyOrders(i) = i

12:         Indexes(i) = SteelMatIndex

13:         GetSteelBeamFromDataBaseNew(Names(i), TSs(i), ReadMetricSteelMemberDatabase, MyU, False)

14:         If TSs(i).Type <> 3 Then
15:             Dim MyA As Double = 2.0# * TSs(i).tf * TSs(i).bf + (TSs(i).D - 2 * TSs(i).tf) * TSs(i).tw
16:             If MyA * 0.8 > TSs(i).A Then TSs(i).A = MyA
17:         End If
18:         DES(i) = Names(i)
19:         BeamLoads(i).Mx = MyL.Mx : BeamLoads(i).Myy = MyL.Myy : BeamLoads(i).P = MyL.P : BeamLoads(i).Vx = MyL.Vx : BeamLoads(i).Vy = MyL.Vy : BeamLoads(i).P = MyL.P

20:         TBs(i).Ltotal = MyB.Ltotal : TBs(i).Ly = MyB.Ly : TBs(i).Lx = MyB.Lx : TBs(i).Lb = MyB.Lb
21:         TBs(i).Kx = MyB.Kx : TBs(i).Ky = MyB.Ky
22:         TBs(i).IncludeWeight = MyB.IncludeWeight
23:         TBs(i).SteelCode = MyB.SteelCode : TBs(i).SteelIndex = MyB.SteelIndex
24:         TBs(i).UseAngleA = MyB.UseAngleA : TBs(i).AnA = MyB.AnA : TBs(i).AnB = MyB.AnB
25:         TBs(i).Cb = MyB.Cb : TBs(i).CmX = MyB.CmX : TBs(i).CmY = MyB.CmY
26:         TSs(i).Rotation = MyS.Rotation
27:         If MyB.IncludeWeight = True Then DL_Moments(TBs(i), TSs(i).W * MyI.ConvWLtoF * FS_DL, BeamLoads(i).MxDL, BeamLoads(i).MyDL)
28:         Ws(i) = TSs(i).W
29:         Ds(i) = TSs(i).D
30:         TSs(i).Name = CStr(i) & DES(i).Substring(0, 2)
31:         Names(i) = TSs(i).Name
32:         TSs(i).DES = TSs(i).Name
33:         TSs(i).IsFlat = MyS.IsFlat

34:         Names(i) = CStr(i + 1)
35:     Next i
36:     Call Calculator.Analyze_SteelBeamsMultiple(TSs, BeamLoads, TBs, MyResults, MyC, MyI.UnitSystem, Indexes, False, Nothing, Nothing, Steel, MyI)
        ' Holds the lowest weight Ws found so far; its start value of 1e10 lets the first passing
        ' section with a weight up to that value replace it.
        Dim BestSxx As Double = 10000000000.0
        ' Stays -1 when no candidate passes, which selects the failure branch further down.
        Dim MyFoundIndex As Integer = -1
        ' UBb covers every analysed candidate, and i below indexes TSs, TBs, Ds, Ws and DES alike.
        Dim UBb As Integer = TBs.GetUpperBound(0)
        Dim KeepIndex As Integer
        ' Index of the last filled slot in the Good arrays; -1 means they are still unallocated.
        Dim SectionsDeepEnoughHave As Integer = -1
        ' GoodSections keeps candidate indexes, GoodSize their area A, and GoodLabels the name
        ' with the stress ratio rounded to three places (0.87654 shows as 0.877). The three arrays
        ' grow together through ReDim Preserve.
        Dim GoodSections() As Integer
        Dim GoodSize() As Double
        Dim GoodLabels() As String

37:     If KeepSameBeamDepth = False Then
38:         If KeepWithinLimits = False Then
39:             For i = 0 To UBb
40:                 If TBs(i).StressCheck <= 1 And TBs(i).StressCheck > 0 And TSs(i).Type = MyS.Type Then
41:                     SectionsDeepEnoughHave += 1
42:                     ReDim Preserve GoodSections(SectionsDeepEnoughHave), GoodSize(SectionsDeepEnoughHave), GoodLabels(SectionsDeepEnoughHave)
43:                     GoodSections(SectionsDeepEnoughHave) = i : GoodSize(SectionsDeepEnoughHave) = TSs(i).A : GoodLabels(SectionsDeepEnoughHave) = DES(i) & ", Stress check= " & Math.Round(TBs(i).StressCheck, 3)
44:                     Try

45:                         If Ws(i) <= BestSxx Then BestSxx = Ws(i) : MyFoundIndex = i

46:                     Catch ex As Exception

47:                     End Try
48:                 End If

49:             Next
        Else
            ' Depth window, inclusive at both ends: MyS.D = 18 with Dminus = 2 and Dplus = 4
            ' accepts depths from 16 to 22.
            MyLighter = MyS.D - Dminus : MyHeavier = MyS.D + Dplus
50:         For i = 0 To UBb
51:             If Ds(i) >= MyLighter And Ds(i) <= MyHeavier And TSs(i).Type = MyS.Type Then
52:                 If TBs(i).StressCheck <= 1 And TBs(i).StressCheck > 0 Then

53:                     SectionsDeepEnoughHave += 1
54:                     ReDim Preserve GoodSections(SectionsDeepEnoughHave), GoodSize(SectionsDeepEnoughHave), GoodLabels(SectionsDeepEnoughHave)
55:                     GoodSections(SectionsDeepEnoughHave) = i : GoodSize(SectionsDeepEnoughHave) = TSs(i).A : GoodLabels(SectionsDeepEnoughHave) = DES(i) & ", Stress check= " & Math.Round(TBs(i).StressCheck, 3)
56:                     Try

57:                         If Ws(i) <= BestSxx Then BestSxx = Ws(i) : MyFoundIndex = i

58:                     Catch ex As Exception

59:                     End Try
60:                 End If


61:             End If
62:         Next
        End If
    Else
63:     KeepWithinLimits = True
64:     MyLighter = MyS.D - Dminus : MyHeavier = MyS.D + Dplus
65:     For i = 0 To UBb

66:         If Ds(i) >= MyLighter And Ds(i) <= MyHeavier And TSs(i).Type = MyS.Type Then
67:             If Ds(i) >= MyLighter And Ds(i) <= MyHeavier Then
68:                 If TBs(i).StressCheck <= 1 And TBs(i).StressCheck > 0 Then

69:                     SectionsDeepEnoughHave += 1
70:                     ReDim Preserve GoodSections(SectionsDeepEnoughHave), GoodSize(SectionsDeepEnoughHave), GoodLabels(SectionsDeepEnoughHave)
71:                     GoodSections(SectionsDeepEnoughHave) = i : GoodSize(SectionsDeepEnoughHave) = TSs(i).A : GoodLabels(SectionsDeepEnoughHave) = DES(i) & ", Stress check= " & Math.Round(TBs(i).StressCheck, 3)
72:                     Try
73:                         If Ws(i) <= BestSxx Then BestSxx = Ws(i) : MyFoundIndex = i


74:                     Catch ex As Exception

75:                     End Try
76:                 End If
77:             End If
78:         End If
79:     Next
    End If
80:     Dim KeepSort() As String

81:     If MyFoundIndex >= 0 Then
82:         If AutomaticallySelect = False Then
83:             SortListRedesignList(GoodSize, GoodSections, GoodLabels, SteelBeam_Type_DoubleH, MyI, KeepSort, False)
84:             Beep()
85:             Dim mynewForm As New FRM_OptimizeSlabsSelect(GoodSections, GoodSize, KeepSort, MyIndex, MyDescribe)
86:             If mynewForm.MyVAL < 0 Then Return False
87:             MyFoundIndex = GoodSections(mynewForm.MyVAL)
        Else
            ' MyFoundIndex already holds the lightest passing section.
        End If
    End If
89:     If MyFoundIndex >= 0 Then
            ' MyB takes the chosen candidate's complete check, including its StressCheck.
            MyB = TBs(MyFoundIndex)
            ' MyRes is the chosen section's database name, taken from DES and not from the
            ' index-based Names.
            MyRes = DES(MyFoundIndex)
92:         TSs(MyFoundIndex).Type = MyS.Type
            ' The section name and the display colour of the current beam are carried onto the
            ' chosen section before it replaces MyS.
            TSs(MyFoundIndex).Section = MyRes
            TSs(MyFoundIndex).MyColor = MyS.MyColor


93:         MyS = TSs(MyFoundIndex) : MyS.Section = MyRes : MyS.DES = MyRes : MyS.Name = MyRes
94:         Optimize_Steel_Beam = True
        Else
            ' Only reached when no section passed, either because the filters left nothing or
            ' because no stress ratio fell in the range 0 to 1.
            MyRes = "Optimization failed to find a proper steel section."
95:         MsgBox(MyRes, , "Optimization: Routine failed to find proper reinforcement")
96:     End If

        ' If no assignment was made, the function value keeps its default of False.
        Return Optimize_Steel_Beam

    End Function
    '************************************************************************

    Public Function Optimize_Steel_Beam(ByRef MyS As SteelBeam, ByRef MyL As BeamLoad, ByRef MyB As Beam_Check, ByRef MyBeams As List(Of SteelBeam), ByRef MyC As Steel_Code, ByVal KeepSameBeamDepth As Boolean, ByVal KeepWithinLimits As Boolean, ByVal Dplus As Double, Dminus As Double, ByVal MyU As Integer, ByRef MyI As ProjectInformation, ByRef MyStandard As Integer, ByRef SteelMatIndex As Integer, ByRef FS_DL As Double, ByRef MyIndex As Integer, ByRef MyDescribe As String, ByRef Steel() As StructuralMaterial, Optional ByVal DiagonalSizeLimits As List(Of Double) = Nothing, Optional ByVal KLR_MAX As Double = -1) As Boolean
        ' This overload takes its candidate pool from MyBeams and not from the database. The lists
        ' mirror each beam's DES, D, W, Sxx and Standard in list order.
        Dim Names As New List(Of String), Ds As New List(Of Double), Ws As New List(Of Double), sxx As New List(Of Double)
        Dim Standard As New List(Of Integer)
        Dim MyResult As String
        Dim MyResults() As String
        Dim DiagonalSizeLimits_copy As List(Of Double) = Nothing
        Dim MyHeavier As Double, MyLighter As Double
        Dim Calculator As New SteelBeamCalculator
        Dim UseVert As Integer = 1
        If MyS.Type = 3 Then UseVert = -1

        If Not DiagonalSizeLimits Is Nothing Then
            DiagonalSizeLimits_copy = New List(Of Double)
            For i = 0 To DiagonalSizeLimits.Count - 1
                DiagonalSizeLimits_copy.Add(DiagonalSizeLimits(i) * MyI.ConvLD)
            Next
        End If

        ' KeepBeam marks candidates that survive the modulus filter, so weak sections are skipped
        ' instead of removed from the lists. BeamOrders maps each list position back to its index
        ' in MyBeams.
        Dim KeepBeam As New List(Of Boolean)
        Dim BeamOrders As New List(Of Integer)
        Dim Counter As Integer = -1
        For Each MyBeam As SteelBeam In MyBeams
            Counter += 1
            BeamOrders.Add(Counter)
            Names.Add(MyBeam.DES)
            Ds.Add(MyBeam.D)
            Ws.Add(MyBeam.W)
            sxx.Add(MyBeam.Sxx)
            Standard.Add(MyBeam.Standard)
            KeepBeam.Add(True)
        Next

        Dim UseArray As Boolean = False
        ' The empty-first-name case moves the last entry into slot 0, BeamOrders included, so
        ' MyBeams(BeamOrders(i)) still finds the right beam after the swap; KeepBeam is not
        ' shortened and keeps one surplus entry.
        Dim EndingIndex As Integer = Names.Count - 1
        If Names(0) = "" Then
            Names(0) = Names(EndingIndex)
            Ds(0) = Ds(EndingIndex)
            Ws(0) = Ws(EndingIndex)
            sxx(0) = sxx(EndingIndex)
            Standard(0) = Standard(EndingIndex)
            BeamOrders(0) = BeamOrders(EndingIndex)
            Names.RemoveAt(EndingIndex)
            Ds.RemoveAt(EndingIndex)
            Ws.RemoveAt(EndingIndex)
            sxx.RemoveAt(EndingIndex)
            Standard.RemoveAt(EndingIndex)
            BeamOrders.RemoveAt(EndingIndex)
            EndingIndex = Names.Count - 1

        End If
        ' The same estimate as in the database overload, but weak sections are only flagged: Mx =
        ' 100 and Ft = 25 with unit factors flag every sxx below 2.
        If MyL.Mx <> 0 Then
            MyHeavier = 0.5 * MyL.Mx / (Steel(SteelMatIndex).Ft(0) * MyI.ConvE * MyI.ConvAE)
            MyHeavier = MyHeavier * 1 / MyI.ConvDX
            For i = EndingIndex To 0 Step -1
                If sxx(i) < MyHeavier Then KeepBeam(i) = False
            Next i


        End If

        ' The arrays are sized for every candidate; the kept ones are packed to the front through
        ' aIndex.
        Dim DES(EndingIndex) As String, TSs(EndingIndex) As SteelBeam, TBs(EndingIndex) As Beam_Check, Fs(EndingIndex) As Double, MBs(EndingIndex) As Boolean, BeamLoads(EndingIndex) As BeamLoad, Indexes(EndingIndex) As Integer, MyOrders(EndingIndex) As Integer
        ' Write slot for the next kept beam. Because aIndex never exceeds i, the compacting writes
        ' into Ws, Ds and Names only touch entries that were already read.
        Dim aIndex As Integer = -1
        For i = 0 To EndingIndex
            If KeepBeam(i) Then
                aIndex += 1
                MyOrders(aIndex) = aIndex
                Indexes(aIndex) = SteelMatIndex
                TSs(aIndex) = MyBeams(BeamOrders(i))
                If TSs(aIndex).Type <> 3 Then
                    Dim MyA As Double = 2.0# * TSs(aIndex).tf * TSs(aIndex).bf + (TSs(aIndex).D - 2 * TSs(aIndex).tf) * TSs(aIndex).tw
                    If MyA * 0.8 > TSs(aIndex).A Then TSs(aIndex).A = MyA
                End If
                ' DES takes the name from the original position i before Names(aIndex) is
                ' overwritten below.
                DES(aIndex) = Names(i)
                BeamLoads(aIndex).Mx = MyL.Mx : BeamLoads(aIndex).Myy = MyL.Myy : BeamLoads(aIndex).P = MyL.P : BeamLoads(aIndex).Vx = MyL.Vx : BeamLoads(aIndex).Vy = MyL.Vy : BeamLoads(aIndex).P = MyL.P
                TBs(aIndex).Ltotal = MyB.Ltotal : TBs(aIndex).Ly = MyB.Ly : TBs(aIndex).Lx = MyB.Lx : TBs(aIndex).Lb = MyB.Lb
                TBs(aIndex).Kx = MyB.Kx : TBs(aIndex).Ky = MyB.Ky
                TBs(aIndex).IncludeWeight = MyB.IncludeWeight
                TBs(aIndex).SteelCode = MyB.SteelCode : TBs(aIndex).SteelIndex = MyB.SteelIndex
                TBs(aIndex).UseAngleA = MyB.UseAngleA : TBs(aIndex).AnA = MyB.AnA : TBs(aIndex).AnB = MyB.AnB
                TBs(aIndex).Cb = MyB.Cb : TBs(aIndex).CmX = MyB.CmX : TBs(aIndex).CmY = MyB.CmY
                TSs(aIndex).Rotation = MyS.Rotation
                If MyB.IncludeWeight = True Then DL_Moments(TBs(aIndex), TSs(aIndex).W * MyI.ConvWLtoF * FS_DL, BeamLoads(aIndex).MxDL, BeamLoads(aIndex).MyDL)
                Ws(aIndex) = TSs(aIndex).W
                Ds(aIndex) = TSs(aIndex).D
                ' The temporary name is the index followed by the first two characters of DES, so
                ' every DES needs at least two characters or Substring throws.
                TSs(aIndex).Name = CStr(aIndex) & DES(aIndex).Substring(0, 2)
                Names(aIndex) = TSs(aIndex).Name
                TSs(aIndex).DES = TSs(aIndex).Name
                TSs(aIndex).IsFlat = MyS.IsFlat

                Names(aIndex) = CStr(aIndex + 1)
            End If
        Next i

        ' When beams were skipped, TSs, BeamLoads and TBs are trimmed to the kept count, so the
        ' analysis and UBb see only packed entries.
        If aIndex < EndingIndex Then
            EndingIndex = aIndex
            ReDim Preserve TSs(EndingIndex), BeamLoads(EndingIndex), TBs(EndingIndex)
        End If
36:     Call Calculator.Analyze_SteelBeamsMultiple(TSs, BeamLoads, TBs, MyResults, MyC, MyI.UnitSystem, Indexes, False, Nothing, Nothing, Steel, MyI)
        ' Selection from here on matches the database overload, with i indexing the packed arrays.
        Dim BestSxx As Double = 10000000000.0
        Dim MyFoundIndex As Integer = -1
        Dim UBb As Integer = TBs.GetUpperBound(0)
        Dim KeepIndex As Integer
        Dim SectionsDeepEnoughHave As Integer = -1
        Dim GoodSections() As Integer
        Dim GoodSize() As Double
        Dim GoodLabels() As String

        If KeepSameBeamDepth = False Then
            If KeepWithinLimits = False Then
1:              For i = 0 To UBb
                    ' Without depth limits, any candidate of the same Type whose stress ratio lies
                    ' in the range 0 to 1 qualifies; ties in weight go to the later index because
                    ' of <=.
                    If TBs(i).StressCheck <= 1 And TBs(i).StressCheck > 0 And TSs(i).Type = MyS.Type Then
                        SectionsDeepEnoughHave += 1
                        ReDim Preserve GoodSections(SectionsDeepEnoughHave), GoodSize(SectionsDeepEnoughHave), GoodLabels(SectionsDeepEnoughHave)
                        GoodSections(SectionsDeepEnoughHave) = i : GoodSize(SectionsDeepEnoughHave) = TSs(i).A : GoodLabels(SectionsDeepEnoughHave) = DES(i) & ", Stress check= " & Math.Round(TBs(i).StressCheck, 3)
                        Try
2:
                            If Ws(i) <= BestSxx Then BestSxx = Ws(i) : MyFoundIndex = i
3:                      Catch ex As Exception

                        End Try
                    End If

                Next
4:          Else
            ' Depth window around the current beam depth: MyS.D - Dminus up to MyS.D + Dplus,
            ' inclusive.
            MyLighter = MyS.D - Dminus : MyHeavier = MyS.D + Dplus
5:          For i = 0 To UBb
6:              If Ds(i) >= MyLighter And Ds(i) <= MyHeavier And TSs(i).Type = MyS.Type Then
7:                  If TBs(i).StressCheck <= 1 And TBs(i).StressCheck > 0 Then

8:                      SectionsDeepEnoughHave += 1
9:                      ReDim Preserve GoodSections(SectionsDeepEnoughHave), GoodSize(SectionsDeepEnoughHave), GoodLabels(SectionsDeepEnoughHave)
10:                     GoodSections(SectionsDeepEnoughHave) = i : GoodSize(SectionsDeepEnoughHave) = TSs(i).A : GoodLabels(SectionsDeepEnoughHave) = DES(i) & ", Stress check= " & Math.Round(TBs(i).StressCheck, 3)
11:                     Try

12:                         If Ws(i) <= BestSxx Then BestSxx = Ws(i) : MyFoundIndex = i

13:                     Catch ex As Exception

14:                     End Try
15:                 End If


16:             End If
17:         Next

            End If
        Else
18:         KeepWithinLimits = True
19:         MyLighter = MyS.D - Dminus : MyHeavier = MyS.D + Dplus
20:         For i = 0 To UBb
21:             If Ds(i) >= MyLighter And Ds(i) <= MyHeavier And TSs(i).Type = MyS.Type Then
22:                 If Ds(i) >= MyLighter And Ds(i) <= MyHeavier Then
23:                     If TBs(i).StressCheck <= 1 And TBs(i).StressCheck > 0 Then

24:                         SectionsDeepEnoughHave += 1
25:                         ReDim Preserve GoodSections(SectionsDeepEnoughHave), GoodSize(SectionsDeepEnoughHave), GoodLabels(SectionsDeepEnoughHave)
26:                         GoodSections(SectionsDeepEnoughHave) = i : GoodSize(SectionsDeepEnoughHave) = TSs(i).A : GoodLabels(SectionsDeepEnoughHave) = DES(i) & ", Stress check= " & Math.Round(TBs(i).StressCheck, 3)
27:                         Try

28:                             If Ws(i) <= BestSxx Then BestSxx = Ws(i) : MyFoundIndex = i


29:                         Catch ex As Exception

30:                         End Try
31:                     End If
32:                 End If
33:             End If
34:         Next
        End If
        ' This overload has no automatic option, so whenever a section passes, the sorted list is
        ' always shown for the user to choose.
        Dim KeepSort As String()
        If MyFoundIndex >= 0 Then
            Call SortListRedesignList(GoodSize, GoodSections, GoodLabels, SteelBeam_Type_DoubleH, MyI, KeepSort, False)
            Beep()
40:         Dim mynewForm As New FRM_OptimizeSlabsSelect(GoodSections, GoodSize, KeepSort, MyIndex, MyDescribe)
            ' A negative MyVAL means no choice was made, and the function returns False without
            ' changing MyS or MyB.
            If mynewForm.MyVAL < 0 Then Return False
41:         MyFoundIndex = GoodSections(mynewForm.MyVAL)
        End If

        If MyFoundIndex >= 0 Then
            ' The chosen candidate's check and its name from DES are returned through MyB and MyS,
            ' and the current beam's Type and colour are kept.
            MyB = TBs(MyFoundIndex)
            MyResult = DES(MyFoundIndex)
            TSs(MyFoundIndex).Type = MyS.Type
            TSs(MyFoundIndex).Section = MyResult
            TSs(MyFoundIndex).MyColor = MyS.MyColor


            MyS = TSs(MyFoundIndex) : MyS.Section = MyResult : MyS.DES = MyResult : MyS.Name = MyResult
            Optimize_Steel_Beam = True
        Else
            ' Reached only when no candidate passed the filters; MyResult here is a local
            ' variable, so the message only reaches the message box.
            MyResult = "Optimization failed to find a proper steel section."
            MsgBox(MyResult, , "Optimization: Routine failed to find proper reinforcement")
        End If


        Return Optimize_Steel_Beam

    End Function

End Module

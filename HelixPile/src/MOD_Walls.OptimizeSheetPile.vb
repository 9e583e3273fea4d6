Imports System.Collections.Generic
Imports System.Xml.XPath
Imports System.Text.Json
Imports System.Text.Json.Serialization
Imports System.Windows.Forms
Imports DevExpress.XtraReports.UI
Imports TopoMarkMapProjections
Imports MathNet

Partial Module MOD_Walls
    '----------------REDESIGN TIMBER SHEET PILE-----------------
    ''' <summary>
    ''' Picks the lightest sheet pile from the database whose stress check passes (StressCheck &lt;=
    ''' 1), after allowing for corrosion loss TlossCalc on the flange. If KeepSameMan is set, only
    ''' piles from MySH's manufacturer are checked. Returns True only when a pile passes; MySH, MyB
    ''' and MyResult are then replaced.
    ''' </summary>
    Public Function Optimize_Sheet_Pile(ByRef MyW As Wall, ByRef MySH As SheetPile,
                         ByRef MyL As BeamLoad, ByRef MyB As Beam_Check, ByRef MyResult As String,
                                        ByRef MyC As Steel_Code, ByVal KeepSameMan As Boolean, ByRef MyU As Integer,
                                        ByRef TlossCalc As Double, ByRef MyI As ProjectInformation, Optional OverrideFileNumber As Integer = -1) As Boolean

        Dim SLC As New SteelBeamCalculator
        Dim SIZENO As Integer
        Dim index As Integer
        Dim indexCritic As Integer
        Dim SIZE As New List(Of String)
        Dim DD As New List(Of Double)
        Dim LF As New List(Of Double)
        Dim AA As New List(Of Double)
        Dim Man As New List(Of String)

        Dim STRCH() As Double

        Dim SECCheck() As Boolean
        Dim OptimizeSheetPile_Convergence As Boolean = False
        Dim MyManufacturer As String
        Dim TR As New MyXML_Result
        Dim tempbeam As SteelBeam
        Dim tempSheetPile As SheetPile

        ' A MySH of Nothing, or any failure reading Manufacturer, gives "N/A". That switches off
        ' the same-manufacturer filter below, so every manufacturer is searched.
        Try
            MyManufacturer = MySH.Manufacturer
        Catch ex As Exception
            MyManufacturer = "N/A"
        End Try

        ' Fills parallel lists, so one index addresses the same section in SIZE, Man, DD, AA and
        ' LF.
        UpdateSheetPileListFromDatabase_ARRAY(SIZE, Man, DD, AA, LF, MyI.UnitSystem, OverrideFileNumber)
        SIZENO = SIZE.Count - 1

        ' Sections that are never analysed keep SECCheck = False from this ReDim, and the
        ' selection loop skips them. With an empty database SIZENO is -1, the arrays are empty, no
        ' loop runs and the function returns False.
        ReDim STRCH(SIZENO)
        ReDim SECCheck(SIZENO)

        tempbeam = New SteelBeam
        tempSheetPile = New SheetPile

        ' Here we must differentiate between the standard optimization routine and one that only analyzes the same manufacturer. In our optimization routine, we only want to analyze the same manufacturer
        ' as defined in MySH.Manufacturer 

        ' "N/A" forces the search over all manufacturers even when KeepSameMan is True.
        If KeepSameMan = False Or MyManufacturer = "N/A" Then
            For index = 0 To SIZENO

                ' Get the respective sheet pile to check
                Call GetSheetPileFromDatabase(SIZE(index), tempSheetPile, MyI.UnitSystem, True)

                ' Transfer the sheet pile properties over to the standard beam element. In the MOD_Analysis routines, this is done within the MOD_Analysis.Analyze_Beam_Check_Wall() routine. We simply replicate it here.
                Call Transfer_Sheet_To_Beam(tempSheetPile, tempbeam, MyW.Esteel, MyW.FySteel, MyU, MyW.S)

                ' analyze the corrosion
                If TlossCalc > 0 Then

                    ' verify that the loss does not exceed the total thickness
                    If TlossCalc >= tempSheetPile.Tf Then
                        ' A loss at or above the flange thickness leaves no section. Jumping past
                        ' the assignments keeps SECCheck False, so this pile can never be chosen.
                        GoTo CheckNxtSHT
                    Else
                        ' reduce thickness of the flange
                        Dim MyCorrosion As New SheetPileCorrosion
                        ' Example: Tf = 12 and TlossCalc = 2 give Tf_Reduced = 10. Both the
                        ' reduced and the original thickness go to AdjustBeamProperties.
                        Dim Tf_Reduced As Double = tempSheetPile.Tf - TlossCalc
                        Call MyCorrosion.AdjustBeamProperties(tempbeam, Tf_Reduced, tempSheetPile.Tf, TR, MyI)
                    End If
                End If

                ' Analyze the sheet pile
                Call SLC.Analyze_SteelBeamComb(tempbeam, MyL, MyB, MyResult, MyC, MyU, MyW.SteelMatIndex, False, TR, MyI)

                AA(index) = tempbeam.A
                ' In this branch LF is overwritten with the weight of the analysed beam, so the
                ' selection below compares these values rather than the database weights.
                LF(index) = tempbeam.W
                STRCH(index) = MyB.StressCheck
                SECCheck(index) = True
CheckNxtSHT:
            Next index
        Else
            For index = 0 To SIZENO
                ' The manufacturer match ignores case.
                If Man(index).ToUpper = MyManufacturer.ToUpper Then

                    ' Get the respective sheet pile to check
                    Call GetSheetPileFromDatabase(SIZE(index), tempSheetPile, MyI.UnitSystem, True)

                    ' Transfer the sheet pile properties over to the standard beam element. In the MOD_Analysis routines, this is done within the MOD_Analysis.Analyze_Beam_Check_Wall() routine. We simply replicate it here.
                    Call Transfer_Sheet_To_Beam(tempSheetPile, tempbeam, MyW.Esteel, MyW.FySteel, MyU, MyW.S)

                    ' analyze the corrosion
                    If TlossCalc > 0 Then

                        ' verify that the loss does not exceed the total thickness
                        If TlossCalc >= tempSheetPile.Tf Then
                            GoTo CheckNxtSHT2
                        Else

                            ' reduce thickness of the flange
                            Dim MyCorrosion As New SheetPileCorrosion
                            Dim Tf_Reduced As Double = tempSheetPile.Tf - TlossCalc
                            Call MyCorrosion.AdjustBeamProperties(tempbeam, Tf_Reduced, tempSheetPile.Tf, TR, MyI)
                        End If

                        ' Analyze the sheet pile
                    End If
                    Call SLC.Analyze_SteelBeamComb(tempbeam, MyL, MyB, MyResult, MyC, MyU, MyW.SteelMatIndex, False, TR, MyI)

                    STRCH(index) = MyB.StressCheck
                    SECCheck(index) = True
                Else
                    SECCheck(index) = False
                End If
CheckNxtSHT2:
            Next index
        End If

        ' 10 ^ 10 is a starting value above any real weight, so the first passing section always
        ' replaces it. Because the test is <=, an equal weight later in the list wins a tie.
        Dim CritF As Double = 10 ^ 10
        indexCritic = -1
        For index = 0 To SIZENO
            ' Only sections that were analysed and have a utilisation of 1 or less compete.
            If SECCheck(index) = True And STRCH(index) <= 1 Then
                Try
                    If LF(index) <= CritF Then
                        CritF = LF(index)
                        indexCritic = index
                    End If
                Catch ex As Exception

                End Try
            End If
        Next index

        ' indexCritic stays -1 when nothing passes. The function then returns False and leaves
        ' MySH unchanged.
        If indexCritic >= 0 Then
            ' we have a solution!
            Call GetSheetPileFromDatabase(SIZE(indexCritic), tempSheetPile, MyI.UnitSystem, True)

            ' After the loop, MyB and MyResult hold the last candidate analysed. Re-running the
            ' analysis here makes them describe the chosen pile.
            Call Transfer_Sheet_To_Beam(tempSheetPile, tempbeam, MyW.Esteel, MyW.FySteel, MyU, MyW.S)
            If TlossCalc > 0 Then
                Dim MyCorrosion As New SheetPileCorrosion
                Call MyCorrosion.AdjustBeamProperties(tempbeam, tempSheetPile.Tf - TlossCalc, tempSheetPile.Tf, TR, MyI)
            End If
            Call SLC.Analyze_SteelBeamComb(tempbeam, MyL, MyB, MyResult, MyC, MyU, MyW.SteelMatIndex, False, TR, MyI)

            ' Assign sheet thickness
            MySH = tempSheetPile
            OptimizeSheetPile_Convergence = True
        End If

        Return OptimizeSheetPile_Convergence

    End Function
    ''' <summary>
    ''' Same selection as the overload above, but the candidates come from the caller's SHEETS list
    ''' instead of the database, and the chosen pile is SHEETS(indexCritic).
    ''' </summary>
    Public Function Optimize_Sheet_Pile(ByRef MyW As Wall, ByRef MySH As SheetPile,
                         ByRef MyL As BeamLoad, ByRef MyB As Beam_Check, ByRef MyResult As String,
                                        ByRef MyC As Steel_Code, ByVal KeepSameMan As Boolean, ByRef MyU As Integer,
                                        ByRef TlossCalc As Double, ByRef MyI As ProjectInformation, ByRef SHEETS As List(Of SheetPile)) As Boolean

        Dim SLC As New SteelBeamCalculator
        Dim SIZENO As Integer
        Dim index As Integer
        Dim indexCritic As Integer
        Dim SIZE As New List(Of String)
        Dim DD As New List(Of Double)
        Dim LF As New List(Of Double)
        Dim AA As New List(Of Double)
        Dim Man As New List(Of String)

        Dim STRCH() As Double

        Dim SECCheck() As Boolean
        Dim OptimizeSheetPile_Convergence As Boolean = False
        Dim MyManufacturer As String
        Dim TR As New MyXML_Result
        Dim tempbeam As SteelBeam

        Try
            MyManufacturer = MySH.Manufacturer
        Catch ex As Exception
            MyManufacturer = "N/A"
        End Try

        ' Builds the same parallel lists as the database loader, so the loops below keep the same
        ' indexing as in the other overload.
        For index = 0 To SHEETS.Count - 1
            SIZE.Add(SHEETS(index).Designation)
            DD.Add(SHEETS(index).h)
            LF.Add(SHEETS(index).W)
            AA.Add(SHEETS(index).A)
            Man.Add(SHEETS(index).Manufacturer)
        Next index

        SIZENO = SIZE.Count - 1
        ReDim STRCH(SIZENO)
        ReDim SECCheck(SIZENO)
        tempbeam = New SteelBeam

        ' Here we must differentiate between the standard optimization routine and one that only analyzes the same manufacturer. In our optimization routine, we only want to analyze the same manufacturer
        ' as defined in MySH.Manufacturer 

        ' "N/A" forces the search over all manufacturers even when KeepSameMan is True.
        If KeepSameMan = False Or MyManufacturer = "N/A" Then
            For index = 0 To SIZENO
                ' Get the respective sheet pile to check
                Dim tempSheetPile As New SheetPile
                tempSheetPile = SHEETS(index)

                ' Transfer the sheet pile properties over to the standard beam element. In the MOD_Analysis routines, this is done within the MOD_Analysis.Analyze_Beam_Check_Wall() routine. We simply replicate it here.
                Call Transfer_Sheet_To_Beam(tempSheetPile, tempbeam, MyW.Esteel, MyW.FySteel, MyU, MyW.S)

                ' analyze the corrosion
                If TlossCalc > 0 Then

                    ' verify that the loss does not exceed the total thickness
                    If TlossCalc >= tempSheetPile.Tf Then
                        ' A loss at or above the flange thickness skips the pile, and SECCheck
                        ' stays False.
                        GoTo CheckNxtSHT
                    Else
                        ' reduce thickness of the flange
                        Dim MyCorrosion As New SheetPileCorrosion
                        Dim Tf_Reduced As Double = tempSheetPile.Tf - TlossCalc
                        Call MyCorrosion.AdjustBeamProperties(tempbeam, Tf_Reduced, tempSheetPile.Tf, TR, MyI)
                    End If

                    ' Analyze the sheet pile
                End If
                Call SLC.Analyze_SteelBeamComb(tempbeam, MyL, MyB, MyResult, MyC, MyU, MyW.SteelMatIndex, False, TR, MyI)

                AA(index) = tempbeam.A
                LF(index) = tempbeam.W
                STRCH(index) = MyB.StressCheck
                SECCheck(index) = True
CheckNxtSHT:
            Next index
        Else
            For index = 0 To SIZENO
                ' The manufacturer match ignores case.
                If Man(index).ToUpper = MyManufacturer.ToUpper Then

                    ' Get the respective sheet pile to check
                    Dim tempSheetPile As New SheetPile
                    tempSheetPile = SHEETS(index)

                    ' Transfer the sheet pile properties over to the standard beam element. In the MOD_Analysis routines, this is done within the MOD_Analysis.Analyze_Beam_Check_Wall() routine. We simply replicate it here.
                    Call Transfer_Sheet_To_Beam(tempSheetPile, tempbeam, MyW.Esteel, MyW.FySteel, MyU, MyW.S)

                    ' analyze the corrosion
                    If TlossCalc > 0 Then

                        ' verify that the loss does not exceed the total thickness
                        If TlossCalc >= tempSheetPile.Tf Then
                            GoTo CheckNxtSHT2
                        Else

                            ' reduce thickness of the flange
                            Dim MyCorrosion As New SheetPileCorrosion
                            Dim Tf_Reduced As Double = tempSheetPile.Tf - TlossCalc
                            Call MyCorrosion.AdjustBeamProperties(tempbeam, Tf_Reduced, tempSheetPile.Tf, TR, MyI)
                        End If

                        ' Analyze the sheet pile
                    End If
                    Call SLC.Analyze_SteelBeamComb(tempbeam, MyL, MyB, MyResult, MyC, MyU, MyW.SteelMatIndex, False, TR, MyI)

                    STRCH(index) = MyB.StressCheck
                    SECCheck(index) = True
                Else
                    SECCheck(index) = False
                End If
CheckNxtSHT2:
            Next index
        End If

        ' Ties on weight go to the later index, because the test is <=.
        Dim CritF As Double = 10 ^ 10
        indexCritic = -1
        For index = 0 To SIZENO
            If SECCheck(index) = True And STRCH(index) <= 1 Then
                Try
                    If LF(index) <= CritF Then
                        CritF = LF(index)
                        indexCritic = index
                    End If
                Catch ex As Exception

                End Try
            End If
        Next index

        ' With no passing section the function returns False and MySH keeps its value.
        If indexCritic >= 0 Then
            ' we have a solution!
            Dim tempSheetPile As SheetPile = SHEETS(indexCritic)

            Call Transfer_Sheet_To_Beam(tempSheetPile, tempbeam, MyW.Esteel, MyW.FySteel, MyU, MyW.S)
            If TlossCalc > 0 Then
                Dim MyCorrosion As New SheetPileCorrosion
                Call MyCorrosion.AdjustBeamProperties(tempbeam, tempSheetPile.Tf - TlossCalc, tempSheetPile.Tf, TR, MyI)
            End If
            Call SLC.Analyze_SteelBeamComb(tempbeam, MyL, MyB, MyResult, MyC, MyU, MyW.SteelMatIndex, False, TR, MyI)

            ' Assign sheet thickness
            MySH = tempSheetPile
            OptimizeSheetPile_Convergence = True
        End If

        Return OptimizeSheetPile_Convergence

    End Function
    ''' <summary>
    ''' Returns the database sheet piles, filtered to MySH's manufacturer when KeepSameMan is set
    ''' and a manufacturer could be read. Order follows the loader's list.
    ''' </summary>
    Public Function ReturnListOfSheetpiles(ByRef MySH As SheetPile, KeepSameMan As Boolean, ByRef MyI As ProjectInformation, Optional OverrideFileNumber As Integer = -1) As List(Of SheetPile)


        ' Developer Notes: This function returns a full list of sheet piles in the order of lowest weight to the highest weight

        ' First, we obtain a full & ordered list of sheep piles and their respective designations and weights

        Dim MySheetPiles As New List(Of SheetPile)
        Dim sht As SheetPile

        Dim SLC As New SteelBeamCalculator
        Dim SIZENO As Integer
        Dim index As Integer
        Dim SIZE As List(Of String) = New List(Of String)       ' an array holding the names of different sizes
        Dim DD As List(Of Double) = New List(Of Double)         ' An array holding the design depths (height) of each sheet
        Dim LF As List(Of Double) = New List(Of Double)         ' An array holding the design total weoght of each sheet
        Dim AA As List(Of Double) = New List(Of Double)         ' An array holding the design areas of each sheet
        Dim Man As List(Of String) = New List(Of String)        ' An array holding the manufacturers of each sheet

        Dim STRCH() As Double               ' An array holding the calculated stresses for each section
        Dim MyManufacturer As String

        ' A MySH of Nothing gives "N/A", which returns piles from every manufacturer.
        Try
            MyManufacturer = MySH.Manufacturer
        Catch ex As Exception
            MyManufacturer = "N/A"
        End Try

        UpdateSheetPileListFromDatabase_ARRAY(SIZE, Man, DD, AA, LF, MyI.UnitSystem, OverrideFileNumber)
        SIZENO = SIZE.Count - 1
        ReDim STRCH(SIZENO)

        ' Here we must differentiate between the standard optimization routine and one that only analyzes the same manufacturer. In our optimization routine, we only want to analyze the same manufacturer
        ' as defined in MySH.Manufacturer 

        If KeepSameMan = False Or MyManufacturer = "N/A" Then
            For index = 0 To SIZENO
                sht = New SheetPile
                ' Get the respective sheet pile to check
                Call GetSheetPileFromDatabase(SIZE(index), sht, MyI.UnitSystem, True)
                MySheetPiles.Add(sht)
            Next index
        Else
            For index = 0 To SIZENO
                ' The manufacturer match ignores case.
                If Man(index).ToUpper = MyManufacturer.ToUpper Then

                    Dim SHT2 = New SheetPile

                    ' Get the respective sheet pile to check
                    Call GetSheetPileFromDatabase(SIZE(index), SHT2, MyI.UnitSystem, True)

                    ' Add the sheet pile to the list
                    MySheetPiles.Add(SHT2)

                End If
            Next index
        End If

        Return MySheetPiles

    End Function
    ''' <summary>
    ''' Returns steel beams from the member database. When KeepSameBeamDepth is set, only beams of
    ''' MyS's Type whose depth lies within MyS.D - Dminus to MyS.D + Dplus are returned.
    ''' </summary>
    Public Function ReturnListOfSteelBeams(ByRef MyS As SteelBeam, KeepSameBeamDepth As Boolean, KeepWithinLimits As Boolean, Dplus As Double, Dminus As Double,
                                        ByVal MyU As Integer, ByRef MyI As ProjectInformation, ByRef MyStandard As Integer, Optional DiagonalSizeLimits As List(Of Double) = Nothing, Optional KLR_MAX As Double = -1) As List(Of SteelBeam)

        ' This function returns a full list of SteelBeams in the order of lowest weight to the highest weight

        ' First, we obtain a full & ordered list of steel beams and their respective designations and weights

        Dim MySteelBeams As New List(Of SteelBeam)
        Dim sht As SteelBeam

        Dim SIZENO As Integer
        Dim index As Integer
        Dim SIZEA() As String
        Dim DD() As Double
        Dim LF() As Double
        Dim AA() As Double
        Dim TypeIds() As Integer

        Dim STRCH() As String

        Dim DMAX As Double
        Dim dmin As Double
        Dim Beamtype As Integer = 1

        ' A type 3 member asks the loader for Beamtype -1; every other type asks for 1.
        If MyS.Type = 3 Then
            Beamtype = -1
        End If

        ' 8-6-2021: Convert diagnoal sizing limits (if defined) to current units. These limits are always saved in meter or inches
        Dim DiagLimits_CRNTunits As List(Of Double)
        ' The limits are scaled by ConvLD into current units. For example, 0.3 with ConvLD = 1000
        ' becomes 300. When no limits are given, the loader receives Nothing.
        If DiagonalSizeLimits IsNot Nothing Then
            DiagLimits_CRNTunits = New List(Of Double)
            For i = 0 To DiagonalSizeLimits.Count - 1
                DiagLimits_CRNTunits.Add(DiagonalSizeLimits(i) * MyI.ConvLD)
            Next i
        End If
        UpdateBeamListFromDataBase_ARRAY(SIZEA, DD, LF, AA, TypeIds, MyStandard, ReadMetricSteelMemberDatabase, Beamtype, MyU, ReadCanadianSteelMemberDatabase, DiagLimits_CRNTunits)

        '8-6-2021: moved up, fixing bug
        SIZENO = SIZEA.GetUpperBound(0)

        'We will have to remove the first member from the list
        If SIZEA(0) = "" Then
            ' The empty first entry is removed by shifting every later entry down one place, and
            ' the arrays are shortened by one.
            Array.Copy(SIZEA, 1, SIZEA, 0, SIZENO)
            Array.Copy(DD, 1, DD, 0, SIZENO)
            Array.Copy(LF, 1, LF, 0, SIZENO)
            Array.Copy(AA, 1, AA, 0, SIZENO)
            Array.Copy(TypeIds, 1, TypeIds, 0, SIZENO)
            SIZENO = SIZENO - 1
            ReDim Preserve SIZEA(SIZENO)
            ReDim Preserve DD(SIZENO)
            ReDim Preserve LF(SIZENO)
            ReDim Preserve AA(SIZENO)
            ReDim Preserve TypeIds(SIZENO)

        End If

        ' The bound is re-read so the loops cover the arrays as they are now.
        SIZENO = SIZEA.GetUpperBound(0)
        ReDim STRCH(SIZENO)
        ' The window is inclusive at both ends. Example: D = 500, Dminus = 50 and Dplus = 100
        ' keep depths from 450 to 600.
        dmin = MyS.D - Dminus
        DMAX = MyS.D + Dplus

        If KeepSameBeamDepth = False Then
            If KeepWithinLimits = False Then
                For index = 0 To SIZENO
                    ' Get the respective steel beam to check
                    sht = New SteelBeam
                    Call GetSteelBeamFromDataBaseNew(SIZEA(index), sht, ReadMetricSteelMemberDatabase, MyU, False)
                    MySteelBeams.Add(sht)
                Next index
            Else
                For index = 0 To SIZENO
                    ' Get the respective steel beam to check
                    Dim sht2 As New SteelBeam
                    Call GetSteelBeamFromDataBaseNew(SIZEA(index), sht2, ReadMetricSteelMemberDatabase, MyU, False)

                    ' The depth test uses DD from the loader's arrays, at the same index as SIZEA.
                    If DD(index) >= dmin And DD(index) <= DMAX Then
                        If sht2.Type = MyS.Type Then
                            MySteelBeams.Add(sht2)
                        End If
                    End If
                Next index
            End If
        Else
            KeepWithinLimits = True
            For index = 0 To SIZENO
                ' Get the respective steel beam to check
                Dim sht3 As New SteelBeam
                Call GetSteelBeamFromDataBaseNew(SIZEA(index), sht3, ReadMetricSteelMemberDatabase, MyU, False)

                If DD(index) >= dmin And DD(index) <= DMAX Then
                    ' Only beams of the same Type as MyS are kept.
                    If sht3.Type = MyS.Type Then
                        If DD(index) >= dmin And DD(index) <= DMAX Then
                            MySteelBeams.Add(sht3)
                        End If
                    End If
                End If
            Next index
        End If

        Return MySteelBeams

    End Function
    ''' <summary>
    ''' Re-sizes a timber pile by trying each diameter in DiamtList against the governing moment and
    ''' axial load, and keeping the smallest one that passes. When OptAsk is set, the user chooses
    ''' instead. Only on success is MyW.W set and True returned.
    ''' </summary>
    Public Function Redesign_Wall_TimberSheetPile(ByRef MyW As Wall, ByVal nCritL As Integer, ByVal iCritL As Integer, ByVal nCritR As Integer, ByVal iCritR As Integer,
                                ByVal LuXL As Double, ByVal LuXR As Double, ByVal MyS_Code As Integer, ByVal MyR As DEEP_Redesign, ByRef MyU As Integer,
                                ByRef DS As DesignSection, ByRef Windex As Integer, ByRef MyWres As WallResults, ByRef OptAsk As Boolean, ByRef p3 As Project3D_Deep) As Object

        ' WE HAVE ALREADY DETERMINED THAT THIS TIMBER PILE IS NOT ADEQUATE FOR OUR ANCHORED WALL. THIS ROUTINE JUST ADJUSTS THE DIAMETER OF THE TIMBER PILE TO THE MINIMUM REQUIRED WHICH PASSES
        ' THE GOVERNING NOMINAL AXIAL LOAD & NOMINAL MOMENT ENVELOPES

        ' we assume that the reason for the failure is axial load failure (we check the stress).

        ' Modifications December 6, 2012: We must verify that this is really the problem!! we must design the pile for the combined scenario of nominal moment & load. Therefore, we have to read both
        ' results form the left and the right of the wall and see which one is worse.

        Dim MyL1 As New Beam_Check
        Dim MyL2 As New Beam_Check
        Dim ML0 As New BeamLoad
        Dim ML1 As New BeamLoad

        Dim TestString As String = ""

        Dim TR As New MyXML_Result
        Dim Redesign_Wall_TimberPile_Convergence As Boolean
        Dim DiamtList As New List(Of Double)
        ' The candidates are in ascending order. The smallest-passing selection below relies on
        ' this order.
        DiamtList.Add(1.5)
        DiamtList.Add(2)
        DiamtList.Add(3)
        DiamtList.Add(4)
        DiamtList.Add(5)
        DiamtList.Add(6)

        Dim MyB As Beam_Check
        Dim iCrit As Integer
        Dim nCrit As Integer
        Dim Index As Integer
        Dim DiamTest As Double
        Dim TPD As TimberPileSTRdesign
        Dim UtilityList As List(Of Double)
        Dim ML As New BeamLoad
        Dim myD As Double
        Dim TestInt As Integer
        Dim DIAM0() As Integer
        Dim DIAMS() As Double
        Dim DNAMES() As String
        Dim AllS() As String
        Dim Critical_Utility_Index As Integer
        Dim IU_Index As Integer
        Dim UnitCalibrId As Integer
        Dim Units2Use As ModMain.UnitConversion
        Dim DiamtWidth As Double
        Dim DiamIX As Double
        Dim Critical_Shear As Double
        Dim DiamX As Double

        If DS.ProjectInfo.UnitSystem > 1 Then
            UnitCalibrId = 1
            Units2Use = DetermineUnitConvertor(UnitCalibrId, DS.ProjectInfo.UnitSystem)
            For Each DiamTest In DiamtList
                DiamX = Math.Round(DiamTest * Units2Use.Dx, Units2Use.rDx)
            Next
        End If

        ' Left side of the wall
        MyL1.Kx = 1
        MyL1.Ky = 1
        MyL1.CmX = 1
        MyL1.CmY = 1
        MyL1.Cb = 1
        MyL1.AnA = 90
        MyL1.AnB = 0
        MyL1.Lx = LuXL
        MyL1.Ly = 0
        MyL1.Lb = 0
        MyL1.IncludeWeight = False
        ML0.Mx = Math.Abs(MyWres.RES.M(iCritL, nCritL))
        ML0.P = MyWres.RES.P(iCritL, nCritL)

        ' Right side of the wall
        MyL2.Kx = 1
        MyL2.Ky = 1
        MyL2.CmX = 1
        MyL2.CmY = 1
        MyL2.Cb = 1
        MyL2.AnA = 90
        MyL2.AnB = 0
        MyL2.Lx = LuXR
        MyL2.Ly = 0
        MyL2.Lb = 0
        MyL2.IncludeWeight = False
        ML1.Mx = Math.Abs(MyWres.RES.M(iCritR, nCritR))
        ML1.P = MyWres.RES.P(iCritR, nCritR)

        MyB = New Beam_Check
        Dim WallSheet = MyW.Sheet
        ' On equal stress checks the right side governs.
        If MyL2.StressCheck >= MyL1.StressCheck Then
            MyB = MyL2
            iCrit = iCritR
            nCrit = nCritR
        Else
            MyB = MyL1
            iCrit = iCritL
            nCrit = nCritL
        End If

        ' Whether this design is an SLS or ULS design has already been determined.
        ' Retrieve the FS value from stage list.

        Dim FS As Double = DS.Staging(Windex).S(nCrit).FS_STR_Wall
        ' FS comes from the governing stage nCrit. A service code sets it to 1, so loads are used
        ' unfactored.
        Dim structural As Boolean
        If TimberCodes(DS.TimberCodeIndex).IsService = True Then
            FS = 1.0#
        End If

        'Determine Nominal Moment
        TPD = New TimberPileSTRdesign
        Dim TR2 As New Wall
        Critical_Shear = Math.Max(Math.Abs(MyWres.RES.VI(iCrit, nCrit)), Math.Abs(MyWres.RES.VJ(iCrit, nCrit)))

        ' Example: M = -120 with FS = 1.5 gives Mx = 180. The moment is taken as a magnitude,
        ' while P keeps its sign.
        ML.Mx = Math.Abs(MyWres.RES.M(iCrit, nCrit) * FS)
        ML.P = MyWres.RES.P(iCrit, nCrit) * FS

        UtilityList = New List(Of Double)
        ' structural is True only for WallConditions = 1; otherwise it stays False.
        If DS.Staging(Windex).S(nCrit).WallConditions = 1 Then structural = True
        For Index = 0 To DiamtList.Count - 1
            DiamTest = DiamtList(Index)
            myD = p3.GeneralInfo.ConvLD
            DiamX = myD * DiamTest
            TR = New MyXML_Result
            Call TPD.Analyze(TR, DiamTest, DiamX, MyB.Lx, ML, MyB, DS.ProjectInfo, p3.Timber(MyW.TimberMatIndex), TimberCodes(DS.TimberCodeIndex), myD, 1, MyB.Lx, False, structural, False, 0, 0)

            ' UtilityList index matches DiamtList index. MyB is reused, so its StressCheck is read
            ' straight after each analysis.
            UtilityList.Add(MyB.StressCheck)
        Next Index

        ' Now we develop a sorted list of the pile diameters. this is done by defining the critical utility
        ' We select the smallest pile which passes.

        IU_Index = -1
        Critical_Utility_Index = -1
        TestInt = DiamtList.Count - 1
        For Index = 0 To TestInt
            ' A diameter passes only with a utilisation above 0 and at most 1. A zero result does
            ' not count as a pass.
            If UtilityList(Index) <= 1 And UtilityList(Index) > 0 Then
                IU_Index = IU_Index + 1
                ReDim Preserve DIAM0(IU_Index)
                ReDim Preserve DIAMS(IU_Index)
                ReDim Preserve DNAMES(IU_Index)
                ' The first passing diameter sets DiamtWidth, and only an equal or smaller one can
                ' replace it. With the ascending list, the smallest passing diameter is kept.
                DiamIX = DiamtList(Index) * DS.ProjectInfo.ConvLD
                If IU_Index = 0 Then
                    DiamtWidth = DiamIX
                End If
                ' DIAM0 stores the DiamtList index, so a row chosen later maps back to a diameter.
                DIAM0(IU_Index) = Index
                DIAMS(IU_Index) = DiamtList(Index) * DS.ProjectInfo.ConvLD
                DNAMES(IU_Index) = CStr(DIAMS(IU_Index)) + ", Stress check= " + CStr(Math.Round(UtilityList(Index), 3))
                Try
                    If DiamIX <= DiamtWidth Then
                        DiamtWidth = DiamIX
                        Critical_Utility_Index = Index
                    End If
                Catch ex As Exception

                End Try
            End If
        Next Index

        If Critical_Utility_Index >= 0 Then
            TestInt = 10
            Call SortListRedesignList(DIAMS, DIAM0, DNAMES, TestInt, DS.ProjectInfo, AllS, False)
        End If

        If OptAsk Then
            If Critical_Utility_Index >= 0 Then
                TestInt = 0
                Dim NewoptASK As New FRM_OptimizeSlabsSelect(DIAM0, DIAMS, AllS, TestInt, "Timber sheet pile thickness optimization")
                ' The chosen row is turned back into a DiamtList index through DIAM0.
                Critical_Utility_Index = If(NewoptASK.MyVAL >= 0, DIAM0(NewoptASK.MyVAL), -1)
            Else
                ' The failure message appears only when OptAsk is set and RunInSilentMode is
                ' False.
                TestString = "Optimization failed to find a proper timber sheet pile section."
                If RunInSilentMode = False Then
                    MsgBox(TestString, MsgBoxStyle.OkOnly, "Optimization: Routine failed to find proper timber sheet thickness")
                End If
            End If
        End If

        ' Here, we just assign the minimum diameter for the wall capacity to be passed to the MyW. Later, the wall will be redesigned and checked for shear & top-deflection
        If Critical_Utility_Index >= 0 Then
            Redesign_Wall_TimberPile_Convergence = True
            ' MyW.W is changed only on success. Otherwise the function returns False and the wall
            ' is left as it was.
            MyW.W = DiamtList(Critical_Utility_Index) * DS.ProjectInfo.ConvDX
        End If

        Return Redesign_Wall_TimberPile_Convergence
    End Function

End Module

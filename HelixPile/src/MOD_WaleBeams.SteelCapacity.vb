' Computes forces, self-weights and section capacities for the wale beams of an excavation support
' model. SolvePointLoads turns a reaction R and span L into span moment, support moment and shear
' for one of eight load arrangements. The setter functions pick unbraced length, self-weight and
' axial load from switches held on the WaleBeam instance. CalculateCapacity copies the per-stage
' factors into MyFS, flags live-load stages, then dispatches by WalerSectionType to the steel,
' concrete or timber routine. Each steel routine builds a span row and a support row per stage
' from the per-stage demand arrays, runs every row through SteelBeamCalculator, and writes the
' governing ratios and capacities back into per-stage arrays, with the instance field nBeams used
' to split loads and then to rescale capacities.
Partial Module MOD_WaleBeams

#Region "Wale Beam Class, a simple supported solution, no end fixity"
    Partial Public Class WaleBeam

        ''' <summary>
        ''' Returns span moment, support moment and end shear through the ByRef arguments, with the
        ''' case picked by Type1, and logs each formula when MyScratch is given. Msup is built
        ''' positive, or as -Mspan in case 6, and negated once at the end. For cases 2 to 5 with
        ''' positive R and L, the returned Msup is therefore negative while Mspan is positive.
        ''' </summary>
        Public Sub SolvePointLoads(ByVal R As Double, ByVal L As Double, ByVal Type1 As Integer, ByRef Mspan As Double, ByRef Msup As Double, ByRef V As Double, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter)

            ' V equals R in every case except 1 and 7, which return half of R. A Type1 outside 0
            ' to 7 matches no case, so Mspan and V keep the caller's values, while the final line
            ' still flips the sign of the incoming Msup.
            Select Case Type1   'description obtain from SAP, shear at the end is always R, so these cases differ only in the definition of moment
                Case 0   '  "Both End Shear", Two point Loads at endpoint , for strutted wales
                    Mspan = 0.5 * R * L
                    Msup = 0.0
                    V = R
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("             Mspan= 0.5 * R * L = " & Mspan)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("             Msup= " & Msup * -1)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("             V= R= " & V)
                Case 1  '  All the load concentrated at the Middle of the span, continuous double strutted wale (For Fixed supports) 
                    Mspan = 0.5 * R * L
                    Msup = 0.0
                    V = 0.5 * R
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("             Mspan= 0.5 * R * L = " & Mspan)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("             Msup= " & Msup * -1)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("             V= 0.5 * R= " & V)

                Case 2   '  Intermediate Strut, continuous wales  
                    Mspan = 0.5 * R * L
                    Msup = R * L
                    V = R
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("             Mspan= 0.5 * R * L = " & Mspan)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("             Msup= R * L = " & Msup * -1)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("             V= R= " & V)

                Case 3   '  One End Fixed, one End 3 Sided, Five point Loads
                    ' Example: R = 10 and L = 3 give Mspan = 0.187 * 30 = 5.61. They give Msup =
                    ' 15 before the final sign flip and -15 after it, and V = 10.
                    Mspan = 0.187 * R * L
                    Msup = 0.5 * R * L
                    V = R
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("             Mspan= 0.187 * R * L = " & Mspan)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("             Msup= 0.5 * R * L = " & Msup * -1)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("             V= R= " & V)

                Case 4   '  Both End Fixed, Five point Loads
                    Mspan = 0.2 * R * L
                    Msup = 0.5 * R * L
                    V = R
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("             Mspan= 0.2 * R * L = " & Mspan)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("             Msup= 0.5 * R * L = " & Msup * -1)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("             V= R= " & V)

                Case 5   '  One End Fixed, Five point Loads
                    Mspan = 0.164 * R * L
                    Msup = 0.5 * R * L
                    V = R
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("             Mspan= 0.164 * R * L = " & Mspan)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("             Msup= 0.5 * R * L = " & Msup * -1)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("             V= R= " & V)

                Case 6   '  End reaction only, offset from pile
                    ' SupportOffset is an instance member, so L plays no part here. Setting Msup
                    ' to -Mspan makes the final negation return it equal to Mspan, e.g. R = 10 and
                    ' SupportOffset = 0.4 give both as 4. No Msup line is logged for this case.
                    Mspan = R * SupportOffset
                    Msup = -Mspan
                    V = R
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("             Mspan= R * Offset from pile = " & Mspan)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("             V= R= " & V)

                Case 7   '  Propped-Cantilever Beam, Point Load
                    Mspan = 0.25 * R * L
                    Msup = 0.0
                    V = R / 2
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("             Mspan= 0.25 * R * L = " & Mspan)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("             Msup= " & Msup * -1)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("             V= R/2= " & V)
            End Select

            ' The flip must stay after the Select: the scratch lines print Msup * -1, which is
            ' only the returned value because this negation comes later.
            Msup = Msup * -1
        End Sub

        ''' <summary>
        ''' Returns the weak-axis unbraced length chosen by TypeUnbracedY: the support's S, the
        ''' staged wall's S, or LuserY. The support value is read first as the default, so any other
        ''' TypeUnbracedY returns it. Supportindex must therefore be a valid index into DS.Supports
        ''' even when case 1 or 2 is chosen.
        ''' </summary>
        Public Function SetMyUnbracedLy(ByRef DS As DesignSection) As Double
            Dim temp As Double
            temp = DS.Supports(Supportindex).S
            Select Case TypeUnbracedY
                Case 0
                    temp = DS.Supports(Supportindex).S 'support unbraced points
                Case 1
                    temp = DS.Staging(Wallindex).MyWall.S() 'support unbraced points, excavation steps
                Case 2
                    temp = LuserY   'sid
            End Select
            Return temp
        End Function

        ''' <summary>
        ''' Dispatches to the weight routine for the section at Index in the list matching
        ''' WalerSectionType. Timber sections use their own GetWeight instead of SetDeadLoadBase.
        ''' Any other WalerSectionType reaches End Function without a Return, so the function yields
        ''' 0.
        ''' </summary>
        Public Function SetDeadLoad(ByRef MyI As ProjectInformation, ByRef WLS As List(Of WaleSection), ByRef P3 As Project3D_Deep) As Double
            Select Case WalerSectionType 'a value from 0 to 2 corresponding to Wale beams, Hydraulic wales, Timber Wales 
                Case 1
                    Return SetDeadLoadBase(MyI, P3.HydraulicWalers(Index))
                Case 0
                    Return SetDeadLoadBase(MyI, WLS(Index), P3)
                Case 2
                    Return P3.TimberWalerSections(Index).GetWeight(P3.Timber, P3.GeneralInfo)
            End Select
        End Function

        ''' <summary>
        ''' Self-weight per length of a steel (Type 0) or concrete (Type 1) wale, converted by
        ''' MyI.ConvWLtoF. Steel takes the weight of the beam shape. Any other Type leaves Wt at 0,
        ''' so 0 is returned.
        ''' </summary>
        Public Function SetDeadLoadBase(ByRef MyI As ProjectInformation, ByRef WLS As WaleSection, ByRef P3 As Project3D_Deep) As Double
            Dim MultiBeamF As Double = 1.0
            Dim Wt As Double = 0
            Select Case WLS.Type
                Case 0
                    If WLS.Type = 1 Then
                        If WLS.Type = 3 Then
                            If WLS.UseMultipleBeams = True Then
                                MultiBeamF = Math.Min(WLS.nBeams, 2)
                                MultiBeamF = MultiBeamF * 0.5
                            End If
                        Else
                            If WLS.UseMultipleBeams Then MultiBeamF = WLS.nBeams
                        End If
                    End If
                    Wt = WLS.BM.W  'Change unit, correct for weight of multiple beams
                Case 1
                    ' Area times the unit weight of the concrete at ConcMatIndex times ConvDX
                    ' squared; the result is also stored in WLS.SL.W. Example with unit factors of
                    ' 1: A = 0.5 and g = 24 give 12.
                    Wt = WLS.SL.A * P3.Concrete(WLS.ConcMatIndex).g * (MyI.ConvDX ^ 2)
                    WLS.SL.W = Wt
            End Select
            ' SL.W keeps the value from before this division and the unit conversion, while the
            ' returned weight has had both applied; on the concrete path MultiBeamF stays 1.0.
            Wt = Wt / MultiBeamF  'Change unit, correct for weight of multiple beams
            Wt = Wt * MyI.ConvWLtoF
            Return Wt
        End Function

        ''' <summary>
        ''' Hydraulic wale weight per length: the main section's weight shared among nBeams when
        ''' UseMultipleBeams is set, then unit-converted. Example: W = 60, nBeams = 2 and ConvWLtoF
        ''' = 1 give 30.
        ''' </summary>
        Public Function SetDeadLoadBase(ByRef MyI As ProjectInformation, ByRef WLS As HydraulicWale) As Double
            Dim MultiBeamF As Double = 1.0

            If WLS.UseMultipleBeams Then MultiBeamF = WLS.nBeams

            Return (WLS.MainSection.W / MultiBeamF) * MyI.ConvWLtoF
        End Function

        ''' <summary>
        ''' Axial force for the wale, chosen by Ntype: none, a percentage of the support's Fx at
        ''' index MyN, or the user value Nuser. Example: Fx(MyN) = 200 with Npercent = 25 gives 50.
        ''' Any Ntype other than 0 to 2 leaves Nloadi at its default 0.
        ''' </summary>
        Public Function SetAxialLoad(ByRef DS As DesignSection, ByRef MyN As Integer) As Double
            Dim Nloadi As Double

            Select Case Ntype
                Case 0  'axial load neglected, wale is yielding
                    Nloadi = 0.0
                Case 1   'Use the Support Load as direct input of AxIal for stress analysis
                    Nloadi = DS.Supports(Supportindex).Fx(MyN) * Npercent / 100.0
                Case 2  'Use the user-defined value as Direct input into stress analysis
                    Nloadi = Nuser
            End Select

            Return Nloadi
        End Function

        ''' <summary>
        ''' Runs the section check for the wale at Index. The steel routines may overwrite entries
        ''' of FS_STR. MyFS is filled before the dispatch, so it keeps the factors as they were
        ''' passed. Only the timber routine receives STG_b, and only the steel routines receive
        ''' DoubleChannel.
        ''' </summary>
        Public Sub CalculateCapacity(ByRef iDS1 As Integer, ByRef iWB As Integer, ByRef MySC As Steel_Code, ByRef MyC As ConcreteCode, ByRef MCONC() As StructuralMaterial, ByRef MSTL() As StructuralMaterial, _
                                     ByRef MREB() As StructuralMaterial, ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef FS_STR As Double(), ByRef WaleSections As List(Of WaleSection), ByRef P3 As Project3D_Deep)

            Dim MyResult As String
            Dim i As Integer
            Dim DoubleChannel As Boolean
            ' The loop indexes MyFS, STG_b and DS.Staging(0).S by every index of FS_STR, so all of
            ' them must be at least that long; STG_b holds GetNumberOfStages + 1 entries.
            Dim STG_b(DS.GetNumberOfStages) As Boolean
            For i = 0 To FS_STR.GetUpperBound(0)
                MyFS(i) = FS_STR(i)
                ' Only the first staging entry is consulted. Stages whose WallConditions is 1 are
                ' flagged True and the rest stay False.
                If DS.Staging(0).S(i).WallConditions = 1 Then STG_b(i) = True  'Apply Live load in Excavation

            Next

            Dim tempDir As String
            Dim JobName As String

            Select Case WalerSectionType
                Case 1
                    'Steel Hydraulic Wale
                    CalculateSteelCap(P3.HydraulicWalers(Index), MyResult, MySC, MSTL, MyI, FS_STR, tempDir, JobName, DoubleChannel)

                Case 0
                    If WaleSections(Index).Type = 0 Then  'Steel Wale

                        If WaleSections(Index).Type = 0 Then    'W-shape
                            ' DoubleChannel becomes True only for a channel section that is used
                            ' as exactly two beams.
                            If WaleSections(Index).IsChannel = True And WaleSections(Index).UseMultipleBeams = True AndAlso WaleSections(Index).nBeams = 2 Then DoubleChannel = True
                        End If
                        CalculateSteelCap(P3.WaleSections(Index), MyResult, MySC, MSTL, MyI, FS_STR, tempDir, JobName, DoubleChannel, P3)

                    ElseIf WaleSections(Index).Type = 1 Then 'Concrete wale
                        tempDir = CaverTempFilesDirectory
                        If WriteTemporaryFilesInMyDocuments = True Then tempDir = CaverTempFilesDirectory
                        CalculateConcreteCap(WaleSections(Index), MyResult, MyC, MCONC, MREB, MyI, FS_STR, DS, tempDir, JobName)
                    End If

                    'Timber Wale
                Case 2
                    ' The timber code is picked by DS.TimberCodeIndex. The timber routine receives
                    ' STG_b, the per-stage flags built above.
                    CalculateTimberCap(P3.TimberWalerSections(Index), MyResult, MOD_TimberDesign.TimberCodes(DS.TimberCodeIndex), P3.Timber, MyI, FS_STR, STG_b)

            End Select
        End Sub

        ''' <summary>
        ''' Checks a steel wale at every stage: stage i gives row 2i for the span and row 2i + 1 for
        ''' the support. After analysis the rows are reduced to one governing result per stage.
        ''' Loads are divided by nBeams before analysis and capacities multiplied by it afterwards,
        ''' so the results refer to the whole group of beams. E and Fy come from P3.Steel at the
        ''' section's SteelMatIndex.
        ''' </summary>
        Public Sub CalculateSteelCap(ByRef WS As WaleSection, ByRef MyResult As String, ByRef MyC As Steel_Code, ByRef MSTL() As StructuralMaterial, ByRef MyI As ProjectInformation, ByRef FS_DL() As Double, _
                                         ByVal tempDir As String, ByVal JobName As String, ByRef IsDoubleChannelB As Boolean, ByRef P3 As Project3D_Deep)

            Dim nColumns As Integer  'Number of steps
            Dim nA As Integer  'Actual number of beams for analysis, there is an A and A beam for each combination
            'Only one set of moments from the SAP model is passed for analysis
            'For the analysis the set is repeated as moment and as auxiliary moment

            If WS.UseMultipleBeams Then
                ' nBeams is an instance field: when UseMultipleBeams is False it keeps whatever
                ' value it already held. When it is set here, Math.Max keeps it at 1 or more.
                nBeams = Math.Max(WS.nBeams, 1)
            End If
            Dim nBeamsd As Integer
            nBeamsd = nBeams

            nColumns = IsActive.GetUpperBound(0)
            ' Example: IsActive indexed 0 to 3 gives nColumns = 3 and nA = 8, so stage 2 uses rows
            ' 4 (span) and 5 (support).
            nA = (nColumns + 1) * 2

            Dim BC(nA - 1) As Beam_Check
            Dim bm(nA - 1) As SteelBeam

            Dim BL(nA - 1) As BeamLoad
            Dim Mtypei(nA - 1) As Integer
            Dim SectionTypei(nA - 1) As Integer
            Dim DesRef(nA - 1) As String
            Dim SBC As SteelBeamCalculator
            Dim iA As Integer
            Dim i As Integer
            Dim R3 As Integer
            Dim MyXMLa(nA - 1) As MyXML_Result
            Dim sXml As String

            For i = 0 To nColumns

                iA = i * 2

                bm(iA) = WS.BM   'W-shape
                bm(iA).E = P3.Steel(WS.SteelMatIndex).E
                bm(iA).Fy = P3.Steel(WS.SteelMatIndex).Ft(0)

                DesRef(iA) = "SPAN" & i
                Mtypei(iA) = WS.SteelMatIndex
                SectionTypei(iA) = iA
                ' For a service-level code that is not SteelWorld, the stage factor is forced to
                ' 1.0. FS_DL is the caller's array, so this changes the caller's entry as well.
                If MyC.IsService = True And MyC.UsesSteelWorld = False Then FS_DL(i) = 1.0
                ' Each demand is factored and split per beam. Example: FS_DL(i) = 1.5, Mxx(i) =
                ' 200 and nBeamsd = 2 give Mx = 150.
                BL(iA).Mx = FS_DL(i) * Mxx(i) / nBeamsd ' As the beams are simply supported, these are all span moments from SAP reactions
                BL(iA).Myy = FS_DL(i) * Myy(i) / nBeamsd ' Use plane bending about weak axis only
                BL(iA).P = FS_DL(i) * P(i) / nBeamsd
                BL(iA).Vx = FS_DL(i) * Vxx(i) / nBeamsd
                BL(iA).Vy = FS_DL(i) * Vyy(i) / nBeamsd

                ' The span row uses the instance's total, strong-axis and weak-axis lengths;
                ' LunbracedY serves as both Ly and Lb.
                BC(iA).Ltotal = Ltotal
                BC(iA).Ly = LunbracedY ' UnbracedY_ByStress
                BC(iA).Lx = Lx

                BC(iA).Lb = LunbracedY ', KL / r < 200
                ' Effective length factors, Cb and both Cm factors are fixed at 1.0 for every row
                ' rather than taken from input.
                BC(iA).Kx = 1.0
                BC(iA).Ky = 1.0
                BC(iA).IncludeWeight = False
                BC(iA).SteelCode = CStr(MyC.Index)
                BC(iA).SteelIndex = WS.SteelMatIndex
                BC(iA).UseAngleA = False
                BC(iA).AnA = 0.0
                BC(iA).AnB = 0.0
                BC(iA).Cb = 1.0
                BC(iA).CmX = 1.0
                BC(iA).CmY = 1.0

                'Static and Aux moment

                bm(iA).DES = "W" & iA
                bm(iA).Name = bm(i).DES
                bm(iA).Section = bm(i).Name
                MyXMLa(iA) = New MyXML_Result

                iA = iA + 1

                bm(iA) = WS.BM ' W-shape
                bm(iA).E = P3.Steel(WS.SteelMatIndex).E
                bm(iA).Fy = P3.Steel(WS.SteelMatIndex).Ft(0)

                Mtypei(iA) = WS.SteelMatIndex
                SectionTypei(iA) = iA
                DesRef(iA) = "SUP" & i
                ' The support row uses the support moments MxLLsup and MyLLsup, but the same axial
                ' force and shears as the span row.
                BL(iA).Mx = FS_DL(i) * MxLLsup(i) / nBeamsd 'Plane bending about the weak axis use Attachment 2A for Name 'Live load Pressure
                BL(iA).Myy = FS_DL(i) * MyLLsup(i) / nBeamsd
                BL(iA).P = FS_DL(i) * P(i) / nBeamsd
                BL(iA).Vx = FS_DL(i) * Vxx(i) / nBeamsd
                BL(iA).Vy = FS_DL(i) * Vyy(i) / nBeamsd

                ' Every length of the support row is fixed at 0.5.
                BC(iA).Ltotal = 0.5
                BC(iA).Ly = 0.5
                BC(iA).Lx = 0.5

                BC(iA).Lb = 0.5 ', KL / r < 200
                BC(iA).Kx = 1.0
                BC(iA).Ky = 1.0
                BC(iA).IncludeWeight = False
                BC(iA).SteelCode = CStr(MyC.Index)
                BC(iA).SteelIndex = WS.SteelMatIndex
                BC(iA).UseAngleA = False
                BC(iA).AnA = 0.0
                BC(iA).AnB = 0.0
                BC(iA).Cb = 1.0
                BC(iA).CmX = 1.0
                BC(iA).CmY = 1.0
                'Static and Aux moment
                bm(iA).DES = "W" & iA
                bm(iA).Name = bm(i).DES
                bm(iA).Section = bm(i).Name
                MyXMLa(iA) = New MyXML_Result
            Next

            ' One calculator analyzes all rows. The loop below reads StressCheck, Pa, MaX, MaY,
            ' VcapXX, VcapYY and StressCheckV from each BC row as the results.
            SBC = New SteelBeamCalculator    'wale beam section type, pd.Wale.BM
            For i = 0 To bm.GetUpperBound(0)

                SBC.Analyze_SteelBeamComb(bm(i), BL(i), BC(i), sXml, MyC, MyI.UnitSystem, Mtypei(i), IsDoubleChannelB, MyXMLa(i), MyI)

            Next

            Dim iB, iC As Integer
            Dim LRFD_FS As Double
            For i = 0 To nColumns

                ' Inactive stages get zero ratios, while their ULT entries are not written and
                ' keep any earlier values.
                If IsActive(i) = True Then
                    LRFD_FS = FS_DL(i)
                    ' This repeats the service test from the load loop, so capacities are divided
                    ' by the same factor the loads were multiplied by.
                    If MyC.IsService = True And MyC.UsesSteelWorld = False Then LRFD_FS = 1.0
                    iB = i * 2
                    iC = iB + 1
                    ' The governing row is the one with the higher stress ratio; a tie goes to the
                    ' span row.
                    If BC(iB).StressCheck >= BC(iC).StressCheck Then
                        R3 = iB
                    Else
                        R3 = iC
                    End If

                    StressCheck(i) = BC(R3).StressCheck
                    'For line calculate and report LRFD forces
                    PULT(i) = (BC(R3).Pa * nBeams) / LRFD_FS

                    ' Per-beam capacities, PULT included, are scaled to the group by nBeams and
                    ' divided by the stage factor. Example: MaX = 120, nBeams = 2 and LRFD_FS =
                    ' 1.5 give MxULT = 160.
                    MxULT(i) = (BC(R3).MaX * nBeams) / LRFD_FS
                    MyULT(i) = (BC(R3).MaY * nBeams) / LRFD_FS 'report LRFD values
                    VxULT(i) = (BC(R3).VcapXX * nBeams) / LRFD_FS
                    VyULT(i) = (BC(R3).VcapYY * nBeams) / LRFD_FS

                    Dim StressCheckMi, StressCheckVi As Double
                    ' A zero capacity leaves its ratio at 100, so that case reads as a large ratio
                    ' rather than a division by zero.
                    StressCheckMi = 100.0
                    StressCheckVi = 100.0

                    ' Each ratio compares the unfactored demand Mxx or Myy with the capacity
                    ' above; StressCheckVi holds the weak-axis moment ratio. Example: Mxx = 80
                    ' with MxULT = 160, and Myy = 0 with MyULT = 40, give 0.5 and 0, so
                    ' StressCheckM = 0.5.
                    If MxULT(i) <> 0 Then StressCheckMi = Math.Abs(Mxx(i) / MxULT(i))
                    If MyULT(i) <> 0 Then StressCheckVi = Math.Abs(Myy(i) / MyULT(i))
                    StressCheckM(i) = Math.Max(StressCheckMi, StressCheckVi)

                    ' The shear ratio picks its own governing row, which may differ from the row
                    ' that set StressCheck and the capacities.
                    If BC(iB).StressCheckV >= BC(iC).StressCheckV Then
                        R3 = iB
                    Else
                        R3 = iC
                    End If

                    StressCheckV(i) = BC(R3).StressCheckV
                Else
                    StressCheck(i) = 0
                    StressCheckM(i) = 0
                    StressCheckV(i) = 0
                End If

            Next


        End Sub

        ''' <summary>
        ''' Performs the same two-rows-per-stage check as the WaleSection overload, but for a
        ''' hydraulic wale. E and Fy come from its MainSection, material index 0 is passed for every
        ''' row, and nBeams can be reset to 1.
        ''' </summary>
        Public Sub CalculateSteelCap(ByRef WS As HydraulicWale, ByRef MyResult As String, ByRef MyC As Steel_Code, ByRef MSTL() As StructuralMaterial, ByRef MyI As ProjectInformation, ByRef FS_DL() As Double, _
                                                     ByVal tempDir As String, ByVal JobName As String, ByRef IsDoubleChannelB As Boolean)

            Dim nColumns As Integer  'Number of steps
            Dim nA As Integer  'Actual number of beams for analysis, there is an A and A beam for each combination
            'Only one set of moments from the SAP model is passed for analysis
            'For the analysis the set is repeated as moment and as auxiliary moment

            If WS.UseMultipleBeams Then
                nBeams = Math.Max(WS.nBeams, 1)
                ' With SteelWorld and a double channel, nBeams ends up as 1, so demands are not
                ' split and capacities are not multiplied. Every other multiple-beam case uses the
                ' group divisor.
                If MyC.UsesSteelWorld = True Then
                    If IsDoubleChannelB = True Then nBeams = 1  'the input moment is assumed to be per meter of wall (totla of n Hydraulic wales in parallel), 
                End If
            End If
            Dim nBeamsd As Integer
            nBeamsd = nBeams

            nColumns = IsActive.GetUpperBound(0)
            nA = (nColumns + 1) * 2

            Dim BC(nA - 1) As Beam_Check
            Dim bm(nA - 1) As SteelBeam

            Dim BL(nA - 1) As BeamLoad
            Dim Mtypei(nA - 1) As Integer
            Dim SectionTypei(nA - 1) As Integer
            Dim DesRef(nA - 1) As String
            Dim SBC As SteelBeamCalculator
            Dim iA As Integer
            Dim i As Integer
            Dim R3 As Integer
            Dim MyXMLa(nA - 1) As MyXML_Result
            Dim sXml As String

            For i = 0 To nColumns
                iA = i * 2

                ' Each row copies MainSection and sets its E and Fy from that same section.
                bm(iA) = WS.MainSection
                bm(iA).E = WS.MainSection.E
                bm(iA).Fy = WS.MainSection.Fy
                
                DesRef(iA) = "SPAN" & i
                Mtypei(iA) = 0 ' A36 steel for calibrated beam
                SectionTypei(iA) = iA
                ' As in the other overload, this can overwrite the caller's factor for stage i.
                If MyC.IsService = True And MyC.UsesSteelWorld = False Then FS_DL(i) = 1.0
                ' In the span row, the factored span demands are split per beam by nBeamsd.
                BL(iA).Mx = FS_DL(i) * Mxx(i) / nBeamsd ' As the beams are simply supported, these are all span moments from SAP reactions
                BL(iA).Myy = FS_DL(i) * Myy(i) / nBeamsd ' Use plane bending about weak axis only
                BL(iA).P = FS_DL(i) * P(i) / nBeamsd
                BL(iA).Vx = FS_DL(i) * Vxx(i) / nBeamsd
                BL(iA).Vy = FS_DL(i) * Vyy(i) / nBeamsd

                BC(iA).Ltotal = Ltotal
                BC(iA).Ly = LunbracedY ' UnbracedY_ByStress
                BC(iA).Lx = Lx

                BC(iA).Lb = LunbracedY ', KL / r < 200
                BC(iA).Kx = 1.0
                BC(iA).Ky = 1.0
                BC(iA).IncludeWeight = False
                BC(iA).SteelCode = CStr(MyC.Index)
                BC(iA).SteelIndex = 0
                BC(iA).UseAngleA = False
                BC(iA).AnA = 0.0
                BC(iA).AnB = 0.0
                BC(iA).Cb = 1.0
                BC(iA).CmX = 1.0
                BC(iA).CmY = 1.0

                bm(iA).DES = "W" & iA
                bm(iA).Name = bm(i).DES
                bm(iA).Section = bm(i).Name
                MyXMLa(iA) = New MyXML_Result

                iA = iA + 1
                bm(iA) = WS.MainSection
                bm(iA).E = WS.MainSection.E
                bm(iA).Fy = WS.MainSection.Fy
                Mtypei(iA) = 0 '  use A36 steel for callibrated beam
                SectionTypei(iA) = iA
                DesRef(iA) = "SUP" & i
                ' The support row takes the support moments and reuses the span row's axial force
                ' and shears.
                BL(iA).Mx = FS_DL(i) * MxLLsup(i) / nBeamsd 'Plane bending about the weak axis use Attachment 2A for Name 'Live load Pressure
                BL(iA).Myy = FS_DL(i) * MyLLsup(i) / nBeamsd
                BL(iA).P = FS_DL(i) * P(i) / nBeamsd
                BL(iA).Vx = FS_DL(i) * Vxx(i) / nBeamsd
                BL(iA).Vy = FS_DL(i) * Vyy(i) / nBeamsd

                ' The support row has fixed 0.5 lengths, as in the other overload.
                BC(iA).Ltotal = 0.5
                BC(iA).Ly = 0.5
                BC(iA).Lx = 0.5

                BC(iA).Lb = 0.5 ', KL / r < 200
                BC(iA).Kx = 1.0
                BC(iA).Ky = 1.0
                BC(iA).IncludeWeight = False
                BC(iA).SteelCode = CStr(MyC.Index)
                BC(iA).SteelIndex = 0
                BC(iA).UseAngleA = False
                BC(iA).AnA = 0.0
                BC(iA).AnB = 0.0
                BC(iA).Cb = 1.0
                BC(iA).CmX = 1.0
                BC(iA).CmY = 1.0

                bm(iA).DES = "W" & iA
                bm(iA).Name = bm(i).DES
                bm(iA).Section = bm(i).Name
                MyXMLa(iA) = New MyXML_Result
            Next

            SBC = New SteelBeamCalculator    'wale or double channel N to beam name
            For i = 0 To bm.GetUpperBound(0)

                ' Every row is analyzed with IsDoubleChannelB as the caller set it, even when
                ' nBeams was reset to 1 above.
                SBC.Analyze_SteelBeamComb(bm(i), BL(i), BC(i), sXml, MyC, MyI.UnitSystem, Mtypei(i), IsDoubleChannelB, MyXMLa(i), MyI)

            Next

            Dim iB, iC As Integer
            Dim LRFD_FS As Double
            For i = 0 To nColumns

                If IsActive(i) = True Then

                    LRFD_FS = FS_DL(i)
                    If MyC.IsService = True And MyC.UsesSteelWorld = False Then LRFD_FS = 1.0
                    iB = i * 2
                    iC = iB + 1
                    ' The governing row has the larger stress ratio, and ties go to the span row.
                    If BC(iB).StressCheck >= BC(iC).StressCheck Then
                        R3 = iB
                    Else
                        R3 = iC
                    End If

                    StressCheck(i) = BC(R3).StressCheck
                    'For line calculate and report LRFD forces
                    PULT(i) = (BC(R3).Pa * nBeams) / LRFD_FS

                    ' The group capacities are the per-beam values times nBeams divided by
                    ' LRFD_FS; when nBeams was reset to 1 they are not multiplied.
                    MxULT(i) = (BC(R3).MaX * nBeams) / LRFD_FS
                    MyULT(i) = (BC(R3).MaY * nBeams) / LRFD_FS 'report LRFD values
                    VxULT(i) = (BC(R3).VcapXX * nBeams) / LRFD_FS
                    VyULT(i) = (BC(R3).VcapYY * nBeams) / LRFD_FS

                    Dim StressCheckMi, StressCheckVi As Double
                    StressCheckMi = 100.0
                    StressCheckVi = 100.0

                    ' A zero capacity keeps the default ratio of 100, and the larger of the
                    ' strong-axis and weak-axis moment ratios is kept.
                    If MxULT(i) <> 0 Then StressCheckMi = Math.Abs(Mxx(i) / MxULT(i))
                    If MyULT(i) <> 0 Then StressCheckVi = Math.Abs(Myy(i) / MyULT(i))
                    StressCheckM(i) = Math.Max(StressCheckMi, StressCheckVi)

                    ' The shear result is governed separately from the moment result and can come
                    ' from the other row.
                    If BC(iB).StressCheckV >= BC(iC).StressCheckV Then
                        R3 = iB
                    Else
                        R3 = iC
                    End If

                    StressCheckV(i) = BC(R3).StressCheckV
                Else
                    ' An inactive stage reports zero ratios and leaves its ULT entries untouched.
                    StressCheck(i) = 0
                    StressCheckM(i) = 0
                    StressCheckV(i) = 0
                End If

            Next

        End Sub

    End Class

#End Region

End Module

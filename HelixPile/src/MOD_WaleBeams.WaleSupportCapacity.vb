' Works out wale-support capacities for one construction stage and also selects the ratio shown
' for a support. CalculateSteelCap and CalculateSteelCapHydraulicWaler each build three per-beam
' load cases (left end, centre, right end) and pass them to SteelBeamCalculator.
' CalculateConcreteCap builds nine combinations and hands them to Support_New for section checks.
' Each method writes its governing ratio, axial, moment and shear capacities into the Support's
' arrays at index MyN and appends report rows to MySP.MyXML(MyN). CircularRingBuckingCapacity can
' cap the steel axial capacity when Type is 2. IdentifyCriticalWalerSupport and ReturnMaxSTR read
' the ratios these methods store.
Imports DevExpress.Office
Imports DevExpress.XtraPrinting
Imports Elegant.Ui
Imports HelixPile.ModFEMdrawing2
Imports HelixPile.MOD_Foundations
Imports HelixPile.MOD_HydraulicWales
Imports HelixPile.MOD_PropertyGrid
Imports System.Math
Imports System.Windows.Forms

Partial Module MOD_WaleBeams
    Partial Class WaleSupport
        ''' <summary>
        ''' Array slot 0 is the left end, slot 1 the centre and slot 2 the right end. Each slot is
        ''' checked on its own, and the worst stress ratio sets the support's stored capacities.
        ''' Loads are divided among nBeams identical beams, and capacities are multiplied back by
        ''' nBeams.
        ''' </summary>
        Public Sub CalculateSteelCap(ByRef MySP As Support, ByRef MyN As Integer, ByRef WS As WaleSection, ByRef MyResult As String,
                                     ByRef MyC As Steel_Code, ByRef MSTL() As StructuralMaterial, ByRef MyI As ProjectInformation,
                                     ByRef FS_DL As Double, tempDir As String, JobName As String, ByRef IsDoubleChannelB As Boolean,
                                     ByRef Steel() As StructuralMaterial, ByRef DS As DesignSection)

            Dim nBeams As Integer
            Dim i As Integer, j As Integer, Ni As Integer, Nc As Integer, MCountCol As Integer
            Dim BMXX() As SteelBeam
            Dim BMLB() As Beam_Check
            Dim BMaL() As BeamLoad
            Dim ind() As Integer
            Dim ind_check() As Integer
            Dim RptNames() As String
            Dim ModuleName As String
            ' With UseMultipleBeams off, one beam is assumed. With it on, WS.nBeams is raised to
            ' at least 1 and written back, so the load divisions below never divide by zero.
            nBeams = 1
            If WS.UseMultipleBeams Then
                WS.nBeams = Math.Max(WS.nBeams, 1)
                nBeams = WS.nBeams
            End If
            MCountCol = Nothing
            Ni = nBeams
            Nc = 2
            ReDim BMXX(Nc), BMLB(Nc), BMaL(Nc)
            ReDim ind(Nc), ind_check(Nc)
            ReDim RptNames(Nc)
            Dim MyXMLN(Nc) As MyXML_Result

            ' FS_DL is passed ByRef, so forcing it to 1.0 here also changes the caller's value.
            If MyC.IsService And Not MyC.UsesSteelWorld Then
                FS_DL = 1.0
            End If
            ' Every slot gets the same section, with E and yield strength taken from the wale's
            ' steel material. Unbraced lengths use L for the strong axis and Lv for the weak axis,
            ' and unit Cb, Cm and K factors are set.
            For i = 0 To Nc
                BMXX(i) = WS.BM
                BMXX(i).E = Steel(WS.SteelMatIndex).E
                BMXX(i).Fy = Steel(WS.SteelMatIndex).Ft(0)

                RptNames(i) = "SPAN" & i
                'index of the material of the channel
                ind(i) = WS.SteelMatIndex
                'index of the channel in the database
                ind_check(i) = i
                BMLB(i).Kx = 1.0
                BMLB(i).Ky = 1.0
                BMLB(i).IncludeWeight = False
                BMLB(i).SteelCode = CStr(MyC.Index)
                BMLB(i).SteelIndex = WS.SteelMatIndex
                BMLB(i).UseAngleA = False
                BMLB(i).AnA = 0.0
                BMLB(i).AnB = 0.0
                BMLB(i).Cb = 1.0
                BMLB(i).CmX = 1.0
                BMLB(i).CmY = 1.0
                BMXX(i).DES = "W" & i
                BMXX(i).Name = BMXX(j).DES
                BMXX(i).Section = BMXX(j).Name
                BMLB(i).Ltotal = L
                BMLB(i).Ly = Lv
                BMLB(i).Lx = L
                BMLB(i).Lb = Lv
                MyXMLN(i) = New MyXML_Result
            Next
            ' Self-weight moment in wL²/8 form. For example, ConvG·W = 0.5 and Lv = 4 give
            ' 0.5·16/8 = 1.0, which is applied as the weak-axis moment of the centre case only.
            Dim MaX_DL As Double = MyI.ConvG * WS.BM.W * Lv ^ 2 / 8.0
            'Checks the average load condition
            i = 1
            ' Total support actions are shared among the beams after factoring. For example, FS_DL
            ' = 1.5, M = 120 and nBeams = 2 give Mx = 1.5·120/2 = 90 per beam.
            BMaL(i).Mx = FS_DL * MySP.M(MyN) / (nBeams)
            BMaL(i).Myy = FS_DL * MaX_DL
            BMaL(i).P = FS_DL * MySP.Rnormal(MyN) / (nBeams)
            BMaL(i).Vx = 0.0
            BMaL(i).Vy = 0.0
            MyXMLN(i).Add_SimpleText("Consider load combination on steel wale support at center")
            MyXMLN(i).Add_SimpleText("Using a load factor FS= " & Math.Round(FS_DL, 3))
            MyXMLN(i).Add_SimpleText("For number of beams = " & Math.Round(nBeams, 0))
            'Checks the left side condition
            i = 0
            ' The end cases use the end moments ML and MR and end shears VL and VR, with no
            ' weak-axis self-weight moment. The centre case has zero shear.
            BMaL(i).Mx = FS_DL * MySP.ML(MyN) / (nBeams)
            BMaL(i).Myy = 0.0
            BMaL(i).P = FS_DL * MySP.Rnormal(MyN) / (nBeams)
            BMaL(i).Vx = FS_DL * MySP.VL(MyN) / (nBeams)
            BMaL(i).Vy = 0.0
            MyXMLN(i).Add_SimpleText("Consider load combination on steel wale support at left side")
            MyXMLN(i).Add_SimpleText("Using a load factor FS= " & Math.Round(FS_DL, 3))
            MyXMLN(i).Add_SimpleText("For number of beams = " & Math.Round(nBeams, 0))
            'Checks the right side condition
            i = 2
            BMaL(i).Mx = FS_DL * MySP.MR(MyN) / (nBeams)
            BMaL(i).Myy = 0.0
            BMaL(i).P = FS_DL * MySP.Rnormal(MyN) / (nBeams)
            BMaL(i).Vx = FS_DL * MySP.VR(MyN) / (nBeams)
            BMaL(i).Vy = 0.0
            MyXMLN(i).Add_SimpleText("Consider load combination on steel wale support at right side")
            MyXMLN(i).Add_SimpleText("Using a load factor FS= " & Math.Round(FS_DL, 3))
            MyXMLN(i).Add_SimpleText("For number of beams = " & Math.Round(nBeams, 0))

            Dim MyBMCALC = New SteelBeamCalculator

            ' Each slot is analysed with its own load and check record. The stress ratios and
            ' capacities read below come from BMLB after this loop.
            For i = 0 To BMXX.GetUpperBound(0)
                MyBMCALC.Analyze_SteelBeamComb(BMXX(i), BMaL(i), BMLB(i), ModuleName, MyC, MyI.UnitSystem, ind(i), IsDoubleChannelB, MyXMLN(i), MyI)
            Next

            MySP.StressCheck(MyN) = 0.0
            MySP.StressCheckSTR(MyN) = 0.0
            Dim MaXF As Double = FS_DL
            Dim MaxCheck As Double
            ' MaXF repeats the FS_DL rule. Allowable values are ultimate values divided by MaXF,
            ' which is 1 under a service code that does not use UsesSteelWorld.
            If MyC.IsService And Not MyC.UsesSteelWorld Then
                MaXF = 1.0
            End If
            Dim MaXCheck_Ind As Integer = 0
            ' Because of >=, a tie goes to the later slot. Ratios 0.8, 0.8, 0.5 select slot 1, and
            ' all-zero ratios select slot 2.
            For i = 0 To Nc
                If BMLB(i).StressCheck >= MaxCheck Then
                    MaXCheck_Ind = i
                    MaxCheck = BMLB(i).StressCheck
                End If
            Next
            ' Per-beam shear capacity is scaled to the whole support. For example, VcapXX = 50,
            ' nBeams = 2 and MaXF = 1.5 give 100/1.5 ≈ 66.7. Left and right always come from slots
            ' 0 and 2, whichever slot governs.
            MySP.VultL(MyN) = BMLB(0).VcapXX * nBeams / MaXF
            MySP.VultR(MyN) = BMLB(2).VcapXX * nBeams / MaXF
            MySP.StressCheck(MyN) = BMLB(MaXCheck_Ind).StressCheck
            MySP.StressCheckSTR(MyN) = MySP.StressCheck(MyN)
            MySP.PallSTR(MyN) = BMLB(MaXCheck_Ind).Pa * (nBeams) / MaXF
            MySP.PultSTR(MyN) = BMLB(MaXCheck_Ind).Pa * (nBeams)
            MySP.Pall(MyN) = MySP.PallSTR(MyN)
            MySP.Pult(MyN) = MySP.PultSTR(MyN)
            ' Moment and axial capacities come from the governing slot. MxULTtop is always taken
            ' from the left-end slot.
            MySP.MxULT(MyN) = BMLB(MaXCheck_Ind).MaX * (nBeams)
            MySP.MxALL(MyN) = BMLB(MaXCheck_Ind).MaX * (nBeams) / MaXF
            MySP.MyULT(MyN) = BMLB(MaXCheck_Ind).MaY * (nBeams)
            MySP.MyALL(MyN) = BMLB(MaXCheck_Ind).MaY * (nBeams) / MaXF
            MySP.MxULTtop(MyN) = BMLB(0).MaX * (nBeams)
            ' The centre case is always reported. End cases are added only when their end moment
            ' is nonzero.
            MySP.MyXML(MyN).MyRow.AddRange(MyXMLN(1).MyRow)
            If Not MySP.ML(MyN) = 0 Then MySP.MyXML(MyN).MyRow.AddRange(MyXMLN(0).MyRow)
            If Not MySP.MR(MyN) = 0 Then MySP.MyXML(MyN).MyRow.AddRange(MyXMLN(2).MyRow)

            Dim PerimeterL As Double
            Dim BuckY As Double
            Dim Ia As Double
            ' For Type 2 supports, the ring-buckling load of all beams together (Ixx·nBeams) is
            ' compared with the axial capacity, using BuckY from SetDimensions as the radius.
            If [Type] = 2 Then
                SetDimensions(PerimeterL, Ia, BuckY, MyN, DS, MySP)
                Dim n As Double
                'Compute external radial pressure
                n = Me.CircularRingBuckingCapacity(WS.BM.Ixx * nBeams, MSTL(WS.SteelMatIndex).E, BuckY, 1.0, MyI, MySP.MyXML(MyN))
                ' When buckling is lower, it becomes the ultimate axial capacity. The allowable
                ' becomes the smaller of its current value and n·Ra under service codes, or n/MaXF
                ' otherwise. Pall and Pult were copied earlier and are not updated here.
                If n < MySP.PultSTR(MyN) Then
                    MySP.MyXML(MyN).Add_SimpleText("Ultimate ring buckling controls:")
                    If MyC.IsService Then
                        MySP.PultSTR(MyN) = n
                        MySP.PallSTR(MyN) = Min(MySP.PallSTR(MyN), n * MyC.Ra)
                    Else
                        MySP.PultSTR(MyN) = n
                        MySP.PallSTR(MyN) = Min(MySP.PallSTR(MyN), n / MaXF)
                    End If
                Else
                    MySP.MyXML(MyN).Add_SimpleText("Ultimate ring buckling does not control.")
                End If
            End If
        End Sub
        ''' <summary>
        ''' Runs the same three-slot steel check as CalculateSteelCap, but takes section, E and Fy
        ''' from the hydraulic wale's MainSection and uses material index 0. This method does no
        ''' ring-buckling check.
        ''' </summary>
        Public Sub CalculateSteelCapHydraulicWaler(ByRef MySP As Support, ByRef MyN As Integer, ByRef WS As HydraulicWale, ByRef MyResult As String,
                                     ByRef MyC As Steel_Code, ByRef MSTL() As StructuralMaterial, ByRef MyI As ProjectInformation,
                                     ByRef FS_DL As Double, tempDir As String, JobName As String, ByRef IsDoubleChannelB As Boolean)

            Dim nBeams As Integer
            Dim i As Integer, j As Integer, Ni As Integer, Nc As Integer, MCountCol As Integer
            Dim BMXX() As SteelBeam
            Dim BMLB() As Beam_Check
            Dim BMaL() As BeamLoad
            Dim ind() As Integer
            Dim ind_check() As Integer
            Dim RptNames() As String
            Dim ModuleName As String
            nBeams = 1
            If WS.UseMultipleBeams Then
                WS.nBeams = Math.Max(WS.nBeams, 1)
                nBeams = WS.nBeams
            End If
            MCountCol = Nothing
            Ni = nBeams
            Nc = 2
            ReDim BMXX(Nc), BMLB(Nc), BMaL(Nc)
            ReDim ind(Nc), ind_check(Nc)
            ReDim RptNames(Nc)
            Dim MyXMLN(Nc) As MyXML_Result

            ' Here FS_DL is set to 1 only when the service code does not use UsesSteelWorld.
            ' CalculateSteelCap uses the same rule.
            If MyC.IsService And Not MyC.UsesSteelWorld Then
                FS_DL = 1.0
            End If
            For i = 0 To Nc
                BMXX(i) = WS.MainSection
                BMXX(i).E = WS.MainSection.E
                BMXX(i).Fy = WS.MainSection.Fy

                RptNames(i) = "SPAN" & i
                'index of the material of the channel
                ind(i) = 0
                'index of the channel in the database
                ind_check(i) = i
                BMLB(i).Kx = 1.0
                BMLB(i).Ky = 1.0
                BMLB(i).IncludeWeight = False
                BMLB(i).SteelCode = CStr(MyC.Index)
                BMLB(i).SteelIndex = 0
                BMLB(i).UseAngleA = False
                BMLB(i).AnA = 0.0
                BMLB(i).AnB = 0.0
                BMLB(i).Cb = 1.0
                BMLB(i).CmX = 1.0
                BMLB(i).CmY = 1.0
                BMXX(i).DES = "W" & i
                BMXX(i).Name = BMXX(j).DES
                BMXX(i).Section = BMXX(j).Name
                BMLB(i).Ltotal = L
                BMLB(i).Ly = Lv
                BMLB(i).Lx = L
                BMLB(i).Lb = Lv
                MyXMLN(i) = New MyXML_Result
            Next
            ' Self-weight moment in wL²/8 form from the main section's weight, applied to the
            ' centre case only.
            Dim MaX_DL As Double = MyI.ConvG * WS.MainSection.W * Lv ^ 2 / 8.0
            'Checks the average load condition
            i = 1
            ' Each total action is factored by FS_DL and divided by nBeams, as in
            ' CalculateSteelCap.
            BMaL(i).Mx = FS_DL * MySP.M(MyN) / (nBeams)
            BMaL(i).Myy = FS_DL * MaX_DL
            BMaL(i).P = FS_DL * MySP.Rnormal(MyN) / (nBeams)
            BMaL(i).Vx = 0.0
            BMaL(i).Vy = 0.0
            MyXMLN(i).Add_SimpleText("Consider load combination on steel wale support at center")
            MyXMLN(i).Add_SimpleText("Using a load factor FS= " & Math.Round(FS_DL, 3))
            MyXMLN(i).Add_SimpleText("For number of beams = " & Math.Round(nBeams, 0))
            'Checks the left side condition
            i = 0
            BMaL(i).Mx = FS_DL * MySP.ML(MyN) / (nBeams)
            BMaL(i).Myy = 0.0
            BMaL(i).P = FS_DL * MySP.Rnormal(MyN) / (nBeams)
            BMaL(i).Vx = FS_DL * MySP.VL(MyN) / (nBeams)
            BMaL(i).Vy = 0.0
            MyXMLN(i).Add_SimpleText("Consider load combination on steel wale support at left side")
            MyXMLN(i).Add_SimpleText("Using a load factor FS= " & Math.Round(FS_DL, 3))
            MyXMLN(i).Add_SimpleText("For number of beams = " & Math.Round(nBeams, 0))
            'Checks the right side condition
            i = 2
            BMaL(i).Mx = FS_DL * MySP.MR(MyN) / (nBeams)
            BMaL(i).Myy = 0.0
            BMaL(i).P = FS_DL * MySP.Rnormal(MyN) / (nBeams)
            BMaL(i).Vx = FS_DL * MySP.VR(MyN) / (nBeams)
            BMaL(i).Vy = 0.0
            MyXMLN(i).Add_SimpleText("Consider load combination on steel wale support at right side")
            MyXMLN(i).Add_SimpleText("Using a load factor FS= " & Math.Round(FS_DL, 3))
            MyXMLN(i).Add_SimpleText("For number of beams = " & Math.Round(nBeams, 0))

            Dim MyBMCALC = New SteelBeamCalculator

            ' After this loop, BMLB holds the ratios and per-beam capacities used below.
            For i = 0 To BMXX.GetUpperBound(0)
                MyBMCALC.Analyze_SteelBeamComb(BMXX(i), BMaL(i), BMLB(i), ModuleName, MyC, MyI.UnitSystem, ind(i), IsDoubleChannelB, MyXMLN(i), MyI)
            Next

            MySP.StressCheck(MyN) = 0.0
            MySP.StressCheckSTR(MyN) = 0.0
            Dim MaXF As Double = FS_DL
            Dim MaxCheck As Double
            If MyC.IsService And Not MyC.UsesSteelWorld Then
                MaXF = 1.0
            End If
            ' The governing slot is the highest stress ratio; ties go to the later slot.
            Dim MaXCheck_Ind As Integer = 0
            For i = 0 To Nc
                If BMLB(i).StressCheck >= MaxCheck Then
                    MaXCheck_Ind = i
                    MaxCheck = BMLB(i).StressCheck
                End If
            Next
            ' Per-beam capacities are multiplied by nBeams, and allowables are also divided by
            ' MaXF.
            MySP.VultL(MyN) = BMLB(0).VcapXX * nBeams / MaXF
            MySP.VultR(MyN) = BMLB(2).VcapXX * nBeams / MaXF
            MySP.StressCheck(MyN) = BMLB(MaXCheck_Ind).StressCheck
            MySP.StressCheckSTR(MyN) = MySP.StressCheck(MyN)
            MySP.PallSTR(MyN) = BMLB(MaXCheck_Ind).Pa * (nBeams) / MaXF
            MySP.PultSTR(MyN) = BMLB(MaXCheck_Ind).Pa * (nBeams)
            MySP.Pall(MyN) = MySP.PallSTR(MyN)
            MySP.Pult(MyN) = MySP.PultSTR(MyN)
            MySP.MxULT(MyN) = BMLB(MaXCheck_Ind).MaX * (nBeams)
            MySP.MxALL(MyN) = BMLB(MaXCheck_Ind).MaX * (nBeams) / MaXF
            MySP.MyULT(MyN) = BMLB(MaXCheck_Ind).MaY * (nBeams)
            MySP.MyALL(MyN) = BMLB(MaXCheck_Ind).MaY * (nBeams) / MaXF
            MySP.MxULTtop(MyN) = BMLB(0).MaX * (nBeams)
            ' The centre case is always reported; end cases only when their end moment is nonzero.
            MySP.MyXML(MyN).MyRow.AddRange(MyXMLN(1).MyRow)
            If Not MySP.ML(MyN) = 0 Then MySP.MyXML(MyN).MyRow.AddRange(MyXMLN(0).MyRow)
            If Not MySP.MR(MyN) = 0 Then MySP.MyXML(MyN).MyRow.AddRange(MyXMLN(2).MyRow)

        End Sub
        ''' <summary>
        ''' Checks a concrete wale section under nine combinations. Slots 0–2 are the left end, 3–5
        ''' the centre and 6–8 the right end. Within each group, axial load is zero, unfactored,
        ''' then factored. Capacities returned by the slab check are turned into allowables by
        ''' dividing by FS_DL.
        ''' </summary>
        Public Sub CalculateConcreteCap(ByRef MySP As Support, ByRef MyN As Integer, ByRef WS As WaleSection, ByRef MyResult As String, ByRef MyC As ConcreteCode, ByRef MC() As StructuralMaterial,
                                        ByRef MREB() As StructuralMaterial, ByRef MyI As ProjectInformation, ByRef FS_DL As Double, ByRef DS As DesignSection, tempDir As String, JobName As String)
            Dim MyConcV As Concrete_Check
            Dim BMXX() As SteelBeam
            Dim BMLB() As Concrete_Check
            Dim BMaL() As BeamLoad
            Dim RptNames() As String
            Dim UseMuDef As Boolean, UsePhiDef As Boolean
            Dim MuDef As Double, PhiDef As Double
            Dim i As Integer = Nothing
            Dim DRf As Double = 1.0
            Dim DR_Side_Factor = DS.Staging(0).S(MyN).DR_Side
            If MySP.WallIndex = 1 Then DR_Side_Factor = DS.Staging(1).S(MyN).DR_Side
            DR_Side_Factor = 1
            ' For ShapeType 2 with springs, both moment factors are set to 1.
            If DS.ShapeType = 2 AndAlso DS.UseSprings Then
                DRf = 1
                DR_Side_Factor = 1
            End If
            ' Nine combinations, indices 0 to 8, so Nc is 8 and each array has nine entries.
            Dim Ns As Integer = 8
            Dim Nc As Integer = Ns
            ReDim BMXX(Nc), BMLB(Nc), BMaL(Nc)
            ReDim RptNames(Nc)
            For i = 0 To Nc
                RptNames(i) = "SPAN" & i
                BMLB(i).Ltotal = L
                BMLB(i).Ly = Lv
                BMLB(i).Lx = L
                BMLB(i).Kx = 1.0
                BMLB(i).Ky = 1.0
                BMLB(i).IncludeWeight = False
                BMLB(i).UseAngleA = False
                BMLB(i).AnA = 0.0
                BMLB(i).AnB = 0.0
            Next
            ' Concrete self-weight moment: area converted by ConvDX², times unit weight g, times
            ' Lv²/8. It is applied factored to every combination's weak axis.
            Dim MaX_DL As Double = WS.SL.A * (MyI.ConvDX ^ 2) * MC(WS.ConcMatIndex).g * Lv ^ 2 / 8.0
            'Left side
            For i = 0 To 2
                BMaL(i).Mx = FS_DL * MySP.ML(MyN)
                BMaL(i).Myy = FS_DL * MaX_DL
                ' Left-end shear is taken from VLfactored and is not multiplied by FS_DL again.
                BMaL(i).Vx = MySP.VLfactored(MyN)
            Next
            ' Axial levels for the left group: none, unfactored Rnormal, then Rnormal·FS_DL. The
            ' centre and right groups repeat this pattern.
            i = 0
            BMaL(i).P = 0#
            i += 1
            BMaL(i).P = -MySP.Rnormal(MyN)
            i += 1
            BMaL(i).P = -MySP.Rnormal(MyN) * FS_DL
            'Center
            For i = 3 To 5
                ' Centre combinations set no shear, so Vx keeps its default there.
                BMaL(i).Mx = FS_DL * MySP.M(MyN)
                BMaL(i).Myy = FS_DL * MaX_DL
            Next
            i = 3
            BMaL(i).P = 0#
            i += 1
            BMaL(i).P = -MySP.Rnormal(MyN)
            i += 1
            BMaL(i).P = -MySP.Rnormal(MyN) * FS_DL
            'Right side
            For i = 6 To 8
                BMaL(i).Mx = FS_DL * MySP.MR(MyN)
                BMaL(i).Myy = FS_DL * MaX_DL
                ' Right-end shear uses the magnitude of VRfactored.
                BMaL(i).Vx = Abs(MySP.VRfactored(MyN))
            Next
            i = 6
            BMaL(i).P = 0#
            i += 1
            BMaL(i).P = -MySP.Rnormal(MyN)
            i += 1
            BMaL(i).P = -MySP.Rnormal(MyN) * FS_DL
            MySP.MyXML(MyN).Add_SimpleText("Waler beam at El. " & Math.Round(MySP.Z, 3) & " combinations for stage " & MyN)

            MySP.MyXML(MyN).Add_SimpleEqual("Unfactored moment M", "c", Math.Round(MySP.M(MyN), 3), MyI.UnitM)
            MySP.MyXML(MyN).Add_SimpleEqual("Unfactored hoop force P", "hoop", Math.Round(MySP.Rnormal(MyN), 3), MyI.UnitF)

            ' Each moment is scaled by DRf·DR_Side_Factor, and axial load is passed as its
            ' magnitude. For example, P = −Rnormal·FS_DL = −150 is stored as 150.
            For i = 0 To BMaL.GetUpperBound(0)
                BMaL(i).Mx = BMaL(i).Mx * (DRf * DR_Side_Factor)
                BMaL(i).P = Math.Abs(BMaL(i).P)
                MySP.MyXML(MyN).Add_SimpleText("Combination " & i & ": " & "M= " & Math.Round(BMaL(i).Mx, 3) &
                                               MyI.UnitM & " axial P=" & Math.Round(BMaL(i).P, 3) & MyI.UnitF)
            Next
            Dim test As New Support_New
            ' Runs the section check for all nine combinations. After this call, BMLB holds the
            ' capacities and ratios read below.
            test.GenerateFiles_OneSlabGeneral(WS.SL, False, False, BMaL, MyConcV, BMLB, UseMuDef, UsePhiDef, 1.0, MuDef,
                                              PhiDef, MC, MREB, MyC, MyI, tempDir, JobName, -1, DS.ConcCodeIndex, MySP.MyXML(MyN))
            Dim MaXCHECK As Double
            Dim MaXCHECK_IND As Integer = 0
            For i = 0 To Nc
                ' Capacities become allowables by dividing by FS_DL. For example, Pcap = 300 with
                ' FS_DL = 1.5 becomes 200, and Pult is restored below as 200·1.5 = 300.
                BMLB(i).Pcap /= (FS_DL)
                BMLB(i).McapXbot /= FS_DL
                BMLB(i).McapXtop /= FS_DL
                BMLB(i).VcapX = BMLB(i).VcapX
                BMLB(i).VcapY = BMLB(i).VcapY
                ' The governing combination is the highest ratio; ties go to the later index.
                If BMLB(i).StressCheck >= MaXCHECK Then
                    MaXCHECK = BMLB(i).StressCheck
                    MaXCHECK_IND = i
                End If
                MySP.MyXML(MyN).Add_SimpleText("Comb. " & i & " capacities: " & "Pcap= " & Math.Round(BMLB(i).Pcap, 3) &
                                               MyI.UnitF & " McapXbot= " & Math.Round(BMLB(i).McapXbot, 3) &
                                               MyI.UnitM & " McapXTop= " & Math.Round(BMLB(i).McapXtop, 3) & MyI.UnitM & " RAT= " & Math.Round(BMLB(i).StressCheck, 3))
            Next
            MySP.StressCheck(MyN) = BMLB(MaXCHECK_IND).StressCheck
            ' Shear ratios are |Vx / VcapX|, set to 100 when no positive capacity is reported. The
            ' stored ratio is raised to the larger of itself and the shear value.
            For i = 0 To Nc
                If BMLB(0).VcapX > 0 Then
                    BMLB(i).StressCheckVX = Math.Abs(BMaL(i).Vx / BMLB(i).VcapX)
                Else
                    BMLB(i).StressCheckVX = 100.0
                End If
                MySP.StressCheck(MyN) = Math.Max(MySP.StressCheck(MyN), BMLB(i).StressCheckV)
            Next
            MySP.StressCheckSTR(MyN) = MySP.StressCheck(MyN)
            MySP.Pall(MyN) = BMLB(MaXCHECK_IND).Pcap
            MySP.Pult(MyN) = BMLB(MaXCHECK_IND).Pcap * (FS_DL)
            MySP.PallSTR(MyN) = MySP.Pall(MyN)
            MySP.PultSTR(MyN) = BMLB(MaXCHECK_IND).Pcap * (FS_DL)
            ' The governing moment's sign picks bottom or top capacity. The centre value always
            ' comes from combination 3 (centre, zero axial), and MxULTtop from combination 0 on
            ' the opposite face.
            If BMaL(MaXCHECK_IND).Mx >= 0.0 Then
                MySP.MxALL(MyN) = BMLB(3).McapXbot
                MySP.MxULT(MyN) = BMLB(3).McapXbot * (FS_DL)
                MySP.MxALL(MyN) = BMLB(3).McapXbot
                MySP.MxULTtop(MyN) = BMLB(0).McapXtop * (FS_DL)
            Else
                MySP.MxALL(MyN) = BMLB(3).McapXtop
                MySP.MxULT(MyN) = BMLB(3).McapXtop * (FS_DL)
                MySP.MxULTtop(MyN) = BMLB(0).McapXbot * (FS_DL)
            End If
            ' End shear capacities come from the zero-axial end combinations, 0 and 6, without
            ' FS_DL scaling.
            MySP.VultL(MyN) = BMLB(0).VcapX
            MySP.VultR(MyN) = BMLB(6).VcapX
        End Sub
        Public Function CircularRingBuckingCapacity(ByRef Ixx As Double, ByRef E As Double, ByRef MyR As Double, ByRef FS As Double, ByRef MyI As ProjectInformation, MyXML As MyXML_Result) As Double
            ' P = 3·E·I/(R²·FS), with E converted by ConvFY and R by ConvLD. For example, E·ConvFY
            ' = 200e6, I = 1e-4, R = 5, ConvLD = 1 and FS = 1 give 3·200e6·1e-4/25 = 2400. A
            ' report line is written only when MyXML is given.
            CircularRingBuckingCapacity = 3 * E * MyI.ConvFY * Ixx / ((MyR ^ 2) * (MyI.ConvLD ^ 2) * FS)
            If Not MyXML Is Nothing Then
                MyXML.Add_FractionOneByTwo("P", "ring.buckling", "3 E I", "xx", "", "R", "", "2", "FS", "", "", Math.Round(CircularRingBuckingCapacity, MyI.RoundF), " Timoshenko-Gere 1961")
            End If
        End Function
        ''' <summary>
        ''' Searches every calculated design section for wale supports sharing the Index of support
        ''' iSP in section nDES. It returns, through nCrit and iCrit, where the highest stage stress
        ''' ratio occurs. Because the comparison is strict &gt;, the first occurrence wins on ties.
        ''' If no ratio exceeds 0, nCrit and iCrit keep the caller's values.
        ''' </summary>
        Public Sub IdentifyCriticalWalerSupport(ByRef DS() As DesignSection, nDES As Integer, iSP As Integer, ByRef nCrit As Integer, ByRef iCrit As Integer)
            Dim mCrit As Double
            Dim index_of_waler As Integer = DS(nDES).Supports(iSP).Index
            For i = 0 To DS.GetUpperBound(0)
                If DS(i).Supports.Count = 0 Then Continue For
                If Not DS(i).IsCalculated Then Continue For
                For j = 0 To DS(i).Supports.Count - 1
                    If DS(i).Supports(j).Type = MOD_Supports.SupportTypes.Wale And DS(i).Supports(j).Index = index_of_waler Then
                        For k = 0 To DS(i).Supports(j).IsActive.GetUpperBound(0)
                            If DS(i).Supports(j).StressCheck(k) > mCrit Then
                                mCrit = DS(i).Supports(j).StressCheck(k)
                                nCrit = i
                                iCrit = j
                            End If
                        Next
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Precedence is global, then envelope, then stage. With Show_GlobalB set, the larger of
        ''' the envelope and global maxima is returned and Show_ENV is ignored; otherwise the
        ''' envelope maximum or this stage's ratio is returned.
        ''' </summary>
        Public Function ReturnMaxSTR(ByRef MyN As Integer, ByRef MySP As Support, ByRef Show_ENV As Boolean, ByRef Show_GlobalB As Boolean) As Double
            If Show_GlobalB Then
                'doesn't need to be modified for the sheet pile wall as it cannot be combined with global
                ReturnMaxSTR = Max(MySP.StressCheckMax, MySP.StressCheckMaxGlobal)
            ElseIf Show_ENV Then
                ReturnMaxSTR = MySP.StressCheckMax
            Else
                ReturnMaxSTR = MySP.StressCheck(MyN)
            End If
        End Function

    End Class

End Module

Imports DEVEXP = DevExpress.Utils
Imports IOOP = System.IO
Imports System.Math
Partial Module MOD_Supports
    Partial Public Class Support_New

        'Added September 28, 2021: Support for Shear Design of slab
        ''' <summary>
        ''' Performs shear, cracking and strength checks of a concrete slab section
        ''' </summary>
        ''' <param name="SL">Concrete Section</param>
        ''' <param name="IsCircularB">True if section is circular or has multiple shapes</param>
        ''' <param name="TreatAsSlabB">Pass True to treat a flange/shear wall as a slab (resulting in a design for a thickness of 1 "inch" in all calculations)</param>
        ''' <param name="MyLoads">User-defined Load for which design is going to be performed</param>
        ''' <param name="MyBMbase">Base or given Concrete check for a single user-defined load (return the required reinforcement in terms of area and number of bars)</param>
        ''' <param name="MyBM">User-defined Vector of concrete result for ALL user-defined loads, will only return 1 concrete check</param>
        ''' <param name="ExamineSeismicB">True if seismic detailing is required</param>
        ''' <param name="UseLongTermConditionsB">True to force use of Long-Term Crack Width Criteria and Long-Term DL-SF</param>
        ''' <param name="MyFS">Overall Factor of Safety used for design (not applicable to AASHTO LRFD Codes that use varying FS by load type)</param>
        ''' <param name="MyCrackAllowLong">User-Defined Long Term Crack Width (inch)</param>
        ''' <param name="MyCrackAllowShort">User-Defined Short Term Crack Width (inch)</param>
        ''' <param name="MCONC">Circular material properties for concrete structural design</param>
        ''' <param name="MREB">Circular material properties for reinforcement bars (rebar)</param>
        ''' <param name="CC">Concrete Code Class</param>
        ''' <param name="MyI">Current Project Information Object</param>
        Public Sub GenerateFiles_OneSlabGeneral(ByRef SL As ConcreteSection, ByRef IsCircularB As Boolean, ByVal TreatAsSlabB As Boolean,
                                                    ByVal MyLoads() As BeamLoad, ByRef MyBMbase As Concrete_Check, ByRef MyBM() As Concrete_Check, ByRef ExamineSeismicB As Boolean,
                                                ByRef UseLongTermConditionsB As Boolean, ByRef MyFS As Double, ByRef MyCrackAllowLong As Double, ByRef MyCrackAllowShort As Double,
                                                ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef CC As ConcreteCode, ByRef MyI As ProjectInformation,
                                                tempFile As String, Jobname As String, ByRef OptTreatShearAsBeam As Integer, ByRef ConcCodeIndex As Integer,
                                                ByRef MyXML As MyXML_Result)

            Dim j As Integer
            Dim mrCappos As Double
            Dim mrCapneg As Double
            Dim ToShearCap As Double
            Dim k As Integer
            Dim PHi_MatSlab As Double
            Dim rF, Pstress, MVppos, MVpneg As Double()
            Dim Fct As Double
            Dim MyRSOLVER As RCsolver = New RCsolver
            Dim KTSlab As Double
            Dim MyConc As CaverConcrete = New CaverConcrete
            ' j1 is the upper bound of the load array, so rF, Pstress, MVppos and MVpneg below
            ' each get one slot per load (for example, 4 loads give j1 = 3 and four slots).
            Dim j1 As Integer = MyLoads.GetUpperBound(0)
            Dim mprop2 As Integer
            Dim SlabB As Boolean
            Dim CheckMinB As Boolean
            Dim OptShearA As Boolean
            Dim OptShearB As Boolean
            Dim VShear As Double
            Dim ShearLoad As BeamLoad
            ReDim rF(j1)
            ReDim Pstress(j1)
            ReDim MVppos(j1)
            ReDim MVpneg(j1)

            Dim SA As ConcreteSection = New ConcreteSection(0)
            Dim MDESIGN As ConcreteDetailedSection = New ConcreteDetailedSection
            ' j indexes ConcreteCodes for every code-dependent factor below (gConc, acc, gSteel
            ' and the envelope), so it must hold a valid index into that array.
            j = ConcCodeIndex 'CC.GetCodeIndex
            ' The solver code number is 2 for ACI and 0 for EC2; for any other code k keeps its
            ' Integer default of 0, so the solver is handled the same way as EC2.
            If CC.IsACI Then
                k = 2
            ElseIf CC.IsEC2 Then
                k = 0
            End If
            MyRSOLVER.Code_Selected = k
            MyRSOLVER.CurrentConcreteCode = j
            ' All later adjustments (width, Fcd, Fyd, envelopes) go to the working section SA,
            ' which is filled from SL here; the minimum-reinforcement, spacing and cracking calls
            ' further down still receive SL.
            SL.Copy(SA)
            ' For Type 0 sections the web and flange widths are both set to the larger of the two,
            ' e.g. Tw = 10 and Bf = 12 both become 12, so the section is checked as one rectangle
            ' of the wider width.
            If SA.Type = 0 Then
                SA.Tw = Math.Max(SA.Tw, SA.Bf)
                SA.Bf = SA.Tw
            End If
            PHi_MatSlab = GFRP_DesignCode.Return_PHI_MAT(True, True)
            ' kt is obtained first because it is one of the inputs to the design concrete strength
            ' on the next line.
            KTSlab = MyRSOLVER.Return_kt(MyI, ConcreteCodes(j))
            ' Fcd is derived from the characteristic strength Fc, the code's concrete partial
            ' factor gConc, the coefficient acc and kt; Fyd below uses Fy with the steel partial
            ' factor gSteel.
            SA.Fcd = MyRSOLVER.Return_Fcd(SA.Fc, ConcreteCodes(j).gConc, ConcreteCodes(j).acc, KTSlab)

            SA.Fyd = MyRSOLVER.Return_Fyd(ConcreteCodes(j), SA.Fy, ConcreteCodes(j).gSteel, MyI)

            ' The material indexes are set on MDESIGN before SetFromConcreteSection, so that call
            ' already sees the section's concrete and rebar materials.
            MDESIGN.ConcMatIndex = SA.ConcMatIndex
            MDESIGN.RebarMatIndex = SA.RebarMatIndex
            MDESIGN.SetFromConcreteSection(SA, 0.0, True, True, True, 0, True, 1, MCONC, MREB, MyI)

            'Examine enveloppe of moments and forces
            MDESIGN.GenerateEnvelope(MREB, MCONC, SA, ConcreteCodes(j), PHi_MatSlab, MyI, False, False, 0.0)
            ' The envelopes computed on MDESIGN are copied back into SA, because the later shear
            ' and strength checks receive SA and not MDESIGN.
            Array_Copy(MDESIGN.Menv, SA.Menv, 0.0)
            Array_Copy(MDESIGN.Nenv, SA.Nenv, 0.0)

            'We now start by examining shear capacity of slabs
            'We first present the two capacities, namely Mr+ and Mr-
            'Then we pick the min of these two capacities, to give a strong slab section
            MyXML.Add_SimpleText("Examine shear capacity at left end of slab:")
            ' Axial force is set to zero so the shear capacity is computed without axial load; it
            ' is set again before the second call so both ends use the same zero value even if the
            ' first call changes ShearLoad.
            ShearLoad.P = 0
            mrCapneg = MyRSOLVER.ConcreteSection_ShearCapacity(SA, ConcreteCodes(j), MyXML, ShearLoad, False, OptShearA, VShear, OptShearB, MyI, True, PHi_MatSlab, 0.0, 0.0)
            ShearLoad.P = 0
            MyXML.Add_SimpleText("Examine shear capacity at right end of slab:")
            mrCappos = MyRSOLVER.ConcreteSection_ShearCapacity(SA, ConcreteCodes(j), MyXML, ShearLoad, False, OptShearA, VShear, OptShearB, MyI, True, PHi_MatSlab, 0.0, 0.0)

            'Pick the lesser capacity, which has the sign CONVENTION
            'That is we have positive Vx capacity from left to right on the slab
            'This implies -ve Vc must be the lesser than +ve Vc
            Fct = MyFS
            If SA.UseGFRP And SA.HasSteelBeams = False Then
                Fct = 1.0
            End If
            ' Every check result in MyBM gets the same capacity in both directions, since VcapY is
            ' copied from VcapX.
            For mprop2 = 0 To MyBM.GetUpperBound(0)
                MyBM(mprop2).VcapX = Math.Min(mrCapneg, mrCappos) / Fct
                MyBM(mprop2).VcapY = MyBM(mprop2).VcapX
            Next
            j = MyLoads.GetUpperBound(0)
            ' Strength-based path: the minimum-reinforcement check runs only when CheckMinB is set
            ' and passes False for treating the member as a slab, whereas the allowable path below
            ' always runs it with TreatAsSlabB.
            If CC.IsAllowable = False Then

                If CheckMinB Then
                    ShearCapSlab_ExamineMinReinforcement(SL, ToShearCap, MyI, SlabB, False, MyBMbase.Shear_MinShearAreaCode, MyBMbase.Shear_ShearAreaProvided)
                End If
                CC.ExamineSlabShearSpacing(SL, MyI, ExamineSeismicB, SlabB, MyBMbase, CC)
                MyConc.SlabAllowableMoments_STRChecks(SA, MyLoads, MyBM)
                MyConc.Slab_CombinedSTRChecks(SA, MyLoads, MyBM, MyFS, False)
            Else
                ShearCapSlab_ExamineMinReinforcement(SL, ToShearCap, MyI, SlabB, TreatAsSlabB, MyBMbase.Shear_MinShearAreaCode, MyBMbase.Shear_ShearAreaProvided)
                CC.ExamineSlabShearSpacing(SL, MyI, ExamineSeismicB, SlabB, MyBMbase, CC)
                ' Cracking results are gathered as text between a header and a footer; an
                ' exception in the crack-width check is swallowed, so the header and footer are
                ' still written.
                Dim MyResults As String = ""
                MyResults += "* Examine Cracking for slab " & vbNewLine
                Try
                    CC.ExamineCrackWidthsSlab(SL, MyLoads, MyBMbase, MyBM, CC, IsCircularB, MyResults, MyI, UseLongTermConditionsB, MyCrackAllowLong, MyCrackAllowShort, MREB)
                Catch ex As Exception

                End Try
                MyResults += "* End Cracking for slab" & vbNewLine
                MyResults += vbNewLine

                ' The header is always appended above, so this test always passes and the .CRACK
                ' file is always written.
                If MyResults <> "" Then
                    Try
                        ' File number 192 is closed first in case it is still open from an earlier
                        ' run; any error from that close is ignored.
                        FileClose(192)
                    Catch ex As Exception

                    End Try
                    Try
                        ' OpenMode.Output replaces any existing file of that name under tempFile,
                        ' and VB WriteLine writes the whole report as one quoted string.
                        FileOpen(192, tempFile & Jobname & ".CRACK", OpenMode.Output)
                        WriteLine(192, MyResults)
                    Catch ex As Exception

                    End Try
                    ' Closing is kept in its own Try so that file number 192 is released even if
                    ' the open or the write failed.
                    Try
                        FileClose(192)
                    Catch ex As Exception

                    End Try
                End If
                ' Both paths end with the same two structural checks on SA, allowable moments
                ' first and then combined checks with MyFS.
                MyConc.SlabAllowableMoments_STRChecks(SA, MyLoads, MyBM)
                MyConc.Slab_CombinedSTRChecks(SA, MyLoads, MyBM, MyFS, False)
            End If

        End Sub


        ''' <summary>
        ''' Redesigns the concrete section of a slab support
        ''' </summary>
        ''' <returns>True if the section optimization succeeded</returns>
        Public Function Redesign_SlabSupport(ByRef MyS As Support, ByRef MySTRS() As ConcreteSection, ByRef MyResult As String, ByRef MyC As ConcreteCode,
                                    ByRef ConcreteCodeIndex As Integer, ByRef MyU As Integer, ByRef DS() As DesignSection,
                                    ByRef iSP As Integer, ByRef DS_Index As Integer, ByRef tempFile1 As String, ByRef JobName1 As String, ByRef P3 As Project3D_Deep) As Boolean
            Dim i As Integer
            Dim Ct As Integer
            Dim j As Integer
            Dim iCode As Integer
            Dim MySteel As Integer
            Dim MyConcrete As Integer
            Dim optOK As Boolean = False
            ' The support's Index selects its concrete section in MySTRS.
            Dim iSTR As Integer = MyS.Index
            Dim MyK As Integer
            Dim MtempText As String
            Dim Tab As String
            Dim DS_DESIGN As Integer = -1
            Dim K_DESIGN As Integer = -1
            Dim i_DESIGN As Integer = -1
            Dim OptSEIS As Boolean = False
            Dim MySolSOIL As General_SoilCode
            Dim SD_Min, SD_Max As Double
            Dim MaxF As Double = 0
            Dim MaxS As Double = 0

            Dim MyI As Integer = 0
            ' The soil-code object is created once here; Return_TempUserCode sets it for each
            ' stage before each Update_SupportDesign call.
            MySolSOIL = New General_SoilCode(MyI)
            Tab = vbTab
            DS_DESIGN = -1
            K_DESIGN = -1
            i_DESIGN = -1

            MySteel = MySTRS(iSTR).ConcMatIndex
            MyConcrete = MySTRS(iSTR).RebarMatIndex
            Try
                ' Scans every calculated design section for supports with the same Index and Type
                ' as MyS, over stages 0 to GetNumberOfStages inclusive where MyS is active. MaxF
                ' keeps the largest Fx, and the first stage whose StressCheck is above the running
                ' maximum records the section (i_DESIGN), support position (DS_DESIGN) and stage
                ' (K_DESIGN).
                For k = 0 To DS.GetUpperBound(0)
                    If DS(k).IsCalculated Then
                        Try
                            MyK = DS(k).GetNumberOfStages
                            For i = 0 To DS(k).Supports.Count - 1
                                If DS(k).Supports(i).Index = MyS.Index And DS(k).Supports(i).Type = MyS.Type Then
                                    For j = 0 To MyK
                                        If MyS.IsActive(j) Then
                                            MaxF = Math.Max(MaxF, DS(k).Supports(i).Fx(j))
                                            ' The comparison is strict and MaxS starts at 0, so
                                            ' ties keep the first stage found, and if no stress
                                            ' check is positive DS_DESIGN stays -1, no redesign
                                            ' runs and the function returns False. Example: 0.8 in
                                            ' section 0 stage 2 and 1.1 in section 1 stage 0
                                            ' select section 1, stage 0.
                                            If DS(k).Supports(i).StressCheck(j) > MaxS Then
                                                DS_DESIGN = i
                                                i_DESIGN = k
                                                K_DESIGN = j
                                                MaxS = DS(k).Supports(i).StressCheck(j)
                                                Dim FSULT As Double = DS(k).Supports(i).FS_ULT(j)
                                            End If
                                        End If
                                    Next
                                End If
                            Next
                        Catch ex As Exception

                        End Try
                    End If

                Next
            Catch ex As Exception

            End Try

            'Initial Solution:
            If DS_DESIGN >= 0 Then
                ' The bar diameter range for the optimizer comes from the selected section's
                ' DEEP_RED minimum and maximum bars.
                SD_Min = DS(i_DESIGN).DEEP_RED.SLB_MinBar.D
                SD_Max = DS(i_DESIGN).DEEP_RED.SLB_MaxBar.D
                ' Seismic optimization is used only when the section requires high-seismic
                ' reinforcement and the selected stage of the first staging uses EQ.
                If DS(i_DESIGN).ExamineHighSeismicReinfRequire Then
                    'Start With the EQ only
                    If DS(i_DESIGN).Staging(0).S(K_DESIGN).EQ_Use Then
                        OptSEIS = True
                    End If
                End If
                Dim PstrutS(), MstrutS(), Rstrut(), RstrutY(), TstrutS(), RstrutX() As Double


                ' The combination arrays are passed unallocated and filled by this call for the
                ' selected support and stage. If any is left empty, GetUpperBound below throws,
                ' the outer Catch takes it, and optOK stays False.
                DetermineSlabSupportCombinations(DS(i_DESIGN).Supports(DS_DESIGN), K_DESIGN, PstrutS, RstrutX, RstrutY, MstrutS, TstrutS, Rstrut, 1.0, 1.0, DS(i_DESIGN).UseFE)
                Try
                    Dim StrutLoads(0 To PstrutS.GetUpperBound(0)) As BeamLoad
                    Dim ReductionFac(0 To PstrutS.GetUpperBound(0)) As Double
                    Dim l As Integer
                    ' Each combination becomes one BeamLoad: P from PstrutS, Mx from MstrutS, Myy
                    ' from TstrutS, T from Rstrut, and Vx and Vy from RstrutX and RstrutY. Every
                    ' reduction factor is 1.0, so no load is reduced.
                    For l = 0 To PstrutS.GetUpperBound(0)
                        ReductionFac(l) = 1.0
                        StrutLoads(l).P = PstrutS(l)
                        StrutLoads(l).Mx = MstrutS(l)
                        StrutLoads(l).Myy = TstrutS(l)
                        StrutLoads(l).T = Rstrut(l)
                        StrutLoads(l).Vx = RstrutX(l)
                        StrutLoads(l).Vy = RstrutY(l)
                    Next
                    Dim MyRES_STR As RCsolver = New RCsolver
                    With MyRES_STR
                        ' The solver takes the concrete code settings of the selected section, but
                        ' ProjectInfo comes from DS(0) whatever section was selected; the outcome
                        ' text goes back through MyResult.
                        .PassConcreteCodeSettings(ConcreteCodes(DS(i_DESIGN).ConcCodeIndex), DS(i_DESIGN).ConcCodeIndex)
                        optOK = .OptimizeConcreteSection(MySTRS(iSTR), False, MyC, ConcreteCodeIndex,
                                                                 OptSEIS, DS(0).ProjectInfo, 0.0, False,
                                                            ReductionFac, StrutLoads,
                                                                                                 SD_Min, SD_Max, P3.RebarSteel, P3.Concrete,
                                                                                                 MyResult, DS(i_DESIGN).SizeStandard, False, False, 1, -1, -1.0, False)
                    End With
                    ' After a successful optimization, support design is rerun for every
                    ' calculated section and every active stage where the same support appears.
                    If optOK Then 'Find What a Strut is designed at Code Index ConcreteIndex and then proceed
                        For i = 0 To DS.GetUpperBound(0)
                            MyK = DS(i).GetNumberOfStages
                            If DS(i).IsCalculated Then
                                ' Ct takes the UserCodeIndex of the first selected code in the
                                ' multi-code list. It is not reset per section, so a section
                                ' without multiple codes reuses the value from an earlier section,
                                ' or 0 if there was none.
                                If DS(i).Staging(0).S(0).UseMultipleCodes Then
                                    For iCode = 0 To DS(i).Staging(0).S(0).MultCode.Count - 1
                                        If DS(i).Staging(0).S(0).Mult_Codes(iCode) Then
                                            Ct = DS(i).Staging(0).S(0).MultCode(iCode).UserCodeIndex
                                            Exit For
                                        End If
                                    Next
                                End If
                                Try
                                    For i1 = 0 To DS(i).Supports.Count - 1
                                        If DS(i).Supports(i1).Type = MyS.Type And DS(i).Supports(i1).Index = MyS.Index Then
                                            For j = 0 To MyK
                                                Try
                                                    If MyS.IsActive(j) Then
                                                        DS(i).Return_TempUserCode(j, Ct, MySolSOIL)
                                                        ' The wall is looked up through the support at
                                                        ' position iSP supplied by the caller, not through
                                                        ' i1; errors are caught per stage, so one failing
                                                        ' stage does not stop the rest.
                                                        Update_SupportDesign(j, DS(i).Supports, DS(i).MyWall(DS(i).Supports(iSP).WallIndex), P3.Borings(DS(i).BoringIndex), DS(i).ProjectInfo.UnitSystem, P3.Soils, MySolSOIL,
                                                                         DS(i), i, DS(i).UseCustomLineMode, False, MtempText, Tab,
                                                                         P3)
                                                    End If
                                                Catch ex As Exception

                                                End Try
                                            Next
                                        End If
                                    Next
                                Catch ex As Exception

                                End Try
                            End If

                        Next
                    End If
                Catch ex As Exception

                End Try
            End If


            ' The result reflects only the optimizer; failures while updating support designs are
            ' swallowed and do not change it.
            Return optOK
        End Function

        ''' <summary>
        ''' Applies the thermal load at stage MyN to each support in turn; an empty list returns at
        ''' once.
        ''' </summary>
        Public Sub PassThermalLoadsToSupports(ByRef MyS As List(Of Support), ByRef MyN As Integer, ByRef P3 As Project3D_Deep)
            Dim i As Integer
            If MyS.Count = 0 Then Exit Sub

            For i = 0 To MyS.Count - 1
                PassThermalLoadsToSupport(MyS(i), MyN, P3)
            Next


        End Sub
        ''' <summary>
        ''' Same as the overload above, with OptNL passed on to pick the stage-sensitive variant for
        ''' each support.
        ''' </summary>
        Public Sub PassThermalLoadsToSupports(ByRef MyS As List(Of Support), ByRef MyN As Integer, ByRef OptNL As Boolean, ByRef P3 As Project3D_Deep)
            Dim i As Integer
            If MyS.Count = 0 Then Exit Sub

            For i = 0 To MyS.Count - 1
                PassThermalLoadsToSupport(MyS(i), MyN, OptNL, P3)

            Next


        End Sub
        ''' <summary>
        ''' The stage count of each support is taken from the upper bound of its IsActive array; an
        ''' exception stops only the remaining stages of that support, and the loop goes on to the
        ''' next support.
        ''' </summary>
        Public Sub PassThermalLoadsToSupportsAllStages(ByRef MyS As List(Of Support), ByRef OptNL As Boolean, ByRef P3 As Project3D_Deep)
            Dim i As Integer
            If MyS.Count = 0 Then Exit Sub
            For i = 0 To MyS.Count - 1
                Try
                    Dim L As Integer
                    For L = 0 To MyS(i).IsActive.GetUpperBound(0)
                        PassThermalLoadsToSupport(MyS(i), L, OptNL, P3)
                    Next
                Catch ex As Exception

                End Try

            Next


        End Sub
        Public Sub PassThermalLoadsToSupport(ByRef MyS As Support, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)
            ' Fx is saved into FxBasic on every call, even for inactive stages. A second call for
            ' the same stage therefore adds Pthermal on top of a force that already includes it.
            MyS.FxBasic(MyN) = MyS.Fx(MyN)
            If MyS.IsActive(MyN) Then
                Select Case MyS.Type
                    ' Only types 1 and 2 carry a thermal force: strut section type 0 uses the
                    ' plain strut and 1 uses the hydraulic strut's main section. For any other
                    ' section type no call is made and the existing Pthermal is still added.
                    Case 1, 2

                        'OK Then prestress and Temperature load
                        Select Case MyS.StrutSectionType
                            Case 0
                                PassThermalToStrut(MyN, MyS, P3.Struts(MyS.Index), P3.GeneralInfo, MyS.MyXML(MyN), P3)
                            Case 1
                                PassThermalToStrut(MyN, MyS, P3.HydraulicStruts(MyS.Index).MainStrutSection, P3.GeneralInfo, MyS.MyXML(MyN), P3)
                        End Select
                        ' Example: FxBasic = 100 and Pthermal = 15 give Fx = 115; types other than
                        ' 1 and 2, and inactive stages, get Pthermal = 0 and keep Fx unchanged.
                        MyS.Fx(MyN) = MyS.FxBasic(MyN) + MyS.Pthermal(MyN)
                    Case Else
                        MyS.Pthermal(MyN) = 0.0

                End Select

            Else
                MyS.Pthermal(MyN) = 0.0
            End If


        End Sub

        Public Sub PassThermalLoadsToSupport(ByRef MyS As Support, ByRef MyN As Integer, ByRef OptNL As Boolean, ByRef P3 As Project3D_Deep)
            ' When OptNL is False, the work is delegated to the basic overload; otherwise a stage
            ' flagged ThermalE changes handling by type.
            If OptNL Then
                MyS.FxBasic(MyN) = MyS.Fx(MyN)
                If MyS.IsActive(MyN) Then

                    Select Case MyS.Type
                        Case 1, 2

                            ' For a type 1 support with ThermalE set, the routine returns after
                            ' FxBasic is saved, leaving Fx and Pthermal as they were; type 2 falls
                            ' through to the normal thermal calculation.
                            If MyS.ThermalE(MyN) Then
                                Select Case MyS.Type
                                    Case 1
                                        Exit Sub
                                    Case 2 'Slab Design
                                End Select
                            End If
                            'OK Then prestress and Temperature load
                            Select Case MyS.StrutSectionType
                                ' Unlike the basic overload, any section type other than 0 goes to
                                ' the hydraulic strut, so a thermal force is always computed here
                                ' for types 1 and 2.
                                Case 0
                                    PassThermalToStrut(MyN, MyS, P3.Struts(MyS.Index), P3.GeneralInfo, MyS.MyXML(MyN), P3)
                                Case Else
                                    PassThermalToStrut(MyN, MyS, P3.HydraulicStruts(MyS.Index).MainStrutSection, P3.GeneralInfo, MyS.MyXML(MyN), P3)
                            End Select

                            MyS.Fx(MyN) = MyS.FxBasic(MyN) + MyS.Pthermal(MyN)
                        Case Else
                            MyS.Pthermal(MyN) = 0.0

                    End Select

                Else
                    MyS.Pthermal(MyN) = 0.0
                End If


            Else
                PassThermalLoadsToSupport(MyS, MyN, P3)
            End If
        End Sub
        Public Sub PassThermalToStrut(ByRef MyN As Integer, ByRef MySP As Support, ByRef MySTR As Strut, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef P3 As Project3D_Deep)
            ' The stage temperature is used as a condition: when it tests False, Pthermal is
            ' zeroed instead of computed.
            If MySP.Temperature(MyN) Then
                MySP.Pthermal(MyN) = ThermalStrutLoad(MyN, MySP, MySTR, MyI, MyXML, P3)
            Else
                MySP.Pthermal(MyN) = 0.0
            End If


        End Sub
        Public Function ThermalStrutLoad(ByRef MyN As Integer, ByRef MySP As Support, ByRef STR As Strut, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef P3 As Project3D_Deep) As Double
            Dim AST As Double
            ' The modulus always comes from the first project steel material, not from the strut's
            ' own section.
            Dim ESteel As Double = P3.Steel(0).E

            Dim Ct As Double = 6.5 * 10 ^ -6
            Dim MyBeta As Double

            AST = STR.BM.A
            ' A double member has twice the single section area, e.g. A = 5 gives AST = 10.
            If STR.IsDoubleMember Then
                AST = 2 * AST
            End If

            ' For unit systems above 1 the coefficient is multiplied by 1.8: 6.5e-6 × 1.8 =
            ' 1.17e-5.
            If MyI.UnitSystem > 1 Then
                Ct = Ct * 1.8
            End If
            MyBeta = MySP.BetaTemp
            ThermalStrutLoad = ThermalStrutLoadEq(AST, ESteel, Ct, MySP.Lfree, MySP.Temperature(MyN), MyI, MyBeta, MyXML)
        End Function
        Public Function ThermalStrutLoadEq(ByRef Ast As Double, ByRef Esteel As Double, ByRef C As Double, ByRef L As Double,
                                               ByRef Temperature As Double, ByRef MyI As ProjectInformation, ByRef BetaFactor As Double,
                                               ByRef MyXML As MyXML_Result) As Double
            Dim EpT As Double
            Dim FF As Double
            ' Strain is C × ΔT × β and stress is E times that strain, so the force is
            ' E·C·ΔT·β·A·ConvFY. Example: C = 6.5e-6, ΔT = 40, β = 0.5 give ε = 1.3e-4; with E =
            ' 29000, σ = 3.77, and A = 10 gives 37.7 × ConvFY.
            EpT = (C * Temperature * BetaFactor)
            MyXML.Add_ThreeParameterMultiply("Thermal strain " & GREEK_Epsilon, "t", "C", "t", GREEK_DELTA_CAP, "Temp", GREEK_BETA, "temp", Math.Round(C, 8), Math.Round(Temperature, 2), Math.Round(BetaFactor, 3), CStr(Math.Round(EpT, 5)), " ")
            Dim fTd As Double
            fTd = Esteel * (C * Temperature * BetaFactor)
            ' Report values are rounded only for display (stress to RoundF + 1 decimals, force to
            ' RoundF); the returned force is not rounded.
            MyXML.Add_TwoParameterMultiply(GREEK_Sigma, "temp", "E", "st", GREEK_Epsilon, "t", CStr(Math.Round(fTd, MyI.RoundF + 1)), MyI.UnitE)
            FF = fTd * Ast * MyI.ConvFY
            MyXML.Add_TwoParameterMultiply("Thermal axial force F", "temp", GREEK_Sigma, "temp", "A", "st", CStr(Math.Round(FF, MyI.RoundF)), MyI.UnitF)
            ThermalStrutLoadEq = FF

        End Function
        Public Sub AdjustReactionForOutOfPlane(ByRef SP As List(Of Support))
            Dim I As Integer

            ' An empty list returns at once; otherwise each support is corrected independently.
            If SP.Count = 0 Then Exit Sub
            For I = 0 To SP.Count - 1
                AdjustReactionForOutOfPlane(SP(I))
            Next

        End Sub
        Public Sub AdjustReactionForOutOfPlane(ByRef SP As Support)
            Dim Cs As Double = 1.0
            Select Case SP.Type
                ' Types 0, 1 and 2 use the cosine of AnglePlane in degrees; types 3 and 4, and any
                ' other type, keep 1.0 and are left unchanged.
                Case 0, 1, 2
                    Cs = Math.Cos(SP.AnglePlane * Pi / 180)
                Case 3, 4
                    Cs = 1.0
            End Select
            ' The reaction is divided by the cosine, e.g. 30° gives 1/0.866 = 1.1547, so Fx = 100
            ' becomes 115.47; an angle of 0 gives exactly 1 and skips the loop. Each call scales
            ' again, so repeated calls compound.
            If Not Cs = 1.0 Then
                Cs = 1.0 / Cs
                For i = 0 To SP.IsActive.GetUpperBound(0)
                    If SP.IsActive(i) Then
                        ' Fx and FxBasic are scaled together for active stages only, so a thermal
                        ' part held in Fx is scaled by the same factor.
                        SP.Fx(i) *= Cs
                        SP.FxBasic(i) *= Cs
                    End If
                Next
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Definition of stage properties of a support
    ''' </summary>
    Partial Public Class SupportStageProperties
        Public MyN As Integer 'Original stage index
        Public IsActive As Boolean
        Public IsPrestressed As Boolean
        Public Prestress As Double
        Public ThermalE As Double
        Public Temperature As Double
        Public TreatSlabAsPlug As Boolean
        Public PaccidentY As Double
        Public PaccidentH As Double
        Public wL As Double 'Vertical Load applied at the level of the support for special case
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The three forces are scaled by u.F and rounded to u.rF when DoRound is set; wL, ThermalE
        ''' and the flags are not converted.
        ''' </summary>
        Public Sub ModifyUnits(ByRef u As UnitConversion, ByVal DoRound As Boolean, ByRef ConvertTemp As Boolean, ByRef ConvertToC As Boolean)
            Prestress *= u.F
            PaccidentH *= u.F
            PaccidentY *= u.F
            If DoRound Then
                Prestress = Math.Round(Prestress, u.rF)
                PaccidentY = Math.Round(PaccidentY, u.rF)
                PaccidentH = Math.Round(PaccidentH, u.rF)
            End If
            ' Temperature is converted only when ConvertTemp is set, with ConvertToC choosing the
            ' direction; because of the early exit, its rounding to 2 decimals happens only after
            ' a conversion.
            If Not ConvertTemp Then
                Exit Sub
            Else
                If ConvertToC Then
                    Temperature = Temperature_ConvertFtoC(Temperature)
                Else
                    Temperature = Temperature_ConvertCtoF(Temperature)
                End If
            End If
            If DoRound Then
                Temperature = Math.Round(Temperature, 2)
            End If

        End Sub
        ''' <summary>
        ''' Copies all ten fields; each is a value type, so the copy shares no state with the
        ''' original.
        ''' </summary>
        Public Function Clone() As SupportStageProperties
            Clone = New SupportStageProperties
            Clone.MyN = MyN
            Clone.IsActive = IsActive
            Clone.IsPrestressed = IsPrestressed
            Clone.Prestress = Prestress
            Clone.ThermalE = ThermalE
            Clone.Temperature = Temperature
            Clone.TreatSlabAsPlug = TreatSlabAsPlug
            Clone.PaccidentH = PaccidentH
            Clone.PaccidentY = PaccidentY
            Clone.wL = wL
        End Function
    End Class

End Module

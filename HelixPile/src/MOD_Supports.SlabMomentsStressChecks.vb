' Computes per-stage demands and checks for shoring supports. It adds accidental moments to a
' strut's load and converts peak forces into capacity ratios. It gives slab-support reactions,
' factored moments and shears from simple-span formulas or from FEM result arrays, plus strut
' self-weight deflection, a count of active supports on a wall, and tieback axial stiffness. Most
' routines take a support and a stage index MyN and read or write that stage's entry in the
' support's arrays. SlabSupportFactoredMomentsShears calls the first SlabSupportVerticalReaction
' overload with unit factors, so those reactions are unfactored until its combined factor scales
' them.
Partial Module MOD_Supports

    ''' <summary>
    ''' Adds the moments from the stage's horizontal and vertical accidental point loads into the
    ''' strut load and echoes each step into the XML report. Nothing changes when both loads are
    ''' zero. Example: MXx = 2 with FS_Accidental = 1.5 adds 3 to MyL.Mx.
    ''' </summary>
    Public Sub Add_AccidentalLoadFromSupport(ByRef MyL As BeamLoad, ByRef MyBM As Beam_Check, ByRef MyS As Support, ByRef MyN As Integer, ByRef MyXML As MyXML_Result, ByRef FS_Accidental As Double, ByRef MyI As ProjectInformation)
        Dim MXx As Double
        Dim MYy As Double
        If MyS.PaccidentH(MyN) <> 0 Or MyS.PaccidentY(MyN) <> 0 Then
            MyXML.Add_SimpleText("Accidental point loads specified for struts, unfactored moments calculated:")
            ' Point_AccidentalLoading returns both axis moments through MXx and MYy.
            Point_AccidentalLoading(MyBM, MyS.PaccidentH(MyN), MyS.PaccidentY(MyN), MXx, MYy)
            MyXML.Add_SimpleEqual("Accidental moment in strut axis M", "xx.acc", Math.Round(MXx, 3), MyI.UnitM)
            MyXML.Add_SimpleEqual("Accidental moment in strut axis M", "yy.acc", Math.Round(MYy, 3), MyI.UnitM)
            ' Both branches add the same way; a factor of exactly 1 only skips the scaling and the
            ' factored report lines.
            If FS_Accidental <> 1 Then
                MyXML.Add_SimpleEqual("Factor accidental moments by FS", "LV.acc", Math.Round(FS_Accidental, 3), " ")
                MXx = MXx * FS_Accidental
                MYy = MYy * FS_Accidental
                MyXML.Add_SimpleEqual("Factored Accidental moment in strut axis M", "xx.u.acc", Math.Round(MXx, 3), MyI.UnitM)
                MyXML.Add_SimpleEqual("Accidental moment in strut axis M", "yy.u.acc", Math.Round(MYy, 3), MyI.UnitM)
                'total moments in strut
                MyL.Mx += MXx
                MyL.Myy += MYy
                MyXML.Add_SimpleEqual("Moments increased M", "xx", Math.Round(MyL.Mx, 3), MyI.UnitM)
                MyXML.Add_SimpleEqual("Moments increased M", "yy", Math.Round(MyL.Myy, 3), MyI.UnitM)
            Else
                'total moments in strut
                MyL.Mx += MXx
                MyL.Myy += MYy
                MyXML.Add_SimpleEqual("Moments increased M", "xx", Math.Round(MyL.Mx, 3), MyI.UnitM)
                MyXML.Add_SimpleEqual("Moments increased M", "yy", Math.Round(MyL.Myy, 3), MyI.UnitM)
            End If

        End If
    End Sub
    ''' <summary>
    ''' Each ratio is |ReturnFmax / allowable| rounded to 3 decimals, e.g. a peak of -120 against
    ''' Pall 200 gives 0.6. Any exception is caught and ignored, so ratios assigned before it
    ''' remain.
    ''' </summary>
    Public Sub Perform_SupportStressChecks(ByRef MySP As Support, ByRef MyN As Integer, CheckGEOB As Boolean, CheckSTRB As Boolean)
        Try
            If MySP.Pall(MyN) <> 0 Then
                MySP.StressCheck(MyN) = Math.Abs(Math.Round(MySP.ReturnFmax(MyN, True) / MySP.Pall(MyN), 3))
            Else
                ' With no allowable capacity, a nonzero Fx forces a ratio of 100 so the support
                ' reads as far over capacity, and zero Fx gives 0.
                If MySP.Fx(MyN) <> 0 Then
                    MySP.StressCheck(MyN) = 100
                Else
                    MySP.StressCheck(MyN) = 0
                End If
            End If
            If CheckGEOB Then
                If MySP.PallGEO(MyN) <> 0 Then
                    MySP.StressCheckGEO(MyN) = Math.Abs(Math.Round(MySP.ReturnFmax(MyN, True) / MySP.PallGEO(MyN), 3))
                Else
                    If MySP.Fx(MyN) <> 0 Then
                        MySP.StressCheckGEO(MyN) = 100
                    Else
                        MySP.StressCheckGEO(MyN) = 0
                    End If
                End If
            Else
                ' -1 marks that the geotechnical check was not requested, distinct from 0, which
                ' means no force.
                MySP.StressCheckGEO(MyN) = -1
            End If

            If CheckSTRB Then
                If MySP.PallSTR(MyN) <> 0 Then
                    MySP.StressCheckSTR(MyN) = Math.Abs(Math.Round(MySP.ReturnFmax(MyN, True) / MySP.PallSTR(MyN), 3))
                Else
                    If MySP.Fx(MyN) <> 0 Then
                        MySP.StressCheckSTR(MyN) = 100
                    Else
                        MySP.StressCheckSTR(MyN) = 0
                    End If
                End If
            Else
                MySP.StressCheckSTR(MyN) = -1
            End If


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the end reaction of a simply supported span E: E*(FS_DeadLoad*WD + FS_LiveLoad*WL -
    ''' uBottom)/2. Example: E = 4, WD = 5, WL = 2, both factors 1 and uBottom = 1 give 12. Under On
    ''' Error Resume Next, a failing W_Slab call leaves WD at 0 and execution continues.
    ''' </summary>
    Public Function SlabSupportVerticalReaction(ByRef MySP As Support, ByRef MyN As Integer, ByRef FS_DeadLoad As Double, ByRef FS_LiveLoad As Double, ByRef MyI As ProjectInformation, ByRef Slabs() As ConcreteSection, ByRef Concrete() As StructuralMaterial) As Double
        On Error Resume Next
        Dim E As Double = MySP.Lfree
        Dim WL As Double = MySP.wL(MyN)
        Dim WD As Double

        WD = W_Slab(Slabs(MySP.Index), MyI.UnitSystem, MyI, Concrete(Slabs(MySP.Index).ConcMatIndex).g)

        If MySP.UseCustomUnbraced Then
            E = MySP.LuV 'custom unbraced length
        End If
        Return E * (FS_DeadLoad * WD + FS_LiveLoad * WL - MySP.uBottom(MyN)) / 2
    End Function
    ''' <summary>
    ''' Same reaction as the overload above, but slabs and concrete come from P3 and the uplift term
    ''' is scaled by FS_Uplift.
    ''' </summary>
    Public Function SlabSupportVerticalReaction(ByRef MySP As Support, ByRef MyN As Integer, ByRef FS_DeadLoad As Double, ByRef FS_LiveLoad As Double, ByRef MyI As ProjectInformation, ByRef FS_Uplift As Double, ByRef P3 As Project3D_Deep) As Double
        On Error Resume Next
        Dim E As Double = MySP.Lfree
        Dim WL As Double = MySP.wL(MyN)
        Dim WD As Double
        WD = W_Slab(P3.Slabs(MySP.Index), MyI.UnitSystem, MyI, P3.Concrete(P3.Slabs(MySP.Index).ConcMatIndex).g)

        If MySP.UseCustomUnbraced Then
            E = MySP.LuV 'custom unbraced length
        End If
        Return E * (FS_DeadLoad * WD + FS_LiveLoad * WL - MySP.uBottom(MyN) * FS_Uplift) / 2
    End Function

    ''' <summary>
    ''' Derives one combined factor weighted by the dead and live loads and applies it to the
    ''' support's moments and shears. Example: Wslab 6, wL 2, uBottom 0, FSdead 1.2, FSLive 1.6 give
    ''' (7.2+3.2)/8 = 1.3, kept because it exceeds 1.2. If that computation throws, FSLive is used
    ''' before the floor at FSdead.
    ''' </summary>
    Public Sub SlabSupportFactoredMomentsShears(ByRef SP As Support, ByRef MyN As Integer, ByRef SLB As ConcreteSection, ByRef FSLive As Double, ByRef FSdead As Double, ByRef MyI As ProjectInformation, ByRef Slabs() As ConcreteSection, ByRef Concrete() As StructuralMaterial)
        'for slab supports
        Dim FS_Factor As Double
        Dim Wslab As Double = W_Slab(SLB, MyI.UnitSystem, MyI, Concrete(SLB.ConcMatIndex).g)
        Try
            FS_Factor = ((FSdead * Wslab + FSLive * SP.wL(MyN) - SP.uBottom(MyN))) / (Wslab + SP.wL(MyN))
            Dim Wdd As Double = Wslab - SP.wL(MyN)
        Catch ex As Exception
            FS_Factor = FSLive
        End Try

        FS_Factor = Math.Max(FS_Factor, FSdead)

        Dim Merr As Double
        Dim addM As Double
        'we utilize the max - at this value the load condition to the support does not generate uplift on the slab
        Dim E As Double = SP.Lfree
        If SP.UseCustomUnbraced Then
            E = SP.LuV 'custom unbraced length
        End If
        ' Span moment w*E^2/8 on the slab weight plus spacing times net live load. Example: Wslab
        ' 6, S 2, wL 2, uBottom 0.5, E 4 give Wtotal 9 and Merr 18.
        Dim Wtotal As Double = (Wslab + SP.S * (SP.wL(MyN) - SP.uBottom(MyN)))
        Merr = Wtotal * E ^ 2 / 8
        Dim MLL As Double = SP.ML(MyN) * FS_Factor
        Dim MRR As Double = SP.MR(MyN) * FS_Factor
        ' With either wall index negative, reactions are recomputed with unit factors because
        ' FS_Factor is applied to them on the next lines.
        If SP.WallIndexEnd < 0 Or SP.WallIndex < 0 Then
            SP.VL(MyN) = SlabSupportVerticalReaction(SP, MyN, 1, 1, MyI, Slabs, Concrete)
            SP.VR(MyN) = SP.VL(MyN)
        End If
        Dim VL As Double = SP.VL(MyN) * FS_Factor
        Dim VR As Double = SP.VR(MyN) * FS_Factor
        If Math.Round(MLL, 2) <> 0 Or Math.Round(MRR, 2) <> 0 Then
            ' With MomentEffective at 0 the end moments are dropped and each shear is reset to
            ' half the span load, as for a simple span.
            If SP.MomentEffective = 0 Then
                MLL = 0
                MRR = 0
                SP.VL(MyN) = (Wslab + SP.S * (SP.wL(MyN) - SP.uBottom(MyN))) * E / 2
                SP.VR(MyN) = SP.VL(MyN)
                VL = SP.VL(MyN) * FS_Factor
                VR = VL
            End If
            If SP.UseCustomUnbraced = False Then
                If Math.Round(VL, 2) <> 0 And Math.Round(VR, 2) <> 0 And SP.MomentEffective > 0 Then
                    'from moment/shear equivilence at the support calculate the moment that would exist in the support 
                    'if the support were effectively a cantilever
                    Try
                        ' addM splits the span in proportion to the left shear, so equal shears
                        ' give E/2. Example: E 4, VL = VR = 10, ML 5 give addM 2 and Merr 5 +
                        ' 2*10/2 = 15.
                        If SP.VR(MyN) + SP.VL(MyN) <> 0 Then
                            addM = E * SP.VL(MyN) / (SP.VR(MyN) + SP.VL(MyN))
                        Else
                            addM = E / 2
                        End If
                        Merr = SP.ML(MyN) + addM * SP.VL(MyN) / 2
                    Catch ex As Exception
                        addM = 0
                    End Try
                End If
            End If
        ElseIf MLL = 0 And MRR = 0 Then
            If SP.MomentEffective = 0 Then
                MLL = 0
                MRR = 0
                SP.VL(MyN) = (Wslab + SP.S * (SP.wL(MyN) - SP.uBottom(MyN))) * E / 2
                SP.VR(MyN) = SP.VL(MyN)
                VL = SP.VL(MyN) * FS_Factor
                VR = VL
            End If
        End If

        ' M keeps the unfactored span moment, while end moments and shears are stored already
        ' multiplied by FS_Factor.
        Dim M_FS As Double = Merr * FS_Factor
        SP.M(MyN) = Merr
        SP.MCFactored(MyN) = M_FS
        SP.MLfactored(MyN) = MLL
        SP.MRfactored(MyN) = MRR
        SP.VLfactored(MyN) = VL
        SP.VRfactored(MyN) = VR
    End Sub
    ''' <summary>
    ''' Uses the same combined factor as SlabSupportFactoredMomentsShears, but takes moments and
    ''' shear from the stage's FEM node results instead of span formulas.
    ''' </summary>
    Public Sub SlabSupportFactoredMomentsShearsFEM(ByRef SP As Support, ByRef MyN As Integer, ByRef SLB As ConcreteSection, ByRef FSLive As Double, ByRef FSdead As Double, ByRef MyI As ProjectInformation, ByRef Concrete() As StructuralMaterial)
        'for slab supports
        Dim FS_Factor As Double
        Dim Wslab As Double = W_Slab(SLB, MyI.UnitSystem, MyI, Concrete(SLB.ConcMatIndex).g)
        Try
            'shoud be total for each FS
            FS_Factor = ((FSdead * Wslab + FSLive * SP.wL(MyN) - SP.uBottom(MyN))) / (Wslab + SP.wL(MyN))
            Dim Wdd As Double = Wslab - SP.wL(MyN)
        Catch ex As Exception
            FS_Factor = FSLive
        End Try

        FS_Factor = Math.Max(FS_Factor, FSdead)

        Dim UB As Integer = SP.FEMres(MyN).x.GetUpperBound(0)
        ' The left end moment is the top moment at the first node and the right is the bottom
        ' moment at the last node; both are stored unfactored in ML and MR before scaling.
        Dim MLL As Double = SP.FEMres(MyN).Mt(0)
        Dim MRR As Double = SP.FEMres(MyN).Mb(UB)
        SP.ML(MyN) = MLL
        SP.MR(MyN) = MRR
        MLL *= FS_Factor
        MRR *= FS_Factor
        If SP.WallIndexEnd < 0 Or SP.WallIndex < 0 Then
            ' Left and right shears are both set to the FEM shear at the first node.
            SP.VL(MyN) = SP.FEMres(MyN).Qt(0)
            SP.VR(MyN) = SP.VL(MyN)
        End If
        Dim VL As Double = SP.VL(MyN) * FS_Factor
        Dim VR As Double = SP.VR(MyN) * FS_Factor

        Dim Merr As Double
        ' The span moment is the largest Mb over interior nodes only, starting from 0, so
        ' all-negative interior moments give 0 and fewer than three nodes leave it at 0.
        For i = 1 To UB - 1
            Merr = Math.Max(Merr, SP.FEMres(MyN).Mb(i))
        Next
        Dim M_FS As Double = Merr * FS_Factor

        SP.M(MyN) = Merr
        SP.MCFactored(MyN) = M_FS
        SP.MLfactored(MyN) = MLL
        SP.MRfactored(MyN) = MRR

        SP.VLfactored(MyN) = VL
        SP.VRfactored(MyN) = VR
    End Sub

    Public Function StrutCenterSettlement(ByRef L As Double, ByRef STR As Strut, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double

        Dim W As Double = STR.BM.W * MyI.ConvWLtoF
        Dim I As Double
        Select Case STR.BM.Type
            Case SECTION_TYPE.ROLLED_I
                I = STR.BM.Ixx
                If STR.BM.Rotation = 90 Then I = STR.BM.Iyy
            Case SECTION_TYPE.TEE
                I = STR.BM.Ixx
                If STR.BM.Rotation = 90 Then I = STR.BM.Iyy
            Case SECTION_TYPE.ANGLE
                I = STR.BM.Ixx
                If STR.BM.Rotation = 90 Then I = STR.BM.Iyy
        End Select
        StrutCenterSettlement = SimpleBeam_Deflection(I, STR.BM.E, L, W, MyXML, MyI)
    End Function
    ''' <summary>
    ''' Timber counterpart: inertia, weight and modulus come from the section's own methods.
    ''' </summary>
    Public Function StrutCenterSettlementTimber(ByRef L As Double, ByRef STR As TimberSection, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation, ByRef Timber() As StructuralMaterial) As Double

        Dim I As Double = STR.ReturnIxx()
        Dim W As Double = STR.GetWeight(Timber, MyI)
        Dim E As Double = STR.ReturnE(MyI, Timber)
        Return SimpleBeam_Deflection(I, E, L, W, MyXML, MyI)
    End Function

    ''' <summary>
    ''' Counts supports active at stage MyN that attach to wall Windex at either end. When the wall
    ''' uses RT_Wall, piles and tiedowns found for it are skipped and not counted.
    ''' </summary>
    Public Function NumberOfActiveSupports(ByRef MyN As Integer, ByRef MySP As List(Of Support), ByRef Windex As Integer, ByRef MyW As WallInstance, ByRef DS As DesignSection) As Integer
        NumberOfActiveSupports = 0
        For i = 0 To MySP.Count - 1
            'added piles also to make sure no effect here
            If MySP(i).IsActive(MyN) = True Then
                If MySP(i).WallIndex = Windex Or MySP(i).WallIndexEnd = Windex Then
                    If MyW.UseRT_Wall Then
                        If SupportIsPile(MyN, DS.Staging(Windex).RT_Wal, Windex, MySP(i), False) Then
                            'pile
                            Continue For
                        End If
                        If SupportIsTiedown(MyN, DS.Staging(Windex).RT_Wal, Windex, MySP(i), False) Then
                            'tiedown
                            Continue For
                        End If
                    End If
                    NumberOfActiveSupports = NumberOfActiveSupports + 1
                End If
            End If
        Next
    End Function
    ''' <summary>
    ''' Axial stiffness of a tieback as free and bonded lengths in series: dividing through gives
    ''' 1/K = Lfree/(Esteel*AF) + Lfix/(3*EComposite*Aeff). The AbyL branch omits Esteel from the
    ''' numerator, giving that stiffness divided by Esteel and scaled by ConvDX squared; the other
    ''' branch is scaled by ConvFY.
    ''' </summary>
    Public Function TiebackStiffnessCNmethod(ByRef TB As Tieback, ByRef MyI As ProjectInformation, ByRef SP As Support, ByRef OptCalculateAbyL As Boolean, ByRef P3 As Project3D_Deep) As Double
        Dim Esteel As Double = P3.RebarSteel(TB.RebarMatIndex).E
        Dim EC As Double = P3.Concrete(TB.ConcMatIndex).E
        Dim Aeff As Double = Math.PI / 4 * TB.Dfix ^ 2
        Dim AF As Double = TB.Afree
        ' The grout area is clipped at 0 so a tendon larger than the bonded section cannot give a
        ' negative share. Example: Aeff 0.01, AF 0.002, Esteel 200, EC 30 give EComposite
        ' (0.4+0.24)/0.01 = 64.
        Dim AG As Double = Math.Max(Aeff - AF, 0)
        Dim EComposite As Double = (Esteel * AF + EC * AG) / Aeff

        Dim Kt As Double
        If OptCalculateAbyL Then
            Kt = (3 * EComposite * AF * Aeff) / (3 * EComposite * Aeff * SP.Lfree + Esteel * AF * SP.Lfix)
            Kt *= MyI.ConvDX ^ 2
        Else
            Kt = (3 * Esteel * EComposite * AF * Aeff) / (3 * EComposite * Aeff * SP.Lfree + Esteel * AF * SP.Lfix)
            Kt *= MyI.ConvFY
        End If


        Return Kt
    End Function

End Module

' Keeps a support's per-stage data and computes base-slab response. DeleteStage removes one stage
' from all the parallel per-stage arrays by shifting later stages down one slot and trimming the
' arrays, then drops the matching soil-reinforcement entry. For stages that are active and treated
' as plugs, SetBaseSlabDisplacementsAllStages gets a stiffness from NL_SlabStiffness and fills
' deflections from the end moments through BaseSlabDyWithEndMoments. It then turns those
' deflections into reaction pressures with a modulus from ReturnBaseSubgradeModulus and adds a net
' uniform load. SlabStiffnessChangeForSubgradeReactionSprings separately returns a displacement
' reduction ratio and writes its working into a text report.
Imports System.Runtime.InteropServices
Imports HelixPile.MOD_3D_Project


Partial Module MOD_Supports
    Partial Class Support

        ''' <summary>
        ''' nST is the current last index of the per-stage arrays, and every array ends with upper
        ''' bound nST - 1. With MyN = 1 and nST = 3, stages 2 and 3 move to slots 1 and 2 and slot 3
        ''' is cut. With MyN = nST nothing is copied and only the last slot is cut.
        ''' </summary>
        Public Sub DeleteStage(ByVal MyN As Integer, ByVal nST As Integer)
            '
            Dim I As Integer
            'rearrange arrays  overwriting the ms tage to be deleted
            If MyN < nST Then
                ' Copying upward from MyN reads each source slot j1 before a later pass overwrites
                ' it, so no stage value is lost during the shift.
                For InSlab = MyN To nST - 1
                    Dim j1 As Integer = InSlab + 1
                    AutoLength(InSlab) = AutoLength(j1)
                    Prestress(InSlab) = Prestress(j1)
                    IsActive(InSlab) = IsActive(j1)
                    wL(InSlab) = wL(j1)
                    ThermalE(InSlab) = ThermalE(j1)
                    Temperature(InSlab) = Temperature(j1)
                    PaccidentH(InSlab) = PaccidentH(j1)
                    PaccidentY(InSlab) = PaccidentY(j1)
                    TreatSlabAsPlug(InSlab) = TreatSlabAsPlug(j1)

                    ' These assignments have their own Try. If one throws, the rest of this group
                    ' is skipped for this index, and the loop moves on to the next index.
                    Try

                        Fx(InSlab) = Fx(j1)
                        IsFixedatEnd(InSlab) = IsFixedatEnd(j1)
                        IsFixedatWall(InSlab) = IsFixedatWall(j1)
                        IsPrestressed(InSlab) = IsPrestressed(j1)
                        Pall(InSlab) = Pall(j1)
                        Pthermal(InSlab) = Pthermal(j1)
                        PallGEO(InSlab) = PallGEO(j1)
                        PallSTR(InSlab) = PallSTR(j1)
                        Pult(InSlab) = Pult(j1)
                        PultGEO(InSlab) = PultGEO(j1)
                        PultSTR(InSlab) = PultSTR(j1)
                        ResultsExist(InSlab) = ResultsExist(j1)
                        StressCheck(InSlab) = StressCheck(j1)
                        ML(InSlab) = ML(j1)
                        MR(InSlab) = MR(j1)
                        MCFactored(InSlab) = MCFactored(j1)
                        MLfactored(InSlab) = MLfactored(j1)
                        MRfactored(InSlab) = MRfactored(j1)
                        MxULTtop(InSlab) = MxULTtop(j1)
                        VL(InSlab) = VL(j1)
                        VR(InSlab) = VR(j1)
                        VLfactored(InSlab) = VLfactored(j1)
                        VRfactored(InSlab) = VRfactored(j1)
                        VultL(InSlab) = VultL(j1)
                        VultR(InSlab) = VultR(j1)
                        FxBasic(InSlab) = FxBasic(j1)
                        RmaxDYNAMIC(InSlab) = RmaxDYNAMIC(j1)
                        RminDYNAMIC(InSlab) = RminDYNAMIC(j1)
                        uBottom(InSlab) = uBottom(j1)
                        CapGEOcalc(InSlab) = CapGEOcalc(j1)
                        CapSTRcalc(InSlab) = CapSTRcalc(j1)
                        MSE_DirectFSsliding(InSlab) = MSE_DirectFSsliding(j1)
                        MSE_Eccentricity(InSlab) = MSE_Eccentricity(j1)
                    Catch ex As Exception
                    End Try
                Next

            End If
            'redim
            Dim ms As Integer = nST - 1
            ' ReDim Preserve keeps indices 0 to ms, so the copy left duplicated in the old last
            ' slot after the shift is dropped.
            ReDim Preserve AutoLength(ms)
            ReDim Preserve Fx(ms)
            ReDim Preserve FxBasic(ms)
            ReDim Preserve RmaxDYNAMIC(ms)
            ReDim Preserve RminDYNAMIC(ms)

            ReDim Preserve IsActive(ms)
            ReDim Preserve IsFixedatEnd(ms)
            ReDim Preserve IsFixedatWall(ms)
            ReDim Preserve IsPrestressed(ms)
            ReDim Preserve Pall(ms)
            ReDim Preserve Pthermal(ms)
            ReDim Preserve PallGEO(ms)
            ReDim Preserve PallSTR(ms)
            ReDim Preserve Prestress(ms)
            ReDim Preserve Pult(ms)
            ReDim Preserve PultGEO(ms)
            ReDim Preserve PultSTR(ms)
            ReDim Preserve ResultsExist(ms)
            ReDim Preserve StressCheck(ms)
            ReDim Preserve wL(ms)
            ReDim Preserve ThermalE(ms)
            ReDim Preserve Temperature(ms)
            ReDim Preserve PaccidentH(ms)
            ReDim Preserve PaccidentY(ms)
            ReDim Preserve TreatSlabAsPlug(ms)

            ReDim Preserve uBottom(ms)
            ReDim Preserve ML(ms)
            ReDim Preserve MR(ms)
            ReDim Preserve MCFactored(ms)
            ReDim Preserve MLfactored(ms)
            ReDim Preserve MRfactored(ms)
            ReDim Preserve MxULTtop(ms)
            ReDim Preserve VL(ms)
            ReDim Preserve VR(ms)
            ReDim Preserve VLfactored(ms)
            ReDim Preserve VRfactored(ms)
            ReDim Preserve VultL(ms)
            ReDim Preserve VultR(ms)
            ReDim Preserve CapGEOcalc(ms)
            ReDim Preserve CapSTRcalc(ms)
            ReDim Preserve MSE_DirectFSsliding(ms)
            ReDim Preserve MSE_Eccentricity(ms)


            'Delete stage parameters for soil reinf
            Try
                ' The list is indexed by stage like the arrays, so removing entry MyN keeps it
                ' aligned with them.
                SoilReinfStageParam.RemoveAt(MyN)
            Catch ex As Exception

                ' If removal fails on an empty list, one fresh entry is added per remaining stage,
                ' counted from IsActive after its trim above. A failure on a nonempty list leaves
                ' the list as it was.
                If SoilReinfStageParam.Count = 0 Then
                    For I = 0 To IsActive.GetUpperBound(0)
                        SoilReinfStageParam.Add(New SoilReinforcementStageParameters)

                    Next
                End If

            End Try

        End Sub
        ''' <summary>
        ''' Converts the inputs to consistent units, forms x1 = K/(L^3·EI)·10^15 and returns 1 +
        ''' 0.0263·x1, so x1 = 10 gives 1.263. TextCalc is reset to the first report line and then
        ''' extended, with each line prefixed by tempSpace.
        ''' </summary>
        Public Function SlabStiffnessChangeForSubgradeReactionSprings(ByRef CE As ConcreteSection, ByRef Lassume As Double, ByRef Ksub As Double,
                                                                      ByRef MyI As ProjectInformation, Optional ByRef TextCalc As String = "", Optional ByRef tempSpace As String = "") As Double
            Dim EI As Double
            EI = CE.Return_Ixx(False, MyI) * CE.E * MyI.ConvEA / S
            TextCalc = tempSpace & "* Adjust slab thickness for subgrade reaction, with a simplified approach from calibrated models:" & vbCrLf
            TextCalc = TextCalc & tempSpace & "* Slab stiffness = " & Math.Round(EI, MyI.RoundIX) & MyI.UnitI & "/" & MyI.UnitL & vbCrLf
            Dim L As Double = Lassume * MyI.ConvLD
            Dim K As Double = Ksub * MyI.ConvDX
            Dim x1 As Double = (K / (L ^ 3 * EI)) * 1000000000000000.0
            TextCalc = TextCalc & tempSpace & "* Length L= " & Math.Round(L, MyI.RoundDX) & MyI.UnitD & vbCrLf

            TextCalc = TextCalc & tempSpace & "* Equivalent spring K= Ksub * " & Math.Round(MyI.ConvDX, 4) & "= " & Math.Round(Ksub, 3) & MyI.UnitF & "/" & MyI.UnitL & "3 x" & Math.Round(MyI.ConvDX, 4) & "= " & Math.Round(K, 4) & vbCrLf
            TextCalc = TextCalc & tempSpace & "*Dimensionless x1 = (K/(L^3 * EI)) *10^15 =" & Math.Round(x1, 5) & vbCrLf


            ' The ratio is at least 1 whenever x1 is not negative, which holds when K, L and EI
            ' are positive.
            Dim rayY As Double = 0.0263 * x1 + 1
            TextCalc = TextCalc & tempSpace & "*Displacement reduction ratio ratY = 0.0263 x1 + 1 = " & Math.Round(rayY, 4) & vbCrLf

            Return rayY

        End Function
        ''' <summary>
        ''' A BaseSubgradeReaction of exactly 1.0 acts as a flag to average the modulus from the
        ''' design section. Any other value is returned as entered.
        ''' </summary>
        Public Function ReturnBaseSubgradeModulus(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MySoils As List(Of Soil),
                                                  ByRef Slabs() As ConcreteSection, ByRef Borings As List(Of Boring), ByRef P3 As Project3D_Deep) As Double

            Dim LL As Double = Me.Lfree
            ' With Lfree = 10 and LuV = 3 under a custom unbraced length, LL becomes 6, and the
            ' averaging length passed below is 0.75·6 = 4.5.
            If Me.UseCustomUnbraced Then LL = Math.Min(LL, 2 * Me.LuV)
            Dim ks As Double = Me.BaseSubgradeReaction
            If Me.BaseSubgradeReaction = 1.0# Then
                ' The averaging point is X plus the horizontal projection of half the free length
                ' along Angle, which is the slab midpoint in plan.
                ks = DS.ReturnAverageSubgradeModulus(MyN, X + Math.Cos(RAD(Angle)) * Me.Lfree / 2.0#, LL * 0.75, If(DS.ProjectInfo.UnitSystem > 1, 0.5, 1.0#), MySoils, Slabs, Borings, P3)
            End If
            Return ks
        End Function
        ''' <summary>
        ''' Sums the deflections of a simply supported span of length L under end moments MR and ML,
        ''' with a measured from the left end X and b from the right end. At midspan each term
        ''' equals M·L²/(16·EI), so equal end moments give M·L²/(8·EI) before the ConvLD³ unit
        ''' factor.
        ''' </summary>
        Public Function BaseSlabDyWithEndMoments(ByRef xP As Double, ByRef L As Double, ByRef ML As Double,
                                                     ByRef MR As Double, ByRef EIval As Double, ByRef MyI As ProjectInformation) As Double
            Dim a As Double = xP - X
            Dim zR As Double = MR * L * a * (1 - (a / L) ^ 2) / (6 * EIval)
            Dim b As Double = X + L - xP
            Dim zL As Double = ML * L * b * (1 - (b / L) ^ 2) / (6 * EIval)
            Return (zR + zL) * MyI.ConvLD ^ 3


        End Function
        ''' <summary>
        ''' MomentEffective is a percentage, so 50 halves the gross EI, while zero or a negative
        ''' value leaves it unreduced.
        ''' </summary>
        Public Function NL_SlabStiffness(ByRef CE As ConcreteSection, ByRef MyI As ProjectInformation) As Double
            Dim EI As Double
            EI = (CE.Return_Ixx(False, MyI) * CE.E * MyI.ConvEA / S)
            If Me.MomentEffective > 0 Then EI = EI * Me.MomentEffective / 100.0#
            Return EI
        End Function
        Public Sub SetBaseSlabDisplacementsAllStages(ByRef CE As ConcreteSection, ByRef DS As DesignSection, ByRef MySoils As List(Of Soil),
                                                     ByRef Slabs() As ConcreteSection, ByRef P3 As Project3D_Deep)


            ' Stiffness, span and self weight do not depend on the stage, so they are computed
            ' once before the loop.
            Dim EIl As Double = Me.NL_SlabStiffness(CE, DS.ProjectInfo)

            Dim L As Double = Me.Lfree
            Dim ks As Double
            Dim SelfWeight As Double = CE.GetWeight(DS.ProjectInfo, P3.Concrete, P3.Timber, P3.Steel, P3.RebarSteel) / S
            ' ks is computed for each stage the loop processes. If no stage is active, the loop
            ' does nothing.
            For i = 0 To Me.IsActive.GetUpperBound(0)
                ' Only stages that are both active and marked as plug get results here, and the
                ' RES entries of all other stages are left untouched.
                If Me.IsActive(i) And Me.TreatSlabAsPlug(i) Then
                    Me.SetBaseSlabDisplacementsStage(Me.BaseSlabResults, Me.BaseSlabResults.RES(i), EIl, ML(i), MR(i), L, DS.ProjectInfo)
                    ks = Me.ReturnBaseSubgradeModulus(i, DS, MySoils, Slabs, P3.Borings, P3)


                    ' This must follow the displacement step, because the pressures are read from
                    ' the dz values just written for this stage.
                    Me.SetBaseSlabReactionPressuresStage(Me.BaseSlabResults, Me.BaseSlabResults.RES(i), ks, DS.ProjectInfo)


                    ' The net uniform load is self weight plus the stage load wL minus uBottom,
                    ' and it is added on top of the spring pressures.
                    Dim W As Double = SelfWeight + Me.wL(i) - Me.uBottom(i)
                    AddValueToBaseReaction(Me.BaseSlabResults.RES(i), W)

                End If
            Next

        End Sub
        Public Sub SetBaseSlabDisplacementsStage(ByRef B As BaseSlabResults, ByRef R As BaseSlabStageResults, ByRef EIval As Double,
                                                     ByRef ML As Double, ByRef MR As Double, ByRef Lsup As Double, ByRef MyI As ProjectInformation)
            ' R.dz is indexed with the points of B.x, so it needs at least as many entries as B.x.
            For i = 0 To B.x.GetUpperBound(0)
                R.dz(i) = Me.BaseSlabDyWithEndMoments(B.x(i), Lsup, ML, MR, EIval, MyI)
            Next

        End Sub
        Public Sub SetBaseSlabReactionPressuresStage(ByRef B As BaseSlabResults, ByRef R As BaseSlabStageResults, ByRef kSub As Double, ByRef MyI As ProjectInformation)
            For i = 0 To B.x.GetUpperBound(0)
                ' Negative displacements are clamped to zero, so the springs carry no tension. For
                ' example, dz = 0.002 with kSub·ConvDX = 5000 gives q = 10, while dz = −0.002
                ' gives 0.
                R.q(i) = Math.Max(R.dz(i), 0.0#) * kSub * MyI.ConvDX
            Next
        End Sub
    End Class
End Module

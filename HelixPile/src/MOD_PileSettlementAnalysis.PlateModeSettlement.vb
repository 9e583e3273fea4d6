' Builds load-settlement curves for helical and plate-base piles. Each plate or tip, and each
' shaft segment between two stress points, gets its own load-displacement (P-y) curve:
' PassPtoPYresponse seeds it from a capacity, and SetPYresponse_Plate or
' SetPYresponse_ShaftFriction shapes it. Every curve carries POS, its distance from the pile tip,
' which orders plates and shaft segments along the axis. SetYinputForPYresponse merges
' displacement points from all curves into one list of target displacements, and an Iterate
' routine walks that list to build HRES.PYresponse(MyN). Kaxial_NH and Get_EA give a section's
' axial stiffness or its EA.
Imports System.Math


Partial Module MOD_PileSettlementAnalysis


    Partial Public Class PileAnalysisCalculator


 

        Public Sub PerformSettlementAnalysis_NonLinearPileSection(ByRef MyN As Integer, ByRef DS1 As MOD_DesignSection.DesignSection, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil), ByRef OptPerformTension As Boolean, ByRef HP As MOD_Helical.Helical_Pile, ByRef HA As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings, ByRef HRES As MOD_HelicalPileResults.HelicalPileResults)
            ' Tip coordinates are the head position minus the full length (free plus fixed)
            ' projected along the batter angle in degrees. tx comes from HP.Z; ytip and z0tip come
            ' from HP.X and HP.Y, split by the plan angle. For Angle 90 the Cos terms vanish, and
            ' the tip shares the head's X and Y.
            Dim tx = HP.Z - (HP.Lfree + HP.Lfix) * Sin(HP.Angle * PI / 180)
            Dim ytip = HP.X - (HP.Lfree + HP.Lfix) * Cos(HP.Angle * PI / 180) * Cos(RAD(HP.AnglePlan))
            Dim z0tip = HP.Y - (HP.Lfree + HP.Lfix) * Cos(RAD(HP.Angle)) * Sin(RAD(HP.AnglePlan))
            '-------------------------------------------------------------
            ' "Tip" response of some sort
            '-------------------------------------------------------------
            Dim PY(0) As MOD_HelicalPileResults.PYresponse
            ' N_Focus sets the point count for shaft curves and N_NL the count for the tip curve.
            ' N_NL rises from 10 to 200 for GeneralType 2, the case that later uses the plate-base
            ' solver.
            Dim N_Focus As Integer = 10
            Dim N_NL As Integer = 10
            If HP.GeneralType = 2 Then  'PILE PLATE
                N_NL = 200
            End If
            '--------------------------------------------------
            ' TIP PLATE RESPONSE
            '--------------------------------------------------
            Dim szero As Integer = 0
            Dim CapS As Double = HRES.MyTipPlate.CAPGEOULT(MyN)
            Dim Ahelic As Double = HRES.MyTipPlate.Ah
            Dim Dh As Double = HRES.MyTipPlate.D
            Dim Shaft_EXP As Double = HA.Settlement_Shaft_EXP
            Dim Shaft_RM As Double = HA.Settlement_Shaft_RM
            Dim Ncount As Integer = 3
            'STORES THE PILE PLATE RESPONSE
            ReDim PY(szero)
            Dim my_qtip As Double = 0
            Dim bIncludeQunder As Boolean = False
            Dim Efact As Double = 1
            ' In tension, capacity and area come from the first entry of MyPlates instead of the
            ' tip plate, and Efact stays 1. In compression, the net past pressure is added and
            ' Efact comes from the installation disturbance for plate 0. The custom tip response
            ' then overrides it, so the custom value wins when both options are on.
            If OptPerformTension Then
                CapS = HRES.MyPlates(0).CAPGEOULT_TENS(MyN)
                Ahelic = HP.MyPlates(0).Ah
            Else
                bIncludeQunder = True
                my_qtip = HRES.MyTipPlate.ReturnNetPastPressure(MyN)
                If HA.ConsiderDisturbanceEffects Then
                    If Not PlateInstallationDisturb Is Nothing Then
                        Efact = PlateInstallationDisturb.Return_Installation_Distrurbance_EL(0)
                    End If
                End If
                If HA.ConsiderCustomTipResponse Then
                    Efact = HA.mTipElasticResponse
                End If
            End If

            '-----
            ' we have an arbitrary reduction factor = 0.99 to account for any potential small deflections 
            ' of the plate, that would generate a load inversion.
            '-----
            Call PassPtoPYresponse(PY(0), CapS, N_NL, 0.99, bIncludeQunder, my_qtip, 1)
            Call SetPYresponse_Plate(MyN, PY(0), HRES.MyTipPlate, CapS, Ahelic, Efact, HA, Ncount, True, bIncludeQunder, my_qtip, HP)
            ' Copies the finished tip curve into the tip plate results for section MyN, so the
            ' plate-only curve is kept alongside the combined response.
            Array_Copy(PY(0).P, HRES.MyTipPlate.MyPY(MyN).P, -1)
            Array_Copy(PY(0).y, HRES.MyTipPlate.MyPY(MyN).y, -1)
            '-------------------------------------------------------------
            ' shaft response
            '-------------------------------------------------------------
            Dim nPy As Integer = HRES.StressPoints(MyN).Z.GetUpperBound(0)
            Dim PYshaft(nPy - 1) As MOD_HelicalPileResults.PYresponse
            Dim Ipy As Integer = -1
            Dim Ishaft0 As Double = 0
            Dim i As Integer
            For i = nPy To 1 Step -1
                Ipy = Ipy + 1
                Dim ShaftStress As Double = 0
                Dim nL1 As Double
                Dim shaftQ As Double = 0
                Dim x0 As Double = HRES.StressPoints(MyN).PER(i - 1)
                Dim x1 As Double = HRES.StressPoints(MyN).PER(i)
                ' x is the mean perimeter of the segment's two end points. It is used as the
                ' perimeter for both the friction integral and the shaft curve.
                Dim x = 0.5 * (x0 + x1)
                ' shaftQ is the segment's friction capacity integrated between its two points, and
                ' ShaftStress comes back by reference for shaping the curve. Ishaft0 accumulates
                ' these over the whole shaft.
                shaftQ = IntegrateStressPointsShaftFriction(HRES.StressPoints(MyN), i - 1, i, x, ShaftStress)
                Ishaft0 = Ishaft0 + shaftQ
                Call PassPtoPYresponse(PYshaft(Ipy), shaftQ, N_Focus, 0.99, False, 0, 1)
                ' nL1 is the shear modulus G = E/(2(1+v)) of the segment's soil, with E evaluated
                ' at the effective vertical stress of point i-1. Example: E 30000 and v 0.25 give
                ' 30000/2.5 = 12000.
                nL1 = SoilModel_ReturnE(HRES.StressPoints(MyN).SL(i), HRES.StressPoints(MyN).SVeff(i - 1), True) / (2 * (1 + HRES.StressPoints(MyN).SL(i).v))
                ' A segment with no friction keeps only the curve seeded by PassPtoPYresponse.
                ' Otherwise the curve uses the larger of the shaft and fin diameters at point i,
                ' held in the reused x1.
                If shaftQ > 0 Then
                    x1 = HRES.StressPoints(MyN).D_Shaft(i)
                    x1 = Max(x1, HRES.StressPoints(MyN).D_FINS(i))
                    Dim y0 = x1
                    Call SetPYresponse_ShaftFriction(PYshaft(Ipy), nL1, x, y0, Ncount, shaftQ, ShaftStress, DS1.ProjectInfo, Dh, Shaft_EXP, Shaft_RM, HRES.StressPoints(MyN).SL(i).Model, HRES.StressPoints(MyN).SL(i).UseStrainSoftening, HRES.StressPoints(MyN).SL(i), y0, HA, HP)
                End If
                ' POS is the 3D distance from the segment's point i-1 to the tip. It pairs X with
                ' ytip, Z with tx and Y with z0tip, matching how the tip coordinates were built.
                PYshaft(Ipy).POS = Sqrt((HRES.StressPoints(MyN).X(i - 1) - ytip) ^ 2 + (HRES.StressPoints(MyN).Z(i - 1) - tx) ^ 2 + (HRES.StressPoints(MyN).Y(i - 1) - z0tip) ^ 2)
            Next i
            Dim tempZ As Double
            Dim bBEAM As Boolean = False
            If HP.GeneralType = 2 Then bBEAM = True
            Dim yInput() As Double = Nothing
            ' Displacement points come from the tip curve and from every N_NL-th shaft curve. The
            ' solver then evaluates the pile at each of these displacements.
            Call SetYinputForPYresponse(PY, PYshaft, N_NL, yInput)
            If HP.GeneralType <> 2 Then
                ' Non-plate types solve with the shaft curves and the structural section
                ' PYpileSTR. GeneralType 2 goes to the plate-base routine instead.
                Call IterateSettlementsDetailedMethod_NLstrSECTION(bBEAM, HRES.PYresponse(MyN), PY, PYshaft, HRES.StressPoints(MyN).PYpileSTR, tempZ, yInput, False, 25)
            Else
                Call IterateSettlementsPlateBaseNoShaft_NLstrSECTION(HRES.PYresponse(MyN), PY, PYshaft, HRES.StressPoints(MyN).PYpileSTR, tempZ, yInput, False, 25)
            End If
        End Sub

        ''' <summary>
        ''' Returns an axial spring stiffness: EA from GetEA divided by the length times MyI.ConvLD.
        ''' Material indices above the last entry of the Project3D rebar, concrete or timber arrays
        ''' are first clamped to that entry, so an out-of-range index falls back to the last
        ''' material. Example: EA 2,000,000 over length 10 with ConvLD 1 gives 200,000.
        ''' </summary>
        Public Shared Function Kaxial_NH(ByRef NH As Object, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef tempL As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef LoadType As Integer, Optional nonprismatic As Boolean = False, Optional rescalefactor As Single = 1) As Double
            Dim Csec As New MOD_ConcreteSections.ConcreteSection(0)
            If nonprismatic Then
                ' NH is typed Object, so getConcreteSection is bound at run time. The nonprismatic
                ' form also passes the rescale factor.
                Csec = NH.getConcreteSection(True, rescalefactor)
            Else
                Csec = NH.getConcreteSection
            End If
            If Csec.RebarMatIndex > Project3D.RebarSteel.GetUpperBound(0) Then Csec.RebarMatIndex = Project3D.RebarSteel.GetUpperBound(0)
            If Csec.ConcMatIndex > Project3D.Concrete.GetUpperBound(0) Then Csec.ConcMatIndex = Project3D.Concrete.GetUpperBound(0)
            If Csec.TimberMatIndex > Project3D.Timber.GetUpperBound(0) Then Csec.TimberMatIndex = Project3D.Timber.GetUpperBound(0)
            Return Csec.GetEA(MyI, LoadType, P3) / (tempL * MyI.ConvLD)
        End Function

        ''' <summary>
        ''' Uses the same section lookup and index clamping as Kaxial_NH, but returns EA itself. It
        ''' also hands back a copy of the section through SEC, which always receives a new instance
        ''' that replaces whatever the caller passed.
        ''' </summary>
        Public Shared Function Get_EA(ByRef NH As Object, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef LoadType As Integer, Optional nonprismatic As Boolean = False, Optional rescalefactor As Single = 1, Optional ByRef SEC As MOD_ConcreteSections.ConcreteSection = Nothing) As Double
            Dim Csec As New MOD_ConcreteSections.ConcreteSection(0)
            If nonprismatic Then
                Csec = NH.getConcreteSection(True, rescalefactor)
            Else
                Csec = NH.getConcreteSection
            End If
            If Csec.RebarMatIndex > Project3D.RebarSteel.GetUpperBound(0) Then Csec.RebarMatIndex = Project3D.RebarSteel.GetUpperBound(0)
            If Csec.ConcMatIndex > Project3D.Concrete.GetUpperBound(0) Then Csec.ConcMatIndex = Project3D.Concrete.GetUpperBound(0)
            If Csec.TimberMatIndex > Project3D.Timber.GetUpperBound(0) Then Csec.TimberMatIndex = Project3D.Timber.GetUpperBound(0)

            Dim reval As Double = Csec.GetEA(MyI, LoadType, P3)

            SEC = New MOD_ConcreteSections.ConcreteSection(0)
            Csec.Copy(SEC)

            Return reval
        End Function

        Public Sub PerformSettlementAnalysis_PlateMode(ByRef MyN As Integer, ByRef DS1 As MOD_DesignSection.DesignSection, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil), ByRef H As MOD_Helical.Helical_Anchor, ByRef OptPerformTension As Boolean, ByRef HP As MOD_Helical.Helical_Pile, ByRef HA As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings, ByRef HRES As MOD_HelicalPileResults.HelicalPileResults, OptIncludeExternalRC As Boolean)
            'INDEX OVERVIEW---------------------------------------------------
            ' 0 = Leading
            '-----------------------------------------------------------------
            Dim tx = HP.Z - (HP.Lfree + HP.Lfix) * Sin(HP.Angle * PI / 180)
            ' Unlike the non-linear section routine, there is no plan angle here. The tip and all
            ' POS values below lie in the X-Z plane.
            Dim ytip = HP.X - (HP.Lfree + HP.Lfix) * Cos(HP.Angle * PI / 180)
            '-------------------------------------------------------------
            ' "Tip" response of some sort
            '-------------------------------------------------------------
            Dim iT As Integer
            Dim PY(0) As MOD_HelicalPileResults.PYresponse
            Dim N_Focus As Integer = 10
            Dim maxP = HRES.MyPlates.GetUpperBound(0)
            ' In the compression default, the lead plate and the tip plate act as one bearing
            ' element, so their capacities and areas are summed. The tension branch below replaces
            ' both with the first plate alone.
            Dim CapS As Double = HRES.MyPlates(0).CAPGEOULT(MyN) + HRES.MyTipPlate.CAPGEOULT(MyN)
            Dim Ahelic As Double = HRES.MyTipPlate.Ah + HP.MyPlates(0).Ah
            Dim Shaft_EXP As Double = HA.Settlement_Shaft_EXP
            Dim Shaft_RM As Double = HA.Settlement_Shaft_RM
            Dim Ncount As Integer = 3

            '-------------------------------------------
            ' DISTURBANCE ON TIP RESPONSE IF ANY
            '-------------------------------------------
            Dim efact() As Double
            ' Each plate gets a stiffness factor, defaulting to 1. It is replaced from the
            ' installation disturbance only when that object exists and the setting is on, using
            ' the tension or compression variant to match the load direction.
            ReDim efact(maxP)
            Dim ip As Integer
            For ip = 0 To maxP
                efact(ip) = 1
            Next
            If Not PlateInstallationDisturb Is Nothing Then
                If HA.ConsiderDisturbanceEffects Then
                    For ip = 0 To maxP
                        If OptPerformTension Then
                            efact(ip) = PlateInstallationDisturb.Return_Installation_Distrurbance_EL_Tension(ip)
                        Else
                            efact(ip) = PlateInstallationDisturb.Return_Installation_Distrurbance_EL(ip)
                        End If
                    Next
                End If
            End If
            '-------------------------------------------------------------
            ' "PLATE(S)" response of some sort
            '-------------------------------------------------------------
            ReDim PY(maxP)
            Dim my_qtip As Double
            Dim bIncludeQunder As Boolean = False
            If OptPerformTension Then
                CapS = HRES.MyPlates(0).CAPGEOULT_TENS(MyN)
                Ahelic = HP.MyPlates(0).Ah
            Else
                bIncludeQunder = True
                ' Under-plate pressure comes from overconsolidation: (OCR-1) times V_SVE times the
                ' combined area, floored at zero. Example: OCR 3, V_SVE 50 and area 0.1 give
                ' 2*50*0.1 = 10, while OCR 1 or less gives 0. In tension my_qtip keeps its default
                ' of 0.
                my_qtip = Math.Max(HRES.MyTipPlate.MySL(MyN).OCR - 1, 0) * HRES.MyTipPlate.V_SVE(MyN) * Ahelic
            End If
            Call PassPtoPYresponse(PY(0), CapS, N_Focus, 0.99, bIncludeQunder, my_qtip, 1)
            Call SetPYresponse_Plate(MyN, PY(0), HRES.MyPlates(0), CapS, Ahelic, efact(0), HA, Ncount, True, bIncludeQunder, my_qtip, HP)
            iT = 0
            ' The lead plate's POS is its X-Z distance from the tip. The solver uses it as the
            ' reference for ordering plates against shaft segments.
            PY(0).POS = Sqrt((HP.MyPlates(iT).X - ytip) ^ 2 + (HP.MyPlates(iT).Z - tx) ^ 2)
            '-------------------------------------------------------------
            If maxP > 0 Then
                For iT = 1 To maxP
                    If OptPerformTension Then
                        CapS = HRES.MyPlates(iT).CAPGEOULT_TENS(MyN)
                    Else
                        CapS = HRES.MyPlates(iT).CAPGEOULT(MyN)
                    End If
                    ' A plate with zero capacity gets a two-point curve instead. Both loads stay
                    ' 0, and the second displacement equals the lead plate's largest displacement,
                    ' so the plate adds no load over the whole range of the lead curve.
                    If CapS <> 0 Then

                        Call PassPtoPYresponse(PY(iT), CapS, N_Focus, 0.99, False, 0, 1)
                        PY(iT).POS = Sqrt((HP.MyPlates(iT).X - ytip) ^ 2 + (HP.MyPlates(iT).Z - tx) ^ 2)
                        Call SetPYresponse_Plate(MyN, PY(iT), HRES.MyPlates(iT), CapS, HP.MyPlates(iT).Ah, efact(iT), HA, Ncount, True, False, 0, HP)
                    Else
                        ReDim PY(iT).P(1)
                        ReDim PY(iT).y(1)
                        PY(iT).y(1) = PY(0).y(PY(0).y.GetUpperBound(0))
                    End If
                Next iT
            End If
            Dim Dshaft As Double = H.Dp
            If HP.ShaftIsGrouted Then Dshaft = HP.ShaftGroutDiameter
            ' The default perimeter is pi*D converted by ConvDX, with D the grout diameter when
            ' the shaft is grouted. A non-zero SectionType uses the user perimeter instead.
            Dim perShaft As Double = PI * Dshaft * DS1.ProjectInfo.ConvDX
            If H.SectionType <> 0 Then perShaft = H.PerimeterUser * DS1.ProjectInfo.ConvDX

            Dim nPy As Integer = HRES.StressPoints(MyN).Z.GetUpperBound(0)
            Dim PYshaft(nPy - 1) As MOD_HelicalPileResults.PYresponse
            Dim Ipy As Integer = -1
            Dim kPYshaft(nPy - 1) As Double
            Dim Ishaft0 As Double = 0
            Dim HasDifferentGroutSection As Boolean = False
            ' Each of these features makes the section vary along the shaft. In that case every
            ' segment averages the grout perimeter at its two end points instead of using the
            ' single default.
            If HP.ShaftIsGrouted = True And HP.ShaftGroutLimitLength = True Then HasDifferentGroutSection = True
            If H.HasExternalPipe Then HasDifferentGroutSection = True
            If H.HasExternalRC Then HasDifferentGroutSection = True
            If HP.GeneralType = 0 Then
                If Not HP.MyFins Is Nothing Then
                    If HP.MyFins.Count > 0 Then
                        HasDifferentGroutSection = True
                    End If
                End If
            End If
            For iT = nPy To 1 Step -1
                Ipy = Ipy + 1
                Dim ShaftStress As Double = 0
                Dim nL1 As Double
                Dim shaftQ As Double = 0
                If HasDifferentGroutSection Then
                    Dim x0 = Return_ShaftGroutPerimeterAtPoint(HRES.StressPoints(MyN), iT - 1, H, DS1, HP, Nothing)
                    Dim x1 = Return_ShaftGroutPerimeterAtPoint(HRES.StressPoints(MyN), iT, H, DS1, HP, Nothing)
                    perShaft = 0.5 * (x0 + x1)
                End If

                shaftQ = IntegrateStressPointsShaftFriction(HRES.StressPoints(MyN), iT - 1, iT, perShaft, ShaftStress)
                Ishaft0 = Ishaft0 + shaftQ
                Call PassPtoPYresponse(PYshaft(Ipy), shaftQ, N_Focus, 0.99, False, 0, 1)
                ' This is the same shear modulus G = E/(2(1+v)) as in the non-linear section
                ' routine, except that SoilModel_ReturnE is called with False here.
                nL1 = SoilModel_ReturnE(HRES.StressPoints(MyN).SL(iT), HRES.StressPoints(MyN).SVeff(iT - 1), False) / (2 * (1 + HRES.StressPoints(MyN).SL(iT).v))
                If shaftQ > 0 Then
                    ' With a varying section, the curve uses the grout diameter at point iT,
                    ' raised to the fin diameter there and divided by ConvDX. Otherwise Dshaft is
                    ' passed unchanged. Both paths pass the lead plate diameter.
                    If HasDifferentGroutSection Then
                        Dim y1 = Return_ShaftGroutDiameterAtPoint(HRES.StressPoints(MyN), iT, H, DS1, HP, OptIncludeExternalRC, Nothing)
                        y1 = Max(y1, HRES.StressPoints(MyN).D_FINS(iT))
                        Dim y0 = y1 / DS1.ProjectInfo.ConvDX
                        Call SetPYresponse_ShaftFriction(PYshaft(Ipy), nL1, perShaft, y0, Ncount, shaftQ, ShaftStress, DS1.ProjectInfo, HP.MyPlates(0).D, Shaft_EXP, Shaft_RM, HRES.StressPoints(MyN).SL(iT).Model, HRES.StressPoints(MyN).SL(iT).UseStrainSoftening, HRES.StressPoints(MyN).SL(iT), y0, HA, HP)
                    Else
                        Call SetPYresponse_ShaftFriction(PYshaft(Ipy), nL1, perShaft, Dshaft, Ncount, shaftQ, ShaftStress, DS1.ProjectInfo, HP.MyPlates(0).D, Shaft_EXP, Shaft_RM, HRES.StressPoints(MyN).SL(iT).Model, HRES.StressPoints(MyN).SL(iT).UseStrainSoftening, HRES.StressPoints(MyN).SL(iT), Dshaft, HA, HP)
                    End If
                End If
                PYshaft(Ipy).POS = Sqrt((HRES.StressPoints(MyN).X(iT - 1) - ytip) ^ 2 + (HRES.StressPoints(MyN).Z(iT - 1) - tx) ^ 2)
                ' Only segments with positive shaft stress get an axial spring. Its length is the
                ' X-Z distance from the pile head to point iT-1, so deeper segments get longer
                ' lengths. The remaining kPYshaft entries stay 0.
                If ShaftStress > 0 Then
                    Dim Lkactshaft = Sqrt((HP.X - HRES.StressPoints(MyN).X(iT - 1)) ^ 2 + (HP.Z - HRES.StressPoints(MyN).Z(iT - 1)) ^ 2)
                    kPYshaft(Ipy) = Kaxial_Shaft(MyN, H, ShaftStress, HA, DS1.ProjectInfo, HA.Settlement_IncludeCorrosion, True, Lkactshaft, HP, HRES)
                End If
            Next iT
            ' This is the axial spring of the free length HP.Lfree, handed to the solver together
            ' with the per-segment springs.
            Dim Lkfree As Double = Kaxial_Shaft(MyN, H, HP.Lfree, HA, DS1.ProjectInfo, HA.Settlement_IncludeCorrosion, True, HP.Lfree - 1, HP, HRES)
            Dim yInput() As Double = Nothing
            ' Every 10th shaft curve contributes displacement points, starting with PYshaft(0).
            Call SetYinputForPYresponse(PY, PYshaft, 10, yInput)
            Call IterateSettlementsDetailedMethod(HRES.PYresponse(MyN), PY, PYshaft, kPYshaft, Lkfree, yInput, False, 25)

            ' In tension, the combined curve is cut after the first displacement above
            ' Settlement_Ymax (that point is kept), and all displacements are then negated.
            ' Example: y values 0, 5, 12, 20 with Ymax 10 become 0, -5, -12. If no point exceeds
            ' Ymax, the curve is only negated.
            If OptPerformTension Then
                Dim yMax As Double = HA.Settlement_Ymax
                For iT = 0 To HRES.PYresponse(MyN).y.GetUpperBound(0)
                    If HRES.PYresponse(MyN).y(iT) > yMax Then
                        ReDim Preserve HRES.PYresponse(MyN).y(iT)
                        ReDim Preserve HRES.PYresponse(MyN).P(iT)
                        Exit For
                    End If
                Next iT
                Call Mod_Math.Array_Multiply(HRES.PYresponse(MyN).y, -1.0#)
            End If


        End Sub

        ''' <summary>
        ''' Builds the sorted list of target displacements. It takes the whole lead-plate curve,
        ''' plus the last five or fewer displacements of each other plate curve and of every
        ''' StepPYshaft-th shaft curve. This way the list also reaches the ends of those curves.
        ''' </summary>
        Private Sub SetYinputForPYresponse(ByRef PYplates() As MOD_HelicalPileResults.PYresponse, ByRef PYshaft() As MOD_HelicalPileResults.PYresponse, ByRef StepPYshaft As Integer, ByRef yInput() As Double)
            Dim Ljm As Integer = PYplates(0).y.GetUpperBound(0)
            ReDim yInput(Ljm)
            yInput = PYplates(0).y
            Dim maxIP = PYplates.GetUpperBound(0)
            Dim iT, Lk As Integer
            Dim maxSteps As Integer = 4
            Dim idxmax As Integer
            If maxIP > 0 Then
                For iT = 1 To maxIP
                    maxSteps = 4
                    idxmax = PYplates(iT).y.GetUpperBound(0)
                    ' Capping maxSteps at idxmax keeps short curves from indexing below 0.
                    ' Example: idxmax 10 appends indices 6 to 10, while a two-point curve with
                    ' idxmax 1 appends indices 0 and 1.
                    maxSteps = Min(maxSteps, idxmax)
                    Ljm = yInput.GetUpperBound(0)
                    Lk = Ljm + maxSteps + 1
                    ReDim Preserve yInput(Lk)
                    Dim i2 As Integer = 0
                    For i1 As Integer = idxmax - maxSteps To idxmax
                        i2 = i2 + 1
                        yInput(Ljm + i2) = PYplates(iT).y(i1)
                    Next i1
                Next iT
            End If
            If Not PYshaft Is Nothing Then
                maxIP = PYshaft.GetUpperBound(0)
                ' Shaft curves 0, StepPYshaft, 2*StepPYshaft and so on are sampled the same way. A
                ' Nothing or empty shaft array adds nothing.
                For iT = 0 To maxIP Step StepPYshaft
                    maxSteps = 4
                    idxmax = PYshaft(iT).y.GetUpperBound(0)
                    maxSteps = Min(maxSteps, idxmax)
                    Ljm = yInput.GetUpperBound(0)
                    Lk = Ljm + maxSteps + 1
                    ReDim Preserve yInput(Lk)
                    Dim i2 As Integer = 0
                    For i1 As Integer = idxmax - maxSteps To idxmax
                        i2 = i2 + 1
                        yInput(Ljm + i2) = PYshaft(iT).y(i1)
                    Next i1
                Next iT
            End If
            ' Sorting and then removing duplicates leaves one entry per distinct displacement.
            ' Curves that share points, such as zero-capacity plates repeating the lead plate's
            ' last value, therefore add no repeated steps.
            Array_Sort(yInput, False)
            Array_removeDuplicates(yInput)
            ' LOOK FOR NEGATIVE VALUES
            maxSteps = yInput.GetUpperBound(0)
            iT = maxSteps
            Do While yInput(iT) < 0
                iT = iT - 1
                If iT = 0 Then Exit Sub
            Loop
            If iT <> maxSteps Then
                ReDim Preserve yInput(iT)
            End If
        End Sub

        ''' <summary>
        ''' Combines the curves starting from the lead plate, PYplates(0), and moving along the pile
        ''' in POS order. For each yInput(i), from i = 1, the lead plate's load at that displacement
        ''' is passed to IterateShaftSprings_P over the shaft segments up to the next plate. The
        ''' returned load and displacement become the running values, and that plate's load at the
        ''' reached displacement is added. Point 0 is fixed at zero load and displacement.
        ''' </summary>
        Public Sub IterateSettlementsDetailedMethod_TOP_DOWN(ByRef PY As MOD_HelicalPileResults.PYresponse, ByRef PYplates() As MOD_HelicalPileResults.PYresponse, ByRef PYshaft() As MOD_HelicalPileResults.PYresponse, ByRef kShaft() As Double, ByRef kfree As Double, ByRef yInput() As Double)

            Dim i, maxnS, maxIP, iP, maxSH As Integer

            maxnS = yInput.GetUpperBound(0)
            maxIP = PYplates.GetUpperBound(0)
            Call ResizePYresponse(PY, maxnS)
            maxSH = PYshaft.GetUpperBound(0)
            PY.y(0) = 0
            PY.P(0) = 0
            '---------------------------------------------
            Dim Pp, yp, target_y, yShaft, Pshaft As Double
            Dim iSH, iL As Integer
            For i = 1 To maxnS
                iSH = 0
                iL = 0
                iP = 0
                target_y = yInput(i)
                Pp = ReturnPatY(PYplates(iP), target_y)
                If maxIP > 0 Then
                    For iP = 1 To maxIP
                        ' iL advances until it reaches a shaft segment beyond plate iP, one at the
                        ' same POS to three decimals, or the last segment. iL is not reset between
                        ' plates, so each search continues from where the previous plate stopped.
                        Do While PYshaft(iL).POS <= PYplates(iP).POS
                            If Round(PYplates(iP).POS, 3) = Round(PYshaft(iL).POS, 3) Then Exit Do
                            iL = iL + 1
                            If iL = maxSH Then Exit Do
                        Loop
                        Pshaft = IterateShaftSprings_P(Pp, target_y, PYshaft, kShaft, iSH, iL, yShaft)
                        Pp = Pshaft
                        target_y = yShaft
                        ' The next stretch of shaft starts after the segment just used, so no
                        ' segment is passed twice within one step.
                        iSH = iL + 1
                        yp = ReturnPatY(PYplates(iP), target_y)
                        Pp = Pp + yp
                    Next iP
                End If
                ' Any segments remaining above the last plate are passed in one call ending at
                ' maxSH.
                If iSH <= maxSH Then
                    iL = maxSH
                    Pshaft = IterateShaftSprings_P(Pp, target_y, PYshaft, kShaft, iSH, iL, yShaft)
                    Pp = Pshaft
                    target_y = yShaft
                End If
                If kfree > 0 Then
                    ' The displacement that DX_Spring gives for the accumulated load on kfree is
                    ' added on top of the displacement reached at the top of the shaft.
                    yp = DX_Spring(Pp, kfree)
                    target_y = target_y + yp
                End If
                PY.y(i) = target_y
                PY.P(i) = Pp
            Next i

        End Sub

    End Class


End Module

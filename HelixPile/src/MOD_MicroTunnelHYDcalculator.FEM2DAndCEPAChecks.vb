' Computes pipe stresses at the points of staged result sets: point temperatures and thermal axial
' stress, external surcharge from 3D loads, bending and axial stress from 2D FEM displacements,
' and combined hoop and longitudinal stress checks, plus a two-column report table of the chosen
' calculation options. FEM values are interpolated from result triangles into DisplacementFEM,
' turned into per-stage displacements relative to the first stage, then into curvature moments and
' segment strains that are added to each point's INST stresses. SetResTemperatures has to run
' before AddTemperatureStress, which reads the point temperatures, and the stress-adding methods
' accumulate with +=, so each should run once per result set. Set_CEPA_Checks later reads INST.q,
' the thermal and bending stresses and the FEM moments to produce Tresca and von Mises values.
Partial Module MOD_MicroTunnelHYDcalculator

    Partial Public Class MicroTunnelHydraulicFractureCalculator

        ''' <summary>
        ''' When TemperatureCalc is 1 or lower, every point gets the project-wide operating and
        ''' installation temperatures; for higher values the temperatures already stored on the
        ''' points are left as they are.
        ''' </summary>
        Public Sub SetResTemperatures(ByRef RES As HydFractureStageResults)
            If Me.TemperatureCalc <= 1 Then
                For Each p In RES.PT
                    p.Temperature_Operate = Me.OperationalTemperature
                    p.Temperature_Install = Me.InstallationTemperature
                Next
            End If
        End Sub
        ''' <summary>
        ''' Thermal axial stress is ΔT·E·α, with ΔT = operating minus installation temperature and E
        ''' scaled by ConvFY; for example ΔT = 50, E = 29000, α = 6.5e-6 gives 50·29000·6.5e-6 =
        ''' 9.425. It is positive when the pipe runs hotter than installed. HDPE sections get
        ''' nothing here. The value is added to AxialStressOperational, so calling this twice counts
        ''' it twice.
        ''' </summary>
        Public Sub AddTemperatureStress(ByRef u As UtilitySection, ByRef RES As HydFractureStageResults, ByRef P3 As Project3D_Deep)
            If u.TYPE <> UTILITY_TYPE.HDPE Then
                Dim E As Double = u.BM.E * P3.GeneralInfo.ConvFY
                Dim A As Double = u.ReturnThermalExpansionCoefficient(P3.GeneralInfo.UnitSystem)
                For Each p In RES.PT
                    p.INST.AxialStressTemperature = (p.Temperature_Operate - p.Temperature_Install) * E * A
                    p.INST.AxialStressOperational += p.INST.AxialStressTemperature
                Next
            End If
        End Sub
#Region "Report"
        ''' <summary>
        ''' Rows are collected as header/text pairs and then copied into a 2 by N string array,
        ''' where first index 0 holds headers and 1 holds texts; the first row is the
        ''' "Subject"/"Description" title. Where a mode value matches no Case, rows built from st
        ''' keep their preset text, but the Select blocks that add rows directly add no row for that
        ''' option.
        ''' </summary>
        Public Function GenerateAssumptionsTable(ByRef MyI As ProjectInformation, ByVal MyUtilityType As List(Of Integer)) As String(,)
            Dim ROWS As New List(Of TableRow2)
            ROWS.Add(New TableRow2 With {.Header = "Subject", .Text = "Description"})
            '-------------------------------------------Frac equation
            Dim st = "Pmax1"
            ' Any FracEquation value other than 1 reports "Pmax1", because that is the preset
            ' text.
            Select Case Me.FracEquation
                Case 0
                    st = "Pmax1"
                Case 1
                    st = "Full Delft Equations"
            End Select
            ROWS.Add(New TableRow2 With {.Header = "Frac Equation", .Text = st})
            '---------------------------------------------Overburden calc
            st = $"Vertical stress"

            ' Mode 1 reports the average of the two Sigma terms and mode 2 their minimum; other
            ' values keep the "Vertical stress" text.
            Select Case OverburdenMode
                Case 0
                    st = "Vertical stress"
                Case 1
                    st = "0.5(" & GREEK_Sigma & ".he + " & GREEK_Sigma & ".ve)"
                Case 2
                    st = $"min(" & GREEK_Sigma & ".he, " & GREEK_Sigma & ".ve)"
            End Select
            ROWS.Add(New TableRow2 With {.Header = "Overburden calc.", .Text = st})
            '---------------------------------------------------soil strength From Frac
            st = "Center line"

            ' StrengthMode 0 or any value other than 1 or 2 reports "Center line".
            Select Case StrengthMode
                Case 1
                    st = "Average for Rp"
                Case 2
                    st = "Min for Rp"
            End Select
            ROWS.Add(New TableRow2 With {.Header = "Soil strength (frac)", .Text = st})
            '----------------------------------------Rp mode
            st = "RPmax mode"

            ' A value other than 0 or 1 leaves the literal text "RPmax mode" in the table.
            Select Case RPmaxMode
                Case 0
                    st = "From soil type (center)"
                Case 1
                    ' The user factor is shown to three decimals, so 1.23456 appears as "User:
                    ' Rpf=1.235".
                    st = "User: Rpf=" & Math.Round(RPfactorUser, 3)
            End Select
            ROWS.Add(New TableRow2 With {.Header = "RPmax mode", .Text = st})
            '-------------------------------------Fluid density
            ROWS.Add(New TableRow2 With {.Header = GREEK_GAMMA & ".fluid", .Text = Math.Round(FluidDensityFactor, 3) & " " & GREEK_GAMMA & ".w"})
            '------------------------------------------calc step
            ROWS.Add(New TableRow2 With {.Header = "Calc step", .Text = Math.Round(CalcStep, 3) & MyI.UnitL})
            '------------------------------------------FS
            ROWS.Add(New TableRow2 With {.Header = "FS Frac", .Text = Math.Round(FS, 3)})
            '--------------------------------------------------- self thrust
            Select Case ThrustCalcMode
                Case 0
                    ROWS.Add(New TableRow2 With {.Header = "Pull thrust", .Text = "Not calculated"})
                Case 1
                    ROWS.Add(New TableRow2 With {.Header = "Pull thrust", .Text = "Calculated"})
            End Select
            '-----------------------------------------------Point mode
            Select Case PointMode
                Case 0
                    ROWS.Add(New TableRow2 With {.Header = "Soil properties", .Text = "At pipe center"})
                Case 1
                    ROWS.Add(New TableRow2 With {.Header = "Soil properties", .Text = "Top/Center/Bottom"})
            End Select
            '----------------------------------------Arching
            Select Case TopArchingMode
                Case 0
                    ROWS.Add(New TableRow2 With {.Header = "Arching", .Text = "Ignored (use " & GREEK_Sigma & ".v"})
                Case 1
                    ROWS.Add(New TableRow2 With {.Header = "Arching", .Text = "ASTM F1962"})
            End Select
            '----------------------------------------------------Adhesion
            Select Case AdhesionMode
                Case 0
                    ROWS.Add(New TableRow2 With {.Header = "Adhesion", .Text = "100% of c' or Su"})
                Case 1
                    ROWS.Add(New TableRow2 With {.Header = "Adhesion", .Text = Math.Round(Me.AdhesionPercent, 3) & "% of c' or Su"})
            End Select

            ROWS.Add(New TableRow2 With {.Header = "Friction", .Text = Math.Round(Me.DeltaPercent, 3) & "% tan(" & GREEK_PHI & ")"})
            '--------------------------------------------------------Kinetic drag
            Dim ustruka = "psi"
            ' Unit systems 0 and 1 label the drag and hydrokinetic values "psi"; higher systems
            ' use the project stress unit UnitS.
            If MyI.UnitSystem > 1 Then ustruka = MyI.UnitS
            Select Case KineticDragCalculationMode
                Case 0
                    ROWS.Add(New TableRow2 With {.Header = "Kinetic drag", .Text = "Ignored"})
                Case 1
                    ROWS.Add(New TableRow2 With {.Header = "Kinetic drag", .Text = GREEK_M & "u= " & Math.Round(FluidDragResistance, 4) & ustruka})
            End Select
            '----------------------------------------------------------Hydrokinetic pressure
            Select Case HydrokineticCalcMode
                Case 0
                    ROWS.Add(New TableRow2 With {.Header = "Hydrokinetic p", .Text = "ASTM F1962"})
                Case 1
                    ' The user pressure is rounded to one more decimal than the project's RoundF
                    ' setting.
                    ROWS.Add(New TableRow2 With {.Header = "Hydrokinetic p", .Text = "User value=" & Math.Round(Me.FluidHydrokineticPressure, MyI.RoundF + 1) & ustruka})
            End Select
            '----------------------------------------pipe weight
            st = "Ignored"
            Select Case PipeWeightMethod
                Case 1
                    st = "Pipe full water"
                Case 2
                    st = "Pipe empty"
                Case 3
                    ' Mode 3 shows the filled percentage to one decimal, for example 37.46 as
                    ' "37.5% filled water".
                    st = Math.Round(PipePercentFilled, 1) & "% filled water"
            End Select
            ROWS.Add(New TableRow2 With {.Header = "Pipe weight", .Text = st})
            '------------------------------------------------------ Mud flow rate
            ustruka = "gal/min"
            ' Flow rate, yield stress and temperature labels all switch to their metric form only
            ' when UnitSystem is above 1.
            If MyI.UnitSystem > 1 Then ustruka = "lt/min"
            ROWS.Add(New TableRow2 With {.Header = "Mud flowrate Q", .Text = Math.Round(Me.MudFlowRate, 1) & ustruka})
            '---------------------------------------------------------------------Fluid Tyield
            ustruka = "lb/100ft^2"
            If MyI.UnitSystem > 1 Then ustruka = "Pa"
            ROWS.Add(New TableRow2 With {.Header = "Fluid t.yield", .Text = Math.Round(Me.tFluid, 1) & ustruka})
            '---------------------------------------------------------------------Fluid viscocity
            ROWS.Add(New TableRow2 With {.Header = "Fluid viscocity", .Text = Math.Round(Me.FluidViscocity, 1) & "cP"})

            '--------------------------------------------------------Temperature for HDPE
            ustruka = "F"
            If MyI.UnitSystem > 1 Then ustruka = "C"

            ROWS.Add(New TableRow2 With {.Header = "Install Temperature", .Text = Math.Round(Me.InstallationTemperature, 1) & ustruka})

            ROWS.Add(New TableRow2 With {.Header = "Operate Temperature", .Text = Math.Round(Me.OperationalTemperature, 1) & ustruka})

            '-------------------------------------------------------------------------Thermal stress
            If MyUtilityType.Contains(UTILITY_TYPE.STEEL) Then

                st = "Ignored"
                Select Case TemperatureCalc
                    Case 1
                        st = "Defined temperatures"
                End Select

                ROWS.Add(New TableRow2 With {.Header = "Thermal stress (steel)", .Text = st})
            End If
            '----------------------------------------------------------------------------Settlement
            If SettlementMode > 0 Then
                Select Case SettlementMode
                    Case 1
                        ROWS.Add(New TableRow2 With {.Header = "Settlement", .Text = "Estimated"})
                End Select

            End If
            '---------------------------------------------------------------Design life
            ROWS.Add(New TableRow2 With {.Header = "Design life", .Text = Math.Round(Me.HDPE_DesignLife, 3) & " years"})
            '-------------------------------------------------------------Other HDPE parameters
            If MyUtilityType.Contains(UTILITY_TYPE.HDPE) Then
                ROWS.Add(New TableRow2 With {.Header = "HDPE Parameters", .Text = " Following"})
                ROWS.Add(New TableRow2 With {.Header = GREEK_PHI & "all.Install", .Text = Math.Round(Me.HDPE_PHIallow_Install, 3)})
                ROWS.Add(New TableRow2 With {.Header = GREEK_PHI & "all.Operate", .Text = Math.Round(Me.HDPE_PHIallow_Operational, 3)})

                ROWS.Add(New TableRow2 With {.Header = "Install time", .Text = HDPE_InstallTimeHours & " hours"})

                ROWS.Add(New TableRow2 With {.Header = "Cripling FS.Pc.Install", .Text = Math.Round(Me.HDPE_PcFS_Install, 3)})
                ROWS.Add(New TableRow2 With {.Header = "Cripling FS.Pc.Operate", .Text = Math.Round(Me.HDPE_PcFS_Operation, 3)})

            End If

            ' VB array bounds are inclusive, so TB(1, DimX) gives two columns of ROWS.Count
            ' entries each; ROWS holds at least the title row, so DimX is never negative.
            Dim DimX As Integer = ROWS.Count - 1
            Dim TB(1, DimX) As String
            For R = 0 To DimX
                TB(0, R) = ROWS.Item(R).Header
                TB(1, R) = ROWS.Item(R).Text
            Next
            Return TB
        End Function
#End Region
#Region "ExtSurcharge"
        ''' <summary>
        ''' The temporary soil code for section MyN is filled first and the ground-surface level is
        ''' read from the first wall point, and both are passed to the 3D surcharge calculation for
        ''' each point. The resulting INST.q is the applied soil load that sigma_hoop_CEPA_PT later
        ''' uses as Pload.
        ''' </summary>
        Public Sub CalculateExternalSurchargeDS_DefaultApproach(ByRef r As HydFractureStageResults, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep, ByVal OptInclude3Dloads As Boolean)
            Dim UC As New General_SoilCode
            DS.Return_TempUserCode(MyN, UC)
            Dim ZGS As Double = DS.MyWall(0).Y

            For Each p In r.PT
                ' A Poisson's ratio of 0.35 is used unless the point's SoilIndex is above 0, so a
                ' point on soil index 0 also takes the default.
                Dim MyV = 0.35
                If p.SoilIndex > 0 Then
                    MyV = P3.Soils(p.SoilIndex).v
                End If
                p.INST.q = Calculate_SZ3D_AtPointQuick(MyN, p.PT.X, ZGS, p.PT.Z, MyV, DS, UC, False, True, P3)
            Next

        End Sub
#End Region
#Region "FEM_BendingAnalysis"
        ''' <summary>
        ''' Needs at least three points, because each interior point uses both of its neighbours and
        ''' the end points get no moment or strain. If the section tag matches no section, E falls
        ''' back to the first project steel and UtilityType stays 0.
        ''' </summary>
        Public Sub PerformBendingAnalysis_FEM2D(ByRef r As HydFractureStageResults, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep, ByRef u As SubwayAlignment)
            If r.PT.Count > 2 Then
                Dim E As Double = Project3D.Steel(0).E
                Dim USec As UtilitySection = UtilitySection.ReturnFromTag(P3.UtilitySections, u.UtilitySectionTag)
                Dim UtilityType As Integer = 0
                If Not USec Is Nothing Then
                    E = USec.BM.E
                    UtilityType = USec.TYPE
                End If

                Select Case UtilityType
                    Case UTILITY_TYPE.STEEL
                        ' The moment at each point is curvature times this EI, built from E, the
                        ' section inertia Ixx and the ConvEA and ConvDX factors.
                        Dim EI As Double = E * MyI.ConvEA * USec.BM.Ixx * MyI.ConvDX ^ 2
                        CalculateFEMmomentsFromFEMDX_2D(r, EI)
                        Dim LeStrain As Double = 0
                        ' The first and last points are skipped, since AxialStrainFEM2d needs a
                        ' previous and a next point and CalculateFEMmomentsFromFEMDX_2D writes
                        ' Mz_FEM only at interior points.
                        For i = 1 To r.PT.Count - 2

                            ' Bending stress is |M|/Sxx after ConvLD scaling, added to whatever
                            ' operational bending stress the point already carries.
                            r.PT(i).INST.BendingStressOperational += Math.Abs(r.PT(i).Mz_FEM * MyI.ConvLD / USec.BM.Sxx)

                            LeStrain = AxialStrainFEM2d(r.PT(i - 1), r.PT(i), r.PT(i + 1))
                            r.PT(i).INST.AxialStressOperational += LeStrain * E * MyI.ConvFY
                            ' The axial force is the same strain-based stress times the section
                            ' area A.
                            r.PT(i).P_FEM = LeStrain * E * MyI.ConvFY * USec.BM.A

                        Next
                    ' Moments are first computed with the modulus of the material's first point,
                    ' then each point's moment is scaled by the ratio of its temperature modulus
                    ' to that modulus. Because moment is linear in EI, this equals using the
                    ' temperature modulus directly; for example 800 and 600 give Mz × 0.75.
                    Case UTILITY_TYPE.HDPE
                        '-------------------------HDPE------------------------------------
                        Dim k = HDPE_Material.ReturnIndexFromTag(P3.HPDE_Materials, USec.MATERIAL_NAME)
                        Dim Material As HDPE_Material = P3.HPDE_Materials(k).Clone


                        Dim MyFinalDateEstimate As New Date

                        MyFinalDateEstimate = MyFinalDateEstimate.AddYears(50)
                        Dim Ef = MyFinalDateEstimate.ToOADate

                        Dim DateConst As New Date
                        DateConst = DateConst.AddHours(Me.HDPE_InstallTimeHours)
                        Dim EiOA = DateConst.ToOADate


                        Dim Y As New Date
                        Y = Y.AddYears(Me.HDPE_DesignLife)
                        Dim MyDATEoa As Double = Y.ToOADate

                        Dim chr = Material.GetChangeRatioFromEref(Ef, EiOA)

                        Dim EI As Double = Material.PT(0).E * MyI.ConvEA * USec.BM.Ixx * MyI.ConvDX ^ 2
                        CalculateFEMmomentsFromFEMDX_2D(r, EI)

                        For i = 1 To r.PT.Count - 2
                            ' The material point returned for the point's operating temperature
                            ' supplies the E used for both the moment scaling and the axial
                            ' stress.
                            Dim HDPEpt = Material.ReturnMaterialPointAtTemperature(r.PT(i).Temperature_Operate)
                            r.PT(i).Mz_FEM *= HDPEpt.E / Material.PT(0).E
                            r.PT(i).INST.BendingStressOperational += Math.Abs(r.PT(i).Mz_FEM * MyI.ConvLD / USec.BM.Sxx)
                            Dim LeStrain = AxialStrainFEM2d(r.PT(i - 1), r.PT(i), r.PT(i + 1))

                            r.PT(i).P_FEM = LeStrain * HDPEpt.E * MyI.ConvFY * USec.BM.A
                            r.PT(i).INST.AxialStressOperational += LeStrain * HDPEpt.E * MyI.ConvFY

                        Next
                End Select
            End If
        End Sub
#End Region
#Region "FEM2d"

        Public Sub SetFEM2D_HDDresults(ByRef L As List(Of HYDfractureStageResultHolder), ByRef DS As DesignSection, ByRef nSection As Integer)
        End Sub
        ''' <summary>
        ''' For each result point, the triangles are scanned in list order and the first active one
        ''' containing the point's (X, Z) supplies interpolated displacement, SVE and u; Exit For
        ''' makes the first match win where triangles overlap. Points outside every active triangle
        ''' keep their earlier values. The cost grows with points times triangles.
        ''' </summary>
        Public Shared Sub getFEM2Dresults(ByVal TriangleList As List(Of ResultTriangle), ByRef res As HydFractureStageResults, ByVal c As Integer)
            For Each pt In res.PT
                For i = 0 To TriangleList.Count - 1
                    If TriangleList(i).active Then
                        If TriangleList(i).PointInTriangle(pt.PT.X, pt.PT.Z) Then
                            Dim SVV As Double
                            Dim SVE As Double
                            Dim u As Double
                            Dim SHH As Double
                            Dim X As Double
                            Dim Z As Double
                            TriangleList(i).GetValuesAtPoint(pt.PT.X, pt.PT.Z, SVV, SVE, u, SHH, X, Z)

                            pt.DisplacementFEM.X = X
                            pt.DisplacementFEM.Z = Z
                            pt.SVE_FEM = SVE
                            pt.u_FEM = u

                            Exit For
                        End If
                    End If
                Next
            Next
        End Sub
        ''' <summary>
        ''' For every stage after the first, Displacement becomes that stage's FEM displacement
        ''' minus the first stage's at the same point index; for example Z of -0.010 in stage 0 and
        ''' -0.025 in stage 2 gives -0.015. Stage 0 must have at least as many points as each later
        ''' stage, its own Displacement is not set here, and single-stage holders are left
        ''' unchanged.
        ''' </summary>
        Public Shared Sub SetResultHolderDisplacementDifferences(ByRef o As HYDfractureStageResultHolder, ByRef MyI As ProjectInformation)
            If o.RES.Count > 1 Then
                For j = 1 To o.RES.Count - 1
                    For i = 0 To o.RES(j).PT.Count - 1
                        o.RES(j).PT(i).Displacement = o.RES(j).PT(i).DisplacementFEM - o.RES(0).PT(i).DisplacementFEM
                    Next
                Next
            End If
        End Sub
        ''' <summary>
        ''' Builds a chainage axis from the cumulative distances between consecutive points, for
        ''' example segment lengths 5 and 6 give X = 0, 5, 11. The ordinates are vertical
        ''' displacements scaled by ConvDX, the curvature of that profile is computed, and the
        ''' curvatures are multiplied by EI to give moments.
        ''' </summary>
        Public Shared Sub CalculateFEMmomentsFromFEMDX_2D(ByRef r As HydFractureStageResults, ByRef EI As Double)
            Dim X As New List(Of Double)
            Dim y As New List(Of Double)
            X.Add(0)
            y.Add(r.PT(0).Displacement.Z)
            For i = 1 To r.PT.Count - 1
                X.Add(X(i - 1) + Node_Distance(r.PT(i - 1).PT, r.PT(i).PT))
                y.Add((r.PT(i).Displacement.Z) * Project3D.GeneralInfo.ConvDX)
            Next
            ' The first ordinate is replaced by the second, which makes the first segment flat;
            ' this also means the unscaled first value is used only when there is a single point.
            If y.Count > 1 Then
                y(0) = y(1)
            End If

            '------------------------------------------ASCE METHOD------------------------------
            Dim MyM = InclinationFitting.CalculateCurvature(X, y)

            ' NaN curvatures are set to zero, so they give zero moment instead of turning the
            ' stresses built from them into NaN.
            For i = 0 To MyM.Count - 1
                If Double.IsNaN(MyM(i)) Then
                    MyM(i) = 0
                End If
            Next


            ' Curvatures are multiplied by EI in place, so MyM then holds moments M = EI·κ.
            Mod_Math.ListMultiplyByVal(MyM, EI)


            ' Only interior points receive Mz_FEM, so the end points keep whatever moment they had
            ' before.
            For i = 1 To r.PT.Count - 2
                r.PT(i).Mz_FEM = MyM(i)
            Next

        End Sub

        ''' <summary>
        ''' The strain of each neighbouring segment is its change in X displacement, scaled by
        ''' ConvDX, over its length, and the larger of the two is returned. For example X
        ''' displacements 0, 0.002 and 0.005 with both lengths 10 give 0.0002 and 0.0003, so 0.0003
        ''' is used before scaling. Only the X component counts, and consecutive points must not
        ''' coincide, because a zero length makes the Double division give infinity or NaN instead
        ''' of throwing.
        ''' </summary>
        Public Shared Function AxialStrainFEM2d(ByRef ptPREV As HYDfractureResultPoint, ByRef pt As HYDfractureResultPoint, ByRef ptNEXT As HYDfractureResultPoint) As Double
            Dim V1 As Node3D = pt.Displacement - ptPREV.Displacement
            Dim V2 As Node3D = ptNEXT.Displacement - pt.Displacement
            Dim L1 = Node_Distance(pt.PT, ptPREV.PT)
            Dim L2 = Node_Distance(pt.PT, ptNEXT.PT)
            Dim d1 = V1.X * Project3D.GeneralInfo.ConvDX / L1
            Dim d2 = V2.X * Project3D.GeneralInfo.ConvDX / L2
            Return Math.Max(d1, d2)
        End Function
#End Region

#Region "CEPA"
        ''' <summary>
        ''' Runs the combined checks, which write the point's se values, then returns se divided by
        ''' 0.9·Fy; for example se = 30 and Fy = 50 give 30/45 = 0.667, and values above 1 exceed
        ''' the limit.
        ''' </summary>
        Function CEPA_StressChecks(ByRef p As HYDfractureResultPoint, ByRef SB As SteelBeam, ByRef v As Double, ByRef Epipe As Double, ByRef MyI As ProjectInformation, ByVal Moment_Calc_Type As Integer) As Double

            'add/change stress before
            Set_CEPA_Checks(p, SB, v, Epipe, MyI, Moment_Calc_Type)
            Dim fy = SB.Fy * 0.9

            Return p.INST.se / fy
        End Function
        Sub Set_CEPA_Checks(ByRef p As HYDfractureResultPoint, ByRef SB As SteelBeam, ByRef v As Double, ByRef Epipe As Double, ByRef MyI As ProjectInformation, ByVal Moment_Calc_Type As Integer)
            '- Section 5.8.5 Combined Loading
            'Check combined loading using the following, only at the installation phase. The cases under investigation should include:
            'a) Case 1 – Steel pipe empty
            'Case 2 – Steel pipe full e.g. at time of pressure testing
            'b) Internal Pressure (Case 2 only, assuming if the pipe is empty, pressure is equal to zero)
            '+ Temperature effects (Case 1 and Case 2)
            'Axial Stresses:
            'SA,AP = to be calculated (see Section 5.7.6)
            'SA,S = calculated using Equation 20 (at this time the water should be assumed to be exerting negligible hydrostatic pressure)
            'SA,T = 0 thermal curvature
            'Total Axial =SA = SA,AP + SA,S + SA,T (from Equation 29)
            'Bending Stresses:
            'SB,P = 0
            'SB,S = calculated at system self weight (Equation 28, then pressure based, then using superposition)
            'SB,L = calculated at applied soil stress
            'SB,T = 0 (assume thermal curvature over entire pipe span that can be calculated independently using FEM for continuity)
            'Total Bending = SB = SB,P + SB,S + SB,L + SB,T (from Equation 32)
            'Hoop Stresses:
            'SH,AP = calculated using Equation 21
            'SH,W = calculated using Equation 23
            'SH,P = calculated using Equation 22
            'Total Hoop Stress = SH = SH,W + SH,S + SH,P + SH,T (from Equation 33)

            'Allowable Stresses:
            'Se,A = use Equation 17, Equation 18 or Equation 19, depending on the selected failure mode check
            'Se = Se,A × 0.75 × Fy (from Equation 34)
            Dim IN2_ft As Double = 1
            ' In unit system 1 the stored INST bending and thermal stresses are divided by 1/144,
            ' that is multiplied by 144, so they can be combined with the hoop terms, and the
            ' results are multiplied by 1/144 at the end. For example 10 becomes 1440 during the
            ' combination; other unit systems use a factor of 1.
            If MyI.UnitSystem = 1 Then
                IN2_ft *= (1 / 144)
            End If
            '5.8.5.1 Axial Stresses
            '5.8.5.3 Bending Stresses
            Dim Szp As Double = 0
            Dim Szw As Double = 0
            Dim Szs As Double = 0
            Dim Szl As Double = 0
            Dim Szt As Double = 0

            ' Soil hoop stress comes from the applied load INST.q (load type 1) and self hoop
            ' stress from sv (load type 0). Szp is thin-wall pressure hoop stress on the net
            ' pressure, for example (100 - 20)·24/(2·0.5) = 1920.
            Szw = sigma_hoop_CEPA_PT(p, SB, Epipe, MyI, 1)
            Szs = sigma_hoop_CEPA_PT(p, SB, Epipe, MyI, 0)
            Szp = (p.pInternal - p.u) * SB.D / (2 * SB.tP)

            ' The longitudinal Poisson term is v times the total hoop stress.
            Szt = v * (Szs + Szw + Szp)

            Szl = 0
            Dim Szb = p.INST.BendingStressOperational / IN2_ft
            Dim sza = p.INST.AxialStressTemperature / IN2_ft
            ' Type 1 derives the local longitudinal stress from the soil hoop stress, using aux^4
            ' = sqrt(12(1-v²)); v = 0.3 gives sqrt(10.92) = 3.3045, so Szl ≈ 0.324·Szw. Type 2
            ' uses the resultant of the FEM moments Mz and Mx over Sxx, and type 0 leaves Szl at
            ' zero.
            Select Case Moment_Calc_Type
                Case 1
                    Dim aux = (12 * (1 - v ^ 2)) ^ 0.125
                    Szl = Szw * 0.153 * (aux ^ 4) / 1.56
                Case 2
                    Szl = (Math.Sqrt(p.Mz_FEM ^ 2 + p.Mx_FEM ^ 2) / (SB.Sxx * MyI.ConvDX ^ 3))
                Case 0

            End Select


            ' se1 is the total hoop stress, and SE2 the total longitudinal stress from bending,
            ' local bending, Poisson and thermal axial terms. Tresca takes the largest of |se1|,
            ' |SE2| and |se1 - SE2|, which treats the radial stress as zero. For se1 = 30 and SE2
            ' = -10 this gives 40, while the biaxial von Mises value is sqrt(900 + 300 + 100) ≈
            ' 36.06.
            Dim se1 = Szw + Szs + Szp
            Dim SE2 = Szb + Szl + Szt + sza
            Dim SeMax = Math.Max(Math.Abs(se1), Math.Abs(SE2))
            SeMax = Math.Max(SeMax, Math.Abs(se1 - SE2))

            Dim seVONm = Math.Sqrt(se1 ^ 2 - se1 * SE2 + SE2 ^ 2)

            Dim MyMax As Double = Math.Max(0, SeMax)

            p.INST.se_Tresca = SeMax * IN2_ft
            p.INST.se_VonMisceses = seVONm * IN2_ft
            ' The stored se is the Tresca value, which is the one CEPA_StressChecks divides by the
            ' allowable.
            p.INST.se = MyMax * IN2_ft

        End Sub
        ''' <summary>
        ''' With the relative peak location fixed at 90, the table values give Kb = 0.157 and Kz =
        ''' 0.096. LOAD_TYPE -1 uses q + sv, 0 uses sv and 1 uses q, and any other value keeps q.
        ''' Internal pressure is taken as zero and pore pressure as external, so the net pressure in
        ''' shoop_CEPA is -u.
        ''' </summary>
        Function sigma_hoop_CEPA_PT(ByRef p As HYDfractureResultPoint, ByRef SB As SteelBeam, ByRef Epipe As Double, ByRef MyI As ProjectInformation, Optional ByRef LOAD_TYPE As Integer = -1) As Double
            '5.8.3.1 Hoop stress due to applied soil stress PL
            Dim peaklocationRel As Double = 90
            Dim Kb As Double = Spangler_Kb(peaklocationRel)
            Dim Kz As Double = Spangler_Kz(peaklocationRel)
            Dim Pload = p.INST.q
            Select Case LOAD_TYPE
                Case -1 'combined
                    Pload = p.INST.q + p.sv
                Case 0   'self+hyd pressure
                    Pload = p.sv
                Case 1 'Applied Soil
                    Pload = p.INST.q
            End Select

            Dim Pinternal As Double = 0
            Dim Pwater As Double = p.u
            Dim tPipe = SB.tP * MyI.ConvDX
            Dim dPipe = SB.D * MyI.ConvDX
            Dim Esoil = p.E
            ' Pipe dimensions are scaled by ConvDX and the pipe modulus by ConvFY·ConvLD² before
            ' they are passed to the hoop formula.
            Dim Epipeing = Epipe * MyI.ConvFY * MyI.ConvLD * MyI.ConvLD
            sigma_hoop_CEPA_PT = shoop_CEPA(Kb, Kz, Pload, tPipe, dPipe, Epipeing, Esoil, Pinternal, Pwater)

        End Function
        ''' <summary>
        ''' SH = 3·Kb·P·(D/t)² divided by |1 + 3·Kz·(ΔP/E)(D/t)³ + 0.0915·(Es/E)(D/t)³|. For example
        ''' Kb = 0.157, P = 10, D/t = 50, ΔP = 0 and Es/E = 1e-4 give 11775/2.14375 ≈ 5493. Soil
        ''' stiffness and positive net pressure lower the stress, external water raises it, and the
        ''' absolute value keeps the sign of SH the sign of P.
        ''' </summary>
        Function shoop_CEPA(ByRef Kb As Double, ByRef Kz As Double, ByRef Pload As Double, ByRef tPipe As Double, ByRef dPipe As Double, ByRef Epipe As Double, ByRef Esoil As Double, ByRef Pinternal As Double, ByRef Pwater As Double) As Double
            Dim SH As Double
            Dim dperttp = dPipe / tPipe
            Dim Nominator = 3 * Kb * Pload * dperttp ^ 2
            Dim DeltaP = Pinternal - Pwater
            Dim denominator = 1 + 3 * Kz * (DeltaP / Epipe) * dperttp ^ 3 + 0.0915 * (Esoil / Epipe) * dperttp ^ 3
            If denominator <> 0 Then
                SH = Nominator / Math.Abs(denominator)
            Else
                ' Only an exactly zero denominator falls back to the plain thin-wall value
                ' P·D/(2t).
                SH = Pload * dPipe / (2 * tPipe)
            End If
            Return SH

        End Function
        ''' <summary>
        ''' Looks up Kb from the bedding angle in a table at 30° steps from 0 to 180; Kb falls from
        ''' 0.294 to 0.125 as the angle widens. The output is preset to the 30° value, which stands
        ''' if Find_VALatX leaves it unchanged.
        ''' </summary>
        Function Spangler_Kb(ByRef beddingAngleDEG As Double) As Double

            Dim ANGLES() As Double = {0, 30, 60, 90, 120, 150, 180}
            Dim KB() As Double = {0.294, 0.235, 0.189, 0.157, 0.138, 0.128, 0.125}

            Spangler_Kb = 0.235
            Find_VALatX(ANGLES, KB, beddingAngleDEG, Spangler_Kb, 0)

            Return Spangler_Kb

        End Function
        ''' <summary>
        ''' Same lookup for Kz, which falls from 0.11 to 0.083, with the 30° value 0.108 preset.
        ''' </summary>
        Function Spangler_Kz(ByRef beddingAngleDEG As Double) As Double

            Dim ANGLES() As Double = {0, 30, 60, 90, 120, 150, 180}
            Dim KB() As Double = {0.11, 0.108, 0.103, 0.096, 0.089, 0.085, 0.083}

            Spangler_Kz = 0.108
            Find_VALatX(ANGLES, KB, beddingAngleDEG, Spangler_Kz, 0)

            Return Spangler_Kz

        End Function

#End Region
#Region "RP1102"

        ''' <summary>
        ''' A quadratic in the ratio Bd/D, clamped to at least 1; a ratio of 1 gives 1.088 - 0.5866
        ''' + 0.3256 = 0.827, and a ratio of 2 gives 4.352 - 1.1732 + 0.3256 = 3.5044.
        ''' </summary>
        Public Shared Function RP1102_Ee(ByRef Bd As Double, ByRef D As Double) As Double
            Dim B1 As Double = Math.Max(Bd / D, 1)
            RP1102_Ee = 1.088 * (B1) ^ 2 - 0.5866 * B1 + 0.3256
        End Function

        ''' <summary>
        ''' The soil modulus is converted to unit system 1 stress first, then compared with the four
        ''' k values. Values at or below 28.8 use curve 0 and values at or above 288 use curve 3.
        ''' Values in between pass the two bracketing curves, evaluated at tw/D, to
        ''' Find_VALinBetweenX, so for example 100 uses curves 1 and 2 with bounds 72 and 144. A
        ''' value of exactly 72 or 144 falls into the lower bracket.
        ''' </summary>
        Public Shared Function RPI1102_Khe(ByRef tw As Double, ByRef D As Double, ByRef Esoil As Double, ByRef MyI As ProjectInformation) As Double

            Dim kvalues(3) As Double
            kvalues(0) = 28.8
            kvalues(1) = 72
            kvalues(2) = 144
            kvalues(3) = 288
            'values In PSI
            Dim Eval As Double = Esoil
            If MyI.UnitSystem <> 1 Then
                Eval *= DetermineUnitConvertorStress(MyI.UnitSystem, 1)
            End If
            Dim TwOverD As Double = tw / D

            If Eval <= kvalues(0) Then
                RPI1102_Khe = RPI1102_Khe_CurveValue(0, TwOverD)
            ElseIf Eval >= kvalues(3) Then
                RPI1102_Khe = RPI1102_Khe_CurveValue(3, TwOverD)
            Else
                Dim Y1, y2 As Double
                If Eval > kvalues(0) And Eval <= kvalues(1) Then
                    Y1 = RPI1102_Khe_CurveValue(0, TwOverD)
                    y2 = RPI1102_Khe_CurveValue(1, TwOverD)
                    RPI1102_Khe = Find_VALinBetweenX(Eval, kvalues(0), Y1, kvalues(1), y2)
                ElseIf Eval > kvalues(1) And Eval <= kvalues(2) Then
                    Y1 = RPI1102_Khe_CurveValue(1, TwOverD)
                    y2 = RPI1102_Khe_CurveValue(2, TwOverD)
                    RPI1102_Khe = Find_VALinBetweenX(Eval, kvalues(1), Y1, kvalues(2), y2)
                ElseIf Eval > kvalues(2) And Eval < kvalues(3) Then
                    Y1 = RPI1102_Khe_CurveValue(2, TwOverD)
                    y2 = RPI1102_Khe_CurveValue(3, TwOverD)
                    RPI1102_Khe = Find_VALinBetweenX(Eval, kvalues(2), Y1, kvalues(3), y2)
                End If

            End If

        End Function

        Public Shared Function RPI1102_Khe_CurveValue(ByVal CurveNumber As Integer, ByRef x As Double) As Double

            Select Case CurveNumber
                Case 0

                Case 1

                Case 2

                Case 3

            End Select

        End Function
#End Region

    End Class

End Module

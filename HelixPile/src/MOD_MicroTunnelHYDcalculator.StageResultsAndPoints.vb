' Builds tables, plot series and envelope values from the per-point results of one hydraulic
' fracture stage. A stage holds PT, a list of HYDfractureResultPoint entries. Each entry carries
' soil state, fracture pressures, an HDDinstallResultPoint with installation and operation checks,
' and FEM forces and displacements. That install result in turn lists HDDinstallResultSoilPoint
' entries and can report their largest Pe. The table builders turn PT into string grids with a
' name row, a unit row from the project information and one row per point, while ReturnResultXY
' pairs stations with one chosen quantity and the max functions scan points or whole stages. The
' instance methods only read PT and never change it, so it must be filled before any of them is
' called.
Option Explicit On

Partial Module MOD_MicroTunnelHYDcalculator

#Region "Hyd. fracture result class"

    Partial Public Class HydFractureStageResults

        ''' <summary>
        ''' Returns a grid indexed column first, row second. Row 0 holds column names, row 1 the
        ''' units from MyI, and point i lands in row i + 2, so three points give rows 0 to 4. With
        ''' an empty PT, n is -1 and only the two heading rows exist. Rounded Doubles are stored
        ''' into the String array by implicit conversion.
        ''' </summary>
        Public Function GenerateAllPointTable(ByRef MyI As MODprojectInfo.ProjectInformation) As String(,)
            Dim n As Integer = PT.Count - 1
            Dim RR(0 To 13, 0 To n + 2) As String 'header row

            ' mm is the running row index; it is advanced before each point is written, so point
            ' rows start right after the unit row.
            Dim mm As Integer = 0
            RR(0, mm) = "PT"
            RR(1, mm) = "Station"
            RR(2, mm) = "x"
            RR(3, mm) = "y"
            RR(4, mm) = "EL"
            RR(5, mm) = "sv'"
            RR(6, mm) = "c"
            RR(7, mm) = Mod_Math.GREEK_PHI
            RR(8, mm) = "G"
            RR(9, mm) = "Soil"
            RR(10, mm) = "Rpmax"


            RR(11, mm) = "pMax"
            RR(12, mm) = "u.fluid"
            ' Column 13 carries the pMIN values under this heading.
            RR(13, mm) = "u.min"

            mm += 1

            RR(0, mm) = "-"
            RR(1, mm) = "(" & MyI.UnitL & ")"
            RR(2, mm) = "(" & MyI.UnitL & ")"
            RR(3, mm) = "(" & MyI.UnitL & ")"
            RR(4, mm) = "(" & MyI.UnitL & ")"

            RR(5, mm) = "(" & MyI.UnitS & ")"
            RR(6, mm) = "(" & MyI.UnitC & ")"
            RR(7, mm) = "(deg)"
            RR(8, mm) = "(" & MyI.UnitS & ")"

            RR(9, mm) = "Name"

            RR(10, mm) = "(" & MyI.UnitL & ")"

            RR(11, mm) = "(" & MyI.UnitS & ")"
            RR(12, mm) = "(" & MyI.UnitS & ")"
            RR(13, mm) = "(" & MyI.UnitS & ")"



            If n >= 0 Then
                For i = 0 To n
                    mm = mm + 1
                    RR(0, mm) = CStr(i)

                    RR(1, mm) = Math.Round(PT(i).Station, 3)

                    RR(2, mm) = Math.Round(PT(i).PT.X, 3)
                    RR(3, mm) = Math.Round(PT(i).PT.Y, 3)
                    RR(4, mm) = Math.Round(PT(i).PT.Z, 3)


                    ' Stresses and cohesion use one more decimal than MyI.RoundF, G uses RoundF
                    ' itself, while friction angle and RpMax keep one decimal and positions keep
                    ' three.
                    RR(5, mm) = Math.Round(PT(i).sv, MyI.RoundF + 1)
                    RR(6, mm) = Math.Round(PT(i).c, MyI.RoundF + 1)
                    RR(7, mm) = Math.Round(PT(i).FR, 1)
                    RR(8, mm) = Math.Round(PT(i).G, MyI.RoundF)
                    RR(9, mm) = " "
                    ' A SoilIndex of 0 or below leaves the single-space placeholder; only positive
                    ' indexes are looked up in Project3D.Soils.
                    If PT(i).SoilIndex > 0 Then
                        RR(9, mm) = Project3D.Soils(PT(i).SoilIndex).Name
                    End If
                    RR(10, mm) = Math.Round(PT(i).RpMax, 1)

                    RR(11, mm) = Math.Round(PT(i).pMAX, MyI.RoundF + 1)
                    RR(12, mm) = Math.Round(PT(i).uFluid, MyI.RoundF + 1)
                    RR(13, mm) = Math.Round(PT(i).pMIN, MyI.RoundF + 1)
                Next
            End If

            Return RR
        End Function

        ''' <summary>
        ''' Returns one scalar, the largest value over all stages in L of every field selected by
        ''' the codes in TYPERES. For example, TYPERES {0, 1} with Pmax values of 120 and 150 and a
        ''' UfluidMax of 160 gives 160. Codes match ReturnResultXY, except that code 5 is not
        ''' handled, so it and any unknown code add nothing.
        ''' </summary>
        Public Shared Function ReturnMaxVal(ByRef TYPERES As List(Of Integer), ByRef L As List(Of HydFractureStageResults)) As Double

            ' result starts at the Double default of 0, so an empty list, empty TYPERES or
            ' all-negative values return 0.
            Dim result As Double
            For Each tp As Integer In TYPERES


                Select Case tp
                    Case 0  '"Pmax",
                        For Each RS As HydFractureStageResults In L
                            result = Math.Max(result, RS.Pmax)
                        Next
                    Case 1 '"uFluid",
                        For Each RS As HydFractureStageResults In L
                            result = Math.Max(result, RS.UfluidMax)
                        Next
                    Case 2 '"effective stress",
                        For Each RS As HydFractureStageResults In L
                            result = Math.Max(result, RS.svMAX)
                        Next
                    Case 3 '"pore pressure",
                        For Each RS As HydFractureStageResults In L
                            result = Math.Max(result, RS.uMax)
                        Next
                    Case 4 '"Pull force",
                        For Each RS As HydFractureStageResults In L
                            result = Math.Max(result, RS.PullForceMax)
                        Next
                    Case 6 '"pMin"
                        For Each RS As HydFractureStageResults In L
                            result = Math.Max(result, RS.PminMax)
                        Next
                End Select
            Next

            Return result

        End Function

        ''' <summary>
        ''' Takes the resultant of the two FEM moment components at each point and keeps the
        ''' largest, so Mx_FEM 3 and Mz_FEM 4 give 5. Starting from 0, an empty PT returns 0.
        ''' </summary>
        Public Function ReturnMaxMoment() As Double

            Dim bmax As Double = 0
            For Each RS As HYDfractureResultPoint In Me.PT
                bmax = Math.Max(bmax, Math.Sqrt(RS.Mx_FEM ^ 2 + RS.Mz_FEM ^ 2))
            Next

            Return bmax

        End Function

        ''' <summary>
        ''' Returns the PT index of the largest stress check ratio among the selected phases, or -1
        ''' when neither flag is set, PT is empty or no ratio exceeds 0.
        ''' </summary>
        Public Function ReturnMaxStressCheckPoint(IncludeInst As Boolean, IncludeOp As Boolean) As Integer

            Dim result As Integer = -1
            Dim maxstresscheck As Double = 0
            If IncludeInst Then
                For i = 0 To Me.PT.Count - 1
                    If Me.PT(i).INST.StressCheckInstallation > maxstresscheck Then
                        result = i
                        maxstresscheck = Me.PT(i).INST.StressCheckInstallation
                    End If
                Next
            End If
            ' The operational pass continues from the installation maximum, and comparisons are
            ' strict, so ties keep the earlier winner. For example, installation ratios 0.8 and
            ' 0.5 with operational ratios 0.6 and 0.8 return 0, since 0.8 does not exceed 0.8.
            If IncludeOp Then
                For i = 0 To Me.PT.Count - 1
                    If Me.PT(i).INST.StressCheckOperation > maxstresscheck Then
                        result = i
                        maxstresscheck = Me.PT(i).INST.StressCheckOperation
                    End If
                Next
            End If

            Return result

        End Function

        ''' <summary>
        ''' Extends the GenerateAllPointTable layout to 27 columns using the same row scheme: names,
        ''' then units, then point i in row i + 2. Columns 0 to 12 match, column 13 is headed pMin,
        ''' and columns 14 onward add INST installation results and FEM output.
        ''' </summary>
        Public Function GenerateAllPointTableComplete(ByRef MyI As MODprojectInfo.ProjectInformation) As String(,)
            Dim n As Integer = PT.Count - 1
            Dim RR(0 To 26, 0 To n + 2) As String 'header row

            Dim mm As Integer = 0
            RR(0, mm) = "PT"
            RR(1, mm) = "Station"
            RR(2, mm) = "x"
            RR(3, mm) = "y"
            RR(4, mm) = "EL"
            RR(5, mm) = "sv'"
            RR(6, mm) = "c"
            RR(7, mm) = Mod_Math.GREEK_PHI
            RR(8, mm) = "G"
            RR(9, mm) = "Soil"
            RR(10, mm) = "Rpmax"


            RR(11, mm) = "pMax"
            RR(12, mm) = "u.fluid"
            RR(13, mm) = "pMin"
            RR(14, mm) = "Pull"
            RR(15, mm) = "Rcurve"
            RR(16, mm) = "Rcurve.h"
            RR(17, mm) = "pext.INST"
            ' Columns 18 and 20 both hold ratios headed RAT; their unit-row entries "Install" and
            ' "Oper." tell them apart.
            RR(18, mm) = "RAT"
            RR(19, mm) = "pext.OP"
            RR(20, mm) = "RAT"

            RR(21, mm) = Mod_Math.GREEK_DELTA & "z.FEM"
            RR(22, mm) = "Axial FEM"
            RR(23, mm) = "Mz FEM"
            RR(24, mm) = Mod_Math.GREEK_Sigma & ".eTresca"
            RR(25, mm) = Mod_Math.GREEK_Sigma & ".eVonMisces"
            RR(26, mm) = Mod_Math.GREEK_Sigma & ".e"

            mm += 1

            RR(0, mm) = "-"
            RR(1, mm) = "(" & MyI.UnitL & ")"
            RR(2, mm) = "(" & MyI.UnitL & ")"
            RR(3, mm) = "(" & MyI.UnitL & ")"
            RR(4, mm) = "(" & MyI.UnitL & ")"

            RR(5, mm) = "(" & MyI.UnitS & ")"
            RR(6, mm) = "(" & MyI.UnitC & ")"
            RR(7, mm) = "(deg)"
            RR(8, mm) = "(" & MyI.UnitS & ")"

            RR(9, mm) = "Name"

            RR(10, mm) = "(" & MyI.UnitL & ")"

            RR(11, mm) = "(" & MyI.UnitS & ")"
            RR(12, mm) = "(" & MyI.UnitS & ")"
            RR(13, mm) = "(" & MyI.UnitS & ")"

            RR(14, mm) = "(" & MyI.UnitF & ")"
            RR(15, mm) = "(" & MyI.UnitL & ")"
            RR(16, mm) = "(" & MyI.UnitL & ")"
            RR(17, mm) = "(" & MyI.UnitS & ")"
            RR(18, mm) = "Install"
            RR(19, mm) = "(" & MyI.UnitS & ")"
            RR(20, mm) = "Oper."


            ' Displacement uses UnitD, axial force UnitF, moment UnitM and the three equivalent
            ' stresses UnitFy.
            RR(21, mm) = "(" & MyI.UnitD & ")"
            RR(22, mm) = "(" & MyI.UnitF & ")"
            RR(23, mm) = "(" & MyI.UnitM & ")"
            RR(24, mm) = "(" & MyI.UnitFy & ")"
            RR(25, mm) = "(" & MyI.UnitFy & ")"
            RR(26, mm) = "(" & MyI.UnitFy & ")"


            If n >= 0 Then
                For i = 0 To n
                    mm = mm + 1
                    RR(0, mm) = CStr(i)

                    RR(1, mm) = Math.Round(PT(i).Station, 3)

                    RR(2, mm) = Math.Round(PT(i).PT.X, 3)
                    RR(3, mm) = Math.Round(PT(i).PT.Y, 3)
                    RR(4, mm) = Math.Round(PT(i).PT.Z, 3)


                    RR(5, mm) = Math.Round(PT(i).sv, MyI.RoundF + 1)
                    RR(6, mm) = Math.Round(PT(i).c, MyI.RoundF + 1)
                    RR(7, mm) = Math.Round(PT(i).FR, 1)
                    RR(8, mm) = Math.Round(PT(i).G, MyI.RoundF)
                    RR(9, mm) = " "
                    If PT(i).SoilIndex > 0 Then
                        RR(9, mm) = Project3D.Soils(PT(i).SoilIndex).Name
                    End If
                    RR(10, mm) = Math.Round(PT(i).RpMax, 1)

                    RR(11, mm) = Math.Round(PT(i).pMAX, MyI.RoundF + 1)
                    RR(12, mm) = Math.Round(PT(i).uFluid, MyI.RoundF + 1)

                    RR(13, mm) = Math.Round(PT(i).pMIN, MyI.RoundF + 1)
                    RR(14, mm) = Math.Round(PT(i).INST.TotalThrustToPoint, MyI.RoundF)
                    RR(15, mm) = Math.Round(PT(i).INST.CurveRadius, 2)
                    RR(16, mm) = Math.Round(PT(i).INST.CurveRadiusHorizontal, 2)

                    RR(17, mm) = Math.Round(PT(i).INST.pEXT, MyI.RoundF + 1)
                    ' Stress check ratios keep three decimals regardless of MyI.RoundF.
                    RR(18, mm) = Math.Round(PT(i).INST.StressCheckInstallation, 3)

                    RR(19, mm) = Math.Round(PT(i).INST.pEXToperational, MyI.RoundF + 1)
                    RR(20, mm) = Math.Round(PT(i).INST.StressCheckOperation, 3)


                    ' Column 21 reports Displacement.Z rather than DisplacementFEM, rounded to
                    ' MyI.RoundDX. The equivalent stresses below get two more decimals than
                    ' RoundF.
                    RR(21, mm) = Math.Round(PT(i).Displacement.Z, MyI.RoundDX)
                    RR(22, mm) = Math.Round(PT(i).P_FEM, MyI.RoundF)
                    RR(23, mm) = Math.Round(PT(i).Mz_FEM, MyI.RoundM)

                    RR(24, mm) = Math.Round(PT(i).INST.se_Tresca, MyI.RoundF + 2)
                    RR(25, mm) = Math.Round(PT(i).INST.se_VonMisceses, MyI.RoundF + 2)
                    RR(26, mm) = Math.Round(PT(i).INST.se, MyI.RoundF + 2)
                Next
            End If

            Return RR
        End Function

        ''' <summary>
        ''' Fills x with stations and y with one quantity per point, in PT order, for plotting. The
        ''' TYPE codes are 0 pMAX, 1 uFluid, 2 sv, 3 u, 4 INST.TotalThrustToPoint, 5 SettlementDX
        ''' and 6 pMIN.
        ''' </summary>
        Public Sub ReturnResultXY(ByRef x() As Double, ByRef y() As Double, TYPE As Integer)
            Dim n As Integer = PT.Count - 1

            ' Both arrays are reallocated to PT.Count elements before the Select, so the caller's
            ' arrays are replaced. An unknown TYPE returns arrays of zeros, and an empty PT
            ' returns zero-length arrays (bounds 0 To -1).
            ReDim x(0 To n)
            ReDim y(0 To n)

            Select Case TYPE
                Case 0 '"pMax",
                    If n >= 0 Then
                        For i = 0 To n
                            x(i) = PT(i).Station
                            y(i) = PT(i).pMAX
                        Next
                    End If
                Case 1 '"uFluid",
                    If n >= 0 Then
                        For i = 0 To n
                            x(i) = PT(i).Station
                            y(i) = PT(i).uFluid
                        Next
                    End If
                Case 2 '"effective stress",
                    If n >= 0 Then
                        For i = 0 To n
                            x(i) = PT(i).Station
                            y(i) = PT(i).sv
                        Next
                    End If
                Case 3 '"pore pressure",
                    If n >= 0 Then
                        For i = 0 To n
                            x(i) = PT(i).Station
                            y(i) = PT(i).u
                        Next
                    End If

                Case 4 '"Pull force",
                    If n >= 0 Then
                        For i = 0 To n
                            x(i) = PT(i).Station
                            y(i) = PT(i).INST.TotalThrustToPoint
                        Next
                    End If


                Case 5 '"SettlementDX",
                    If n >= 0 Then
                        For i = 0 To n
                            x(i) = PT(i).Station
                            y(i) = PT(i).SettlementDX
                        Next
                    End If

                Case 6 '"pMin"
                    If n >= 0 Then
                        For i = 0 To n
                            x(i) = PT(i).Station
                            y(i) = PT(i).pMIN
                        Next
                    End If


            End Select

        End Sub


        ''' <summary>
        ''' Returns the largest P_FEM over all points, starting at 0. When every P_FEM is negative
        ''' or PT is empty, the result is 0 rather than the most negative value.
        ''' </summary>
        Public Function ReturnMaxAxialOperational() As Double


            ReturnMaxAxialOperational = 0
            For Each rpt As HYDfractureResultPoint In Me.PT

                ReturnMaxAxialOperational = Math.Max(ReturnMaxAxialOperational, rpt.P_FEM)

            Next

        End Function

    End Class

#End Region

#Region "Hyd. fracturing calculator classes"


    ''' <summary>
    ''' One point of the stage. PT gives its coordinates, and Station is the abscissa used by
    ''' ReturnResultXY and the tables. The remaining fields hold soil state, fracture pressures
    ''' (pMAX, pMIN, uFluid), installation results in INST and FEM results, all read by the
    ''' HydFractureStageResults methods above.
    ''' </summary>
    Public Class HYDfractureResultPoint

        Public PT As New MOD_RC_Slab.Node3D
        Public Station As Double
        '----input data--------------
        Public sv As Double 'effective weight of soil mechanics 
        Public sh As Double 'total horizontal stress
        Public RpMax As Double 'максимално натоварване на връх глава

        '-----------------------------
        Public u As Double 'pore water pressure

        '----input data--------------
        Public G As Double
        Public E As Double  'Elastic modulus
        Public Ro As Double 'density

        '----transition data--------------
        Public SoilIndex As Integer 'най-присъствашия в габарита на тунела почвен слой
        Public pInternal As Double 'вътрешно налягате в тунла
        Public FR As Double
        Public c As Double
        Public uFluid As Double
        Public pMAX As Double
        Public pALLOW As Double
        Public pMIN As Double

        Public ELground As Double
        Public ELW As Double
        Public Rpipe As Double

        ''' <summary>
        ''' INST is created with each point, so the table and check methods read INST fields without
        ''' a null test.
        ''' </summary>
        Public INST As New HDDinstallResultPoint

        Public SettlementDX As Double
        Public Temperature_Install As Double
        Public Temperature_Operate As Double


        ''' <summary>
        ''' Displacement feeds column 21 of the complete table. The _FEM values below start at 0
        ''' until assigned.
        ''' </summary>
        Public Displacement As New MOD_RC_Slab.Node3D

        Public DisplacementFEM As New MOD_RC_Slab.Node3D
        Public SVE_FEM As Double = 0

        Public u_FEM As Double = 0
        ''' <summary>
        ''' Mx_FEM and Mz_FEM combine into the resultant in ReturnMaxMoment, while the complete
        ''' table shows Mz_FEM alone. P_FEM fills the axial column and drives
        ''' ReturnMaxAxialOperational.
        ''' </summary>
        Public Mz_FEM As Double = 0
        Public Mx_FEM As Double = 0
        Public P_FEM As Double = 0


    End Class

    ''' <summary>
    ''' Installation and operation results for one point. PTS holds per-soil-point entries, each
    ''' tagged with a Location code, and ReturnPe reduces them to a single value.
    ''' </summary>
    Public Class HDDinstallResultPoint
        Public PTS As New List(Of HDDinstallResultSoilPoint)
        Public TORQUE As Double
        Public FaceThrust As Double
        Public SideResistance As Double
        Public TotalThrustToPoint As Double
        Public pEXT As Double
        Public pEXToperational As Double
        Public DragPointResistance As Double
        Public HydrokineticResistance As Double

        Public sectionWeight As Double
        Public sectionUplift As Double
        Public sectionWeightForce As Double

        Public CurveRadius As Double = 0
        Public CurveRadiusVertical As Double = 0
        Public CurveRadiusHorizontal As Double = 0
        Public BendingStress As Double = 0
        Public q As Double = 0
        Public BendingStressOperational As Double = 0
        Public AxialStress As Double = 0
        Public PallowAxial As Double = 0
        Public AxialStressOperational As Double = 0
        Public AxialStressTemperature As Double = 0 'ako има - в който случай нe
        ''' <summary>
        ''' StressCheckInstallation and StressCheckOperation are the ratios that
        ''' ReturnMaxStressCheckPoint compares and the complete table prints as RAT.
        ''' </summary>
        Public StressCheckInstallation As Double = 0
        Public StressCheckOperation As Double = 0
        Public StressCheckANSI_OPER As Double = 0
        Public StressCheckCEPA As Double = 0
        Public StressCheckMax As Double = 0

        Public AlphaVRAD As Double

        'install/oval
        Public BoyantDeflection_Install As Double = 0
        Public DeflectionReissner_Install As Double = 0

        Public OvalityCompensationFactor_Install As Double = 0
        Public OvalityTotal_Install As Double = 0
        Public PC_critical_Install_ULT As Double = 0
        Public PC_critical_Install_ALL As Double = 0

        Public OvalityTotal_Oper As Double = 0
        Public PC_critical_Oper_ULT As Double = 0
        Public PC_critical_Oper_ALL As Double = 0


        'Continuum
        Public se_Tresca As Double = 0
        Public se_VonMisceses As Double = 0
        Public se As Double = 0

        ''' <summary>
        ''' Returns the largest Pe over PTS, starting at 0, so an empty list or all-negative values
        ''' give 0.
        ''' </summary>
        Public Function ReturnPe() As Double

            ReturnPe = 0
            For Each pp As HDDinstallResultSoilPoint In PTS

                ReturnPe = Math.Max(ReturnPe, pp.Pe)

            Next

        End Function

    End Class

    ''' <summary>
    ''' SL is created with each entry, so every soil point owns a separate Soil object.
    ''' </summary>
    Public Class HDDinstallResultSoilPoint
        Public SL As New MODsoils.Soil(False)
        Public sve As Double
        Public Location As Integer
        Public Ko As Double
        Public Pe As Double
        Public sideResistanceCenter As Double = 0
        Public sideResistanceTop As Double = 0

        ''' <summary>
        ''' These constants name the codes 0, 1 and 2 stored in Location.
        ''' </summary>
        Public Const Location_Center = 0
        Public Const Location_TOP = 1
        Public Const Location_BOT = 2
    End Class

#End Region

End Module

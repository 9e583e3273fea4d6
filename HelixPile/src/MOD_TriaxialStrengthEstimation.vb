' Fits shear-strength parameters to the triaxial tests of a geotechnical project, producing one
' result per estimate setting. SetShearStrengthsTriaxial walks the settings, and
' ReturnShearStrength filters the project's triaxial tests by boring and soil using three parallel
' selection functions. EstimateCohesionFriction then picks a Mohr-Coulomb, logarithmic p-q or
' given-value method from the setting's CF_Type. Each fitting helper builds a slope and an
' intercept per test pair, or per test, from TangentOfTwoCircles, TangentOfPointToCircle or
' LN1_FIT, and combines them as an average weighted by the spread in pf. Results and statistics
' are written straight into the TriaxialAverageTestStrength passed in, so some branches read
' values already stored there as fixed inputs.
Imports System.Math
Module MOD_TriaxialStrengthEstimation
    Public Class TriaxialStrengthCalculator
        ''' <summary>
        ''' Rebuilds g.ShearStrengthFit from scratch, clearing it first so that no earlier fit
        ''' survives. A setting whose filter matches no triaxial test adds nothing, so the fit list
        ''' can be shorter than ShearEstimateSettings and its positions need not line up with it;
        ''' each result carries the setting's Name to link it back. A result is still added when its
        ''' fit failed, with IsCalculated left False.
        ''' </summary>
        Sub SetShearStrengthsTriaxial(ByRef g As MOD_GeoTestProject.GeoBaseProject)
            g.ShearStrengthFit.Clear()
            'get the definitions
            Dim Aver As MOD_Triaxial.TriaxialAverageTestStrength
            For Each s As MOD_Triaxial.TriaxialStrengthEstimateSettings In g.ShearEstimateSettings
                Aver = New MOD_Triaxial.TriaxialAverageTestStrength
                Aver = ReturnShearStrength(s, g)
                If Aver IsNot Nothing Then
                    Aver.Name = s.Name
                    g.ShearStrengthFit.Add(Aver)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Builds one strength result for a setting. The fit runs on BTests, which holds the
        ''' TriaxialTest objects taken from each matching test's RawData. False is passed for
        ''' SHOWERRORS, so no message box appears here and callers must read IsCalculated. Because
        ''' vRet is newly constructed, the branches that read SA.c or SA.FR as inputs get whatever
        ''' the constructor sets.
        ''' </summary>
        Function ReturnShearStrength(ByRef s As MOD_Triaxial.TriaxialStrengthEstimateSettings, ByRef g As MOD_GeoTestProject.GeoBaseProject) As MOD_Triaxial.TriaxialAverageTestStrength
            Dim vRet As New MOD_Triaxial.TriaxialAverageTestStrength
            Dim BTries As New List(Of Integer)
            BTries = ReturnTriaxialTestIndexListBasedOnCriteria(s, g)
            ' The index list has no RawData check, so it is non-empty whenever the project has any
            ' triaxial test matching the settings. Here it only decides whether a result is produced.
            If BTries.Count = 0 Then Return Nothing
            'temp tests
            Dim BTests As New List(Of MOD_Triaxial.TriaxialTest)
            BTests = ReturnTriaxialTestListBasedOnCriteria(s, g)
            ' Uses the same boring, soil and RawData filters as BTests, so entry k of ListOfTests
            ' wraps entry k of BTests and both lists keep project order.
            vRet.ListOfTests.AddRange(ReturnTriaxialGeoTestListBasedOnCriteria(s, g))
            EstimateCohesionFriction(BTests, s, vRet, False)
            Return vRet
        End Function
        ''' <summary>
        ''' Returns the zero-based positions in g.TriaxialTests of the tests that pass the boring
        ''' and soil filters. A filter value of zero or less disables that filter; for example,
        ''' BoringIndex 0 with SoilIndex 3 keeps every test with SoilIndex 3 from any boring.
        ''' </summary>
        Function ReturnTriaxialTestIndexListBasedOnCriteria(ByRef s As MOD_Triaxial.TriaxialStrengthEstimateSettings, ByRef g As MOD_GeoTestProject.GeoBaseProject) As List(Of Integer)
            Dim vRet As New List(Of Integer)
            ' Starts at -1 because it is incremented before use, so it equals the position of gT
            ' in the collection.
            Dim TestIndex As Integer = -1
            For Each gT As MOD_GeotechTest.GeotechTest In g.TriaxialTests
                TestIndex += 1
                'check settings
                If s.BoringIndex > 0 Then
                    If gT.BoringIndex <> s.BoringIndex Then
                        Continue For
                    End If
                End If
                If s.SoilIndex > 0 Then
                    If gT.SoilIndex <> s.SoilIndex Then
                        Continue For
                    End If
                End If
                vRet.Add(TestIndex)
            Next
            Return vRet
        End Function
        ''' <summary>
        ''' Applies the same filters as the index list and also skips tests with no RawData. Only
        ''' the first RawData element is taken, and CType requires it to hold a TriaxialTest; any
        ''' other type raises InvalidCastException.
        ''' </summary>
        Function ReturnTriaxialTestListBasedOnCriteria(ByRef s As MOD_Triaxial.TriaxialStrengthEstimateSettings, ByRef g As MOD_GeoTestProject.GeoBaseProject) As List(Of MOD_Triaxial.TriaxialTest)
            Dim vRet As New List(Of MOD_Triaxial.TriaxialTest)
            Dim TestIndex As Integer = -1
            For Each gT As MOD_GeotechTest.GeotechTest In g.TriaxialTests
                TestIndex += 1
                'check settings
                If s.BoringIndex > 0 Then
                    If gT.BoringIndex <> s.BoringIndex Then
                        Continue For
                    End If
                End If
                If s.SoilIndex > 0 Then
                    If gT.SoilIndex <> s.SoilIndex Then
                        Continue For
                    End If
                End If
                If gT.RawData IsNot Nothing Then
                    vRet.Add(CType(gT.RawData(0), MOD_Triaxial.TriaxialTest))
                End If
            Next
            Return vRet
        End Function
        ''' <summary>
        ''' Applies the same filter and RawData check as ReturnTriaxialTestListBasedOnCriteria but
        ''' returns the GeotechTest wrappers themselves.
        ''' </summary>
        Function ReturnTriaxialGeoTestListBasedOnCriteria(ByRef s As MOD_Triaxial.TriaxialStrengthEstimateSettings, ByRef g As MOD_GeoTestProject.GeoBaseProject) As List(Of MOD_GeotechTest.GeotechTest)
            Dim vRet As New List(Of MOD_GeotechTest.GeotechTest)
            Dim TestIndex As Integer = -1
            For Each gT As MOD_GeotechTest.GeotechTest In g.TriaxialTests
                TestIndex += 1
                'check settings
                If s.BoringIndex > 0 Then
                    If gT.BoringIndex <> s.BoringIndex Then
                        Continue For
                    End If
                End If
                If s.SoilIndex > 0 Then
                    If gT.SoilIndex <> s.SoilIndex Then
                        Continue For
                    End If
                End If
                If gT.RawData IsNot Nothing Then
                    vRet.Add(gT)
                End If
            Next
            Return vRet
        End Function
        ''' <summary>
        ''' Chooses a method by ES.CF_Type, writes the fit into SA, and then fills the test
        ''' statistics. IsCalculated is reset first, so a failed fit, or a CF_Type other than 0, 1
        ''' or 2, returns False; the statistics block still runs in those cases. SHOWERRORS only
        ''' controls whether a message box appears on failure.
        ''' </summary>
        Function EstimateCohesionFriction(ByRef T As List(Of MOD_Triaxial.TriaxialTest), ByRef ES As MOD_Triaxial.TriaxialStrengthEstimateSettings, ByRef SA As MOD_Triaxial.TriaxialAverageTestStrength, ByRef SHOWERRORS As Boolean) As Boolean
            Dim vAR As Boolean
            SA.IsCalculated = False
            Dim C As Double
            Dim FR As Double
            Dim a As Double
            Select Case ES.CF_Type
                Case 0 'Mohr-Coulomb
                    If ES.CF_UseConly = False Then
                        If ES.CF_ForceZero = False Then
                            'AUTO EVALUATE FR
                            If EstimateC_FR(T, C, FR) = True Then
                                'C & FR mohr
                                SA.FR = FR
                                ' FR comes from Atan and so is in radians, and a = c·cos(FR). For
                                ' example, c = 20 and FR = 0.5236 (30 degrees) give a ≈ 17.32.
                                SA.c = C
                                SA.a = C * Cos(FR)
                                SA.IsCalculated = True
                            Else
                                SA.IsCalculated = False
                                Dim msg = "Cohesion & friction angle auto estimation has failed."
                                msg += vbCrLf
                                If SHOWERRORS = True Then MsgBox(msg, MsgBoxStyle.OkOnly, "GeoBase: Strength Estimation")
                            End If
                        Else
                            'EVALUATE FR WITH FORCING TO ZERO
                            C = SA.c
                            ' With forced cohesion, the value already in SA.c is the fixed
                            ' intercept. EstimateFR returns only the friction angle, so SA.c keeps
                            ' its prior value.
                            If EstimateFR(T, C, FR) = True Then
                                'C & FR mohr
                                SA.FR = FR
                                SA.c = SA.c
                                SA.a = C * Cos(FR)
                                SA.IsCalculated = True
                            Else
                                SA.IsCalculated = False
                                'failure
                                Dim msg = "Cohesion & friction angle auto estimation has failed."
                                msg += vbCrLf
                                If SHOWERRORS = True Then MsgBox(msg, MsgBoxStyle.OkOnly, "GeoBase: Strength Estimation")
                            End If
                        End If
                    Else
                        'only c
                        SA.FR = 0
                        Dim TestCount As Integer
                        ' Only-cohesion mode sets c to the mean qf of the included tests, sets a
                        ' equal to c and sets friction to zero. The qf array grows by one slot per
                        ' included test, so CtestCounts ends as its last index.
                        Dim CtestCounts As Integer = -1
                        Dim cqf() As Double
                        For TestCount = 0 To T.Count - 1
                            If T(TestCount).Include_InStats = True Then
                                CtestCounts += 1
                                ReDim Preserve cqf(CtestCounts)
                                cqf(CtestCounts) = T(TestCount).qf
                            End If
                        Next
                        ' CtestCounts stays -1 when no test is included, and cqf is never
                        ' allocated. In that case FR is still 0, but c and a keep their earlier
                        ' values and IsCalculated stays False.
                        If CtestCounts >= 0 Then
                            SA.c = GetAverage(cqf)
                            SA.a = SA.c
                            SA.FR = 0
                            SA.IsCalculated = True
                        End If
                    End If
                Case 1 'Failure stress surface - LOG
                    ' In the unforced log branch, the fitted values go only to CF_Ln_a and
                    ' CF_Ln_c; the Mohr fields c, a and FR are left unchanged.
                    If ES.CF_ForceZero = False Then
                        If EstimateC_qp_Log(T, C, a) Then
                            'CALCULATING c and a for qp failure surface
                            SA.CF_Ln_a = a
                            SA.CF_Ln_c = C
                            SA.IsCalculated = True
                        Else
                            SA.IsCalculated = False
                            'failure
                            Dim msg = "p-q logarithmic failure envelope auto estimation has failed."
                            msg += vbCrLf
                            If SHOWERRORS = True Then MsgBox(msg, MsgBoxStyle.OkOnly, "GeoBase: Strength Estimation")
                        End If
                    Else
                        'CALCULATING a for qp failure surface
                        SA.a = SA.c
                        ' The forced branch overwrites SA.a with SA.c before fitting, and SA.a
                        ' keeps that value even if the fit fails. It then serves as the fixed q at
                        ' p = 0 for EstimateFR_qp_Log, and CF_Ln_c is set to the same value.
                        If EstimateFR_qp_Log(T, SA.a, C, a) Then
                            'CALCULATING c and a for qp failure surface
                            SA.CF_Ln_a = a
                            SA.CF_Ln_c = SA.a
                            SA.IsCalculated = True
                        Else
                            SA.IsCalculated = False
                            'failure
                            Dim msg = "p-q logarithmic failure envelope auto estimation has failed."
                            msg += vbCrLf
                            If SHOWERRORS = True Then MsgBox(msg, MsgBoxStyle.OkOnly, "GeoBase: Strength Estimation")
                        End If
                    End If
                Case 2 'GenM
                    'C = NO NEED FOR SOLVING
                    C = SA.c
                    FR = SA.FR
                    ' GenM takes the c and FR already stored in SA as given and only marks the
                    ' result calculated; nothing is fitted from the tests.
                    SA.IsCalculated = True
            End Select
            'STATISTICS 
            Dim CtestCount As Integer
            ' The statistics use only tests with Include_InStats set, and the three arrays grow
            ' together, so entry k of qf, pf and e1f all come from the same test.
            Dim StestCounts As Integer = -1
            Dim qf() As Double
            Dim pf() As Double
            Dim e1f() As Double
            For CtestCount = 0 To T.Count - 1
                If T(CtestCount).Include_InStats = True Then
                    StestCounts += 1
                    ReDim Preserve qf(StestCounts)
                    ReDim Preserve pf(StestCounts)
                    ReDim Preserve e1f(StestCounts)
                    qf(StestCounts) = T(CtestCount).qf
                    pf(StestCounts) = T(CtestCount).pf
                    e1f(StestCounts) = T(CtestCount).e1f
                End If
            Next
            'set statistics
            If StestCounts >= 0 Then
                ' When no test is included, these six fields keep whatever values SA already held.
                SA.AVE_e1f = GetAverage(e1f)
                SA.AVE_pF = GetAverage(pf)
                SA.AVE_qF = GetAverage(qf)
                SA.STD_e1f = GetStandardDeviation(e1f)
                SA.STD_pF = GetStandardDeviation(pf)
                SA.STD_qF = GetStandardDeviation(qf)
            End If
            ' The return value reflects only whether the chosen method succeeded, not whether the
            ' statistics were filled.
            vAR = SA.IsCalculated
            Return vAR
        End Function
        ''' <summary>
        ''' With IsStatistics set, the result is True once any test has Include_InStats set. With
        ''' isGraph set, the result is True on the first pass whenever the array has any element.
        ''' Both flags False, or an empty array (upper bound -1), give False.
        ''' </summary>
        Function CheckedTests(ByRef T() As MOD_Triaxial.TriaxialTest, ByVal isGraph As Boolean, ByVal IsStatistics As Boolean) As Boolean
            Dim TestCount As Integer
            Dim vRet As Boolean = False
            For TestCount = 0 To T.GetUpperBound(0)
                If IsStatistics = True Then
                    If T(TestCount).Include_InStats = True Then
                        vRet = True
                        Exit For
                    End If
                End If
                If isGraph = True Then
                    vRet = True
                    Exit For
                End If
            Next
            Return vRet
        End Function
        ''' <summary>
        ''' For every pair of included tests, TangentOfTwoCircles receives both tests' pf and qf
        ''' and, when it succeeds, returns a slope AFI and an intercept CFI. Each pair is weighted
        ''' by the distance between its two pf values, so widely spaced tests count more. Friction
        ''' is the arctangent of the weighted mean slope and Cohesion is the weighted mean
        ''' intercept. Fewer than two included tests, no accepted pair, or any exception returns
        ''' False and leaves both outputs untouched.
        ''' </summary>
        Function EstimateC_FR(ByRef T As List(Of MOD_Triaxial.TriaxialTest), ByRef Cohesion As Double, ByRef Friction As Double) As Boolean
            'estimate and fit a linear failure envelope to a triaxial tests stress paths

            Dim I As Integer
            Dim J As Integer
            Dim vARE As Boolean = False

            Dim AFI As Double
            Dim CFI As Double

            Dim CF_HIGHT() As Double
            Dim CF_WEIGHT() As Double
            Dim CF_WEIGHT_STEP() As Double ' total weight of pq's

            Dim CF_AF As Double
            Dim CF_CF As Double

            ' Holds the index of the last test. The outer loop stops one short because J always
            ' starts after I, so each unordered pair is visited once. An empty list gives -1 and
            ' no passes.
            Dim STEP_COUNT As Integer = T.Count - 1
            Dim current_step As Integer = -1
            Dim total_weights As Double
            Try
                'get tangents of all circles that are covering any origin y >> intercepts
                For I = 0 To STEP_COUNT - 1
                    ' ONLY INCLUDED STEPS CAN BE FITTED TO
                    If T(I).Include_InStats = True Then
                        For J = I + 1 To STEP_COUNT
                            If T(J).Include_InStats = True Then
                                If TangentOfTwoCircles(T(I).pf, T(I).qf, T(J).pf, T(J).qf, AFI, CFI) = True Then
                                    current_step = current_step + 1
                                    ReDim Preserve CF_HIGHT(current_step)
                                    ReDim Preserve CF_WEIGHT(current_step)
                                    ReDim Preserve CF_WEIGHT_STEP(current_step)
                                    'KEEP THEM
                                    CF_HIGHT(current_step) = AFI
                                    CF_WEIGHT(current_step) = CFI
                                    ' Each pair's weight is its pf spread; for example, pf values
                                    ' of 100 and 400 give a weight of 300.
                                    CF_WEIGHT_STEP(current_step) = Abs(T(I).pf - T(J).pf)
                                    'INCREMENT TOTAL WEIGHTS
                                    total_weights += CF_WEIGHT_STEP(current_step)
                                End If
                            End If
                        Next
                    End If
                Next

                'NOW FIT
                If current_step >= 0 Then
                    ' Example: pair slopes 0.5 and 0.6 with intercepts 10 and 12 and weights 100
                    ' and 300 give AFI = (50 + 180) / 400 = 0.575 and CFI = (1000 + 3600) / 400 =
                    ' 11.5, so Friction = Atan(0.575), about 0.52 rad.
                    For I = 0 To current_step
                        'GET MOMENTS
                        CF_AF += CF_HIGHT(I) * CF_WEIGHT_STEP(I)
                        CF_CF += CF_WEIGHT(I) * CF_WEIGHT_STEP(I)
                    Next
                    'get weighted average
                    AFI = CF_AF / total_weights
                    CFI = CF_CF / total_weights

                    ' If every accepted pair has equal pf, total_weights is 0 and the Double
                    ' division gives NaN without throwing, so True is returned with NaN outputs.
                    Friction = Atan(AFI)
                    Cohesion = CFI
                    vARE = True
                End If
            Catch ex As Exception
            End Try
            Return vARE
        End Function
        ''' <summary>
        ''' Fits only the friction angle for a Cohesion supplied by the caller. Each included test
        ''' goes to TangentOfPointToCircle with the point (0, Cohesion) and the test's pf and qf,
        ''' giving one slope AFI per accepted test. That slope is weighted by the distance between
        ''' pf and Cohesion. Cohesion is read but never written.
        ''' </summary>
        Function EstimateFR(ByRef T As List(Of MOD_Triaxial.TriaxialTest), ByRef Cohesion As Double, ByRef Friction As Double) As Boolean
            'estimate and fit a linear failure envelope to a triaxial tests stress paths
            Dim I As Integer
            Dim vARE As Boolean = False

            Dim AFI As Double
            Dim CFI As Double

            Dim CF_HIGHT() As Double
            Dim CF_WEIGHT() As Double
            Dim CF_WEIGHT_STEP() As Double ' total weight of pq's

            Dim CF_AF As Double
            Dim CF_CF As Double

            Dim STEP_COUNT As Integer = T.Count - 1
            Dim current_step As Integer = -1
            Dim total_weights As Double
            Try
                'get tangents of all circles that are covering any origin y >> intercepts
                For I = 0 To STEP_COUNT

                    ' Unlike the pair fit, this loop visits every test up to STEP_COUNT, so a
                    ' single included test is enough for a result.
                    If T(I).Include_InStats = True Then
                        'MOHR C
                        If TangentOfPointToCircle(0, Cohesion, T(I).pf, 0, T(I).qf, AFI) = True Then
                            'CIRCLES ARE INTERSECTING
                            current_step = current_step + 1
                            'EXPAND ARRAYS
                            ReDim Preserve CF_HIGHT(current_step)
                            ReDim Preserve CF_WEIGHT(current_step)
                            ReDim Preserve CF_WEIGHT_STEP(current_step)
                            'KEEP THEM
                            CF_HIGHT(current_step) = AFI
                            CF_WEIGHT(current_step) = Cohesion
                            CF_WEIGHT_STEP(current_step) = Abs(T(I).pf - Cohesion)
                            'INCREMENT TOTAL WEIGHTS
                            total_weights += CF_WEIGHT_STEP(current_step)
                        End If
                    End If
                Next

                'NOW FIT
                If current_step >= 0 Then
                    ' Example: Cohesion 10 with pf values of 110 and 310 gives weights of 100 and
                    ' 300; with slopes 0.4 and 0.6, AFI = (40 + 180) / 400 = 0.55, and Friction =
                    ' Atan(0.55).
                    For I = 0 To current_step
                        'GET MOMENTS
                        CF_AF += CF_HIGHT(I) * CF_WEIGHT_STEP(I)
                        CF_CF += CF_WEIGHT(I) * CF_WEIGHT_STEP(I)
                    Next
                    'get weighted average
                    AFI = CF_AF / total_weights
                    CFI = CF_CF / total_weights

                    Friction = Atan(AFI)
                    vARE = True
                End If
            Catch ex As Exception
            End Try

            Return vARE
        End Function
        ''' <summary>
        ''' Uses the same pairwise weighted scheme as EstimateC_FR, but each pair goes to LN1_FIT
        ''' with each test's q before its p and a final argument of 1. The weighted mean of the
        ''' first LN1_FIT output becomes A_q and that of the second becomes C_q, which the caller
        ''' stores as CF_Ln_a and CF_Ln_c. Fewer than two included tests or no accepted pair returns
        ''' False and leaves the outputs untouched.
        ''' </summary>
        Function EstimateC_qp_Log(ByRef T As List(Of MOD_Triaxial.TriaxialTest), ByRef C_q As Double, ByRef A_q As Double) As Boolean
            'estimate and fit a linear failure envelope to a triaxial tests stress paths

            Dim I As Integer
            Dim J As Integer
            Dim vARE As Boolean = False

            Dim AFI As Double
            Dim CFI As Double

            Dim CF_HIGHT() As Double
            Dim CF_WEIGHT() As Double
            Dim CF_WEIGHT_STEP() As Double ' total weight of pq's

            Dim CF_AF As Double
            Dim CF_CF As Double

            Dim STEP_COUNT As Integer = T.Count - 1
            Dim current_step As Integer = -1
            Dim total_weights As Double
            Try
                For I = 0 To STEP_COUNT - 1
                    ' ONLY INCLUDED STEPS CAN BE FITTED TO
                    If T(I).Include_InStats = True Then
                        For J = I + 1 To STEP_COUNT
                            If T(J).Include_InStats = True Then
                                If LN1_FIT(T(I).qf, T(I).pf, T(J).qf, T(J).pf, AFI, CFI, 1) = True Then
                                    current_step = current_step + 1
                                    ReDim Preserve CF_HIGHT(current_step)
                                    ReDim Preserve CF_WEIGHT(current_step)
                                    ReDim Preserve CF_WEIGHT_STEP(current_step)
                                    'KEEP THEM
                                    CF_HIGHT(current_step) = AFI
                                    CF_WEIGHT(current_step) = CFI
                                    ' The weight is again the pf spread of the pair, so two tests
                                    ' with equal pf add nothing to either average.
                                    CF_WEIGHT_STEP(current_step) = Abs(T(I).pf - T(J).pf)
                                    'INCREMENT TOTAL WEIGHTS
                                    total_weights += CF_WEIGHT_STEP(current_step)
                                End If
                            End If
                        Next
                    End If
                Next

                ' As in the Mohr fit, a zero total weight makes both averages NaN rather than
                ' raising an exception.
                If current_step >= 0 Then
                    For I = 0 To current_step
                        'GET MOMENTS
                        CF_AF += CF_HIGHT(I) * CF_WEIGHT_STEP(I)
                        CF_CF += CF_WEIGHT(I) * CF_WEIGHT_STEP(I)
                    Next
                    'get weighted average
                    AFI = CF_AF / total_weights
                    CFI = CF_CF / total_weights
                    A_q = AFI
                    C_q = CFI
                    vARE = True
                End If
            Catch ex As Exception
            End Try


            Return vARE
        End Function
        ''' <summary>
        ''' Fits the log envelope with a fixed intercept. Each included test is paired in LN1_FIT
        ''' with the point q = Cohesion at p = 0. The test's weight is |pf|, so a test at pf 0 adds
        ''' nothing to the average. A_q receives the weighted mean of the first LN1_FIT output.
        ''' </summary>
        Function EstimateFR_qp_Log(ByRef T As List(Of MOD_Triaxial.TriaxialTest), ByRef Cohesion As Double, ByRef C_q As Double, ByRef A_q As Double) As Boolean
            'estimate and fit a linear failure envelope to a triaxial tests stress paths
            Dim I As Integer
            Dim J As Integer
            Dim vARE As Boolean = False

            Dim AFI As Double
            Dim CFI As Double

            Dim CF_HIGHT() As Double
            Dim CF_WEIGHT() As Double
            Dim CF_WEIGHT_STEP() As Double ' total weight of pq's

            Dim CF_AF As Double
            Dim CF_CF As Double

            Dim STEP_COUNT As Integer = T.Count - 1
            Dim current_step As Integer = -1
            Dim total_weights As Double
            Try
                For J = 0 To STEP_COUNT
                    If T(J).Include_InStats = True Then

                        If LN1_FIT(Cohesion, 0, T(J).qf, T(J).pf, AFI, CFI, 1) = True Then
                            current_step = current_step + 1
                            ReDim Preserve CF_HIGHT(current_step)
                            ReDim Preserve CF_WEIGHT(current_step)
                            ReDim Preserve CF_WEIGHT_STEP(current_step)
                            'KEEP THEM
                            CF_HIGHT(current_step) = AFI
                            CF_WEIGHT(current_step) = Cohesion
                            ' The weight is measured from p = 0 because the fixed point sits
                            ' there, so the pf of the fixed end is always 0.
                            CF_WEIGHT_STEP(current_step) = Abs(T(J).pf)
                            'INCREMENT TOTAL WEIGHTS
                            total_weights += CF_WEIGHT_STEP(current_step)
                        End If
                    End If
                Next
                'NOW FIT
                If current_step >= 0 Then
                    ' Example: tests with pf 50 and 150 and slopes 0.2 and 0.3 give A_q = (10 +
                    ' 45) / 200 = 0.275.
                    For I = 0 To current_step
                        'GET MOMENTS
                        CF_AF += CF_HIGHT(I) * CF_WEIGHT_STEP(I)
                        CF_CF += CF_WEIGHT(I) * CF_WEIGHT_STEP(I)
                    Next
                    'get weighted average
                    AFI = CF_AF / total_weights
                    CFI = CF_CF / total_weights
                    A_q = AFI 'm
                    ' C_q is set to the Cohesion supplied by the caller, so the caller's CF_Ln_c
                    ' equals the forced value.
                    C_q = Cohesion 'p0
                    vARE = True
                End If
            Catch ex As Exception
            End Try
            Return vARE
        End Function

    End Class

End Module

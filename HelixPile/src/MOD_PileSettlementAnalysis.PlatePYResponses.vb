' Builds the load-displacement (P-y) springs that model each helical plate's bearing response for
' one load case MyN, and computes the axial stiffness of shaft segments. The public setters call
' SetPlatePYresponse once per plate, for the tip plate and then for every plate in HP.MyPlates.
' That call builds a compression branch, a tension branch or both through SetPYresponse_Plate,
' scales each branch by its disturbance and active-plate factors, and merges them with
' CombineTensionCompressionSprings. The curves are written into HRES, so the same
' HelicalPileResults must be passed through the whole chain. Curve shapes are linear, exponential
' or exponential-creep, with an optional overconsolidation reshaping.
Option Strict Off
Option Explicit On

Partial Module MOD_PileSettlementAnalysis

    Partial Public Class PileAnalysisCalculator


        ''' <summary>
        ''' Tip-plate-only variant: it uses neutral multipliers of 1 and an MactTENS of 0, so any
        ''' tension branch it builds has all its P values set to zero.
        ''' </summary>
        Public Sub SetPlatePYresponsesNH(ByRef MyN As Integer, ByRef HS As Helical_Analysis_Settings, ByRef OptConvertUnits As Boolean, ByRef mPlastic As Double, ByRef OptCheckMax As Boolean, ByRef OptSpringResponseType As Integer, ByRef OptConsiderOCR As Boolean, ByRef HRES As HelicalPileResults, ByRef HP As Helical_Pile)
            SetPlatePYresponse(MyN, HRES.MyTipPlate.MyPY(MyN), HRES.MyTipPlate, HS, 1, 1, 1, 0, mPlastic, OptCheckMax, OptSpringResponseType, OptConsiderOCR, HP)
            If OptConvertUnits = True Then
                PYresponseModifyYunit(HRES.MyTipPlate.MyPY(MyN), Project3D.GeneralInfo)
            End If
        End Sub


        ''' <summary>
        ''' This sub is used to set PY functions for helical piles
        ''' </summary>
        ''' <param name="MyN"></param>
        ''' <param name="HS"></param>
        ''' <param name="OptConvertUnits"></param>
        ''' <param name="mPlastic"></param>
        ''' <param name="OptCheckMax"></param>
        ''' <param name="OptSpringResponseType"></param>
        ''' <param name="OptConsiderOCRB"></param>
        ''' <param name="HRES"></param>
        Public Sub SetPlatePYresponses(ByRef MyN As Integer, ByRef HS As Helical_Analysis_Settings,
                                        ByRef OptConvertUnits As Boolean, ByRef mPlastic As Double, ByRef OptCheckMax As Boolean, ByRef OptSpringResponseType As Integer,
                                       ByRef OptConsiderOCRB As Boolean, ByRef HP As Helical_Pile, ByRef HRES As HelicalPileResults)
            Dim TempOptConsider As Boolean
            ' The tip plate always gets neutral disturbance and active factors and MactTENS = 0,
            ' whatever the disturbance setting.
            Call SetPlatePYresponse(MyN, HRES.MyTipPlate.MyPY(MyN), HRES.MyTipPlate, HS, 1, 1, 1, 0, mPlastic, OptCheckMax, OptSpringResponseType, OptConsiderOCRB, HP)
            For i As Integer = 0 To HP.MyPlates.GetUpperBound(0)
                Dim MinstCOMP As Double = 1
                Dim MinstTENS As Double = 1
                Dim MactComp As Double = 1
                Dim MactTEN As Double = 1
                ' Disturbance multipliers are applied to the soil modulus inside
                ' SetPYresponse_Plate, not to the loads; when disabled they stay at 1.
                If HS.ConsiderDisturbanceEffects = True Then
                    MinstCOMP = PlateInstallationDisturb.Return_Installation_Distrurbance(i)
                    MinstTENS = PlateInstallationDisturb.Return_Installation_Distrurbance_Tension(i)
                End If
                ' May zero the compression or tension factor of plate i when the cylinder method
                ' governs capacity, so only one plate carries that direction.
                Call SetActiveFactorsForPYplateResponse(MyN, i, MactComp, MactTEN, HP, HRES)
                ' Only index 0 may use the past-pressure (OCR) reshaping; every other plate gets
                ' False.
                If i = 0 Then
                    'bottom plate
                    TempOptConsider = OptConsiderOCRB
                Else
                    TempOptConsider = False
                End If
                Call SetPlatePYresponse(MyN, HRES.MyPlates(i).MyPY(MyN), HRES.MyPlates(i), HS, MinstCOMP, MinstTENS, MactComp, MactTEN, mPlastic, OptCheckMax, OptSpringResponseType, TempOptConsider, HP)
            Next
            ' Unit conversion runs only after every curve is built, so the curve builders always
            ' work in the analysis units.
            If OptConvertUnits = True Then
                PYresponseModifyYunit(HRES.MyTipPlate.MyPY(MyN), Project3D.GeneralInfo)
                For i As Integer = 0 To HP.MyPlates.GetUpperBound(0)
                    PYresponseModifyYunit(HRES.MyPlates(i).MyPY(MyN), Project3D.GeneralInfo)
                Next
            End If
        End Sub


        ''' <summary>
        ''' Passing OptType = -1 makes SetPlatePYresponse build only the tension branch, stored
        ''' negated in MyPYtension.
        ''' </summary>
        Public Sub SetPlatePYresponsesTensionNH(ByRef MyN As Integer, ByRef HS As Helical_Analysis_Settings, ByRef OptConvertUnits As Boolean, ByRef mPlastic As Double, ByRef OptCheckMax As Boolean, ByRef HRES As HelicalPileResults, ByRef HP As Helical_Pile)
            'bottom plate
            Dim OptType As Integer = -1
            Call SetPlatePYresponse(MyN, HRES.MyTipPlate.MyPYtension(MyN), HRES.MyTipPlate, HS, 1, 1, 1, 0, mPlastic, OptCheckMax, OptType, False, HP)
            If OptConvertUnits = True Then
                PYresponseModifyYunit(HRES.MyTipPlate.MyPY(MyN), Project3D.GeneralInfo)
            End If
        End Sub

        ''' <summary>
        ''' Same plate loop as SetPlatePYresponses, but with OptType = -1 and OCR off for every
        ''' plate, so each plate gets only a negated tension curve in MyPYtension.
        ''' </summary>
        Public Sub SetPlatePYresponsesTension(ByRef MyN As Integer, ByRef HS As Helical_Analysis_Settings,
                                              ByRef OptConvertUnits As Boolean, ByRef mPlastic As Double, ByRef OptCheckMax As Boolean,
                                              ByRef OptConsiderOCR As Boolean, ByRef PPastMaxNet As Double, ByRef HP As Helical_Pile, ByRef HRES As HelicalPileResults)

            Dim OptType As Integer = -1

            'bottom plate
            Call SetPlatePYresponse(MyN, HRES.MyTipPlate.MyPYtension(MyN), HRES.MyTipPlate, HS, 1, 1, 1, 0, mPlastic, OptCheckMax, OptType, False, HP)
            For i As Integer = 0 To HP.MyPlates.GetUpperBound(0)
                Dim MinstCOMP As Double = 1
                Dim MinstTENS As Double = 1
                Dim MactComp As Double = 1
                Dim MactTEN As Double = 1
                If HS.ConsiderDisturbanceEffects = True Then
                    MinstCOMP = PlateInstallationDisturb.Return_Installation_Distrurbance(i)
                    MinstTENS = PlateInstallationDisturb.Return_Installation_Distrurbance_Tension(i)
                End If
                Call SetActiveFactorsForPYplateResponse(MyN, i, MactComp, MactTEN, HP, HRES)
                Call SetPlatePYresponse(MyN, HRES.MyPlates(i).MyPYtension(MyN), HRES.MyPlates(i), HS, MinstCOMP, MinstTENS, MactComp, MactTEN, mPlastic, OptCheckMax, OptType, False, HP)
            Next
            If OptConvertUnits = True Then
                PYresponseModifyYunit(HRES.MyTipPlate.MyPY(MyN), Project3D.GeneralInfo)
                For i As Integer = 0 To HP.MyPlates.GetUpperBound(0)
                    PYresponseModifyYunit(HRES.MyPlates(i).MyPY(MyN), Project3D.GeneralInfo)
                Next
            End If
        End Sub


        'compression/ tension springs


        Public Sub SetPlatePYresponse(ByRef MyN As Integer, ByRef PY As PYresponse, ByRef MyPR As HelicPlateResults, ByRef HS As Helical_Analysis_Settings, ByRef MinstCOMP As Double, ByRef MinstTENS As Double, ByRef MactCOMP As Double, ByRef MactTENS As Double, ByRef mPlastic As Double, ByRef OptCheckMaxPlateD4 As Boolean, ByRef OptType As Integer, ByRef OptConsiderOCR As Boolean, ByRef H As Helical_Pile)
            ' Each branch starts empty; with OptType > 0 PTen is never built and with OptType < 0
            ' Pcomp is never built, and the combiner reads only the branch it needs.
            Dim Pcomp As PYresponse
            Dim PTen As PYresponse

            ' Number of load intervals handed to PassPtoPYresponse when it presets the P values
            ' that the curve builders then turn into displacements.
            Dim i As Integer = 10
            Dim mPast As Double
            ' OptType >= 0 builds compression, OptType <= 0 builds tension, so OptType = 0 builds
            ' both.
            If OptType >= 0 Then
                ' mPast keeps its default of 0 unless OCR is considered, and a zero past pressure
                ' skips the OCR reshaping later.
                If OptConsiderOCR = True Then mPast = MyPR.ReturnNetPastPressure(MyN)
                Call PassPtoPYresponse(Pcomp, MyPR.CAPGEOULT(MyN), i, 0.99#, OptConsiderOCR, mPast, 1)

                Call SetPYresponse_Plate(MyN, Pcomp, MyPR, MyPR.CAPGEOULT(MyN), 0, MinstCOMP, HS, mPlastic, OptCheckMaxPlateD4, OptConsiderOCR, mPast, H)
                Call MultiplyPY(Pcomp, MactCOMP)
            End If
            ' The tension branch never uses OCR and takes the tension ultimate capacity and the
            ' tension disturbance multiplier.
            If OptType <= 0 Then
                Call PassPtoPYresponse(PTen, MyPR.CAPGEOULT_TENS(MyN), i, 0.99#, False, 0, 1)
                Call SetPYresponse_Plate(MyN, PTen, MyPR, MyPR.CAPGEOULT_TENS(MyN), 0, MinstTENS, HS, mPlastic, OptCheckMaxPlateD4, False, 0, H)
                Call MultiplyPY(PTen, MactTENS)
            End If


            ' Merges the branches into the output PY according to OptType.
            Call CombineTensionCompressionSprings(Pcomp, PTen, PY, OptType)
        End Sub

        ''' <summary>
        ''' With OptType 0 it builds one curve running from the largest tension point, negated,
        ''' through the origin to the largest compression point; tension index 0 is skipped because
        ''' it duplicates the compression origin. Example: upper bounds of 3 each give 7 points:
        ''' -T3, -T2, -T1, C0, C1, C2, C3.
        ''' </summary>
        Public Sub CombineTensionCompressionSprings(ByRef PYcomp As PYresponse, ByRef PYten As PYresponse, ByRef PY As PYresponse, ByRef OptType As Integer)
            Dim iPcomp As Integer
            If PYcomp.P IsNot Nothing Then iPcomp = PYcomp.P.GetUpperBound(0)
            Dim iPTen As Integer
            If PYten.P IsNot Nothing Then iPTen = PYten.P.GetUpperBound(0)
            ' Combined upper bound: both origins are counted once, so the total length is iPcomp +
            ' iPTen + 1.
            Dim i As Integer = iPcomp + iPTen
            Dim j As Integer = -1
            If OptType = 0 Then
                ReDim PY.P(i)
                ReDim PY.y(i)
                For k As Integer = iPTen To 1 Step -1
                    j = j + 1
                    PY.P(j) = -PYten.P(k)
                    PY.y(j) = -PYten.y(k)
                Next
                For k As Integer = 0 To iPcomp
                    j = j + 1
                    PY.P(j) = PYcomp.P(k)
                    PY.y(j) = PYcomp.y(k)
                Next
            End If
            ' Tension only: copy the tension curve, then negate both P and y so uplift is stored
            ' as negative values.
            If OptType < 0 Then
                Array_Copy(PYten.y, PY.y, -1)
                Array_Copy(PYten.P, PY.P, -1)
                For k As Integer = 0 To iPTen
                    PY.y(k) *= -1
                    PY.P(k) *= -1
                Next
            End If
            ' Compression only: the curve is copied unchanged.
            If OptType > 0 Then
                Array_Copy(PYcomp.y, PY.y, -1)
                Array_Copy(PYcomp.P, PY.P, -1)
            End If
        End Sub
        'multipliers
        Public Sub MultiplyPY(ByRef PY As PYresponse, ByRef m As Double)
            ' Scales loads only, leaving displacements; a factor of 0 turns the curve into a
            ' zero-load path. A curve with no points is left alone.
            If PY.P IsNot Nothing Then
                For i As Integer = 0 To PY.P.GetUpperBound(0)
                    PY.P(i) *= m
                Next
            End If
        End Sub
        ''' <summary>
        ''' Overload that scales loads by m and displacements by yM point by point, assuming y has
        ''' at least as many entries as P.
        ''' </summary>
        Public Sub MultiplyPY(ByRef PY As PYresponse, ByRef m As Double, ByRef yM As Double)
            If PY.P IsNot Nothing Then
                For i As Integer = 0 To PY.P.GetUpperBound(0)
                    PY.P(i) *= m
                    PY.y(i) *= yM
                Next
            End If
        End Sub



        ''' <summary>
        ''' Sets which plates stay active when the cylinder (group failure) capacity is below the
        ''' sum of the individual plate capacities. Example: with three plates (upper bound 2),
        ''' cylinder-governed compression gives factors 1, 0, 0 and cylinder-governed tension gives
        ''' 0, 0, 1.
        ''' </summary>
        Public Sub SetActiveFactorsForPYplateResponse(ByRef MyN As Integer, ByRef iP As Integer, ByRef MactComp As Double, ByRef MactTEN As Double, ByRef HP As Helical_Pile, ByRef HRES As HelicalPileResults)
            MactComp = 1
            MactTEN = 1
            ' A single plate always keeps both factors at 1.
            If HP.MyPlates.GetUpperBound(0) = 0 Then Exit Sub

            'determine which methd is dominant in compression and tension
            Dim BottomI As Integer = HP.MyPlates.GetUpperBound(0)
            ' Compression: only index 0 keeps its curve; the others are set to 0.
            If HRES.FXcylinderMethod_ULT(MyN) < HRES.FXindividualPlate_ULT(MyN) Then
                If iP > 0 Then MactComp = 0
                'this way the "middle heliocs which do not have failure blocks are neutralized"
            End If
            ' Tension: only the last index (BottomI) keeps its curve.
            If HRES.FXcylinderMethod_Tension_ULT(MyN) < HRES.FXindividualPlateTension_ULT(MyN) Then
                If iP < BottomI Then MactTEN = 0
            End If
        End Sub
        ''' <summary>
        ''' Gathers the soil and plate properties for load case MyN and chooses the curve family.
        ''' Atip is 0 in every call here, so the bearing area is the plate's Ah.
        ''' </summary>
        Private Sub SetPYresponse_Plate(ByRef MyN As Integer, ByRef PY As PYresponse, ByRef MyPR As HelicPlateResults,
                                       ByRef MyPult As Double, ByRef Atip As Double, ByRef mInstEL As Double, ByRef HA As Helical_Analysis_Settings,
                                        ByRef mPlastic As Double, ByRef OptCheckMax As Boolean, ByRef OptConsiderOCR As Boolean, ByRef PPastNetMax As Double, ByRef H As Helical_Pile)
            Dim MyE As Double = MyPR.Esoil(MyN)
            ' The installation disturbance multiplier scales the soil modulus, which softens the
            ' curve without changing its ultimate load.
            MyE = MyE * mInstEL
            ' Unload-reload modulus, used only by the OCR reshaping.
            Dim myEur As Double = MyE * MyPR.MySL(MyN).rEur
            Dim v As Double = MyPR.MySL(MyN).v 'poisson ratio
            Dim Apl As Double = MyPR.Ah + Atip
            Dim Dplate As Double = MyPR.D
            Dim Pref As Double = MyPR.MySL(MyN).Pref
            Dim s1 As Double = MyPR.V_SVE(MyN)
            Dim myModel As Integer = MyPR.MySL(MyN).Model
            Dim myRF As Double = HA.Settlement_EXP_Rf
            Dim eRF As Double = MyPR.MySL(MyN).eRF
            Dim rFcreep As Double = MyPR.MySL(MyN).rF

            Dim Segmentproblempile As Integer = 0
            Dim OptSettlementCurves As Integer = HA.SettlementAnalysisCurves
            ' Curve option 1 with installation methods 1, 3 or 5 in a soil type other than 5
            ' switches to the O'Neill-Reese tip curve from the FHWA module; that path ignores
            ' mPlastic, OptCheckMax and the OCR adjustment.
            If OptSettlementCurves = 1 Then

                If (H.PileInstallMethod = 3 Or H.PileInstallMethod = 1 Or H.PileInstallMethod = 5) AndAlso MyPR.MySL(MyN).SoilType <> 5 Then
                    Segmentproblempile = 1
                End If
            End If
            Select Case Segmentproblempile
                Case 0
                    Call SetPYresponse_PlateBase(MyN, PY, myModel, MyPult, MyE, mPlastic, s1, Pref, Apl, Dplate, v, myRF, eRF, rFcreep, OptCheckMax, OptConsiderOCR, PPastNetMax, myEur)
                Case 1
                    'For FHWA piles set ONeil Reece method response
                    Call FHWA_DRILLED_PILE_METHODS.Oneil_Reese_SetTipCurve(PY, MyPult, Dplate, MyPR.MySL(MyN), Project3D.GeneralInfo)
            End Select

        End Sub

        ''' <summary>
        ''' Sub responsible for settin PY responses for helcalic plate N
        ''' </summary>
        ''' <param name="MyN">The plate index</param>
        ''' <param name="PY">The classic PY responses that is updated</param>
        ''' <param name="SpringType">LINEAR, EXPONENTIAL or EXPONENTIALCREEP=2</param>
        ''' <param name="myPult">Confining pressure</param>
        ''' <param name="E50">Sof initial modulus (used in curve)</param>
        ''' <param name="mPLastic">Soft</param>
        ''' <param name="s1">Soil initial overburden stress</param>
        ''' <param name="Pref">Soil reference stress</param>
        ''' <param name="Apl">Helical plate area</param>
        ''' <param name="Dplate">Helical plate diameter</param>
        ''' <param name="myV">Poisson ration</param>
        ''' <param name="MyRF">Rf exponent for exp model</param>
        ''' <param name="eRF">Tspq coefficeint used to adjust exp curve for settlements at pult </param>
        ''' <param name="rFcreep">Used to adjust pult by R creep. </param>
        ''' <param name="OptCheckMax">True</param>
        ''' <param name="OptConsiderOCR">False</param>
        ''' <param name="PPastNetMax">Net ocr pressure</param>
        Private Sub SetPYresponse_PlateBase(ByRef MyN As Integer, ByRef PY As PYresponse, ByRef SpringType As Integer,
                                     ByRef myPult As Double, ByRef E50 As Double, ByRef mPLastic As Double,
                                        ByRef s1 As Double, ByRef Pref As Double, ByRef Apl As Double,
                                         ByRef Dplate As Double, ByRef myV As Double, ByRef MyRF As Double,
                                           ByRef eRF As Double, ByRef rFcreep As Double, ByRef OptCheckMax As Boolean,
                                          ByRef OptConsiderOCR As Boolean, ByRef PPastNetMax As Double, Eur As Double)

            ' Curve point count, used only when the capacity is zero.
            Dim Ny As Integer

            ' With zero capacity the arrays are redimensioned, so every P is 0 and y climbs from 0
            ' to Dplate; this gives a zero-load curve with a valid displacement range. The count
            ' is at least 20.
            If myPult = 0 Then
                Ny = System.Math.Max(Dplate / Rebars(0).D, 20)
                ReDim PY.P(Ny)
                ReDim PY.y(Ny)
                PY.y(Ny) = Dplate
                For j As Integer = 0 To Ny - 1
                    ' Quartic spacing clusters points near the origin. Example: Ny = 20, j = 10
                    ' gives y = Dplate × 0.0625.
                    PY.y(j) = PY.y(Ny) * System.Math.Pow(j / Ny, 4)
                Next j
            Else
                ' SpringType 0 is linear, 2 is exponential-creep, and any other value is plain
                ' exponential.
                If SpringType = 0 Then
                    Call SetPYresponse_Linear_Plate(PY, myPult, mPLastic, E50, Apl, Dplate, myV, OptCheckMax)
                ElseIf SpringType = 2 Then
                    Call SetPYresponse_ExponentialCreep_Plate(PY, myPult, E50, mPLastic, s1, Pref, Apl, Dplate, myV, MyRF, eRF, rFcreep, OptCheckMax)
                Else
                    Call SetPYresponse_Exponential_Plate(PY, myPult, E50, mPLastic, s1, Pref, Apl, Dplate, myV, MyRF, OptCheckMax)
                End If
            End If

            ' The OCR reshaping runs after any curve family, but only with a positive net past
            ' pressure.
            If OptConsiderOCR = True And PPastNetMax > 0 Then
                Call AdjustPYresponseForOCR(PY, PPastNetMax, Eur, Apl, Dplate, myV)
            End If
        End Sub

        ''' <summary>
        ''' Set Exponential (classic) curve for a plate
        ''' </summary>
        ''' <param name="PY">PY response classic</param>
        ''' <param name="myPult">Ultimate pressure</param>
        ''' <param name="E50">E50</param>
        ''' <param name="mPLastic">maximum by elastic model</param>
        ''' <param name="s1">Original overburden pressure</param>
        ''' <param name="Pref">reference stress- add to Kspring</param>
        ''' <param name="Apl">Plate area</param>
        ''' <param name="Dplate">Plate diameter</param>
        ''' <param name="myV">Poisson ratio</param>
        ''' <param name="myRF">RF reduction factor by user</param>
        ''' <param name="OptCheckMax">True</param>
        Private Sub SetPYresponse_Exponential_Plate(ByRef PY As PYresponse, ByRef myPult As Double, ByRef E50 As Double, ByRef mPLastic As Double, ByRef s1 As Double, ByRef Pref As Double, ByRef Apl As Double, ByRef Dplate As Double, ByRef myV As Double, ByRef myRF As Double, ByRef OptCheckMax As Boolean)
            'MODEL :  131 exponential
            Dim Eq, Strain, R As Double
            'Develop Pult curve as a function of soil height
            Dim Rf As Double = System.Math.Max(System.Math.Min(1, myRF), 0.25)
            ' pP is the total ultimate pressure: the ultimate net bearing pressure plus the
            ' initial overburden s1. The exponential model uses it as the limit stress.
            Dim pP As Double = myPult / Apl + s1
            Dim S_Ult As Double
            Dim R_Ult As Double = 1
            ' Relies on PassPtoPYresponse having already sized PY and preset the P values; only y
            ' is computed here, for the interior points.
            Dim Ny As Integer = PY.P.GetUpperBound(0)
            PY.P(0) = 0
            PY.y(0) = 0
            ' For each preset load: net pressure, then total stress, then secant modulus from the
            ' exponential strain, then circular-footing settlement with that modulus.
            For i = 1 To Ny - 1
                S_Ult = PY.P(i) / Apl
                R = S_Ult + s1
                Strain = ExponentialModel_Strain(E50, Rf, R, s1, pP, R_Ult)
                Eq = ExponentialModel_EquivalentE(R, s1, 0, Strain)
                PY.y(i) = CircularFooting_Settlement(S_Ult, Eq, Dplate, myV)
            Next i
            ' The last point is a plastic tail: displacement is the previous one times mPlastic,
            ' and the load is the full capacity.
            PY.y(Ny) = PY.y(Ny - 1) * mPLastic
            ' With OptCheckMax the tail reaches at least four plate diameters, so large imposed
            ' settlements stay on the curve.
            If OptCheckMax = True Then PY.y(Ny) = System.Math.Max(PY.y(Ny), Dplate * 4)
            PY.P(Ny) = myPult
        End Sub
        Private Sub SetPYresponse_ExponentialCreep_Plate(ByRef PY As PYresponse, ByRef myPult As Double, ByRef E50 As Double, ByRef mPLastic As Double, ByRef s1 As Double, ByRef Pref As Double, ByRef Apl As Double, ByRef Dplate As Double, ByRef myV As Double, ByRef myRF As Double, ByRef eRF As Double, ByVal rFcreep As Double, ByRef OptCheckMax As Boolean)
            'MODEL :  131 exponential
            Dim Eq, Strain, R As Double
            'Develop Pult curve as a function of soil height
            Dim Rf As Double = System.Math.Max(System.Math.Min(0.99, myRF), 0.1)
            Dim pP As Double = myPult / Apl + s1
            Dim S_Ult As Double
            Dim R_Ult As Double = 1
            Dim Ny As Integer = PY.P.GetUpperBound(0)
            PY.P(0) = 0
            PY.y(0) = 0

            'apply corrective data for back settlemenet test data for up direciton correlations

            Dim mResidualPult As Double = s1 + myPult / Apl * rFcreep
            ' mResidualPult is a reduced total-stress threshold: overburden plus the net ultimate
            ' pressure times rFcreep. Example: s1 = 50, net ultimate pressure 200 and rFcreep 0.8
            ' give 210.
            Dim mRintPult As Double = mResidualPult
            Dim StrainPult As Double = ExponentialModel_Strain(E50, Rf, mRintPult, s1, mResidualPult, R_Ult)
            Dim EqRpult As Double = ExponentialModel_EquivalentE(mRintPult, s1, 0, StrainPult)
            ' Settlement at the threshold, computed with the modulus found at that threshold.
            S_Ult = myPult / Apl * rFcreep
            Dim spult As Double = CircularFooting_Settlement(S_Ult, EqRpult, Dplate, myV)
            ' Despite its name, MaxPult is a settlement: the threshold settlement times eRF,
            ' reached when the total stress equals pP.
            Dim MaxPult As Double = spult * eRF


            ' Unlike the plain exponential curve, this loop also recomputes the last preset point
            ' Ny.
            For i = 1 To Ny
                S_Ult = PY.P(i) / Apl
                R = S_Ult + s1
                ' Below the threshold the exponential model is used with the threshold as its
                ' limit stress.
                If R <= mResidualPult Then
                    Strain = ExponentialModel_Strain(E50, Rf, R, s1, mResidualPult, R_Ult)
                    Eq = ExponentialModel_EquivalentE(R, s1, 0, Strain)
                    PY.y(i) = CircularFooting_Settlement(S_Ult, Eq, Dplate, myV)
                Else
                    ' Above the threshold, settlement is interpolated linearly. Example: threshold
                    ' 210, pP 250 and R = 230 give spult + 0.5 × (MaxPult − spult).
                    PY.y(i) = spult + (MaxPult - spult) * (R - mResidualPult) / (pP - mResidualPult)
                End If
            Next i
            ' One extra point is appended for the plastic tail at full capacity, so this curve is
            ' one point longer than the exponential one.
            Ny = Ny + 1
            ReDim Preserve PY.y(Ny)
            ReDim Preserve PY.P(Ny)
            PY.y(Ny) = PY.y(Ny - 1) * mPLastic
            If OptCheckMax = True Then PY.y(Ny) = System.Math.Max(PY.y(Ny), Dplate * 4)

            PY.P(Ny) = myPult



        End Sub
        ''' <summary>
        ''' Linear elastic curve: settlement is proportional to pressure through the
        ''' circular-footing formula with constant modulus MyE.
        ''' </summary>
        Private Sub SetPYresponse_Linear_Plate(ByRef PY As PYresponse, ByRef MyPult As Double, ByRef mPlastic As Double, ByRef MyE As Double, ByRef Apl As Double, ByRef Dplate As Double, ByRef myV As Double, ByRef OptCheckMax As Boolean)
            Dim s As Double
            'Develop Pult curve as a function of soil height
            Dim Ny As Integer = PY.P.GetUpperBound(0)

            ' Overwrites the preset load at index Ny − 1 with the full capacity, so the elastic
            ' part ends at MyPult and the tail stays at that load.
            PY.P(Ny - 1) = MyPult
            ' The Poisson ratio is ByRef, so substituting 0.35 for zero also changes the caller's
            ' variable.
            If myV = 0 Then myV = 0.35 '(chose an arbitrary  value)
            ' Starts at index 0, so the origin gets y = 0 when its P is 0.
            For i = 0 To Ny - 1
                s = PY.P(i) / Apl
                PY.y(i) = CircularFooting_Settlement(s, MyE, Dplate, myV)
            Next i
            PY.y(Ny) = PY.y(Ny - 1) * mPlastic
            If OptCheckMax = True Then PY.y(Ny) = System.Math.Max(PY.y(Ny), Dplate * 4)
            PY.P(Ny) = MyPult
        End Sub

        ''' <summary>
        ''' Stiffens the curve up to the past pressure MyPpast: loading to that point follows the
        ''' unload-reload modulus, and the rest of the curve is shifted down by the settlement
        ''' saved.
        ''' </summary>
        Public Sub AdjustPYresponseForOCR(ByRef PY As PYresponse, ByRef MyPpast As Double, ByRef MyEur As Double, ByRef Apl As Double, ByRef Dplate As Double, ByRef myV As Double)
            If MyPpast <= 0 Then Exit Sub
            ' MyPpast is a load here, divided by the plate area to get the pressure for the
            ' settlement formula.
            Dim S_Ult As Double = MyPpast / Apl
            Dim yP_Ult As Double = CircularFooting_Settlement(S_Ult, MyEur, Dplate, myV)
            Dim Ny As Integer = PY.P.GetUpperBound(0)
            ' Finds the curve segment containing MyPpast; a negative result leaves the curve
            ' unchanged.
            Dim SegN As Integer = Find_StartPointInX(PY.P, MyPpast)
            If SegN < 0 Then Exit Sub
            If SegN < Ny Then
                ' When MyPpast falls exactly on the next point, that point becomes the pivot, so
                ' it is not shifted by deltay.
                If PY.P(SegN + 1) = MyPpast Then SegN = SegN + 1
            End If
            Dim ystar = PY.y(SegN)
            Dim deltay As Double = PY.y(SegN) - yP_Ult
            ' Points before the pivot lie on a straight line through the origin and (MyPpast,
            ' yP_Ult).
            For i = 0 To SegN - 1
                PY.y(i) = (yP_Ult) * PY.P(i) / (MyPpast)
            Next i
            PY.y(SegN) = yP_Ult


            ' Points after the pivot keep their original increments but drop by deltay, so the
            ' curve stays continuous at the pivot.
            For i = SegN + 1 To Ny
                PY.y(i) -= deltay

            Next i

        End Sub
        ''' <summary>
        ''' Applies the same load and displacement factors to every compression and tension axial
        ''' spring of a stress point; a missing spring array is skipped.
        ''' </summary>
        Public Sub AdjustStressPointAxialPY(ByRef S As StressPoint, ByRef Pfactor As Double, ByRef yFactor As Double, ByVal ModeOption As Integer)

            If S.AxialSpring IsNot Nothing Then

                For i As Integer = 0 To S.AxialSpring.GetUpperBound(0)

                    Call AdjustPYresponseByFactors(S.AxialSpring(i), Pfactor, yFactor, ModeOption)
                Next i
            End If
            If S.AxialSpringTension IsNot Nothing Then
                For i As Integer = 0 To S.AxialSpringTension.GetUpperBound(0)
                    Call AdjustPYresponseByFactors(S.AxialSpringTension(i), Pfactor, yFactor, ModeOption)
                Next i
            End If
        End Sub

        Public Sub AdjustPYresponseByFactors(ByRef PY As PYresponse, ByRef Pfactor As Double,
                                             ByRef Yfactor As Double, Optional ByRef ModeOption As Integer = 0)
            ' Only mode 0 (linear scaling) is implemented, so any other ModeOption leaves the
            ' curve unchanged.
            Select Case ModeOption
                Case 0
                    Call AdjustPYresponseForLinearFactor(PY, Pfactor, Yfactor)
            End Select
        End Sub

        Public Sub AdjustPYresponseForLinearFactor(ByRef PY As PYresponse, ByRef Pfactor As Double,
                                             ByRef Yfactor As Double)
            'multiply curve
            If PY.P Is Nothing OrElse (Pfactor = 1 And Yfactor = 1) Then Exit Sub
            ' Scales each point's load and displacement independently, so the curve's stiffness
            ' changes by Pfactor / Yfactor.
            For i As Integer = 0 To PY.P.GetUpperBound(0)
                PY.P(i) *= Pfactor
                PY.y(i) *= Yfactor
            Next
        End Sub

        ''' <summary>
        ''' Returns the axial spring stiffness E·A/L of a shaft segment of length L, where A is a
        ''' transformed steel-equivalent area. Composite areas from other materials are converted
        ''' through modular ratios against the shaft modulus H.E. A zero or negative length gives 0.
        ''' </summary>
        Public Shared Function Kaxial_Shaft(ByRef MyN As Integer, ByRef H As Helical_Anchor, ByRef L As Double,
                                      ByRef HA As Helical_Analysis_Settings, ByRef MyI As ProjectInformation,
                                      ByRef OptIncludeCorrosion As Boolean, ByRef OptIncludeAeff As Boolean, ByRef Lpos As Double,
                                      ByRef HP As Helical_Pile, ByRef HRES As HelicalPileResults) As Double

            Dim Apipe As Double = H.A
            Dim mD, mT As Double
            Dim Kaxial As Double = H.A
            ' Starting value is the bare shaft area H.A; section types other than 0, 1 and 2 keep
            ' it unchanged and get no effective-area factor.
            If L <= 0 Then
                Kaxial = 0
            Else
                ' The external pipe or RC jacket counts only for segments positioned within
                ' HP.Lexternal.
                If H.HasExternalPipe _
                    AndAlso Lpos <= HP.Lexternal Then
                    Kaxial = H.ExternalPipe.A + H.A
                    'need to incorporate the concrete effect

                    Dim mAconc As Double = 0.7853981633974483 * (H.ExternalPipe.Dp - H.ExternalPipe.Tp) ^ 2 - H.A
                    ' The concrete fill is turned into an equivalent steel area with the ratio Ec
                    ' / E.
                    mAconc *= H.Ec / H.E
                    Kaxial += mAconc

                    ' The effective-area factor is Settlement_Aeffect as a percentage, floored at
                    ' 0.001. Example: 80 gives ×0.8 and 0 gives ×0.001.
                    If OptIncludeAeff = True Then Kaxial *= System.Math.Max(HA.Settlement_Aeffect / 100, 0.001)
                ElseIf H.HasExternalRC _
                AndAlso Lpos <= HP.Lexternal Then
                    ' The RC jacket's concrete area excludes its longitudinal bars, which are
                    ' added with their own modulus.
                    Dim Arc As Double = H.RC.A
                    Dim Asteel As Double = H.RC.ReturnTotalLongBarArea()
                    Arc = Arc - Asteel

                    ' Total axial rigidity of the jacket, divided by the shaft modulus to get an
                    ' equivalent shaft area.
                    Dim AE As Double = Arc * Concrete(H.RC.ConcMatIndex).E + Asteel * RebarSteel(H.RC.RebarMatIndex).E
                    Dim mconv = 1 / H.E
                    'this needs to be in units of ksi


                    Kaxial += AE * mconv
                    If OptIncludeAeff = True Then Kaxial *= System.Math.Max(HA.Settlement_Aeffect / 100, 0.001)

                ElseIf H.SectionType = 0 Then
                    ' Pipe shaft: corrosion loss reduces the diameter by half the loss and the
                    ' thickness by the full loss.
                    mD = H.Dp
                    mT = H.Tp
                    If HA.ExamineDesignLife = True And OptIncludeCorrosion = True Then
                        mD -= HRES.TlossSteel(MyN) * 0.5
                        mT -= HRES.TlossSteel(MyN)
                        ' A thickness used up by corrosion gives zero stiffness, although later
                        ' grout may still add area.
                        If mT <= 0 Then
                            Kaxial = 0
                        Else
                            Dim apipe2 = HelixPile.MOD_Struts.PipeA(mD, mT, 6)
                            Dim Apipe1 = HelixPile.MOD_Struts.PipeA(H.Dp, H.Tp, 6)
                            ' The nominal area is scaled by the ratio of corroded to original pipe
                            ' area, both from PipeA.
                            Kaxial = H.A * apipe2 / Apipe1
                        End If
                    End If
                    If OptIncludeAeff = True Then Kaxial *= System.Math.Max(HA.Settlement_Aeffect / 100, 0.001)

                    ' Grout is added after the effective-area factor, so it is not reduced by
                    ' Settlement_Aeffect.
                    If HP.ShaftIsGrouted = True Then

                        Dim Aconc As Double = 0.7853981633974483 * (H.Dp - H.Tp) ^ 2

                        Aconc *= H.Ec / H.E
                        Kaxial += Aconc
                    End If
                ElseIf H.SectionType = 1 Then 'solid round
                    If HA.ExamineDesignLife = True And OptIncludeCorrosion = True Then
                        ' Solid round: the diameter loses the corrosion loss on both sides,
                        ' floored at 0, and the area scales with diameter squared.
                        mD = H.Dp - 2 * HRES.TlossSteel(MyN)
                        mD = System.Math.Max(mD, 0)
                        Dim Anew = mD ^ 2
                        Dim Aold = H.Dp ^ 2
                        Kaxial = H.A * Anew / Aold
                    End If
                    If OptIncludeAeff = True Then Kaxial *= System.Math.Max(HA.Settlement_Aeffect / 100, 0.001)

                ElseIf H.SectionType = 2 Then

                    If HA.ExamineDesignLife = True And OptIncludeCorrosion = True Then
                        mD = H.Dp - 1 * HRES.TlossSteel(MyN)
                        mD = System.Math.Max(mD, 0)
                        ' For section type 2 the area ratio comes from outer and inner sizes
                        ' reduced by the corrosion loss; a negative ratio is clamped to 0.
                        Dim Anew = (mD ^ 2 - (H.Dp - H.Tp + HRES.TlossSteel(MyN)) ^ 2)
                        Dim Aold = (H.Dp ^ 2 - (H.Dp - H.Tp) ^ 2)
                        Kaxial = H.A * System.Math.Max(Anew / Aold, 0)
                    End If
                    If OptIncludeAeff = True Then Kaxial *= System.Math.Max(HA.Settlement_Aeffect / 100, 0.001)

                End If

                ' Converts area times modulus over length into stiffness with the project's force
                ' and length conversion factors. Example: A = 2, E = 29000, L = 100 and both
                ' factors 1 give 580.
                Kaxial = Kaxial * H.E * MyI.ConvFY / (L * MyI.ConvLD)
            End If

            Return Kaxial

        End Function

        ''' <summary>
        ''' Stiffness of a non-helical section from its tabulated area and modulus; the corrosion,
        ''' effective-area and position arguments are not used.
        ''' </summary>
        Public Function Kaxial_ShaftNH(ByRef MyN As Integer, ByRef L As Double,
                                     sectionId As Integer, ByRef HA As Helical_Analysis_Settings, ByRef MyI As ProjectInformation,
                                     ByRef OptIncludeCorrosion As Boolean, ByRef OptIncludeAeff As Boolean, ByRef Lpos As Double) As Double

            Dim Kaxial As Double = NonHelicalSections(sectionId).getA(False)

            If L <= 0 Then
                Kaxial = 0
            Else
                Kaxial = Kaxial * NonHelicalSections(sectionId).getE() * MyI.ConvFY / (L * MyI.ConvLD)
            End If

            Return Kaxial

        End Function

        ''' <summary>
        ''' Spring displacement F / k; a zero or negative stiffness returns 0 instead of dividing.
        ''' </summary>
        Public Function DX_Spring(ByRef F As Double, ByRef k As Double) As Double
            If k > 0 Then
                DX_Spring = F / k
            Else
                DX_Spring = 0
            End If
        End Function

    End Class
End Module

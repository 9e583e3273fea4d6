' Runs a slope stability analysis for one design section and stores per-nail and per-reinforcement
' working arrays as fields of SlidingSurface. AnalyzeSlopeStability clears temporary surfaces,
' resolves the driving side, sets out-of-plane limits and ground arrays, and calls
' InitializeDesignSectionAndSlidingMass. It then dispatches to exactly one search routine:
' automatic multi-surface, a single automatic algorithm chosen by
' AnalyzeSlopeAutoMethodFromSelection, a user surface, a wedge, or the default circular search.
' Initialization must come before dispatch because it sizes or clears the arrays and computes nail
' plate bearing strengths. Once a result is flagged as calculated, the routine derives the
' suggested minimum FS, nail stress checks, slice base stresses, interslice locations and facing
' checks.
Option Strict Off
Option Explicit On
Imports HelixPile.MOD_DeepCalculator
Imports HelixPile.ModBoreSeismicLoad
Imports HelixPile.MOD_SoilReinforcement
Imports System.Numerics
Partial Module MOD_SlopeStabl

    Partial Public Class SlidingSurface
        ''' <summary>
        ''' The out-of-plane bounds are copied into the y3Dmin and y3Dmax locals right after
        ''' SetOutOfPlane3Dlimits. Every search routine receives those copies.
        ''' </summary>
        Public YlimMIN As Double
        Public YlimMax As Double
        Public FSrot As Double
        Public SoilNailMassLine As ModBorings.SurfaceLine

        ''' <summary>
        ''' Each nail array holds one entry per DS.SoilNails item, in the same index order. All of
        ''' them are set to Nothing when the section has no nails.
        ''' </summary>
        Public NailForces() As Double
        Public NailForcesMOB() As Double

        Public NailXint() As Double
        Public NailZint() As Double
        Public NailIint() As Double

        Public NailT() As Double
        ''' <summary>
        ''' Has five rows (0 to 4) for each nail column.
        ''' </summary>
        Public NailTC(,) As Double


        ''' <summary>
        ''' Each array holds one entry per DS.SoilReinforcements item. They are set to Nothing when
        ''' the section has no reinforcements.
        ''' </summary>
        Public SoilRForces() As Double
        Public SoilRXint() As Double
        Public SoilRZint() As Double
        Public SoilRIint() As Double

        Public Sub AnalyzeSlopeStability(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByVal DR_Side As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SL As SlopeSearch, ByRef Windex As Integer, ByRef SLP(,) As SlopePoint, ByRef SF As SlidingSurface, ByRef TXT_Up As TextBox, ByRef UserSoilCase1 As Integer, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef MyFRM As FormMainNew, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep)

            If MyFRM IsNot Nothing Then
                MyFRM.ClearTemporarySurfaceList()
            End If
            Update_TXTbox(TXT_Up, "Slope stability analysis, reset calculation message" & vbCrLf)

            ' A start surface that is missing, has no point array, or has an empty array (upper
            ' bound -1) switches the start-surface option off. This stops the search from reading
            ' a surface that has no points.
            If DS.Staging(0).S(MyN).SlopeAutoSearchStart Is Nothing Then
                DS.Staging(0).S(MyN).UseSlopeAutoSearchStartSurface = False
            ElseIf DS.Staging(0).S(MyN).SlopeAutoSearchStart.PT Is Nothing Then
                DS.Staging(0).S(MyN).UseSlopeAutoSearchStartSurface = False
            ElseIf DS.Staging(0).S(MyN).SlopeAutoSearchStart.PT.GetUpperBound(0) < 0 Then
                DS.Staging(0).S(MyN).UseSlopeAutoSearchStartSurface = False
            End If

            '--------determine driving side
            If DR_Side = 0 Then
                DR_Side = -1
                If DS.UseRightWall = False Then
                    If DS.Staging(0).S(MyN).SurfaceL(0).Y < DS.Staging(0).S(MyN).SurfaceR(DS.Staging(0).S(MyN).SurfaceR.GetUpperBound(0)).Y Then
                        DR_Side = 1
                    Else
                        DR_Side = DrivingSide(MyN, DS.Staging(0).Wres, DS.Staging(0).S(MyN), DS.Staging(0).S(MyN), DS.Water(0, 0), MyB, DS.ProjectInfo.UnitSystem, MySoils, tempUserCode, DS, 0, False, DS.Staging(Windex).MyWall, P3)
                    End If
                ElseIf DS.Staging(0).S(MyN).SurfaceL(0).Y < DS.Staging(1).S(MyN).SurfaceR(DS.Staging(1).S(MyN).SurfaceR.GetUpperBound(0)).Y Then
                    DR_Side = 1
                End If
            End If
            ' Modes -1 and 1 force the side regardless of the value found above. Mode 2 and any
            ' other value keep that value.
            Select Case SL.DrivingSideMode
                Case -1 : DR_Side = -1
                Case 1 : DR_Side = 1
                Case 2 '---automatic
            End Select

            SetOutOfPlane3Dlimits(MyN, DS.Staging(Windex).MyWall, DS, SL, P3)

            Dim Xground() As Double
            Dim Zground() As Double
            Dim y3Dmin As Double = YlimMIN
            Dim y3Dmax As Double = YlimMax

            ' The ground arrays are built once and passed ByRef to every search routine.
            SetGroundSurfaceArray(MyN, DS, Xground, Zground, True)
            ' True requests support element shear profiles during setup.
            InitializeDesignSectionAndSlidingMass(MyN, DS, MySoils, MyB, tempUserCode, UseCustomLineMode, UseSlopeCodeB, SL, P3, MyScratch, True)

            ' Precedence is automatic search first, then user surface, then block analysis, and
            ' finally the circular search as the fallback.
            If SL.AUTO_Use Then '--------!automatic search procedure is used - in this case the driving side will be inmaterial
                If SL.AUTO_MultiSurface Then
                    If SL.AUTO_MultiThread Then
                        AnalyzeSlopeStabilityAutomaticIterationMultipleSearchWithTreading(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex, SLP, SF, TXT_Up, UserSoilCase1, UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, MyFRM, MyScratch, OptRecordScratch, P3)
                    Else
                        AnalyzeSlopeStabilityAutomaticIterationMultipleSearch(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex, SLP, SF, TXT_Up, UserSoilCase1, UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, MyFRM, MyScratch, OptRecordScratch, P3)
                    End If
                Else
                    AnalyzeSlopeAutoMethodFromSelection(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex, SLP, SF, TXT_Up, UserSoilCase1, UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, MyFRM, MyScratch, OptRecordScratch, P3, SL.AutoSearchAlgorithm)
                End If
            ElseIf SL.UseUserSurface Then '--------!case when user defined slip surface is used
                AnalyzeSlopeStabilityUserSurfaceIteration(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex, SLP, SF, TXT_Up, UserSoilCase1, UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, MyScratch, OptRecordScratch, P3)
            ElseIf SL.UseBlockAnalysis Then
                ' Block analysis always turns on both passive and active contributions before the
                ' wedge search.
                SL.IncludePas = True
                SL.IncludeAct = True
                AnalyzeSlopeStabilityWedgeIteration(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex, SLP, SF, TXT_Up, UserSoilCase1, UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, MyScratch, OptRecordScratch, P3)
            Else
                AnalyzeSlopeStabilityCircularIteration(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex, SLP, SF, TXT_Up, UserSoilCase1, UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, MyScratch, OptRecordScratch, P3)
            End If

            '------Determine the minimum suggested factor of safety for a given driving side
            If DS.Staging(0).S(MyN).SlopeStabIsCalculated Then
                Dim MesTXT As String
                ' The message text returned through MesTXT is not used afterward.
                DS.Staging(0).S(MyN).FSslopeMinSuggested = Return_MinSuggestedFS(DS, SL, tempUserCode, UserSoilCase1, MyN, MesTXT, " ")

                '---------calculate stresses in nails---------------------------
                GenerateNailStressChecks(DS.SoilNails, MyN, DS, tempUserCode, UseSlopeCodeB, UserSoilCase1, SL, MyScratch)


                ' Base stresses use the slices and the rotational FS currently stored in SF.
                GenerateSliceBaseStresses(SF.Slices, SF.FSrot)
                '-----Generate Intersclie locations-----
                If SL.Type = 1 Or SL.Type = 3 Then
                    GenerateIntersliceLocations(SF.Slices, DR_Side)
                End If


                ' This first facing pass uses False; any exception, including one from an empty
                ' facing list, is swallowed.
                Try
                    If DS.SoilNailFacings IsNot Nothing Then
                        DS.SoilNailFacings(0).CalculateStressChecksEtcAllFacigns(DS, MyN, tempUserCode, UseSlopeCodeB, SF, SL, UserSoilCase1, False, MyScratch,
                                                                                 P3)
                    End If
                Catch ex As Exception
                End Try

                ' With no nails the method exits before redistribution. Otherwise nail forces are
                ' spread along the nails first, and then the facings are rechecked with True. A
                ' missing facing list throws, and that exception is swallowed here.
                Try 'will crash if there are no nails
                    If DS.SoilNails.Count = 0 Then
                        Exit Sub
                    End If
                    DS.SoilNails(0).DistributeNailForcesAlongAllNails(MyN, DS) 'nail forces based on slope method (not AASHTO)
                    DS.SoilNailFacings(0).CalculateStressChecksEtcAllFacigns(DS, MyN, tempUserCode, UseSlopeCodeB, SF, SL, UserSoilCase1, True, MyScratch,
                                                                             P3)
                Catch ex As Exception

                End Try

            End If
        End Sub

        ''' <summary>
        ''' Selects the automatic algorithm by index 0 to 4. Any other index runs nothing, so SF and
        ''' the section keep their prior state.
        ''' </summary>
        Public Sub AnalyzeSlopeAutoMethodFromSelection(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef DR_Side As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SL As SlopeSearch, ByRef Windex As Integer, ByRef SLP(,) As SlopePoint, ByRef SF As SlidingSurface, ByRef TXT_Up As TextBox, ByRef UserSoilCase1 As Integer, ByRef UseCustomLineMode As Boolean, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef MyFRM As FormMainNew, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep, ByRef MyAutoAlgorithm As Integer)


            Select Case MyAutoAlgorithm
                Case = 0 : AnalyzeSlopeStabilityAutomaticIteration(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex, SLP, SF, TXT_Up, UserSoilCase1, UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, MyFRM, MyScratch, OptRecordScratch, P3)
                Case = 1 : AnalyzeSlopeStabilityGeneticEvolution(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex, SLP, SF, TXT_Up, UserSoilCase1, UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, MyFRM, MyScratch, OptRecordScratch, P3)
                Case = 2 : AnalyzeSlopeStabilityCuckooSearch(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex, SLP, SF, TXT_Up, UserSoilCase1, UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, MyFRM, MyScratch, OptRecordScratch, P3)
                Case = 3 : AnalyzeSlopeStabilitySimulatedAnnealing(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex, SLP, SF, TXT_Up, UserSoilCase1, UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, MyFRM, MyScratch, OptRecordScratch, P3)
                Case = 4 : AnalyzeSlopeStabilityPSO_Enhanced(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex, SLP, SF, TXT_Up, UserSoilCase1, UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, MyFRM, MyScratch, OptRecordScratch, P3)
                Case Else
            End Select
        End Sub

        ''' <summary>
        ''' Prepares the section before any search. It moves the search center for the lowest
        ''' support, sets ultimate skin values for nails and reinforcements, builds the nail mass
        ''' line, optionally builds support shear profiles, and sizes the per-element arrays.
        ''' </summary>
        Public Sub InitializeDesignSectionAndSlidingMass(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MySoils As List(Of Soil), ByRef MyB As Boring, ByRef tempUserCode As General_SoilCode, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef SL As SlopeSearch, ByRef P3 As Project3D_Deep, ByRef MyScratch As ScratchWriter, ByVal OptPerformPileShearProfs As Boolean)
            Dim NumN As Integer
            ' SL.Xc and SL.Yc are passed so the search center can be adjusted before any surface
            ' is generated.
            DS.AdjustSlopeSearchCenterForLowestSupport(SL, MyN, SL.Xc, SL.Yc)

            '------set up soil nail mases -----
            SoilNails_SetUltSkin(DS, MyN, tempUserCode, MySoils, MyB, UseCustomLineMode, UseSlopeCodeB, P3)
            '------define the basic soil nail mass line geometry
            Try
                ' A new line is created on each call. If generation throws, the error is swallowed
                ' and the field keeps whatever was built.
                SoilNailMassLine = New ModBorings.SurfaceLine
                GenerateSoilNailMassLine(SoilNailMassLine, DS.SoilNails, MyN)
            Catch Ex As Exception
            End Try

            '------Set up soil reinforcement masses"----
            SoilReinf_SetUltSkin(DS, MyN, tempUserCode, MySoils, MyB, UseCustomLineMode, UseSlopeCodeB, P3)

            '-------- Set up and analyze soil suport elements, the  (piles, soil nails, tieback anchors):
            If OptPerformPileShearProfs = True Then
                ' DR_Side is not a parameter of this method, so it resolves to a name outside it,
                ' not to the caller's argument.
                SetSupportElementShearProfiles(DS, MyN, DR_Side, MySoils, MyB, P3)
            End If

            '-----Set up Soil Nail (re-enforcement) masses -----
            NumN = -1
            If DS.SoilNails.Count > 0 Then
                NumN = DS.SoilNails.Count - 1
            End If
            If NumN >= 0 Then
                ReDim NailForces(NumN)
                ReDim NailForcesMOB(NumN)
                ReDim NailT(NumN)
                ' Rows 0 to 4 by nail index, so three nails give a 5-by-3 array.
                ReDim NailTC(4, NumN)
                ReDim NailXint(NumN)
                ReDim NailZint(NumN)
                ReDim NailIint(NumN)
                '-----calculate all of the bearing stresses for all of the nails----
                For I As Integer = 0 To NumN
                    ' Plate bearing strengths are computed for every nail before any surface is
                    ' evaluated.
                    DS.SoilNails(I).CalculatePlateBearingStrengths(MyN, DS, MySoils, tempUserCode, MyB, UseSlopeCodeB, MyScratch, P3)
                Next
            Else
                ' Setting the arrays to Nothing is how later code can tell that no nails exist.
                Try
                    NailForcesMOB = Nothing
                    NailForces = Nothing
                    NailIint = Nothing
                    NailXint = Nothing
                    NailZint = Nothing
                    NailT = Nothing
                    NailTC = Nothing
                Catch ex As Exception
                End Try
            End If

            '-----Set up Soil Reinforcement  (re-enforcement) masses -----
            NumN = DS.SoilReinforcements.Count - 1
            If NumN >= 0 Then
                ReDim SoilRForces(NumN)
                ReDim SoilRXint(NumN)
                ReDim SoilRZint(NumN)
                ReDim SoilRIint(NumN)
            Else
                Try
                    SoilRForces = Nothing
                    SoilRXint = Nothing
                    SoilRZint = Nothing
                    SoilRIint = Nothing
                Catch ex As Exception
                End Try
            End If

        End Sub

    End Class

End Module

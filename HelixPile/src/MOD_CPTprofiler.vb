' Turns CPT logs into layered soil profiles, soils and borings. SetFromCPTlog fills the shared CP
' list with one entry per classified sample. Runs of samples with the same soil type become
' CPTprofiler profiles with averaged properties; thin profiles are then merged or dropped, and
' clay profiles are split where the smoothed Su drifts. SetCPSoilProfiles and
' SetSoilTypesAndBoring both run this pipeline on the instance's CP, so SetFromCPTlog must come
' first. For several CPTs, SetSoilsAndBoringsMultCPTS matches profiles across logs, builds one
' thickness-weighted soil per matched group, appends soils and one boring per CPT, and links each
' CPT to a design section.
Imports HelixPile.MODsoils
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_Statistics
Imports System.Text

Module MOD_CPTprofiler


    ''' <summary>
    ''' Holds one profile: a run of CPT samples (CP), its depth span and its averaged soil. The same
    ''' class also acts as the builder that turns a whole log held in CP into a list of such
    ''' profiles.
    ''' </summary>
    Public Class CPTprofiler
        'from CPT
        Public CP As New System.Collections.Generic.List(Of CPTsoilProf)
        ''' <summary>
        ''' The span is read from the first and last samples by SetFromCPTlog and ResetDepths, or
        ''' set directly when profiles are built or merged.
        ''' </summary>
        Public StartDepth As Double
        Public EndDepth As Double
        ''' <summary>
        ''' Filled by SetAverageSoilProperties, or by MergeCPTprofilers when a merge recomputes
        ''' averages; profile matching compares these values.
        ''' </summary>
        Public AverageSL As New MODsoils.Soil(False)

        'settings
        Public RANGE_PERCENT As Double = 20.0#
        ''' <summary>
        ''' Given in percent. SetCPSoilProfiles divides it by 100 to get the relative Su band used
        ''' for clay splitting, so 25 gives 0.25, which is a tolerance of 20 around a smoothed Su of
        ''' 80.
        ''' </summary>
        Public Su_Difference As Double = 25.0# 'round value
        Public FR_Difference As Double = 2.0#

        Public EliminateExtremeHighSuValues As Boolean

        ''' <summary>
        ''' When positive, replaces the default minimum profile thickness of 1, or 0.25 when
        ''' UnitSystem is above 1.
        ''' </summary>
        Public HlayerMax As Double   'm
        ''' <summary>
        ''' When positive, replaces the default minimum split-piece thickness, which is twice the
        ''' minimum profile thickness.
        ''' </summary>
        Public HsameLayer As Double      'm, max layer for the same soil in clays

        ''' <summary>
        ''' Builds profiles for every CPT and groups matching profiles across CPTs into shared
        ''' soils. It appends those soils to SL, appends one boring per CPT to B, and either updates
        ''' the design section tied to each CPT or adds a new one. Any failure while profiling a CPT
        ''' returns before SL, B or DS are changed.
        ''' </summary>
        Public Sub SetSoilsAndBoringsMultCPTS(ByRef c As List(Of MOD_ImportCPT.CPTlog), ByRef SL As List(Of MODsoils.Soil), ByRef B As List(Of MOD_BoringClass.Boring),
                                    MATCH_TOL_SU As Double, ByRef MATCH_TOL_DEG As Double, ByRef MATCH_TOL_GAMMA As Double,
                                    ByRef DS() As MOD_DesignSection.DesignSection, ByRef P3 As Project3D_Deep)
            'local variables
            Dim myI As Integer = c.Count - 1
            ' One entry per CPT log, index-aligned with c, so CPT_Index values in match groups
            ' also index c and CPT_Borings.
            Dim CP_List(myI) As CPTprofilerList
            ' The water unit weight comes from the first design section, which must therefore
            ' exist. It sets the Su floor used when clay profiles are split.
            Dim Gammawater As Double = DS(0).Water.g

            'get CPT soil profiles
            For i = 0 To myI
                ' SetCPSoilProfiles returns Nothing when a log gives no profiles. ResetMatched
                ' then fails on the empty list, and the handler ends the whole procedure.
                Try
                    CP_List(i) = New CPTprofilerList
                    ' Each call clears and refills this instance's CP, so the instance only serves
                    ' as a scratch builder here. The returned profiles are separate objects that
                    ' keep their own samples.
                    CP_List(i).c = SetCPSoilProfiles(c(i).z, c(i), Gammawater, P3.GeneralInfo)
                    CP_List(i).ResetMatched()
                Catch ex As Exception
                    Exit Sub
                End Try
            Next
            'ok first match the profile statistically

            'set up the array of borings
            Dim CPT_Borings(myI) As Boring
            ' Each CPT boring starts with one layer at the ground elevation of the log. Its total
            ' depth is the end depth of the last sample.
            For z = 0 To myI
                CPT_Borings(z) = New Boring(False, False)
                CPT_Borings(z).MyLayers.Clear()
                CPT_Borings(z).Name = c(z).Name
                CPT_Borings(z).MyLayers.Add(New SoilLayer With {.EL = c(z).z})
                CPT_Borings(z).Z = c(z).z
                CPT_Borings(z).TotalDepth = c(z).Samples(c(z).Samples.GetUpperBound(0)).EndDepth
            Next

            ' These are the tolerance fractions for ProfileMatches, taken relative to the first
            ' profile of a group. The first one is passed as the unit-weight tolerance, so gt 18
            ' allows 0.45. Su allows 10% and E allows 125%, and the negative angle tolerance turns
            ' the friction-angle check off.
            Dim MATCH_ELEVATION_P As Double = 0.025
            Dim MATCH_E_P As Double = 1.25
            Dim MATCH_SU_P As Double = 0.1
            Dim MATCH_DEG As Double = -1 'not used in clays

            Dim MatchedLayers As New List(Of CPTmatchLayer)
            'start with the first one, set unmatched profiles while not match found
            For i = 0 To CP_List.GetUpperBound(0) - 1
                For j = 0 To CP_List(i).c.Count - 1
                    If CP_List(i).IsMatched(j) = False Then
                        Dim match As New CPTmatchLayer
                        match.v.Add(New CPT_profile_Index With {.CPT_Index = i, .ProfileIndex = j})
                        CP_List(i).IsMatched(j) = True
                        For k = i + 1 To CP_List.GetUpperBound(0)
                            For l = 0 To CP_List(k).c.Count - 1
                                If CP_List(k).IsMatched(l) = False Then
                                     If ProfileMatches(CP_List(i).c(j), CP_List(k).c(l),
                                                 MATCH_ELEVATION_P, MATCH_SU_P, MATCH_E_P, MATCH_DEG) = True Then
                                        match.v.Add(New CPT_profile_Index With {.CPT_Index = k, .ProfileIndex = l})
                                        CP_List(k).IsMatched(l) = True
                                    End If
                                End If
                            Next
                        Next
                        MatchedLayers.Add(match)
                    End If

                Next
            Next
            'add all unmached so far
            If CP_List.GetUpperBound(0) >= 0 Then
                Dim ll = CP_List.GetUpperBound(0)
                For l = 0 To CP_List(ll).c.Count - 1
                    If CP_List(ll).IsMatched(l) = False Then
                        Dim match As New CPTmatchLayer
                        match.v.Add(New CPT_profile_Index With {.CPT_Index = ll, .ProfileIndex = l})
                        CP_List(ll).IsMatched(l) = True
                        MatchedLayers.Add(match)
                    End If
                Next
            End If
            'get number of soils
            Dim sl_Temp As New System.Collections.Generic.List(Of MODsoils.Soil)
            ' Soil indices continue from the current end of SL, so M.soilType becomes the index
            ' the group's soil takes once the loop below appends sl_Temp in the same order.
            myI = SL.Count - 1
            For Each M In MatchedLayers
                If M.v.Count > 0 Then
                    Dim SoilToCompare As New Soil(False)
                    myI += 1
                    M.soilType = myI
                    ' For a multi-member group, Soil2 builds up the sums of each property times
                    ' profile thickness, and SynthesizeSoil divides by the total thickness. Su 40
                    ' over 2 m plus Su 60 over 3 m gives (80 + 180) / 5 = 52. Fields that are not
                    ' averaged come from the seed profile.
                    If M.v.Count > 1 Then
                        'find the average of all CPT average soil profiles that contribute to the layer
                        Dim Soil1 As New Soil(False)
                        Soil1 = CP_List(M.v(0).CPT_Index).c(M.v(0).ProfileIndex).AverageSL
                        Dim Soil2 As New Soil(False)
                        Dim tAll As Double = 0
                        Dim t1 As Double = CP_List(M.v(0).CPT_Index).c(M.v(0).ProfileIndex).Thickness
                        IntegrateSoilxThickness(Soil2, Soil1, t1)
                        tAll += CP_List(M.v(0).CPT_Index).c(M.v(0).ProfileIndex).Thickness
                        For ii = 1 To M.v.Count - 1
                            Dim t2 As Double = CP_List(M.v(ii).CPT_Index).c(M.v(ii).ProfileIndex).Thickness
                            IntegrateSoilxThickness(Soil2, CP_List(M.v(ii).CPT_Index).c(M.v(ii).ProfileIndex).AverageSL, t2)
                            tAll += t2
                        Next
                        SoilToCompare = SynthesizeSoil(Soil1, Soil2, tAll)
                    Else
                        ' A single-member group keeps its profile's averaged soil as a copy.
                        CP_List(M.v(0).CPT_Index).c(M.v(0).ProfileIndex).AverageSL.CopyTo(SoilToCompare, False, False)
                    End If
                    sl_Temp.Add(SoilToCompare)
                End If
            Next

            ' With no groups, SL, B and DS are left untouched.
            If sl_Temp.Count = 0 Then Exit Sub
            For i = 0 To sl_Temp.Count - 1
                ' The name prefix follows soil type: 1 gives C, 3 gives G, 2 gives M, and any
                ' other type gives S. The number is the soil's index in SL, so if SL already held
                ' three soils, a first new clay soil becomes C3. The color follows the soil's
                ' position in this new batch.
                SL.Add(New MODsoils.Soil(False))
                Dim j As Integer = SL.Count - 1
                sl_Temp(i).Name = "S" & j
                Select Case sl_Temp(i).SoilType
                    Case 1
                        sl_Temp(i).Name = "C" & j
                    Case 3
                        sl_Temp(i).Name = "G" & j
                    Case 2
                        sl_Temp(i).Name = "M" & j
                End Select
                sl_Temp(i).Color = MODgraphs.GetAdjustedSystemColor(i)
                sl_Temp(i).Description = " "
                sl_Temp(i).CopyTo(SL(j), False, False)
            Next
            ' Every member profile gets a layer in its own CPT's boring. The layer sits at ground
            ' elevation minus the profile's start depth and points to the shared soil. Ko =
            ' KoNC·OCR^nOCR, so KoNC 0.5, OCR 4 and nOCR 0.5 give 1.0.
            For Each M In MatchedLayers
                For Each rr In M.v
                    Dim myLayer As New SoilLayer
                    myLayer.LayerIndx = M.soilType
                    myLayer.OCR = SL(M.soilType).OCR
                    myLayer.Ko = SL(M.soilType).KoNC * myLayer.OCR ^ SL(M.soilType).nOCR
                    myLayer.EL = CPT_Borings(rr.CPT_Index).Z - CP_List(rr.CPT_Index).c(rr.ProfileIndex).StartDepth
                    CPT_Borings(rr.CPT_Index).MyLayers.Add(myLayer)
                Next
            Next
            ' Layers were added group by group, not by depth, so each boring has to be reordered.
            For Each CPT_B In CPT_Borings
                CPT_B.SortLayersBasedOnElevation()
            Next
            'add all cpts to B
            Dim myI_B As Integer = B.Count - 1
            B.AddRange(CPT_Borings)

            'add CPT design sections if none are found to match the CPT
            For i = 0 To c.Count - 1
                Dim n = DS.GetUpperBound(0)
                Dim Found As Boolean = False
                For k = 0 To n
                    If DS(k).CPTindex = i Then
                        DS(k).BoringIndex = myI_B + 1 + i
                        DS(k).CPTindex = i
                        DS(k).Stages(0).Water.Z = c(i).z - c(i).WaterDepth
                        DS(k).Stages(0).Water.Zexc = DS(k).Stages(0).Water.Z
                        Found = True
                        Exit For
                    End If
                Next
                ' When no section refers to this CPT, ADD_DesignSection adds one, which is then
                ' read from the last slot of DS. It gets the same boring link, water level, a
                ' level surface at the CPT ground elevation and the CPT's name.
                If Found = False Then
                    ADD_DesignSection(DS, False)
                    Dim DD = DS(DS.GetUpperBound(0))
                    DD.BoringIndex = myI_B + 1 + i
                    DD.CPTindex = i
                    DD.Stages(0).Water.Z = c(i).z - c(i).WaterDepth
                    DD.Stages(0).Water.Zexc = DD.Stages(0).Water.Z
                    DD.SetLevelSurface(c(i).z, -1, 0, DD.GetNumberOfStages())
                    DD.Name = c(i).Name
                End If
            Next
        End Sub
        ''' <summary>
        ''' The profiles must have the same soil type. Then gt, Su for clays or FR for other soils,
        ''' and E must each pass VAL_IsWithinTolerance, and any tolerance at or below zero skips its
        ''' check. Gamma, Su and E tolerances are fractions of C1's value, while FR uses an absolute
        ''' number of degrees. Because of this, C1 is the reference and swapping the arguments can
        ''' change the result.
        ''' </summary>
        Public Shared Function ProfileMatches(ByRef C1 As CPTprofiler, ByRef C2 As CPTprofiler,
                                      ByRef MATCH_GAMMA_P As Double, ByRef MATCH_SU_P As Double,
                                      ByRef MATCH_E_P As Double, ByRef MATCH_DEG As Double) As Boolean
            Dim match As Boolean = True
            If C1.AverageSL.SoilType <> C2.AverageSL.SoilType Then
                Return False
            End If
            If MATCH_GAMMA_P > 0 Then
                If VAL_IsWithinTolerance(C2.AverageSL.gt, C1.AverageSL.gt, C1.AverageSL.gt * MATCH_GAMMA_P) = False Then
                    Return False
                End If
            End If

            ' Clays (type 1) are compared on Su; every other type is compared on friction angle.
            If C1.AverageSL.SoilType = 1 Then
                'match Su for clays
                If MATCH_SU_P > 0 Then
                    If VAL_IsWithinTolerance(C2.AverageSL.Su, C1.AverageSL.Su, C1.AverageSL.Su * MATCH_SU_P) = False Then
                        Return False
                    End If
                End If
            Else
                If MATCH_DEG > 0 Then
                    If VAL_IsWithinTolerance(C2.AverageSL.FR, C1.AverageSL.FR, MATCH_DEG) = False Then
                        Return False
                    End If
                End If
            End If
            If MATCH_E_P > 0 Then
                If VAL_IsWithinTolerance(C2.AverageSL.E, C1.AverageSL.E, C1.AverageSL.E * MATCH_E_P) = False Then
                    Return False
                End If
            End If
            Return match
        End Function
        ''' <summary>
        ''' Runs the profiling pipeline on log C and returns the profiles, or Nothing when no
        ''' profile could be formed. Thin profiles are first merged into a thin enough profile
        ''' above, clays are then split by Su, and a final pass drops any thin profiles that are
        ''' left.
        ''' </summary>
        Public Function SetCPSoilProfiles(ByRef ELref As Double,
                                          ByRef C As MOD_ImportCPT.CPTlog, ByRef gwater As Double,
                                      ByRef MyI As MODprojectInfo.ProjectInformation) As List(Of CPTprofiler)
            SetFromCPTlog(C, MyI, False, True, True)
            Dim SLP As New System.Collections.Generic.List(Of CPTprofiler)
            'create all properly sized profiles
            SetSimilarSoilTypeLayers(SLP, MyI)
            If SLP.Count = 0 Then Return Nothing
            'merge profiles smaller than max layer thickness
            Dim Hmax As Double = 1
            ' The default minimum thickness is 1 when UnitSystem is 1 or less, and 0.25 otherwise;
            ' a positive HlayerMax replaces it.
            If MyI.UnitSystem > 1 Then
                Hmax = 0.25
            End If
            If HlayerMax > 0 Then
                Hmax = HlayerMax
            End If
            ' A thin profile is merged upward only when the profile above is at most three times
            ' the minimum thickness; otherwise it is just dropped.
            Dim HmaxAbove = Hmax * 3
            RemoveMergeOddLayers(SLP, Hmax, HmaxAbove, gwater, MyI)
            Dim HmaxSame_m = Hmax * 2
            If HsameLayer > 0 Then
                HmaxSame_m = HsameLayer
            End If
            ' The same variable is reused as the relative Su band for splitting, not as a
            ' thickness.
            HmaxAbove = Su_Difference / 100
            SplitCPTclayProfiles(SLP, HmaxAbove, HmaxSame_m, gwater, MyI)
            ' This pass only removes profiles that are still too thin, apart from the top one,
            ' without merging them.
            RemoveMergeOddLayers(SLP, Hmax)
            Return SLP
        End Function
        ''' <summary>
        ''' Turns the thickness-weighted sums in slSUM into averages by dividing by THICKTOTAL, on
        ''' top of a copy of slInit so the fields that are not averaged are kept. FRcv is then taken
        ''' from FRpeak as atan(tan φpeak / 1.5), so 36° gives about 25.8°. A VAR flag comes out
        ''' True when its summed value is non-zero.
        ''' </summary>
        Public Shared Function SynthesizeSoil(ByRef slInit As Soil, ByRef slSUM As Soil, ByRef THICKTOTAL As Double) As Soil
            Dim MysSL As New Soil(False)
            slInit.CopyTo(MysSL, False, False)
            MysSL.FR = slSUM.FR / THICKTOTAL
            MysSL.FRpeak = slSUM.FRpeak / THICKTOTAL
            MysSL.FRcv = slSUM.FRcv / THICKTOTAL
            MysSL.FRcv = System.Math.Atan(System.Math.Tan(MysSL.FRpeak * System.Math.PI / 180) / 1.5) * 180 / System.Math.PI

            MysSL.E = slSUM.E / THICKTOTAL
            MysSL.Su = slSUM.Su / THICKTOTAL
            MysSL.c = slSUM.c / THICKTOTAL
            MysSL.OCR = slSUM.OCR / THICKTOTAL
            MysSL.KoNC = slSUM.KoNC / THICKTOTAL
            MysSL.gt = slSUM.gt / THICKTOTAL
            MysSL.gd = slSUM.gd / THICKTOTAL
            MysSL.v = slSUM.v / THICKTOTAL
            MysSL.VAR_C = CBool(slSUM.VAR_C / THICKTOTAL)
            MysSL.VAR_Su = CBool(slSUM.VAR_Su / THICKTOTAL)
            MysSL.VAR_FR = CBool(slSUM.VAR_FR / THICKTOTAL)
            MysSL.VAR_E = CBool(slSUM.VAR_E / THICKTOTAL)
            MysSL.nOCR = slSUM.nOCR / THICKTOTAL
            ' The Rankine coefficients are recomputed from the averaged angles so they stay
            ' consistent with them.
            MysSL.KaCV = Rankine_Ka(MysSL.FRcv)
            MysSL.KaP = Rankine_Ka(MysSL.FRpeak)
            MysSL.KpCV = Rankine_Kp(MysSL.FRcv)
            MysSL.KpP = Rankine_Kp(MysSL.FRpeak)
            Return MysSL
        End Function
        ''' <summary>
        ''' Adds thick times each property of sl to MySL, so after several calls MySL holds
        ''' thickness-weighted sums for SynthesizeSoil.
        ''' </summary>
        Public Shared Sub IntegrateSoilxThickness(ByRef MySL As Soil, ByRef sl As Soil, ByRef thick As Double)

            MySL.FR += sl.FR * thick
            MySL.FRpeak += sl.FRpeak * thick
            MySL.FRcv += sl.FRcv * thick
            MySL.FRcv = System.Math.Atan(System.Math.Tan(MySL.FRpeak * System.Math.PI / 180) / 1.5) * 180 / System.Math.PI

            MySL.E += sl.E * thick
            MySL.Su += sl.Su * thick
            MySL.c += sl.c * thick
            MySL.OCR += sl.OCR * thick
            MySL.KoNC += sl.KoNC * thick
            MySL.gt += sl.gt * thick
            MySL.gd += sl.gd * thick
            MySL.v += sl.v * thick
            ' True converts to 1 and False to 0 here, and a non-zero sum converts back to True.
            ' For a positive thickness, each VAR flag becomes True if either MySL or sl had it
            ' set.
            MySL.VAR_C = CBool(-CInt(CBool(MySL.VAR_C)) _
                               + -CInt(CBool(sl.VAR_C)) * thick)
            MySL.VAR_Su = CBool(-CInt(CBool(MySL.VAR_Su)) _
                               + -CInt(CBool(sl.VAR_Su)) * thick)
            MySL.VAR_FR = CBool(-CInt(CBool(MySL.VAR_FR)) _
                               + -CInt(CBool(sl.VAR_FR)) * thick)
            MySL.VAR_E = CBool(-CInt(CBool(MySL.VAR_E)) _
                               + -CInt(CBool(sl.VAR_E)) * thick)
            MySL.nOCR += sl.nOCR * thick
            MySL.KaCV = Rankine_Ka(MySL.FRcv)
            MySL.KaP = Rankine_Ka(MySL.FRpeak)
            MySL.KpCV = Rankine_Kp(MySL.FRcv)
            MySL.KpP = Rankine_Kp(MySL.FRpeak)
        End Sub

        'end averages

        'general functions
        Public Shared Function LimitOCRvalue(ByRef SL As Soil) As Double
            ' Clays get a fixed cap of 8; other soils get the Rankine passive coefficient of their
            ' friction angle.
            Dim MAX_OCR As Double = 8
            If SL.SoilType = 1 Then
                Return MAX_OCR
            Else
                Return Rankine_Kp(SL.FR)
            End If
        End Function
        Public Function Thickness() As Double
            ' The absolute value makes the result independent of the order of the two depths.
            Return System.Math.Abs(EndDepth - StartDepth)
        End Function
        ''' <summary>
        ''' Single-CPT version of the pipeline. It appends one new soil to SL for each profile, with
        ''' no matching against other soils, and rebuilds MyB with one layer per profile at ELref
        ''' minus the profile's start depth. When SetFromNormalDist is set, each soil is first moved
        ''' to the RANGE_PERCENT point of its distribution.
        ''' </summary>
        Public Sub SetSoilTypesAndBoring(ByRef ELref As Double, ByRef SL As System.Collections.Generic.List(Of MODsoils.Soil),
                                      ByRef C As MOD_ImportCPT.CPTlog,
                                      ByRef MyB As Boring, ByRef gwater As Double,
                                      ByRef MyI As MODprojectInfo.ProjectInformation,
                                      Optional ByVal ResetSoils As Boolean = False,
                                      Optional ByVal SetFromNormalDist As Boolean = False)
            SetFromCPTlog(C, MyI, False, True, True)
            Dim SLP As New System.Collections.Generic.List(Of CPTprofiler)
            'create all properly sized profiles
            SetSimilarSoilTypeLayers(SLP, MyI)
            If SLP.Count = 0 Then Exit Sub
            'merge profiles smaller than max layer thickness
            Dim Hmax As Double = 1
            If MyI.UnitSystem > 1 Then
                Hmax = 0.25
            End If
            If HlayerMax > 0 Then
                Hmax = HlayerMax
            End If
            Dim HmaxAbove = Hmax * 3
            RemoveMergeOddLayers(SLP, Hmax, HmaxAbove, gwater, MyI)
            Dim HmaxSame_m = Hmax * 2
            If HsameLayer > 0 Then
                HmaxSame_m = HsameLayer
            End If
            HmaxAbove = Su_Difference / 100
            SplitCPTclayProfiles(SLP, HmaxAbove, HmaxSame_m, gwater, MyI)
            'end main

            RemoveMergeOddLayers(SLP, Hmax) 'last call remove all odd layers that remained
            'create the boring
            MyB.MyLayers.Clear()
            ' The boring restarts with one default layer before the profile layers; sorting at the
            ' end puts all layers in elevation order.
            MyB.MyLayers.Add(New SoilLayer)
            If ResetSoils = True Then
                'remove the soils from the list
                MODsoils.Soil.RedimPreserve(SL, 0)
            End If
            For i = 0 To SLP.Count - 1
                Dim MyLayer As New SoilLayer
                Dim k As Integer = SL.Count - 1 'SL represents a distinct list of soils for all borings in the project
                SL.Add(New MODsoils.Soil(False))
                SLP(i).AverageSL.CopyTo(SL(k + 1), False, False)
                If SetFromNormalDist = True Then
                    SL(k + 1) = SetWithNormalStatRange(SL(k + 1), RANGE_PERCENT)
                End If
                'naming is critical, different each two adjacent layers ,for each boring
                SL(k + 1).Name += "-" & (k + 1)
                SL(k + 1).Color = ModMain.GetSystemColor(k + 1)
                ' The layer elevation is rounded to one decimal.
                MyLayer.EL = System.Math.Round(ELref - SLP(i).StartDepth, 1)
                MyLayer.LayerIndx = k + 1
                ' OCR is floored at 1 before Ko is computed, so an average OCR of 0.8 gives Ko
                ' equal to KoNC.
                MyLayer.OCR = System.Math.Max(SLP(i).AverageSL.OCR, 1)
                MyLayer.Ko = SLP(i).AverageSL.KoNC * MyLayer.OCR ^ SLP(i).AverageSL.nOCR
                MyB.MyLayers.Add(MyLayer)
            Next
            MyB.SortLayersBasedOnElevation()
            MyB.Z = ELref
        End Sub
        ''' <summary>
        ''' Clears CP and rebuilds it with one entry for each sample whose SBTn is positive, using
        ''' soil properties from the sample's AdjustSoilProp. A sample that throws during conversion
        ''' is skipped without notice. StartDepth and EndDepth are updated only when at least one
        ''' sample was kept.
        ''' </summary>
        Public Sub SetFromCPTlog(ByRef C As MOD_ImportCPT.CPTlog, ByRef MyI As MODprojectInfo.ProjectInformation,
                                 Optional ByVal IsRad As Boolean = False, Optional ByVal OptAdjustE As Boolean = True, Optional ByVal AdjustKoOCR As Boolean = True)
            CP.Clear()
            For i = 0 To C.Samples.GetUpperBound(0)
                If C.Samples(i).SBTn > 0 Then
                    Try
                        Dim myS As New CPTsoilProf
                        C.Samples(i).AdjustSoilProp(myS.SL, MyI, IsRad, OptAdjustE, AdjustKoOCR)
                        ' Clays (type 1) are set up as undrained, with Eu equal to E and cohesion
                        ' zero; other soils are drained.
                        If myS.SL.SoilType = 1 Then
                            myS.SL.IsUndrained = True
                            myS.SL.IsDrained = False
                            myS.SL.Coefh = 0
                            myS.SL.Coefv = 1
                            myS.SL.m = 1 'undrained m=1
                            myS.SL.Eu = myS.SL.E
                            myS.SL.c = 0
                        Else
                            myS.SL.Coefh = 1
                            myS.SL.Coefv = 0
                            myS.SL.m = 0.4
                        End If

                        ' Cohesion and Su are divided by the project's ConvC.
                        myS.SL.c *= 1 / MyI.ConvC ' ok so metric system has become kg, cm, degC
                        myS.SL.Su *= 1 / MyI.ConvC ' ok so metric system has become kg, cm, degC (not used for now)
                        myS.SL.Model = 1 'for most soil
                        myS.SL.SpringType = myS.SL.SpringType 'set this automatically in soil
                        myS.SL.rEur = 3
                        'reset Bond values
                        Dim MaxB As Integer = 1
                        Dim MaxT As Integer = 1
                        Dim dSB As Double = 1
                        Select Case myS.SL.SoilType
                            Case 1
                                MaxB = 3
                                MaxT = 2
                            Case 3
                                dSB = 1.45
                            Case 2
                                dSB = 0.7
                            Case Else

                        End Select
                        Dim myN60 = C.Samples(i).MeanN60
                        Dim myPLtemp = EstimatePLfromSPT(myN60, MyI.UnitSystem, MaxT)
                        myS.SL.Bond = dSB * Soil_EST_BondPL_Bustamante(myPLtemp, MyI.UnitSystem, MaxB)
                        myS.StartDepth = C.Samples(i).StartDepth
                        myS.EndDepth = C.Samples(i).EndDepth
                        'add raw data
                        myS.qc = C.Samples(i).MyData.qc
                        myS.fs = C.Samples(i).MyData.fs
                        myS.SL.qC = myS.qc
                        myS.SL.qS = myS.fs
                        CP.Add(myS)
                    Catch ex As Exception
                    End Try
                End If
            Next
            If CP.Count > 0 Then
                StartDepth = CP(0).StartDepth
                EndDepth = CP(CP.Count - 1).EndDepth
            End If
        End Sub
        ''' <summary>
        ''' Splits CP into runs of equal SoilType and makes one averaged profile for each run. Types
        ''' 1,1,0,0,0,1 give the runs 0–1, 2–4 and 5–5. If an exception occurs, the profiles already
        ''' built stay in SLP.
        ''' </summary>
        Public Sub SetSimilarSoilTypeLayers(ByRef SLP As System.Collections.Generic.List(Of CPTprofiler), ByRef MyI As MODprojectInfo.ProjectInformation)
            SLP.Clear()

            Dim i As Integer
            Try

                For i1 = i To CP.Count - 1
                    i = i1
                    Dim i2 As Integer = FindNextLastSimilarSLtype(i1)
                    Dim NewSL As New CPTprofiler
                    NewSL.StartDepth = CP(i1).StartDepth
                    NewSL.EndDepth = CP(i2).EndDepth
                    For j = i1 To i2
                        NewSL.CP.Add(CP(j))
                    Next
                    NewSL.AverageSL = NewSL.SetAverageSoilProperties(MyI)
                    SLP.Add(NewSL)
                    ' Setting the loop variable to the end of the run makes the next pass start
                    ' right after it.
                    i1 = i2
                Next
            Catch ex As Exception
            End Try


        End Sub
        ''' <summary>
        ''' Works from the bottom up and removes every profile no thicker than Hmax. The top profile
        ''' is never removed and at least one always remains. Neighbouring profiles keep their own
        ''' depths, so a removed interval is not taken over by another profile.
        ''' </summary>
        Public Sub RemoveMergeOddLayers(ByRef SLP As System.Collections.Generic.List(Of CPTprofiler), ByRef Hmax As Double)
            If SLP.Count > 1 Then
                For k = SLP.Count - 1 To 1 Step -1
                    If SLP(k).Thickness <= Hmax Then
                        If SLP.Count > 1 Then SLP.RemoveAt(k)
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Works from the bottom up. A profile no thicker than Hmax is merged into the profile
        ''' above when that one is no thicker than HmaxAbove, with its averages recomputed, and is
        ''' then removed either way. With Hmax 1 and HmaxAbove 3, a 0.5 m profile under a 2 m
        ''' profile makes a 2.5 m profile; under a 4 m profile it is simply dropped.
        ''' </summary>
        Public Sub RemoveMergeOddLayers(ByRef SLP As System.Collections.Generic.List(Of CPTprofiler),
                                     ByRef Hmax As Double, ByRef HmaxAbove As Double, ByRef gwater As Double, ByRef MyI As MODprojectInfo.ProjectInformation)
            If SLP.Count > 1 Then
                For k = SLP.Count - 1 To 1 Step -1
                    If SLP(k).Thickness <= Hmax Then
                        If SLP.Count > 1 Then
                            If k >= 1 Then
                                If SLP(k - 1).Thickness <= HmaxAbove Then
                                    SLP(k - 1) = MergeCPTprofilers(SLP(k - 1), SLP(k), gwater, MyI, True)
                                End If
                            End If
                            SLP.RemoveAt(k)
                        End If

                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Returns the last index of the run of equal SoilType that starts at i1, or the last index
        ''' of CP when the run reaches the end.
        ''' </summary>
        Public Function FindNextLastSimilarSLtype(ByRef i1 As Integer) As Integer
            'this function starts from the index i1 and will try to find the demarcation
            'when the soiltype changes
            Dim i2 As Integer = i1
            If i1 = CP.Count - 1 Then
                Return i1
            End If
            For i As Integer = i1 + 1 To CP.Count - 1
                If CP(i).SL.SoilType <> CP(i1).SL.SoilType Then
                    i2 = i - 1
                    Return i2
                End If
            Next
            i2 = CP.Count - 1
            Return i2
        End Function
        ''' <summary>
        ''' The shallower profile's samples come first. Then come the deeper profile's samples that
        ''' start at or below the end of the upper profile's last sample, so overlapping samples are
        ''' not repeated. The result spans from the upper start to the lower end. Rankine
        ''' coefficients are reset on every call; averages are recomputed only when ResetAverage is
        ''' set.
        ''' </summary>
        Public Function MergeCPTprofilers(ByRef SL1 As CPTprofiler, ByRef SL2 As CPTprofiler, ByRef gwater As Double, ByRef MyI As MODprojectInfo.ProjectInformation, Optional ByRef ResetAverage As Boolean = False) As CPTprofiler
            Dim SL As New CPTprofiler
            If SL1.StartDepth < SL2.StartDepth Then
                SL.CP.AddRange(SL1.CP)
                Dim x As Double = SL1.CP(SL1.CP.Count - 1).EndDepth
                For i = 0 To SL2.CP.Count - 1
                    ' Only samples of the second profile that start at or below the end of the
                    ' first profile's last sample are added.
                    If SL2.CP(i).StartDepth >= x Then
                        SL.CP.Add(SL2.CP(i))
                    End If
                Next
                SL.StartDepth = SL1.StartDepth
                SL.EndDepth = SL2.EndDepth
            Else
                SL.CP.AddRange(SL2.CP)
                Dim x As Double = SL2.CP(SL2.CP.Count - 1).EndDepth
                For i = 0 To SL1.CP.Count - 1
                    If SL1.CP(i).StartDepth >= x Then
                        SL.CP.Add(SL1.CP(i))
                    End If
                Next
                SL.StartDepth = SL2.StartDepth
                SL.EndDepth = SL1.EndDepth
            End If
            If ResetAverage = True Then
                SL.AverageSL = SL.SetAverageSoilProperties(MyI)
                ' When a clay takes part, cohesion and friction angle come from the clay blends
                ' below, and the soil type is taken from the other profile. When both are clay,
                ' the second block overwrites the first and the type stays clay.
                If SL1.AverageSL.SoilType = 1 Or SL2.AverageSL.SoilType = 1 Then
                    If SL1.AverageSL.SoilType = 1 Then
                        SL.AverageSL.c = AverageSLclayC(SL1, SL2)
                        SL.AverageSL.SoilType = SL2.AverageSL.SoilType
                        SL.AverageSL.FR = AverageSLclayPHI(SL1, SL2)
                    End If
                    If SL2.AverageSL.SoilType = 1 Then
                        SL.AverageSL.c = AverageSLclayC(SL2, SL1)
                        SL.AverageSL.SoilType = SL1.AverageSL.SoilType
                        SL.AverageSL.FR = AverageSLclayPHI(SL2, SL1)
                    End If
                End If
            End If
            ResetSoilsToRankine(SL.AverageSL)
            Return SL
        End Function

        'n phase reallocate to median and reset SL
        Public Function AverageSLclayC(ByRef SLclay As CPTprofiler, ByRef SLnonclay As CPTprofiler) As Double
            ' Thickness-weighted blend of half the clay's Su with the other profile's cohesion.
            ' Clay Su 50 over 1 m and sand c 0 over 3 m give (25 + 0) / 4 = 6.25.
            Return (0.5 * SLclay.AverageSL.Su * System.Math.Abs(SLclay.EndDepth - SLclay.StartDepth) +
                    SLnonclay.AverageSL.c * System.Math.Abs(SLnonclay.EndDepth - SLnonclay.StartDepth)) /
                    (System.Math.Abs(SLclay.EndDepth - SLclay.StartDepth) +
                    System.Math.Abs(SLnonclay.EndDepth - SLnonclay.StartDepth))
        End Function
        Public Function AverageSLclayPHI(ByRef SLclay As CPTprofiler, ByRef SLnonclay As CPTprofiler) As Double
            ' Thickness-weighted blend of a quarter of the clay's friction angle with the other
            ' profile's. Clay 20° over 1 m and sand 32° over 3 m give (5 + 96) / 4 = 25.25°.
            Return (0.25 * SLclay.AverageSL.FR * System.Math.Abs(SLclay.EndDepth - SLclay.StartDepth) +
                    SLnonclay.AverageSL.FR * System.Math.Abs(SLnonclay.EndDepth - SLnonclay.StartDepth)) /
                    (System.Math.Abs(SLclay.EndDepth - SLclay.StartDepth) +
                    System.Math.Abs(SLnonclay.EndDepth - SLnonclay.StartDepth))
        End Function
        Public Sub SplitCPTclayProfiles(ByRef SLP As System.Collections.Generic.List(Of CPTprofiler), ByRef SuDiffSTD As Double, ByRef Hmax As Double, ByRef gwater As Double, ByRef MyI As MODprojectInfo.ProjectInformation)
            ' Works from the bottom up so that inserting pieces does not shift the profiles still
            ' to be visited. A clay profile is replaced only when its split yields more than one
            ' piece.
            For i = SLP.Count - 1 To 0 Step -1
                If SLP(i).AverageSL.SoilType = 1 Then
                    Dim SL_P As New List(Of CPTprofiler)
                    SL_P = SLP(i).SplitCPTclayProfile(SuDiffSTD, Hmax, gwater, MyI)
                    If SL_P.Count > 1 Then
                        SLP.RemoveAt(i)
                        SLP.InsertRange(i, SL_P)
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' Splits one clay profile by Su. Each sample's Su is smoothed over a window of Npoints
        ''' samples, and consecutive samples are grouped while they stay within a relative band of
        ''' the smoothed value at the group's start. Pieces thinner than Hmax are not emitted.
        ''' </summary>
        Public Function SplitCPTclayProfile(ByRef SuDiffSTD As Double, ByRef Hmax As Double, ByRef gwater As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As List(Of CPTprofiler)
            Dim SLP As New List(Of CPTprofiler)
            ' The window covers about Hmax of depth, based on the first sample's thickness. Hmax 2
            ' with 0.05 m samples gives 40; the minimum is 2.
            Dim Npoints = CInt(Hmax / (CP(0).EndDepth - CP(0).StartDepth))
            Npoints = System.Math.Max(Npoints, 2)
            If Npoints > 0 Then
                Dim k2 = CP.Count - 1
                'now find the average between n points and at the top average the top point with the n-1 next points
                Dim Xave As Double
                'STEP 1 find the average of Su over n elements and save the averege for the total number of profile elements
                Dim SuL As New System.Collections.Generic.List(Of Double)
                Dim SuNoZeroes As New System.Collections.Generic.List(Of Double)

                ' A missing or non-positive Su is replaced by a floor: 300, or 1.5 times the water
                ' unit weight when UnitSystem is above 1.
                Dim SuMin As Double = 300

                If MyI.UnitSystem > 1 Then
                    SuMin = gwater * 1.5
                End If
                For i = 0 To k2
                    If CP(i).SL.Su > 0 Then
                        SuNoZeroes.Add(CP(i).SL.Su)
                    Else
                        SuNoZeroes.Add(SuMin)
                    End If
                Next

                ' Forward windows run from i to i + Npoints. The tail then uses backward windows
                ' ending at i, so SuL ends up with one smoothed value per sample.
                For i = 0 To (Math.Max(k2 - Npoints, 0))
                    Dim iEnd = Math.Min(i + Npoints, SuNoZeroes.Count - 1)
                    Xave = List_FindAverage(SuNoZeroes, i, iEnd)
                    SuL.Add(Xave)
                Next
                'now calculate SuL for the last  n elements
                For i = System.Math.Max(k2 - Npoints + 1, 1) To k2
                    Xave = List_FindAverage(SuNoZeroes, Math.Max(i - Npoints, 0), i)
                    If Xave > 0 Then
                        SuL.Add(Xave)
                    End If
                Next
                'STEP 2 : select the zones where the Sul list difference in not > Su_Difference and all equal or higher than Hmin (and create the new SL_P for them)
                '2.1 Group Hmin together FROM the top
                Dim i1 = 0
                k2 = SuL.Count - 1
                Dim i2 As Integer
                For i = 0 To k2
                    Try
                        ' The band is relative to the smoothed Su at the group's start, so 0.25
                        ' around 80 gives a tolerance of 20. The run is first extended over
                        ' smoothed values and then continued over raw values.
                        Dim AverageSuVal = SuL(i) * SuDiffSTD ' we admin to have one cm of heterogeneity at the top if there is a big difference
                        Dim iNext As Integer = ListFindLastNextNumberWithinRange(SuL, i, SuL(i), AverageSuVal)
                        i2 = ListFindLastNextNumberWithinRange(SuNoZeroes, iNext, SuL(i), AverageSuVal)
                        Dim SL_P As New CPTprofiler

                        SL_P = SetFromExisting(i1, i2, MyI)
                        ' A candidate thinner than Hmax is not kept, and i1 stays where it was, so
                        ' the next candidate starts at the same sample and grows until it is thick
                        ' enough.
                        If SL_P.Thickness >= Hmax Then
                            SLP.Add(SL_P)
                            i1 = i2 + 1
                        End If
                        i = i2
                        If i = k2 Then Exit For
                    Catch ex As Exception
                    End Try
                Next
            End If
            'ajust the last endDepth
            If SLP.Count > 0 Then
                Dim i1 = SLP.Count - 1
                SLP(i1).EndDepth = EndDepth
            End If
            Return SLP
        End Function
        ''' <summary>
        ''' Builds a profile from copies of samples i1 to i2, so pieces do not share sample objects
        ''' with the source profile. Depths and averages come from the copies.
        ''' </summary>
        Public Function SetFromExisting(ByRef i1 As Integer, ByRef i2 As Integer, ByRef MyI As MODprojectInfo.ProjectInformation) As CPTprofiler
            Dim SL As New CPTprofiler
            For i = i1 To i2
                Dim NewCPTprof As New CPTsoilProf
                CP(i).Copy(NewCPTprof)
                SL.CP.Add(NewCPTprof)
            Next
            SL.ResetDepths()
            SL.AverageSL = SL.SetAverageSoilProperties(MyI)
            Return SL
        End Function
        ''' <summary>
        ''' Starting after i1, returns the index just before the first value that fails the
        ''' tolerance around VALave, or the last index when none fails. L(i1) itself is not tested.
        ''' </summary>
        Public Function ListFindLastNextNumberWithinRange(ByRef L As System.Collections.Generic.List(Of Double), ByRef i1 As Integer,
                                                ByRef VALave As Double, ByRef TOL As Double) As Integer
            'find the last next number within range
            Dim i2 As Integer = i1
            For i = i1 + 1 To L.Count - 1
                If VAL_IsWithinTolerance(L(i), VALave, TOL) = False Then
                    i2 = i - 1
                    Return i2
                End If
            Next
            i2 = L.Count - 1
            Return i2
        End Function

        'average
        Public Sub ResetDepths()
            ' An empty CP leaves the current depths as they are.
            If CP.Count = 0 Then Exit Sub
            StartDepth = CP(0).StartDepth
            EndDepth = CP(CP.Count - 1).EndDepth
        End Sub
        ''' <summary>
        ''' Starts from a copy of the middle sample's soil, so the type and any fields that are not
        ''' averaged come from there; with 4 samples, CInt(1.5) picks index 2. Strength, stiffness,
        ''' weight and raw CPT fields are then replaced by plain per-sample means. A VAR flag is set
        ''' when that property's standard deviation is non-zero.
        ''' </summary>
        Public Function SetAverageSoilProperties(ByRef MyI As MODprojectInfo.ProjectInformation, Optional ByVal DoRound As Boolean = True) As Soil
            Dim sl As New Soil(False)
            Dim indx = CP.Count - 1
            indx = CInt(indx / 2.0)
            CP(indx).SL.CopyTo(sl, False, False)
            sl.FR = ReturnAveragePHI()
            sl.FRpeak = ReturnAveragePHIpeak()
            sl.FRcv = ReturnAveragePHIcv()
            sl.FRcv = System.Math.Atan(System.Math.Tan(sl.FRpeak * System.Math.PI / 180) / 1.5) * 180 / System.Math.PI
            sl.E = ReturnAverageE()
            sl.Su = ReturnAverageSu()
            sl.c = ReturnAverageC()
            sl.OCR = ReturnAverageOCR()
            sl.KoNC = ReturnAverageKoNC()
            sl.gt = ReturnAverageGT()
            sl.gd = ReturnAverageGD()
            sl.v = ReturnAverageV()
            sl.qC = ReturnAverage_qc()
            sl.qS = ReturnAverage_fs()
            sl.nSPT = ReturnAverage_Nspt()
            ' For soils other than clay, the critical-state angle is set equal to the mean
            ' friction angle, replacing the value derived from the peak angle.
            If sl.SoilType <> 1 Then
                sl.FRcv = sl.FR
                sl.FRpeak = sl.FRpeak
            End If
            If DoRound = True Then
                sl.FR = System.Math.Round(sl.FR, 1)
                sl.FRcv = System.Math.Round(sl.FRcv, 1)
                sl.FRpeak = System.Math.Round(sl.FRpeak, 1)
                sl.gd = System.Math.Round(sl.gd, 1)
                sl.gt = System.Math.Round(sl.gt, 1)
                sl.Su = System.Math.Round(sl.Su, MyI.RoundF)
                sl.c = System.Math.Round(sl.c, MyI.RoundF)
                sl.E = System.Math.Round(sl.E, 0)
                sl.OCR = System.Math.Round(sl.OCR, 2)
            End If
            sl.KaCV = Rankine_Ka(sl.FRcv)
            sl.KaP = Rankine_Ka(sl.FRpeak)
            sl.KpCV = Rankine_Kp(sl.FRcv)
            sl.KpP = Rankine_Kp(sl.FRpeak)
            sl.VAR_C = CBool(ReturnStandardDevC() <> 0)
            sl.VAR_Su = CBool(ReturnStandardDevSu() <> 0)
            sl.VAR_FR = CBool(ReturnStandardDevPHI() <> 0)
            sl.VAR_E = CBool(ReturnStandardDevE() <> 0)
            sl.Krm = 0.00005
            sl.kReese = 20
            ' kReese is 20 by default and 8000 when UnitSystem is above 1.
            If MyI.UnitSystem > 1 Then
                sl.kReese = 8000
            End If
            Dim STYPE As String
            Dim S As String
            ' Each soil type code sets the short name, the description word and the P-Y model;
            ' rock also raises Krm and clay sets e50.
            Select Case sl.SoilType
                Case 0
                    STYPE = "Sand"
                    S = "S"
                    sl.PYmodel = 1
                Case 2
                    STYPE = "Silt"
                    S = "ML"
                    sl.PYmodel = 2
                Case 4
                    STYPE = "IGM"
                    S = "IGM"
                    sl.PYmodel = 1
                Case 3
                    STYPE = "Gravel"
                    S = "GR"
                    sl.PYmodel = 1
                Case 5
                    STYPE = "Rock"
                    S = "R"
                    sl.PYmodel = 5
                    sl.Krm = 0.0005
                Case 1
                    STYPE = "Clay"
                    S = "CL"
                    sl.PYmodel = 6
                    sl.e50 = 0.02
            End Select
            sl.Name = S
            sl.Description = STYPE & ", from depth " & System.Math.Round(StartDepth, 2) & " to " &
                System.Math.Round(EndDepth, 2)
            Return sl
        End Function
        ''' <summary>
        ''' Moves FR, c, E and, for clays, Su to the RANGE_PERCENT/100 point from
        ''' xAtCumulativeDensityFunction, so 20 gives 0.2. Results are floored at zero, and Su at a
        ''' third of its input value, so Su 60 cannot fall below 20. The input soil is cloned and is
        ''' not changed.
        ''' </summary>
        Public Function SetWithNormalStatRange(ByRef MySL As Soil, ByRef RANGE_PERCENT As Double) As Soil
            'assume normal distribution
            Dim newSL As Soil = MySL.Clone(False, False)
            Dim AVE As Double = RANGE_PERCENT / 100.0#
            newSL.FR = xAtCumulativeDensityFunction(MySL.FR, MySL.VAR_FR, AVE)
            newSL.FR = System.Math.Max(newSL.FR, 0)
            newSL.c = xAtCumulativeDensityFunction(newSL.c, MySL.VAR_C, AVE)
            newSL.c = System.Math.Max(newSL.c, 0)

            If newSL.SoilType = 1 Then
                newSL.Su = xAtCumulativeDensityFunction(newSL.Su, MySL.VAR_Su, AVE)
                newSL.Su = System.Math.Max(newSL.Su, MySL.Su / 3)
            End If

            newSL.E = xAtCumulativeDensityFunction(newSL.E, MySL.VAR_E, AVE)
            newSL.E = System.Math.Max(newSL.E, 0)
            Return newSL
        End Function
        ''' <summary>
        ''' Each ReturnAverage or ReturnStandardDev function collects one property from every sample
        ''' in CP and passes the list to List_FindAverage or GetStandardDeviation. Every sample
        ''' counts the same regardless of its thickness.
        ''' </summary>
        Public Function ReturnAveragePHI() As Double
            Dim L As New System.Collections.Generic.List(Of Double)
            For i = 0 To CP.Count - 1
                L.Add(CP(i).SL.FR)
            Next
            Return List_FindAverage(L)
        End Function
        Public Function ReturnStandardDevPHI() As Double
            Dim L As New System.Collections.Generic.List(Of Double)
            For i = 0 To CP.Count - 1
                L.Add(CP(i).SL.FR)
            Next
            Return MOD_Statistics.GetStandardDeviation(L)
        End Function
        Public Function ReturnAveragePHIcv() As Double
            Dim L As New System.Collections.Generic.List(Of Double)
            For i = 0 To CP.Count - 1
                L.Add(CP(i).SL.FRcv)
            Next
            Return List_FindAverage(L)
        End Function
        Public Function ReturnAveragePHIpeak() As Double
            Dim L As New System.Collections.Generic.List(Of Double)
            For i = 0 To CP.Count - 1
                L.Add(CP(i).SL.FRpeak)
            Next
            Return List_FindAverage(L)
        End Function
        Public Function ReturnAverageGT() As Double
            Dim L As New System.Collections.Generic.List(Of Double)
            For i = 0 To CP.Count - 1
                L.Add(CP(i).SL.gt)
            Next
            Return List_FindAverage(L)
        End Function
        Public Function ReturnAverageGD() As Double
            Dim L As New System.Collections.Generic.List(Of Double)
            For i = 0 To CP.Count - 1
                L.Add(CP(i).SL.gd)
            Next
            Return List_FindAverage(L)
        End Function

        Public Function ReturnAverageE() As Double
            Dim L As New System.Collections.Generic.List(Of Double)
            For i = 0 To CP.Count - 1
                L.Add(CP(i).SL.E)
            Next
            Return List_FindAverage(L)
        End Function
        Public Function ReturnAverageOCR() As Double
            Dim L As New System.Collections.Generic.List(Of Double)
            For i = 0 To CP.Count - 1
                L.Add(CP(i).SL.OCR)
            Next
            Return List_FindAverage(L)
        End Function
        Public Function ReturnAverageKoNC() As Double
            Dim L As New System.Collections.Generic.List(Of Double)
            For i = 0 To CP.Count - 1
                L.Add(CP(i).SL.KoNC)
            Next
            Return List_FindAverage(L)
        End Function
        Public Function ReturnAverageSu() As Double
            Dim L As New System.Collections.Generic.List(Of Double)
            For i = 0 To CP.Count - 1
                L.Add(CP(i).SL.Su)
            Next
            Return List_FindAverage(L)
        End Function
        Public Function ReturnAverageC() As Double
            Dim L As New System.Collections.Generic.List(Of Double)
            For i = 0 To CP.Count - 1
                L.Add(CP(i).SL.c)
            Next
            Return List_FindAverage(L)
        End Function
        Public Function ReturnAverageV() As Double
            Dim L As New System.Collections.Generic.List(Of Double)
            For i = 0 To CP.Count - 1
                L.Add(CP(i).SL.v)
            Next
            Return List_FindAverage(L)
        End Function
        Public Function ReturnStandardDevC() As Double
            Dim L As New System.Collections.Generic.List(Of Double)
            For i = 0 To CP.Count - 1
                L.Add(CP(i).SL.c)
            Next
            Return MOD_Statistics.GetStandardDeviation(L)
        End Function
        Public Function ReturnStandardDevSu() As Double
            Dim L As New System.Collections.Generic.List(Of Double)
            For i = 0 To CP.Count - 1
                L.Add(CP(i).SL.Su)
            Next
            Return MOD_Statistics.GetStandardDeviation(L)
        End Function
        Public Function ReturnStandardDevE() As Double
            Dim L As New System.Collections.Generic.List(Of Double)
            For i = 0 To CP.Count - 1
                L.Add(CP(i).SL.E)
            Next
            Return MOD_Statistics.GetStandardDeviation(L)
        End Function

        ''' <summary>
        ''' qc and fs are read from the sample's raw fields, not from its soil.
        ''' </summary>
        Public Function ReturnAverage_qc() As Double
            Dim L As New List(Of Double)
            For i = 0 To CP.Count - 1
                L.Add(CP(i).qc)
            Next
            Return List_FindAverage(L)
        End Function
        Public Function ReturnAverage_fs() As Double
            Dim L As New List(Of Double)
            For i = 0 To CP.Count - 1
                L.Add(CP(i).fs)
            Next
            Return List_FindAverage(L)
        End Function
        Public Function ReturnAverage_Nspt() As Double
            Dim L As New List(Of Double)
            For i = 0 To CP.Count - 1
                L.Add(CP(i).SL.nSPT)
            Next
            Return List_FindAverage(L)
        End Function
        ''' <summary>
        ''' Counts the SBTn classes of the CPT samples per boring layer and writes a composition
        ''' description into the soil each layer uses. The base description from
        ''' GetSoilDescriptionFromParameters is added when it is not already there.
        ''' </summary>
        Public Shared Sub GenerateDetailedSoilDescriptionForBoringSoils(
    ByRef B As MOD_BoringClass.Boring,
    ByRef c As MOD_ImportCPT.CPTlog,
    ByRef L As List(Of Soil),
    ByRef MyI As MODprojectInfo.ProjectInformation)

            ' Validate inputs
            If c Is Nothing OrElse c.Samples Is Nothing Then Return

            ' Track soil types found in each layer
            Dim layerSoilTypes As New Dictionary(Of Integer, Dictionary(Of Integer, Integer))

            ' Process each CPT sample and organize by layer
            For i As Integer = 0 To c.Samples.GetUpperBound(0)
                ' Each sample is placed in the layer at 1 cm below its top, measured down from the
                ' elevation of boring layer 1. A sample starting at depth 2 under an elevation of
                ' 100 is looked up at 97.99. Layer indices of 0 or less and unclassified samples
                ' are skipped.
                Dim iLayer As Integer = LayerIndexAtEL(B, B.MyLayers(1).EL - (c.Samples(i).StartDepth + 0.01))
                ' Skip invalid layer indices
                If iLayer <= 0 OrElse c.Samples(i).SBTn <= 0 Then Continue For

                ' Initialize layer tracking if needed
                If Not layerSoilTypes.ContainsKey(iLayer) Then
                    layerSoilTypes(iLayer) = New Dictionary(Of Integer, Integer)()
                End If

                ' Track this soil type
                Dim sbtnValue As Integer = c.Samples(i).SBTn
                If layerSoilTypes(iLayer).ContainsKey(sbtnValue) Then
                    layerSoilTypes(iLayer)(sbtnValue) += 1
                Else
                    layerSoilTypes(iLayer)(sbtnValue) = 1
                End If
            Next

            ' Generate descriptions for each layer
            For Each layerKvp In layerSoilTypes
                Dim layerIndex As Integer = layerKvp.Key

                ' Calculate total samples in this layer
                Dim totalSamples As Integer = layerKvp.Value.Values.Sum()

                ' Find all soil types and their proportions
                Dim sortedTypes = layerKvp.Value.OrderByDescending(Function(kvp) kvp.Value).ToList()

                ' Get the soil index of the layer in the boring
                Dim bIndex As Integer = B.MyLayers(layerIndex).LayerIndx
                ' Generate description for this layer
                Dim layerDescription As String = BuildLayerDescription(sortedTypes, totalSamples, c)

                ' Set the detailed soil description
                L(bIndex).Description = layerDescription

                ' Integrate with MODsoils.GetSoilDescriptionFromParameters
                Dim baseDescription As String = MODsoils.Soil.GetSoilDescriptionFromParameters(L(bIndex).SoilType, L(bIndex), MyI)
                ' The comparison ignores case, so a base description already contained in the
                ' composition text is not repeated.
                If baseDescription IsNot Nothing AndAlso Not L(bIndex).Description.ToLower.Contains(baseDescription.ToLower) Then
                    L(bIndex).Description += ", " & baseDescription
                End If
            Next
        End Sub

        ''' <summary>
        ''' Builds a layer description based on soil type proportions
        ''' </summary>
        Private Shared Function BuildLayerDescription(
    ByVal sortedTypes As List(Of KeyValuePair(Of Integer, Integer)),
    ByVal totalSamples As Integer,
    ByVal c As MOD_ImportCPT.CPTlog) As String

            ' The most frequent class leads the description. Classes with at least 15% of samples
            ' follow "with", those from 5% to under 15% are listed as traces, and rarer ones are
            ' left out. Counts 6, 3 and 1 for classes 3, 5 and 6 give "clay with sandy silt; trace
            ' sand".
            Dim sb As New StringBuilder()

            ' Primary soil type (first entry after sorting by count)
            Dim primaryType As Integer = sortedTypes(0).Key
            Dim primaryProportion As Double = CDbl(sortedTypes(0).Value) / totalSamples
            Dim primaryDesc As String = GetSimplifiedDescription(primaryType, c)

            ' Start with the primary soil type
            sb.Append(primaryDesc)

            ' Track secondary and tertiary types
            Dim secondaryTypes As New List(Of String)()
            Dim tertiaryTypes As New List(Of String)()

            ' Add secondary components based on proportions
            For i = 1 To sortedTypes.Count - 1
                Dim soilType As Integer = sortedTypes(i).Key
                Dim proportion As Double = CDbl(sortedTypes(i).Value) / totalSamples

                If proportion >= 0.15 Then
                    secondaryTypes.Add(GetSimplifiedDescription(soilType, c))
                ElseIf proportion >= 0.05 Then
                    tertiaryTypes.Add(GetSimplifiedDescription(soilType, c))
                End If
            Next

            ' Format the description with secondary components
            If secondaryTypes.Count > 0 Then
                sb.Append(" with " & String.Join(" and ", secondaryTypes))
            End If

            If tertiaryTypes.Count > 0 Then
                sb.Append("; trace " & String.Join(", ", tertiaryTypes))
            End If

            ' Add note for layers with high variability
            If primaryProportion < 0.5 Then
                sb.Append(" (highly variable)")
            End If

            Return sb.ToString()
        End Function
        ''' <summary>
        ''' Gets a simplified soil type description suitable for layer description
        ''' </summary>
        ''' <param name="sbtn">CPT soil behavior type number</param>
        ''' <param name="c">The CPT log</param>
        ''' <returns>Simplified soil description</returns>
        Private Shared Function GetSimplifiedDescription(ByVal sbtn As Integer, ByVal c As MOD_ImportCPT.CPTlog) As String
            ' Get the base description
            Dim baseDescription As String = c.Samples(0).ReturnCPTsoilDescriptions(sbtn)
            ' Simplify commonly used layering descriptions
            Select Case sbtn
                ' Classes 1 to 9 map to fixed short names; any other class uses the log's own
                ' description from its first sample.
                Case 1 : Return "sensitive fine grained"
                Case 2 : Return "organic clay"
                Case 3 : Return "clay"
                Case 4 : Return "silty clay"
                Case 5 : Return "sandy silt"
                Case 6 : Return "sand"
                Case 7 : Return "dense sand"
                Case 8 : Return "stiff clayey sand"
                Case 9 : Return "stiff fine grained"
                Case Else : Return baseDescription
            End Select

        End Function
    End Class


    ''' <summary>
    ''' Holds the profiles of one CPT for cross-CPT matching, with a flag per profile that marks it
    ''' as already assigned to a group.
    ''' </summary>
    Public Class CPTprofilerList
        'this class is used to match layers
        Public c As New System.Collections.Generic.List(Of CPTprofiler)
        Public IsMatched() As Boolean

        ''' <summary>
        ''' Sizes the flags to the current profile list with every flag False, so it must be called
        ''' after c is filled. An empty list leaves the flags as Nothing.
        ''' </summary>
        Public Sub ResetMatched()
            Dim myI = c.Count - 1
            If myI >= 0 Then
                ReDim IsMatched(myI)
            Else
                IsMatched = Nothing
            End If
        End Sub
    End Class
        ''' <summary>
        ''' Holds one CPT sample: its derived soil, its depth interval and its raw cone and sleeve
        ''' readings.
        ''' </summary>
        Public Class CPTsoilProf
            Public SL As New Soil(False)
            Public StartDepth As Double
            Public EndDepth As Double
            Public SBTNtype As Integer
            Public qc As Double
            Public fs As Double
            ''' <summary>
            ''' Copies the soil and every field into C2, creating C2 when it is Nothing; because C2
            ''' is passed by reference, the caller receives the new object.
            ''' </summary>
            Public Sub Copy(ByRef C2 As CPTsoilProf)
                If C2 Is Nothing Then C2 = New CPTsoilProf
                SL.CopyTo(C2.SL, False, False)
                C2.StartDepth = StartDepth
                C2.EndDepth = EndDepth
                C2.SBTNtype = SBTNtype
                C2.qc = qc
                C2.fs = fs
            End Sub
        End Class
        ''' <summary>
        ''' One matched group: the profiles that share a soil, each named by CPT index and profile
        ''' index. soilType stays -1 until the group's soil index in SL is assigned.
        ''' </summary>
        Public Class CPTmatchLayer
            Public v As New System.Collections.Generic.List(Of CPT_profile_Index)
            Public soilType As Integer = -1
        End Class
        Public Structure CPT_profile_Index
            Public CPT_Index As Integer
            Public ProfileIndex As Integer
        End Structure

    End Module

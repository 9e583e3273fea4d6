' Runs slice-based force balances for a SlidingSurface. DetermineSoilNailMobilizationFactor
' reanalyses a copy of the surface with a factor lowered step by step until its FSrot falls to 1,
' and turns that point into a nail mobilization factor. CustomSurface_HorizontalForce builds a
' point path for a custom surface, splits it at water levels and builds slices from it. It then
' loads the slices with EQK, side, surcharge and optional nail forces and sets the interslice
' angle values. The Iterate* routines then march force balance from the slice opposite the force
' side, passing each slice's outgoing E and T to its neighbour, and return the interslice force
' left at the force-side end.
Option Strict Off
Option Explicit On

Imports DeepEx
Imports ZedGraph
Imports GeometryLibNet
Imports MathNet.Numerics.Optimization
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.LinearAlgebra.Double


Partial Module MOD_SlopeStabl


    Partial Class SlidingSurface
#Region "SubMods: Analyze Slope Stab Case"
        ''' <summary>
        ''' Gives 1.0 when no nails are intersected, and 0.0 when the minimum percentage is also 0.
        ''' Otherwise the result is never below SoilsNails_MinMobilizationFactor/100. That setting
        ''' is a percentage, so 20 gives a floor of 0.2.
        ''' </summary>
        Function DetermineSoilNailMobilizationFactor(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef DR_Side As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SS As SlopeSearch, ByRef SLP As SlopePoint, ByRef R As Double, ByRef Windex As Integer, ByRef UserSoilCase1 As Integer, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseCustomLineMode As Boolean, ByRef PwedgeL As Dpoint, ByRef PwedgeR As Dpoint, ByRef AngleAct As Double, ByRef AnglePas As Double, ByRef CustomFailureSurface As SurfaceLine, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef NailsAreInteresectedB As Boolean, ByRef RPTL As Dpoint, ByRef UseRPTL As Boolean, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep) As Double
            Dim SLMD As Double = 0.0
            If NailsAreInteresectedB Then
                SLMD = 1.0
                ' If the surface already has FSrot at or below 1, nothing is reduced and full
                ' mobilization (at least 1.0) is returned.
                If FSrot <= 1.0 Then Return Math.Max(SLMD, SS.SoilsNails_MinMobilizationFactor / 100)

                ' reduce the shear strength until FS=1
                Dim x1 As Double = 0.05
                ' ActSS_C and MyY2 hold the previous pass's FSrot and factor. The first pass pairs
                ' the current FSrot with factor 1.0.
                Dim ActSS_C As Double = FSrot
                Dim MyY1 As Double = 1.0
                Dim MyY2 As Double = MyY1
                Dim ActP As Double = MyY2
                Dim MySS1 As New SlidingSurface
                ' Trial analyses run on MySS1, a separate SlidingSurface filled from Me by Copy.
                ' Only MySS1.FSrot is read back.
                MySS1.Copy(Me, MySS1)

                Do While (True)
                    ActP += -x1
                    ' ActP is passed in the position the analysis takes as its reduction factor,
                    ' and the result is read from MySS1.FSrot.
                    MySS1.AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SS, SLP, R, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, PwedgeL, PwedgeR, AngleAct, AnglePas, CustomFailureSurface, UseSlopeCodeB, y3Dmin, y3Dmax, ActP, True, RPTL, UseRPTL, False, MyScratch, OptRecordScratch, P3.WallSections, P3)
                    If MySS1.FSrot <= 1.0 Then
                        Dim ActY2 As Double = 1
                        ' Called with target 1, the current pair (FSrot, ActP) and the previous
                        ' pair (ActSS_C, MyY2). The result becomes the raw factor at which FS
                        ' reaches 1.
                        SLMD = Mod_Math.Find_VALinBetweenX(ActY2, MySS1.FSrot, ActP, ActSS_C, MyY2)
                        ' Blends the raw factor toward 1 by the interaction factor. For example,
                        ' raw 0.6 with interaction 0.5 gives 0.6 + 0.4 × 0.5 = 0.8.
                        SLMD = SLMD + (1 - SLMD) * SS.SoilNails_MobilizationInteractionFactor
                        Exit Do
                    End If

                    ' Leaving here keeps SLMD at 1.0. This check comes before the minimum-factor
                    ' check, so it decides only when that minimum is zero or negative.
                    If ActP <= 0 Then Exit Do

                    ' Once the trial factor reaches the floor, the floor itself is used without
                    ' interpolation.
                    If ActP <= (SS.SoilsNails_MinMobilizationFactor / 100) Then
                        SLMD = (SS.SoilsNails_MinMobilizationFactor / 100)
                        Exit Do
                    End If
                    ' Shifts the current pair into the previous pair so the next interpolation
                    ' uses the two nearest trials.
                    MyY2 = ActP
                    ActSS_C = MySS1.FSrot

                Loop

            End If
            Return Math.Max(SLMD, SS.SoilsNails_MinMobilizationFactor / 100)

        End Function

        ''' <summary>
        ''' Returns the interslice force at the force-side end of the slice column, not a safety
        ''' factor. FwaterX and ZwaterX are also set from the slice at that end. The side and
        ''' active/passive flags choose the march direction, the sign of mbase and the sign of tanD.
        ''' </summary>
        Function CustomSurface_HorizontalForce(ByRef ForceIsOnLeftB As Boolean, ByRef ForceIsActiveB As Boolean, ByVal tanD As Double, ByVal MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SS As SlopeSearch, ByRef SLP As SlopePoint, ByRef R As Double, ByRef Windex As Integer, ByRef UserSoilCase1 As Integer, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseCustomLineMode As Boolean, ByRef CustomFailureSurface As SurfaceLine, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef OptUseEQK As Boolean, ByRef OptIncludeSurchargesY As Boolean, ByRef OptIncludeSurchargesX As Boolean, ByRef Ti As Double, ByRef FwaterX As Double, ByRef ZwaterX As Double, ByRef OptionIncludeWaterOnSidesB As Boolean, ByRef OptRegenSlices As Boolean, ByRef OptIs3DWedge As Boolean, ByRef MyWidth3D As Double, ByRef UseSVmax As Boolean, ByRef SVmax As Double, ByRef Cred As Double, ByRef OptIncludeNails As Boolean, ByRef P3 As Project3D_Deep) As Double
            Dim tempUserCodeSlope As New General_SoilCode(0)
            Dim Xc(), Yc() As Double
            Dim nPoints As Integer
            Dim i, j As Integer
            Dim FS As Double
            Dim MyWaterZ As Double
            Dim Fits As Boolean


            ' Fits, as it stands after this call, is later passed on to Qy_Slice.
            tempUserCodeSlope.S(0) = ReturnSlopeCodeCase(MyN, tempUserCode, UserSoilCase1, DS, SS, Fits)

            'subdevides slope at surface points, custom stratigraphy lines, phreatic cut points
            If Not OptRegenSlices Then

                ' Without regeneration, the stored points of CustomFailureSurface are copied as
                ' they are into Xc and Yc.
                nPoints = CustomFailureSurface.PT.GetUpperBound(0)

                ReDim Xc(nPoints), Yc(nPoints)

                For i = 0 To nPoints
                    Xc(i) = CustomFailureSurface.PT(i).X
                    Yc(i) = CustomFailureSurface.PT(i).Y
                Next

                If Not DS.Staging(0).S(MyN).Water.UseCustomSurface Then
                    ' The water level is raised by 0.0001 before the path is split there. Zexc is
                    ' used as a second split level only when it differs from Z.
                    MyWaterZ = DS.Staging(0).S(MyN).Water.Z + 0.0001
                    Mod_Math.Path_Insert_Xintersect(Yc, Xc, MyWaterZ)
                    If (DS.Staging(0).S(MyN).Water.Zexc <> DS.Staging(0).S(MyN).Water.Z) Then
                        MyWaterZ = DS.Staging(0).S(MyN).Water.Zexc + 0.0001
                        Mod_Math.Path_Insert_Xintersect(Yc, Xc, MyWaterZ)
                    End If

                    If DS.UseRightWall Then
                        For i = 1 To DS.GetNumberOfWalls()
                            ' A later stage's Z is inserted only if it differs from both Z and
                            ' Zexc of the stage just before it. Levels that repeat an earlier,
                            ' non-adjacent stage are inserted again.
                            If (DS.Staging(i).S(MyN).Water.Z <> DS.Staging(i - 1).S(MyN).Water.Z) And (DS.Staging(i).S(MyN).Water.Z <> DS.Staging(i - 1).S(MyN).Water.Zexc) Then
                                MyWaterZ = DS.Staging(i).S(MyN).Water.Z + 0.0001
                                Mod_Math.Path_Insert_Xintersect(Yc, Xc, MyWaterZ)
                            End If
                            ' Zexc of a stage is inserted only when it differs from that stage's
                            ' own Z and from both levels of the previous stage.
                            If DS.Staging(i).S(MyN).Water.Z <> DS.Staging(i).S(MyN).Water.Zexc Then
                                If (DS.Staging(i).S(MyN).Water.Zexc <> DS.Staging(i - 1).S(MyN).Water.Z) And (DS.Staging(i).S(MyN).Water.Zexc <> DS.Staging(i - 1).S(MyN).Water.Zexc) Then
                                    MyWaterZ = DS.Staging(i).S(MyN).Water.Zexc + 0.0001
                                    Mod_Math.Path_Insert_Xintersect(Yc, Xc, MyWaterZ)
                                End If
                            End If
                        Next
                    End If
                End If


            Else
                ' With regeneration, the path is rebuilt from the ground profile and then refined
                ' in order: tension crack, surface points (with a matching NailG array), soil-zone
                ' and custom-line points, then water levels.
                GenerateCustomSurface(MyN, Xc, Yc, Xground, Zground, SS, DS, CustomFailureSurface, DR_Side)

                TensionCrack_AdjustSurface(Xc, Yc, DS, tempUserCode, MyB, MyN, MySoils, SS, DR_Side, UseCustomLineMode, UseSlopeCodeB, P3)
                ' NailG is sized to the path after the tension-crack adjustment, one entry per
                ' point.
                Dim NailG(Xc.GetUpperBound(0)) As Double

                InsertSurface_Points(Xc, Yc, NailG, SS, 0.0, 0.0, R, DR_Side, DS, False, False, False, 0.0, 0.0, MyN)

                InsertPointsForSoilZonesCustomLinesEtc(Xc, Yc, NailG, DS, MyN, UseCustomLineMode, MyB)
                ' Same water-level splitting as in the branch above, applied to the regenerated
                ' path.
                If Not DS.Staging(0).S(MyN).Water.UseCustomSurface Then
                    MyWaterZ = DS.Staging(0).S(MyN).Water.Z + 0.0001
                    Mod_Math.Path_Insert_Xintersect(Yc, Xc, MyWaterZ)
                    If (DS.Staging(0).S(MyN).Water.Zexc <> DS.Staging(0).S(MyN).Water.Z) Then
                        MyWaterZ = DS.Staging(0).S(MyN).Water.Zexc + 0.0001
                        Mod_Math.Path_Insert_Xintersect(Yc, Xc, MyWaterZ)
                    End If

                    If DS.UseRightWall Then
                        For i = 1 To DS.GetNumberOfWalls()
                            If (DS.Staging(i).S(MyN).Water.Z <> DS.Staging(i - 1).S(MyN).Water.Z) And (DS.Staging(i).S(MyN).Water.Z <> DS.Staging(i - 1).S(MyN).Water.Zexc) Then
                                MyWaterZ = DS.Staging(i).S(MyN).Water.Z + 0.0001
                                Mod_Math.Path_Insert_Xintersect(Yc, Xc, MyWaterZ)
                            End If
                            If DS.Staging(i).S(MyN).Water.Z <> DS.Staging(i).S(MyN).Water.Zexc Then
                                If (DS.Staging(i).S(MyN).Water.Zexc <> DS.Staging(i - 1).S(MyN).Water.Z) And (DS.Staging(i).S(MyN).Water.Zexc <> DS.Staging(i - 1).S(MyN).Water.Zexc) Then
                                    MyWaterZ = DS.Staging(i).S(MyN).Water.Zexc + 0.0001
                                    Mod_Math.Path_Insert_Xintersect(Yc, Xc, MyWaterZ)
                                End If
                            End If
                        Next
                    End If
                End If
            End If


            'generate slices
            Me.R = R
            ' DR_Side is a field, not a parameter, and a value of 0 is treated as -1 from here on.
            If DR_Side = 0 Then DR_Side = -1
            Dim FlipMode As Double = 1
            ' FlipMode is 1 for UnitSystem 0 or 1 and 0.5 for any higher value. It is passed
            ' straight to SetSlicesFromPoints.
            If P3.GeneralInfo.UnitSystem > 1 Then
                FlipMode = 0.5
            End If
            SetSlicesFromPoints(MyN, DR_Side, DS, MyB, MySoils, SS, SLP, R, tempUserCode,
                                OptionIncludeWaterOnSidesB, Xground, Zground, UseCustomLineMode, CustomFailureSurface,
                                UseSlopeCodeB, OptIs3DWedge, FlipMode, True, Xc, Yc,
                                OptUseEQK, P3, False)


            ' For the passive case the horizontal EQK force on every slice is reversed in sign.
            If Not ForceIsActiveB Then
                If OptUseEQK Then
                    For Each Item In Slices
                        Item.FEQ_X *= -1
                    Next
                End If
            End If

            ' Side resistances are computed only for the 3D wedge, before the slice angles are
            ' set.
            If OptIs3DWedge Then
                SideResistancesCalculate(UseSVmax, SVmax, Cred, False)
            End If

            If ForceIsActiveB Then
                ActiveSlices_SetAngles()
            Else
                PassiveSlices_SetAngles()
            End If

            Dim Qy As Double

            ' Surcharges are applied to the slices by Qy_Slice. The loop then totals QsurY plus Wn
            ' over all slices into Qy.
            If OptIncludeSurchargesY Then
                Qy_Slice(MyN, YlimMIN, YlimMax, Me, SS, DS, tempUserCodeSlope, DR_Side, 0, False, 1.0, Fits, SLP, P3)

                Qy = 0

                For i = 0 To Slices.GetUpperBound(0)
                    Qy += Slices(i).QsurY + Slices(i).Wn
                Next
            End If


            nPoints = Slices.GetUpperBound(0)
            Dim mbase As Integer
            Dim GetNailsFromStaging As Boolean
            ' Nail forces are applied only when the section has nails and OptIncludeNails is set.
            ' Otherwise horizontal sums are built without supports.
            If DS.SoilNails.Count = 0 Then
                GetNailsFromStaging = False
            Else
                GetNailsFromStaging = OptIncludeNails
            End If


            'calculate Sum Fxi and sum Fyi
            If GetNailsFromStaging Then
                ' Nail forces are added to the slices first, so SetSumFx and SetSumFy on each
                ' slice include them.
                SoilNail_AddForcesToSlidingMass(Me, DS, MyN, tempUserCode, MySoils, MyB, SS, 1.0, False, ForceIsActiveB, P3)
                For j = 0 To nPoints
                    Slices(j).SetSumFy()
                    Slices(j).SetSumFx()
                Next
            Else
                For j = 0 To nPoints
                    Slices(j).SetSumFy()
                    Slices(j).SetSumFxNoSupports()
                Next
            End If

            ' mbase is +1 for active-left and passive-right, and -1 for active-right and
            ' passive-left.
            mbase = ReturnMbase(ForceIsOnLeftB, ForceIsActiveB)

            ' tanD is passed by value, so these sign changes stay local. Right-active and
            ' left-passive give +|tanD|, and the other two cases give -|tanD|.
            If Not ForceIsOnLeftB Then
                If ForceIsActiveB Then
                    tanD = Math.Abs(tanD)
                Else
                    tanD = -Math.Abs(tanD)
                End If
            Else
                If ForceIsActiveB Then
                    tanD = -Math.Abs(tanD)
                Else
                    tanD = Math.Abs(tanD)
                End If
            End If


            ' Slice angles are set again here, after the nail and sum steps, just before the
            ' interslice functions and the march.
            If ForceIsActiveB Then
                ActiveSlices_SetAngles()
            Else
                PassiveSlices_SetAngles()
            End If
            Dim IntersliceIntersliceFunctioType1 As Integer = 0
            ' Type 0 is the only case handled. Any other value leaves the slices' MP_F_xL and
            ' MP_F_xR untouched.
            SetIntersliceFunctions(IntersliceIntersliceFunctioType1, ForceIsActiveB, ForceIsOnLeftB, tanD)
            ' Every march starts with a trial FS of 1.0. Only the 2D active march clamps negative
            ' carried normal forces to zero.
            If OptIs3DWedge Then
                If ForceIsActiveB Then
                    FS = IterateSlicesX3D(ForceIsOnLeftB, mbase, 1.0, Ti, MyWidth3D)
                Else
                    FS = IterateSlicesXpassive3D(ForceIsOnLeftB, mbase, 1.0, Ti, MyWidth3D)
                End If
            Else
                If ForceIsActiveB Then
                    FS = IterateSlicesX(ForceIsOnLeftB, mbase, 1.0, Ti, True)
                Else
                    FS = IterateSlicesXpassive(ForceIsOnLeftB, mbase, 1.0, Ti)
                End If
            End If

            ' These outputs come from the end slice on the force side: the left values of slice 0,
            ' or the right values of the last slice.
            If ForceIsOnLeftB Then
                FwaterX = Slices(0).ULF
                ZwaterX = Slices(0).Yul
            Else
                FwaterX = Slices(nPoints).URF
                ZwaterX = Slices(nPoints).Yur
            End If

            Return FS

        End Function

        ''' <summary>
        ''' Calls SetCosAnSinAn on every slice. PassiveSlices_SetAngles below runs exactly the same
        ''' loop.
        ''' </summary>
        Sub ActiveSlices_SetAngles()
            Dim i As Integer
            Dim nPoints As Integer

            nPoints = Slices.GetUpperBound(0)

            For i = 0 To nPoints
                Slices(i).SetCosAnSinAn()
            Next

        End Sub

        Sub PassiveSlices_SetAngles()
            Dim i As Integer
            Dim nPoints As Integer

            nPoints = Slices.GetUpperBound(0)

            For i = 0 To nPoints
                Slices(i).SetCosAnSinAn()
            Next

        End Sub

        ''' <summary>
        ''' Marches away from the force side. With the force on the right it starts at slice 0 and
        ''' moves right, and with the force on the left it starts at the last slice and moves left.
        ''' The start slice is solved with whatever E and T it already holds, and each next slice
        ''' takes its neighbour's outgoing E and T as input. The free-end E is returned and its T
        ''' goes to Ti.
        ''' </summary>
        Function IterateSlicesX(ByRef ForceIsOnLeftB As Boolean, ByRef mBase As Integer,
                                ByRef tempFS As Double, ByRef Ti As Double,
                                ByVal OptDoNotAllowNegativeFromPrevious As Boolean) As Double

            Dim i As Integer
            Dim nPoints As Integer
            Dim ind As Integer
            nPoints = Slices.GetUpperBound(0)
            ' When this flag is set, a negative force handed on is replaced by 0, so tension is
            ' not carried. An EiR of -5 reaches the next slice as EiL = 0. T is passed on
            ' unchanged either way.
            If OptDoNotAllowNegativeFromPrevious Then
                If Not ForceIsOnLeftB Then
                    ' The Boolean passed to each balance call is the force side, so the slice
                    ' knows which face is the unknown.
                    Slices(0).SetSliceForceBalance(mBase, tempFS, False)
                    For i = 1 To nPoints
                        ind = i - 1
                        Slices(i).EiL = Math.Max(Slices(ind).EiR, 0.0)
                        Slices(i).TL = Slices(ind).TR
                        Slices(i).SetSliceForceBalance(mBase, tempFS, False)
                    Next
                    IterateSlicesX = Slices(nPoints).EiR
                    Ti = Slices(nPoints).TR

                Else
                    Slices(nPoints).SetSliceForceBalance(mBase, tempFS, True)
                    For i = nPoints - 1 To 0 Step -1
                        ind = i + 1
                        Slices(i).EiR = Math.Max(Slices(ind).EiL, 0.0)
                        Slices(i).TR = Slices(ind).TL
                        Slices(i).SetSliceForceBalance(mBase, tempFS, True)
                    Next
                    IterateSlicesX = Slices(0).EiL
                    Ti = Slices(0).TL

                End If
            Else
                ' Same march without clamping, so negative E values pass on unchanged.
                If Not ForceIsOnLeftB Then
                    Slices(0).SetSliceForceBalance(mBase, tempFS, False)
                    For i = 1 To nPoints
                        ind = i - 1
                        Slices(i).EiL = Slices(ind).EiR
                        Slices(i).TL = Slices(ind).TR
                        Slices(i).SetSliceForceBalance(mBase, tempFS, False)
                    Next
                    IterateSlicesX = Slices(nPoints).EiR
                    Ti = Slices(nPoints).TR

                Else
                    Slices(nPoints).SetSliceForceBalance(mBase, tempFS, True)
                    For i = nPoints - 1 To 0 Step -1
                        ind = i + 1
                        Slices(i).EiR = Slices(ind).EiL
                        Slices(i).TR = Slices(ind).TL
                        Slices(i).SetSliceForceBalance(mBase, tempFS, True)
                    Next
                    IterateSlicesX = Slices(0).EiL
                    Ti = Slices(0).TL

                End If
            End If

        End Function

        ''' <summary>
        ''' Passive counterpart of IterateSlicesX, with the same march order. It calls
        ''' SetSliceForceBalancePassive and never clamps E.
        ''' </summary>
        Function IterateSlicesXpassive(ByRef ForceIsOnLeftB As Boolean, ByRef mBase As Integer, ByRef tempFS As Double, ByRef Ti As Double) As Double

            Dim i As Integer
            Dim nPoints As Integer
            Dim ind As Integer
            nPoints = Slices.GetUpperBound(0)

            If Not ForceIsOnLeftB Then
                Slices(0).SetSliceForceBalancePassive(mBase, tempFS, False)
                For i = 1 To nPoints
                    ind = i - 1
                    Slices(i).EiL = Slices(ind).EiR
                    Slices(i).TL = Slices(ind).TR
                    Slices(i).SetSliceForceBalancePassive(mBase, tempFS, False)
                Next
                IterateSlicesXpassive = Slices(nPoints).EiR
                Ti = Slices(nPoints).TR

            Else
                Slices(nPoints).SetSliceForceBalancePassive(mBase, tempFS, True)
                For i = nPoints - 1 To 0 Step -1
                    ind = i + 1
                    Slices(i).EiR = Slices(ind).EiL
                    Slices(i).TR = Slices(ind).TL
                    Slices(i).SetSliceForceBalancePassive(mBase, tempFS, True)
                Next
                IterateSlicesXpassive = Slices(0).EiL
                Ti = Slices(0).TL

            End If

        End Function

        ''' <summary>
        ''' 3D active march. It matches the unclamped IterateSlicesX, except that each slice balance
        ''' also receives MyWidth3D.
        ''' </summary>
        Function IterateSlicesX3D(ByRef ForceIsOnLeftB As Boolean, ByRef mBase As Integer, ByRef tempFS As Double, ByRef Ti As Double, ByRef MyWidth3D As Double) As Double

            Dim i As Integer
            Dim nPoints As Integer
            Dim ind As Integer
            nPoints = Slices.GetUpperBound(0)
            If Not ForceIsOnLeftB Then
                Slices(0).SetSliceForceBalance3D(mBase, tempFS, False, MyWidth3D)
                For i = 1 To nPoints
                    ind = i - 1
                    Slices(i).EiL = Slices(ind).EiR
                    Slices(i).TL = Slices(ind).TR
                    Slices(i).SetSliceForceBalance3D(mBase, tempFS, False, MyWidth3D)
                Next
                IterateSlicesX3D = Slices(nPoints).EiR
                Ti = Slices(nPoints).TR

            Else
                Slices(nPoints).SetSliceForceBalance3D(mBase, tempFS, True, MyWidth3D)
                For i = nPoints - 1 To 0 Step -1
                    ind = i + 1
                    Slices(i).EiR = Slices(ind).EiL
                    Slices(i).TR = Slices(ind).TL
                    Slices(i).SetSliceForceBalance3D(mBase, tempFS, True, MyWidth3D)
                Next
                IterateSlicesX3D = Slices(0).EiL
                Ti = Slices(0).TL

            End If

        End Function

        ''' <summary>
        ''' 3D passive march with the same order and hand-over as IterateSlicesXpassive, passing
        ''' MyWidth3D to each slice.
        ''' </summary>
        Function IterateSlicesXpassive3D(ByRef ForceIsOnLeftB As Boolean, ByRef mBase As Integer, ByRef tempFS As Double, ByRef Ti As Double, ByRef MyWidth3D As Double) As Double

            Dim i As Integer
            Dim nPoints As Integer
            Dim ind As Integer
            nPoints = Slices.GetUpperBound(0)

            If Not ForceIsOnLeftB Then
                Slices(0).SetSliceForceBalancePassive3D(mBase, tempFS, False, MyWidth3D)
                For i = 1 To nPoints
                    ind = i - 1
                    Slices(i).EiL = Slices(ind).EiR
                    Slices(i).TL = Slices(ind).TR
                    Slices(i).SetSliceForceBalancePassive3D(mBase, tempFS, False, MyWidth3D)
                Next
                IterateSlicesXpassive3D = Slices(nPoints).EiR
                Ti = Slices(nPoints).TR

            Else
                Slices(nPoints).SetSliceForceBalancePassive3D(mBase, tempFS, True, MyWidth3D)
                For i = nPoints - 1 To 0 Step -1
                    ind = i + 1
                    Slices(i).EiR = Slices(ind).EiL
                    Slices(i).TR = Slices(ind).TL
                    Slices(i).SetSliceForceBalancePassive3D(mBase, tempFS, True, MyWidth3D)
                Next
                IterateSlicesXpassive3D = Slices(0).EiL
                Ti = Slices(0).TL

            End If

        End Function

        ''' <summary>
        ''' Sign convention that each slice balance receives. Changing side or switching between
        ''' active and passive flips it, and changing both keeps it.
        ''' </summary>
        Function ReturnMbase(ByRef ForceIsOnLeftB As Boolean, ByRef ForceIsActiveB As Boolean) As Integer
            If ForceIsActiveB Then
                If ForceIsOnLeftB Then
                    ReturnMbase = 1
                Else
                    ReturnMbase = -1
                End If
            Else
                If ForceIsOnLeftB Then
                    ReturnMbase = -1
                Else
                    ReturnMbase = 1
                End If
            End If
        End Function
        ''' <summary>
        ''' Dispatches on the interslice function type. Only type 0, a single constant angle, is
        ''' implemented.
        ''' </summary>
        Sub SetIntersliceFunctions(ByRef MyType1 As Integer, ByRef IsActiveB As Boolean, ByRef ForceIsOnLeftB As Boolean, ByRef tanD As Double)
            Select Case MyType1
                Case 0
                    SetIntersliceFunctionsOneAngle(tanD, ForceIsOnLeftB, IsActiveB)
            End Select

        End Sub

        ''' <summary>
        ''' Flips tanD once more by side and mode. With the signs set in
        ''' CustomSurface_HorizontalForce, every case ends as +|tanD|: for example tanD = -0.3 gives
        ''' ActD = 0.3 on both faces of every slice.
        ''' </summary>
        Sub SetIntersliceFunctionsOneAngle(ByRef tanD As Double, ByRef ForceIsOnLeftB As Boolean, ByRef IsActiveB As Boolean)
            Dim i As Integer
            Dim ActD As Double
            Dim nPoints As Integer
            nPoints = Slices.GetUpperBound(0)

            If Not ForceIsOnLeftB Then
                If IsActiveB Then
                    ActD = tanD
                Else
                    ActD = -tanD

                End If
            Else
                If IsActiveB Then
                    ActD = -tanD
                Else
                    ActD = tanD
                End If
            End If
            For i = 0 To nPoints
                Slices(i).MP_F_xL = ActD
                Slices(i).MP_F_xR = ActD
            Next



        End Sub

#End Region

    End Class


End Module

' Searches for the critical passive failure surface and evaluates a single trial surface by the
' Morgenstern-Price routine. The parameterless-side entry point prepares the search settings on
' SL, the limits and the ground arrays, then the overload fixes which end of the surface is
' searched and hands off to AnalyzePassiveSurfaceAutoIterationFull.
' AnalyzeSlopeStabilityCaseSoilOnly builds slices for one surface, then adds water, loads, reduced
' base strengths, wall forces and an optional active thrust before solving.
' SurfacePointIsWithinActiveWall reports which active wall, if any, spans a given x. The methods
' share instance state such as SL, Slices, YlimMIN/YlimMax, DR_Side and the option flags.
Imports HelixPile.MOD_SlopeStabl

Partial Module MOD_SlopeActivePassive
   Partial Public Class CriticalFailureSearch
      Inherits SlidingSurface


      '-------------------
      '----- variables needed

      Public Sub AnalyzeSlopeStabilityCaseSoilOnly(ByRef MyN As Integer,
                                               ByRef DS As DesignSection,
                                               ByRef tempUserCode As General_SoilCode, ByRef DR_Side As Integer,
                                               ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SS As SlopeSearch, ByRef SLP As SlopePoint,
                                               ByRef R As Double, ByRef Windex As Integer, ByRef UserSoilCase1 As Integer, ByRef Xground() As Double, ByRef Zground() As Double,
                                               ByRef UseCustomLineMode As Boolean, ByRef CustomFailureSurface As ModBorings.SurfaceLine, ByRef UseSlopeCodeB As Boolean,
                                               ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef OptForceCustomSurface As Boolean,
                                               ByRef OptConsiderActiveLoad As Boolean, ByRef FXact As Double, ByRef FZact As Double, ByRef Zact As Double, ByRef Xact As Double, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep)

         ' Holds one case in S(0), filled by ReturnSlopeCodeCase, which also sets NOT_X1_Passive
         ' by reference; both are passed to the slice and load steps below.
         Dim temSlopeCase As New General_SoilCode(0)
         '-----------determine if cut slope is present
         Dim NOT_X1_Passive As Boolean
         temSlopeCase.S(0) = ReturnSlopeCodeCase(MyN, tempUserCode, UserSoilCase1, DS, SS, NOT_X1_Passive)

         '---- check for stratigraphy
         Dim MUST_UseX As Boolean = False

         ' Reset on every call so a factor from an earlier trial surface does not carry into this
         ' one.
         MP_CorrectionFactorUnblancedX = 1.0#
         ' Only the passive type (1) switches on side water and load moments; types 0 and 2 leave
         ' both options as they were.
         Select Case SS.Type
            Case 1 ' passive
               OptionIncludeWaterOnSides = True
               OptionIncludeMomentsOnLoads = True
            Case 0 'active
            Case 2 ' drivin
         End Select


         '----- provide slicing limits
         Me.R = R
         ' Radius and driving side are stored on the instance before slicing so this trial's
         ' geometry travels with Me into the later calls.
         Me.DR_Side = DR_Side
         SetSlicesCustomLimits(MyN, DR_Side, DS, MyB, MySoils, SS, SLP, R, Windex, tempUserCode, OptionIncludeWaterOnSides,
                               Xground, Zground, UseCustomLineMode, CustomFailureSurface, UseSlopeCodeB, False, 1.0#,
                               OptForceCustomSurface, P3, True)
         '------------- check for tension crack (zwater = ZwaterOriginal)
         Qy_Slice(MyN, YlimMIN, YlimMax, Me, SS, DS, temSlopeCase, DR_Side, 0, False, 1.0#, NOT_X1_Passive, SLP, P3)
         ' Only type 3 forces MUST_UseX, which is handed to the Morgenstern-Price routine; every
         ' other type keeps False.
         If SS.Type = 3 Then MUST_UseX = True

         MP_CalculateMXwater(Me)

         MP_LoadsAddQX_MFX(MyN, DR_Side, DS.LineLoads, DS.Surcharges, Slices, DS, temSlopeCase, NOT_X1_Passive, 0,
                           SLP, y3Dmin, y3Dmax, P3.Footings, P3)
         ReduceSliceBaseParametersForCombinationFS_RES(Slices, DS, MyN, tempUserCode, NOT_X1_Passive, temSlopeCase)

         MP_PlaceActiveWallFxFyMXY(Me, DS, MyN, tempUserCode, MySoils, MyB, SS, SLP, UseSlopeCodeB, MyScratch, OptRecordScratch, P3)


         ' The active thrust goes on the slice at the driving end with its horizontal force
         ' negated: DR_Side -1 and FXact 50 put -50 on the last slice, while DR_Side 1 puts it on
         ' slice 0.
         If OptConsiderActiveLoad = True Then
            '--- starting force
            If DR_Side <= 0 Then
               Slices(Slices.GetUpperBound(0)).Force_GenerateMomentsForcesXYToSlices(-1 * FXact, FZact, Xact, Zact, DR_Side, True, True)

            Else
               Slices(0).Force_GenerateMomentsForcesXYToSlices(-1 * FXact, FZact, Xact, Zact, DR_Side, True, True)
            End If

         End If

         ' Cleared before solving so the flag reflects only this solution.
         FSrotExists = False

         Slope_MorgensternPrice(MyN, DS, Me, SS, MyB, DR_Side, SLP, YlimMIN, YlimMax, DS.ProjectInfo.UnitSystem, MySoils, tempUserCode, MUST_UseX)


      End Sub
      ''' <summary>
      ''' Returns the index of the first wall active at stage MyN whose gap, between the last point
      ''' of SurfaceL and the first point of SurfaceR, strictly contains x; returns -1 when no wall
      ''' does.
      ''' </summary>
      Public Shared Function SurfacePointIsWithinActiveWall(ByRef x As Double, ByRef MyN As Integer, ByRef DS As DesignSection) As Integer
         '-------------determine if the surface is in active mode
         Dim xRound As Double = Math.Round(x, 4)
         ' The bound is inclusive, so GetNumberOfWalls itself is checked, and the lowest matching
         ' index wins.
         For J = 0 To DS.GetNumberOfWalls
            ' Values are compared after rounding to 4 decimals with strict inequalities: with
            ' SurfaceL ending at 10.0 and SurfaceR starting at 12.5, x = 10.00004 rounds to 10.0
            ' and is outside, while x = 11 returns J.
            If DS.Staging(J).S(MyN).AnyWallIsActive = True AndAlso (xRound > Math.Round(DS.Staging(J).S(MyN).SurfaceL(DS.Staging(J).S(MyN).SurfaceL.GetUpperBound(0)).X, 4) And xRound < Math.Round(DS.Staging(J).S(MyN).SurfaceR(0).X, 4)) Then
               Return J
            End If
         Next
         Return -1
      End Function
      Public Sub AnalyzePassiveSurfaceAutoIteration(ByRef MyN As Integer, ByRef DS As DesignSection,
                                                    ByRef MyB As Boring, ByRef MySoils As List(Of Soil),
                                                    ByRef SF As SlidingSurface, ByRef TXT_Up As TextBox, ByRef MyFRM As FormMainNew, ByRef OptAllowTensionCrack As Boolean,
                                                    ByRef OptRefreshForm As Boolean, ByRef RS_Side As Integer, ByRef OptUseEQK As Boolean, ByRef OptUseCustomSurface As Boolean, ByRef P3 As Project3D_Deep,
                                                    ByRef Windex As Integer)

         '--------- get failure surfae based on the new method

         ThrustIsCalculated = False
         ' Thrust state is cleared so a result from a previous search is not reused.
         FX = 0.0#

         Dim tempUserCode = New General_SoilCode
         Reset_SoilCode(tempUserCode)
         Dim UserSoilCode As Integer
         UserSoilCode = DS.Return_CurrentUserSoilCode()
         DS.Return_TempUserCode(MyN, UserSoilCode, tempUserCode)

         '---- the sle
         SL = DS.SlopeSR(0)
         ' Both auto increments start from the same MyDXstart.
         SL.AUTO_DXi = MyDXstart
         SL.AUTO_DYi = MyDXstart
         SL.AUTO_nP = nPoints
         ' Only tightens the slice width: DX 1.0 with DXslice 0.5 gives 0.5; DXslice of zero or
         ' less leaves DX alone.
         If DXslice > 0 Then SL.DX = Math.Min(SL.DX, DXslice)
         SL.AUTO_MaxIter = 1000

         SetOutOfPlane3Dlimits(MyN, DS.Staging(0).MyWall, DS, SL, P3)

         ' Copies taken after SetOutOfPlane3Dlimits so they carry its limits, and so changes the
         ' callee makes through its ByRef y3D arguments do not write back into YlimMIN/YlimMax.
         Dim tempA As Double = YlimMIN
         Dim tempB As Double = YlimMax

         Dim Xground() As Double = Nothing, Zground() As Double = Nothing
         Call SetGroundSurfaceArray(MyN, DS, Xground, Zground, True)
         ' Slope code B is always off from this entry point.
         AnalyzePassiveSurfaceAutoIteration(MyN, DS, tempUserCode, MyB, MySoils, SF, TXT_Up, UserSoilCode, Xground, Zground, False, tempA, tempB,
                                            MyFRM, OptAllowTensionCrack, OptRefreshForm, RS_Side, OptUseEQK, OptUseCustomSurface, P3, Windex)
      End Sub
      Public Sub AnalyzePassiveSurfaceAutoIteration(ByRef MyN As Integer, ByRef DS As DesignSection,
                                                    ByRef tempUserCode As General_SoilCode,
                                                    ByRef MyB As Boring, ByRef MySoils As List(Of Soil),
                                                    ByRef SF As SlidingSurface, ByRef TXT_Up As TextBox,
                                                    ByRef UserSoilCase1 As Integer,
                                                    ByRef Xground() As Double, ByRef Zground() As Double,
                                                    ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double,
                                                    ByRef MyFRM As FormMainNew,
                                                    ByRef OptAllowTensionCrack As Boolean,
                                                    ByRef OptRefreshForm As Boolean, ByRef RS_Side As Integer, ByRef OptUseEQK As Boolean, ByRef OptUseCustomSurface As Boolean, ByRef P3 As Project3D_Deep,
                                                    ByVal Windex As Integer)


         ' One end is pinned at PTbase.X and the other searched between XlimitMIN and XlimitMAX:
         ' RS_Side 1 fixes the left end and searches the right, RS_Side 0 or negative does the
         ' reverse.
         If RS_Side <= 0 Then
            SL.AUTO_XLmin = XlimitMIN
            SL.AUTO_XLmax = XlimitMAX
            SL.AUTO_XRmax = PTbase.X
            SL.AUTO_XRmin = PTbase.X
         Else
            SL.AUTO_XLmax = PTbase.X
            SL.AUTO_XLmin = PTbase.X
            SL.AUTO_XRmin = XlimitMIN
            SL.AUTO_XRmax = XlimitMAX
         End If

         SL.AUTO_Use = True
         ' Type 1 is the passive case that turns on side water and load moments in
         ' AnalyzeSlopeStabilityCaseSoilOnly.
         SL.Type = 1
         ' The driving side is opposite the resisting side, so RS_Side 1 gives DR_Side -1.
         Me.DR_Side = -RS_Side

         Dim SlopeSurface As New ModBorings.SurfaceLine
         ' With a custom surface, the first custom slope surface of stage 0 at MyN is used;
         ' otherwise an empty SurfaceLine is passed.
         If OptUseCustomSurface = True Then
            AnalyzePassiveSurfaceAutoIterationFull(MyN, DS, tempUserCode, RS_Side,
                                           MyB, MySoils, Windex, SF, TXT_Up, UserSoilCase1, DS.UseCustomLineMode, Xground, Zground, UseSlopeCodeB,
                                           y3Dmin, y3Dmax, MyFRM, OptAllowTensionCrack, OptRefreshForm, OptUseEQK, OptUseCustomSurface,
                                           DS.Staging(0).S(MyN).CustomSlopeSurface(0), P3)
         Else
            AnalyzePassiveSurfaceAutoIterationFull(MyN, DS, tempUserCode, RS_Side,
                                           MyB, MySoils, Windex, SF, TXT_Up, UserSoilCase1, DS.UseCustomLineMode, Xground, Zground, UseSlopeCodeB,
                                           y3Dmin, y3Dmax, MyFRM, OptAllowTensionCrack, OptRefreshForm, OptUseEQK, OptUseCustomSurface,
                                           New ModBorings.SurfaceLine, P3)
         End If


         ' Called only after the full search returns, so SF receives this instance's state from
         ' the finished search.
         Copy(Me, SF)

      End Sub
   End Class

End Module

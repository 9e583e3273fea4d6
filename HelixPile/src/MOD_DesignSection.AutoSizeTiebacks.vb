' Supports the design section's 3D finite-element, pile-cap and tieback work. It builds a 3D
' finite-element model with one flat ground surface and one water surface per stage, checks
' whether footing features are enabled, computes footing loads and an envelope of pile-cap
' results, and sizes tieback free lengths. AutoSizeTiebackSupports writes free lengths straight
' into the supports. MinLengthTiebackSupports applies the same pressure-wedge formula to the left
' wall and an optional right wall, but only returns per-support minima in an array. Both tieback
' routines first collect Type 0 supports whose WallIndexEnd is below zero, use an unfactored copy
' of the first user soil code, and pick the stage with the largest level difference across each
' wall.
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_BoringClass
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_Footings
Imports HelixPile.MOD_HelicalPileResults
Imports HelixPile.MOD_LoadGroup
Imports HelixPile.MOD_PileClass
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_Supports
Imports HelixPile.MOD_WallResults
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_StageHolders
Imports HelixPile.MODprojectInfo
Imports HelixPile.MODsoils

Partial Module MOD_DesignSection
  Partial Public Class DesignSection



    'Finite Element

    'PILE CAP RESULTS

    Public Sub ImportModelinSystematicFEMSinglePile(ByRef dsindex As Integer)
      ' The model takes the g value of the first design section's first-stage water, scaled by
      ' ConvG, plus the stage count; it is then tied to Project3D and to this section's index,
      ' stored as text.
      systematicFEMmodel = New systematicFEMmodel3D(Project3D.DesignSections(0).Staging(0).Water.g * Project3D.GeneralInfo.ConvG, Nstages)
      systematicFEMmodel.project = Project3D
      systematicFEMmodel.DSindex = CStr(dsindex)
      ' The project's 3D stage property list is cleared and rebuilt from the model's own stage
      ' properties, so each stage ends up with the Krylov algorithm and a relative substep
      ' tolerance of 0.03.
      systematicFEMmodel.project.FEM3d_stageproperties.Clear()
      For i As Integer = 0 To systematicFEMmodel.Stage_Properties.Count - 1
        systematicFEMmodel.Stage_Properties(i).Algorithm = systematicFEMmodel.Stage_Properties(i).algorithm_krylov
        systematicFEMmodel.Stage_Properties(i).FE_SubStepRelativeTolerance = 0.03
        systematicFEMmodel.project.FEM3d_stageproperties.Add(systematicFEMmodel.Stage_Properties(i))
      Next
      ' An upper bound of Nstages gives Nstages + 1 slots, one for each stage 0 through Nstages,
      ' matching the stage loops below.
      systematicFEMmodel.CphiReductionResults = New Double(Nstages) {}

      Dim xmin, xmax, y_min As Double
      xmin = ProjectInfo.Left
      xmax = ProjectInfo.Right
      y_min = ProjectInfo.Bottom

      ' The box is as wide in y as in x and is centred on y = 0. With Left 0 and Right 100, y runs
      ' from -50 to 50, while z starts at ProjectInfo.Bottom.
      Dim ymin As Double = -(ProjectInfo.Right - ProjectInfo.Left) / 2
      Dim ymax As Double = (ProjectInfo.Right - ProjectInfo.Left) / 2
      systematicFEMmodel.addBoxDimensions(xmin, ymin, y_min, xmax, ymax)

      ' One flat ground surface is made per stage and added in stage order, so the list index
      ' equals the stage number. Its elevation is EL(1) of the boring found at the box's mid x for
      ' that stage.
      For s As Integer = 0 To Nstages
        Dim mysurface As New FEsurface3D
        Dim MyB As Boring = BoringAtX((xmin + xmax) / 2, s, Project3D.Soils)

        mysurface.addHorizontalBaseSurface(xmin, xmax, ymin, ymax, y_min, MyB.EL(1))
        mysurface.generateLocationMesh()
        systematicFEMmodel.StageSurfaces.Add(mysurface)
      Next
      systematicFEMmodel.DryAnalysis = False

      ' Water surfaces follow the same pattern: each is flat at the water elevation at mid x for
      ' its stage and is stored in stage order.
      For s As Integer = 0 To Nstages
        Dim mysurface As New FEsurface3D
        Dim waterLevel As Double = Water_EL(s, (xmin + xmax) / 2, Me, 0)

        mysurface.addHorizontalBaseSurface(xmin, xmax, ymin, ymax, y_min, waterLevel)
        mysurface.generateLocationMesh()
        systematicFEMmodel.WaterSurfaces.Add(mysurface)
      Next

      ' Soil layers come only from the stage-0 boring at mid x; each pile support is then added
      ' with this section passed along.
      Dim MB As Boring = BoringAtX((xmin + xmax) / 2, 0, Project3D.Soils)
      systematicFEMmodel.InputHorizontalLayers(MB)
      For i As Integer = 0 To PileSupports.Count - 1
        systematicFEMmodel.addPile(Me, PileSupports(i))
      Next i

    End Sub

    ''' <summary>
    ''' Returns True, with a message in temps, when footings exist, DaldaDexanalysisMode is
    ''' positive, and either pile groups are not enabled or pile rafts are not enabled while some
    ''' footing is flagged TreatAsPileRaft. Otherwise nothing is assigned, so the Boolean default
    ''' False comes back and temps keeps its value.
    ''' </summary>
    Function Warnforcaps(ByRef temps As Object) As Boolean
      If Footings.Count > 0 And DaldaDexanalysisMode > 0 Then
        If Not EnablePileGroups Then
          temps = "Pile cap module not enabled. Please contact sales@vendor.example to purchase."
          Return True
        End If
        If Not EnablePileRafts Then
          ' The first footing flagged as a pile raft ends the scan.
          For Each FTG As Footing In Footings
            If FTG.TreatAsPileRaft Then
              temps = "Pile raft module not enabled. Please contact sales@vendor.example to purchase. "
              Return True
            End If
          Next FTG
        End If

      End If
    End Function

    ''' <summary>
    ''' Each load group of each footing computes its loads for all stages, with this section and -1
    ''' passed in; the results stay in the load groups.
    ''' </summary>
    Public Sub CalculateFootingLoads()
      For Each FTG As Footing In Footings
        For Each LD As LoadGroup In FTG.MyLoads
          LD.CalculateAllLoadsAllStages(Me, -1)
        Next LD
      Next FTG
    End Sub

    ''' <summary>
    ''' Every envelope field is zeroed first. As a result, a negative per-footing value shows as 0
    ''' in the summary, and an empty Footings list leaves zeros everywhere except Pmax.
    ''' </summary>
    Public Sub CalculatePileCapSummary()
      PileCapPileSummary.Vxmax = 0
      PileCapPileSummary.Vymax = 0
      PileCapPileSummary.Mxmax = 0
      PileCapPileSummary.Mymax = 0
      PileCapPileSummary.Dxmax = 0
      PileCapPileSummary.Dymax = 0
      PileCapPileSummary.Dmax = 0
      PileCapPileSummary.Vmax = 0
      PileCapPileSummary.Mmax = 0
      PileCapPileSummary.Dmax = 0
      PileCapPileSummary.Pmax = 0.0#
      PileCapPileSummary.Pmin = 0.0#
      PileCapPileSummary.MxMaxCap = 0
      PileCapPileSummary.MyMaxCap = 0
      For Each FTG As Footing In Footings
        ' Each footing's own summary is refreshed before its values are read into the section-wide
        ' maxima.
        FTG.RES.CalculatePileCapSummary(FTG)
        PileCapPileSummary.Dxmax = Math.Max(PileCapPileSummary.Dxmax, FTG.RES.PileCapPileSummary.Dxmax)
        PileCapPileSummary.Dymax = Math.Max(PileCapPileSummary.Dymax, FTG.RES.PileCapPileSummary.Dymax)
        PileCapPileSummary.Dmax = Math.Max(PileCapPileSummary.Dmax, FTG.RES.PileCapPileSummary.Dmax)
        PileCapPileSummary.Mxmax = Math.Max(PileCapPileSummary.Mxmax, FTG.RES.PileCapPileSummary.Mxmax)
        PileCapPileSummary.Mymax = Math.Max(PileCapPileSummary.Mymax, FTG.RES.PileCapPileSummary.Mymax)
        PileCapPileSummary.Mmax = Math.Max(PileCapPileSummary.Mmax, FTG.RES.PileCapPileSummary.Mmax)
        PileCapPileSummary.MxMaxCap = Math.Max(PileCapPileSummary.MxMaxCap, FTG.RES.PileCapPileSummary.MxMaxCap)
        PileCapPileSummary.MyMaxCap = Math.Max(PileCapPileSummary.MyMaxCap, FTG.RES.PileCapPileSummary.MyMaxCap)
        PileCapPileSummary.Vxmax = Math.Max(PileCapPileSummary.Vxmax, FTG.RES.PileCapPileSummary.Vxmax)
        PileCapPileSummary.Vymax = Math.Max(PileCapPileSummary.Vymax, FTG.RES.PileCapPileSummary.Vymax)
        PileCapPileSummary.Pmax = Math.Max(PileCapPileSummary.Pmax, FTG.RES.PileCapPileSummary.Pmax)
      Next FTG
      ' The combined values are formed after the loop. The Dmax gathered in the loop is replaced
      ' here by the larger of Dxmax and Dymax, while Mmax keeps the per-footing Mmax as one of its
      ' candidates.
      PileCapPileSummary.Vmax = Math.Max(PileCapPileSummary.Vxmax, PileCapPileSummary.Vymax)
      PileCapPileSummary.Mmax = Math.Max(PileCapPileSummary.Mmax, Math.Max(PileCapPileSummary.Mxmax, PileCapPileSummary.Mymax))
      PileCapPileSummary.MmaxCAP = Math.Max(PileCapPileSummary.MxMaxCap, PileCapPileSummary.MyMaxCap)
      PileCapPileSummary.Dmax = Math.Max(PileCapPileSummary.Dxmax, PileCapPileSummary.Dymax)
      ' Pmax is floored at 1, so when every footing has Pmax 0.4, or there are no footings at all,
      ' the summary reports 1.
      PileCapPileSummary.Pmax = Math.Max(PileCapPileSummary.Pmax, 1)

    End Sub

    ''' <summary>
    ''' Sets Lfree on each Type 0 support that is attached to a single wall (WallIndexEnd below
    ''' zero) and not tied to a heel block. Method chooses between two approaches: the
    ''' pressure-wedge formula with a PYmin factor, or a soil-based limit elevation that the tieback
    ''' must reach along its inclination.
    ''' </summary>
    Public Sub AutoSizeTiebackSupports(ByRef SL As List(Of Soil), ByRef MyB As Boring, ByRef Method As Integer, ByRef UseCustomLineMode As Boolean, ByRef P3 As Project3D_Deep)
      Dim j, i, LS, LL As Integer
      Dim talist() As Integer

      Dim Lfree, ALPHA, AlphaFree As Double
      Dim m As Integer
      Dim Hwall, PY, PX, Hw_temp, max_Hwth, max_EL, max_Hw, phi, Cexp As Double
      Dim EL1, EL2, Hwth As Double

      Dim MaxH, Hb As Double            'heights
      Dim TAind As Integer              'index
      Dim PYmin As Double               'factor for maximum pressure
      Dim Lfreemin As Double            'minimum support length free length
      Dim MySoilCodeNew As General_SoilCode
      'initialize
      Try
        ' If Supports is Nothing, the Count call throws and LS becomes -1, so the routine does
        ' nothing.
        LS = Me.Supports.Count - 1
      Catch ex As Exception
        LS = -1
      End Try

      If LS >= 0 Then
        TAind = -1
        For i = 0 To LS
          If Me.Supports(i).Type = 0 Then
            If Me.Supports(i).WallIndexEnd < 0 Then
              TAind = TAind + 1
              ' talist grows by one slot for each qualifying support and holds indexes into
              ' Supports.
              ReDim Preserve talist(TAind)
              talist(TAind) = i
            End If
          End If
        Next i
        If TAind >= 0 Then
          'calculate
          PYmin = 0.2
          ' The default minimum free length is 15. For UnitSystem above 1 it becomes 5 scaled by
          ' the ratio of the UnitConvert length factors, rounded to three decimals.
          Lfreemin = 15.0#
          If ProjectInfo.UnitSystem > 1 Then
            Lfreemin = 5.0# * UnitConvert(ProjectInfo.UnitSystem - 1).L / UnitConvert(1).L
            Lfreemin = Math.Round(Lfreemin, 3)
          End If

          MySoilCodeNew = New General_SoilCode
          MySoilCodeNew.ResetCases(0)


          ' Case 0 of the first user soil code is cloned and every partial factor is set to 1, so
          ' the soil read below carries its plain, unfactored properties.
          MySoilCodeNew.S(0) = UserSoilCodes(0).S(0).Clone
          MySoilCodeNew.S(0).F_ANCH_P = 1#
          MySoilCodeNew.S(0).F_ANCH_T = 1#
          MySoilCodeNew.S(0).F_C = 1#
          MySoilCodeNew.S(0).F_EQ = 1#
          MySoilCodeNew.S(0).F_Fr = 1#
          MySoilCodeNew.S(0).F_LP = 1.0#
          MySoilCodeNew.S(0).F_LV = 1.0#
          MySoilCodeNew.S(0).F_Su = 1.0#
          MySoilCodeNew.S(0).F_Wall = 1.0#
          MySoilCodeNew.S(0).F_gDSTAB = 1#
          MySoilCodeNew.S(0).F_gSTAB = 1.0#
          MySoilCodeNew.S(0).F_RES = 1.0#
          Dim SoilBasedLimitEL_AT As Boolean = False
          Dim EL_At_Limit As Double = 0.0#
          Select Case Method
            Case 0                                      '0 - Terzaghi & Peck (1967)
              PYmin = 0.2
            Case 1                                      '1 - Terzaghi & Peck (1967)_Diaphragm walls
              PYmin = 0.15
            Case 2
              ' Case 2 takes the elevation of the first boring layer whose soil has SoilType 5. If
              ' no such layer exists, the flag stays False and the formula runs with PYmin 0.2.
              For j = 1 To MyB.Nlayers
                If SL(MyB.MyLayers(j).LayerIndx).SoilType = 5 Then
                  EL_At_Limit = MyB.MyLayers(j).EL
                  SoilBasedLimitEL_AT = True
                  Exit For
                End If
              Next j
            Case 3
              SoilBasedLimitEL_AT = True
              EL_At_Limit = Me.AutoTiebackZuser
            Case 4
              ' Only the first wall's staging is scanned. With stage accelerations EQ_ax of 0.1
              ' and -0.2 in use, EQ_axmax is 0.2 and PYmin = 0.2 × 1.3 = 0.26.
              Dim EQ_axmax As Double = 0.0#
              For j = 0 To GetNumberOfStages()
                If Staging(0).S(j).EQ_Use Then
                  EQ_axmax = Math.Max(EQ_axmax, Math.Abs(Staging(0).S(j).EQ_ax))
                End If
              Next j
              PYmin = 0.2 * (1 + 1.5 * EQ_axmax)
            Case 5
              PYmin = 0.2
            Case 6
              PYmin = 0.1
          End Select
          ' Any Method outside 0 to 6 keeps PYmin at 0.2. Each wall gets its own governing stage.
          ' Only max_Hwth is reset per wall; m, max_EL and max_Hw are always overwritten, because
          ' a level difference is never negative and so the first stage always passes the >= test.
          For K As Integer = 0 To GetNumberOfWalls()
            max_Hwth = 0.0#
            For j = 0 To GetNumberOfStages()
              ' The level difference is taken between the last point of SurfaceL and the first
              ' point of SurfaceR, and ties go to the later stage. max_EL is the lower of the two
              ' levels, and max_Hw is its height above the wall tip (Top - L), clamped at 0.
              LL = Staging(K).S(j).SurfaceL.GetUpperBound(0)
              EL1 = Math.Max(Staging(K).S(j).SurfaceL(LL).Y, Staging(K).S(j).SurfaceR(0).Y)
              EL2 = Math.Min(Staging(K).S(j).SurfaceL(LL).Y, Staging(K).S(j).SurfaceR(0).Y)
              Hwth = EL1 - EL2
              If Hwth >= max_Hwth Then
                max_Hwth = Hwth
                max_EL = EL2
                m = j
                max_Hw = Math.Max(EL2 - (Staging(K).MyWall.Top - Staging(K).MyWall.L), 0)
              End If

            Next j

            Hwall = Staging(K).MyWall.Top - Staging(K).MyWall.L
            ' The friction angle FR, in degrees, is read at the wall's x and tip elevation for the
            ' governing stage m, using the unfactored soil code.
            Dim myS As Soil = SoilAt_XYZ(m, Staging(K).MyWall.X, Hwall, Staging(K).S(m), MyB, Staging(K).MyWall, SL, MySoilCodeNew, False, Me, UseCustomLineMode, False, False, P3.Slabs, P3, 0)
            Dim PHI_RAD As Double = myS.FR * Math.PI / 180.0#

            ' For FR = 30°, AlphaFree = 45° - 15° = 30°.
            AlphaFree = Math.PI / 4.0# - PHI_RAD / 2.0#         'free earth angle

            phi = AlphaFree                                     'angle soil-wall

            For ii As Integer = 0 To TAind                      'step 2 - calculate
              i = talist(ii)
              If Supports(i).IsConnectedToHeelBlock = False Then
                If Me.Supports(i).WallIndexEnd < 0 Then
                  If Me.Supports(i).WallIndex = K Then
                    ALPHA = Me.Supports(i).Angle * Math.PI / 180.0#
                    Cexp = Staging(K).MyWall.W       '0.15
                    Hw_temp = max_Hw
                    ' Hb is the support's height above the lower surface in the governing stage.
                    Hb = Me.Supports(i).Z - max_EL

                    MaxH = max_Hwth
                    phi = AlphaFree                 'verify if required
                    If SoilBasedLimitEL_AT = False Then
                      ' cos²α / |cos α| equals |cos α|, so PY stays positive for any support
                      ' angle.
                      PY = Math.Cos(ALPHA) * Math.Cos(ALPHA) / Math.Abs(Math.Cos(ALPHA))
                      PX = Math.Sin(ALPHA)
                      ' Worked case: α = 15° and AlphaFree = 30° give PX 0.259 and PY 0.966, with
                      ' 0.966 / tan 30° = 1.673 and a denominator of 1.932. With MaxH 20, Hb 15
                      ' and Hw_temp 10, Lfree = 0.2 × 20 + 25 / 1.932 = 16.94, which is above the
                      ' minimum of 15.
                      Lfree = PYmin * MaxH + (Hb + Hw_temp) / (PX + PY / Math.Tan(phi))
                      Lfree = Math.Max(Lfree, Lfreemin)
                      Lfree = Math.Round(Lfree, 3)
                      Me.Supports(i).Lfree = Lfree
                    Else
                      ' Supports with sin α of 0.05 or less keep their Lfree, which also avoids
                      ' dividing by zero. Example: Z 95, limit 75 and α 30° give 20 / 0.5 = 40. No
                      ' minimum floor applies here, and a support below the limit elevation gets a
                      ' negative length and is left unchanged.
                      If Math.Sin(ALPHA) > 0.05 Then
                        Lfree = (Me.Supports(i).Z - EL_At_Limit) / (Math.Sin(ALPHA))
                        Lfree = Math.Round(Lfree, 3)
                        If Lfree >= 0.0# Then
                          Me.Supports(i).Lfree = Lfree
                        End If
                      End If
                    End If
                  End If
                End If
              End If
            Next ii
          Next K
        End If
      End If
    End Sub

    ''' <summary>
    ''' Uses the same wedge formula as AutoSizeTiebackSupports, but only for the left wall and, when
    ''' UseRightWall is set, the right wall, and never with soil-based limits. Supports are not
    ''' changed; the results go into LminResult.
    ''' </summary>
    Public Sub MinLengthTiebackSupports(ByRef SL As List(Of Soil), ByRef MyB As Boring, ByRef LminResult() As Double, ByRef UseCustomLineMode As Boolean, ByRef P3 As Project3D_Deep)
      Dim j, i, LS, tacount As Integer
      Dim talist() As Integer
      Dim Lfree, ALPHA, AlphaFree As Double
      Dim LL, LL2 As Integer
      Dim m, n As Integer
      Dim Hwall, PY, PX, Hw_temp, max_Hwth, max_Hwth2, max_EL, max_EL2, PHI_RAD, beta As Double
      Dim EL1, EL2, Hwth, Hwth2, max_Hw, Cexp As Double
      Dim MaxH, Hb, PhiR As Double
      Dim Hw_R As Double
      Dim beta_R As Double
      Dim PYmin As Double               'factor for maximum pressure
      Dim Lfreemin As Double            'minimum support length free length
      Dim MySoilCodeNew As General_SoilCode
      'initialize
      Try
        LS = Me.Supports.Count - 1
      Catch ex As Exception
        LS = -1
      End Try

      If LS >= 0 Then
        tacount = -1
        For i = 0 To LS
          If Me.Supports(i).Type = 0 Then
            If Me.Supports(i).WallIndexEnd < 0 Then
              tacount = tacount + 1
              ReDim Preserve talist(tacount)
              talist(tacount) = i
            End If
          End If
        Next i
        If tacount >= 0 Then
          'calculate
          PYmin = 0.2
          Lfreemin = 15.0#
          If ProjectInfo.UnitSystem > 1 Then
            Lfreemin = 5.0# * UnitConvert(ProjectInfo.UnitSystem - 1).L / UnitConvert(1).L
            Lfreemin = Math.Round(Lfreemin, 3)
          End If

          ' Builds the same unfactored copy of the first user soil code, here through the
          ' constructor taking 0 instead of ResetCases.
          MySoilCodeNew = New General_SoilCode(0)
          MySoilCodeNew.S(0) = UserSoilCodes(0).S(0).Clone
          MySoilCodeNew.S(0).F_ANCH_P = 1#
          MySoilCodeNew.S(0).F_ANCH_T = 1#
          MySoilCodeNew.S(0).F_C = 1#
          MySoilCodeNew.S(0).F_EQ = 1#
          MySoilCodeNew.S(0).F_Fr = 1#
          MySoilCodeNew.S(0).F_LP = 1.0#
          MySoilCodeNew.S(0).F_LV = 1.0#
          MySoilCodeNew.S(0).F_Su = 1.0#
          MySoilCodeNew.S(0).F_Wall = 1.0#
          MySoilCodeNew.S(0).F_gDSTAB = 1#
          MySoilCodeNew.S(0).F_gSTAB = 1.0#
          MySoilCodeNew.S(0).F_RES = 1.0#
          ' An AutoTiebackMethod of -1 selects PYmin 0.15; every other value uses 0.2.
          If Me.AutoTiebackMethod = -1 Then
            PYmin = 0.15
          End If
          ' The governing stage is found separately for each wall: m, with max_EL and max_Hw, for
          ' wall 0, and n, with max_EL2 and Hw_R, for wall 1. Both running maxima start at the
          ' Double default of 0, and ties go to the later stage.
          For j = 0 To GetNumberOfStages()
            LL = Staging(0).S(j).SurfaceL.GetUpperBound(0)
            EL1 = Math.Max(Staging(0).S(j).SurfaceL(LL).Y, Staging(0).S(j).SurfaceR(0).Y)
            EL2 = Math.Min(Staging(0).S(j).SurfaceL(LL).Y, Staging(0).S(j).SurfaceR(0).Y)
            Hwth = EL1 - EL2
            If Hwth >= max_Hwth Then
              max_Hwth = Hwth
              max_EL = EL2
              m = j
              max_Hw = Math.Max(EL2 - (Staging(0).MyWall.Top - Staging(0).MyWall.L), 0)
            End If

            If UseRightWall Then
              LL2 = Staging(1).S(j).SurfaceL.GetUpperBound(0)
              EL1 = Math.Max(Staging(1).S(j).SurfaceL(LL2).Y, Staging(1).S(j).SurfaceR(0).Y)
              EL2 = Math.Min(Staging(1).S(j).SurfaceL(LL2).Y, Staging(1).S(j).SurfaceR(0).Y)
              Hwth2 = EL1 - EL2
              If Hwth2 >= max_Hwth2 Then
                max_Hwth2 = Hwth2
                max_EL2 = EL2
                n = j
                Hw_R = Math.Max(EL2 - (Staging(1).MyWall.Top - Staging(1).MyWall.L), 0)
              End If
            End If

          Next j

          Hwall = Staging(0).MyWall.Top - Staging(0).MyWall.L
          Dim myS As Soil = SoilAt_XYZ(m, Staging(0).MyWall.X, Hwall, Staging(0).S(m), MyB, Staging(0).MyWall, SL, MySoilCodeNew, False, Me, UseCustomLineMode, False, False, P3.Slabs, P3, 0)

          PHI_RAD = myS.FR * Math.PI / 180.0#

          ' The right wall's friction angle is read the same way, at its own tip and governing
          ' stage n.
          If UseRightWall Then
            Dim Hwall_R As Double = Staging(1).MyWall.Top - Staging(1).MyWall.L

            Dim myS_R As Soil = SoilAt_XYZ(n, Staging(1).MyWall.X, Hwall_R, Staging(1).S(n), MyB, Staging(1).MyWall, SL, MySoilCodeNew, False, Me, UseCustomLineMode, False, False, P3.Slabs, P3, 0)
            PhiR = myS_R.FR * Math.PI / 180.0#
          End If
          ' Because the parameter is ByRef, the caller receives this new array, with one entry per
          ' support; -1 marks supports that get no computed length.
          ReDim LminResult(Supports.Count - 1)

          For i = 0 To Supports.Count - 1
            LminResult(i) = -1
          Next i
          AlphaFree = Math.PI / 4.0# - PHI_RAD / 2.0#         'free earth angle
          beta = AlphaFree                                    'angle soil-wall
          If UseRightWall Then
            beta_R = Math.PI / 4.0# - PhiR / 2.0#
          End If
          For ii As Integer = 0 To tacount                   'step 2 - calculate
            i = talist(ii)                                   'assume support always defined for a single wall
            If Me.Supports(i).IsConnectedToHeelBlock = False Then
              If Me.Supports(i).WallIndexEnd < 0 Then
                ALPHA = Me.Supports(i).Angle * Math.PI / 180.0#   'angle support wall

                If Me.Supports(i).WallIndex = 0 Then
                  Cexp = Staging(0).MyWall.W       '0.15
                  Hw_temp = max_Hw
                  Hb = Me.Supports(i).Z - max_EL
                  MaxH = max_Hwth
                  beta = AlphaFree                 'verify if required
                ElseIf Me.Supports(i).WallIndex = 1 Then
                  Cexp = Staging(1).MyWall.W       '0.15
                  Hw_temp = Hw_R
                  Hb = Me.Supports(i).Z - max_EL2
                  MaxH = max_Hwth2
                  beta = beta_R                    'verify if required
                End If
                ' This is the same expression and the same 15 (or unit-scaled 5) floor as in
                ' AutoSizeTiebackSupports; only the source of PYmin differs, so the worked case
                ' there also gives 16.94 here when PYmin is 0.2.
                PY = Math.Cos(ALPHA) * Math.Cos(ALPHA) / Math.Abs(Math.Cos(ALPHA))
                PX = Math.Sin(ALPHA)
                Lfree = PYmin * MaxH + (Hb + Hw_temp) / (PX + PY / Math.Tan(beta))
                Lfree = Math.Max(Lfree, Lfreemin)
                Lfree = Math.Round(Lfree, 3)
                Lfree = Math.Round(Lfree, 3)
                LminResult(i) = Math.Round(Lfree, 3)
              End If                                        'support exist
            End If                                          'Connected support is not connected to heel block
          Next ii
        End If
      End If

    End Sub


  End Class
End Module

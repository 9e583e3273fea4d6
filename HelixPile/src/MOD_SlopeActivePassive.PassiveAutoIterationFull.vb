' Searches for the passive-side slip surface with the lowest horizontal force for stage MyN and
' stores that force in FX. When a custom surface is requested it is scored once. Otherwise a
' coarse grid of left and right end positions is scored through
' ExamineSlidingSurfaceToExistingAutoPassive. The best grid polyline then seeds a pattern search
' that moves one vertex at a time, keeps moves that lower the CustomSurface_HorizontalForce
' result, and halves step sizes when no direction helps. SF receives this object's state as the
' best improves. GenerateReasonableTrialCustomSurface builds a fresh trial line and delegates to
' GenerateReasonableTrialSurface.
Partial Module MOD_SlopeActivePassive

    Partial Public Class CriticalFailureSearch
        Inherits SlidingSurface

        ''' <summary>
        ''' Results leave through FX, ThrustIsCalculated, SlopeStabIsCalculated, SF,
        ''' SLPtrial.FSrotExists and the stage SLPcrit marker. Most other ByRef arguments are only
        ''' passed on to the scoring routines.
        ''' </summary>
        Sub AnalyzePassiveSurfaceAutoIterationFull(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef RS_Side As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef Windex As Integer, ByRef SF As SlidingSurface, ByRef TXT_Up As TextBox, ByRef UserSoilCase1 As Integer, ByRef UseCustomLineMode As Boolean, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef MyFRM As FormMainNew, ByRef OptAllowTensionCrack As Boolean, ByRef OptRefreshForm As Boolean, ByRef OptUseEQK As Boolean, ByRef OptUseCustomSurface As Boolean, ByRef SLL As SurfaceLine, ByRef P3 As Project3D_Deep)

            TypeDescribe = "Automatic-MonteCarlo search"
            Dim PTbaseX As Double = 0

            Dim CalcSurface As Boolean = True
            Dim x_Shift As Boolean
            Dim Z_Shift As Boolean
            Dim LD_Side As Boolean
            Dim RD_Side As Boolean
            ' An RS_Side of zero or below sets RD_Side and a positive value sets LD_Side. DR_Side,
            ' set a little further down, is the negation of RS_Side and decides which far vertex
            ' ends a pass early.
            If RS_Side <= 0 Then RD_Side = True Else LD_Side = True

            Dim DR_Min As Double = 1.0 - RC_Side
            Dim MinThrust As Double = 0.0
            Dim FX_L_ITER As Double = 0.0
            Dim ThrustDepth As Double
            Dim SLPtrial As SlopePoint

            Dim SLLa As New SurfaceLine
            Dim SS_Rupt As String

            'RESET NAIL CHAIN ELEMENT VARIABLES
            Dim i As Integer

            ' Nail positions and skin frictions are reset before any surface is scored, so every
            ' trial in this run starts from the same nail state. The reset is skipped when nails
            ' are excluded or there are none.
            If IncludeNailsInRes AndAlso DS.SoilNails.Count <> 0 Then
                For i = 0 To DS.SoilNails.Count - 1
                    DS.SoilNails(i).ResetNailXZ(DS.SoilNails(i).nDIV, DS.SoilNails(i).DL)
                    DS.SoilNails(i).SetNailSkinFrictionsAtEachNode(MyN, DS, MyB, MySoils, tempUserCode, UseCustomLineMode, UseSlopeCodeB, P3.Tiebacks, P3)
                Next
            End If


            ' The active and passive areas read from SL are handed unchanged to each grid trial.
            Dim A_Hact As Double = SL.A_act
            Dim A_Hpas As Double = SL.A_pas

            Dim xmin As Double
            Dim xmax As Double
            Dim Zmin As Double
            Dim Zmax As Double
            Dim dx As Double
            Dim dz As Double

            Dim PTxl, PTxR, PT As Dpoint
            DR_Side = -RS_Side

            xmin = SL.Xc
            With SL
                xmax = xmin + SL.DXX
                Zmin = SL.Yc
                Zmax = Zmin + SL.DZZ
                ' Grid cell sizes are the span divided by the cell count; for example, DXX 20 with
                ' nX 10 gives dx 2.
                dx = (xmax - xmin) / SL.nX
                dz = (Zmax - Zmin) / SL.nY
            End With

            ' PTxl ends up as the base-line point with the smaller X, whichever order BL_PT1 and
            ' BL_PT2 are stored in.
            PTxl.X = SL.BL_PT1.X
            PTxl.Y = SL.BL_PT1.Y
            PTxR.X = SL.BL_PT2.X
            PTxR.Y = SL.BL_PT2.Y
            If SL.BL_PT2.X < SL.BL_PT1.X Then
                PTxR.X = SL.BL_PT1.X
                PTxR.Y = SL.BL_PT1.Y
                PTxl.X = SL.BL_PT2.X
                PTxl.Y = SL.BL_PT2.Y
            End If

            Dim SL_NEW As New SlidingSurface
            Dim alpha_SlopeLine As Double = SL.Rotation * Math.PI / 180

            ' The stage flag is cleared here and not set back within this method; success is
            ' recorded in the object's own SlopeStabIsCalculated.
            DS.Stages(MyN).SlopeStabIsCalculated = False
            Dim NBL_Hor As Integer = Math.Max(SL.BL_Ndiv, 0)

            'DEFINE A FAILURE SURFACE BY SEARCHING THROUGH FOR A MINIMUM HORIZONTAL FORCE
            Dim PTstart, PTend As Dpoint

            'FIRST SEARCH FOR THE APPROXIMATE AREA OF CRITICAL SURFACE FROM AN ESTABLISHED SERIES OF SURFACES THROUGH THE SOIL
            'FIND THE FAILURE SURFACE WITH THE LOWEST RESISTANCE

            If OptUseCustomSurface Then


                ' With a custom surface, the single score of SLL is the result and no search runs.
                MinThrust = CustomSurface_HorizontalForce(LD_Side, False, PTbaseX, MyN, DS, tempUserCode, MyB, MySoils, SL, SLPtrial, ThrustDepth, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, SLL, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, False, False, 0, 0, 0, CalcSurface, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, DR_Min, IncludeNailsInRes, P3)

            Else


                Dim inext As Integer = -1

                Dim RES_Side As New SurfaceLine
                Dim tempSSa_L As New SurfaceLine
                Dim tempSSa_X As New SurfaceLine


                ' The tolerance is one hundredth of ForceTolerance but no less than 0.001; for
                ' example, ForceTolerance 0.5 gives 0.005.
                Dim RES_Find_Min As Double = Math.Max(SL.ForceTolerance / 100.0, 0.001)

                Dim Nzero As Integer = 5
                Dim Maxe As Double = (SL.AUTO_XLmax - SL.AUTO_XLmin) / Nzero
                Dim MAXEi As Double = (SL.AUTO_XRmin - SL.AUTO_XRmax) / Nzero
                Dim Xinit As Double
                Dim xinit2 As Double
                Dim DXi As Double
                Dim DXr As Double
                Dim NewThrust As Double
                Dim FX_R_ITER As Double
                Dim ITERATION_OK As Boolean
                Dim SurfaceIsGood As Boolean

                If RS_Side <= 0 Then

                    Xinit = 0.5 * (SL.AUTO_XLmin + SL.AUTO_XLmax)
                    xinit2 = 0.5 * (SL.AUTO_XRmin + SL.AUTO_XRmax)

                Else

                    Xinit = 0.5 * (SL.AUTO_XLmin + SL.AUTO_XLmax)
                    xinit2 = 0.5 * (SL.AUTO_XRmin + SL.AUTO_XRmax)

                End If

                If SL.AUTO_DXi <= 0 Then SL.AUTO_DXi = 1.0

                ' For RS_Side of zero or below, the grid steps are the left range over 5 and the
                ' right range over 4. For a positive RS_Side they are a quarter and a fifth, each
                ' capped at MyDXstart. For example, XL 0 to 10 and XR 20 to 28 on the left side
                ' give DXi 2 and DXr 2.
                If RS_Side <= 0 Then

                    DXi = Math.Abs(SL.AUTO_XLmax - SL.AUTO_XLmin) / (5.0)
                    DXr = Math.Abs(SL.AUTO_XRmax - SL.AUTO_XRmin) / (4.0)
                Else
                    DXi = Math.Min(Math.Abs(SL.AUTO_XLmax - SL.AUTO_XLmin) / 4.0, MyDXstart)
                    DXr = Math.Min(Math.Abs(SL.AUTO_XRmax - SL.AUTO_XRmin) / (5.0), MyDXstart)

                End If
                ' NewThrust is still 0 at this point, so FX_R_ITER starts at 0. The 1e10 sentinel
                ' is set just below.
                FX_R_ITER = NewThrust

                ' A zero-width range would give a zero step, and a zero For step would make the
                ' grid loops below never finish.
                If DXr <= 0 Then DXr = 1
                If DXi <= 0 Then DXi = 1

                ' This sentinel ensures the first good trial always becomes the best.
                NewThrust = 1.0E+10

                ' The inner loop scans the right end from MaxXL to MaxXR. The outer loop scans the
                ' left end from XRmaxFR down to Xomitted. The side-specific scans below may narrow
                ' these limits.
                Dim MaxXL As Double = SL.AUTO_XRmin
                Dim MaxXR As Double = SL.AUTO_XRmax
                Dim XRmaxFR As Double = SL.AUTO_XLmax
                Dim Xomitted As Double = SL.AUTO_XLmin

                'GET LIMITS TO SEARCH IF R SIDE AND NEED TO LOOK FOR IMAGINARY SLIP SURFACE TO OMIT

                If RS_Side = 1 Then 'SEARCH FOR R ACTIVE PASSIVE LIMIT

                    ' For the right side, SurfaceR is walked from its second point, looking only
                    ' at points left of MaxXL. A point becomes the new start of the right-end
                    ' scan, and the search stops, if it shares its X with the previous point (to 3
                    ' decimals) and lies below the first point. The same happens if it ends a
                    ' segment falling to the right steeper than slope -0.7.
                    For iR As Integer = 1 To DS.Staging(Windex).S(MyN).SurfaceR.GetUpperBound(0)
                        If DS.Staging(Windex).S(MyN).SurfaceR(iR).X < MaxXL Then
                            If Math.Round(DS.Staging(Windex).S(MyN).SurfaceR(iR).X, 3) = Math.Round(DS.Staging(Windex).S(MyN).SurfaceR(iR - 1).X, 3) Then

                                If DS.Staging(Windex).S(MyN).SurfaceR(iR).Y < DS.Staging(Windex).S(MyN).SurfaceR(0).Y Then

                                    If iR > 1 Then
                                        MaxXL = DS.Staging(Windex).S(MyN).SurfaceR(iR).X
                                        GoTo Xendleft
                                    Else
                                        MaxXL = DS.Staging(Windex).S(MyN).SurfaceR(iR).X
                                        GoTo Xendleft
                                    End If
                                End If

                            Else

                                If (DS.Staging(Windex).S(MyN).SurfaceR(iR).Y - DS.Staging(Windex).S(MyN).SurfaceR(iR - 1).Y) / (DS.Staging(Windex).S(MyN).SurfaceR(iR).X - DS.Staging(Windex).S(MyN).SurfaceR(iR - 1).X) < -0.7 Then
                                    If iR > 1 Then
                                        MaxXL = DS.Staging(Windex).S(MyN).SurfaceR(iR).X
                                        ' Below WallBottomActive, the right-end range shrinks to
                                        ' this one segment, from the previous point to this one,
                                        ' in ten steps; for example, X 12 to 14 gives DXr 0.2.
                                        If DS.Staging(Windex).S(MyN).SurfaceR(iR).Y < DS.Staging(Windex).S(MyN).WallBottomActive Then
                                            MaxXL = DS.Staging(Windex).S(MyN).SurfaceR(iR - 1).X
                                            MaxXR = DS.Staging(Windex).S(MyN).SurfaceR(iR).X
                                            DXr = 0.1 * (MaxXR - MaxXL)
                                        End If
                                        GoTo Xendleft
                                    Else
                                        MaxXL = DS.Staging(Windex).S(MyN).SurfaceR(iR).X
                                        GoTo Xendleft
                                    End If

                                End If
                            End If
                        End If
                    Next

                ElseIf RS_Side = -1 Then 'SEARCH FOR L ACTIVE PASSIVE LIMIT

                    ' This mirrors the right-side scan. SurfaceL is walked backward from its
                    ' second-to-last point, comparing each point with the next. A vertical step
                    ' below the last point, or a segment rising steeper than 0.7, sets XRmaxFR,
                    ' the start of the left-end scan.
                    For iL As Integer = DS.Staging(Windex).S(MyN).SurfaceL.GetUpperBound(0) - 1 To 0 Step -1
                        If DS.Staging(Windex).S(MyN).SurfaceL(iL).X < MaxXR Then
                            If Math.Round(DS.Staging(Windex).S(MyN).SurfaceL(iL + 1).X, 3) = Math.Round(DS.Staging(Windex).S(MyN).SurfaceL(iL).X, 3) Then

                                If DS.Staging(Windex).S(MyN).SurfaceL(iL).Y < DS.Staging(Windex).S(MyN).SurfaceL(DS.Staging(Windex).S(MyN).SurfaceL.GetUpperBound(0)).Y Then
                                    If iL < DS.Staging(Windex).S(MyN).SurfaceL.GetUpperBound(0) Then
                                        XRmaxFR = DS.Staging(Windex).S(MyN).SurfaceL(iL).X
                                        GoTo Xendleft
                                    Else
                                        XRmaxFR = DS.Staging(Windex).S(MyN).SurfaceL(iL).X
                                        GoTo Xendleft
                                    End If
                                End If
                            Else
                                If (DS.Staging(Windex).S(MyN).SurfaceL(iL + 1).Y - DS.Staging(Windex).S(MyN).SurfaceL(iL).Y) / (DS.Staging(Windex).S(MyN).SurfaceL(iL + 1).X - DS.Staging(Windex).S(MyN).SurfaceL(iL).X) > 0.7 Then
                                    If iL < DS.Staging(Windex).S(MyN).SurfaceL.GetUpperBound(0) Then
                                        XRmaxFR = DS.Staging(Windex).S(MyN).SurfaceL(iL + 1).X
                                        ' Below WallBottomActive, the left range shrinks to the
                                        ' span between the two points before, in ten steps. The
                                        ' step is forced to 1 if that span is not positive.
                                        If iL > 0 AndAlso DS.Staging(Windex).S(MyN).SurfaceL(iL).Y < DS.Staging(Windex).S(MyN).WallBottomActive Then
                                            Xomitted = DS.Staging(Windex).S(MyN).SurfaceL(iL - 1).X
                                            XRmaxFR = DS.Staging(Windex).S(MyN).SurfaceL(iL).X
                                            DXi = 0.1 * (XRmaxFR - Xomitted)
                                            If DXi <= 0 Then DXi = 1
                                        End If
                                        GoTo Xendleft
                                    Else
                                        XRmaxFR = DS.Staging(Windex).S(MyN).SurfaceL(DS.Staging(Windex).S(MyN).SurfaceL.GetUpperBound(0)).X
                                        GoTo Xendleft
                                    End If
                                End If
                            End If
                        End If
                    Next

                End If


' This label is reached either from a limit found above or by finishing the scans with the default
' limits.
Xendleft:
                Dim XiFR As Double
                Dim XrFR As Double

                ' This is the coarse grid. The outer loop counts down with a negative step, so it
                ' runs no times when Xomitted exceeds XRmaxFR. With the example limits (left 10
                ' down to 0 step 2, right 20 to 28 step 2) there are 6 × 5 = 30 trials. Double
                ' steps accumulate rounding, so the last end value can be missed by a hair.
                For XiFR = XRmaxFR To Xomitted Step -DXi

                    Xinit = XiFR

                    For XrFR = MaxXL To MaxXR Step DXr

                        xinit2 = XrFR

                        ' Each trial builds a surface between the two ends into RES_Side and
                        ' returns its force in FX_R_ITER. SurfaceIsGood decides whether the trial
                        ' may win.
                        SurfaceIsGood = ExamineSlidingSurfaceToExistingAutoPassive(MyN, NewThrust, RES_Side, Xinit, xinit2, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex, UserSoilCase1, UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, SLPtrial, ThrustDepth, PTstart, PTend, A_Hact, A_Hpas, x_Shift, PT, Z_Shift, LD_Side, FX_R_ITER, RS_Side, OptUseEQK, CalcSurface, Is3D, Width3D, P3)

                        If FX_R_ITER < NewThrust And SurfaceIsGood Then
                            NewThrust = FX_R_ITER
                            Try
                                ITERATION_OK = True
                                ' The winning polyline is copied into tempSSa_L because RES_Side
                                ' is overwritten by the next trial. Errors in these display lines
                                ' are ignored and do not stop the grid.
                                RES_Side.Copy(RES_Side, tempSSa_L)
                                SS_Rupt = "Auto search xl= " & Math.Round(Xinit, 3) & ", xR= " & Math.Round(xinit2, 3) & ", FX= " & Math.Round(FX_R_ITER, 3) & DS.ProjectInfo.UnitF & vbCrLf
                                Update_TXTbox(TXT_Up, SS_Rupt)
                                If MyFRM IsNot Nothing Then MyFRM.SetTemporarySurfaceForAutoIteration(Me)

                            Catch ex As Exception
                            End Try

                        End If

                    Next

                Next

                ' This runs only when some trial won. SF receives this object's state as it stands
                ' after the grid, and RES_Side is restored from tempSSa_L so both lines hold the
                ' best grid surface for refinement.
                If ITERATION_OK Then
                    Copy(Me, SF)
                    CopySlices(Me, SF)
                    SLPtrial.FSrotExists = True
                    tempSSa_L.Copy(tempSSa_L, RES_Side)
                End If

                ' The refinement uses nine direction vectors and one X and one Y step per vertex
                ' from AUTO_PassInitialDeltas. The two end vertices get no vertical step.
                Dim NUp As Integer = SL.AUTO_MaxIter
                Dim DIRX() As Integer = New Integer(8) {}
                Dim DIRY() As Integer = New Integer(8) {}
                Call AUTO_SetDirectionVectors(DIRX, DIRY)
                Dim NumPTS As Integer = tempSSa_L.PT.GetUpperBound(0)
                Dim DXSTP() As Double = New Double(NumPTS) {}
                Dim DYSTP() As Double = New Double(NumPTS) {}
                Call AUTO_PassInitialDeltas(DXSTP, DYSTP, SL)
                DYSTP(0) = 0 : DYSTP(NumPTS) = 0
                Dim iDirX As Integer = 1
                Dim iDirY As Integer = 0
                Dim DELRES As Double = 0.001
                Dim RupI_L As Integer = RES_Side.PT.GetUpperBound(0)
                Dim tolX As Double = MyDXtol
                Dim IT As Integer

                ' On the left side (-1), the sweep runs from the last vertex toward 0. On the
                ' right side (1), it starts at index -1 so the first increment lands at 0. In both
                ' cases the fixed end vertex loses its steps. Other values keep IT at 0 and iDirX
                ' at 1. DirecChangetrac remembers this start for later sweeps.
                Select Case RS_Side
                    Case -1
                        IT = RupI_L
                        iDirX = -1
                        DXSTP(IT) = 0
                        DYSTP(IT) = 0
                    Case 1
                        IT = -1
                        iDirX = 1
                        DXSTP(0) = 0
                        DYSTP(0) = 0
                End Select

                Dim DirecChangetrac As Integer = IT
                iDirY = 6
                ' The search allows at least 1500 passes regardless of AUTO_MaxIter.
                NUp = Math.Max(1500, SL.AUTO_MaxIter)

                Dim changIT As Integer = 0
                Dim STUCKLimit As Integer = 10
                Dim STUCK As Integer = 0
                Dim LastITLimit As Integer = 100
                Dim LastITcount As Integer = 0
                Dim LastITLimit2 As Integer = 40
                ' The grid best is raised by half so that, when it is positive, the unmoved
                ' surface scored on the first pass counts as an improvement and its state is
                ' copied to SF. That first pass does not replace NewThrust.
                NewThrust = NewThrust * 1.5
                DELRES = 0.001

                Dim StartTime As DateTime = Now()
                Dim MillisecondThreshold As Integer = 400
                Dim lowestIndex As Integer = 0

                ' lowestIndex is the end vertex the sweep must not move: the last vertex for
                ' RS_Side of zero or below, otherwise vertex 0. Landing on it redirects the sweep
                ' to vertex 0 or 1 respectively.
                If RS_Side <= 0 Then lowestIndex = RupI_L

                Dim DXpt As Double
                Dim DYpt As Double
                Dim ptSAVE As Dpoint
                Dim SHIFT_OK As Boolean
                Dim AreaInactiveAct As Double
                Dim RelChange As Double
                Dim CHANGERANGE As Boolean
                Dim NEWFX As Double

                ' Each pass moves one vertex, scores the surface, and either keeps or undoes the
                ' move. Exceptions inside a pass are swallowed and the loop carries on with the
                ' next pass.
                For inext = 0 To NUp
                    Try

                        SurfaceIsGood = False
                        ' The first pass scores the grid surface as it is.
                        If inext <= 0 Then GoTo Verify_MIN

                        'TEST FOR NO MORE EFFECTIVE PROGRESS
                        If inext > LastITLimit And NewThrust <= 0 Then
                            ' After 100 passes, a best force of zero or below ends the search with
                            ' a result of 0.
                            MinThrust = 0.0
                            Exit For
                        End If

INC:
                        ' The index advances to the next vertex in the sweep direction and is
                        ' clamped to the valid range.
                        IT = IT + iDirX
                        IT = Math.Max(IT, 0)
                        IT = Math.Min(IT, RupI_L)

                        If IT = lowestIndex Then
                            If IT = 0 Then IT = IT + 1 Else IT = 0
                        End If

                        ' Step lengths come from the per-vertex arrays through
                        ' AUTO_ReturnNormalDelta and are used as magnitudes. The direction comes
                        ' from DIRX and DIRY, indexed by iDirY.
                        DXpt = Math.Abs(AUTO_ReturnNormalDelta(DXSTP(IT)))
                        DYpt = Math.Abs(AUTO_ReturnNormalDelta(DYSTP(IT)))
                        'NEED TO KEEP X ENDS STATIONARY SO SURFACE STAYS ON RIGHT GROUND SURFACE
                        If IT = 0 Or IT = NumPTS Then DYpt = 0.0

                        ' The vertex is saved so a rejected move can be undone.
                        ptSAVE = tempSSa_L.PT(IT)

INCL:
                        SHIFT_OK = False

                        ' When SHIFT_OK comes back set, the move is not scored. Other directions
                        ' are tried while iDirY is below 8. After that the sweep moves to the next
                        ' vertex, or the pass ends once the far end chosen by DR_Side is reached.
                        AUTO_MovePointsFollowSurface(tempSSa_L, DS, MyN, IT, DXpt, DYpt, SL, DIRX, DIRY, iDirY, SHIFT_OK, Xground, Zground, ptSAVE, LD_Side, PTbase.Y, RD_Side, PTbase.Y)

                        ' This runs after every move with the step arrays, so later steps use
                        ' whatever values it leaves there.
                        Call ExamineSurfaceInteresections(tempSSa_L, Xground, Zground, RupI_L, DXSTP, DYSTP, RS_Side, IT)

                        If SHIFT_OK Then
                            If iDirY < 8 Then GoTo INCL
                            Select Case DR_Side
                                Case -1
                                    If IT = RupI_L Then Continue For
                                Case 1
                                    If IT = 0 Then Continue For
                            End Select
                            GoTo INC
                        End If

Verify_MIN:
                        ' The working polyline is scored here; this horizontal force is the
                        ' quantity being minimised.
                        FX_L_ITER = CustomSurface_HorizontalForce(LD_Side, False, PTbaseX, MyN, DS, tempUserCode, MyB, MySoils, SL, SLPtrial, ThrustDepth, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, tempSSa_L, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, False, False, 0, 0, 0, CalcSurface, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, DR_Min, IncludeNailsInRes, P3)

                        ' LastITcount is reset on every improvement, so this stop counts 40
                        ' non-improving evaluations in a row.
                        If LastITcount >= LastITLimit2 Then
                            MinThrust = NewThrust
                            SlopeStabIsCalculated = True
                            Exit For

                        ElseIf FX_L_ITER < NewThrust Then
                            ' AreaInactiveAct holds the size of the drop, which feeds the
                            ' relative-change test.
                            AreaInactiveAct = Math.Abs(FX_L_ITER - NewThrust)
                            LastITcount = 0
                            SS_Rupt = "Stage " & MyN & ": passive wedge search => " & Math.Round(FX_L_ITER, 4) & DS.ProjectInfo.UnitF & vbCrLf
                            Dim SliceCount As Integer = Slices.GetUpperBound(0)
                            Calc_Message = SS_Rupt
                            Try
                                ' This block is display work only. Gains that still show after
                                ' rounding to 4 places are written to the text box, which is
                                ' cleared before every 11th such message. Form redraws are also
                                ' gated by TimeFromStartExceedsLimit against a StartTime set once
                                ' before the loop and a 400 ms threshold.
                                If Math.Round(FX_L_ITER, 4) < Math.Round(NewThrust, 4) And OptRefreshForm Then
                                    changIT = changIT + 1
                                    If changIT > STUCKLimit Then
                                        If TXT_Up IsNot Nothing Then TXT_Up.Text = ""
                                        changIT = 0
                                    End If
                                    Update_TXTbox(TXT_Up, SS_Rupt)
                                    If MyFRM IsNot Nothing Then
                                        MyFRM.SetTemporarySurfaceForAutoIteration(Me)
                                        If TimeFromStartExceedsLimit(StartTime, MillisecondThreshold) Then
                                            MyFRM.Refresh()
                                        End If
                                    End If
                                End If
                            Catch ex As Exception
                            End Try

                            MinThrust = NewThrust
                            ' This is always true in this branch, so SF takes the state of the
                            ' surface just scored along with DR_Side.
                            If NewThrust >= FX_L_ITER Then
                                Call Copy(Me, SF)
                                Call CopySlices(Me, SF)
                                SF.DR_Side = DR_Side
                            End If

                            If inext = 0 Then Continue For

                            ' RelChange is the drop relative to the previous best; when that best
                            ' is not positive, the previous RelChange is kept. For example, a best
                            ' of 100 and a new force of 99.95 give 0.0005, within DELRES 0.001.
                            ' The search then ends if AUTO_DXiCheckTolerance accepts the step
                            ' sizes against MyDXtol.
                            If NewThrust > 0.0 Then RelChange = Math.Abs(AreaInactiveAct / NewThrust)
                            MinThrust = FX_L_ITER
                            If RelChange <= DELRES And MinThrust > 0.0 Then
                                If AUTO_DXiCheckTolerance(DXSTP, DYSTP, tolX) Then
                                    SurfaceIsGood = True
                                    MinThrust = FX_L_ITER
                                    Call Copy(Me, SF)
                                    Call CopySlices(Me, SF)
                                    SlopeStabIsCalculated = True
                                    ' SLPcrit is written to Staging(0), not Windex. For the right
                                    ' side, X is a quarter of the slice span in from the left end;
                                    ' for the left side, it is a quarter in from the right end. Y
                                    ' is the higher of the two end tops plus 10, or plus 3 when
                                    ' UnitSystem exceeds 1. Slices from 0 to 40 with RS_Side 1
                                    ' give X 10.
                                    Dim SY As Double = 10
                                    If DS.ProjectInfo.UnitSystem > 1 Then SY = 3
                                    Select Case RS_Side
                                        Case -1
                                            DS.Staging(0).S(MyN).SLPcrit.X = Slices(Slices.GetUpperBound(0)).Xs2 - 0.25 * (Slices(Slices.GetUpperBound(0)).Xs2 - Slices(0).Xs1)
                                            DS.Staging(0).S(MyN).SLPcrit.Y = Math.Max(Slices(Slices.GetUpperBound(0)).ZT2, Slices(0).ZT1) + SY
                                        Case 1
                                            DS.Staging(0).S(MyN).SLPcrit.X = Slices(0).Xs1 + 0.25 * (Slices(Slices.GetUpperBound(0)).Xs2 - Slices(0).Xs1)
                                            DS.Staging(0).S(MyN).SLPcrit.Y = Math.Max(Slices(Slices.GetUpperBound(0)).ZT2, Slices(0).ZT1) + SY
                                    End Select
                                    If MyFRM IsNot Nothing Then MyFRM.Refresh()
                                    Exit For
                                End If
                            End If
                            ' A productive vertex gets bigger steps: any step above tolX grows by
                            ' the distance the vertex just moved. iDirY restarts at the first
                            ' direction.
                            If DXSTP(IT) > tolX Then DXSTP(IT) += Math.Abs(tempSSa_L.PT(IT).X - ptSAVE.X)
                            If DYSTP(IT) > tolX Then DYSTP(IT) += Math.Abs(tempSSa_L.PT(IT).Y - ptSAVE.Y)
                            iDirY = 0

                            ' When a sweep reaches the far end, it wraps around and restarts from
                            ' the other end.
                            Select Case RS_Side
                                Case 1
                                    If IT = NumPTS Then
                                        IT = 0
                                    End If
                                Case -1
                                    If IT = 0 Then
                                        IT = NumPTS
                                    End If
                            End Select

                            ' This is the only place where the working best advances.
                            NewThrust = FX_L_ITER
                            Continue For

                        Else
                            ' With no gain, the pass counts toward the 40-pass stop, the move is
                            ' undone, and the next direction is tried. Once all directions are
                            ' spent (iDirY 8), the vertex steps are halved.
                            LastITcount = LastITcount + 1
                            If inext = 0 Then Continue For
                            tempSSa_L.PT(IT) = ptSAVE
                            If iDirY = 8 Then
                                DXSTP(IT) = DXSTP(IT) * 0.5
                                DYSTP(IT) = DYSTP(IT) * 0.5
                            End If
                            If iDirY <> 8 Then GoTo INCL

                            ' After a full sweep without gain, the index returns to the sweep
                            ' start and an extrapolation is attempted.
                            STUCK = STUCK + 1
                            CHANGERANGE = False
                            Select Case RS_Side
                                Case 1
                                    If IT = RupI_L Then
                                        IT = DirecChangetrac
                                        CHANGERANGE = True
                                    End If
                                Case -1
                                    If IT = 0 Then
                                        IT = DirecChangetrac
                                        CHANGERANGE = True
                                    End If
                            End Select

                            If CHANGERANGE Then
                                ' AUTO_ExtrapolateSurface projects from RES_Side, the previous
                                ' reference, and the working line into tempSSa_X. If the result
                                ' scores lower, it replaces the working line.
                                If AUTO_ExtrapolateSurface(RES_Side, tempSSa_L, tempSSa_X, Xground, Zground) Then
                                    NEWFX = CustomSurface_HorizontalForce(LD_Side, False, PTbaseX, MyN, DS, tempUserCode, MyB, MySoils, SL, SLPtrial, ThrustDepth, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, tempSSa_X, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, False, False, 0, 0, 0, CalcSurface, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, DR_Min, IncludeNailsInRes, P3)
                                    ' The extrapolated surface is kept only if its force is below
                                    ' the best one so far.
                                    If NEWFX < NewThrust Then
                                        NewThrust = NEWFX
                                        Call Copy(Me, SF)
                                        Call CopySlices(Me, SF)
                                        SF.DR_Side = DR_Side
                                        tempSSa_X.Copy(tempSSa_X, tempSSa_L)

                                    End If
                                End If
                                ' Whether or not the extrapolation was accepted, the working line
                                ' becomes the reference for the next extrapolation.
                                tempSSa_L.Copy(tempSSa_L, RES_Side)
                            End If
                        End If

                        ' The direction index is reset for the next vertex.
                        iDirY = 0

                    Catch
                    End Try

                Next

            End If


            ' Whatever MinThrust holds when the loop converges, stops or runs out becomes FX. With
            ' a custom surface, it is that surface's force.
            FX = MinThrust

            ThrustIsCalculated = True

        End Sub


        ''' <summary>
        ''' Returns False if any error occurs, because On Error jumps to LAST while the default is
        ''' still False. Otherwise it returns the result of GenerateReasonableTrialSurface. S is
        ''' replaced with a new line, so the caller's reference changes.
        ''' </summary>
        Function GenerateReasonableTrialCustomSurface(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef XL As Double, ByRef XR As Double, ByRef S As SurfaceLine, ByRef nP As Integer, ByRef My_Side As Integer, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SLS As SlopeSearch, ByRef OptAllowTensionCrack As Boolean, ByRef P3 As Project3D_Deep) As Boolean

            Dim x() As Double
            Dim z() As Double
            On Error GoTo LAST
            GenerateReasonableTrialCustomSurface = False


            S = New SurfaceLine

            ' The new line is set up for stage MyN with SetGroundSurfaceArray before the trial
            ' surface is generated on it.
            S.SetGroundSurfaceArray(MyN, DS, x, z, True)

            GenerateReasonableTrialCustomSurface = GenerateReasonableTrialSurface(MyN, DS, XL, XR, S, nP, My_Side, tempUserCode, MyB, MySoils, SLS, OptAllowTensionCrack, P3)

LAST:
        End Function

    End Class


End Module

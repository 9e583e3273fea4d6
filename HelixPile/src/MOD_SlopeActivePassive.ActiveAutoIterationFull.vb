' Searches one design stage for the slip surface that produces the largest horizontal thrust and
' stores that thrust in FX. When OptUseCustomSurface is set, it evaluates a single user surface.
' Otherwise it seeds candidates from custom and wedge surfaces across the allowed end-point
' ranges, refines the two end points on a coarse grid, and then moves interior nodes one at a
' time, keeping only moves that raise the thrust. SLTemp2 holds the working surface and SLBest a
' reference copy, and every improvement is mirrored into SF through Copy and CopySlices. Progress
' text goes to TXT_Up and the main form, and each search iteration swallows its own exceptions so
' a failed trial does not stop the search.
Imports System.Math

Partial Module MOD_SlopeActivePassive
    Partial Public Class CriticalFailureSearch
        Inherits MOD_SlopeStabl.SlidingSurface

        ''' <summary>
        ''' The method fills the object's FX, FXnoEQ, FX_EQ and the SF copy rather than returning a
        ''' value. DR_Side of 0 or less takes the active setup branches, and 1 takes the passive
        ''' ones. The two early exits (a failed seed generation, or no accepted seed) return before
        ''' FX and ThrustIsCalculated are set. Only the user-surface evaluation passes
        ''' IncludeSurchargesY and IncludeSurchargesX; every search evaluation passes False for
        ''' both.
        ''' </summary>
        Public Sub AnalyzeActiveSurfaceAutoIterationFull(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef DR_Side As Integer, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil), ByRef Windex As Integer, ByRef SF As MOD_SlopeStabl.SlidingSurface, ByRef TXT_Up As TextBox, ByRef UserSoilCase1 As Integer, ByRef UseCustomLineMode As Boolean, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef MyFRM As FormMainNew, ByRef OptAllowTensionCrack As Boolean, ByRef OptRefreshForm As Boolean, ByRef OptUseEQK As Boolean, ByRef OptUseCustomSurface As Boolean, ByRef SLL As ModBorings.SurfaceLine, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep, Optional ByVal IncludeSurchargesY As Boolean = False, Optional ByVal IncludeSurchargesX As Boolean = False)

            Dim ActiveOnly As Boolean
            Dim PassiveOnly As Boolean
            Dim Rvalue As Double
            Dim UserSuccess As Boolean
            Dim AvoidDRrev As Boolean
            Dim OptForceBothDirections As Boolean
            Dim PtStart As MOD_SlopeStabl.SlopePoint
            Dim UserWedgeIsEqual As Boolean
            Dim accept As Boolean
            Dim iBase As Integer
            Dim dxx As Double
            Dim dzz As Double
            Dim ErrDXRel As Double
            Dim PointBase As MODgraphs.Dpoint

            TypeDescribe = "Automatic-MonteCarlo search"
            Dim DoNotUpdateMainForm As Boolean = True
            Dim FSINIT As Double = 0.0#
            ' Only one of the two flags is set here. ActiveOnly is the flag handed to every force
            ' evaluation below, and both flags reach AUTO_MovePoints.
            If DR_Side <= 0 Then PassiveOnly = True Else ActiveOnly = True
            ' This value is passed unchanged to every force evaluation. For example, an RC_Side of
            ' 1 gives 0 and an RC_Side of 0 gives 1.
            Dim PostSearchUseRC As Double = (1 - RC_Side)

            Dim IsCritical As Boolean = True

            Dim IterationLast As Integer = 0
            Dim RefreshEveryNIterations As Integer = 10

            Dim FXinit As Double = 0.0#
            Dim FXnew As Double = 0.0#
            Dim SLtemp As New ModBorings.SurfaceLine
            Dim FXlast As Double
            Dim I As Integer
            Dim Tstr As String

            Dim Xa As Double
            Dim Xb As Double
            Dim Ya As Double
            Dim nP As Double

            Dim Aact As Double = SL.A_act
            Dim Apas As Double = SL.A_pas

            ' The field is set from the argument so that SF and later copies carry the caller's
            ' direction.
            Me.DR_Side = DR_Side

            Xa = SL.Xc
            Xb = Xa + SL.DXX
            Ya = SL.Yc
            Dim Yb As Double = Ya + SL.DZZ
            Dim DXcell As Double = (Xb - Xa) / SL.nX
            Dim DZcell As Double = (Yb - Ya) / SL.nY

            Dim RotRad As Double

            Dim PT1 As New MODgraphs.Dpoint
            Dim PT2 As New MODgraphs.Dpoint
            Dim PTA As New MODgraphs.Dpoint

            'define the left and right extremes of the intended fill body
            PT1.X = SL.BL_PT1.X : PT1.Y = SL.BL_PT1.Y
            PT2.X = SL.BL_PT2.X : PT2.Y = SL.BL_PT2.Y
            ' Swaps the two points so that PT1 is always the left end and PT2 the right end,
            ' whatever order SL stores them in.
            If SL.BL_PT2.X < SL.BL_PT1.X Then
                PT2.X = SL.BL_PT1.X
                PT2.Y = SL.BL_PT1.Y
                PT1.X = SL.BL_PT2.X
                PT1.Y = SL.BL_PT2.Y
            End If

            RotRad = SL.Rotation * PI / 180

            ' Clears the stage-level flag before searching. On success this method sets only its
            ' own SlopeStabIsCalculated field.
            DS.Staging(0).S(MyN).SlopeStabIsCalculated = False

            Dim PRF As Integer
            PRF = Max(SL.BL_Ndiv, 0)

            Dim PTsource As New MODgraphs.Dpoint
            Dim PTtarget As New MODgraphs.Dpoint

            Dim iD As Integer = -1

            Dim SLBest As New ModBorings.SurfaceLine
            Dim SLTemp2 As New ModBorings.SurfaceLine
            Dim SLTemp3 As New ModBorings.SurfaceLine
            Dim dtriang As Double = Max(SL.ForceTolerance / 100, 0.001#)
            Dim XRight As Double
            Dim XLeft As Double
            Dim nquery As Integer = 8
            Dim nQueryActive As Double
            Dim nQueryPassive As Double
            ' Acts as an upper bound for the fallback search, which keeps the smallest FSrot. Any
            ' real result under 1000 replaces it.
            Dim FX_Best As Double = 1000.0#

            ' Sweep increments for nine seed positions (I = 0 to 8). For example, if XLmin = 0,
            ' XLmax = 16, XRmin = 40 and XRmax = 56, then XLeft runs 0, 2, ..., 16 while XRight
            ' runs 56, 54, ..., 40, because the passive increment is negative.
            nQueryActive = (SL.AUTO_XLmax - SL.AUTO_XLmin) / nquery
            nQueryPassive = (SL.AUTO_XRmin - SL.AUTO_XRmax) / nquery
            If DR_Side <= 0 Then
                XLeft = 0.5 * (SL.AUTO_XLmin + SL.AUTO_XLmax)
                XRight = 0.5 * (SL.AUTO_XRmin + SL.AUTO_XRmax)
            Else
                XLeft = 0.5 * (SL.AUTO_XLmin + SL.AUTO_XLmax)
                XRight = 0.5 * (SL.AUTO_XRmin + SL.AUTO_XRmax)
            End If

            ' A user-defined surface is evaluated once and no search runs. A zero SL.DX is first
            ' filled from the design section's first slope record.
            If OptUseCustomSurface = True Then
                If SL.DX = 0.0# Then SL.DX = DS.SlopeSR(0).DX

                FXinit = CustomSurface_HorizontalForce(ActiveOnly, True, FSINIT, MyN, DS, tempUserCode, MyB, MySoils, SL, PtStart, Rvalue, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, SLL, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, IncludeSurchargesY, IncludeSurchargesX, 0.0#, 0.0#, 0.0#, DoNotUpdateMainForm, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, PostSearchUseRC, IncludeNailsInRes, P3)
            Else

                Dim FXtrial As Double = -1000.0#
                Dim FXtrialBest As Double = FXtrial
                Dim AuxActive As New ModBorings.SurfaceLine
                ' Choosing the seed spacing. Any value other than 0 or 1 generates no seeds, which
                ' leaves UserWedgeIsEqual False and sends control to the fallback sweep.
                Select Case InitialIncrementType
                    Case 0
                        For I = 0 To nquery
                            XLeft = SL.AUTO_XLmin + (nQueryActive * I)
                            XRight = SL.AUTO_XRmax + (nQueryPassive * I)
                            ' SLBest is overwritten by each generated surface. A failure at any
                            ' seed position aborts the whole analysis and reports it in
                            ' Calc_Message and TXT_Up.
                            UserSuccess = GenerateReasonableTrialCustomSurface(MyN, DS, XLeft, XRight, SLBest, SL.AUTO_nP, DR_Side, tempUserCode, MyB, MySoils, SL, OptAllowTensionCrack, P3)
                            If UserSuccess = False Then
                                Tstr = "Stage " & MyN & ": Slip surface K => Automatic failure surface initial surface generation failed. Aborting calculations." & vbCrLf
                                Calc_Message = Tstr
                                Update_TXTbox(TXT_Up, Tstr)
                                Exit Sub
                            End If

                            FXtrial = CustomSurface_HorizontalForce(ActiveOnly, True, FSINIT, MyN, DS, tempUserCode, MyB, MySoils, SL, PtStart, Rvalue, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, SLBest, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, False, False, 0.0#, 0.0#, 0.0#, DoNotUpdateMainForm, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, PostSearchUseRC, IncludeNailsInRes, P3)
                            If Double.IsNaN(FXtrial) = False Then
                                ' A seed is kept only if its thrust is a number, is positive and
                                ' beats every earlier seed. Kept seeds are copied into SLTemp2,
                                ' which becomes the starting surface of the search.
                                If FXtrial > FXtrialBest And FXtrial > 0.0# Then
                                    SLBest.Copy(SLBest, SLTemp2)
                                    FXtrialBest = FXtrial
                                    UserWedgeIsEqual = True
                                End If
                            End If

                            'see if a wedge surface gives a larger thrust
                            If GenerateReasonableTrialSurfaceWedge(MyN, DS, XLeft, XRight, AuxActive, SL.AUTO_nP, DR_Side, tempUserCode, MyB, MySoils, SL, OptAllowTensionCrack, P3) Then
                                FXtrial = CustomSurface_HorizontalForce(ActiveOnly, True, FSINIT, MyN, DS, tempUserCode, MyB, MySoils, SL, PtStart, Rvalue, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, AuxActive, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, False, False, 0.0#, 0.0#, 0.0#, DoNotUpdateMainForm, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, PostSearchUseRC, IncludeNailsInRes, P3)
                                If Double.IsNaN(FXtrial) = False Then
                                    If FXtrial > FXtrialBest And FXtrial > 0.0# Then
                                        SLBest.Copy(AuxActive, SLTemp2)
                                        FXtrialBest = FXtrial
                                        UserWedgeIsEqual = True
                                    End If
                                End If
                            End If
                        Next

                    Case 1
                        'Exponential spacing
                        Dim XlimitsActive As New List(Of Double)
                        Dim XlimitsPassive As New List(Of Double)

                        ' Exponential spacing: each segment is StepIncrement times the previous
                        ' one, starting from AUTO_InitialSegment times the range. For example,
                        ' with Xlength = 0.5, StepIncrement = 2 and AUTO_XLmax = 10, the active
                        ' limits are 10, 9.5, 8.5, 6.5, 2.5, and so on.
                        Dim AUTO_InitialSegment As Double = ExponentialSegmentFactorLength(nquery, StepIncrement)
                        ' In the active case only the left end moves, stepping left from
                        ' AUTO_XLmax while the right end stays at AUTO_XRmax. The passive case
                        ' mirrors this: the right end steps right from AUTO_XRmin and the left end
                        ' stays at AUTO_XLmin.
                        If DR_Side <= 0 Then
                            'active search
                            Dim Xlength As Double = AUTO_InitialSegment * (SL.AUTO_XLmax - SL.AUTO_XLmin)
                            nP = Xlength
                            XlimitsActive.Add(SL.AUTO_XLmax)
                            XlimitsPassive.Add(SL.AUTO_XRmax)
                            For I = 1 To nquery
                                nP = Xlength * Pow(StepIncrement, I - 1)
                                XlimitsActive.Add(XlimitsActive(I - 1) - nP)
                                XlimitsPassive.Add(SL.AUTO_XRmax)
                            Next
                        Else
                            'passive search
                            Dim Xlength As Double = AUTO_InitialSegment * (SL.AUTO_XRmax - SL.AUTO_XRmin)
                            nP = Xlength
                            XlimitsActive.Add(SL.AUTO_XLmin)
                            XlimitsPassive.Add(SL.AUTO_XRmin)
                            For I = 1 To nquery
                                nP = Xlength * Pow(StepIncrement, I - 1)
                                XlimitsPassive.Add(XlimitsPassive(I - 1) + nP)
                                XlimitsActive.Add(SL.AUTO_XLmin)
                            Next
                        End If

                        ' Both lists always hold nquery + 1 entries, so the two lists pair up
                        ' index by index.
                        Dim IterCount As Integer = XlimitsActive.Count - 1
                        For I = 0 To IterCount
                            XLeft = XlimitsActive(I)
                            XRight = XlimitsPassive(I)
                            UserSuccess = GenerateReasonableTrialCustomSurface(MyN, DS, XLeft, XRight, SLBest, SL.AUTO_nP, DR_Side, tempUserCode, MyB, MySoils, SL, OptAllowTensionCrack, P3)
                            If UserSuccess = False Then
                                Tstr = "Stage " & MyN & ": Slip surface K => Automatic failure surface initial surface generation failed. Aborting calculations." & vbCrLf
                                Calc_Message = Tstr
                                Update_TXTbox(TXT_Up, Tstr)
                                Exit Sub
                            End If

                            FXtrial = CustomSurface_HorizontalForce(ActiveOnly, True, FSINIT, MyN, DS, tempUserCode, MyB, MySoils, SL, PtStart, Rvalue, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, SLBest, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, False, False, 0.0#, 0.0#, 0.0#, DoNotUpdateMainForm, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, PostSearchUseRC, IncludeNailsInRes, P3)
                            If Double.IsNaN(FXtrial) = False Then
                                If FXtrial > FXtrialBest And FXtrial > 0.0# Then
                                    SLBest.Copy(SLBest, SLTemp2)
                                    FXtrialBest = FXtrial
                                    UserWedgeIsEqual = True
                                End If
                            End If

                            'see if a wedge surface gives a larger thrust
                            If GenerateReasonableTrialSurfaceWedge(MyN, DS, XLeft, XRight, AuxActive, SL.AUTO_nP, DR_Side, tempUserCode, MyB, MySoils, SL, OptAllowTensionCrack, P3) Then
                                FXtrial = CustomSurface_HorizontalForce(ActiveOnly, True, FSINIT, MyN, DS, tempUserCode, MyB, MySoils, SL, PtStart, Rvalue, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, AuxActive, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, False, False, 0.0#, 0.0#, 0.0#, DoNotUpdateMainForm, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, PostSearchUseRC, IncludeNailsInRes, P3)
                                If Double.IsNaN(FXtrial) = False Then
                                    If FXtrial > FXtrialBest And FXtrial > 0.0# Then
                                        SLBest.Copy(AuxActive, SLTemp2)
                                        FXtrialBest = FXtrial
                                        UserWedgeIsEqual = True
                                    End If
                                End If
                            End If
                        Next
                End Select

                ' Fallback when no seed gave a positive thrust: the linear sweep is repeated, and
                ' this time the seed with the smallest FSrot from the soil-only stability analysis
                ' is kept instead of the largest thrust.
                If UserWedgeIsEqual = False Then
                    For I = 0 To nquery
                        XLeft = SL.AUTO_XLmin + (nQueryActive * I)
                        XRight = SL.AUTO_XRmax + (nQueryPassive * I)
                        UserSuccess = GenerateReasonableTrialCustomSurface(MyN, DS, XLeft, XRight, SLBest, SL.AUTO_nP, DR_Side, tempUserCode, MyB, MySoils, SL, OptAllowTensionCrack, P3)
                        If UserSuccess = False Then
                            Tstr = "Stage " & MyN & ": Slip surface K => Automatic failure surface initial surface generation failed. Aborting calculations." & vbCrLf
                            Calc_Message = Tstr
                            Update_TXTbox(TXT_Up, Tstr)
                            Exit Sub
                        End If
                        Try
                            ' An exception here marks the trial as having no FSrot, so that seed
                            ' is skipped rather than ending the search.
                            AnalyzeSlopeStabilityCaseSoilOnly(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, PtStart, Rvalue, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, SLBest, UseSlopeCodeB, y3Dmin, y3Dmax, True, False, 0.0#, 0.0#, 0.0#, 0.0#, MyScratch, OptRecordScratch, P3)
                        Catch ex As Exception
                            FSrotExists = False
                        End Try
                        If FSrotExists = True Then
                            If Double.IsNaN(FSrot) = False Then
                                If FSrot < FX_Best Then
                                    FX_Best = FSrot
                                    SLBest.Copy(SLBest, SLTemp2)
                                    UserWedgeIsEqual = True
                                End If
                            End If
                        End If
                    Next
                Else
                    SLBest.Copy(SLBest, SLTemp2)
                End If

                ' If no seed was accepted by either sweep, the method returns without setting FX
                ' or ThrustIsCalculated.
                If UserWedgeIsEqual = False Then Exit Sub

                Dim DRtrial As Integer
                ' DR_Side is saved and restored around the analysis so that the search below uses
                ' the caller's direction whatever the call does with the argument.
                DRtrial = DR_Side
                AnalyzeSlopeStabilityCaseSoilOnly(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, PtStart, Rvalue, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, SLTemp2, UseSlopeCodeB, y3Dmin, y3Dmax, True, False, 0.0#, 0.0#, 0.0#, 0.0#, MyScratch, OptRecordScratch, P3)
                DR_Side = DRtrial
                FX_Best = FSrot
                ' FXlast becomes the reference thrust of the starting surface. A NaN result is
                ' replaced by 0 so that any later valid positive thrust counts as an improvement.
                FXlast = CustomSurface_HorizontalForce(ActiveOnly, True, FSINIT, MyN, DS, tempUserCode, MyB, MySoils, SL, PtStart, Rvalue, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, SLTemp2, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, False, False, 0.0#, 0.0#, 0.0#, DoNotUpdateMainForm, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, PostSearchUseRC, IncludeNailsInRes, P3)
                If Double.IsNaN(FXlast) = True Then FXlast = 0.0#

                If SL.AUTO_DXi <= 0.0# Then SL.AUTO_DXi = 1.0#

                Dim QueryLimitActive As Double
                Dim QueryLimitPassive As Double
                Dim FXQ As Double
                Dim XLtry As Double
                Dim XRtry As Double

                ' Grid steps for refining the end points. The active case uses a fifth of the left
                ' range and a quarter of the right range. The passive case uses a quarter and a
                ' fifth, each capped by MyDXstart. For example, a left range of 10 gives an active
                ' step of 2, so XLtry takes the values 10, 8, 6, 4, 2 and 0.
                If DR_Side <= 0 Then
                    'Active launch mode fixed confining line
                    QueryLimitActive = Abs(SL.AUTO_XLmax - SL.AUTO_XLmin) / 5
                    QueryLimitPassive = Abs(SL.AUTO_XRmax - SL.AUTO_XRmin) / 4
                Else
                    'Passive launch mode fixed confining line
                    QueryLimitActive = Min(Abs(SL.AUTO_XLmax - SL.AUTO_XLmin) / 4, MyDXstart)
                    QueryLimitPassive = Min(Abs(SL.AUTO_XRmax - SL.AUTO_XRmin) / 5, MyDXstart)
                End If

                FXQ = FXlast

                ' A zero step would never advance the For loops below, so each non-positive step
                ' is replaced by 1.
                If QueryLimitPassive <= 0.0# Then QueryLimitPassive = 1.0#
                If QueryLimitActive <= 0.0# Then QueryLimitActive = 1.0#

                ' Two-dimensional sweep: the left end runs from AUTO_XLmax down to AUTO_XLmin, and
                ' for each left end the right end runs from AUTO_XRmin up to AUTO_XRmax. A pair is
                ' accepted only when the examined thrust FXQ is a number, the call succeeds, and
                ' FXQ beats the best so far.
                For XLtry = SL.AUTO_XLmax To SL.AUTO_XLmin Step -QueryLimitActive
                    XLeft = XLtry
                    For XRtry = SL.AUTO_XRmin To SL.AUTO_XRmax Step QueryLimitPassive
                        XRight = XRtry
                        'only test surfaces whose end points lie outside the active wall
                        If SurfacePointIsWithinActiveWall(XLeft, MyN, DS) < 0 And SurfacePointIsWithinActiveWall(XRight, MyN, DS) < 0 Then
                            UserSuccess = ExamineSlidingSurfaceToExistingAutoActive(MyN, FXlast, SLBest, XLeft, XRight, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex, UserSoilCase1, UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, PtStart, Rvalue, PTsource, PTtarget, Aact, Apas, AvoidDRrev, PTA, OptForceBothDirections, ActiveOnly, FXQ, OptUseEQK, IsCritical, DoNotUpdateMainForm, Is3D, Width3D, P3)
                            If FXQ > FXlast And UserSuccess = True Then
                                If Double.IsNaN(FXQ) = False Then
                                    FXlast = FXQ
                                    Try
                                        accept = True
                                        SLBest.Copy(SLBest, SLTemp2)
                                        IterationLast += 1
                                        ' The text box is cleared after more than
                                        ' RefreshEveryNIterations accepted pairs, so the log shows
                                        ' only the latest messages.
                                        If IterationLast > RefreshEveryNIterations Then
                                            If TXT_Up IsNot Nothing Then TXT_Up.Text = ""
                                            IterationLast = 0
                                        End If
                                        Tstr = "Auto search xl= " & Round(XLeft, 3) & ", xR= " & Round(XRight, 3) & ", FX= " & Round(FXQ, 3) & DS.ProjectInfo.UnitF & vbCrLf
                                        Update_TXTbox(TXT_Up, Tstr)
                                        If MyFRM IsNot Nothing Then MyFRM.SetTemporarySurfaceForAutoIteration(Me)
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If
                        End If
                    Next XRtry
                Next XLtry

                ' After the grid sweep, the object state is copied into SF, and SLTemp2 and SLBest
                ' are synchronized so that both the node search and the extrapolation start from
                ' the same surface.
                If accept = True Then
                    Copy(Me, SF)
                    CopySlices(Me, SF)
                    PtStart.FSrotExists = True
                    SLTemp2.Copy(SLTemp2, SLBest)
                End If

                ' A second pass varies only the left end. XRight keeps the last value it was given
                ' in the grid loop above.
                For XLtry = SL.AUTO_XLmax To SL.AUTO_XLmin Step -QueryLimitActive
                    XLeft = XLtry
                    If SurfacePointIsWithinActiveWall(XLeft, MyN, DS) < 0 And SurfacePointIsWithinActiveWall(XRight, MyN, DS) < 0 Then
                        UserSuccess = ExamineSlidingSurfaceToExistingAutoActive(MyN, FXlast, SLBest, XLeft, XRight, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex, UserSoilCase1, UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, PtStart, Rvalue, PTsource, PTtarget, Aact, Apas, AvoidDRrev, PTA, OptForceBothDirections, ActiveOnly, FXQ, OptUseEQK, IsCritical, DoNotUpdateMainForm, Is3D, Width3D, P3)
                        If FXQ > FXlast And UserSuccess = True Then
                            If Double.IsNaN(FXQ) = False Then
                                FXlast = FXQ
                                Try
                                    accept = True
                                    SLBest.Copy(SLBest, SLTemp2)
                                    Tstr = "Auto search xl= " & Round(XLeft, 3) & ", xR= " & Round(XRight, 3) & ", FX= " & Round(FXQ, 3) & DS.ProjectInfo.UnitF & vbCrLf
                                    IterationLast += 1
                                    If IterationLast > RefreshEveryNIterations Then
                                        If TXT_Up IsNot Nothing Then TXT_Up.Text = ""
                                        IterationLast = 0
                                    End If
                                    Update_TXTbox(TXT_Up, Tstr)
                                Catch ex As Exception
                                End Try
                            End If
                        End If
                    End If
                Next XLtry

                Dim UltimateActiveX() As Integer
                Dim UltimateActiveY() As Integer
                ' Nine direction entries (0 to 8) are prepared for AUTO_MovePoints. Elsewhere the
                ' code treats dTstep = 8 as the point where no direction is left to try at the
                ' current node.
                ReDim UltimateActiveX(8)
                ReDim UltimateActiveY(8)

                AUTO_SetDirectionVectors(UltimateActiveX, UltimateActiveY)

                Dim iCtr As Integer
                Dim dTriang_X() As Double
                Dim dTriang_Y() As Double
                Dim iEnd As Integer
                Dim iend0 As Integer
                Dim iStep As Integer
                Dim dTstep As Integer
                Dim MoveRejected As Boolean
                Dim FStol0 As Double
                Dim ErrDXTot As Double
                Dim dxxTol As Double
                Dim DoExtend As Boolean
                Dim FSGoal As Double
                Dim FXextend As Double
                Dim NS As Integer

                iCtr = SLTemp2.PT.GetUpperBound(0)
                ReDim dTriang_X(iCtr)
                ReDim dTriang_Y(iCtr)
                AUTO_PassInitialDeltas(dTriang_X, dTriang_Y, SL)
                dTriang_Y(0) = 0.0#
                dTriang_Y(iCtr) = 0.0#
                iStep = 1
                dTstep = 0
                FStol0 = 0.001
                iEnd = SLBest.PT.GetUpperBound(0)
                dxxTol = MyDXtol

                ' For DR_Side -1 the walk starts at the last node and moves toward node 0, and the
                ' last node's steps are zeroed. For DR_Side 1 the walk starts just before node 0
                ' and moves upward, with node 0's steps zeroed. Any other value, such as 0, leaves
                ' iBase at 0 and iStep at 1, so the walk starts at node 1.
                Select Case DR_Side
                    Case -1
                        iBase = iEnd
                        iStep = -1
                        dTriang_X(iBase) = 0.0#
                        dTriang_Y(iBase) = 0.0#
                    Case 1
                        iBase = -1
                        iStep = 1
                        dTriang_X(0) = 0.0#
                        dTriang_Y(0) = 0.0#
                End Select
                ' iend0 stores the starting node. The sweep returns to it after an extrapolation
                ' attempt.
                iend0 = iBase
                dTstep = 6

                Dim NmaxSearch As Integer
                Dim IterDouble As Integer
                Dim iterMax As Integer
                Dim ExtendTotal As Integer
                Dim RestartLimit As Integer
                Dim RefreshInterval As Integer 'refresh if more than this interval has elapsed
                Dim startTimer As DateTime
                Dim ListSwitchStep As Integer
                Dim AXcounter As Integer

                ' The node search runs at least 1500 iterations. It stops after 40 consecutive
                ' non-improving evaluations (iterMax) or, once past 100 iterations, if no positive
                ' thrust has been found.
                NmaxSearch = Max(1500, SL.AUTO_MaxIter)
                IterDouble = 0
                iterMax = 40
                ExtendTotal = 0
                RestartLimit = 100
                ' Lowers the reference so that the unchanged surface evaluated at iD = 0 counts as
                ' an improvement and is copied into SF. For example, a reference of 100 becomes
                ' 90, and the same surface scoring 100 beats it. Because iD = 0 then continues
                ' before FXlast is updated, the next trial only has to beat 90.
                FXlast = FXlast * 0.9
                FStol0 = 0.001
                RefreshInterval = 400
                startTimer = Now
                ListSwitchStep = 0
                AXcounter = 0

                For iD = 0 To NmaxSearch
                    Try
                        UserSuccess = False
                        ' The first iteration evaluates the starting surface without moving any
                        ' node.
                        If iD <= 0 Then GoTo EvaluateSurface

                        If iD > RestartLimit And FXlast <= 0 Then
                            FXinit = 0.0#
                            Exit For
                        End If

                        ListSwitchStep = 0
NextNode:
                        ' Moves to the next node in the walk direction, clamped at node 0 or the
                        ' last node so that the index never runs past the end being approached.
                        iBase = iBase + iStep
                        Select Case DR_Side
                            Case -1
                                iBase = Max(iBase, 0)
                            Case 1
                                iBase = Min(iBase, iEnd)
                        End Select

                        ' The stored per-node steps are converted by AUTO_ReturnNormalDelta and
                        ' their magnitude is used. The node's current position is saved in
                        ' PointBase so that a failed move can be undone.
                        dxx = Abs(AUTO_ReturnNormalDelta(dTriang_X(iBase)))
                        dzz = Abs(AUTO_ReturnNormalDelta(dTriang_Y(iBase)))
                        If iBase = 0 Or iBase = iCtr Then dzz = 0.0#
                        PointBase = SLTemp2.PT(iBase)
MoveAgain:
                        MoveRejected = False
                        ' AUTO_MovePoints moves node iBase by dxx and dzz in the direction chosen
                        ' by dTstep. It sets MoveRejected when the new position is not allowed.
                        AUTO_MovePoints(SLTemp2, DS, MyN, iBase, dxx, dzz, SL, UltimateActiveX, UltimateActiveY, dTstep, MoveRejected, Xground, Zground, PointBase, ActiveOnly, PTbase.Y, PassiveOnly, PTbase.Y, P3)

                        ' When a move is rejected with directions still left, the same node is
                        ' retried up to iterMax times, plus one more round through AXcounter. When
                        ' all directions are used up, the walk moves on to other nodes instead.
                        ' After iterMax node switches, dxx is tripled (to at least 1) and the
                        ' counter is halved for one final round.
                        If MoveRejected = True Then
                            If dTstep < 8 Then
                                ListSwitchStep = ListSwitchStep + 1
                                If ListSwitchStep <= iterMax Then GoTo MoveAgain
                                AXcounter = AXcounter + 1
                                If AXcounter < 2 Then GoTo MoveAgain
                            Else
                                Select Case DR_Side
                                    Case -1
                                        ' Reaching the node the walk started from with no valid
                                        ' move ends this iteration without evaluating the surface.
                                        If iBase = iEnd Then Continue For
                                    Case 1
                                        If iBase = 0 Then Continue For
                                End Select

                                ListSwitchStep = ListSwitchStep + 1
                                If ListSwitchStep <= iterMax Then GoTo NextNode

                                dxx = Max(dxx * 3, 1.0#)
                                ListSwitchStep = CInt(ListSwitchStep * 0.5)
                                AXcounter = AXcounter + 1
                                If AXcounter < 2 Then GoTo NextNode
                            End If
                        End If
EvaluateSurface:
                        ListSwitchStep = 0
                        AXcounter = 0

                        ' Evaluates the thrust of the working surface. A NaN result skips both the
                        ' acceptance and the restore logic and falls through to the direction
                        ' check below.
                        FXnew = CustomSurface_HorizontalForce(ActiveOnly, True, FSINIT, MyN, DS, tempUserCode, MyB, MySoils, SL, PtStart, Rvalue, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, SLTemp2, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, False, False, 0.0#, 0.0#, 0.0#, DoNotUpdateMainForm, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, PostSearchUseRC, IncludeNailsInRes, P3)
                        If Double.IsNaN(FXnew) = False Then
                            ' After iterMax consecutive evaluations without improvement, the
                            ' search stops and the best state reached so far is kept. With
                            ' earthquake loading the thrust is split: FXnoEQ is recomputed on
                            ' SLBest with earthquake loading switched off, and FX_EQ is the
                            ' difference.
                            If IterDouble >= iterMax Then
                                'no improvement over the allowed number of trials: keep the best surface found
                                FXinit = FXlast
                                Copy(Me, SF)
                                CopySlices(Me, SF)
                                SlopeStabIsCalculated = True

                                If OptUseEQK = True Then
                                    FXnoEQ = CustomSurface_HorizontalForce(ActiveOnly, True, FSINIT, MyN, DS, tempUserCode, MyB, MySoils, SL, PtStart, Rvalue, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, SLBest, UseSlopeCodeB, y3Dmin, y3Dmax, False, False, False, 0.0#, 0.0#, 0.0#, DoNotUpdateMainForm, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, PostSearchUseRC, IncludeNailsInRes, P3)
                                    FX_EQ = FXinit - FXnoEQ
                                Else
                                    FXnoEQ = FXinit
                                    FX_EQ = 0.0#
                                End If

                                Exit For
                            End If

                            ' An improvement resets the no-improvement counter, and ErrDXTot
                            ' records the absolute gain used in the convergence test.
                            If FXnew > FXlast Then
                                IterDouble = 0
                                ErrDXTot = Abs(FXnew - FXlast)

                                Tstr = "Stage " & MyN & ": active wedge search => " & Round(FXnew, 4) & DS.ProjectInfo.UnitF & vbCrLf

                                NS = Slices.GetUpperBound(0)  'number of slices

                                Calc_Message = Tstr

                                Try
                                    'only write out the position if it is improved from the last one
                                    If Round(FXnew, 4) > Round(FXlast, 4) And OptRefreshForm Then
                                        IterationLast += 1

                                        If IterationLast > RefreshEveryNIterations Then
                                            If TXT_Up IsNot Nothing Then TXT_Up.Text = ""
                                            IterationLast = 0
                                        End If
                                        Update_TXTbox(TXT_Up, Tstr)

                                        If MyFRM IsNot Nothing Then
                                            MyFRM.SetTemporarySurfaceForAutoIteration(Me)
                                            If TimeFromStartExceedsLimit(startTimer, RefreshInterval) Then
                                                MyFRM.Refresh()
                                            End If
                                        End If
                                    End If
                                Catch ex As Exception
                                End Try

                                FXinit = FXlast
                                ' Inside this branch FXnew already exceeds FXlast, so the current
                                ' state is always copied into SF together with the search
                                ' direction.
                                If FXlast <= FXnew Then
                                    Copy(Me, SF)
                                    CopySlices(Me, SF)
                                    SF.DR_Side = DR_Side
                                End If
                                If iD = 0 Then Continue For

                                ' Relative gain of this step. For example, going from FXlast = 200
                                ' to FXnew = 200.1 gives 0.0005, which is within the 0.001
                                ' tolerance.
                                If FXlast > 0 Then ErrDXRel = Abs(ErrDXTot / FXlast)

                                FXinit = FXnew

                                ' Convergence needs three things: a relative gain within FStol0, a
                                ' positive thrust, and every per-node step within dxxTol according
                                ' to AUTO_DXiCheckTolerance. When all three hold, the result is
                                ' stored and the search ends.
                                If ErrDXRel <= FStol0 And FXinit > 0.0# AndAlso AUTO_DXiCheckTolerance(dTriang_X, dTriang_Y, dxxTol) = True Then
                                    If MyFRM IsNot Nothing Then MyFRM.Refresh()
                                    UserSuccess = True
                                    FXinit = FXnew
                                    Copy(Me, SF)
                                    CopySlices(Me, SF)
                                    SlopeStabIsCalculated = True

                                    ' A label point for the critical surface is placed a quarter
                                    ' of the surface length in from the appropriate end. Its
                                    ' height is the higher of the two end-slice tops plus FSGoal,
                                    ' which is 10, or 3 when UnitSystem exceeds 1.
                                    FSGoal = 10.0#
                                    If DS.ProjectInfo.UnitSystem > 1 Then FSGoal = 3.0#

                                    Select Case DR_Side
                                        Case -1
                                            DS.Staging(0).S(MyN).SLPcrit.X = (Slices(Slices.GetUpperBound(0)).Xs2 - (0.25 * (Slices(Slices.GetUpperBound(0)).Xs2 - Slices(0).Xs1)))
                                            DS.Staging(0).S(MyN).SLPcrit.Y = Max(Slices(Slices.GetUpperBound(0)).ZT2, Slices(0).ZT1) + FSGoal
                                        Case 1
                                            DS.Staging(0).S(MyN).SLPcrit.X = (Slices(0).Xs1 + (0.25 * (Slices(Slices.GetUpperBound(0)).Xs2 - Slices(0).Xs1)))
                                            DS.Staging(0).S(MyN).SLPcrit.Y = Max(Slices(Slices.GetUpperBound(0)).ZT2, Slices(0).ZT1) + FSGoal
                                    End Select

                                    If OptUseEQK = True Then
                                        FXnoEQ = CustomSurface_HorizontalForce(ActiveOnly, True, FSINIT, MyN, DS, tempUserCode, MyB, MySoils, SL, PtStart, Rvalue, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, SLTemp2, UseSlopeCodeB, y3Dmin, y3Dmax, False, False, False, 0.0#, 0.0#, 0.0#, DoNotUpdateMainForm, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, PostSearchUseRC, IncludeNailsInRes, P3)
                                        FX_EQ = FXinit - FXnoEQ
                                    Else
                                        FXnoEQ = FXinit
                                        FX_EQ = 0.0#
                                    End If

                                    Exit For
                                End If

                                ' After a successful move, any node step still above the tolerance
                                ' grows by the distance the node just moved. For example, a step
                                ' of 0.5 followed by a move of 0.5 becomes 1.0, which speeds up
                                ' progress in a productive direction.
                                If dTriang_X(iBase) > dxxTol Then dTriang_X(iBase) += Abs(SLTemp2.PT(iBase).X - PointBase.X)
                                If dTriang_Y(iBase) > dxxTol Then dTriang_Y(iBase) += Abs(SLTemp2.PT(iBase).Y - PointBase.Y)
                                ' Resets the direction cycle so that the next node starts from its
                                ' first direction.
                                dTstep = 0

                                If iBase = 0 Then I = iBase

                                ' When the walk reaches the far end, iBase wraps to the other end
                                ' so that the next NextNode step starts a new sweep.
                                Select Case DR_Side
                                    Case -1
                                        If iBase = 0 Then
                                            iBase = iCtr
                                        End If
                                    Case 1
                                        If iBase = iCtr Then
                                            iBase = 0
                                        End If
                                End Select

                                FXlast = FXnew
                                Continue For
                            End If

                            ' A non-improving trial counts toward the iterMax stop. The moved node
                            ' is restored, and its steps are halved once every direction has been
                            ' tried without success.
                            IterDouble += 1
                            If iD = 0 Then Continue For

                            'restore the point and halve the step once all directions are exhausted
                            SLTemp2.PT(iBase) = PointBase
                            If dTstep = 8 Then
                                dTriang_X(iBase) = dTriang_X(iBase) * 0.5
                                dTriang_Y(iBase) = dTriang_Y(iBase) * 0.5
                            End If
                        End If

                        ' While directions remain, the same node is moved again in the next
                        ' direction instead of advancing the iteration.
                        If dTstep <> 8 Then GoTo MoveAgain

                        ExtendTotal = ExtendTotal + 1
                        DoExtend = False

                        ' All directions at this node are exhausted. If this is the end node of
                        ' the sweep, the walk restarts from iend0, and extrapolating the surface
                        ' past its ends is tried.
                        Select Case DR_Side
                            Case -1
                                If iBase = 0 Then
                                    iBase = iend0
                                    DoExtend = True
                                End If
                            Case 1
                                If iBase = iEnd Then
                                    iBase = iend0
                                    DoExtend = True
                                End If
                        End Select

                        If DoExtend = True Then
                            ' AUTO_ExtrapolateSurface builds a candidate in SLTemp3 from SLBest
                            ' and SLTemp2. The candidate replaces the working surface only if its
                            ' thrust beats the last evaluated FXnew. Afterwards SLBest is
                            ' synchronized with SLTemp2 whether or not the candidate was kept.
                            If AUTO_ExtrapolateSurface(SLBest, SLTemp2, SLTemp3, Xground, Zground) Then
                                FXextend = CustomSurface_HorizontalForce(ActiveOnly, True, FSINIT, MyN, DS, tempUserCode, MyB, MySoils, SL, PtStart, Rvalue, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, SLTemp3, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, False, False, 0.0#, 0.0#, 0.0#, DoNotUpdateMainForm, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, PostSearchUseRC, IncludeNailsInRes, P3)
                                If Double.IsNaN(FXextend) = False And Double.IsNaN(FXnew) = False Then
                                    If FXextend > FXnew Then
                                        FXlast = FXextend
                                        Copy(Me, SF)
                                        CopySlices(Me, SF)
                                        SF.DR_Side = DR_Side
                                        SLTemp3.Copy(SLTemp3, SLTemp2)
                                    End If
                                End If
                            End If

                            SLTemp2.Copy(SLTemp2, SLBest)
                        End If

                        ' Resets the direction cycle so that the next iteration moves the next
                        ' node from its first direction.
                        dTstep = 0

                    Catch ex As Exception
                    End Try
                Next iD
            End If

            ' Takes the final thrust. When earthquake loading is on, the earthquake-free part is
            ' reported, and negative results are clamped to 0. The two early exits never reach
            ' this point.
            FX = FXinit
            If OptUseEQK Then FX = FXnoEQ
            If FX < 0.0# Then FX = 0.0#
            ThrustIsCalculated = True
        End Sub

    End Class
End Module

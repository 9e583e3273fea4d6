' Builds the starting collection of candidate sliding surfaces for one stage's automatic slope
' stability search, scoring each candidate's factor of safety (FS) through
' AnalyzeSlopeStabilityCase. A usable user-defined start surface ends the routine at once.
' Otherwise, surfaces come either from a sweep of left and right entry/exit positions or, on steep
' ground, from pairs of generated entry and egress nodes. The lowest FS is kept in CustomSL2 and
' CustomSLINIT. A neighborhood search around that best surface refines the minimum, the final
' surface is recomputed with soil nail mobilization and copied into SF, and spread and soft-layer
' sets are appended. Every set in MySETS then receives the shared inputs later iterations need.
Imports HelixPile.MODsoils
Imports GeometryLibNet

Imports System.Numerics

Imports Microsoft.VisualBasic.FileIO

Imports System.Math

Imports MathNet
Imports MathNet.Numerics.LinearAlgebra.Double
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics

Partial Module MOD_SlopeStabl

    Partial Public Class SlidingSurface

        ''' <summary>
        ''' Returns True when any set in MySETS has an FS. After scoring the user start surface it
        ''' returns False at once, leaving MySETS unchanged. Most ByRef arguments are passed
        ''' straight to the analysis and generation calls. SF receives the final minimum surface,
        ''' and SLP is redimensioned to a single point.
        ''' </summary>
        Public Function AutoSearchSetInitial(ByRef MySETS As List(Of AutoSlopeSlidingSurfaceSet), ByRef nSTEPS As Integer, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef DR_Side As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SL As SlopeSearch, ByRef Windex As Integer, ByRef SLP As SlopePoint(,), ByRef SF As SlidingSurface, ByRef TXT_Up As TextBox, ByRef UserSoilCase1 As Integer, ByRef UseCustomLineMode As Boolean, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep, ByRef MyFRM As FormMainNew, ByVal OptCloneDS As Boolean) As Boolean
            Dim ix As Integer
            Dim iy As Integer
            Dim mW As Integer
            Dim Xi As Double
            Dim Xf As Double
            Dim Yi As Double
            Dim Yf As Double
            Dim dX As Double
            Dim dY As Double


            Dim jx As Integer
            Dim xlx As Double

            Dim i As Integer
            Dim j As Integer

            Dim oldFS As Double

            Dim sb As String
            Dim iX1 As Double
            Dim iX2 As Double
            Dim iY1 As Double
            Dim iY2 As Double
            Dim MyX As Double
            Dim MyY As Double

            Dim debugPrint As Boolean
            Dim ii As Integer


            Dim Xcenter As Double
            Dim Ycenter As Double
            Dim XC1 As Double
            Dim YC1 As Double

            Dim nPmax As Integer
            Dim liftCutoffCode As Integer

            Dim UseSideWedges As Boolean

            Dim NoSearch As Boolean

            Dim SlopeFSdatabase As String


            Dim Laux As Double

            Dim MIN_FS As Double

            Dim i2 As Integer
            Dim FSileft As Double
            Dim FSiright As Double

            Dim a1 As Double
            Dim a2 As Double


            Dim myDS_MIN As DesignSection


            Dim NNN As Integer

            Dim ctr As Integer
            Dim ctr_SB As Integer

            Const MaxFS As Double = 1.0E+06

            Dim ma As Double
            Dim mb As Double
            Dim Mc As Double
            Dim Md As Double

            Dim GoodVariant As Boolean

            Dim M1 As Double
            Dim M2 As Double

            Dim L1 As Double
            Dim L2 As Double

            Dim istart_l As Integer
            Dim istart_r As Integer

            Dim Xx1 As Double
            Dim Xx2 As Double

            Dim UseSecant As Boolean

            Dim iix As Integer

            Dim AutoSearch As Boolean
            Dim GotValid As Boolean

            Dim AvoidInfinitePoints As Boolean

            Dim DXDX As Double

            Dim DISTMIN As Double
            Dim DISTMAX As Double
            Dim DISTSTEP As Double

            Dim FirstBL As Boolean
            Dim DISTline As Double
            Dim FL As Double
            Dim Dum As Double
            Dim tempDS As DesignSection
            Dim xsearch_max As Double
            Dim ZTOP As Double
            Dim Xg As Double
            Dim ITTER As Integer

            Dim mAX_LINES As Integer
            Dim mDIST_STEP As Integer
            Dim mDK As Integer
            Dim mDHK As Integer

            Const MaxY As Double = 1000000

            Dim mLmax As Double
            Dim mC_B As Double

            Dim xmin1 As Double
            Dim xmax1 As Double
            Dim xmin2 As Double
            Dim xmax2 As Double

            Dim Hstep As Double
            Dim Lmax As Double
            Dim LL1 As Double
            Dim dLL1 As Double
            Dim Ziz() As Double


            Dim xlMov As Integer

            Dim DXXX As Double
            Dim DZZZ As Double

            Dim SurfPt1 As Point
            Dim SurfPt2 As Point
            Dim SurfPt3 As Point
            Dim SurfPt4 As Point

            Dim _Xej As Double()

            Dim xL_cr As Double
            Dim xR_cr As Double

            Dim i_jmax As Integer
            Dim i_imax As Integer

            Dim Ds_min_temp As DesignSection

            Dim Printit As Boolean

            Dim istepCount As Integer

            Dim A_act As Double
            Dim A_pas As Double

            Dim A_3Dmin As SlopePoint
            Dim CalculateFs As Boolean
            Dim EE_temp As Boolean
            Dim FScriticalTolerance As Double
            Dim XLdelta As Double
            Dim XRdelta As Double


            Dim revXgrnd() As Double
            Dim revZgrnd() As Double

            Dim PrintMessages As Boolean = True

            Dim FS_old As Double

            Dim SSegB1 As Double
            Dim SSegB2 As Double

            ' This empty SurfaceLine is only handed to the soil nail mobilization of the final
            ' surface.
            Dim secLine As SurfaceLine = New SurfaceLine

            Dim ctrCall As Integer = 0
            ' ctrCall counts accepted neighborhood improvements; once it passes MaxCtrCall, the
            ' progress text box is cleared.
            Dim MaxCtrCall As Integer = 10
            Dim oldFSrotP As Double = MaxFS
            A_act = SL.A_act
            A_pas = SL.A_pas
            ' The side is stored on this instance so that every newly created set's MySur can be
            ' given the same value.
            Me.DR_Side = DR_Side

            ix = 0
            iy = 0

            iX1 = SL.Xc
            iX2 = iX1 + SL.DXX
            iY1 = SL.Yc
            iY2 = iY1 + SL.DZZ


            dX = 0
            dY = 0
            dX = (iX2 - iX1) / SL.nX
            dY = (iY2 - iY1) / SL.nY

            Dim BL_PT1 As Dpoint
            Dim BL_PT2 As Dpoint
            Dim PT2_old As Dpoint
            ix = 0
            iy = 0

            BL_PT1 = New Dpoint
            BL_PT2 = New Dpoint
            PT2_old = New Dpoint

            BL_PT1.X = SL.BL_PT1.X
            BL_PT1.Y = SL.BL_PT1.Y
            BL_PT2.X = SL.BL_PT2.X
            BL_PT2.Y = SL.BL_PT2.Y

            ' Orders the base line points so BL_PT1 is the left one; both points are later handed
            ' to soil nail mobilization.
            If SL.BL_PT2.X < SL.BL_PT1.X Then
                BL_PT2.X = SL.BL_PT1.X
                BL_PT2.Y = SL.BL_PT1.Y
                BL_PT1.X = SL.BL_PT2.X
                BL_PT1.Y = SL.BL_PT2.Y
            End If




            ' SLP shrinks to one grid point, seeded with the search origin and no FS; every set
            ' later refers to this same array.
            ReDim SLP(ix, iy)
            Laux = 0.0



            Laux = SL.Rotation * Math.PI / 180.0

            ' The flag is cleared first and set back to True only after a final minimum surface is
            ' recomputed and copied out, so any early return or abort leaves the stage marked as
            ' not calculated.
            DS.Staging(0).S(MyN).SlopeStabIsCalculated = False

            Dim BLndiv As Integer = Math.Max(SL.BL_Ndiv, 0)

            Dim MIN_ROT_PT As Dpoint = New Dpoint
            Dim MIN_ROT_Pt2 As Dpoint = New Dpoint

            SLP(ix, iy).X = iX1
            SLP(ix, iy).Y = iY1
            SLP(ix, iy).FSrotExists = False

            oldFSrotP = MaxY

            Dim xLS As Double
            Dim xRS As Double
            Dim dStep As Integer
            Dim XL3DB As Double
            Dim XR3DB As Double
            Dim LmaxB As Double
            Dim CB As Double

            Dim AutoSLSS As AutoSlopeSlidingSurfaceSet
            AutoSLSS = New AutoSlopeSlidingSurfaceSet

            Me.Copy(Me, AutoSLSS.MySur)

            Dim XL3D As Double
            Dim XR3D As Double
            Dim nPTMP As Integer
            Dim legFS As Double
            Dim XLstep As Double
            Dim XRstep As Double
            Dim j_MIN As Integer
            Dim xleft_min As Double
            Dim Lmax3D As Double
            Dim C3D As Double
            Dim xRight_min As Double
            Dim xMIN As Double
            Dim dxmin As Double
            Dim xmax As Double
            Dim i_MIN As Integer
            Dim dxmax As Double
            Dim jy As Integer
            Dim dK As Integer
            Dim Ldist As Double
            Dim FSP As Double
            Dim dHSTEP As Integer
            Dim DD1 As Double
            Dim DD2 As Double

            Dim REV_SL As Integer
            Dim REV_FS As Double

            Dim temp_X As Double
            Dim temp_Y As Double

            Dim FSgoodfl As Double

            Dim done As Boolean

            Dim GoodFail_X As List(Of Double)
            Dim GoodFail_Y As List(Of Double)
            Dim GoodFail_FS As List(Of Double)

            Dim Xdraw As Double
            Dim Fdraw As Double

            Dim folder_NAME As String


            Dim Ksw As Integer

            ' Converts the tolerance from percent to a fraction, with a floor of 0.001. For
            ' example, a ForceTolerance of 0.05 gives 0.0005, which is raised to 0.001. Only the
            ' base-slice check in the neighborhood search uses it.
            FScriticalTolerance = SL.ForceTolerance / 100.0
            FScriticalTolerance = Math.Max(FScriticalTolerance, 0.001)

            ' The sweep tries six starting surfaces (ctr 0 to 5). MIN_FS starts high so the first
            ' valid FS is always accepted.
            nPTMP = 5
            MIN_FS = 1000.0

            ' XL steps up from AUTO_XLmin while XR steps down from AUTO_XRmax, so the sweep
            ' narrows. For example, an XL range of 0–10 and an XR range of 40–50 give XLdelta 2
            ' and XRdelta -2, pairing (0,50), (2,48) and so on up to (10,40).
            XLdelta = (SL.AUTO_XLmax - SL.AUTO_XLmin) / nPTMP
            XRdelta = (SL.AUTO_XRmin - SL.AUTO_XRmax) / nPTMP

            If DR_Side <= 0 Then
                xLS = (SL.AUTO_XLmin + SL.AUTO_XLmax) / 2
                xRS = (SL.AUTO_XRmin + SL.AUTO_XRmax) / 2
            Else
                xLS = (SL.AUTO_XLmin + SL.AUTO_XLmax) / 2
                xRS = (SL.AUTO_XRmin + SL.AUTO_XRmax) / 2
            End If

            ' A non-positive AUTO_DXi is forced to 1.0 before SL is handed to the generation and
            ' analysis routines.
            If SL.AUTO_DXi <= 0.0 Then
                SL.AUTO_DXi = 1.0
            End If

            Dim AutoSearchStartFromSlopeAngledPolyline As Boolean = False
            ' Chooses between the position sweep and the steep-ground node method, based on the
            ' ground profile and SL.
            AutoSearchStartFromSlopeAngledPolyline = ShouldUseSurfaceFollowingMethod(Xground, Zground, SL, 75.0)

            If DS.Staging(0).S(MyN).UseSlopeAutoSearchStartSurface Then
                'if auto search custom line exists and needs to be used then calculate FS for that line and this is the new minimum surface
                'this will represent minimum surface for cases when previously calculated minimum surface did not meet surveyed safety factor and 
                'the investigated stage is only dependent on user defined minimum slope surface
                AutoSLSS.CustomSL1 = GenerateSlidingSurfaceFromInitialLine(DS.Staging(0).S(MyN).SlopeAutoSearchStart, DS, MyN, DR_Side)
                If AutoSLSS.CustomSL1 IsNot Nothing Then
                    ' This surface is scored on this instance rather than on AutoSLSS.MySur, so
                    ' the FSrotExists and FSrot tested next are this object's own results.
                    Dim AutoSearchSuccess As Integer = AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, A_3Dmin, FSP, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, MIN_ROT_PT, MIN_ROT_Pt2, A_act, A_pas, AutoSLSS.CustomSL1, UseSlopeCodeB, y3Dmin, y3Dmax, 1.0, CalculateFs, PT2_old, EE_temp, True, MyScratch, OptRecordScratch, P3.WallSections, P3)
                    If FSrotExists Then
                        MIN_FS = FSrot
                        AutoSLSS.CustomSL1.Copy(AutoSLSS.CustomSL1, AutoSLSS.CustomSL2)       'this handles case where only one iteration step is selected in auto-search because in that case this sets .CustomSL2
                        ' The user surface also becomes the initial surface.
                        AutoSLSS.CustomSL2.Copy(AutoSLSS.CustomSL2, AutoSLSS.CustomSLINIT)
                        FirstBL = True
                        oldFS = FSrot
                        MIN_FS = oldFS
                        sb = "Auto search start user surface, FS= " & Math.Round(oldFS, 3) & vbNewLine
                        Calc_Message = sb
                        FS_old = FSrot
                        Update_TXTbox(TXT_Up, sb)
                        ' Leaves before PopulateSets, so MySETS is neither extended nor populated,
                        ' and the result is False even though FSrot holds a value.
                        Return False
                    End If
                End If
            End If

            If AutoSearchStartFromSlopeAngledPolyline = False Then
                For ctr = 0 To nPTMP
                    XL3D = SL.AUTO_XLmin + XLdelta * ctr
                    XR3D = SL.AUTO_XRmax + XRdelta * ctr

                    ' A generation failure ends the initial stage: control jumps to PopulateSets
                    ' with whatever MySETS already holds.
                    If Not GenerateReasonableCustomSurfaceNew(MyN, DS, XL3D, XR3D, AutoSLSS.CustomSL1, SL.AUTO_nP, DR_Side, tempUserCode, MyB, MySoils, SL, P3) Then
                        sb = "Stage " & MyN & ": Slope Stability => Automatic failure surface initial surface generation failed. Aborting calculations."
                        Calc_Message = sb
                        oldFSrotP = FS_old
                        Update_TXTbox(TXT_Up, sb)
                        GoTo PopulateSets
                    End If         'there is not enough space between slope lines for this sliding surface to arise
                    ' Surfaces outside the angle limits are skipped without being scored.
                    If SlopeSurfaceMeetsAngleLimitCriteria(AutoSLSS.CustomSL1, Xground, Zground, SL) Then
                        ' A negative return from the analysis counts as no FS, whatever the flag
                        ' says.
                        If AutoSLSS.MySur.AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, A_3Dmin, FSP, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, MIN_ROT_PT, MIN_ROT_Pt2, A_act, A_pas, AutoSLSS.CustomSL1, UseSlopeCodeB, y3Dmin, y3Dmax, 1.0, CalculateFs, PT2_old, EE_temp, True, MyScratch, OptRecordScratch, P3.WallSections, P3) < 0 Then
                            AutoSLSS.MySur.FSrotExists = False
                        End If
                        If AutoSLSS.MySur.FSrotExists Then
                            ' Only a strictly lower FS replaces the best. CustomSL1 is regenerated
                            ' on every pass, so the best candidate survives only in CustomSL2,
                            ' while MySur keeps the state of the last analysed surface.
                            If AutoSLSS.MySur.FSrot < MIN_FS Then
                                MIN_FS = AutoSLSS.MySur.FSrot
                                AutoSLSS.CustomSL1.Copy(AutoSLSS.CustomSL1, AutoSLSS.CustomSL2)      'this handles case where only one iteration step is selected in auto-search because in that case this sets .CustomSL2
                                FirstBL = True
                            End If
                        End If
                    End If
                Next ctr
            Else
                'we are going to generate method based on surface entry and exit points at critical slope angles
                Dim entryNodeList As List(Of NODE) = New List(Of NODE)
                Dim egressNodeList As List(Of NODE) = New List(Of NODE)
                ' The steep method asks for twice as many nodes, so nPTMP becomes 10.
                nPTMP *= 2

                If GenerateEntryExitPointsForSteepSurface(MyN, DS, SL, DR_Side, P3, Xground, Zground, nPTMP, entryNodeList, egressNodeList) Then
                    'we have a collection of nodes 
                    Dim iEgressMax As Integer = egressNodeList.Count - 1
                    ' Entry node i is paired with egress node Count-1-i, so the first entry meets
                    ' the last egress. For example, three nodes on each list give the pairs (0,2),
                    ' (1,1) and (2,0). The loop stops at the end of the shorter list.
                    For i = 0 To Min(entryNodeList.Count - 1, egressNodeList.Count - 1)
                        'for each entry node 
                        iEgressMax = Max(iEgressMax, 0)
                        Dim SurfaceGenerated As Boolean = GenerateReasonableCustomSurfaceFromNodes(MyN, DS, entryNodeList(i), egressNodeList(iEgressMax), AutoSLSS.CustomSL1, SL.AUTO_nP, DR_Side, tempUserCode, MyB, MySoils, SL, P3, Xground, Zground, True)
                        iEgressMax -= 1
                        ' A surface is scored only if it was generated and meets the angle limits,
                        ' and it counts only if the analysis returns zero or more.
                        If SurfaceGenerated AndAlso SlopeSurfaceMeetsAngleLimitCriteria(AutoSLSS.CustomSL1, Xground, Zground, SL) Then
                            If AutoSLSS.MySur.AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, A_3Dmin, FSP, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, MIN_ROT_PT, MIN_ROT_Pt2, A_act, A_pas, AutoSLSS.CustomSL1, UseSlopeCodeB, y3Dmin, y3Dmax, 1.0, CalculateFs, PT2_old, EE_temp, True, MyScratch, OptRecordScratch, P3.WallSections, P3) >= 0 Then
                                If AutoSLSS.MySur.FSrotExists Then
                                    If AutoSLSS.MySur.FSrot < MIN_FS Then
                                        MIN_FS = AutoSLSS.MySur.FSrot
                                        AutoSLSS.CustomSL1.Copy(AutoSLSS.CustomSL1, AutoSLSS.CustomSL2)      'this handles case where only one iteration step is selected in auto-search because in that case this sets .CustomSL2
                                        FirstBL = True
                                    End If
                                End If
                            End If
                        End If
                    Next
                    Dim surfaceCreatedCnt As Integer = 0
                    ' Makes up to 3*nSTEPS attempts to add nSTEPS extra steep surfaces, each in a
                    ' set of its own.
                    For ctr = 0 To nSTEPS * 3 - 1
                        If surfaceCreatedCnt >= nSTEPS Then
                            Exit For
                        End If
                        ' Four pairing patterns rotate with ctr and advance with ctr\4: the same
                        ' index on both lists, entry forward with egress backward, both lists at
                        ' double stride, and entry backward with egress forward. With 10 nodes on
                        ' each list, ctr 0 to 7 gives (0,0), (0,9), (0,0), (9,0), (1,1), (1,8),
                        ' (2,2), (8,1). Mod keeps every index inside its list.
                        Dim sw As Integer = ctr Mod 4

                        Select Case sw
                            Case 0
                                i_imax = (ctr \ 4) Mod entryNodeList.Count
                                iy = (ctr \ 4) Mod egressNodeList.Count
                            Case 1
                                i_imax = (ctr \ 4) Mod entryNodeList.Count
                                iy = egressNodeList.Count - 1 - ((ctr \ 4) Mod egressNodeList.Count)
                            Case 2
                                i_imax = ((ctr \ 4) * 2) Mod entryNodeList.Count
                                iy = ((ctr \ 4) * 2) Mod egressNodeList.Count
                            Case 3
                                i_imax = entryNodeList.Count - 1 - ((ctr \ 4) Mod entryNodeList.Count)
                                iy = (ctr \ 4) Mod egressNodeList.Count
                        End Select

                        Dim AutoSLSS_temp As AutoSlopeSlidingSurfaceSet
                        AutoSLSS_temp = New AutoSlopeSlidingSurfaceSet
                        ' A fresh set per attempt means an accepted set is never overwritten by
                        ' the next candidate.
                        AutoSLSS_temp.MySur.DR_Side = Me.DR_Side
                        If GenerateReasonableCustomSurfaceFromNodes(MyN, DS, entryNodeList(i_imax), egressNodeList(iy), AutoSLSS_temp.CustomSL1, SL.AUTO_nP, DR_Side, tempUserCode, MyB, MySoils, SL, P3, Xground, Zground, True) Then
                            If SlopeSurfaceMeetsAngleLimitCriteria(AutoSLSS_temp.CustomSL1, Xground, Zground, SL) Then
                                If AutoSLSS_temp.MySur.AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, A_3Dmin, FSP, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, MIN_ROT_PT, MIN_ROT_Pt2, A_act, A_pas, AutoSLSS_temp.CustomSL1, UseSlopeCodeB, y3Dmin, y3Dmax, 1.0, CalculateFs, PT2_old, EE_temp, True, MyScratch, OptRecordScratch, P3.WallSections, P3) >= 0 Then
                                    If AutoSLSS_temp.MySur.FSrotExists Then
                                        ' CustomSL2 must hold the surface, as in the other
                                        ' branches, before the set is added.
                                        AutoSLSS_temp.CustomSL1.Copy(AutoSLSS_temp.CustomSL1, AutoSLSS_temp.CustomSL2)
                                        MySETS.Add(AutoSLSS_temp)
                                        surfaceCreatedCnt += 1
                                        ' Message failures are swallowed so that reporting never
                                        ' stops the collection.
                                        Try
                                            sb = "Created steep surface set " & surfaceCreatedCnt & "/" & nSTEPS & ", Left(" & i_imax & "), Right(" & iy & "), FS=" & Math.Round(AutoSLSS_temp.MySur.FSrot, 3) & vbNewLine
                                            Update_TXTbox(TXT_Up, sb)
                                        Catch ex As Exception
                                        End Try
                                    End If
                                End If
                            End If
                        End If

                    Next
                    ' The best paired surface from the first loop is added only if the nSTEPS
                    ' quota was not reached.
                    If FirstBL AndAlso surfaceCreatedCnt < nSTEPS Then
                        MySETS.Add(AutoSLSS)
                        surfaceCreatedCnt += 1

                        Try
                            sb = "Added initial steep surface set, FS=" & Math.Round(AutoSLSS.MySur.FSrot, 3) & vbNewLine
                            Update_TXTbox(TXT_Up, sb)
                        Catch ex As Exception

                        End Try
                    End If

                    ' GotValid becomes true as soon as one steep set has been added.
                    GotValid = surfaceCreatedCnt > 0
                    If surfaceCreatedCnt > 0 Then
                        Try
                            sb = "Created " & surfaceCreatedCnt & " steep surface sets total" & vbNewLine
                            Update_TXTbox(TXT_Up, sb)
                        Catch ex As Exception

                        End Try
                    End If
                Else
                    ' Without nodes, the set is still added although nothing was scored into it.
                    ' GotValid then follows FirstBL, which nothing on this path has set.
                    MySETS.Add(AutoSLSS)
                    GotValid = FirstBL

                End If

            End If

            ' Everything below needs a best initial surface; without one, no neighborhood, spread
            ' or soft-layer sets are made, and control falls through to PopulateSets.
            If FirstBL Then
                AutoSLSS.CustomSL2.Copy(AutoSLSS.CustomSL2, AutoSLSS.CustomSLINIT)
                ' Re-scores the best surface on MySur, because MySur last held the final loop
                ' candidate, not necessarily the best one. oldFS and MIN_FS then start from this
                ' FS.
                AutoSLSS.MySur.AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, A_3Dmin, FSP, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, MIN_ROT_PT, MIN_ROT_Pt2, A_act, A_pas, AutoSLSS.CustomSL2, UseSlopeCodeB, y3Dmin, y3Dmax, 1.0, CalculateFs, PT2_old, EE_temp, True, MyScratch, OptRecordScratch, P3.WallSections, P3)

                oldFS = AutoSLSS.MySur.FSrot
                MIN_FS = oldFS
                'modify seconf dimensional search step
                If DR_Side <= 0 Then
                    ' Each search step is a quarter or a fifth of its range and never below 1.0.
                    ' The finer fifth goes to the left range when DR_Side <= 0 and to the right
                    ' range otherwise. For example, DR_Side 0 with an XL range of 10 and an XR
                    ' range of 10 gives XLstep 2 and XRstep 2.5.
                    XLstep = Math.Max(Abs(SL.AUTO_XLmax - SL.AUTO_XLmin) / 5, 1.0)
                    XRstep = Math.Max(Abs(SL.AUTO_XRmax - SL.AUTO_XRmin) / 4, 1.0)
                Else
                    XLstep = Math.Max(Abs(SL.AUTO_XLmax - SL.AUTO_XLmin) / 4, 1.0)
                    XRstep = Math.Max(Abs(SL.AUTO_XRmax - SL.AUTO_XRmin) / 5, 1.0)
                End If
                If Not AutoSearchStartFromSlopeAngledPolyline Then
                    'step through other surfaces in the neighborhood of the earlier surface (about its center)
                    For Xx1 = SL.AUTO_XLmax To SL.AUTO_XLmin Step -XLstep
                        XL3D = Xx1
                        For Xx2 = SL.AUTO_XRmin To SL.AUTO_XRmax Step XRstep
                            XR3D = Xx2
                            ' MIN_FS equals oldFS on entry, so the branch is taken only if oldFS
                            ' comes back lower from the call. Because And evaluates both operands,
                            ' the call runs at every grid point regardless.
                            If AutoSLSS.MySur.ExamineSlidingSurfaceToExistingAuto(MyN, oldFS, AutoSLSS.CustomSL2, XL3D, XR3D, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex, UserSoilCase1, UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, A_3Dmin, FSP, MIN_ROT_PT, MIN_ROT_Pt2, A_act, A_pas, CalculateFs, PT2_old, EE_temp, MyScratch, OptRecordScratch, P3) And oldFS < MIN_FS Then
                                'we have minimum found that is better than previous minimum change to new minimum values
                                If AutoSLSS.MySur.FSrotExists AndAlso Not AutoSLSS.MySur.BaseSliceChecksAreProper(AutoSLSS.MySur.Slices, FScriticalTolerance, DS.ProjectInfo, PrintMessages) Then
                                    AutoSLSS.MySur.FSrotExists = False
                                End If
                                If AutoSLSS.MySur.FSrotExists Then
                                    MIN_FS = oldFS
                                    GotValid = True
                                    Try
                                        ctrCall += 1
                                        ' After more than MaxCtrCall accepted improvements, the
                                        ' text box is cleared; for example, the 11th improvement
                                        ' clears it and restarts the count.
                                        If ctrCall > MaxCtrCall Then
                                            If TXT_Up IsNot Nothing Then
                                                TXT_Up.Text = ""
                                            End If
                                            ctrCall = 0
                                        End If
                                        sb = "Auto search xl= " & Math.Round(XL3D, 3) & ", " & "xR= " & Math.Round(XR3D, 3) & ", FS= " & Math.Round(oldFS, 3) & vbNewLine
                                        Update_TXTbox(TXT_Up, sb)
                                        ' The improved surface is taken from CustomSL2 into
                                        ' CustomSL1, which is the surface recomputed for output
                                        ' below.
                                        AutoSLSS.CustomSL1.Copy(AutoSLSS.CustomSL2, AutoSLSS.CustomSL1)
                                    Catch ex As Exception

                                    End Try
                                End If
                            End If
                        Next
                    Next
                End If
                ' Without this step, a run where the neighborhood search accepted nothing would
                ' leave CustomSL1 holding only the last generated surface.
                If (Not GotValid Or AutoSearchStartFromSlopeAngledPolyline) And FirstBL Then
                    'in case no new surfaces were created, or the steep method ran (no neighbour search), enter the best initial surface as the minimum surface
                    AutoSLSS.CustomSLINIT.Copy(AutoSLSS.CustomSLINIT, AutoSLSS.CustomSL1)
                    GotValid = True
                End If
                If GotValid Then
                    CalculateFs = False

                    ' The final scoring of CustomSL1 ensures MySur holds the chosen surface before
                    ' soil nail forces are mobilized on it.
                    AutoSLSS.MySur.AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, A_3Dmin, FSP, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, MIN_ROT_PT, MIN_ROT_Pt2, A_act, A_pas, AutoSLSS.CustomSL1, UseSlopeCodeB, y3Dmin, y3Dmax, 1.0, CalculateFs, PT2_old, EE_temp, True, MyScratch, OptRecordScratch, P3.WallSections, P3)
                    AutoSLSS.MySur.CallSoilNailMobilization(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, A_3Dmin, FSP, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, BL_PT1, BL_PT2, A_act, A_pas, secLine, UseSlopeCodeB, y3Dmin, y3Dmax, CalculateFs, PT2_old, EE_temp, MyScratch, OptRecordScratch, P3)                 'min surface is the one that will be returned so calculate the prestress - the last one refreshes vlaues below
                    oldFSrotP = AutoSLSS.MySur.FSrot
                    ' This instance's FSrot takes the final value before the surface and its
                    ' slices are copied into SF, and soil nail forces are written back to DS for
                    ' stage MyN.
                    FSrot = oldFSrotP
                    AutoSLSS.MySur.Copy(Me, SF)
                    AutoSLSS.MySur.CopySlices(Me, SF)
                    AutoSLSS.MySur.CopySoilNailForceToSoilNails(MyN, Me, DS)
                    DS.Staging(0).S(MyN).SlopeStabIsCalculated = True
                    AutoSLSS.CustomSL1.Copy(AutoSLSS.CustomSL1, AutoSLSS.CustomSL2)      'this handles case where only one iteration step is selected in auto-search because in that case this sets .CustomSL2
                End If
                AutoSLSS.MySur.DR_Side = Me.DR_Side

                If Not AutoSearchStartFromSlopeAngledPolyline Then
                    For i = 0 To nSTEPS
                        Dim AutoSLSS2 As AutoSlopeSlidingSurfaceSet
                        AutoSLSS2 = New AutoSlopeSlidingSurfaceSet
                        AutoSLSS2.MySur.DR_Side = Me.DR_Side
                        ' The spread sets cover nSTEPS+1 surfaces, from the narrowest (XLmax,
                        ' XRmin) to the widest (XLmin, XRmax). For example, XL 0–10, XR 40–50 and
                        ' nSTEPS 4 give (10,40), (7.5,42.5), (5,45), (2.5,47.5) and (0,50).
                        XL3D = SL.AUTO_XLmax - (SL.AUTO_XLmax - SL.AUTO_XLmin) * i / nSTEPS
                        XR3D = SL.AUTO_XRmin + (SL.AUTO_XRmax - SL.AUTO_XRmin) * i / nSTEPS
                        ' A generation failure jumps straight to PopulateSets; spread sets added
                        ' before it remain.
                        If Not GenerateReasonableCustomSurfaceNew(MyN, DS, XL3D, XR3D, AutoSLSS2.CustomSL1, SL.AUTO_nP, DR_Side, tempUserCode, MyB, MySoils, SL, P3) Then
                            sb = "Stage " & MyN & ": Slope Stability => Automatic failure surface initial surface generation failed. Aborting calculations."
                            Calc_Message = sb
                            oldFSrotP = FS_old
                            Update_TXTbox(TXT_Up, sb)
                            GoTo PopulateSets         'there is not enough space between slope lines for this sliding surface to arise
                        End If
                        If SlopeSurfaceMeetsAngleLimitCriteria(AutoSLSS2.CustomSL1, Xground, Zground, SL) Then
                            ' A negative return clears the flag, so that surface is not added.
                            If AutoSLSS2.MySur.AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, A_3Dmin, FSP, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, MIN_ROT_PT, MIN_ROT_Pt2, A_act, A_pas, AutoSLSS2.CustomSL1, UseSlopeCodeB, y3Dmin, y3Dmax, 1.0, CalculateFs, PT2_old, EE_temp, True, MyScratch, OptRecordScratch, P3.WallSections, P3) < 0 Then
                                AutoSLSS2.MySur.FSrotExists = False
                            End If
                            If AutoSLSS2.MySur.FSrotExists Then
                                AutoSLSS2.CustomSL1.Copy(AutoSLSS2.CustomSL1, AutoSLSS2.CustomSL2)      'this handles case where only one iteration step is selected in auto-search because in that case this sets .CustomSL2
                                MySETS.Add(AutoSLSS2)
                            End If
                        End If
                    Next i
                End If

                ' Soft-layer surfaces are scored one by one. An exception on one surface skips
                ' only that surface; a failure anywhere else is reported, and the standard sets
                ' are kept.
                If SL.UseSoftLayerExploration Then
                    Try
                        sb = "Generating soft layer exploration surfaces for initial surface sets..." & vbNewLine
                        Update_TXTbox(TXT_Up, sb)
                        Dim SoftSurfaces As List(Of SurfaceLine) = New List(Of SurfaceLine)
                        GenerateEnhancedSoftLayerExplorationSurfaces(SL, DS, MyN, DR_Side, tempUserCode, MyB, MySoils, P3, SL.AUTO_nP, SoftSurfaces, Xground, Zground)
                        Dim SoftAddedCnt As Integer = 0
                        For Each SoftSurface As SurfaceLine In SoftSurfaces
                            Try
                                If SlopeSurfaceMeetsAngleLimitCriteria(SoftSurface, Xground, Zground, SL) Then
                                    Dim SoftSet As AutoSlopeSlidingSurfaceSet = New AutoSlopeSlidingSurfaceSet
                                    SoftSet.MySur.DR_Side = Me.DR_Side
                                    SoftSet.MySur.AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, A_3Dmin, FSP, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, MIN_ROT_PT, MIN_ROT_Pt2, A_act, A_pas, SoftSurface, UseSlopeCodeB, y3Dmin, y3Dmax, 1.0, CalculateFs, PT2_old, EE_temp, True, MyScratch, OptRecordScratch, P3.WallSections, P3)
                                    If SoftSet.MySur.FSrotExists Then
                                        ' Both CustomSL1 and CustomSL2 take the soft surface, as
                                        ' they do for the other sets.
                                        SoftSurface.Copy(SoftSurface, SoftSet.CustomSL1)
                                        SoftSurface.Copy(SoftSurface, SoftSet.CustomSL2)
                                        MySETS.Add(SoftSet)
                                        SoftAddedCnt += 1
                                        sb = "Added soft layer exploration surface set, FS = " & Math.Round(SoftSet.MySur.FSrot, 4) & vbNewLine
                                        Update_TXTbox(TXT_Up, sb)
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                        Next
                        If SoftAddedCnt > 0 Then
                            sb = "Added " & SoftAddedCnt & " soft layer exploration surface sets to initial collection" & vbNewLine
                            Update_TXTbox(TXT_Up, sb)
                        End If
                    Catch ex As Exception
                        sb = "Soft layer exploration failed, continuing with standard surface sets" & vbNewLine
                        Update_TXTbox(TXT_Up, sb)
                    End Try
                End If
            End If

' Reached both normally and through the abort jumps. It fills every set in MySETS, including any
' the caller put there, with the context later iterations need.
PopulateSets:
            'populate our sets
            For Each AutoSL As AutoSlopeSlidingSurfaceSet In MySETS
                AutoSL.MyN = MyN
                AutoSL.DS = New DesignSection
                ' With OptCloneDS, each set takes DS.Clone(P3); otherwise every set refers to the
                ' caller's DS object.
                If OptCloneDS Then
                    AutoSL.DS = DS.Clone(P3)
                Else
                    AutoSL.DS = DS
                End If
                AutoSL.tempUserCode = tempUserCode
                AutoSL.DR_Side = DR_Side
                AutoSL.MyB = MyB
                ' Soils, search settings and ground arrays go through copy helpers, while MyB, SLP
                ' and MyFRM are assigned by reference, so all sets share one SLP.
                Soil.CopyArray(MySoils, AutoSL.MySoils, False, False)
                CopySlopeSearch(SL, AutoSL.SL, True)
                AutoSL.Windex = Windex
                AutoSL.SLP = SLP
                AutoSL.UserSoilCase1 = UserSoilCase1
                Array_Copy(Xground, AutoSL.Xground)
                Array_Copy(Zground, AutoSL.Zground)
                AutoSL.UseSlopeCodeB = UseSlopeCodeB
                AutoSL.y3Dmin = y3Dmin
                AutoSL.y3Dmax = y3Dmax
                AutoSL.MyFRM = MyFRM
            Next
            ' Returns True as soon as one set has an FS. An empty MySETS, or one in which no set
            ' has an FS, gives False.
            For Each AutoSL As AutoSlopeSlidingSurfaceSet In MySETS
                If AutoSL.MySur.FSrotExists Then
                    Return True
                End If
            Next

            Return False
        End Function


    End Class



End Module

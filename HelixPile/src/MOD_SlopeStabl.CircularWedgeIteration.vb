Option Strict Off
Option Explicit On

Imports System.Math
Imports HelixPile.ModBorings
Imports HelixPile.MODsoils
Imports HelixPile.MOD_Rock
Imports HelixPile.Mod_Math
Imports HelixPile.MODgraphs
Imports HelixPile.MOD_3D_FEM
Imports Clipper2Lib
Partial Module MOD_SlopeStabl

    Partial Public Class SlidingSurface

        Public FSrotExists As Boolean

        Public BLK1 As Dpoint
        Public BLK2 As Dpoint
        Public TypeDescribe As String


        ''' <summary>
        ''' Searches a grid of circle centres, and at each centre a range of radii, with the active
        ''' and passive wedge sweeps nested inside each radius. SLP keeps the lowest FS found at
        ''' each centre, SF receives a copy of the overall critical surface, and
        ''' DS.Staging(0).S(MyN) receives the flags, the intermediate surfaces and SLPcrit.
        ''' </summary>
        Public Sub AnalyzeSlopeStabilityCircularIteration(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef DR_SideBase As Integer,
                                                           ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SL As SlopeSearch, ByRef Windex As Integer, ByRef SLP As SlopePoint(,),
                                                           ByRef SF As SlidingSurface, ByRef TXT_Up As TextBox, ByRef UserSoilCase1 As Integer, ByRef UseCustomLineMode As Boolean, ByRef Xground() As Double, ByRef Zground() As Double,
                                                           ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep)     'WORKS FOR NON-CIRCULAR SURFACES TOO (i.e., POINTS).

            Dim SLiceFS As Boolean
            Dim FSrotStaging As Double         'Does not presist outside of this subroutine.
            Dim FSrotLast As Double            'Infinite initialization.
            Dim FSrotMinStaging As Double
            Dim DR_Side2 As Integer
            Dim iX As Integer, iZ As Integer, iR As Integer
            Dim iXmax As Integer, iZmax As Integer, iRmax As Integer
            Dim iXwL As Integer, iXwR As Integer
            Dim R1 As Double
            Dim XL As Double, XR As Double, ZT As Double, ZB As Double
            Dim AngI As Double
            Dim dX As Double, dZ As Double, dR As Double, ri As Double
            Dim Xstart As Double, Zstart As Double
            Dim Rstart As Double, Rfinish As Double
            Dim SLIPtemp As SlopePoint
            Dim TempSurface As New SurfaceLine
            Dim UseOnlyExactCoordinates As Boolean
            Dim UseSingleCenterRad As Boolean
            Dim A_act, A_pas As Double
            Dim ChangeR As Boolean

            Dim aString As String

            ' This sentinel means a surface with FS at or above 1.0E+06 is never recorded as a
            ' centre minimum or as the critical surface.
            FSrotMinStaging = 1.0E+06

            FSrotLast = 1.0E+06

            'These are assigned values from the user and provided as inputs on the form.
            A_act = SL.A_act
            A_pas = SL.A_pas

            Dim UseExactCoordinates As Boolean

            'SL.CenterSearchMethod is passed by reference.   '(0 = Cartesian,  1 = Radial,  2 = Radii Only)
            UseOnlyExactCoordinates = SlopeReturnUseExactCoord(SL.CenterSearchMethod, True)
            UseSingleCenterRad = SlopeReturnUseSingleCenterRad(SL.CenterSearchMethod, False)


            DR_Side = DR_SideBase
            iXmax = SL.nX
            iZmax = SL.nY
            iRmax = SL.nR

            If UseOnlyExactCoordinates = False Then     'Cartesian
                'Define the upper-left hand corner of the slope stability search box and the two sides.
                XL = DS.Staging(Windex).MyWall.X + SL.xL
                XR = DS.Staging(Windex).MyWall.X + SL.xR
                ZT = DS.Staging(Windex).MyWall.Top + SL.yT
                ZB = DS.Staging(Windex).MyWall.Top + SL.yB

                AngI = FindAnglefromX(XR, ZB, XL, ZT)       '"AngI" as in "Angle, slope Index".
                ' The angle is shifted by 4.712388980384689999 (3*PI/2) and the search-box
                ' rotation is added in radians, so the steps below run along the rotated box.
                AngI = AngI - 4.712388980384689999D + (SL.Rotation * PI / 180.0)
                R1 = Sqrt((XR - XL) ^ 2 + (ZB - ZT) ^ 2)
                ' dX and dZ are components of the box diagonal R1. After division by nX and nY
                ' they are per-index steps: R1 = 10 and nX = 5 limit dX to 2 per step. nX and nY
                ' must be non-zero, because a zero count gives an infinite step, and that step
                ' times index 0 gives NaN.
                dX = R1 * Sin(AngI)    'dX should be multipled by the integer "iX" to be added to XL to span to XR from XL.
                dZ = -R1 * Cos(AngI)   'dZ should be multipled by the integer "iZ" to be added to ZT to span to ZB from ZT.
                dX = dX / SL.nX
                dZ = dZ / SL.nY
            Else    'DXX based search (exact coordinates)
                XL = SL.Xc
                XR = XL + SL.DXX
                ZT = SL.Yc  'Top
                ZB = ZT + SL.DZZ    'Bottom
                ' Exact-coordinate mode takes the box corner and size directly from SL and ignores
                ' the wall position and rotation angle.
                dX = (XR - XL) / SL.nX
                dZ = (ZB - ZT) / SL.nY
            End If


            '############################## WEDGE ##############################################################################
            'Define the points on the search line.
            Dim XWL As Dpoint   'Upper left corner for wedge
            Dim XWR As Dpoint   'Upper right corner for wedge
            Dim UU As Dpoint    'Midleft for four segment wedge.

            XWL = New Dpoint
            XWR = New Dpoint
            UU = New Dpoint

            XWL.X = SL.BL_PT1.X
            XWL.Y = SL.BL_PT1.Y
            XWR.X = SL.BL_PT2.X
            XWR.Y = SL.BL_PT2.Y
            ' ReDim uses inclusive upper bounds, so SLP holds (nX+1)*(nY+1) centres. It is sized
            ' before iXmax and iZmax can be zeroed below, so a single-centre search leaves extra
            ' cells that are never filled.
            ReDim SLP(iXmax, iZmax) 'SLide Point array.  Stores the surfaces (spheres) with x, z, and r (radius) data.
            SLIPtemp = New SlopePoint

            'This is a radial search.
            Dim Rotation As Double = (SL.Rotation * PI / 180.0)
            ' With no sweep, min and max both equal the nominal value and the count stays 0, so
            ' each wedge loop runs once at A_act or A_pas.
            Dim XActiveMin As Double = A_act
            Dim XActiveMax As Double = A_act        'This system may need reworking for irregular slopes and Horizontal movement.
            Dim XPassiveMin As Double = A_pas
            Dim ActCount As Integer = 0
            Dim PasCount As Integer = 0

            Dim AddThis As String = "Circle"

            If SL.IncludeAct Then           'Active wedge component (A0)
                AddThis = "+ACT"
            End If

            If SL.Sweep_ActUse Then         'Active wedge sweep (A1)
                ActCount = SL.Sweep_ActN         'Number of sweeps along the range.
                XActiveMin = A_act - SL.Sweep_Act      'Minimum value in sweep range.
                XActiveMax = A_act + SL.Sweep_Act      'Maximum value in sweep range.
            End If

            If SL.Sweep_PasUse Then         'Passive wedge sweep (P1)
                PasCount = SL.Sweep_PasN         'Number of sweeps along the range.
                XPassiveMin = A_pas - SL.Sweep_Pas     'Minimum value in sweep range.
            End If

            If SL.IncludePas Then           'Passive wedge component (P0)
                AddThis = AddThis + "+PAS"
            End If
            TypeDescribe = AddThis

            ' The flag is reset so that it reports only this call. The final SLPcrit selection
            ' runs only when at least one surface converged here.
            DS.Staging(0).S(MyN).SlopeStabIsCalculated = False
            FSrotLast = 1.0E+06

            ' A single centre search uses only cell (0,0), which is at XL, ZT. This must come
            ' before the slot count below so that the count matches the loops.
            If UseSingleCenterRad = True Then
                iXmax = 0
                iZmax = 0
            End If

            If SL.UseSingleRadius = True Then iRmax = 0

            '############### Write a stage (single) slip surface figure based on circular search intermediate surfaces ###############
            Dim totalExpectedSlopesStaging As Integer
            Dim iSSI As Integer

            If DS.Staging(0).S(MyN).OptionStoreIntermediateSlopes Then
                ' This is the upper bound of the intermediate array. It must equal the number of
                ' innermost iterations minus one, because iSSI advances once per iteration.
                ' Example: nX=4, nY=4, nR=2 with no sweeps gives 5*5*3-1 = 74, which is 75 slots.
                totalExpectedSlopesStaging = (iXmax + 1) * (iZmax + 1) * (iRmax + 1) * (ActCount + 1) * (PasCount + 1) - 1
                ReDim DS.Staging(0).S(MyN).SlopeSurfaceIntermediate(totalExpectedSlopesStaging)
            End If

            iSSI = -1
            For iX = 0 To iXmax
                For iZ = 0 To iZmax
                    'Initialization work for analyzing a particular center point and a complete set of radii.
                    '############### CENTER POINT ################
                    Xstart = XL + (dX * iX * Cos(Rotation)) + (dZ * iZ * Sin(Rotation))
                    Zstart = ZT + (iZ * dZ * Cos(Rotation)) - (dX * iX * Sin(Rotation))    'Z coordinate for top-left of slope box.

                    '############### RADII ################
                    If SL.UseRadiiPoints Then
                        ' Radii run from this centre to two fixed points, so every centre gets its
                        ' own radius range.
                        Rstart = Sqrt((SL.RPstart.X - Xstart) ^ 2 + (SL.RPstart.Y - Zstart) ^ 2)
                        Rfinish = Sqrt((SL.RPfinish.X - Xstart) ^ 2 + (SL.RPfinish.Y - Zstart) ^ 2)
                        dR = (Rfinish - Rstart) / SL.nR
                    ElseIf SL.UseSingleRadius = False And SL.UseExactRadius = False Then
                        ' Type 0 measures to a point Rs_FromBot below the wall bottom. Type 1
                        ' measures to Rs_FromSub below this stage's excavation level. Any other
                        ' value leaves Rstart at its previous value.
                        Select Case SL.R_StartType
                            Case 0
                                Rstart = Sqrt((Xstart - DS.Staging(Windex).MyWall.X) ^ 2 + (Zstart - (DS.Staging(Windex).MyWall.Top - DS.Staging(Windex).MyWall.L - SL.Rs_FromBot)) ^ 2)
                            Case 1
                                Rstart = Sqrt((Xstart - DS.Staging(Windex).MyWall.X) ^ 2 + (Zstart - (DS.Staging(Windex).Wres.RES.EL(DS.Staging(Windex).Wres.RES.iExc(MyN)) - SL.Rs_FromSub)) ^ 2)
                        End Select

                        ' Type 0 reaches the profile bottom, type 1 adds a fixed length to Rstart,
                        ' and type 2 reaches SL.Rf_EL.
                        Select Case SL.R_FinType
                            Case 0
                                Rfinish = Sqrt((Xstart - DS.Staging(Windex).MyWall.X) ^ 2 + (Zstart - DS.ProjectInfo.Bottom) ^ 2)  'Bottom of the geo-profile.
                            Case 1
                                Rfinish = Rstart + SL.Rf_StrP
                            Case 2
                                Rfinish = Sqrt((Xstart - DS.Staging(Windex).MyWall.X) ^ 2 + (Zstart - SL.Rf_EL) ^ 2)                          'Specified Elevation.
                        End Select
                        dR = (Rfinish - Rstart) / SL.nR
                    ElseIf SL.UseExactRadius = True Then
                        Rstart = SL.R_Start
                        Rfinish = SL.R_Fin
                        dR = (Rfinish - Rstart) / SL.nR
                    Else
                        ' With a single radius the step is zero, Rfinish is not used, and iRmax
                        ' was set to 0 above.
                        Rstart = SL.rSingle
                        dR = 0.0
                    End If

                    SLP(iX, iZ).X = Xstart
                    SLP(iX, iZ).Y = Zstart
                    SLP(iX, iZ).FSrotExists = False
                    ' The reset is per centre, so SLP(iX, iZ).FSrot ends as the minimum over all
                    ' radii and sweeps at that centre only. FSrotLast is never reset inside the
                    ' loops, so it tracks the minimum over the whole search.
                    FSrotMinStaging = 1.0E+06
                    For iR = 0 To iRmax
                        ri = Rstart + (dR * iR)    'ri = Radius of the sliding surface (with the center at Xstart, Zstart).
                        '#############################################################################
                        'Both the active and passive wedge components are swept for each radius.
                        '#############################################################################
                        For iXwL = 0 To ActCount
                            If SL.Sweep_ActUse And ActCount > 0 Then
                                ' This steps A_act from min to max in ActCount steps. For
                                ' A_act=10, Sweep_Act=2 and ActCount=4 it gives 8, 9, 10, 11, 12.
                                ' The count check avoids 0/0 when the sweep is on with zero steps.
                                A_act = XActiveMin + (2 * SL.Sweep_Act * iXwL / ActCount)
                            End If

                            For iXwR = 0 To PasCount
                                If SL.Sweep_PasUse And PasCount > 0 Then
                                    A_pas = XPassiveMin + (2 * SL.Sweep_Pas * iXwR / PasCount)
                                End If

                                ' The slot is created before the analysis, so iSSI stays in step
                                ' with the loop even when the analysis fails or throws. Such a
                                ' slot keeps only its header properties.
                                If DS.Staging(0).S(MyN).OptionStoreIntermediateSlopes Then
                                    iSSI += 1
                                    DS.Staging(0).S(MyN).SlopeSurfaceIntermediate(iSSI) = New SurfaceLine
                                    DS.Staging(0).S(MyN).SlopeSurfaceIntermediate(iSSI).ResetPropertyNamesIndexST(0)
                                    DS.Staging(0).S(MyN).SlopeSurfaceIntermediate(iSSI).Property1(0) = -1   'This will be the discretized slip surface (slope only, no wedge).
                                    DS.Staging(0).S(MyN).SlopeSurfaceIntermediate(iSSI).Property2(0) = Xstart
                                    DS.Staging(0).S(MyN).SlopeSurfaceIntermediate(iSSI).Property3(0) = Zstart
                                    DS.Staging(0).S(MyN).SlopeSurfaceIntermediate(iSSI).MyName = "Slope search surface, Xc = " & Math.Round(Xstart, 3) & ", Zc= " & Math.Round(Zstart, 3) & ", R= " & Math.Round(ri, 3)
                                End If

                                Try   'Found an error that Force was not defined, so this try-catch will correct for this.

                                    SLiceFS = FSrotExists      'Analysis unsuccessful
                                    SLIPtemp = SLP(iX, iZ)
                                    '#### Analyze the circle @ the particular center point for the FSrot.
                                    ChangeR = False
                                    AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_SideBase, MyB, MySoils, SL, SLIPtemp, ri, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, XWL, XWR, A_act, A_pas, TempSurface, UseSlopeCodeB, y3Dmin, y3Dmax, 1.0, ChangeR, UU, UseExactCoordinates, False, MyScratch, OptRecordScratch, P3.WallSections, P3)

                                    ' FSrot and FSrotExists are read from this instance after the
                                    ' case analysis.
                                    If FSrotExists Then 'FSrot Successful
                                        If FSrot < 1 Then
                                            'PAUSE
                                            DR_Side2 = DR_Side2
                                        End If
                                        FSrotStaging = FSrot       '(FSrot gets reinitialized with every new Radius point.)
                                        DS.Staging(0).S(MyN).SlopeStabIsCalculated = True

                                        If DS.Staging(0).S(MyN).OptionStoreIntermediateSlopes Then
                                            '############### Write a stage (single) slip surface figure based on circular search intermediate surfaces ###############
                                            PassSlicesToTemporarySurface(Me, DS.Staging(0).S(MyN).SlopeSurfaceIntermediate(iSSI), FSrotStaging) 'Takes the temporary soil slice array and passes it to the Surface_Line object.
                                        End If

                                        ' Mobilization runs before the critical-surface copy
                                        ' below, so the nail and reinforcement forces copied there
                                        ' belong to this surface.
                                        Call CallSoilNailMobilization(MyN, DS, tempUserCode, DR_SideBase, MyB, MySoils, SL, SLIPtemp, ri, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, XWL, XWR, A_act, A_pas, TempSurface, UseSlopeCodeB, y3Dmin, y3Dmax, ChangeR, UU, UseExactCoordinates, MyScratch, OptRecordScratch, P3)

                                        ' Only a new minimum for this centre updates SLP and the
                                        ' progress text, so the text box shows improvements rather
                                        ' than every trial.
                                        If FSrotStaging < FSrotMinStaging Then

                                            '############ SEARCHING CIRCLE ANALYSIS OF FSrot.
                                            aString = "Stage " & MyN & ": Slope Stability => "
                                            aString = aString & "x= " & Math.Round(SLP(iX, iZ).X, 2) & " , y= " & Math.Round(SLP(iX, iZ).Y, 2) & " , r= " & Math.Round(ri, 2)
                                            aString = aString & ", FSrotation= " & Math.Round(FSrotStaging, 3) & vbNewLine
                                            Calc_Message = aString

                                            If FSrotStaging > 100 Then
                                                DR_Side2 = DR_Side2
                                            End If

                                            SLP(iX, iZ).FSrot = FSrotStaging    'Passed on to DS.Staging(0).S(MyN).SLPcrit assuming it is the minimum of the minimums.
                                            FSrotMinStaging = FSrotStaging
                                            SLP(iX, iZ).FSrotExists = True      'FSrot converged, this search variable is recorded.

                                            Call Update_TXTbox(TXT_Up, aString)
                                        End If          'If FSrotStaging < FSrotMinStaging Then

                                        ' The comparison is strict, so on a tie the first surface
                                        ' found stays critical.
                                        If FSrotStaging < FSrotLast Then
                                            FSrotLast = FSrotStaging

                                            '##### STORE THE CRITICAL #######
                                            Copy(Me, SF)
                                            CopySlices(Me, SF)
                                            CopySoilNailForceToSoilNails(MyN, Me, DS)
                                            CopySoilReinfForceToSoilReinfs(MyN, Me, DS)
                                            ' DR_Side is set after Copy so that SF carries the
                                            ' side passed in by the caller.
                                            SF.DR_Side = DR_SideBase
                                        End If
                                    Else        'If FSrotExists
                                        SLiceFS = SLiceFS
                                    End If      'If FSrotExists Then Else...

                                Catch ex As Exception
                                    SLiceFS = SLiceFS
                                End Try

                            Next iXwR

                        Next iXwL

                    Next iR

                Next iZ
            Next iX


            FSrotStaging = 1.0E+10    'Minimum FS comparison value.
            If DS.Staging(0).S(MyN).SlopeStabIsCalculated Then
                For iX = 0 To iXmax
                    For iZ = 0 To iZmax
                        ' Only centres with a converged FS take part. The strict comparison keeps
                        ' the first centre in iX, then iZ, order on ties. If nothing converged,
                        ' SLPcrit is left as it was.
                        If SLP(iX, iZ).FSrotExists Then         'This identifies the iX & iZ from SLP(iX,iZ) that is minimal and is available for attachment to DS.Staging(0).S(MyN).SLPcrit.
                            If SLP(iX, iZ).FSrot < FSrotStaging Then
                                DS.Staging(0).S(MyN).SLPcrit = SLP(iX, iZ)
                                FSrotStaging = SLP(iX, iZ).FSrot
                            End If
                        End If
                    Next iZ
                Next iX
            End If

        End Sub 'AnalyzeSlopeStabilityCircularIteration


        ''' <summary>
        ''' Tries block wedges whose two corners are pairs of division points on the search line,
        ''' nested with the active and passive sweeps. All results collect in the single SLP cell
        ''' (0,0), and the lowest one is copied to SF.
        ''' </summary>
        Public Sub AnalyzeSlopeStabilityWedgeIteration(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef DR_Side As Integer,
                                                       ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SL As SlopeSearch, ByRef Windex As Integer, ByRef SLP As SlopePoint(,),
                                                       ByRef SF As SlidingSurface, ByRef TXT_Up As TextBox, ByRef UserSoilCase1 As Integer, ByRef UseCustomLineMode As Boolean, ByRef Xground() As Double, ByRef Zground() As Double,
                                                       ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep)     'WORKS FOR NON-CIRCULAR SURFACES TOO (i.e., POINTS).


            Dim iX As Integer, iZ As Integer, iR As Integer
            Dim iXmax As Integer, iZmax As Integer
            Dim iXwL As Integer, iXwR As Integer
            Dim R1 As Double
            Dim XL As Double, XR As Double, ZT As Double, ZB As Double
            Dim AngI As Double
            Dim dX As Double, dZ As Double
            Dim Xstart As Double, Zstart As Double
            Dim ri As Double
            Dim FSrotStaging As Double
            Dim FSrotLast As Double = 1.0E+06
            Dim SLIPtemp As SlopePoint
            Dim ChangeR As Boolean
            Dim aString As String

            Dim UseOnlyExactCoordinates As Boolean
            Dim UseExactCoordinates As Boolean
            Dim SLiceFS As Boolean
            Dim A_act, A_pas As Double

            'SL.CenterSearchMethod is passed by reference.
            UseOnlyExactCoordinates = SlopeReturnUseExactCoord(SL.CenterSearchMethod, True)
            A_act = SL.A_act
            A_pas = SL.A_pas

            ' The parameter has the same name as the field, so Me is needed to set the field.
            Me.DR_Side = DR_Side
            iXmax = 0
            iZmax = 0
            iR = SL.nR

            Dim ActCount As Integer
            Dim i As Integer, j As Integer, AddThis As String

            If UseOnlyExactCoordinates = False Then     'Cartesian
                'Define the upper-left hand corner of the slope stability search box and the two sides.
                XL = DS.Staging(Windex).MyWall.X + SL.xL
                XR = DS.Staging(Windex).MyWall.X + SL.xR
                ZT = DS.Staging(Windex).MyWall.Top + SL.yT
                ZB = DS.Staging(Windex).MyWall.Top + SL.yB

                AngI = FindAnglefromX(XR, ZB, XL, ZT)       '"AngI" as in "Angle, slope Index".
                AngI = AngI - 4.712388980384689999D + (SL.Rotation * PI / 180.0)
                R1 = Sqrt((XR - XL) ^ 2 + (ZB - ZT) ^ 2)
                dX = R1 * Sin(AngI)    'dX should be multipled by the integer "iX" to be added to XL to span to XR from XL.
                dZ = -R1 * Cos(AngI)   'dZ should be multipled by the integer "iZ" to be added to ZT to span to ZB from ZT.
                dX = dX / SL.nX
                dZ = dZ / SL.nY
            Else    'DXX based search (exact coordinates)
                XL = SL.Xc
                XR = XL + SL.DXX
                ZT = SL.Yc  'Top
                ZB = ZT + SL.DZZ    'Bottom
                dX = (XR - XL) / SL.nX
                dZ = (ZB - ZT) / SL.nY
            End If

            ' The wedge search has no grid of centres, so SLP has one cell, and iX and iZ stay at
            ' their default 0 throughout.
            iXmax = 0
            iZmax = 0

            'Define the points on the search line.
            Dim XWL As New Dpoint   'Upper left corner for wedge
            Dim XWR As New Dpoint   'Upper right corner for wedge
            Dim UU As New Dpoint    'Midleft for four segment wedge.

            XWL.X = SL.BL_PT1.X
            XWL.Y = SL.BL_PT1.Y
            XWR.X = SL.BL_PT2.X
            XWR.Y = SL.BL_PT2.Y

            ' The endpoints are swapped if needed so that XWL is the left end, DXXX is not
            ' negative, and XpRight always lies to the right of XpLeft.
            If SL.BL_PT2.X < SL.BL_PT1.X Then 'X2 < X1 Then
                XWR.X = SL.BL_PT1.X     'X1
                XWR.Y = SL.BL_PT1.Y

                XWL.X = SL.BL_PT2.X     'X2
                XWL.Y = SL.BL_PT2.Y
            End If 'XPT1

            ReDim SLP(iXmax, iZmax) 'SLide Point array.  Stores the surfaces (spheres) with x, z, and r (radius) data.


            'This is a radial search.
            Dim Rotation As Double = (SL.Rotation * PI / 180.0)
            DS.Staging(0).S(MyN).SlopeStabIsCalculated = False
            FSrotLast = 1.0E+06

            Dim DXXdiv As Integer = SL.BL_Ndiv    'Number of divisions along the block search line.
            ' A negative division count is clamped to 0, which produces no wedge pairs, no
            ' analysis, and leaves SlopeStabIsCalculated False.
            DXXdiv = Math.Max(DXXdiv, 0)

            'Both Active and Passive Slices were made cumulative before adding any wedge to the slices and stored to the Soil Wedge cases to close the discretized shape.
            '  This closed DR_Shape is used for geotechnical addmissability and calculations during the mobilizationprocess.  illustrative(free body dirgram) DR_Shape's are not closed
            '  now that they have been made cumulative and recorded with the cumulative CResult's (Pa, Pwa, Pp, etc.) from the closed DR_Shape analysis.

            'A good test: Have a small active block (e.g,10° with angle = 1°, and a passive block (30° at elevation of bottom of profile) and an amplitude of 2 units.
            'There should be a response for the failure both at the 10° and the 30° trials.)  10/14

            Dim XpLeft As New Dpoint
            Dim XpRight As New Dpoint

            Dim FSrotMinStaging As Double
            FSrotMinStaging = 1.0E+06

            ActCount = 0
            Dim XActiveMin As Double = A_act
            Dim XActiveMax As Double = A_act
            Dim PasCount As Integer = 0
            Dim XPassiveMin As Double = A_pas

            AddThis = "Block"   '(Has both an active and passive component, if called)

            If SL.Sweep_ActUse Then
                ActCount = SL.Sweep_ActN
                XActiveMin = A_act - SL.Sweep_Act         'This is taken from the slope stability Enter/Modify entries from standard input (A0, A1).
                XActiveMax = A_act + SL.Sweep_Act
                AddThis = AddThis & "+ACTsweep"
            End If

            If SL.Sweep_PasUse Then
                PasCount = SL.Sweep_PasN
                XPassiveMin = A_pas - SL.Sweep_Pas         'This is taken from the slope stability Enter/Modify entries from standard input (P0, P1).
                AddThis = AddThis & "+ACTsweep"
            End If

            TypeDescribe = AddThis      'Used to distinguish for SF written to scratch.

            ' The single search cell takes the box top-left corner as its coordinates.
            SLP(iX, iZ).X = XL
            SLP(iX, iZ).Y = ZT
            SLP(iX, iZ).FSrotExists = False

            '############### Write a stage (single) slip surface figure based on wedge search intermediate surfaces ###############

            Dim TempSurface As New SurfaceLine

            If DS.Staging(0).S(MyN).OptionStoreIntermediateSlopes Then

                Dim iSSI As Integer = -1        'Maximum slope index (starting slope index = 0).
                ' This counts the pairs i < j among DXXdiv+1 points, which is DXXdiv*(DXXdiv+1)/2.
                ' It must match the loops below so that iSSI2 stays in bounds.
                For i = 0 To DXXdiv - 1
                    For j = i + 1 To DXXdiv
                        iSSI += 1
                    Next
                Next

                ' Example: DXXdiv=4 gives 10 pairs. With ActCount=2 and PasCount=1 that is 10*3*2
                ' = 60 slots, with an upper bound of 59.
                iSSI = (iSSI + 1) * (ActCount + 1) * (PasCount + 1) - 1
                ReDim DS.Staging(0).S(MyN).SlopeSurfaceIntermediate(iSSI)

            End If

            Dim iSSI2 As Integer = -1
            FSrotMinStaging = 1.0E+06
            Dim DXXX As Double = XWR.X - XWL.X
            Dim DZZZ As Double = XWR.Y - XWL.Y


            For i = 0 To DXXdiv - 1
                ' Points sit at fractions i/DXXdiv along the search line. For a line from x=0 to
                ' x=10 with DXXdiv=5, i=1 and j=3 give corners at x=2 and x=6.
                XpLeft.X = XWL.X + DXXX * i / (DXXdiv)
                XpLeft.Y = XWL.Y + DZZZ * i / (DXXdiv)

                ' Starting j at i+1 keeps every block at least one division wide and never repeats
                ' a pair.
                For j = i + 1 To DXXdiv       'There is an issue of geostatic stress increase at greater block sliding depths on the passive side.
                    XpRight.X = XWL.X + DXXX * j / (DXXdiv)  'Causes an allways increasing blocksize with number of divisions.
                    XpRight.Y = XWL.Y + DZZZ * j / (DXXdiv)

                    For iXwL = 0 To ActCount        'active ends of wedges (active side XWL; XWR is passive side).

                        If SL.Sweep_ActUse And ActCount > 0 Then
                            ' This is the same sweep stepping as the circular search, from
                            ' XActiveMin up to A_act + Sweep_Act.
                            A_act = XActiveMin + (2 * SL.Sweep_Act * iXwL / ActCount)   'Act Sweeper (A1)
                        End If

                        For iXwR = 0 To PasCount

                            If SL.Sweep_PasUse And PasCount > 0 Then
                                A_pas = XPassiveMin + (2 * SL.Sweep_Pas * iXwR / PasCount)   'Pas Sweeper (P1)
                            End If

                            Try   'Found an error that Force was not defined, so this try-catch will correct for this.
                                SLiceFS = FSrotExists      'Analysis unsuccessful
                                SLIPtemp = SLP(iX, iZ)

                                If DS.Staging(0).S(MyN).OptionStoreIntermediateSlopes Then
                                    iSSI2 += 1
                                    DS.Staging(0).S(MyN).SlopeSurfaceIntermediate(iSSI2) = New SurfaceLine
                                    DS.Staging(0).S(MyN).SlopeSurfaceIntermediate(iSSI2).ResetPropertyNamesIndexST(0)
                                    DS.Staging(0).S(MyN).SlopeSurfaceIntermediate(iSSI2).Property1(0) = -1
                                    DS.Staging(0).S(MyN).SlopeSurfaceIntermediate(iSSI2).Property2(0) = Xstart
                                    DS.Staging(0).S(MyN).SlopeSurfaceIntermediate(iSSI2).Property3(0) = Zstart
                                    DS.Staging(0).S(MyN).SlopeSurfaceIntermediate(iSSI2).MyName = "Slope search surface, Wedge xWL= " & Math.Round(XpLeft.X, 3) & ", zWL= " & Math.Round(XpLeft.Y, 3) & ", xWR= " & Math.Round(XpRight.X, 3) & ", zWR= " & Math.Round(XpRight.Y, 3)
                                End If

                                BLK1 = XpLeft
                                BLK2 = XpRight

                                ChangeR = False
                                AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLIPtemp, ri, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, XpLeft, XpRight, A_act, A_pas, TempSurface, UseSlopeCodeB, y3Dmin, y3Dmax, 1.0, ChangeR, UU, UseExactCoordinates, False, MyScratch, OptRecordScratch, P3.WallSections, P3)

                                If FSrotExists Then 'FSrot Successful
                                    FSrotStaging = FSrot       '(FSrot gets reinitialized with every new wedge.)
                                    DS.Staging(0).S(MyN).SlopeStabIsCalculated = True

                                    '############### Write a stage (single) slip surface figure based on wedge search intermediate surfaces ###############
                                    If DS.Staging(0).S(MyN).OptionStoreIntermediateSlopes Then PassSlicesToTemporarySurface(Me, DS.Staging(0).S(MyN).SlopeSurfaceIntermediate(iSSI2), FSrotStaging) 'Takes the temporary soil slice array and passes it to the Surface_Line object.

                                    Call CallSoilNailMobilization(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLIPtemp, ri, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, XpLeft, XpRight, A_act, A_pas, TempSurface, UseSlopeCodeB, y3Dmin, y3Dmax, ChangeR, UU, UseExactCoordinates, MyScratch, OptRecordScratch, P3)

                                    If FSrotStaging < FSrotMinStaging Then
                                        aString = "Stage " & MyN & ": Slope Stability => "
                                        ' If Slices is Nothing or empty this throws, and the Catch
                                        ' then skips both the cell update and the critical-surface
                                        ' copy for this wedge.
                                        Dim lastslice As Integer = Slices.GetUpperBound(0)
                                        aString = aString & "Wedge XL= " & Math.Round(Slices(0).Xs1, 3) & ", ZL= " & Math.Round(Slices(0).ZT1, 3) & " and XR= " & Math.Round(Slices(lastslice).Xs2, 3) & ", ZR= " & Math.Round(Slices(lastslice).ZT2, 3)

                                        aString = aString & ", FS= " & Math.Round(FSrotStaging, 3) & vbNewLine
                                        Calc_Message = aString
                                        SLP(iX, iZ).FSrot = FSrotStaging    'Passed on to DS.Staging(0).S(MyN).SLPcrit assuming it is the minimum of the minimums.
                                        FSrotMinStaging = FSrotStaging
                                        SLP(iX, iZ).FSrotExists = True      'FSrot converged, this search variable is recorded.

                                        Call Update_TXTbox(TXT_Up, aString)

                                    End If          'Colorize and view maximum slope failure wedge

                                    ' The comparison is strict, so the first wedge found keeps
                                    ' critical status on a tie.
                                    If FSrotStaging < FSrotLast Then
                                        FSrotLast = FSrotStaging

                                        '##### STORE THE CRITICAL #######
                                        Copy(Me, SF)
                                        CopySlices(Me, SF)
                                        CopySoilNailForceToSoilNails(MyN, Me, DS)
                                        CopySoilReinfForceToSoilReinfs(MyN, Me, DS)
                                        SF.DR_Side = DR_Side
                                    End If
                                Else        'If FSrotExists
                                    SLiceFS = SLiceFS
                                End If      'If FSrotExists Then Else...

                            Catch ex As Exception
                                SLiceFS = SLiceFS
                            End Try

                        Next iXwR

                    Next iXwL
                Next j
            Next i


            ' With only cell (0,0), this copies that cell to SLPcrit if any wedge converged.
            FSrotStaging = 1.0E+10    'Minimum FS comparison value.
            If DS.Staging(0).S(MyN).SlopeStabIsCalculated Then
                For iX = 0 To iXmax
                    For iZ = 0 To iZmax
                        If SLP(iX, iZ).FSrotExists Then
                            If SLP(iX, iZ).FSrot < FSrotStaging Then
                                DS.Staging(0).S(MyN).SLPcrit = SLP(iX, iZ)
                                FSrotStaging = SLP(iX, iZ).FSrot
                            End If
                        End If
                    Next iZ
                Next iX
            End If

        End Sub 'AnalyzeSlopeStabilityWedgeIteration


    End Class '.SlidingSurface
End Module 'MOD_SlopeStabl

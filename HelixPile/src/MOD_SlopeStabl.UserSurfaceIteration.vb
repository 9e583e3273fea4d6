' Evaluates each user-supplied slip surface stored on stage MyN and keeps the one with the lowest
' rotational factor of safety. For every entry in CustomSlopeSurface, AnalyzeSlopeStabilityCase
' rebuilds this instance's slices and FSrot, then CallSoilNailMobilization runs on that result. A
' surface that yields a factor and beats the best so far is copied into SF along with its nail and
' reinforcement forces. A surface that throws is caught and skipped, so the remaining surfaces
' still run. Afterwards the single search point in SLP, which holds the lowest reported factor,
' becomes the stage's SLPcrit.
Option Explicit On
Imports DeepEx
Imports HelixPile.ModBorings
Imports HelixPile.MOD_SoilCodes
Imports OpenTK.Graphics.OpenGL
Partial Module MOD_SlopeStabl


    Partial Public Class SlidingSurface

        ''' <summary>
        ''' This routine analyzes the user slope surface, which has been specified as a series of points. 
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub AnalyzeSlopeStabilityUserSurfaceIteration(ByRef MyN As Integer,
                                                             ByRef DS As DesignSection,
                                                             ByRef tempUserCode As General_SoilCode,
                                                             ByRef DR_Side As Integer,
                                                             ByRef MyB As Boring,
                                                             ByRef MySoils As List(Of Soil),
                                                             ByRef SL As SlopeSearch,
                                                             ByRef Windex As Integer,
                                                             ByRef SLP(,) As SlopePoint,
                                                             ByRef SF As SlidingSurface,
                                                             ByRef TXT_Up As TextBox,
                                                             ByRef UserSoilCase1 As Integer,
                                                             ByRef UseCustomLineMode As Boolean,
                                                             ByRef Xground() As Double,
                                                             ByRef Zground() As Double,
                                                             ByRef UseSlopeCodeB As Boolean,
                                                             ByRef y3Dmin As Double,
                                                             ByRef y3Dmax As Double,
                                                             ByRef MyScratch As ScratchWriter,
                                                             ByRef OptRecordScratch As Boolean,
                                                             ByRef P3 As Project3D_Deep)
            ' Tags this surface as user-defined, as opposed to one produced by a search.
            TypeDescribe = "User"
            Dim Iz As Integer
            Dim Ix As Integer
            Dim nz As Integer
            Dim Dz As Double
            Dim Dx As Double
            Dim Message As String
            Dim SlopeSurfaceAnalyzed As New SurfaceLine
            ' Starting value for the best factor of safety; a surface only becomes critical if its
            ' FSrot falls below this, so factors of 1.0E+6 or more are never kept.
            Dim FSopt As Double = 1.0E+6
            Dim FSoptReported As Double = 1.0E+6


            Dim FSact As Double
            Dim FSpas As Double

            Dim OptimumCircleCenterx As Double
            Dim OptimumCircleCenterz As Double
            Dim OptimumCircleRadius As Double
            Dim FSrot As Double
            Dim PR As SlopePoint
            Dim XL As Double
            Dim XR3d As Double
            Dim ZL As Double
            Dim ZR3d As Double
            Dim SlopeManual As Boolean
            Dim Use3DExactCoord As Boolean = SlopeReturnUseExactCoord(SL.CenterSearchMethod, True)
            ' Active and passive coefficients from the search settings are passed by reference
            ' into each case analysis.
            FSact = SL.A_act
            FSpas = SL.A_pas
            Me.DR_Side = DR_Side

            Iz = 0
            Ix = 0
            'This is an arbitrary old-school rotated section, and is not advised. 
            If Use3DExactCoord = False Then
                ' Rotated-section mode: the corners are offsets from the wall position and wall
                ' top of the working stage Windex.
                XL = DS.Staging(Windex).MyWall.X + SL.xL
                XR3d = DS.Staging(Windex).MyWall.X + SL.xR

                ZL = DS.Staging(Windex).MyWall.Top + SL.yT
                ZR3d = DS.Staging(Windex).MyWall.Top + SL.yB

                ' The corner-to-corner diagonal is turned by a fixed angle plus SL.Rotation
                ' converted from degrees to radians, then split into x and z components and
                ' divided by the grid counts nX and nY.
                Dim AngForMinx As Double = Mod_Math.FindAnglefromX(XR3d, ZR3d, XL, ZL)
                AngForMinx = AngForMinx - 4.71238898038469 + SL.Rotation * Math.PI / 180
                Dim LenD2 As Double = Math.Sqrt((XR3d - XL) ^ 2 + (ZR3d - ZL) ^ 2)
                Dx = LenD2 * Math.Sin(AngForMinx)
                Dz = -LenD2 * Math.Cos(AngForMinx)
                Dx = Dx / SL.nX
                Dz = Dz / SL.nY
            Else
                ' Exact-coordinate mode takes the origin and extents directly; for example Xc=0,
                ' DXX=10 and nX=5 give Dx=2.
                XL = SL.Xc
                XR3d = XL + SL.DXX
                ZL = SL.Yc
                ZR3d = ZL + SL.DZZ
                Dx = (XR3d - XL) / SL.nX
                Dz = (ZR3d - ZL) / SL.nY
            End If
            Iz = 0
            Ix = 0
            Dim PP0 As Dpoint
            Dim PP3 As Dpoint

            ' The base-line endpoints are ordered so PP0 is the left point and PP3 the right one;
            ' CallSoilNailMobilization receives them in that order.
            PP0.X = SL.BL_PT1.X
            PP0.Y = SL.BL_PT1.Y
            PP3.X = SL.BL_PT2.X
            PP3.Y = SL.BL_PT2.Y
            If SL.BL_PT2.X < SL.BL_PT1.X Then
                PP3.X = SL.BL_PT1.X
                PP3.Y = SL.BL_PT1.Y
                PP0.X = SL.BL_PT2.X
                PP0.Y = SL.BL_PT2.Y
            End If

            ' Iz and Ix are both zero, so SLP is a one-cell grid, and that single point collects
            ' the result of all user surfaces.
            ReDim SLP(Iz, Ix)
            Dim mxi As Integer
            Dim mzi As Integer
            PR = New SlopePoint
            Dim RD_angle As Double = SL.Rotation * Math.PI / 180
            'set the slopestabilise flag is calculated len
            DS.Staging(0).S(MyN).SlopeStabIsCalculated = False
            FSopt = 1.0E+6
            ' A negative division count is clamped to zero.
            Dim iijjMax As Integer = Math.Max(SL.BL_Ndiv, 0)
            Dim PP As Dpoint = New Dpoint
            Dim PPopt As Dpoint = New Dpoint
            Dim CenterOpt As Dpoint = New Dpoint

            SLP(mxi, mzi).X = XL
            SLP(mxi, mzi).Y = ZL
            SLP(mxi, mzi).FSrotExists = False
            Dim MaxCount As Integer
            ' MaxCount is the last index of the surface list; if the list has no entries it
            ' becomes -1 and the loop does not run. If the list is Nothing it stays 0, one pass is
            ' made, and the failed access is absorbed by the Catch.
            If DS.Staging(0).S(MyN).CustomSlopeSurface IsNot Nothing Then
                MaxCount = DS.Staging(0).S(MyN).CustomSlopeSurface.Count - 1
            End If
            If DS.Staging(0).S(MyN).OptionStoreIntermediateSlopes = True Then
                ' Sized to match the surface list so entry ijj lines up with
                ' CustomSlopeSurface(ijj).
                ReDim DS.Staging(0).S(MyN).SlopeSurfaceIntermediate(0 To MaxCount)
            End If
            Dim ijj As Integer = -1
            FSoptReported = 1.0E+6
            For ijj = 0 To MaxCount
                Dim FSrotExistsprevious As Boolean
                Try
                    FSrotExistsprevious = Me.FSrotExists
                    PR = SLP(mxi, mzi)
                    If DS.Staging(0).S(MyN).OptionStoreIntermediateSlopes = True Then

                        ' Each stored intermediate surface gets its own SurfaceLine carrying a
                        ' flag, the current center values and a numbered name.
                        DS.Staging(0).S(MyN).SlopeSurfaceIntermediate(ijj) = New SurfaceLine
                        DS.Staging(0).S(MyN).SlopeSurfaceIntermediate(ijj).ResetPropertyNamesIndexST(0)
                        DS.Staging(0).S(MyN).SlopeSurfaceIntermediate(ijj).Property1(0) = True
                        DS.Staging(0).S(MyN).SlopeSurfaceIntermediate(ijj).Property2(0) = OptimumCircleCenterx
                        DS.Staging(0).S(MyN).SlopeSurfaceIntermediate(ijj).Property3(0) = OptimumCircleCenterz
                        DS.Staging(0).S(MyN).SlopeSurfaceIntermediate(ijj).MyName = "Custom slope surface " & ijj

                    End If
                    ' Reset for each surface so an earlier case cannot leave it set.
                    Dim RelaunchIteration As Boolean = False
                    ' Overwrites this instance's slices, FSrot and FSrotExists for surface ijj, so
                    ' anything worth keeping must be copied before the next pass.
                    AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, PR, OptimumCircleRadius,
                                              Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, PP, PPopt, FSact,
                                              FSpas, DS.Staging(0).S(MyN).CustomSlopeSurface(ijj),
                                              UseSlopeCodeB, y3Dmin, y3Dmax, 1, RelaunchIteration, CenterOpt,
                                              SlopeManual, False, MyScratch, OptRecordScratch,
                                              P3.WallSections, P3)
                    ' If the point lies left of the first slice, it moves to the midpoint of the
                    ' slip span; for example a first Xs1 of 2 and a last Xs2 of 10 give PR.X = 6.
                    If PR.X < Slices(0).Xs1 Then PR.X = 0.5 * (Slices(0).Xs1 + Slices(Slices.GetUpperBound(0)).Xs2)

                    If FSrotExists = True Then
                        FSrot = Me.FSrot
                        DS.Staging(0).S(MyN).SlopeStabIsCalculated = True
                        If DS.Staging(0).S(MyN).OptionStoreIntermediateSlopes = True Then
                            ' Saves this surface's slices and its factor into the intermediate
                            ' record for later display.
                            PassSlicesToTemporarySurface(Me, DS.Staging(0).S(MyN).SlopeSurfaceIntermediate(ijj), FSrot)
                        End If
                        CallSoilNailMobilization(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL,
                                                 PR, OptimumCircleRadius, Windex, UserSoilCase1,
                                                 Xground, Zground, UseCustomLineMode,
                                                 PP0, PP3, FSact, FSpas, SlopeSurfaceAnalyzed,
                                                 UseSlopeCodeB, y3Dmin, y3Dmax, RelaunchIteration, CenterOpt,
                                                 SlopeManual, MyScratch, OptRecordScratch, P3)

                        ' Only a new lowest factor is reported: the message lists the wedge end
                        ' coordinates from the first and last slices, rounded to three decimals.
                        If FSrot < FSoptReported Then
                            Message = "Stage " & MyN & ": " & "Slope Stability => "
                            nz = Me.Slices.GetUpperBound(0)
                            Message = Message & "Wedge XL= " & Math.Round(Me.Slices(0).Xs1, 3) &
                                                   ", ZL= " & Math.Round(Me.Slices(0).ZT1, 3) &
                                                   " and XR= " & Math.Round(Me.Slices(nz).Xs2, 3) &
                                                   ", ZR= " & Math.Round(Me.Slices(nz).ZT2, 3)
                            Message = Message & ", FS= " & Math.Round(FSrot, 3) & vbNewLine
                            Calc_Message = Message
                            ' The shared search point keeps the lowest reported factor; the final
                            ' block reads it back.
                            SLP(mxi, mzi).FSrot = FSrot
                            FSoptReported = FSrot
                            SLP(mxi, mzi).FSrotExists = True
                            Update_TXTbox(TXT_Up, Message)
                            If PR.X < Slices(0).Xs1 Then PR.X = 0.5 * (Slices(0).Xs1 + Slices(Slices.GetUpperBound(0)).Xs2)
                        End If
                        'If this factor of safety is better than the one previously recorded for a critical surface, reset the critical surface
                        If FSrot < FSopt Then
                            FSopt = FSrot
                            'Copy a surface (which is the current surface FS not the old one).
                            Copy(Me, SF)
                            CopySlices(Me, SF)
                            ' Nail and reinforcement forces of the critical surface are written
                            ' back to stage MyN so they match SF.
                            CopySoilNailForceToSoilNails(MyN, Me, DS)
                            CopySoilReinfForceToSoilReinfs(MyN, Me, DS)
                            SF.DR_Side = DR_Side

                        End If
                    Else
                        'Do not copy if the FSrot does not exist!
                        FSrotExistsprevious = FSrotExistsprevious
                    End If
                Catch ex As Exception
                    'It is intended that the algorithm skips all failed cases for threading in this manner. 
                    FSrotExistsprevious = FSrotExistsprevious
                End Try
            Next
            'Do some work to set the critical slopes. 
            FSrot = 10000000000.0#
            If DS.Staging(0).S(MyN).SlopeStabIsCalculated = True Then
                ' With Iz and Ix at zero these loops visit only SLP(0,0).
                For mxi = 0 To Iz
                    For mzi = 0 To Ix
                        If SLP(mxi, mzi).FSrotExists = True Then
                            ' The point takes the x position of the last analyzed surface, and its
                            ' elevation is capped at the project top, e.g. Y=12 with Top=10 gives
                            ' 10.
                            SLP(mxi, mzi).X = PR.X
                            SLP(mxi, mzi).Y = Math.Min(SLP(mxi, mzi).Y, DS.ProjectInfo.Top)

                            'Set this to the critical slope array index of the ntire search array. 
                            If SLP(mxi, mzi).FSrot < FSrot Then
                                DS.Staging(0).S(MyN).SLPcrit = SLP(mxi, mzi)
                                FSrot = SLP(mxi, mzi).FSrot
                            End If
                        End If
                    Next
                Next
            End If
        End Sub

    End Class
End Module

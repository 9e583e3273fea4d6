' Adds the lateral pressure that a footing's load puts on a wall into the wall's per-elevation
' surcharge arrays, using one of four schemes. The first scheme spreads the load in two directions
' toward the nearest wall face and adds it into QpresI/QpresJ through the spring conversion. The
' second and third project a spread area from the footing edge down onto the wall and hand the
' result to Surcharge_ApplySVE_toQ: the second uses a uniform pressure, the third uses
' Footing_Sz_AtCenter. The fourth calls Footing_Sx per node, optionally averaged across the
' support spacing, then clamps signs and adds the result to QpresI/QpresJ. All of them exit early
' when the footing lies below the wall's last elevation.
Imports MitaRen

Partial Module MOD_DeepCalculator


    Partial Public Class DeepCalculatorSimple

        ''' <summary>
        ''' Applies the footing surcharge to one face of the wall for stage column MyN1, using the
        ''' two-way vertical stress from Footing_TwoWaySVatXYZ. That stress is converted to spring
        ''' pressure by SurchargeOnSpringFromKaSV and scaled by MyLF.
        ''' </summary>
        Public Shared Sub Calculate_Footing_Sx_Wall_TwoWayDistribution(ByRef F As Footing, ByRef MyN1 As Integer, ByRef ST As Stage, ByRef DS As DesignSection, ByVal MyLF As Double, ByRef MyW As WallResults, ByVal OptUseSoilPHI As Double, ByRef MyWi As WallInstance, ByRef P3 As Project3D_Deep)
            Dim nEL As Integer
            Dim SvWall(0 To MyW.RES.EL.GetUpperBound(0)) As Double
            ' The stage index is clamped to the footing's own per-stage arrays, so a later stage
            ' reuses the footing's last defined stage.
            Dim MyMax As Integer = Math.Min(MyN1, F.IsActive.GetUpperBound(0))
            ' EL(0) is taken as the top, since wall width is EL(0) minus the last EL, so the last
            ' element is the wall bottom.
            If F.z < MyW.RES.EL(MyW.RES.EL.GetUpperBound(0)) Then Exit Sub 'Footing is below the wall bottom
            nEL = MyW.RES.EL.GetUpperBound(0)

            ' The azimuth stays in degrees because Footing_TwoWaySVatXYZ receives WallAzimuth, not
            ' the radian value.
            Dim WallAzimuth As Double = 90 + DS.AngleFromY
            Dim WallAzimuthR As Double = WallAzimuth * Math.PI / 180
            Dim Beta As Double
            Dim WhichFaceMeasured As Integer
            Dim FaceX As Double
            Dim FaceY As Double
            Beta = ST.STRIP_BETA

            ' Beta defaults to the stage strip angle, but uses the soil friction angle only when
            ' the footing is at or below the ground line at its x.
            If OptUseSoilPHI <> 0 Then

                Dim ZA As Double = Y_SurfaceGeneral(MyN1, F.x, DS, P3)
                If F.z <= ZA Then
                    Dim SoilPhi As Soil
                    SoilPhi = SoilAt_XYZ_DS(MyN1, F.x, F.z, DS, P3.Borings(DS.BoringIndex), P3.Soils, SoilCodes(0), False, DS.UseCustomLineMode, False, False, P3.Slabs, P3, 0)
                    ' Beta stays in degrees here, with a floor of 10: FR=30 gives 45-15=30, and
                    ' FR=80 gives 5, which is raised to 10.
                    Beta = Math.Max(45 - SoilPhi.FR / 2, 10)
                End If

            End If
            Dim MyWallWidth As Double = (MyW.RES.EL(0) - MyW.RES.EL(nEL))
            Dim XCos As Double = MyW.RES.x * Math.Cos(WallAzimuthR)
            Dim YSin As Double = MyW.RES.y * Math.Sin(WallAzimuthR)
            Dim WWCos As Double = (MyW.RES.x) * Math.Cos(WallAzimuthR)
            Dim WWSin As Double = (MyW.RES.y) * Math.Sin(WallAzimuthR)

            Dim M As New Vertex
            M.x = F.x
            M.y = F.y
            ' For a rotated section, the footing is moved into the wall's local frame before the
            ' side test, so that M.x is comparable with the face X.
            If DS.AngleFromY <> 0 Then
                M = F.GetTransformedCoordinates(MyW.RES.x, MyW.RES.y, DS.AngleFromY)
            End If
            Dim LeftOrRight As Integer
            ' LeftOrRight stays 0 when M.x equals the first face X exactly, and in that case
            ' nothing is added.
            If M.x > MyWi.GlobalXY(0).X Then LeftOrRight = 1
            If M.x < MyWi.GlobalXY(0).X Then LeftOrRight = -1

            ' A footing on the negative side is measured against face 0, and one on the positive
            ' side against face 1.
            If LeftOrRight Then

                If LeftOrRight < 0 Then
                    WhichFaceMeasured = 0
                    FaceX = MyWi.GlobalXY(0).X
                    FaceY = MyWi.GlobalXY(0).Y
                ElseIf LeftOrRight > 0 Then
                    WhichFaceMeasured = 1
                    Dim WallWidth As Double = ST.SurfaceR(0).X - MyW.RES.x
                    FaceX = MyWi.GlobalXY(1).X
                    FaceY = MyWi.GlobalXY(1).Y
                End If
                ' Elevations at or above the footing level keep a stress of 0, so only wall points
                ' below the footing receive load.
                For nEL = 0 To MyW.RES.EL.GetUpperBound(0)
                    If MyW.RES.EL(nEL) >= F.z Then
                    Else
                        SvWall(nEL) = MOD_FootingCalculator.FootingCalculator.Footing_TwoWaySVatXYZ(FaceX, FaceY, MyW.RES.EL(nEL), WallAzimuth, F, MyMax, Beta)


                    End If
                Next
                Dim nELIndex As Integer = 0
                ' The loop skips leading non-positive stresses to find where loading starts. It
                ' stops at upper bound minus 1, so the index stays in range even if every stress
                ' is zero.
                Do While SvWall(nELIndex) <= 0 And nELIndex < MyW.RES.EL.GetUpperBound(0) - 1
                    nELIndex += 1
                Loop

                If LeftOrRight < 0 Then
                    For nEL = nELIndex To MyW.RES.EL.GetUpperBound(0)
                        MyW.QpresJ(nEL, MyN1) += SurchargeOnSpringFromKaSV(MyW.SpLJ(nEL), MyMax, SvWall(nEL), MyWi) * MyLF
                    Next
                    For nEL = nELIndex + 1 To MyW.RES.EL.GetUpperBound(0)
                        MyW.QpresI(nEL, MyN1) += SurchargeOnSpringFromKaSV(MyW.SpLI(nEL), MyMax, SvWall(nEL), MyWi) * MyLF
                    Next
                ElseIf LeftOrRight > 0 Then
                    For nEL = nELIndex To MyW.RES.EL.GetUpperBound(0)
                        MyW.QpresJ(nEL, MyN1) += SurchargeOnSpringFromKaSV(MyW.SpRJ(nEL), MyMax, SvWall(nEL), MyWi) * MyLF
                    Next
                    For nEL = nELIndex + 1 To MyW.RES.EL.GetUpperBound(0)
                        MyW.QpresI(nEL, MyN1) += SurchargeOnSpringFromKaSV(MyW.SpRI(nEL), MyMax, SvWall(nEL), MyWi) * MyLF
                    Next

                End If


            End If
        End Sub

        ''' <summary>
        ''' Spreads the footing load uniformly over an area enlarged by the clear distance D1 on
        ''' each side. That pressure is applied over the band of wall elevations reached by lines at
        ''' angle Beta from the footing edges.
        ''' </summary>
        Public Shared Sub Calculate_Footing_Sx_Wall_TwoWayDistributionFULLAREA(ByRef FT As Footing, ByRef MyN1 As Integer, ByRef ST As Stage, ByRef DS As DesignSection, ByVal MyLF As Double, ByRef MyW As WallResults, ByVal OptUseSoilPHI As Boolean, ByRef MyWi As WallInstance, ByRef P3 As Project3D_Deep)

            ' The work is done on a copy, so rotating coordinates never changes the caller's
            ' footing FT.
            Dim FC As New Footing(False)
            FT.Copy(FC, True, False)

            If DS.AngleFromY Then

                Dim NEW_WALL_XY = FC.GetTransformedCoordinates(MyWi.X, MyWi.Y, DS.AngleFromY)
                FC.x = NEW_WALL_XY.x
                FC.y = NEW_WALL_XY.y
            End If
            Dim nEL As Integer = MyW.RES.EL.GetUpperBound(0)
            Dim MyN As Integer = Math.Min(MyN1, FC.IsActive.GetUpperBound(0))
            If FC.z < MyW.RES.EL(nEL) Then Exit Sub 'Footing is below the wall bottom
            'Check Footing Limits
            Dim FiFT As Double = FC.THETA - DS.AngleFromY
            FiFT *= Math.PI / 180
            ' These are the footing's extents in the wall frame. For example, Bx=2, By=1 rotated
            ' 90° gives an x extent of 1 and a y extent of 2.
            Dim XProjectionOnY As Double = (FC.Bx * Math.Abs(Math.Cos(FiFT)) + FC.By * Math.Abs(Math.Sin(FiFT)))
            Dim YProjectionOnX As Double = (FC.Bx * Math.Abs(Math.Sin(FiFT)) + FC.By * Math.Abs(Math.Cos(FiFT)))
            Dim ToTheRight As Boolean
            Dim D1 As Double
            ' D1 is the clear gap from the footing edge to the wall line, or to the far surface
            ' point SurfaceR(0) when the footing lies beyond the wall x.
            If FC.x < MyW.RES.x Then
                ToTheRight = True
                D1 = MyW.RES.x - (FC.x + XProjectionOnY / 2)
            Else
                D1 = FC.x - XProjectionOnY / 2 - ST.SurfaceR(0).X
            End If
            ' A negative gap means the footing overlaps the wall strip, so no surcharge is
            ' applied.
            If D1 < 0 Then Exit Sub
            Dim Beta As Double
            Beta = ST.STRIP_BETA
            If OptUseSoilPHI Then
                Dim ZA = Y_SurfaceGeneral(MyN1, FC.x, DS, P3)
                If FC.z <= ZA Then
                    Dim SoilPhi As Soil
                    SoilPhi = SoilAt_XYZ_DS(MyN1, FC.x, FC.z, DS, P3.Borings(DS.BoringIndex), P3.Soils, SoilCodes(0), False, DS.UseCustomLineMode, False, False, P3.Slabs, P3, 0)
                    Beta = Math.Max(45 - SoilPhi.FR / 2, 10)
                End If
            End If
            Beta *= Math.PI / 180
            ' ZBot is the upper bound and ZTop the lower bound of the loaded band. With Beta=30°
            ' (tan 0.577), D1=1 and an x extent of 2, ZBot is z-1.73 and ZTop is z-(3+2)/0.577,
            ' about z-8.66.
            Dim ZBot = FC.z - D1 / Math.Tan(Beta)
            Dim ZTop = FC.z - (3 * D1 + XProjectionOnY) / Math.Tan(Beta)

            ' The wall's y must lie within the footing's y extent widened by D1/tan(Beta) on each
            ' side, otherwise the wall is outside the spread zone.
            Dim YTop As Double = FC.y + 0.5 * YProjectionOnX + D1 / Math.Tan(Beta)
            Dim YBot As Double = FC.y - 0.5 * YProjectionOnX - D1 / Math.Tan(Beta)
            If MyW.RES.y > YTop Or MyW.RES.y < YBot Then Exit Sub
            ' If the band starts below the active wall bottom, nothing is applied; otherwise its
            ' lower end is clipped to that bottom.
            If ZBot < ST.WallBottomActive Then Exit Sub 'Qpres = 0
            ZTop = Math.Max(ZTop, ST.WallBottomActive)
            ' Find_iAtEL turns the band's elevations into node indices, with IF_Top at the upper
            ' end and IF_Bot at the lower end.
            Dim IF_Top As Integer = Find_iAtEL(MyW, ZBot)
            Dim IF_Bot As Integer = Find_iAtEL(MyW, ZTop)
            Dim SvFT As Double = FC.P(MyN)
            ' The load is divided by the enlarged area. For example, P=100 with 2×2 extents and
            ' D1=1 gives 100/(4·4)=6.25, which is then scaled by MyLF.
            SvFT /= (XProjectionOnY + 2 * D1) * (YProjectionOnX + 2 * D1)

            Dim Qpres() As Double
            ReDim Qpres(0 To MyW.RES.EL.GetUpperBound(0))
            Dim SDPres() As Double
            ReDim SDPres(0 To MyW.RES.EL.GetUpperBound(0))
            Dim SDqpres() As Double
            ReDim SDqpres(0 To MyW.RES.EL.GetUpperBound(0))
            Dim SDspres() As Double
            ReDim SDspres(0 To MyW.RES.EL.GetUpperBound(0))

            ' Which pair of arrays is filled depends on the footing side. The other pair stays
            ' zero before Surcharge_ApplySVE_toQ combines them.
            If ToTheRight Then
                For nEL = IF_Top To IF_Bot
                    Qpres(nEL) = MyLF * SvFT
                    SDPres(nEL) = Qpres(nEL)
                Next
                ' Only the SD copy's first node is zeroed; the matching Qpres/SDqpres entry keeps
                ' its value.
                SDPres(IF_Top) = 0
            Else
                For nEL = IF_Top To IF_Bot
                    SDqpres(nEL) = MyLF * SvFT
                    SDspres(nEL) = SDqpres(nEL)
                Next
                SDspres(IF_Top) = 0
            End If

            Surcharge_ApplySVE_toQ(MyW, MyN1, ST, Qpres, SDPres, SDqpres, SDspres, IF_Top, IF_Bot, MyWi)

        End Sub

        ''' <summary>
        ''' Uses the same gap, beta and band checks as the full-area scheme. The pressure at each
        ''' node comes from Footing_Sz_AtCenter on an enlarged footing flagged as a surface load,
        ''' instead of a uniform average.
        ''' </summary>
        Public Shared Sub Calculate_Footing_Sx_Wall_FromSVxKa(ByRef FT As Footing, ByRef MyN1 As Integer, ByRef ST As Stage, ByRef DS As DesignSection, ByRef MyLF As Double, ByRef MyW As WallResults, ByRef OptUseSoilPHI As Boolean, ByRef MyWi As WallInstance, ByRef P3 As Project3D_Deep)

            Dim FC As New Footing(False)
            FT.Copy(FC, True, False)

            If DS.AngleFromY Then

                Dim NEW_WALL_XY = FC.GetTransformedCoordinates(MyWi.X, MyWi.Y, DS.AngleFromY)
                FC.x = NEW_WALL_XY.x
                FC.y = NEW_WALL_XY.y
            End If
            Dim nEL As Integer = MyW.RES.EL.GetUpperBound(0)
            Dim MyN As Integer = Math.Min(MyN1, FC.IsActive.GetUpperBound(0))
            If FC.z < MyW.RES.EL(nEL) Then Exit Sub 'Footing is below the wall bottom
            'Check Footing Limits
            Dim FiFT As Double = FC.THETA - DS.AngleFromY
            FiFT *= Math.PI / 180
            Dim XProjectionOnY As Double = (FC.Bx * Math.Abs(Math.Cos(FiFT)) + FC.By * Math.Abs(Math.Sin(FiFT)))
            Dim YProjectionOnX As Double = (FC.Bx * Math.Abs(Math.Sin(FiFT)) + FC.By * Math.Abs(Math.Cos(FiFT)))
            Dim ToTheRight As Boolean
            Dim D1 As Double
            If FC.x < MyW.RES.x Then
                ToTheRight = True
                D1 = MyW.RES.x - (FC.x + XProjectionOnY / 2)
                Dim MyWallWidth As Double = MyW.RES.x
            Else
                D1 = FC.x - XProjectionOnY / 2 - ST.SurfaceR(0).X
                Dim MyWallWidth As Double = ST.SurfaceR(0).X
            End If

            If D1 < 0 Then Exit Sub
            Dim Beta As Double
            Beta = ST.STRIP_BETA
            If OptUseSoilPHI Then
                Dim ZA = Y_SurfaceGeneral(MyN1, FC.x, DS, P3)
                If FC.z <= ZA Then
                    Dim SoilPhi As Soil
                    SoilPhi = SoilAt_XYZ_DS(MyN1, FC.x, FC.z, DS, P3.Borings(DS.BoringIndex), P3.Soils, SoilCodes(0), False, DS.UseCustomLineMode, False, False, P3.Slabs, P3, 0)
                    Beta = Math.Max(45 - SoilPhi.FR / 2, 10)
                End If
            End If
            Beta *= Math.PI / 180
            Dim ZBot = FC.z - D1 / Math.Tan(Beta)
            ' The deeper bound here uses 2·D1 rather than the 3·D1 of the full-area scheme.
            Dim ZTop = FC.z - (2 * D1 + XProjectionOnY) / Math.Tan(Beta)

            Dim YTop As Double = FC.y + 0.5 * YProjectionOnX + D1 / Math.Tan(Beta)
            Dim YBot As Double = FC.y - 0.5 * YProjectionOnX - D1 / Math.Tan(Beta)
            If MyW.RES.y > YTop Or MyW.RES.y < YBot Then Exit Sub
            If ZBot < ST.WallBottomActive Then Exit Sub 'Qpres = 0
            ZTop = Math.Max(ZTop, ST.WallBottomActive)

            Dim IF_Top As Integer = Find_iAtEL(MyW, ZBot)
            ' The band is filled from the upper spread bound all the way down to the active wall
            ' bottom.
            Dim IF_Bot As Integer = Find_iAtEL(MyW, ST.WallBottomActive)
            Dim FC_Surface As New Footing(False)

            ' The enlarged copy has each side widened by D1, matching the area divisor used in the
            ' full-area scheme.
            FC.Copy(FC_Surface, False, False)
            FC_Surface.Bx = XProjectionOnY + 2 * D1
            FC_Surface.By = YProjectionOnX + 2 * D1

            Dim Qpres() As Double
            ReDim Qpres(0 To MyW.RES.EL.GetUpperBound(0))
            Dim SDPres() As Double
            ReDim SDPres(0 To MyW.RES.EL.GetUpperBound(0))
            Dim SDqpres() As Double
            ReDim SDqpres(0 To MyW.RES.EL.GetUpperBound(0))
            Dim SDspres() As Double
            ReDim SDspres(0 To MyW.RES.EL.GetUpperBound(0))

            FC_Surface.IsSurface = True
            If ToTheRight Then
                For nEL = IF_Top To IF_Bot
                    ' The vertical stress is evaluated at each node's elevation under the enlarged
                    ' surface footing for stage column MyN.
                    Qpres(nEL) = Footing_Sz_AtCenter(FC_Surface, MyN, MyW.RES.EL(nEL), True)
                    SDPres(nEL) = Qpres(nEL)
                Next
                SDPres(IF_Top) = 0
            Else
                For nEL = IF_Top To IF_Bot
                    SDqpres(nEL) = Footing_Sz_AtCenter(FC_Surface, MyN, MyW.RES.EL(nEL), True)
                    SDspres(nEL) = SDqpres(nEL)
                Next
                SDspres(IF_Top) = 0
            End If

            Surcharge_ApplySVE_toQ(MyW, MyN1, ST, Qpres, SDPres, SDqpres, SDspres, IF_Top, IF_Bot, MyWi)


        End Sub
        Public Shared Sub Calculate_Footing_Sx_Wall(ByRef F As Footing, ByVal MyN As Integer, ByRef ST As Stage,
                                                    ByRef MyW As WallResults, ByRef IgnoreSigns As Boolean,
                                                    ByRef DS As DesignSection, ByVal MyLF As Double, ByRef Winst As WallInstance, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter,
                                                    ByRef P3 As Project3D_Deep)
            Dim SvWall(0 To MyW.Nd) As Double
            Dim SvWallJ(0 To MyW.Nd) As Double
            Dim LeftOrRight As Double
            Dim Svi As Double
            Dim i, j, n As Integer
            Dim SvFootingJ As Double
            Dim xArray() As Object
            Dim yARR() As Double
            Dim WallAzimuth As Double = DS.AngleFromY
            Dim WallAzimuthR As Double = WallAzimuth * Math.PI / 180
            Dim Surcharge_To_Be_Ignored As Boolean
            ' MyMax is used only against the footing's per-stage arrays (AverageLoad, P). MyN is
            ' still passed to Footing_Sx and to the spring checks.
            Dim MyMax As Integer = Math.Min(F.IsActive.GetUpperBound(0), MyN)
            Dim x_coord, y_coord As Double
            Dim Ynew As Double = MyW.RES.y
            Dim e, ej As Exception
            Dim SX_Max_Val As Double

            ' The non-averaged path takes the reference x on the wall from the side of the
            ' footing, moving into wall-local coordinates when the section is rotated.
            If F.AverageLoad(MyMax) = False Then
                If DS.AngleFromY = 0 Then

                    If F.x <= MyW.RES.x Then 'the one closer to wall
                        LeftOrRight = 1
                        x_coord = MyW.RES.x
                    Else
                        LeftOrRight = -1
                        x_coord = Winst.GlobalXY(1).X
                    End If

                Else 'DS.AngleFromY<>0 
                    Dim NewXY As New Vertex
                    ' Both the rotated and unrotated cases use face 1 for a footing beyond the
                    ' wall. The rotated case also replaces the wall y with the face's y.
                    NewXY = F.GetTransformedCoordinates(DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, DS.AngleFromY)

                    If NewXY.x <= MyW.RES.x Then 'the one closer to wall
                        LeftOrRight = 1
                        x_coord = Winst.GlobalXY(0).X
                        Ynew = Winst.GlobalXY(0).Y
                    Else
                        LeftOrRight = -1
                        x_coord = Winst.GlobalXY(1).X
                        Ynew = Winst.GlobalXY(1).Y

                    End If
                End If 'DS.AngleFromY=0
                '--------------------------  NOT AVERAGE LOAD-------------
                For i = 0 To MyW.Nd
                    ' Svi is reset before each call, so a call that throws leaves zero for that
                    ' node.
                    Svi = 0
                    Try
                        Footing_Sx(F, MyN, ST, x_coord, Ynew, MyW.RES.EL(i), Svi, LeftOrRight, Winst, MyW.nPoissonI(i), WallAzimuthR, MyLF, Surcharge_To_Be_Ignored, DS, P3, MyW)
                    Catch ex As Exception
                        Svi = 0
                    End Try

                    ' Unless signs are ignored, a footing on side 1 keeps only non-negative values
                    ' and one on side -1 only non-positive values. For example, -3 on side 1
                    ' becomes 0.
                    If IgnoreSigns = False Then
                        If LeftOrRight = 1 Then Svi = Math.Max(Svi, 0)
                        If LeftOrRight = -1 Then Svi = Math.Min(Svi, 0)
                    End If
                    ' With a negative footing load (P<0), positive results are dropped.
                    If (F.P(MyMax) < 0 And Svi > 0) Then Svi = 0
                    If MyW.nPoissonI(i) <> MyW.nPoissonJ(i) Then
                        SvFootingJ = 0
                        Try
                            Footing_Sx(F, MyN, ST, x_coord, Ynew, MyW.RES.EL(i), SvFootingJ, LeftOrRight, Winst, MyW.nPoissonJ(i), WallAzimuthR, MyLF, Surcharge_To_Be_Ignored, DS, P3, MyW)
                        Catch ej
                            SvFootingJ = 0
                        End Try
                        If IgnoreSigns = False Then
                            If LeftOrRight = 1 Then SvFootingJ = Math.Max(SvFootingJ, 0)
                            If LeftOrRight = -1 Then SvFootingJ = Math.Min(SvFootingJ, 0)
                        End If
                        If (F.P(MyMax) < 0 And SvFootingJ > 0) Then SvFootingJ = 0
                    Else

                        SvFootingJ = Svi
                    End If
                    SvWall(i) = Svi
                    SvWallJ(i) = SvFootingJ
                Next

                SvWall(0) = 0
                SvWallJ(MyW.Nd) = 0
            End If ''F.AverageLoad(Stage) = false 
            ''''''''''''''''''''''''AVERAGE LOAD-----------
            If F.AverageLoad(MyMax) = True Then
                ' The averaged path picks its side from the untransformed footing x alone, and
                ' keeps the wall's own y as Ynew.
                If F.x <= MyW.RES.x Then 'the one closer to wall
                    LeftOrRight = 1
                    x_coord = MyW.RES.x
                Else
                    LeftOrRight = -1
                    x_coord = Winst.GlobalXY(1).X
                End If

                ' The spacing starts from the wall's S and is raised to the largest S among
                ' supports active at stage MyN. Any exception while reading supports is swallowed.
                SX_Max_Val = MyW.S

                Try
                    'Here I am trying to find the maximum support spacing
                    For j = 0 To (DS.Supports.Count - 1)
                        If DS.Supports(j).IsActive(MyN) Then
                            SX_Max_Val = Math.Max(SX_Max_Val, DS.Supports(j).S)
                        End If

                    Next
                Catch e

                End Try
                If Not MyScratch Is Nothing Then
                    MyScratch.WriteMSG("            Maximum Support Spacing: S= " & SX_Max_Val)
                End If

                Dim dx As Double

                Dim SliceCalc As Integer
                ' The slice count comes from spacing over Dyw plus 1, with a minimum of nMin. For
                ' example, S=3 and Dyw=0.5 give 7 slices, and nMin=10 raises that to 10.
                SliceCalc = CInt(SX_Max_Val / F.Dyw + 1)
                SliceCalc = CInt(Math.Max(SliceCalc, F.nMin))
                ReDim yARR(SliceCalc)
                ReDim xArray(SliceCalc)
                Dim SvWall_i(SliceCalc) As Double
                dx = SX_Max_Val / SliceCalc
                For i = 0 To SliceCalc
                    ' SliceCalc+1 points are spread evenly from -S/2 to +S/2 along the direction
                    ' 90° from the wall azimuth. With S=3 and 10 slices, dx=0.3 and the offsets
                    ' run -1.5, -1.2, …, 1.5.
                    yARR(i + 0) = Ynew + (-SX_Max_Val / 2 + dx * i) * Math.Sin(WallAzimuthR + Math.PI / 2)
                    xArray(i + 0) = x_coord + (-SX_Max_Val / 2 + dx * i) * Math.Cos(WallAzimuthR + Math.PI / 2)
                Next
                Dim SvWalli, SvWallJi As Double
                ' Each node's value is the plain mean of the clamped results over all SliceCalc+1
                ' points. The J side is recomputed only when its Poisson index differs.
                For i = 0 To MyW.Nd

                    SvWalli = 0
                    SvWallJi = 0
                    For j = 0 To SliceCalc
                        Footing_Sx(F, MyN, ST, CDbl(xArray(j)), yARR(j), MyW.RES.EL(i), SvWall_i(j), LeftOrRight, Winst, MyW.nPoissonI(i), WallAzimuthR, MyLF, Surcharge_To_Be_Ignored, DS, P3, MyW)

                        If IgnoreSigns = False Then
                            If LeftOrRight = 1 Then SvWall_i(j) = Math.Max(SvWall_i(j), 0)
                            If LeftOrRight = -1 Then SvWall_i(j) = Math.Min(SvWall_i(j), 0)
                        End If
                        If IgnoreSigns Then
                            If LeftOrRight = 1 Then SvWall_i(j) = Math.Min(SvWall_i(j), 0)
                            If LeftOrRight = -1 Then SvWall_i(j) = Math.Max(SvWall_i(j), 0)
                        End If
                        SvWalli += SvWall_i(j)
                    Next
                    SvWall(i) = SvWalli / (SliceCalc + 1)
                    SvWallJ(i) = SvWall(i)
                    If MyW.nPoissonI(i) <> MyW.nPoissonJ(i) Then

                        SvWallJi = 0
                        For j = 0 To SliceCalc
                            Footing_Sx(F, MyN, ST, CDbl(xArray(j)), yARR(j), MyW.RES.EL(i), SvWall_i(j), LeftOrRight, Winst, MyW.nPoissonJ(i), WallAzimuthR, MyLF, Surcharge_To_Be_Ignored, DS, P3, MyW)

                            If IgnoreSigns = False Then
                                If LeftOrRight = 1 Then SvWall_i(j) = Math.Max(SvWall_i(j), 0)
                                If LeftOrRight = -1 Then SvWall_i(j) = Math.Min(SvWall_i(j), 0)
                            End If
                            If IgnoreSigns Then
                                If LeftOrRight = 1 Then SvWall_i(j) = Math.Min(SvWall_i(j), 0)
                                If LeftOrRight = -1 Then SvWall_i(j) = Math.Max(SvWall_i(j), 0)
                            End If
                            SvWallJi += SvWall_i(j)
                        Next
                        SvWallJ(i) = SvWallJi / (SliceCalc + 1)
                    End If
                Next
                SvWall(MyW.Nd) = 0
                SvWallJ(MyW.Nd) = 0

            End If ''If F.AverageLoad(Stage) = true then 
            ' Values are cleared wherever the spring on the loaded side is inactive at stage MyN.
            ' Side 1 uses the SpL* springs and side -1 uses the SpR* springs.
            For i = 0 To MyW.Nd
                If LeftOrRight = 1 Then
                    If MyW.SpLI(i).IsActive(MyN) = False Then
                        SvWall(i) = 0
                    End If
                    If MyW.SpLJ(i).IsActive(MyN) = False Then
                        SvWallJ(i) = 0
                    End If
                End If
                If LeftOrRight = -1 Then
                    If MyW.SpRI(i).IsActive(MyN) = False Then
                        SvWall(i) = 0
                    End If
                    If MyW.SpRJ(i).IsActive(MyN) = False Then
                        SvWallJ(i) = 0
                    End If
                End If
                Dim Ch As String
                ' NaN results are reset to zero so they cannot poison the accumulated
                ' QpresI/QpresJ totals.
                Ch = SvWall(i).ToString
                If Ch = "NaN" Then SvWall(i) = 0
                Ch = SvWallJ(i).ToString
                If Ch = "NaN" Then SvWallJ(i) = 0

                ' Results are added to the existing stage column, so several footings accumulate.
                ' Load factors are applied inside Footing_Sx through MyLF, not here.
                MyW.QpresI(i, MyN) += SvWall(i)
                MyW.QpresJ(i, MyN) += SvWallJ(i)
            Next

            ' The flag is only ever set through the Footing_Sx calls, and when set it produces a
            ' single warning per footing.
            If Surcharge_To_Be_Ignored = True Then

                Dim ScratchMSG As String = "Warning: Footing " & F.Name & ", is below surface and Mindlin equation is used." & vbCrLf
                ScratchMSG &= "  load on wall is integrated by diving footing in smaller point loads. However, some of these loads" & vbCrLf
                ScratchMSG &= "  appear to be very close to the wall and Mindlins equation appears to produce unreasonable results." & vbCrLf
                ScratchMSG &= "  for this reason, DeepXcav has used an upper limit to the additional surcharge that is not initially included in the equation." & vbCrLf
                ScratchMSG &= "  Please closely review the results for any theoretical inconsistencies."

                If Not MyScratch Is Nothing Then MyScratch.WriteMSG(ScratchMSG)
            End If
        End Sub
    End Class


End Module

' Computes the lateral surcharge that a rectangular footing's vertical load puts on a wall, and
' keeps, draws and saves the piles placed under that footing. Each CIRIA_METHOD overload takes the
' footing's stage load P, centre x and y, sizes Bx and By, rotation THETA and base level z. It
' finds the footing side nearest the wall line and turns the load into a pressure over an
' effective area. It spreads a linear vertical stress band between two depths below z into
' per-node arrays, then passes those arrays to a routine that converts them into lateral load.
' FootingPile holds each pile's local placement and cap connection, copies itself, draws in plan
' and profile, and writes lists to XML.
Imports System.Xml

Partial Module MOD_Footings

    Partial Public Class Footing



#Region "PUNCH "
        ''' <summary>
        ''' Takes the wall point from MyW (x along the section, RES.y across it) and always fills
        ''' svi and svj, because SideDS stays at -1.
        ''' </summary>
        Public Sub CIRIA_METHOD(ByRef MyW As WallResults, ByRef MyN1 As Integer,
                                               ByRef ST As Stage, ByRef DS As DesignSection,
                               ByRef MySoils As List(Of Soil), ByRef LF As Double, ByRef tempUserCode As General_SoilCode, ByRef P3 As Project3D_Deep)
            ' Clamps the stage index so a stage past the end of P reads the last stored load.
            Dim iP As Integer = Math.Min(MyN1, P.GetUpperBound(0))

            Dim SideDS As Integer = -1 'first side

            'CIRIA_METHOD:
            'Find a,c,d,h,L,k

            Dim CL1, CL2 As sNode
            Dim Beffect, Bo, Lmin, Lmax, k, Lperimeter As Double
            Dim SoilAtFoot As Soil
            Dim HC As New sNode
            HC.x = MyW.x
            HC.y = MyW.RES.y

            SetCloserSideToWallLine(HC.x, HC.y, Mod_Math.RAD(DS.AngleFromY + 90), CL1, CL2, Beffect)
            Lmin = FindDiststanceToWallLine(HC.x, HC.y, Mod_Math.RAD(DS.AngleFromY + 90), CL1, CL2)
            Lmax = Math.Sqrt((CL1.x - CL2.x) ^ 2 + (CL1.y - CL2.y) ^ 2)



            ' Bo widens the near side by Lmin on each end, so the load spreads at 1:1 beside the
            ' footing. Example: Lmin=2 and Lmax=4 give Bo=8 and Lperimeter=sqrt(4+16)≈4.47.
            Bo = Lmax + 2 * Lmin
            Lperimeter = Math.Sqrt(Lmin ^ 2 + (Lmax * 0.5 + Lmin) ^ 2)

            Dim distWallToCap As Double
            distWallToCap = Math.Sqrt((HC.x - 0.5 * (CL1.x + CL2.x)) ^ 2 + (HC.y - 0.5 * (CL1.y + CL2.y)) ^ 2)

            ' If the wall point is farther from the near side's midpoint than Lperimeter, the
            ' footing adds no load to this wall and nothing is written.
            If distWallToCap > Lperimeter Then Exit Sub

            ' k is the footing load over the effective area Beffect×Bo. Beffect is zero only if
            ' all four midpoint distances are equal, and that would divide by zero.
            k = P(iP) / (Beffect * Bo)

            Dim L1mLcHz As Double
            Dim GH1 As Double
            Dim svi(), svj(), Svin_temp_i(), Svin_temp_j() As Double

            Dim HCv As MitaRen.Vertex
            HCv = GetTransformedCoordinates(MyW.x, MyW.RES.y, DS.AngleFromY)
            Dim BoringAtX1 As Boring = DS.BoringAtX(MyW.x, iP, MySoils)
            ' Soil is sampled 0.01 below the footing base so it comes from the layer under the
            ' footing and not the one at its boundary.
            SoilAtFoot = ModMain.SoilAt_XYZ(iP, HCv.x, z - 0.01, DS, BoringAtX1, MySoils, tempUserCode, True, False, False, False, P3)
            Dim a1 As Double

            a1 = CIRIA_METHOD_depthA(Lmin, SoilAtFoot.FR)

            Dim cd1 As Double = CIRIA_METHOD_depthCD(Lmin, Beffect, SoilAtFoot.FR)

            Dim Svin As Double
            ' Beffect is passed as the z1 argument of the stress formula.
            Svin = CIRIA_Pn_Footing_Svo(k, Lmin, Beffect, a1, cd1, SoilAtFoot.FR)

            If LF <> 1 Then Svin *= LF


            Y_SurfaceNoWalls(MyW.x, ST)
            ' The band runs from z−a1 at its top, where it carries the full stress Svin, down to
            ' z−cd1, where it is zero. Example: Lmin=2, Beffect=3 and FR=30° give a1≈1.15 and
            ' cd1≈8.66.
            L1mLcHz = z - a1
            GH1 = z - cd1
            ' Arrays hold one entry per node 0..Nd, matching the loop bound in CIRIA_SetSVinc.
            ReDim svi(MyW.Nd), svj(MyW.Nd), Svin_temp_i(MyW.Nd), Svin_temp_j(MyW.Nd)

            If SideDS <= 0 Then
                CIRIA_SetSVinc(MyW, svi, svj, L1mLcHz, GH1, Svin)
            Else
                CIRIA_SetSVinc(MyW, Svin_temp_i, Svin_temp_j, L1mLcHz, GH1, Svin)
            End If



            DeepCalculatorSimple.SurchargeApplyLateralFromVertical(MyW, MyN1, ST, svi, svj, Svin_temp_i, Svin_temp_j)

        End Sub

        ''' <summary>
        ''' Same calculation as the first overload, but it starts from one end of a wall instance
        ''' and routes the stress by the side of the wall the footing lies on.
        ''' </summary>
        Public Sub CIRIA_METHOD(ByRef MyW As WallResults, ByRef MyN1 As Integer,
                                               ByRef ST As Stage, ByRef DS As DesignSection, ByRef Windex As Integer,
                               ByRef MySoils As List(Of Soil), ByRef LF As Double, ByRef tempUserCode As General_SoilCode, ByRef MyWi As WallInstance, ByRef P3 As Project3D_Deep)

            Dim iP As Integer = Math.Min(MyN1, P.GetUpperBound(0))
            Dim Side As Integer
            ' Side is found from the footing centre. It decides which end of MyWi is used and
            ' which pair of arrays gets the stress.
            Side = DS.PointIsOnSide(iP, x, y, Windex)

            'CIRIA_METHOD:
            'Find a,c,d,h,L,k

            Dim CL1, CL2 As sNode
            Dim Beffect, Bo, Lmin, Lmax, k, Lperimeter As Double
            Dim SoilAtFoot As Soil
            Dim FC As New sNode
            FC.x = MyWi.GlobalXY(0).X
            FC.y = MyWi.GlobalXY(0).Y
            ' A Side of 1 selects GlobalXY(1); any other value keeps GlobalXY(0).
            If Side = 1 Then
                FC.x = MyWi.GlobalXY(1).X
                FC.y = MyWi.GlobalXY(1).Y
            End If


            SetCloserSideToWallLine(FC.x, FC.y, Mod_Math.RAD(DS.AngleFromY + 90), CL1, CL2, Beffect)
            Lmin = FindDiststanceToWallLine(FC.x, FC.y, Mod_Math.RAD(DS.AngleFromY + 90), CL1, CL2)
            Lmax = Math.Sqrt((CL1.x - CL2.x) ^ 2 + (CL1.y - CL2.y) ^ 2)

            Bo = Lmax + 2 * Lmin
            Lperimeter = Math.Sqrt(Lmin ^ 2 + (Lmax * 0.5 + Lmin) ^ 2)

            Dim distWallToCap As Double
            distWallToCap = Math.Sqrt((FC.x - 0.5 * (CL1.x + CL2.x)) ^ 2 + (FC.y - 0.5 * (CL1.y + CL2.y)) ^ 2)

            If distWallToCap > Lperimeter Then Exit Sub

            k = P(iP) / (Beffect * Bo)

            Dim HC As MitaRen.Vertex
            HC = GetTransformedCoordinates(DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, DS.AngleFromY)
            Dim L1mLcHz As Double
            Dim GH1 As Double


            ' Soil is looked up at the first staging wall's transformed x, not at the chosen end
            ' point FC.
            SoilAtFoot = DS.SoilAt_XYZ_DS(iP, HC.x, z - 0.01, MySoils, tempUserCode, True, False, False, P3.Slabs, P3.Borings, P3)
            Dim a1 As Double

            a1 = CIRIA_METHOD_depthA(Lmin, SoilAtFoot.FR)

            Dim cd1 As Double = CIRIA_METHOD_depthCD(Lmin, Beffect, SoilAtFoot.FR)

            Dim Svin As Double
            Svin = CIRIA_Pn_Footing_Svo(k, Lmin, Beffect, a1, cd1, SoilAtFoot.FR)

            If LF <> 1 Then Svin *= LF

            DS.GroundElev(iP, Side) 'Just to replace S.Stage.My.Ws.x0
            L1mLcHz = z - a1
            GH1 = z - cd1

            Dim nfi As Integer = MyW.RES.EL.GetUpperBound(0)
            ' Sizing from RES.EL means every elevation index that CIRIA_SetSVinc can touch exists
            ' in the arrays.
            Dim svi(nfi), svj(nfi), Svin_temp_i(nfi), Svin_temp_j(nfi) As Double

            ' Side 0 or below loads svi and svj; a positive side loads the temp pair instead,
            ' leaving svi and svj zero.
            If Side <= 0 Then
                CIRIA_SetSVinc(MyW, svi, svj, L1mLcHz, GH1, Svin)
            Else
                CIRIA_SetSVinc(MyW, Svin_temp_i, Svin_temp_j, L1mLcHz, GH1, Svin)
            End If


            MOD_StripSurcharges.SurchargeApplyLateralFromVertical(MyW, MyN1, ST, svi, svj, Svin_temp_i, Svin_temp_j, MyWi)


        End Sub



#End Region


#Region "CIRIA METHOD"
        ''' <summary>
        ''' Depth a = x1·tan(φ): the band top lies that far below the footing base for a side x1
        ''' away.
        ''' </summary>
        Public Function CIRIA_METHOD_depthA(ByRef x1 As Double, ByRef FRrad As Double) As Double
            CIRIA_METHOD_depthA = x1 * Math.Tan(FRrad)
        End Function
        ''' <summary>
        ''' Depth c+d = (x1 + width)/tan(45°−φ/2), in radians. Example: φ=30° gives tan 30°≈0.577,
        ''' so x1=2 and width=3 give 5/0.577≈8.66.
        ''' </summary>
        Public Function CIRIA_METHOD_depthCD(ByRef x1 As Double, ByRef FoootWidth1 As Double, ByRef FRrad As Double)
            CIRIA_METHOD_depthCD = x1 / Math.Tan(Math.PI / 4 - FRrad / 2) + FoootWidth1 / Math.Tan(Math.PI / 4 - FRrad / 2)
        End Function

        ''' <summary>
        ''' Builds the footing's four corners, rotated by THETA degrees about its centre. Returns
        ''' the corners of the side whose midpoint projects nearest the wall line in P1 and P2, and
        ''' the spread between the nearest and farthest midpoint distances in Beffect.
        ''' </summary>
        Private Sub SetCloserSideToWallLine(ByRef xp As Double, ByRef yp As Double, ByRef THETAwallRAD As Double,
                                               ByRef P1 As sNode, ByRef P2 As sNode, ByRef Beffect As Double)
            Dim i As Integer
            Dim TT1(3), TT2(3) As Integer
            Dim X1(3), Y1(3) As Double ' 3 = 4 - 1; Number of Sides - 1
            Dim minD, maxd As Double
            Dim imin As Integer
            'Find Rectangle

            X1(0) = x + Bx / 2
            ' Corners go counter-clockwise from (+Bx/2,−By/2), so side i runs from corner i to
            ' corner i+1 and side 3 closes back to corner 0.
            X1(1) = x - Bx / 2
            X1(2) = X1(1)
            X1(3) = X1(0)
            Y1(0) = y - By / 2
            Y1(1) = Y1(0)
            Y1(2) = y + By / 2
            Y1(3) = Y1(2)


            If THETA <> 0 Then Rotate_CoordinatesMult(X1, Y1, x, y, THETA * Math.PI / 180)

            'Mid Points
            Dim Pc(3) As sNodeCl
            For i = 0 To 2

                Pc(i) = New sNodeCl
                Pc(i).x = 0.5 * (X1(i) + X1(i + 1))
                Pc(i).y = 0.5 * (Y1(i) + Y1(i + 1))

            Next
            ' Side 3 is handled apart because its end corner wraps to index 0.
            i = 3

            Pc(i) = New sNodeCl
            Pc(i).x = 0.5 * (X1(i) + X1(0))
            Pc(i).y = 0.5 * (Y1(i) + Y1(0))


            Dim D(3) As Double
            Dim PWall As New sNodeCl
            PWall.x = xp
            PWall.y = yp


            For i = 0 To 3
                D(i) = FindDistance_ProjectionPointofpointinline_to_point(PWall, THETAwallRAD, Pc(i))
            Next
            minD = D(0)
            maxd = D(0)
            ' A strict < keeps the lowest index on ties, and imin stays 0 when side 0 is already
            ' nearest. Example: distances 5, 3, 5, 7 give imin=1 and Beffect=4.
            For i = 1 To 3
                If D(i) < minD Then
                    minD = D(i)
                    imin = i
                End If
                maxd = Math.Max(D(i), maxd)
            Next
            Beffect = Math.Abs(maxd - minD)

            i = imin
            If i = 3 Then
                P1.x = X1(i)
                P1.y = Y1(i)
                P2.x = X1(0)
                P2.y = Y1(0)
            Else
                P1.x = X1(i)
                P1.y = Y1(i)
                P2.x = X1(i + 1)
                P2.y = Y1(i + 1)
            End If

        End Sub

        ''' <summary>
        ''' Projects the midpoint of side P1–P2 onto the line through (xp, yp) at angle
        ''' THETAwallRAD. FindProjectionPointToLine writes the result into Pproject.
        ''' </summary>
        Public Function FindProjectionPointOnWallLine(ByRef xp As Double, ByRef yp As Double, ByRef THETAwallRAD As Double,
                                                      ByRef P1 As sNode, ByRef P2 As sNode) As sNode
            Dim Pc As New sNode
            Dim Pproject As New sNode

            Pc.x = 0.5 * (P1.x + P2.x)
            Pc.y = 0.5 * (P1.y + P2.y)
            FindProjectionPointToLine(xp, yp, THETAwallRAD, Pc.x, Pc.y, Pproject.x, Pproject.y)

            Return Pproject
        End Function

        ''' <summary>
        ''' Gives the same projection distance that SetCloserSideToWallLine used to rank the sides,
        ''' so Lmin matches the chosen side.
        ''' </summary>
        Public Function FindDiststanceToWallLine(ByRef xp As Double, ByRef yp As Double, ByRef THETAwallRAD As Double,
                                                      ByRef P1 As sNode, ByRef P2 As sNode) As Double
            Dim Pc As New sNodeCl
            Dim Pwall As New sNodeCl

            Pwall.x = xp
            Pwall.y = yp
            Pc.x = 0.5 * (P1.x + P2.x)
            Pc.y = 0.5 * (P1.y + P2.y)
            Return FindDistance_ProjectionPointofpointinline_to_point(Pwall, THETAwallRAD, Pc)

        End Function

        ''' <summary>
        ''' Peak lateral stress 4·q·Ka²/(2+(1+Ka²)·x1/z1). The a1 and cd1 arguments are not read.
        ''' Example: q=100, Ka=1/3, x1=2, z1=3 give 44.4/2.74≈16.2.
        ''' </summary>
        Public Function CIRIA_Pn_Footing(ByRef qL As Double, ByRef x1 As Double, ByRef z1 As Double, ByRef a1 As Double, ByRef cd1 As Double, ByRef FRrad As Double) As Double
            Dim ka1 As Double = Rankine_Ka(FRrad, True)
            CIRIA_Pn_Footing = 4 * qL * ka1 ^ 2 / (2 + (1 + ka1 ^ 2) * x1 / z1)
        End Function
        ''' <summary>
        ''' Divides the lateral peak by Ka to get the matching vertical stress, so the example above
        ''' gives about 48.6.
        ''' </summary>
        Public Function CIRIA_Pn_Footing_Svo(ByRef qL As Double, ByRef x1 As Double, ByRef z1 As Double, ByRef a1 As Double, ByRef cd1 As Double, ByRef FRrad As Double) As Double
            CIRIA_Pn_Footing_Svo = CIRIA_Pn_Footing(qL, x1, z1, a1, cd1, FRrad) / Rankine_Ka(FRrad, True)
        End Function


        ''' <summary>
        ''' Adds a linear profile that runs from svTOP at ELtop to zero at ELbot, at nodes with
        ''' ELbot &lt; EL ≤ ELtop. Example: ELtop=−1, ELbot=−5, svTOP=40 give 30 at EL −2. If ELtop
        ''' equals ELbot no node qualifies, so dx is never used as a divisor.
        ''' </summary>
        Public Sub CIRIA_SetSVinc(ByRef MyW As WallResults, ByRef svli() As Double, ByRef svlj() As Double, ByRef ELtop As Double, ByRef ELbot As Double, ByRef svTOP As Double)
            Dim dx As Double
            Dim svDISTRIBUTION As Double
            Dim i, i1 As Integer

            dx = (ELtop - ELbot)

            'ALWAYS INCLUDE LOADS in DS.INC Instead of DS.OUT
            'START FROM TOP LOAD DOWNWARDS
            For i = 0 To MyW.Nd
                If MyW.RES.EL(i) <= ELtop AndAlso MyW.RES.EL(i) > ELbot Then
                    svDISTRIBUTION = svTOP * (MyW.RES.EL(i) - ELbot) / dx
                    svli(i) += svDISTRIBUTION
                    ' svlj mirrors the running total of svli, so both ends of each node segment
                    ' carry the same value.
                    svlj(i) = svli(i)
                End If
            Next i
            'SET SURCHARGE TOP
            i1 = MyW.Find_iAtEL(ELtop)
            ' A negative index from Find_iAtEL is treated as node 0. The top node's i-value is
            ' then cleared so the profile starts at zero there.
            i1 = Math.Max(i1, 0)
            svli(i1) = 0
        End Sub

        ''' <summary>
        ''' Same profile, scaled by a factor that is 1 at ELtop and 1+dqx at ELbot. dqx is the
        ''' change from q1 to q2 per unit of the band's height.
        ''' </summary>
        Public Sub CIRIA_SetSVinc(ByRef MyW As WallResults, ByRef svli() As Double, ByRef svlj() As Double, ByRef ELtop As Double, ByRef ELbot As Double, ByRef svTOP As Double, ByRef q1 As Double, ByRef q2 As Double)
            Dim dx As Double
            Dim svDISTRIBUTION As Double
            Dim i, i1 As Integer
            Dim dqx As Double
            dx = (ELtop - ELbot)
            dqx = (q2 - q1) / (ELtop - ELbot)
            'ALWAYS INCLUDE LOADS in DS.INC Instead of DS.OUT
            'START FROM TOP LOAD DOWNWARDS
            For i = 0 To MyW.RES.EL.GetUpperBound(0)
                If MyW.RES.EL(i) <= ELtop AndAlso MyW.RES.EL(i) > ELbot Then
                    svDISTRIBUTION = svTOP * (MyW.RES.EL(i) - ELbot) / dx
                    ' Example: q1=0, q2=4 over a 4-unit band give dqx=1, so a node 2 below ELtop
                    ' is scaled by 1.5.
                    svDISTRIBUTION *= (1 + dqx * (ELtop - MyW.RES.EL(i)) / (ELtop - ELbot))
                    svli(i) += svDISTRIBUTION
                    svlj(i) = svli(i)
                End If

            Next i
            'SET SURCHARGE TOP
            i1 = MyW.Find_iAtEL(ELtop)
            i1 = Math.Max(i1, 0)
            svli(i1) = 0

        End Sub

        Public Shared Sub ImportFootingJointReactionsSAP2000_Excel()


        End Sub

        ''' <summary>
        ''' Rotation about the origin must come before the shift by the footing position (x+xg,
        ''' y+yg), so the local point turns about the footing centre.
        ''' </summary>
        Public Sub SetCoordinatesX1Y1toGlobal(ByRef x1 As Double, ByRef y1 As Double)

            Rotate_Coordinates(x1, y1, 0, 0, RAD(THETA))
            x1 += (x + xg)
            y1 += (y + yg)

        End Sub
#End Region

        ''' <summary>
        ''' Math.Round uses round-half-to-even by default, so a value of 0.0025 with iR=3 becomes
        ''' 0.002.
        ''' </summary>
        Public Sub RoundCoordinates(Optional iR As Integer = 3)

            For Each FP In Me.Piles
                FP.localX = Math.Round(FP.localX, iR)
                FP.localY = Math.Round(FP.localY, iR)
            Next

            For Each LG As MOD_LoadGroup.LoadGroup In Me.MyLoads
                LG.X = Math.Round(LG.X, iR)
                LG.Y = Math.Round(LG.Y, iR)
            Next


        End Sub

    End Class


    Partial Public Class FootingPile
        ''' <summary>
        ''' Offsets from the footing centre and the plan rotation in degrees. The drawing code adds
        ''' localROT to the footing angle before converting with RAD or π/180.
        ''' </summary>
        Public localX, localY, localROT As Double
        Public MyPile As New Pile
        Public PileIsFixed As Boolean
        Public UserPY As New PYgroupFactors

        Public DET As New ConcreteDetailedSection

        ''' <summary>
        ''' Default −1 keeps the embedment distinct from any real depth of zero or more.
        ''' </summary>
        Public EmbedmentIntoCap As Double = -1
        Public UseHeaderPlate As Boolean = False
        ''' <summary>
        ''' The plan view draws the header plate only when UseHeaderPlate is set and PlateB is
        ''' greater than zero.
        ''' </summary>
        Public PlateB As Double = 0
        Public PlateT As Double = 0

        Sub New()

        End Sub
        ''' <summary>
        ''' F gets a fresh Pile and PYgroupFactors before support and P-y data are copied in, so the
        ''' two piles share no objects.
        ''' </summary>
        Public Sub Copy(ByRef F As FootingPile)
            F.localX = localX
            F.localY = localY
            F.localROT = localROT
            F.PileIsFixed = PileIsFixed
            F.MyPile = New Pile
            F.UserPY = New PYgroupFactors
            F.EmbedmentIntoCap = Me.EmbedmentIntoCap
            F.UseHeaderPlate = Me.UseHeaderPlate
            F.PlateB = Me.PlateB
            F.PlateT = Me.PlateT
            Me.UserPY.Copy(F.UserPY)
            MyPile.MyPile.CopySupport(MyPile.MyPile, F.MyPile.MyPile, True, True)

        End Sub


        Public Sub ResetDetailedSection(ByRef P3 As Project3D_Deep)
            Dim TIP As Boolean
            TIP = False
            Dim Se0 As New ConcreteSection(1)
            CopySections(NonHelicalSections(MyPile.MyPile.Li(0).NonHelicalIndex).getConcreteSection, Se0)
            ' Only CFA sections set the TIP flag when the detailed section is rebuilt.
            If Se0.Type = eNonHelicalType.CFA Then TIP = True
            DET.SetFromConcreteSection(Se0, 0, True, TIP, False, 0, False, 0, P3.Concrete, P3.RebarSteel, P3.GeneralInfo, P3)

        End Sub

        Public Sub Draw(ByRef g As Graphics, ByRef MyG As GraphSetting, MyN As Integer, Xo As Double, Yo As Double, ByRef MyI As ProjectInformation, Optional FootingTHETA As Double = 0)
            ' Draws the pile at its own stored X and Y.
            Draw(g, MyG, MyN, Xo, Yo, MyI, MyPile.MyPile.X, MyPile.MyPile.Y, FootingTHETA)
        End Sub
        Public Sub Draw(ByRef g As Graphics, ByRef MyG As GraphSetting, MyN As Integer, Xo As Double, Yo As Double, ByRef MyI As ProjectInformation, ByRef MyPileX As Double, ByRef MyPileY As Double, Optional FootingTHETA As Double = 0)
            With MyI
                .Left = MyG.Xmin
                .Right = MyG.Xmax
                .Top = MyG.Ymax
                .Bottom = MyG.Ymin
            End With

            Dim THETArad As Double = Me.localROT + FootingTHETA

            Dim Sc2 As Double


            Sc2 = MyG.ScaleX * MyI.ConvDX
            ' World to screen: x runs right from Xmin and y is flipped from Ymax, with ScaleX used
            ' for both axes. Example: Xo=10, X=5, Xmin=0, ScaleX=20 give 110.
            Dim xPile As Integer = Xo + (MyPileX - MyG.Xmin) * MyG.ScaleX
            Dim yPile As Integer = Yo + (MyG.Ymax - MyPileY) * MyG.ScaleX

            If MyPile.MyPile.IsHelical Then
                MyPile.MyPile.DrawPlanHelicalPile(g, MyN, Xo, Yo, MyG, MyI, HelicalAnchors(MyPile.MyPile.Index), MyPileX, MyPileY, THETArad, MyPile.MyPile.DetectPathPlan)
            Else

                'Draw Core

                'DrawPLAN
                Dim Se2 As New ConcreteSection(1)
                CopySections(NonHelicalSections(MyPile.MyPile.Li(0).NonHelicalIndex).getConcreteSection, Se2)
                ' A new path is set before rebuilding, so the outline from an earlier draw is not
                ' carried over.
                DET.GRP = New Drawing2D.GraphicsPath
                DET.SetFromConcreteSection(Se2, 0, True, False, True, 0, Se2.IsBeam, 1, Project3D.Concrete, Project3D.RebarSteel, Project3D.GeneralInfo, Project3D)
                DET.DrawRotatedPlan(g, Xo, Yo, MyG.ScaleX, MyI.ConvDX, RAD(90 - Me.localROT - FootingTHETA), MyG, MyPileX, MyPileY, DET.GRP)

                DET.DrawPositionedRebarsRotated(g, DET.MyRB, False, xPile, yPile, MyG.ScaleX, Sc2, -THETArad * Math.PI / 180 + Math.PI / 2, Color.Black)

                DET.DrawPositionedSteelBeamsRotated(g, Se2.SteelBMS, False, xPile, yPile, MyG.ScaleX, Sc2, THETArad, Project3D.GeneralInfo)


            End If

            If UseHeaderPlate AndAlso PlateB > 0 Then
                Dim Anchor1 = ReturnHeaderPlateCoordinatePath(MyI, True, FootingTHETA)
                Using P As New Pen(Brushes.Black)
                    P.DashStyle = Drawing2D.DashStyle.Dash
                    DrawClosedNodePathPlan(Anchor1, g, Xo, Yo, MyG, P)
                End Using

            End If

            Using F As New Font("Arial", 8, FontStyle.Regular)
                g.DrawString(MyPile.MyPile.Name, F, Brushes.Black, xPile - 4, yPile - 4)
            End Using

        End Sub
        ''' <summary>
        ''' Draws the pile profile by its general type. The header plate is drawn here only for
        ''' plain piles that are active at stage MyN.
        ''' </summary>
        Public Sub DrawSide(ByRef g As Graphics, ByRef MyG As GraphSetting, MyN As Integer, Xo As Double, Yo As Double, ByRef MyI As ProjectInformation, ByRef NHsections As List(Of Object), ByRef HA() As Helical_Anchor, ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef MyFont As Font, ByRef ResultOpt As Integer, Optional FootingTHETA As Double = 0, Optional DrawNameAtBottom As Boolean = False)
            Dim dummy As Boolean
            Try

                'Draw the pile PROFILE
                Select Case MyPile.MyPile.GeneralType
                    Case eGeneralTypePile.Pile
                        MyPile.MyPile.drawNH(g, NonHelicalSections, MyN, Xo, Yo, MyG, MyI, ShowTransparentB, TranLevel, dummy, ResultOpt, MyFont, False, False, 0, 0, 0)

                        'Draw the PILE TO PILECAP Connection
                        If UseHeaderPlate Then

                            If MyPile.IsActive(MyN) Then
                                ' Cosine of the plan angle in degrees gives +1 at 0° and −1 at
                                ' 180°, which sets which way the plate is drawn.
                                Dim sign As Double = Math.Cos(MyPile.AnglePlan / 360 * 2 * Math.PI)
                                MyPile.DrawHeaderPlate(g, MyN, EmbedmentIntoCap, PlateT, PlateB, Xo, Yo, MyG, Pens.Black, MyI, sign)

                            End If
                        End If

                    Case eGeneralTypePile.Helical
                        MyPile.Draw(g, HA(MyPile.MyPile.Index), MyN, Xo, Yo, MyG, MyI, ShowTransparentB, TranLevel, dummy, ResultOpt, MyFont, UseHeaderPlate, EmbedmentIntoCap, PlateB, PlateT)

                    Case eGeneralTypePile.StoneColumn

                        MyPile.MyPile.drawStoneColumn(g, Project3D.StoneColumnSections, MyN, Xo, Yo, MyG, MyI, ShowTransparentB, TranLevel, dummy, ResultOpt, MyFont, False, False, 0, 0, 0)


                End Select

                If DrawNameAtBottom Then
                    ' Places the label at the pile tip, found by stepping back along its length at
                    ' its angle, then shifts it 15 pixels lower.
                    Dim xPile As Integer = Xo + (MyPile.MyPile.X - MyPile.MyPile.GetLength * Math.Cos(RAD(MyPile.Angle)) - MyG.Xmin) * MyG.ScaleX
                    Dim yPile As Integer = Yo + (MyG.Ymax - (MyPile.Z - MyPile.MyPile.GetLength * Math.Sin(RAD(MyPile.Angle)))) * MyG.ScaleY
                    yPile = yPile + 15
                    g.DrawString(MyPile.MyPile.Name, MyFontSmall, Brushes.Black, xPile, yPile)
                End If

            Catch ex As Exception
            End Try

        End Sub
        ''' <summary>
        ''' Writes one wrapper element with an ID attribute and each pile's own XML inside it. An
        ''' empty list writes the wrapper alone.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of FootingPile), ByRef ID As String, Optional ByRef GENNAME As String = "FootingPileList")

            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            For Each SF In L

                SF.WriteToXML(w)
            Next
            w.WriteEndElement()
        End Sub


    End Class
End Module

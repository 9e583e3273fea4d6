' Part of the Footing class: it computes the load-inclination factor for bearing capacity, manages
' the footing's pile list, and sums the footing's loads per stage. Pile layout routines store only
' local offsets from the footing centre. ResetPileXYZ later turns those offsets into global X/Y/Z
' using the footing's x, y, z and THETA, and rebuilds each pile's detailed section. Plan geometry
' (rotated rectangle corners, area, strip tests) is built from Bx, By, THETA and Shape. Load
' totals read either the per-stage arrays Vx/Vy/P (LoadingMode 0) or the load groups, linear loads
' and area loads (LoadingMode 1). In mode 1 the load groups are recalculated through
' CalculateAllLoadsAllStages before their values are read.
Imports MitaRen

Partial Module MOD_Footings

    Partial Class Footing

        ''' <summary>
        ''' Returns 1 when FR is zero or negative, or when MyCase is not 0 to 3. Meyerhof example:
        ''' Bdeg=10 and FR=30 give (1-1/3)^2 = 0.444. This overload writes no report and does not
        ''' raise a negative result to zero the way the reporting overload does.
        ''' </summary>
        Public Function FOOT_Fgi(ByVal MyCase As Integer, ByRef Bdeg As Double, ByVal FR As Double, ByRef B As Double, ByRef L As Double, ByRef THloadRAD As Double, ByRef Fx As Double, ByRef Nres As Double, ByRef acCotPHI As Double) As Double
            'per Bray, Luna Rodriguez, Rathje 2018, formulas for fgi in the case of combined loading
            Dim FgiNew As Double
            FgiNew = 1
            ' A friction angle of zero or below leaves the factor at 1, so the Meyerhof division
            ' by FR never runs with FR = 0.
            If FR > 0 Then
                Select Case MyCase
                    Case 1 ' Meyerhof 1963
                        FgiNew = (1 - Bdeg / FR) ^ 2
                    Case 0 ' Vesic 1973
                        ' The exponent depends only on the plan ratio. With B = L, m = 3/2 = 1.5,
                        ' so tan(THloadRAD) = 0.2 gives 0.8^2.5 = 0.572.
                        Dim m As Double = (2 + B / L) / (1 + B / L)
                        FgiNew = (1 - Math.Tan(THloadRAD)) ^ (m + 1)
                    Case 2 ' Hansen 1970
                        Dim m2 As Double = (2 + B / L) / (1 + B / L)
                        ' The Hansen exponent is held between 2 and 5. For a square, m = 1.5
                        ' becomes 2, and tan = 0.2 then gives (1-0.14)^3 = 0.636.
                        m2 = Math.Min(Math.Max(m2, 2), 5) 'based on the previous publication item (g)
                        FgiNew = (1 - 0.7 * Math.Tan(THloadRAD)) ^ (m2 + 1)
                    Case 3 ' EC7
                        Try
                            Dim m As Double = (2 + B / L) / (1 + B / L)
                            ' Horizontal force is compared with vertical force plus the cohesion
                            ' term. For example, Fx=20, Nres=100 and acCotPHI=0 with B = L give
                            ' 0.8^2.5 = 0.572. Any exception in this branch gives a factor of 0.
                            FgiNew = (1 - Math.Abs(Fx) / (Math.Abs(Nres) + acCotPHI)) ^ (m + 1)
                        Catch ex As Exception
                            FgiNew = 0
                        End Try
                End Select
            End If
            Return FgiNew
        End Function
        ''' <summary>
        ''' Does the same calculation as the overload above, but records m and the factor in MyXML
        ''' through Add_SimpleEqual for each method. It floors the result at 0, and for FR &lt;= 0
        ''' it records a factor of 1.
        ''' </summary>
        Public Function FOOT_Fgi(ByVal MyCase As Integer, ByRef Bdeg As Double, ByVal FR As Double, ByRef B As Double, ByRef L As Double, ByRef THloadRAD As Double, ByRef Fx As Double, ByRef Nres As Double, ByRef acCotPHI As Double, ByRef MyXML As MyXML_Result) As Double
            'per Bray, Luna Rodriguez, Rathje 2018, formulas for fgi in the case of combined loading
            Dim FgiNew As Double
            FgiNew = 1
            If FR > 0 Then
                Select Case MyCase
                    Case 1 ' Meyerhof 1963
                        FgiNew = (1 - Bdeg / FR) ^ 2
                        MyXML.Add_SimpleEqual("F", "qi", "(1 - " & GREEK_BETA & "/" & GREEK_PHI & ")^2= " & Math.Round(FgiNew, 3), " Meyerhof 1963")
                    Case 0 ' Vesic 1973
                        Dim m As Double = (2 + B / L) / (1 + B / L)
                        FgiNew = (1 - Math.Tan(THloadRAD)) ^ (m + 1)
                        MyXML.Add_SimpleEqual("m", "", "(2 + B / L) / (1 + B / L)= " & Math.Round(m, 3), " Vesic 1973")
                        MyXML.Add_SimpleEqual("F", "gi", "(1 - tan(" & GREEK_THETA & ".load))^(m+1),= " & Math.Round(FgiNew, 3), " Vesic 1973")
                    Case 2 ' Hansen 1970
                        Dim m2 As Double = (2 + B / L) / (1 + B / L)
                        m2 = Math.Min(Math.Max(m2, 2), 5) 'based on the previous publication item (g)
                        ' The reported m is the value after clamping to 2..5, so the report
                        ' matches the exponent actually used.
                        MyXML.Add_SimpleEqual("m", "", "(2 + B / L) / (1 + B / L)= " & Math.Round(m2, 3), " Hansen 1970 (but between 2 and 5)")
                        FgiNew = (1 - 0.7 * Math.Tan(THloadRAD)) ^ (m2 + 1)
                        MyXML.Add_SimpleEqual("F", "gi", "(1 - 0.7 tan(" & GREEK_THETA & ".load))^(m+1),= " & Math.Round(FgiNew, 3), " Hansen 1970")
                    Case 3 ' EC7
                        Try
                            Dim m As Double = (2 + B / L) / (1 + B / L)
                            MyXML.Add_SimpleEqual("m", "", "(2 + B / L) / (1 + B / L)= " & Math.Round(m, 3), " EC7")
                            FgiNew = (1 - Math.Abs(Fx) / (Math.Abs(Nres) + acCotPHI)) ^ (m + 1)
                            MyXML.Add_SimpleEqual("F", "gi", "[(1-|Fx|)/(|Nres| + " & GREEK_ALPHA & ".c.COTPHI)]^(m+1) = " & Math.Round(FgiNew, 3), " EC7")
                        Catch ex As Exception
                            FgiNew = 0
                        End Try
                End Select

                ' Any negative factor is raised to 0. With the Hansen exponent of exactly 3, a
                ' negative base would otherwise give a negative factor.
                FgiNew = Math.Max(FgiNew, 0)
            Else
                MyXML.Add_SimpleEqual("F", "gi", "1", " for zero friction angle")
            End If
            Return FgiNew
        End Function
        ''' <summary>
        ''' Projects this footing's centre (Me.x, Me.y) into a frame whose origin is Wres.x, Wres.y
        ''' and whose axis angle is Wres.RES.xAxisRAD converted to degrees. Only the local x is
        ''' returned.
        ''' </summary>
        Public Function GetProjectedXCoordinateToDSlocalXaxis(ByRef Wres As WallResults) As Double 'returns the projected x coordinate of this pile on the local coordinate system of the design section
            Dim v1 As New Vertex
            Dim x As Double = Wres.x
            Dim y As Double = Wres.y
            Dim ROT As Double = DEG(Wres.RES.xAxisRAD)
            v1 = Me.GetTransformedCoordinates(x, y, ROT)
            Return v1.x
        End Function

        ''' <summary>
        ''' Adds a pile named from the pile count: indx is Count-1, and "P" &amp; indx + 2 evaluates
        ''' the sum first, so three existing piles give "P4". The new pile starts as a vertical
        ''' concrete pile.
        ''' </summary>
        Public Sub AddPile(ByRef p3 As Project3D_Deep)
            Dim newP As New FootingPile
            Dim indx As Integer = Me.Piles.Count - 1

            newP.MyPile.MyPile.Name = "P" & indx + 2
            newP.MyPile.MyPile.Type = Pile.PileTypeEnum.Pile
            newP.MyPile.MyPile.GeneralType = Pile.PileGeneralTypeEnum.Concrete
            newP.MyPile.MyPile.Angle = 90

            ' With existing piles, the last one is used through Copy with the new pile as
            ' argument. The name is set again afterwards so that the new pile keeps its own
            ' number.
            If Me.Piles.Count > 0 Then
                Me.Piles.Item(indx).Copy(newP)
                newP.MyPile.MyPile.Name = "P" & indx + 2
            Else
                ' The first pile gets one section of length 30, or 10 when GeneralInfo.UnitSystem
                ' is above 1.
                Dim MyLen As Double = 30
                If GeneralInfo.UnitSystem > 1 Then
                    MyLen = 10
                End If
                Dim LS As New Lsection(MyLen, 0)
                newP.MyPile.MyPile.Li.Add(LS)


            End If
            ' The detailed section is rebuilt from the project before the pile joins the list.
            newP.ResetDetailedSection(p3)
            Me.Piles.Add(newP)
        End Sub

        ''' <summary>
        ''' Same naming and copy rule as the overload above, but a footing with no piles takes its
        ''' first pile from DS.PileSupports item 0. That requires the design section to hold at
        ''' least one support.
        ''' </summary>
        Public Sub AddPile(ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
            Dim newP As New FootingPile
            Dim indx As Integer = Me.Piles.Count - 1

            newP.MyPile.MyPile.Name = "P" & indx + 2
            newP.MyPile.MyPile.Type = Pile.PileTypeEnum.Pile
            newP.MyPile.MyPile.GeneralType = Pile.PileGeneralTypeEnum.Concrete
            newP.MyPile.MyPile.Angle = 90

            If Me.Piles.Count > 0 Then
                Me.Piles.Item(indx).Copy(newP)
                newP.MyPile.MyPile.Name = "P" & indx + 2
            Else
                DS.PileSupports.Item(0).Copy(newP.MyPile, False, True)
                newP.MyPile.MyPile.Name = "P" & indx + 2
            End If
            newP.ResetDetailedSection(P3)
            Me.Piles.Add(newP)
        End Sub

        ''' <summary>
        ''' Places a copy of tempPile at the global point given. It stores the global X/Y (with Z
        ''' from the footing) and derives local offsets, so that a later ResetPileXYZ reproduces the
        ''' same position.
        ''' </summary>
        Public Sub AddPile(ByRef xGlob As Double, ByRef yGlob As Double, ByRef tempPile As FootingPile, ByRef P3 As Project3D_Deep)
            Dim newP As New FootingPile

            tempPile.Copy(newP)
            newP.ResetDetailedSection(P3)
            newP.MyPile.MyPile.X = xGlob
            newP.MyPile.MyPile.Y = yGlob
            newP.MyPile.MyPile.Z = z

            ' Single-element arrays are used because TransformCoordinatesXref works on coordinate
            ' arrays. The True flag and the footing's x, y and THETA convert the global point into
            ' the footing frame.
            Dim xARR(0) As Double
            Dim YARR(0) As Double
            xARR(0) = xGlob
            YARR(0) = yGlob
            Call TransformCoordinatesXref(xARR, YARR, x, y, THETA, True)
            newP.localX = xARR(0)
            newP.localY = YARR(0)

            ' The number is taken before Add, so a footing with two piles names the new one "P3".
            Dim indx As Integer = Me.Piles.Count + 1
            newP.MyPile.MyPile.Name = "P" & indx
            Me.Piles.Add(newP)
        End Sub
        ''' <summary>
        ''' Rebuilds global pile positions from the stored local offsets. Each offset is rotated by
        ''' THETA, then shifted by the footing centre. For example, THETA=0, a footing at (10,5) and
        ''' a local offset (2,-1) give (12,4). Layout routines that set only localX/localY need this
        ''' call afterwards.
        ''' </summary>
        Public Sub ResetPileXYZ(ByRef P3 As Project3D_Deep)
            If Me.Piles.Count = 0 Then Exit Sub

            For i As Integer = 0 To Me.Piles.Count - 1

                Dim THradX As Double = RAD(Me.THETA)
                ' The offsets are copied into local Double variables, so the rotation changes only
                ' these copies and never the stored local offsets.
                Dim localX As Double = Me.Piles(i).localX
                Dim localY As Double = Me.Piles(i).localY
                ' At zero angle the rotation is skipped and the offsets are used as they are.
                If Me.THETA = 0 Then

                Else
                    Rotate_Coordinates(localX, localY, 0, 0, THradX)
                End If

                Me.Piles(i).MyPile.MyPile.X = Me.x + localX
                Me.Piles(i).MyPile.MyPile.Y = Me.y + localY
                Me.Piles(i).MyPile.MyPile.Z = Me.z
                ' The plan angle combines the footing rotation with the pile's own local rotation.
                Me.Piles(i).MyPile.MyPile.AnglePlan = Me.THETA + Me.Piles(i).localROT
                Me.Piles(i).ResetDetailedSection(P3)

            Next

        End Sub
        Public Sub ResetPileDetailedSection(ByRef P3 As Project3D_Deep)
            For i As Integer = 0 To Me.Piles.Count - 1
                Me.Piles(i).ResetDetailedSection(P3)
            Next
        End Sub
        ''' <summary>
        ''' Draws every pile in side view, passing the footing THETA. With OptConsiderYlims set,
        ''' only piles whose global Y lies between y1min and y1Max (both ends included) are drawn.
        ''' </summary>
        Public Sub DrawSideViewPiles(ByRef g As System.Drawing.Graphics, ByRef MyG As GraphSetting, ByVal MyN As Integer, ByVal Xo As Double, ByVal Yo As Double, ByRef MyI As ProjectInformation, ByRef NHsections As List(Of Object), ByRef HA() As Helical_Anchor, ByVal ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef MyFont As System.Drawing.Font, ByRef ResultOpt As Integer, ByRef OptConsiderYlims As Boolean, ByRef y1min As Double, ByRef y1Max As Double, ByVal ShowPileNames As Boolean)

            If OptConsiderYlims Then
                For i As Integer = 0 To Me.Piles.Count - 1
                    If Me.Piles(i).MyPile.MyPile.Y >= y1min And Me.Piles(i).MyPile.MyPile.Y <= y1Max Then
                        Me.Piles(i).DrawSide(g, MyG, MyN, Xo, Yo, MyI, NHsections, HA, ShowTransparentB, TranLevel, MyFont, ResultOpt, Me.THETA, ShowPileNames)
                    End If
                Next
            Else
                For i As Integer = 0 To Me.Piles.Count - 1
                    Me.Piles(i).DrawSide(g, MyG, MyN, Xo, Yo, MyI, NHsections, HA, ShowTransparentB, TranLevel, MyFont, ResultOpt, Me.THETA, ShowPileNames)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Lists the active stage indices up to nStages. Stages beyond the IsActive array count as
        ''' active only when the last flag is true. For example, IsActive = {F,T,T} and nStages=4
        ''' give {1,2,3,4}.
        ''' </summary>
        Public Function ReturnListOfActiveStages(ByVal nStages As Object) As List(Of Integer)
            Dim helo As New List(Of Integer)
            Dim stN As Integer = Me.IsActive.GetUpperBound(0)
            For i As Integer = 0 To stN
                If i <= nStages Then
                    If Me.IsActive(i) Then helo.Add(i)
                End If
            Next
            If nStages > stN And Me.IsActive(stN) Then
                For i As Integer = stN + 1 To nStages
                    helo.Add(i)
                Next
            End If
            Return helo
        End Function

        ''' <summary>
        ''' Returns True when any corner of the footing plan lies inside the strip around the wall
        ''' line. The strip runs from PlusZone on one side of the line to MinusZone on the other,
        ''' with offsets taken at THETAdeg+90. Otherwise it returns True only when the wall axis
        ''' crosses the footing outline.
        ''' </summary>
        Public Function IsWithinZone(ByRef xWall As Double, ByRef yWall As Double, ByRef THETAdeg As Double, ByRef PlusZone As Double, ByRef MinusZone As Double) As Boolean
            Dim xInt1() As Double
            Dim yiNT1() As Double
            Dim p1 As Node3D = Mod_Math.OffSetNode(xWall, yWall, 0, PlusZone, THETAdeg + 90, 0)
            Dim p2 As Node3D = Mod_Math.OffSetNode(xWall, yWall, 0, -MinusZone, THETAdeg + 90, 0)
            Dim Nds As List(Of Node3D) = ReturnPlanNodeList(0)
            Dim ToRad As Double = RAD(THETAdeg)
            For i As Integer = 0 To Nds.Count - 1
                If PointIsWithinStrip(p1, p2, ToRad, Nds(i)) = True Then Return True
            Next
            Nds.Add(Nds(0))

            Dim xinterAxis(1) As Double
            Dim yInterAxis(1) As Double
            ' The wall axis is modelled as a segment reaching 1000 units each way from the wall
            ' point along THETAdeg. A footing outline lying beyond that reach along the axis is
            ' not found by this test.
            xinterAxis(0) = xWall - 1000 * Math.Cos((RAD(THETAdeg)))
            xinterAxis(1) = xWall + 1000 * Math.Cos((RAD(THETAdeg)))
            yInterAxis(0) = yWall - 1000 * Math.Sin((RAD(THETAdeg)))
            yInterAxis(1) = yWall + 1000 * Math.Sin((RAD(THETAdeg)))
            Dim VtxLst As List(Of Vertex) = ReturnPlanVertexList(0)
            ' The first vertex is appended again, as a clone, so the closing edge of the outline
            ' is also tested.
            VtxLst.Add(VtxLst(0).Clone)
            If Path_Segment_Intersect_List(VtxLst, xinterAxis(0), yInterAxis(0), xinterAxis(1), yInterAxis(1), xInt1, yiNT1) = False Then Return False
            Return True
        End Function
        ''' <summary>
        ''' Returns the four corners of a Bx by By rectangle centred at the footing, in the order
        ''' (+,-), (+,+), (-,+), (-,-), rotated by THETA about the centre. The result is a rectangle
        ''' whatever the Shape, and MyN does not change it.
        ''' </summary>
        Public Function ReturnPlanNodeList(ByRef MyN As Integer) As List(Of Node3D)
            Dim nds As New List(Of Node3D)
            nds.Add(New Node3D With {.X = Me.x + Me.Bx / 2, .Y = Me.y - Me.By / 2, .Z = Me.z})
            nds.Add(New Node3D With {.X = Me.x + Me.Bx / 2, .Y = Me.y + Me.By / 2, .Z = Me.z})
            nds.Add(New Node3D With {.X = Me.x - Me.Bx / 2, .Y = Me.y + Me.By / 2, .Z = Me.z})
            nds.Add(New Node3D With {.X = Me.x - Me.Bx / 2, .Y = Me.y - Me.By / 2, .Z = Me.z})
            Rotate_CoordinatesMult(nds, Me.x, Me.y, Mod_Math.RAD(Me.THETA))
            Return nds
        End Function
        ''' <summary>
        ''' Converts the rotated corner nodes into vertices at the footing elevation, in the same
        ''' corner order.
        ''' </summary>
        Public Function ReturnPlanVertexList(ByRef MyN As Integer) As List(Of Vertex)
            Dim nds As New List(Of Node3D)
            nds = ReturnPlanNodeList(MyN)
            Dim vt As New List(Of Vertex)
            For i As Integer = 0 To nds.Count - 1
                vt.Add(New Vertex With {.x = nds(i).X, .y = nds(i).Y, .z = Me.z})
            Next
            Return vt
        End Function
        ''' <summary>
        ''' For Shape 1, Bx is the diameter, so Bx=2 gives pi. For Shape 2 the area is half of
        ''' Bx*By. For any other shape, or for Shape 5 without a user perimeter, the function ends
        ''' without a Return and so gives 0.
        ''' </summary>
        Public Function Area() As Double
            Select Case Me.Shape
                Case 0 ' rectangle
                    Return Me.Bx * Me.By
                Case 1 ' circle
                    Return Math.PI * Me.Bx ^ 2 / 4
                Case 5
                    If Me.UserPerimeter IsNot Nothing Then
                        Return Mod_Math.Region_Area(Me.UserPerimeter.PT, True)
                    End If

                Case 2 ' triangle
                    Return Me.Bx * Me.By / 2
            End Select
        End Function


        ''' <summary>
        ''' Returns the index of the first stage flagged active, or -1 when none are.
        ''' </summary>
        Public Function GetFirstActiveStage() As Integer
            For i As Integer = 0 To Me.IsActive.GetUpperBound(0)
                If Me.IsActive(i) Then Return i
            Next
            Return -1
        End Function
        ''' <summary>
        ''' Transforms the footing centre into the frame given by xwall, yWall and THETAdeg, using
        ''' the False direction of TransformCoordinatesXref. The vertex z stays at its default.
        ''' </summary>
        Public Function GetTransformedCoordinates(ByRef xwall As Double, ByRef yWall As Double, ByRef THETAdeg As Double) As Vertex
            Dim xARR(0) As Double
            Dim YARR(0) As Double
            xARR(0) = Me.x
            YARR(0) = Me.y

            TransformCoordinatesXref(xARR, YARR, xwall, yWall, THETAdeg, False)


            Return New Vertex With {.x = xARR(0), .y = YARR(0)}
        End Function
        ''' <summary>
        ''' Replaces all piles with an nX by nY grid centred on the footing's local origin. Only
        ''' local offsets are set, so ResetPileXYZ is needed for global positions. Names follow "P"
        ''' &amp; column &amp; "-" &amp; row.
        ''' </summary>
        Public Sub GenerateRectPileCap(ByRef nX As Integer, ByRef nY As Integer, ByRef STEP_X As Double, ByRef STEP_Y As Double, ByRef PILE_L As Double, ByRef PROTOTYPE_PILE As Helical_Pile)
            Me.Piles.Clear()
            ' C0 and Y0 are the half-spans of the grid. For example, nX=3 and STEP_X=2 give C0=2
            ' and x positions 2, 0 and -2.
            Dim C0 As Double = STEP_X * (nX - 1) / 2
            Dim Y0 As Double = STEP_Y * (nY - 1) / 2
            Dim xPos As Double = C0
            Dim yPos As Double = Y0
            For i As Integer = 1 To nX
                xPos = C0 - (i - 1) * STEP_X
                For j As Integer = 1 To nY
                    yPos = Y0 - (j - 1) * STEP_Y
                    Dim strPile As New FootingPile
                    strPile.localX = xPos
                    strPile.localY = yPos
                    PROTOTYPE_PILE.Copy(strPile.MyPile.MyPile)
                    strPile.MyPile.MyPile.Name = "P" & i & "-" & j
                    Me.Piles.Add(strPile)

                Next
            Next
        End Sub
        ''' <summary>
        ''' Appends one pile per position, using only X and Y. Numbering continues after iP1, and
        ''' iP1 is advanced by reference. For example, iP1=4 with two positions gives P5 and P6 and
        ''' leaves iP1 at 6, so a following call goes on from there.
        ''' </summary>
        Public Sub AddListOfPilesAtPositions(ByRef localPOS As List(Of Node3D), ByRef PROTOTYPE_PILE As Helical_Pile, ByRef iP1 As Integer)
            Dim i As Integer = iP1
            For Each pos As Node3D In localPOS
                Dim strPile As New FootingPile
                i += 1
                strPile.localX = pos.X
                strPile.localY = pos.Y
                PROTOTYPE_PILE.Copy(strPile.MyPile.MyPile)
                strPile.MyPile.MyPile.Name = "P" & i
                Me.Piles.Add(strPile)
                iP1 += 1
            Next
        End Sub
        ''' <summary>
        ''' Places piles on a circle of radius r1 around the local centre, with one pile per angle
        ''' in AngRad (radians). For example, angle 0 and r1=1 give (cx+1, cy). A Nothing array adds
        ''' nothing, and numbering advances iP1 as in the routine above.
        ''' </summary>
        Public Sub AddListOfPilesAtAngularIntervals(ByRef localXcenter As Double, ByRef localYcenter As Double, ByRef AngRad() As Double, ByRef r1 As Double, ByRef PROTOTYPE_PILE As Helical_Pile, ByRef iP1 As Integer)
            If AngRad Is Nothing Then Exit Sub
            Dim i As Integer = iP1
            For Idx As Integer = 0 To AngRad.Count - 1
                Dim strPile As New FootingPile
                i += 1
                strPile.localX = localXcenter + r1 * Math.Cos((AngRad(Idx)))
                strPile.localY = localYcenter + r1 * Math.Sin((AngRad(Idx)))
                PROTOTYPE_PILE.Copy(strPile.MyPile.MyPile)
                strPile.MyPile.MyPile.Name = "P" & i
                Me.Piles.Add(strPile)
                iP1 += 1
            Next
        End Sub
        ''' <summary>
        ''' The spring name uses the count before adding, so three springs give the new one
        ''' "Spring4".
        ''' </summary>
        Public Sub AddSlabSpring()
            Dim sS As New slabSpring
            Dim NN As Integer = Me.RestrainSlabSprings.Count
            sS.name = "Spring" & NN + 1
            Me.RestrainSlabSprings.Add(sS)
        End Sub
        ''' <summary>
        ''' The load group name follows the same count+1 rule, for example "LG2" after one group.
        ''' </summary>
        Public Sub AddLoadGroup()
            Dim lg As New LoadGroup
            Dim NN As Integer = Me.MyLoads.Count
            lg.Name = "LG" & NN + 1
            Me.MyLoads.Add(lg)
        End Sub
        ''' <summary>
        ''' LoadingMode 0 reads Vx for the stage. Mode 1 sums FX of each basic load that is active
        ''' at the clamped stage, plus linear loads of ForceType 2. Any other mode gives 0 before
        ''' the side walls are added. IncludeSideWalls adds the X part of the total side-wall load.
        ''' </summary>
        Public Function GetLoadX(ByRef MyN As Integer, Optional ByVal IncludeSideWalls As Boolean = False) As Double 'Step has to be lesst than the LAST STAGE, please call the method GetLoadX with the option MyN.legt - 1
            Dim helo As Double
            If Me.LoadingMode = 0 Then   ' 0= COMBO 1 = CLASSIC
                helo = Me.Vx(MyN)
            ElseIf Me.LoadingMode = 1 Then
                For Each LoadGroup As LoadGroup In Me.MyLoads
                    For Each BasicLoadingX As BasicLoad In LoadGroup.MyLoads
                        ' The activity check uses a stage capped at the last stored value. For
                        ' example, VAL with 3 entries and MyN=5 checks stage 2.
                        Dim ST As Integer = Math.Min(MyN, BasicLoadingX.VAL.Count - 1)
                        If BasicLoadingX.IsActive(ST) Then
                            helo += BasicLoadingX.FX(MyN)
                        End If
                    Next
                Next
                For Each MyLinLoad As LinearLoad In Me.MyLinearLoads
                    If MyLinLoad.ForceType = 2 Then
                        helo += MyLinLoad.GetTotalLoad(MyN)
                    End If
                Next
            End If

            If IncludeSideWalls Then
                helo += Mod_DeepCalculator.DeepCalculatorSimple.GetTotalSideWallLoad(Me, MyN).X
            End If


            Return helo
        End Function
        ''' <summary>
        ''' Mode 1 adds every basic load's FY without an activity check, plus linear loads of
        ''' ForceType 1. Side walls add their Y part when requested.
        ''' </summary>
        Public Function GetLoadY(ByRef MyN As Integer, Optional ByVal IncludeSideWalls As Boolean = False) As Double
            Dim helo As Double
            If Me.LoadingMode = 0 Then
                helo = Me.Vy(MyN)
            ElseIf Me.LoadingMode = 1 Then
                For Each LoadGroup As LoadGroup In Me.MyLoads
                    For Each BasicLoadingY As BasicLoad In LoadGroup.MyLoads
                        helo += BasicLoadingY.FY(MyN)
                    Next
                Next
                For Each MyLinLoad As LinearLoad In Me.MyLinearLoads
                    If MyLinLoad.ForceType = 1 Then
                        helo += MyLinLoad.GetTotalLoad(MyN)
                    End If
                Next
            End If

            If IncludeSideWalls Then
                helo += Mod_DeepCalculator.DeepCalculatorSimple.GetTotalSideWallLoad(Me, MyN).Y
            End If
            Return helo
        End Function
        ''' <summary>
        ''' Mode 0 returns P for the stage directly. Mode 1 sums FZ at the capped stage, linear
        ''' loads of ForceType 0 and the area loads. IncludeSideWalls does not change the axial
        ''' total.
        ''' </summary>
        Public Function GetLoadAxial(ByRef MyN As Integer, Optional ByVal IncludeSideWalls As Boolean = False) As Double
            Dim helo As Double
            If Me.LoadingMode = 0 Then
                Return Me.P(MyN)
            ElseIf Me.LoadingMode = 1 Then
                For Each LoadGroup As LoadGroup In Me.MyLoads
                    For Each BasicLoadingZ As BasicLoad In LoadGroup.MyLoads
                        Dim ST As Integer = Math.Min(MyN, BasicLoadingZ.VAL.Count - 1)
                        helo += BasicLoadingZ.FZ(ST)
                    Next
                Next
                For Each MyLinLoad As LinearLoad In Me.MyLinearLoads
                    If MyLinLoad.ForceType = 0 Then
                        helo += MyLinLoad.GetTotalLoad(MyN)
                    End If
                Next
                For Each Ar As AreaLoad In Me.MyAreaLoads

                    ' Each area load adds pressure times the area it takes over this footing. For
                    ' example, q=10 over an area of 4 adds 40.
                    helo += Ar.q(MyN) * Ar.GetArea(Me)
                Next
            End If

            Return helo
        End Function
        ''' <summary>
        ''' Sets each direction to +1 or -1 from the sign of the stage load, with zero counted as
        ''' positive. In mode 1 the load groups are recalculated first, so the X and Y totals (side
        ''' walls included) reflect current data.
        ''' </summary>
        Public Sub GetPositiveLoadingDirections(ByRef iST As Integer, ByRef DS As DesignSection, ByRef POS_DIRZ As Integer, ByRef POS_DIRX As Integer, ByRef POS_DIRY As Integer)
            If Me.GetLoadAxial(iST) < 0 Then
                POS_DIRZ = -1
            End If
            If Me.LoadingMode = 1 Then
                For Each LoadGroup As LoadGroup In Me.MyLoads
                    LoadGroup.CalculateAllLoadsAllStages(DS, -1)
                Next
            End If

            Dim MxL As Double = 0
            Dim MyL As Double = 0
            ' If the X or Y total throws, it is treated as zero, so that direction becomes +1.
            Try
                MxL = Me.GetLoadX(iST, True)
            Catch ex As Exception
                MxL = 0
            End Try
            If MxL >= 0 Then
                POS_DIRX = 1
            Else
                POS_DIRX = -1
            End If
            Try
                MyL = Me.GetLoadY(iST, True)
            Catch ex As Exception
                MyL = 0
            End Try
            If MyL >= 0 Then
                POS_DIRY = 1
            Else
                POS_DIRY = -1
            End If
            ' The final axial sign is read after the recalculation and decides POS_DIRZ.
            If Me.GetLoadAxial(iST) >= 0 Then
                POS_DIRZ = 1
            Else
                POS_DIRZ = -1
            End If
        End Sub
        ''' <summary>
        ''' Recalculates every load group for all stages (stage argument -1). An exception ends the
        ''' loop without a message, so groups after the failing one are left as they were.
        ''' </summary>
        Public Sub CalculateAllLoads(ByRef ds As DesignSection)
            Try
                For Each Myload As LoadGroup In Me.MyLoads
                    Myload.CalculateAllLoadsAllStages(ds, -1)
                Next
            Catch ex As Exception
            End Try
        End Sub


    End Class


End Module

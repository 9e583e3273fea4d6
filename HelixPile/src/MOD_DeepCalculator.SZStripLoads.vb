' Works out how surcharge strips load a deep-excavation wall model at a given construction stage.
' Off-wall strips are split into 50 segments by SZ_StripLoad. DZ_StripLoad reduces each segment to
' resultants at a centroid and hands them to SZ_LineLoad, and Calculate_SZ_StripLoads_AtPoint adds
' up the factored results at one point. Surcharges applied directly on a wall skip that path:
' Calculate_WallSurcharges writes linearly varying pressures into the wall's I/J node arrays. Both
' calculations read each surcharge's WallIndex, which Surcharge_WallIndexes sets for off-wall
' strips, so it has to run before them.
Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Sums factored strip-load results at the point (x, z); y is not used. Only active, off-wall
    ''' surcharges count. If an exception occurs, the loop stops and the sum so far is returned.
    ''' </summary>
    Public Function Calculate_SZ_StripLoads_AtPoint(ByRef MyN As Integer,
                                        ByRef S As List(Of Surcharge),
                                        ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef v As Double,
                                        ByRef ST As Stage, ByRef MyW As WallInstance, ByRef DS As DesignSection, ByRef qPermCalculated As Double, ByRef IncludeFieldSurchargesB As Boolean,
                                        ByRef sc As SoilCodeCase, ByRef P3 As Project3D_Deep) As Double
        Dim mysigma As Double = 0
        Dim temp As Double, P As Dpoint
        Dim LoadFactor As Double
        Dim PresFactor As Double
        ' With no surcharges, 0 is returned and qPermCalculated is left unchanged.
        If S.Count = 0 Then Return 0
        'CALCULATE XY POINT
        P.X = x : P.Y = z

        'CALCULATE LOADS

        Try

            ' The load factor for each surcharge's type comes from the soil code case before any
            ' filter runs. PresFactor is fetched but not applied.
            For i = 0 To S.Count - 1

                'GET LOAD FACTORS
                SetSoilCaseLoadFactors(S(i).Type, sc, LoadFactor, PresFactor, False, False)

                ' Surface field surcharges are dropped only when the caller excludes them. Buried
                ' field surcharges are always kept.
                If IncludeFieldSurchargesB = False Then
                    If S(i).IsSurface And S(i).IsFieldSurcharge Then Continue For
                End If
                ' Without a right wall, every strip is measured against the ground surface of the
                ' given stage ST.
                If DS.UseRightWall = False Then
                    If S(i).IsActive(MyN) And S(i).IsOnWall = False Then
                        temp = SZ_StripLoad(S(i), MyN, P, v, S(i).IsSurface, ST, MyW, P3)
                        mysigma += temp * LoadFactor
                        ' qPermCalculated is ByRef and only ever increased here, so the caller
                        ' must zero it beforehand if it wants a per-point total.
                        If LoadType.IsPermanent(S(i).Type) Then qPermCalculated += temp * LoadFactor
                    End If
                Else
                    If S(i).IsActive(MyN) And S(i).IsOnWall = False Then
                        ' A WallIndex of 0 or -1 (both set by Surcharge_WallIndexes) falls back to
                        ' ST. A positive index uses that wall's own stage, so the ground surface
                        ' comes from that wall's side.
                        If S(i).WallIndex <= 0 Then
                            temp = SZ_StripLoad(S(i), MyN, P, v, S(i).IsSurface, ST, MyW, P3)
                        Else
                            temp = SZ_StripLoad(S(i), MyN, P, v, S(i).IsSurface, DS.Staging(S(i).WallIndex).S(MyN), MyW, P3)
                        End If

                        mysigma += temp * LoadFactor
                        If LoadType.IsPermanent(S(i).Type) Then qPermCalculated += temp * LoadFactor
                    End If
                End If

            Next i

        Catch ex As Exception

        End Try

        'OK
        Return mysigma

    End Function
    ''' <summary>
    ''' Integrates one strip as NSEG pieces with loads linearly interpolated between the end
    ''' intensities (Qx, Qz). Each piece is passed to DZ_StripLoad and the results are summed. There
    ''' are three geometries: a surface strip following the ground, a buried sloping strip, and a
    ''' vertical strip with x(0) = x(1).
    ''' </summary>
    Public Function SZ_StripLoad(ByRef MyS As Surcharge, ByVal MyN As Integer, ByVal P As Dpoint, ByVal v As Double, ByVal IsSurface As Boolean,
                                 ByRef MyST As Stage, ByRef MyW As WallInstance, ByRef P3 As Project3D_Deep) As Double
        Dim SS As Dpoint, EE As Dpoint, TT As Dpoint, BB As Dpoint
        Dim DELTAX As Double, DELTAZ As Double, ZSS As Double
        Dim s1 As Double, s2 As Double, DELTAY As Double
        Dim dy As Double = 0
        ' The segment count sets the accuracy: each strip contributes 50 resultants.
        Dim NSEG As Integer = 50
        Dim s As Double, Ykup As Double, s0 As Double
        'GEOMETRY
        DELTAX = (MyS.x(1) - MyS.x(0))
        ' DELTAZ is the elevation change along the strip at stage MyN. It sets the step for
        ' vertical strips and the slope check for buried ones.
        DELTAZ = (MyS.z(1, MyN) - MyS.z(0, MyN))

        Try

            'CALCULATIONS FOR EACH MODE
            If MyS.IsOnWall = False Then
                ' Surface strip: segment ends are placed on the ground surface Y_Surface at each
                ' x, not on the stored z values.
                If MyS.IsSurface Then
                    DELTAY = DELTAX / NSEG
                    SS.X = MyS.x(0) : SS.Y = MyS.z(0, MyN)
                    TT.X = MyS.Qx(0, MyN) : TT.Y = MyS.Qz(0, MyN)
                    ' A surface strip with zero width carries no load.
                    If DELTAX = 0 Then Return 0
                    Try
                        s1 = (MyS.Qx(1, MyN) - MyS.Qx(0, MyN)) / DELTAX
                    Catch ex As Exception
                        s1 = 0
                    End Try
                    Try
                        ZSS = (MyS.Qz(1, MyN) - MyS.Qz(0, MyN)) / DELTAX
                    Catch ex As Exception
                        ZSS = 0
                    End Try

                    ' A point lying exactly on the ground surface within the strip gets the
                    ' interpolated vertical intensity directly, with no integration. For example,
                    ' Qz 10 to 20 over x 0 to 5 gives 15 at x = 2.5.
                    If P.Y = Y_Surface(MyN, P.X, MyST, MyW, P3, False) And P.X >= SS.X _
                        And P.X <= MyS.x(1) Then
                        Return ZSS * (P.X - SS.X) + MyS.Qz(0, MyN)
                    End If


                    ' The half-step past x(1) absorbs rounding so the last segment, ending near
                    ' x(1), is still included. For example, x 0 to 5 gives DELTAY = 0.1, and s
                    ' runs 0.1, 0.2 … 5.0. A negative DELTAX steps downward the same way.
                    For s = MyS.x(0) + DELTAY To MyS.x(1) + DELTAY / 2 Step DELTAY
                        ' Both ends of the segment are re-sampled on the ground surface, so the
                        ' strip follows the ground profile.
                        SS.X = s - DELTAY : SS.Y = Y_Surface(MyN, s - DELTAY, MyST, MyW, P3, False)
                        EE.X = s : EE.Y = Y_Surface(MyN, s, MyST, MyW, P3, False)
                        ' End intensity at s, for example Qx 0 to 10 over x 0 to 5 gives s1 = 2
                        ' and BB.X = 4 at s = 2.
                        BB.X = MyS.Qx(0, MyN) + s1 * (s - MyS.x(0))
                        BB.Y = MyS.Qz(0, MyN) + ZSS * (s - MyS.x(0))
                        dy += DZ_StripLoad(TT, BB, SS, EE, P, v, IsSurface)
                        ' Each segment's far-end load becomes the next segment's near-end load,
                        ' giving a continuous trapezoidal chain.
                        TT = BB
                    Next

                Else
                    ' Buried strip with horizontal extent: segment ends lie on the straight line
                    ' between the stored end points.
                    If MyS.x(0) <> MyS.x(1) Then
                        DELTAY = DELTAX / NSEG
                        SS.X = MyS.x(0) : SS.Y = MyS.z(0, MyN)
                        TT.X = MyS.Qx(0, MyN) : TT.Y = MyS.Qz(0, MyN)
                        Try
                            s0 = (MyS.z(1, MyN) - MyS.z(0, MyN)) / DELTAX
                        Catch ex As Exception
                            s0 = 0
                        End Try
                        Try
                            s1 = (MyS.Qx(1, MyN) - MyS.Qx(0, MyN)) / DELTAX
                        Catch ex As Exception
                            s1 = 0
                        End Try
                        Try
                            ZSS = (MyS.Qz(1, MyN) - MyS.Qz(0, MyN)) / DELTAX
                        Catch ex As Exception
                            ZSS = 0
                        End Try
                        ' A point exactly on the strip line between its ends returns the
                        ' interpolated vertical intensity instead of an integrated stress.
                        If P.X >= SS.X And P.X <= MyS.x(1) _
                            AndAlso P.Y = SS.Y + DELTAZ / DELTAX * (P.X - SS.X) Then
                            Return ZSS * (P.X - SS.X) + MyS.Qz(0, MyN)
                        End If
                        For s = MyS.x(0) + DELTAY To MyS.x(1) + DELTAY / 2 Step DELTAY
                            EE.X = s

                            Ykup = Y_Surface(MyN, s, MyST, MyW, P3, False)

                            ' Elevation of the strip line at s, using slope s0 from the start
                            ' point.
                            EE.Y = MyS.z(0, MyN) + s0 * (s - MyS.x(0))
                            ' A segment end above ground carries zero load. One exactly at ground
                            ' level is treated as a surface load, and one below ground as buried.
                            ' IsSurface is ByVal, so these changes stay local.
                            If EE.Y > Ykup Then
                                BB.X = 0 : BB.Y = 0
                            ElseIf EE.Y = Ykup Then
                                BB.X = MyS.Qx(0, MyN) + s1 * (s - MyS.x(0))
                                BB.Y = MyS.Qz(0, MyN) + ZSS * (s - MyS.x(0))
                                IsSurface = True
                            Else
                                BB.X = MyS.Qx(0, MyN) + s1 * (s - MyS.x(0))
                                BB.Y = MyS.Qz(0, MyN) + ZSS * (s - MyS.x(0))
                                IsSurface = False
                            End If
                            dy += DZ_StripLoad(TT, BB, SS, EE, P, v, IsSurface)


                            SS = EE : TT = BB
                        Next
                    Else
                        ' Vertical strip: it is stepped in elevation at fixed x, with loads
                        ' interpolated per unit of elevation.
                        DELTAY = DELTAZ / NSEG
                        SS.X = MyS.x(0) : SS.Y = MyS.z(0, MyN)
                        TT.X = MyS.Qx(0, MyN) : TT.Y = MyS.Qz(0, MyN)
                        Try
                            s1 = (MyS.Qx(1, MyN) - MyS.Qx(0, MyN)) / DELTAZ
                        Catch ex As Exception
                            s1 = 0
                        End Try

                        Try
                            ZSS = (MyS.Qz(1, MyN) - MyS.Qz(0, MyN)) / DELTAZ
                        Catch ex As Exception
                            ZSS = 0
                        End Try

                        ' Same half-step tolerance as above, applied to elevation from z(0) to
                        ' z(1).
                        For s2 = MyS.z(0, MyN) + DELTAY To MyS.z(1, MyN) + DELTAY / 2 Step DELTAY
                            EE.X = SS.X : EE.Y = s2
                            Ykup = Y_Surface(MyN, EE.X, MyST, MyW, P3, False)
                            ' Only segments whose end is at or below the ground surface
                            ' contribute. SS and TT still advance for skipped segments.
                            If Not (Ykup < EE.Y) Then
                                BB.X = MyS.Qx(0, MyN) + s1 * (s2 - MyS.z(0, MyN))
                                BB.Y = MyS.Qz(0, MyN) + ZSS * (s2 - MyS.z(0, MyN))
                                dy += DZ_StripLoad(TT, BB, SS, EE, P, v, IsSurface)
                            End If
                            SS = EE : TT = BB
                        Next
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any failure makes the whole strip contribute 0, not a partial sum.
            Return 0
        End Try

        Return dy
    End Function
    ''' <summary>
    ''' Replaces one trapezoidally loaded segment P1→P2 (intensities q1 at P1, q2 at P2) with
    ''' horizontal and vertical resultants at their centroids. Their distances from P are then
    ''' passed to SZ_LineLoad.
    ''' </summary>
    Public Function DZ_StripLoad(ByVal q1 As Dpoint, ByVal q2 As Dpoint, ByVal P1 As Dpoint, ByVal P2 As Dpoint, ByVal P As Dpoint, ByVal v As Double, ByVal IsSurface As Boolean) As Double
        Dim DX As Double, DY As Double

        Dim ZCR As Double, XCR As Double
        Dim ZSR As Double, XSR As Double
        Dim dQy As Double
        Dim DX2 As Double, DY2 As Double, DL As Double

        'GEOMETRY FOR LINE
        Try

            DX = P2.X - P1.X : DY = P2.Y - P1.Y

            ' DL is the segment length along its slope, so the resultants are measured per
            ' inclined length.
            DL = (DX ^ 2 + DY ^ 2) ^ 0.5

            'GEOMETRY FOR LOAD
            XSR = (q1.X + q2.X) * DL / 2
            ' Each resultant is the trapezoid area: the average of the end intensities times the
            ' length.
            ZSR = (q1.Y + q2.Y) * DL / 2


            ' With a zero resultant there is no centroid, so the segment midpoint is used to keep
            ' the distances defined.
            If XSR = 0 Then
                XCR = (P1.X + P2.X) / 2  'GEOMETRIC
            Else
                ' Centroid of the horizontal load, projected on x: the uniform part q1 acts at
                ' half length and the triangular excess acts at two-thirds. For example, q1 = 0,
                ' q2 = 10, DL = DX = 1 gives XSR = 5 and XCR = P1.X + 0.667.
                XCR = P1.X + (q1.X / XSR) * DL * DX / 2 + (q2.X - q1.X) / XSR * DL * DX / 3  'ARIMO
            End If

            If ZSR = 0 Then
                ZCR = (P1.Y + P2.Y) / 2 'GEOMETRIC
            Else
                ' The same centroid rule applied to the vertical intensities, projected on
                ' elevation.
                ZCR = P1.Y + (q1.Y / ZSR) * DL * DY / 2 + (q2.Y - q1.Y) / ZSR * DL * DY / 3  'ARIMO
            End If

            'FIND ELEVATION DIFFERENCE
            DY2 = Math.Abs(ZCR - P.Y)

            'FIND X DIFFERENCE
            DX2 = Math.Abs(P.X - XCR)

            ' Only absolute offsets are passed, so SZ_LineLoad does not see which side of the
            ' resultant P lies on.
            dQy = SZ_LineLoad(XSR, ZSR, v, DY2, DX2, IsSurface)

        Catch ex As Exception
            Return 0
        End Try
        Return dQy
    End Function
    ''' <summary>
    ''' For surcharges applied directly on wall Windex, spreads factored horizontal pressure
    ''' linearly over the wall result nodes between the strip's two elevations. It also appends
    ''' load-factor text to EchoString and optionally logs to XML and scratch.
    ''' </summary>
    Public Sub Calculate_WallSurcharges(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MySt As Stage, ByVal Windex As Integer, ByRef DS As DesignSection,
                                        ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer,
                                        ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MyScratch As ScratchWriter)

        Dim i1 As Integer, ix1 As Integer, ix2 As Integer, qx1 As Integer, qx2 As Integer
        Dim J As Integer
        Dim LoadFactorA As Double, TempString As String, sxx As String = ""
        If DS.Surcharges.Count = 0 Then Exit Sub
        'LOOP THROUGH EACH LOAD
        LoadFactorA = 1
        TempString = vbTab & vbTab
        For J = 0 To DS.Surcharges.Count - 1
            LoadFactorA = 1
            ' The three filters keep only on-wall surcharges that are active at stage MyN and
            ' belong to this wall.
            If DS.Surcharges(J).IsOnWall = False Then Continue For
            If DS.Surcharges(J).IsActive(MyN) = False Then Continue For
            If DS.Surcharges(J).WallIndex <> Windex Then Continue For

            If OptRecordXML Then
                MyXML.Add_SimpleText(" ")
                MyXML.Add_SimpleText("Examine  surcharge " & J & ": " & DS.Surcharges(J).Name & " applied directly on wall" & DS.Staging(Windex).MyWall.Name)
                MyXML.Add_SimpleEqual("X", "1", Math.Round(DS.Surcharges(J).x(0), 3), DS.ProjectInfo.UnitL)
                MyXML.Add_SimpleEqual("X", "2", Math.Round(DS.Surcharges(J).x(1), 3), DS.ProjectInfo.UnitL)
                MyXML.Add_SimpleEqual("El.", "1", Math.Round(DS.Surcharges(J).z(0, MyN), 3), DS.ProjectInfo.UnitL)
                MyXML.Add_SimpleEqual("El.", "2", Math.Round(DS.Surcharges(J).z(1, MyN), 3), DS.ProjectInfo.UnitL)
                MyXML.Add_SimpleEqual("q", "x.1", Math.Round(DS.Surcharges(J).Qx(0, MyN), 3), DS.ProjectInfo.UnitS & " (unfactored horizontal surcharge on 1st point)")
                MyXML.Add_SimpleEqual("q", "x.2", Math.Round(DS.Surcharges(J).Qx(1, MyN), 3), DS.ProjectInfo.UnitS & " (unfactored horizontal surcharge on 2nd point)")

            End If


            'DISTRIBUTE SURCHARGES OND DEEP ALGORITHM SURFACE
            sxx = ""
            ' The load factor and its explanation text (sxx) come from the soil-code routine, and
            ' that text is appended to EchoString.
            LoadFactorA = LoadFactor_StripSurcharge(MyN, DS.Surcharges(J), J, DS, MySt, TempUserCode, SoilCase1, sxx,
                                               DR_Side, UseStandardFactorB, StandardFactor, TempString, OptRecordXML, MyXML)

            EchoString = EchoString & sxx


            ' Node indices at the strip's end elevations. A value of -1 means the elevation was
            ' not found.
            ix1 = Find_iAtEL(MyW, DS.Surcharges(J).z(0, MyN))
            ix2 = Find_iAtEL(MyW, DS.Surcharges(J).z(1, MyN))
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(TempString & sxx)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(TempString & "Load Factor: LF= " & LoadFactorA)
            If LoadFactorA <> 1 Then
                MyXML.Add_SimpleEqual("q", "u.x.1", Math.Round(DS.Surcharges(J).Qx(0, MyN) * LoadFactorA, 3), DS.ProjectInfo.UnitS & " (factored horizontal surcharge on 1st point)")
                MyXML.Add_SimpleEqual("q", "u.x.2", Math.Round(DS.Surcharges(J).Qx(1, MyN) * LoadFactorA, 3), DS.ProjectInfo.UnitS & " (factored horizontal surcharge on 2nd point)")
            End If
            ' Unlocated strips are still logged but add no pressure.
            If ix1 = -1 Or ix2 = -1 Then Continue For

            'DEFINE SURCHARGE LOADING STRIP
            If DS.Surcharges(J).z(0, MyN) >= DS.Surcharges(J).z(1, MyN) Then
                qx1 = 0 : qx2 = 1
            Else
                qx1 = 1 : qx2 = 0
            End If

            ' A strip between two elevations that map to the same node is widened to one node
            ' interval, so the slope below has a nonzero span.
            If ix1 = ix2 Then ix2 += 1
            ' The indices are ordered so the loop runs upward in index.
            If ix1 > ix2 Then i1 = ix1 : ix1 = ix2 : ix2 = i1
            Dim PressureSlopeQ As Double

            ' Pressure change per unit elevation. For example, Qx 10 and 20 on nodes 3..5 with EL
            ' 8, 7, 6 gives (20 − 10) / (8 − 6) = 5, so node 4 gets 15 before factoring.
            PressureSlopeQ = (DS.Surcharges(J).Qx(qx2, MyN) - DS.Surcharges(J).Qx(qx1, MyN)) / (MyW.RES.EL(ix1) - MyW.RES.EL(ix2))

            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(TempString & "Pressure slope for load " & J & ": Mq" & J & "= " & PressureSlopeQ & vbNewLine)


            For i1 = ix1 To ix2

                MyW.QpresI(i1, MyN) += LoadFactorA * (DS.Surcharges(J).Qx(qx1, MyN) + PressureSlopeQ * (MyW.RES.EL(ix1) - MyW.RES.EL(i1)))
                MyW.QpresJ(i1, MyN) += LoadFactorA * (DS.Surcharges(J).Qx(qx1, MyN) + PressureSlopeQ * (MyW.RES.EL(ix1) - MyW.RES.EL(i1)))
            Next
            MyW.QpresI(ix1, MyN) -= DS.Surcharges(J).Qx(qx1, MyN) * LoadFactorA
            MyW.QpresJ(ix2, MyN) -= DS.Surcharges(J).Qx(qx2, MyN) * LoadFactorA
        Next

    End Sub
    ''' <summary>
    ''' Sets each surcharge's WallIndexList, and with one or no walls its WallIndex, from the walls
    ''' found at its x ends. UseRwall is not read.
    ''' </summary>
    Public Sub Surcharge_WallIndexes(ByRef S As List(Of Surcharge), ByRef DS As DesignSection, UseRwall As Boolean)
        Dim i As Integer
        Dim NofWalls As Integer
        If S.Count = 0 Then Exit Sub
        NofWalls = DS.GetNumberOfWalls
        Try
            ' With no walls, every surcharge, on-wall ones included, gets WallIndex 0 and list
            ' [0].
            If NofWalls = 0 Then
                For i = 0 To S.Count - 1
                    S(i).WallIndex = 0
                    S(i).WallIndexList = New List(Of Integer)
                    S(i).WallIndexList.Add(0)
                Next
            ElseIf NofWalls > 0 Then
                For i = 0 To S.Count - 1
                    ' On-wall surcharges keep their existing indices.
                    If S(i).IsOnWall Then Continue For
                    S(i).WallIndexList = New List(Of Integer)
                    Dim tl1 As List(Of Integer)
                    tl1 = DS.ListOfWallsAtX(S(i).x(0), 0)
                    Dim tl2 As List(Of Integer)
                    tl2 = DS.ListOfWallsAtX(S(i).x(1), 0)
                    Dim tlB As Boolean = True
                    ' Both ends must report the same non-empty wall list in the same order.
                    ' Otherwise the strip keeps an empty list and its previous WallIndex.
                    If tl1.Count = tl2.Count And tl1.Count > 0 Then
                        For az = 0 To tl1.Count - 1
                            If tl1(az) <> tl2(az) Then tlB = False
                        Next
                    Else
                        tlB = False
                    End If
                    If tlB = False Then Continue For
                    S(i).WallIndexList.AddRange(tl1)
                    ' With exactly one wall, a two-entry list gives WallIndex -1, which the point
                    ' calculation treats like 0. Otherwise the single entry is used. With more
                    ' walls WallIndex is not set here.
                    If DS.GetNumberOfWalls = 1 Then
                        If S(i).WallIndexList.Count = 2 Then S(i).WallIndex = -1 Else S(i).WallIndex = S(i).WallIndexList(0)
                    End If
                Next
            End If
        Catch ex As Exception

        End Try

    End Sub

End Module

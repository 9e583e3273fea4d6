''' <summary>
''' Draws result diagrams for the side walls of a footing at stage index MyN, including pressures,
''' vertical stresses, internal forces, deflections, capacities and ratio checks. Draw_MyResults
''' takes, for each side wall that crosses the mid elevation of a requested range, the result row
''' nearest that elevation. It passes that list to Draw_MyResultsBase and then overlays wave uplift
''' loads as blue surcharge blocks. Draw_MyResultsBase runs Draw_MyXaxis once per wall to build
''' per-wall GraphSetting arrays and the shared axis-code list, then calls one drawer per selected
''' result. Axis layout must run before the drawers, and some drawers change shared
''' DrawResultsSettings entries and restore them afterwards.
''' </summary>
Module MOD_DrawWallResults
    ''' <summary>
    ''' Every member is Shared, so the class holds no instance state. Each call gets its data from
    ''' its parameters plus display switches read from outside the class, such as Show_MinMax,
    ''' Show_Envelopes and the DrawResultsSettings array indexed by result number.
    ''' </summary>
    Public Class DrawWallResults
        ''' <summary>
        ''' These constants are indices into the Boolean result-selection arrays and into
        ''' DrawResultsSettings. The indices that have no constant here (5, 8 to 10, 28 to 36, 39,
        ''' 50) appear as literal numbers below. For example, 8, 9 and 10 are turned into axis codes
        ''' 1, 2 and 3 for the moment, shear and deflection axes.
        ''' </summary>
        Public Const ResultsLateralStresses As Integer = 0
        Public Const ResultsVerticalTotal As Integer = 1
        Public Const ResultsVerticalEffective As Integer = 2
        Public Const ResultsNetLineLoad As Integer = 3
        Public Const ResultsNetWaterPressure As Integer = 4
        Public Const ResultsWaterPressure As Integer = 6
        Public Const ResultsSurchargeStresses As Integer = 7
        Public Const ResultsSeismicPressures As Integer = 23
        Public Const ResultsLateralStressesTotal As Integer = 40
        Public Const ResultsWavePressures As Integer = 51
        Public Const ResultsFloodPressures As Integer = 52

        'Draw da parete laterale + stati di coazione laterali
        Public Shared Sub Draw_MyResults(ByVal MyN As Integer, ByRef g As Graphics, ByVal MyXo As Double, ByVal MyYo As Double, ByRef MyWidth As Integer,
                                                     ByRef DS As DesignSection, ByRef DrawLegendHereB As Boolean, ByRef MyFontTitle As Font, ByRef MyFont As Font,
                                                     ByRef MyDrawMyResultsBase() As Boolean,
                                                     ByRef BoringTableWidth As Integer, ByRef yMIN3D As Double, ByRef yMAX3D As Double,
                                                     ByRef F As Footing, ByRef MyG As GraphSetting, Optional ByVal ForcedGraphWidth As Integer = -1)

            ' Collects one WallResults row per qualifying side wall, in F.SideWalls order. The
            ' position in this list later becomes the wall index Windex used by Draw_MyXaxis, so
            ' wall 0 takes the left stacking type and the others the right one.
            Dim Wres As List(Of WallResults)
            Dim yC As Double
            Dim MyPriorities As List(Of Integer)

            ' Nothing is drawn unless stage MyN is active for F and side walls are enabled. When
            ' either test fails the method returns without touching the Graphics object.
            If (F.IsActive(MyN)) Then
                If (F.UseSideWalls) Then
                    ' Filled through the ByRef parameter of Draw_MyResultsBase with the horizontal
                    ' scale of the last lateral-stress or wave diagram drawn. It is then reused to
                    ' size the wave uplift surcharge blocks, so those blocks match the pressure
                    ' diagrams.
                    Dim scalePressureResults As Double


                    Wres = New List(Of WallResults)

                    'Trova i risultati della parete alle quote richieste,  lo fa su tutte le pareti che intersecano la quota richiesta, TUTTE, non solo sulla mayor !!!!!!!!
                    yC = (yMIN3D + yMAX3D) / 2

                    ' Used only as a gate. If none of these five pressure results is selected, the
                    ' side-wall drawing is skipped entirely; the order of the entries is not read
                    ' afterwards.
                    MyPriorities = New List(Of Integer)
                    If MyDrawMyResultsBase(ResultsLateralStresses) Then MyPriorities.Add(ResultsLateralStresses)
                    If MyDrawMyResultsBase(ResultsSurchargeStresses) Then MyPriorities.Add(ResultsSurchargeStresses)
                    If MyDrawMyResultsBase(ResultsWavePressures) Then MyPriorities.Add(ResultsWavePressures)
                    If MyDrawMyResultsBase(ResultsFloodPressures) Then MyPriorities.Add(ResultsFloodPressures)
                    If MyDrawMyResultsBase(ResultsSeismicPressures) Then MyPriorities.Add(ResultsSeismicPressures)

                    ' With at least one flag set, the rest of the method runs against a filtered
                    ' copy of the selection array instead of the caller's array.
                    If (MyPriorities.Count <> 0) Then
                        Dim MyDrawMyResults() As Boolean
                        ' The copy has the same bounds as the base array, but only the five
                        ' pressure flags are copied into it and the other entries stay False. As a
                        ' result, moment, shear, deflection and ratio diagrams are not requested
                        ' from this path, even if they are set in MyDrawMyResultsBase.
                        ReDim MyDrawMyResults(MyDrawMyResultsBase.GetUpperBound(0))
                        MyDrawMyResults(ResultsLateralStresses) = MyDrawMyResultsBase(ResultsLateralStresses)
                        MyDrawMyResults(ResultsSurchargeStresses) = MyDrawMyResultsBase(ResultsSurchargeStresses)
                        MyDrawMyResults(ResultsWavePressures) = MyDrawMyResultsBase(ResultsWavePressures)
                        MyDrawMyResults(ResultsFloodPressures) = MyDrawMyResultsBase(ResultsFloodPressures)
                        MyDrawMyResults(ResultsSeismicPressures) = MyDrawMyResultsBase(ResultsSeismicPressures)


                        ' Scans every side wall of F and keeps those that span the centre
                        ' elevation yC. With yMIN3D = 2 and yMAX3D = 8, for example, yC = 5.
                        For Each SideWall In F.SideWalls
                            ' Walls whose two nodes share the same Y are skipped before the span
                            ' test, so a wall lying at yC exactly is not picked up.
                            If (SideWall.N1.Y <> SideWall.N2.Y) Then
                                ' The test is inclusive at both ends and does not depend on node
                                ' order. A wall from Y = 0 to Y = 5 qualifies for yC = 5, and so
                                ' does one from Y = 5 to Y = 0.
                                If (yC >= Math.Min(SideWall.N1.Y, SideWall.N2.Y) And yC <= Math.Max(SideWall.N1.Y, SideWall.N2.Y)) Then

                                    ' This is a nearest-row search over SideWall.RES. najd starts
                                    ' at -1 and mind at 10000, so rows farther than 10000 from yC,
                                    ' or an empty RES, leave najd at -1. For rows at y = 0, 1 and
                                    ' 2 with yC = 1.4, the distances are 1.4, 0.4 and 0.6, so najd
                                    ' ends at 1.
                                    Dim najd As Integer = -1
                                    Dim mind As Double = 10000
                                    For i = 0 To SideWall.RES.Count - 1
                                        Dim d As Double = Math.Abs(SideWall.RES(i).RES.y - yC)
                                        If (d < mind) Then
                                            najd = i
                                            ' An exact hit cannot be beaten, so the loop stops
                                            ' early. mind is left unchanged, which is harmless
                                            ' because it is not read again.
                                            If (d = 0) Then Exit For
                                            mind = d
                                        End If
                                    Next

                                    ' A wall is added only when the search found a row, so Wres
                                    ' holds no placeholder entries.
                                    If (najd >= 0) Then Wres.Add(SideWall.RES(najd))

                                End If
                            End If
                        Next

                        ' When no wall crosses yC, nothing is drawn and scalePressureResults keeps
                        ' whatever value it already had.
                        If (Wres.Count <> 0) Then


                            ' Sends the filtered flags to Draw_MyResultsBase. That call lays out
                            ' the axes, draws the selected pressure diagrams and writes
                            ' scalePressureResults back by reference.
                            Draw_MyResultsBase(MyN, g, MyXo, MyYo, MyWidth, DS, DrawLegendHereB, MyFontTitle, MyFont, MyDrawMyResults, BoringTableWidth, Wres, scalePressureResults)

                            ' The wave uplift overlay is tied to the same wave flag, so uplift
                            ' blocks appear only together with the wave pressure diagram.
                            If (MyDrawMyResults(ResultsWavePressures)) Then

                                ' Records the x1 positions already drawn, so two uplift entries
                                ' that start at the same x produce a single block.
                                Dim lista As New List(Of Double)
                                For Each IlPrimo In F.RES.WaveUpliftRunTime


                                    ' Keeps uplift entries whose y1 lies within the requested
                                    ' elevation range, inclusive at both ends.
                                    If IlPrimo.y1 <= yMAX3D And IlPrimo.y1 >= yMIN3D Then
                                        ' An entry is drawn when either end load for stage MyN is
                                        ' non-zero and its x1 has not been drawn yet. An entry
                                        ' with both q1 and q2 equal to zero is skipped.
                                        If ((Not IlPrimo.Load(MyN).q1 = 0.0# Or Not IlPrimo.Load(MyN).q2 = 0.0#) AndAlso Not lista.Contains(IlPrimo.x1)) Then
                                            ' Builds a temporary Surcharge used only for drawing.
                                            ' It spans x1 to x2 at the footing elevation F.z, with
                                            ' a single load stage at index 0.
                                            Dim myHost As New Surcharge
                                            myHost.IsActive(MyN)

                                            myHost.X1 = IlPrimo.x1
                                            myHost.X2 = IlPrimo.x2
                                            ' Both ends of the block sit at F.z, so the uplift is
                                            ' drawn as a horizontal band at footing level.
                                            myHost.Z1 = F.z
                                            myHost.Z2 = F.z
                                            myHost.RedimPreserveStages(0)
                                            myHost.Q(0).IsActive = True

                                            ' Protects the divisions below from a zero divisor. A
                                            ' spacing of 0 is treated as 1.0, so the raw loads are
                                            ' drawn unchanged.
                                            If (IlPrimo.Spacing = 0) Then IlPrimo.Spacing = 1.0#

                                            ' Loads are drawn per unit spacing. For example, q1 =
                                            ' 10 and Spacing = 2 give qZ1 = 5.
                                            myHost.Q(0).qZ1 = IlPrimo.Load(MyN).q1 / IlPrimo.Spacing
                                            myHost.Q(0).qZ2 = IlPrimo.Load(MyN).q2 / IlPrimo.Spacing
                                            myHost.Q(0).Z1 = F.z
                                            myHost.Q(0).Z2 = F.z

                                            ' Drawn in blue with scalePressureResults, so the
                                            ' block uses the same horizontal scale as the last
                                            ' pressure diagram drawn by Draw_MyResultsBase.
                                            DrawSurcharge(g, myHost, 0, MyXo, MyYo, MyG, DS.ProjectInfo, scalePressureResults, False, ShowTransparentLevel, MyFontSmall, Color.Blue)
                                            ' Registers this start position after drawing, so a
                                            ' later entry at the same x1 fails the Contains test
                                            ' above.
                                            lista.Add(IlPrimo.x1)

                                        End If
                                    End If

                                Next




                            End If


                        End If
                    End If

                End If
            End If
        End Sub

        ''' <summary>
        ''' Lays out axes for every wall in Wres and draws each selected result on them.
        ''' MyDrawMyResults is read by index, and Draw_MyXaxis may change entries 30 to 32 in place.
        ''' scalePressureResults is returned by reference for callers that overlay further pressure
        ''' graphics.
        ''' </summary>
        Public Shared Sub Draw_MyResultsBase(ByVal MyN As Integer, ByRef g As Graphics, ByVal MyXo As Double, ByVal MyYo As Double, ByRef MyWidth As Integer,
                                                     ByRef DS As DesignSection, ByRef DrawLegendHereB As Boolean, ByRef MyFontTitle As Font, ByRef MyFont As Font,
                                                     ByRef MyDrawMyResults() As Boolean,
                                                     ByRef BoringTableWidth As Integer, ByRef Wres As List(Of WallResults), ByRef scalePressureResults As Double)

            ' One GraphSettingArrays per wall. Its MyGR array is sized and filled by Draw_MyXaxis,
            ' one GraphSetting per axis slot, and the drawers below pick their slot by axis code.
            Dim WallGraphArraySettings As New List(Of GraphSettingArrays)
            Dim i, j As Integer
            ' n is the last wall index. Draw_MyResults calls this method only with a non-empty
            ' list, so n is at least 0 on that path.
            Dim n As Integer = Wres.Count - 1
            Dim AxType(n) As Integer
            Dim Xref As Double = 0
            ' Receives the axis-code list through Draw_MyXaxis's ByRef AxType parameter, so after
            ' the layout loop it holds the codes written by the last call. The codes are 0
            ' pressures, 1 moment, 2 shear, 3 deflection, 4 axial, 5 hydraulic gradient, 6 ratio
            ' and 7 Su.
            Dim AxTypes() As Integer
            Dim DrawAxis As Boolean, ST As Boolean, LastDrawsSurchargePressures As Boolean

            For i = 0 To n
                WallGraphArraySettings.Add(New GraphSettingArrays)
                ' Every wall first gets the right-hand stacking type; wall 0 is switched to the
                ' left-hand type just after the loop.
                AxType(i) = DS.StackDiagramsTypeR
            Next
            ' Wall 0 uses DS.StackDiagramsTypeL. With two walls, the first one's axes can sit on
            ' the left and the second one's on the right.
            AxType(0) = DS.StackDiagramsTypeL

            ' ST is the min/max label switch passed to the shear envelope drawers. It stays True
            ' unless springs are used, in which case the shear and axial branches replace it with
            ' Show_MinMax.
            ST = True

            'Draw dei Diagrammi delle singole pareti

            If Not (DS.Stages(MyN).IsCalculated = False Or DS.IsCalculated = False) Then


                ' Failures during axis layout or scale unification are caught here so that the
                ' diagram branches below still run on whatever settings were built.
                Try

                    DrawAxis = False
                    ' With more than one wall, DrawAxis makes each Draw_MyXaxis call scan every
                    ' wall (its CheckALL argument), so the axis ranges cover the values of all
                    ' walls.
                    If n > 0 Then
                        DrawAxis = True
                    End If

                    ' One layout call per wall. Each call writes that wall's MyGR settings and
                    ' returns the axis codes through AxTypes. The call must run before any drawer,
                    ' because the drawers read ScaleX from these settings.
                    For i = 0 To n
                        Draw_MyXaxis(g, MyN, WallGraphArraySettings(i).MyGR, DS.GlobalXY, AxTypes, MyXo, MyYo, DrawAxis, i, DS.MyInfo, AxType(i), MyFontTitle, MyFont, DS, MyDrawMyResults, BoringTableWidth, Wres)
                    Next



                    If LastDrawsSurchargePressures = False Then

                        Try
                            ' Copies wall 0's horizontal scale into the other walls slot by slot,
                            ' so equal values give bars of equal length on every wall. For
                            ' example, a slot ScaleX of 3.2 on wall 0 and 2.5 on wall 1 makes wall
                            ' 1 use 3.2.
                            If (n > 0) Then
                                For i = 1 To n
                                    ' The loop bound comes from wall 0. If another wall has fewer
                                    ' slots, the indexing throws, the inner Catch stops the
                                    ' copying, and the slots already copied stay unified.
                                    Dim j1 As Integer = WallGraphArraySettings(0).MyGR.GetUpperBound(0)
                                    j = 0
                                    While j <= j1
                                        ' The comparison only skips an assignment when the values
                                        ' are already equal; the result is the same as copying
                                        ' unconditionally.
                                        If WallGraphArraySettings(i).MyGR(j).ScaleX <> WallGraphArraySettings(0).MyGR(j).ScaleX Then WallGraphArraySettings(i).MyGR(j).ScaleX = WallGraphArraySettings(0).MyGR(j).ScaleX
                                        j += 1
                                    End While
                                Next
                            End If
                        Catch exc As Exception

                        End Try
                    End If

                Catch ee As Exception
                End Try

                Dim scaling As Double

                ' Index 0 is ResultsLateralStresses. Each branch below first sets slot 0's
                ' vertical scale to the global scale, so the pressure diagrams line up with the
                ' section drawing.
                Dim Nmm As Boolean = MyDrawMyResults(0)
                If Nmm = True Then

                    For i = 0 To n
                        WallGraphArraySettings(i).MyGR(0).ScaleY = DS.GlobalXY.ScaleY
                        ' The drawer receives slot 0's ScaleX multiplied by the value
                        ' DrawScaleSimple returns for this wall.
                        scaling = Wres(i).DrawScaleSimple(Xref)

                        ' Stores the unmultiplied slot-0 scale for the caller's wave surcharge
                        ' overlay. With several walls, the last wall's value remains.
                        scalePressureResults = WallGraphArraySettings(i).MyGR(0).ScaleX
                        Draw_LateralStresses(g, MyN, Wres(i), DS.GlobalXY, WallGraphArraySettings(i).MyGR(0).ScaleX * scaling, MyXo, MyYo, WallGraphArraySettings(i).MyGR(0), MyFont, DS.Stages(MyN), DS.ProjectInfo)
                    Next
                End If

                ' The total lateral stress diagram uses slot 0's scale directly, with no
                ' DrawScaleSimple factor.
                Nmm = MyDrawMyResults(ResultsLateralStressesTotal)
                If Nmm = True Then

                    For i = 0 To n
                        WallGraphArraySettings(i).MyGR(0).ScaleY = DS.GlobalXY.ScaleY
                        Draw_LateralStressesTotal(g, MyN, Wres(i), DS.GlobalXY, WallGraphArraySettings(i).MyGR(0).ScaleX, MyXo, MyYo, WallGraphArraySettings(i).MyGR(0), MyFont, DS.Stages(MyN), DS.ProjectInfo)
                    Next
                End If

                ' Indices 1, 2, 3, 4 and 6 match the ResultsVerticalTotal,
                ' ResultsVerticalEffective, ResultsNetLineLoad, ResultsNetWaterPressure and
                ' ResultsWaterPressure constants. All of these results share the pressure axis in
                ' slot 0.
                Nmm = MyDrawMyResults(1)
                If Nmm = True Then

                    For i = 0 To n
                        WallGraphArraySettings(i).MyGR(0).ScaleY = DS.GlobalXY.ScaleY
                        Draw_TotalVerticalStresses(g, MyN, Wres(i), DS.GlobalXY, WallGraphArraySettings(i).MyGR(0).ScaleX, MyXo, MyYo, WallGraphArraySettings(i).MyGR(0), MyFont, DS.ProjectInfo)
                    Next
                End If

                Nmm = MyDrawMyResults(2)
                If Nmm = True Then

                    For i = 0 To n
                        WallGraphArraySettings(i).MyGR(0).ScaleY = DS.GlobalXY.ScaleY
                        Draw_EffectiveVerticalStresses(g, MyN, Wres(i), DS.GlobalXY, WallGraphArraySettings(i).MyGR(0).ScaleX, MyXo, MyYo, WallGraphArraySettings(i).MyGR(0), MyFont, DS.ProjectInfo)
                    Next
                End If
                ' Net line load draws without resetting ScaleY first, so it uses the value left in
                ' slot 0 by the layout or by an earlier branch.
                Nmm = MyDrawMyResults(3)
                If Nmm = True Then

                    For i = 0 To n
                        ' A failure for one wall is swallowed so the remaining walls still get
                        ' their net line load diagram.
                        Try
                            Draw_NetLineLoadonWall(g, MyN, Wres(i), DS.GlobalXY, WallGraphArraySettings(i).MyGR(0).ScaleX, MyXo, MyYo, WallGraphArraySettings(i).MyGR(0), MyFont, DS.ProjectInfo)
                        Catch exc As Exception

                        End Try
                    Next
                End If

                Nmm = MyDrawMyResults(4)
                If Nmm = True Then

                    ' Like the net line load branch, this branch does not reset ScaleY before
                    ' drawing.
                    For i = 0 To n
                        Draw_NetWaterStresses(g, MyN, Wres(i), DS.GlobalXY, WallGraphArraySettings(i).MyGR(0).ScaleX, MyXo, MyYo, WallGraphArraySettings(i).MyGR(0), MyFont, DS.ProjectInfo)
                    Next
                End If

                Nmm = MyDrawMyResults(6)
                If Nmm = True Then

                    For i = 0 To n
                        WallGraphArraySettings(i).MyGR(0).ScaleY = DS.GlobalXY.ScaleY
                        Draw_WaterStresses(g, MyN, Wres(i), DS.GlobalXY, WallGraphArraySettings(i).MyGR(0).ScaleX, MyXo, MyYo, WallGraphArraySettings(i).MyGR(0), MyFont, DS.ProjectInfo)
                    Next
                End If


                Nmm = MyDrawMyResults(ResultsWavePressures)
                If Nmm = True Then
                    For i = 0 To n
                        ' A wall's wave diagram is drawn only when the stage has a wave design
                        ' method above 0.
                        If DS.Stages(MyN).WaveSettings.DesignMethod > 0 Then


                            WallGraphArraySettings(i).MyGR(0).ScaleY = DS.GlobalXY.ScaleY
                            Dim scaling1 As Double = Wres(i).DrawScaleSimple(Xref)

                            ' Overwrites the returned scale, so when both lateral and wave
                            ' pressures are drawn, the wave branch's value for the last wall is
                            ' what the caller receives.
                            scalePressureResults = WallGraphArraySettings(i).MyGR(0).ScaleX
                            Draw_WavePressures(g, MyN, Wres(i), DS.GlobalXY, WallGraphArraySettings(i).MyGR(0).ScaleX * scaling1, MyXo, MyYo, WallGraphArraySettings(i).MyGR(0), MyFont, DS.ProjectInfo)


                        End If
                    Next
                End If

                Nmm = MyDrawMyResults(ResultsFloodPressures)
                If Nmm = True Then
                    For i = 0 To n
                        ' Flood pressures are drawn only when the stage's flood calculation mode
                        ' is above 0. They use the same DrawScaleSimple factor as the lateral and
                        ' wave diagrams, but do not update scalePressureResults.
                        If DS.Stages(MyN).FloodSettings.CalculationMode > 0 Then


                            WallGraphArraySettings(i).MyGR(0).ScaleY = DS.GlobalXY.ScaleY
                            Dim scaling1 As Double = Wres(i).DrawScaleSimple(Xref)

                            Draw_FlowPressures(g, MyN, Wres(i), DS.GlobalXY, WallGraphArraySettings(i).MyGR(0).ScaleX * scaling1, MyXo, MyYo, WallGraphArraySettings(i).MyGR(0), MyFont, DS.ProjectInfo)


                        End If
                    Next
                End If

                ' Index 7 is ResultsSurchargeStresses; index 23 below is ResultsSeismicPressures.
                Nmm = MyDrawMyResults(7)
                If Nmm = True Then

                    For i = 0 To n
                        WallGraphArraySettings(i).MyGR(0).ScaleY = DS.GlobalXY.ScaleY
                        Draw_SurchargeStresses(g, MyN, Wres(i), DS.GlobalXY, WallGraphArraySettings(i).MyGR(0).ScaleX, MyXo, MyYo, WallGraphArraySettings(i).MyGR(0), MyFont, DS.ProjectInfo)
                    Next
                End If

                ' The seismic pressures share slot 0 with the other pressure results and use its
                ' ScaleX without an extra factor.
                Nmm = MyDrawMyResults(ResultsSeismicPressures)
                If Nmm = True Then

                    For i = 0 To n
                        WallGraphArraySettings(i).MyGR(0).ScaleY = DS.GlobalXY.ScaleY
                        Draw_SeismicStresses(g, MyN, Wres(i), DS.GlobalXY, WallGraphArraySettings(i).MyGR(0).ScaleX, MyXo, MyYo, WallGraphArraySettings(i).MyGR(0), MyFont, DS.ProjectInfo)
                    Next
                End If


                '' '' ''INIZIO DI TUTTE LE SOLLECITAZIONI STANDARD

                ''Momento
                Nmm = MyDrawMyResults(8)
                If Nmm = True Then

                    'Cerca l'asse su cui disegnare il momento
                    Dim kXAX As Integer
                    ' Finds the slot whose axis code is 1. Draw_MyXaxis adds code 1 whenever index
                    ' 8 is set, so the slot exists when the flag was set during layout. If no slot
                    ' matches, the loop leaves kXAX one past the last index.
                    For kXAX = 0 To AxTypes.GetUpperBound(0)
                        If (AxTypes(kXAX) = 1) Then Exit For
                    Next

                    Dim ij As Integer
                    For ij = 0 To n

                        ' Wall 0 keeps auto-scaling on while the other walls have it turned off.
                        ' This ties the moment axis scale to the first wall, in line with the
                        ' scale unification above.
                        WallGraphArraySettings(ij).MyGR(kXAX).UseAutoScale = True

                        WallGraphArraySettings(ij).MyGR(kXAX).ScaleY = DS.GlobalXY.ScaleY
                        If (ij > 0) Then WallGraphArraySettings(ij).MyGR(kXAX).UseAutoScale = False

                        ' Drawing order is global envelope, then stage envelope, then the
                        ' current-stage diagram last, so the stage curve ends up on top of the
                        ' shaded envelopes.
                        If (Show_GlobalEnvelopes) Then Draw_MomentEnvelopeGlobal(g, MyN, Wres(ij), DS.GlobalXY, WallGraphArraySettings(ij).MyGR(kXAX).ScaleX, MyXo, MyYo, True, WallGraphArraySettings(ij).MyGR(kXAX), MyFont, DS.ProjectInfo)
                        If (Show_Envelopes) Then Draw_MomentEnvelope(g, MyN, Wres(ij), DS.GlobalXY, WallGraphArraySettings(ij).MyGR(kXAX).ScaleX, MyXo, MyYo, True, WallGraphArraySettings(ij).MyGR(kXAX), MyFont, DS.ProjectInfo)
                        ' ShowStressC is False here, so Draw_Moment skips its ratio-coloured
                        ' strip; the strip can be drawn separately by the ratio branches below.
                        Draw_Moment(g, MyN, Wres(ij), DS.GlobalXY, WallGraphArraySettings(ij).MyGR(kXAX).ScaleX, MyXo, MyYo, False, WallGraphArraySettings(ij).MyGR(kXAX), MyFont, DS.Stages(MyN), DS.ProjectInfo)

                    Next


                End If

                'Taglio
                Nmm = MyDrawMyResults(9)
                If Nmm = True Then

                    Dim kXAX As Integer
                    For kXAX = 0 To AxTypes.GetUpperBound(0)
                        If (AxTypes(kXAX) = 2) Then Exit For
                    Next

                    ' With springs, the min/max switch for the shear envelopes comes from
                    ' Show_MinMax instead of staying True.
                    If DS.UseSprings = True Then ST = Show_MinMax


                    For ij = 0 To n
                        WallGraphArraySettings(ij).MyGR(kXAX).ScaleY = DS.GlobalXY.ScaleY

                        If (Show_GlobalEnvelopes) Then Draw_ShearEnvelopeGlobal(g, Wres(ij), DS.GlobalXY, WallGraphArraySettings(ij).MyGR(kXAX).ScaleX, MyXo, MyYo, WallGraphArraySettings(ij).MyGR(kXAX), MyFont, ST, DS)
                        If (Show_Envelopes) Then Draw_ShearEnvelope(g, Wres(ij), DS.GlobalXY, WallGraphArraySettings(ij).MyGR(kXAX).ScaleX, MyXo, MyYo, WallGraphArraySettings(ij).MyGR(kXAX), MyFont, ST, DS.UseSprings, DS.ProjectInfo)
                        Draw_Shear(g, MyN, Wres(ij), DS.GlobalXY, WallGraphArraySettings(ij).MyGR(kXAX).ScaleX, MyXo, MyYo, WallGraphArraySettings(ij).MyGR(kXAX), MyFont, DS.UseSprings, DS.ProjectInfo)

                    Next
                End If

                'Normal forces
                Nmm = MyDrawMyResults(28)
                If Nmm = True Then

                    Dim kXAX As Integer
                    For kXAX = 0 To AxTypes.GetUpperBound(0)
                        ' Axial forces use axis code 4. Draw_MyXaxis creates that axis when index
                        ' 28 or 35 is set.
                        If (AxTypes(kXAX) = 4) Then Exit For
                    Next


                    If DS.UseSprings = True Then ST = Show_MinMax

                    For ij = 0 To n
                        ' Auto-scaling is turned on for every wall's axial slot, unlike the moment
                        ' slot, where it is turned on only for wall 0.
                        WallGraphArraySettings(ij).MyGR(kXAX).UseAutoScale = True
                        WallGraphArraySettings(ij).MyGR(kXAX).ScaleY = DS.GlobalXY.ScaleY
                        If MyDrawMyResults(28) Then Draw_WallAxialForce(g, MyN, Wres(ij), DS.GlobalXY, WallGraphArraySettings(ij).MyGR(kXAX).ScaleX, MyXo, MyYo, False, WallGraphArraySettings(ij).MyGR(kXAX), MyFont, DS.ProjectInfo)

                    Next
                End If


                ''''''''''''''''''''''''''''
                ''                        ''
                ''  STARTS FAILURE RATIO  ''
                ''                        ''
                ''''''''''''''''''''''''''''


                'CombinedShear
                If (Show_Ratio_Combined) Then
                    ' The coloured ratio strips are drawn from the Show_Ratio_* switches rather
                    ' than from the selection array. Each wall's failure is caught so the other
                    ' walls still draw.
                    For ij = 0 To n
                        Try
                            Draw_CombinedRatio(g, MyN, Wres(ij), DS.GlobalXY, MyXo, MyYo, MyFontSmall)
                        Catch exc As Exception

                        End Try
                    Next
                End If

                'Ratio moment
                If (Show_Ratio_Moment) Then
                    For ij = 0 To n
                        Try
                            Draw_MomentRatio(g, MyN, Wres(ij), DS.GlobalXY, MyXo, MyYo, MyFontSmall)
                        Catch exc As Exception

                        End Try
                    Next
                End If


                'Ratio shear
                If (Show_Ratio_Shear) Then
                    For ij = 0 To n
                        Try
                            Draw_ShearRatio(g, MyN, Wres(ij), DS.GlobalXY, MyXo, MyYo, MyFontSmall)
                        Catch exc As Exception

                        End Try
                    Next
                End If


                ''''''''''''''''''''''''''''
                ''                        ''
                ''   ENDS FAILURE RATIO   ''
                ''                        ''
                ''''''''''''''''''''''''''''


                'Spostamenti
                Nmm = MyDrawMyResults(10)
                ' Deflections use axis code 3. Global envelope, stage envelope and current curve
                ' are drawn in that order, so the current curve is on top.
                If Nmm = True Then
                    Dim kXAX As Integer
                    For kXAX = 0 To AxTypes.GetUpperBound(0)
                        If (AxTypes(kXAX) = 3) Then Exit For
                    Next

                    For ij = 0 To n
                        If (Show_GlobalEnvelopes) Then Draw_DeflectionsGlobal(g, MyN, Wres(ij), DS.GlobalXY, WallGraphArraySettings(ij).MyGR(kXAX).ScaleX, MyXo, MyYo, WallGraphArraySettings(ij).MyGR(kXAX), MyFont, DS.ProjectInfo)

                        If (Show_Envelopes) Then Draw_DeflectionsEnvelope(g, MyN, Wres(ij), DS.GlobalXY, WallGraphArraySettings(ij).MyGR(kXAX).ScaleX, MyXo, MyYo, WallGraphArraySettings(ij).MyGR(kXAX), MyFont, DS.ProjectInfo)

                        Draw_Deflections(g, MyN, Wres(ij), DS.GlobalXY, WallGraphArraySettings(ij).MyGR(kXAX).ScaleX, MyXo, MyYo, WallGraphArraySettings(ij).MyGR(kXAX), MyFont, DS.ProjectInfo)
                    Next

                End If

                ' Indices 30, 31 and 32 were rewritten inside Draw_MyXaxis, from
                ' Show_WallRatiosAsDiagrams and the Show_Ratio_* switches, because the array is
                ' passed by reference. These three diagrams all use the single axis with code 6.
                If (MyDrawMyResults(32) = True) Then

                    Try

                        Dim kXAX As Integer
                        For kXAX = 0 To AxTypes.GetUpperBound(0)
                            If (AxTypes(kXAX) = 6) Then Exit For
                        Next


                        For ij = 0 To n
                            Draw_WallShearRatioDiagram(g, MyN, Wres(ij), DS.GlobalXY, WallGraphArraySettings(ij).MyGR(kXAX).ScaleX, MyXo, MyYo, True, WallGraphArraySettings(ij).MyGR(kXAX), MyFont)
                        Next

                    Catch exc As Exception

                    End Try
                End If


                ' The moment ratio diagram shares the code 6 axis with the shear and combined
                ' ratio diagrams, so all three use the same 0-based ratio scale.
                If (MyDrawMyResults(31) = True) Then
                    Try
                        Dim kXAX As Integer
                        For kXAX = 0 To AxTypes.GetUpperBound(0)
                            If (AxTypes(kXAX) = 6) Then Exit For
                        Next

                        For ij = 0 To n
                            Draw_WallMomentRatioDiagram(g, MyN, Wres(ij), DS.GlobalXY, WallGraphArraySettings(ij).MyGR(kXAX).ScaleX, MyXo, MyYo, True, WallGraphArraySettings(ij).MyGR(kXAX), MyFont)
                        Next

                    Catch exc As Exception

                    End Try
                End If


                ' The combined ratio diagram is the third user of the code 6 axis. A failure
                ' inside the Try abandons the rest of this branch for the remaining walls.
                If (MyDrawMyResults(30) = True) Then
                    Try
                        Dim kXAX As Integer
                        For kXAX = 0 To AxTypes.GetUpperBound(0)
                            If (AxTypes(kXAX) = 6) Then Exit For
                        Next

                        For ij = 0 To n
                            Draw_WallCombinedRatioDiagram(g, MyN, Wres(ij), DS.GlobalXY, WallGraphArraySettings(ij).MyGR(kXAX).ScaleX, MyXo, MyYo, True, WallGraphArraySettings(ij).MyGR(kXAX), MyFont)
                        Next

                    Catch exc As Exception

                    End Try
                End If

                ' The Su axis (code 7) is created only when DS.UseSprings is set. Without springs
                ' the search falls through to one past the last slot, the indexing throws, and the
                ' Catch skips the diagram.
                If (MyDrawMyResults(36) = True) Then
                    Try
                        Dim kXAX As Integer
                        For kXAX = 0 To AxTypes.GetUpperBound(0)
                            If (AxTypes(kXAX) = 7) Then Exit For
                        Next

                        For ij = 0 To n
                            Draw_Su_Profile(g, MyN, Wres(ij), DS.GlobalXY, WallGraphArraySettings(ij).MyGR(kXAX).ScaleX, MyXo, MyYo, WallGraphArraySettings(ij).MyGR(kXAX), MyFont, DS.ProjectInfo)
                        Next

                    Catch exc As Exception

                    End Try
                End If
            End If


        End Sub

        ''' <summary>
        ''' Lays out the horizontal axes for wall Windex. It sets per-axis value ranges from the
        ''' walls being scanned, snaps them to grid steps, caps the number of major divisions,
        ''' derives the pixels-per-unit scale, and draws each axis. The axis-code list is written
        ''' back through AxType and the selection flags 30 to 32 through MyDrawMyResults. A supplied
        ''' MyGbase forces its scales.
        ''' </summary>
        Public Shared Sub Draw_MyXaxis(ByRef g As Graphics, ByVal MyN As Integer,
                                                ByRef MyG As GraphSetting(),
                                                ByVal MyGS As GraphSetting,
                                                ByRef AxType() As Integer,
                                                ByVal Xo As Integer, ByVal Yo As Integer,
                                                ByVal CheckALL As Boolean,
                                                ByRef Windex As Integer,
                                                ByRef MyInfo As ProjectInformation,
                                                ByRef StackType As Integer,
                                                ByRef MyFontTitle As Font, ByRef MyFont As Font,
                                                ByRef DS As DesignSection,
                                                ByRef MyDrawMyResults() As Boolean,
                                                ByRef BoringTableWidth As Integer, ByVal Wres As List(Of WallResults),
                                                Optional ByRef MyGbase() As GraphSetting = Nothing)


            Dim i As Integer, Yi As Integer, ItemInterval As Integer
            ' jt and kt bound the walls whose values feed the ranges. They are reset below from
            ' CheckALL, and with CheckALL True they cover every wall so all walls share one range
            ' per axis.
            Dim jt As Integer = Windex
            Dim kt As Integer = Windex
            Dim n As Integer = Wres.Count - 1
            ' Any non-positive S is replaced by 1.0 before the ranges divide by it. With this, a
            ' zero S cannot produce infinite bounds and a negative one cannot flip the sign of an
            ' axis.
            For i = 0 To n
                If (Wres(i).S <= 0.0#) Then Wres(i).S = 1.0#
            Next

            ' MajGrid is the index of the last axis slot. -1 means no axis is needed; each
            ' selected result family raises it by one slot.
            Dim MajGrid As Integer = -1
            Dim minx As Double, maxx As Double, minMinN As Double, drU As String, xmin As Double, xmax As Double, yScale As Double

            drU = " "

            ' xmin holds the global horizontal scale in pixels per unit (it is not a minimum), and
            ' yScale holds the global vertical scale.
            xmin = MyGS.ScaleX
            yScale = MyGS.ScaleY

            Dim MyBrush As New SolidBrush(Color.Black)


            Dim deltaS As Double = 0.0#


            ' FineDelta is the pixel offset of the project's left edge from the global graph's
            ' Xmin. The right-stacked layouts add it to their positions.
            Dim FineDelta As Integer = Xo + (DS.ProjectInfo.Left - MyGS.Xmin) * xmin
            ' yW is the wall top elevation, optionally shifted by the custom axis elevation
            ' difference, so the axes can be raised or lowered as a group.
            Dim yW As Double = Wres(Windex).RES.Top
            If (DS.UseCustomResultAxisElevation) Then yW += DS.CustomAxisElevationDifference

            ' Converts that elevation to a pixel row. For example, Yo = 100, Ymax = 10, yW = 8 and
            ' yScale = 20 give ystart = 140. Axes are then drawn 30 pixels above that row.
            Dim ystart As Integer = Yo + (MyGS.Ymax - yW) * yScale
            ' Xs is the wall's pixel position measured from the project's left edge. cX is the
            ' project's width in pixels, used as the right bound when scaling overlaid axes.
            Dim Xs As Integer = Xo + (Wres(Windex).RES.x - DS.ProjectInfo.Left) * xmin
            ' The StackType 0 multi-wall branch later replaces cX with a value derived from the
            ' gap between walls 0 and 1.
            Dim cX As Integer = Xo + (DS.ProjectInfo.Right - DS.ProjectInfo.Left) * xmin


            Dim xN As Integer, yL1 As Double, yL2 As Double, colX As Integer, Xostart As Integer
            Dim minN As Integer, c1 As Integer

            Dim n2, n3 As Integer
            Dim AxisSet() As Boolean
            Dim FreshScale As Boolean

            'indici dei muri vengono assegnati partendo da zero da sinistra a destra
            'quindi n2 conta il numero dei muri MENO 1, quindi 2 per 3 muri.
            n2 = Wres.Count - 1
            ' colX is the fixed 50-pixel gap kept between stacked axes and between the axes and
            ' their reference lines.
            colX = 50

            ' StackType picks the layout. -1 stacks axes side by side to the left of the wall, 1
            ' stacks them to the right, and 0 overlays them at the wall and stacks them upward.
            ' minN ends up as the pixel width available for the stacked axes.
            Select Case StackType
                Case -1
                    yL2 = DS.Stages(MyN).SurfaceL(0).X
                    ' minN starts as the pixel room between the left surface point and the wall,
                    ' minus colX. For example, wall x = 10, surface x = 2 and xmin = 20 give 160 -
                    ' 50 = 110.
                    minN = (Wres(Windex).RES.x - yL2) * xmin - colX

                    ' With several walls, the room from each further wall to the stage's right
                    ' limit is also checked, and minN keeps the smallest width.
                    If (n2 > 0) Then
                        For n3 = 1 To n2
                            yL1 = DS.Stages(0).GetRightXLimit()
                            xN = (yL1 - Wres(n3).RES.x) * xmin - colX
                            minN = Math.Min(minN, xN)
                        Next

                    End If

                    ' When the boring table is shown beside the section, its width is taken off
                    ' the available room, with a floor of colX so the axes keep a usable width.
                    If (CInt(ShowBoringOnSide) >= BoringShow_OnSide) Then
                        minN -= BoringTableWidth
                        minN = Math.Max(minN, colX)
                    End If

                ' In the overlay layout, deltaS is a 20-pixel offset from the wall. The scale
                ' computation below uses it to split the room left and right of the wall.
                Case 0
                    yL2 = DS.ProjectInfo.Left
                    yL1 = DS.ProjectInfo.Right

                    deltaS = 20

                    ' With a single wall, the available width is the smaller of the room to the
                    ' left and to the right of the wall, after the boring-table deduction on the
                    ' left side.
                    If (n2 = 0) Then

                        minN = (Wres(Windex).RES.x - yL2) * xmin - colX
                        If (CInt(ShowBoringOnSide) >= BoringShow_OnSide) Then
                            minN -= BoringTableWidth
                            minN = Math.Max(minN, colX)
                        End If

                        xN = (yL1 - Wres(Windex).RES.x) * xmin - colX
                        minN = Math.Min(minN, xN)

                        ' Xostart is the axis length in pixels for this layout, kept at least
                        ' colX.
                        Xostart = Math.Max(minN, colX)

                    Else
                        ' With several walls, the gap between walls 0 and 1 also limits the width,
                        ' so overlaid axes do not run into the neighbouring wall. The floor below
                        ' is 80 pixels instead of colX.
                        minN = (Wres(Windex).RES.x - yL2) * xmin - colX
                        For n3 = 1 To n2
                            yL1 = DS.Stages(0).GetRightXLimit()
                            xN = (yL1 - Wres(n3).RES.x) * xmin - colX
                            minN = Math.Min(minN, xN)
                            xN = (Wres(1).RES.x - Wres(0).RES.x) * xmin - colX
                            minN = Math.Min(minN, xN)
                        Next
                        Xostart = Math.Max(minN, 80)
                        ' For two or more walls, the right pixel bound is rebuilt from half the
                        ' distance between walls 0 and 1 instead of the full project width.
                        cX = Xo + (0.5 * (Wres(1).RES.x - Wres(0).RES.x) - DS.ProjectInfo.Left) * xmin
                        ' For the second wall, deltaS becomes the full pixel gap between walls 0
                        ' and 1, which moves its split point in the scale computation.
                        If (Windex = 1) Then deltaS = (Wres(1).RES.x - Wres(0).RES.x) * xmin

                    End If


                ' In the right-stacked layout, minN is the room from the wall to the stage's right
                ' limit. With several walls, the left-surface room and the room of the further
                ' walls limit it as well.
                Case 1
                    yL1 = DS.Stages(0).GetRightXLimit()
                    minN = (yL1 - Wres(Windex).RES.x) * xmin - colX
                    If (n2 > 0) Then
                        yL2 = DS.Stages(MyN).SurfaceL(0).X
                        minN = (Wres(Windex).RES.x - yL2) * xmin - colX
                        For n3 = 1 To n2
                            xN = (yL1 - Wres(n3).RES.x) * xmin - colX
                            minN = Math.Min(minN, xN)
                        Next
                    End If
                    If (CInt(ShowBoringOnSide) >= BoringShow_OnSide) Then
                        minN -= BoringTableWidth
                        minN = Math.Max(minN, colX)
                    End If

                    ' When a second wall stacks right while the left stacking type is -1, its room
                    ' is recomputed from the left surface and the right limit, and the
                    ' boring-table deduction is applied again.
                    If (Windex >= 1 And DS.StackDiagramsTypeL = -1) Then
                        yL2 = DS.Stages(MyN).SurfaceL(0).X
                        minN = (Wres(Windex).RES.x - yL2) * xmin - colX
                        If (n2 > 0) Then
                            xN = (yL1 - Wres(Windex).RES.x) * xmin - colX
                            minN = Math.Min(minN, xN)
                        End If
                        If (CInt(ShowBoringOnSide) >= BoringShow_OnSide) Then
                            minN -= BoringTableWidth
                            minN = Math.Max(minN, colX)
                        End If
                    End If
            End Select


            ' Every pressure-type result shares a single axis in slot 0. Any of indices 0 to 4, 6,
            ' 7, 23, 39, 40, 51 or 52 makes MajGrid 0.
            MajGrid = -1

            If (MyDrawMyResults(0) = True) Then MajGrid = 0


            If (MyDrawMyResults(1) = True) Then MajGrid = 0


            If (MyDrawMyResults(2) = True) Then MajGrid = 0


            If (MyDrawMyResults(3) = True) Then MajGrid = 0


            If (MyDrawMyResults(4) = True) Then MajGrid = 0


            If (MyDrawMyResults(6) = True) Then MajGrid = 0

            If (MyDrawMyResults(7) = True) Then MajGrid = 0


            If (MyDrawMyResults(23) = True) Then MajGrid = 0


            If (MyDrawMyResults(39) = True) Then MajGrid = 0

            If (MyDrawMyResults(ResultsLateralStressesTotal) = True) Then MajGrid = 0

            If (MyDrawMyResults(ResultsWavePressures) = True) Then MajGrid = 0

            If (MyDrawMyResults(ResultsFloodPressures) = True) Then MajGrid = 0

            ' This ReDim Preserve shrinks or grows the caller's axis-code array to a single entry
            ' set to code 0. Later families then append after it. When no pressure result is
            ' selected, the array is left as it came in until the next append.
            If (MajGrid >= 0) Then
                ReDim Preserve AxType(MajGrid)
                AxType(MajGrid) = 0
            End If


            ' Maps selection indices 8, 9 and 10 to axis codes 1, 2 and 3 in that order. For
            ' example, pressures plus moment plus deflection give AxType = {0, 1, 3}.
            For i = 8 To 10

                If (MyDrawMyResults(i) = True And (i = 23) = False) Then
                    MajGrid += 1
                    ReDim Preserve AxType(MajGrid)
                    AxType(MajGrid) = i - 7
                End If
            Next

            'Asse delle azioni assiali

            If (MyDrawMyResults(28) = True Or MyDrawMyResults(35) = True) Then

                ' The axial axis (code 4) is appended when index 28 or index 35 is selected.
                MajGrid += 1
                ReDim Preserve AxType(MajGrid)
                AxType(MajGrid) = 4
            End If

            'Asse delle azioni hoop

            If (MyDrawMyResults(29) = True) Then

                ' Index 29 adds the hydraulic-gradient axis (code 5) after any axial axis.
                MajGrid += 1
                ReDim Preserve AxType(MajGrid)
                AxType(MajGrid) = 5
            End If

            ' Writes the ratio-diagram flags back into the caller's array. With
            ' Show_WallRatiosAsDiagrams off, indices 30 to 32 are cleared, so Draw_MyResultsBase
            ' later skips the ratio diagrams even if they had been set.
            If (Show_WallRatiosAsDiagrams = True) Then
                MyDrawMyResults(30) = Show_Ratio_Combined
                MyDrawMyResults(31) = Show_Ratio_Moment
                MyDrawMyResults(32) = Show_Ratio_Shear
            Else
                MyDrawMyResults(30) = False
                MyDrawMyResults(31) = False
                MyDrawMyResults(32) = False

            End If

            ' A single axis with code 6 serves the combined, moment and shear ratio diagrams
            ' together.
            If (MyDrawMyResults(30) = True Or MyDrawMyResults(31) = True Or MyDrawMyResults(32) = True) Then

                MajGrid += 1
                ReDim Preserve AxType(MajGrid)
                AxType(MajGrid) = 6
            End If


            'Shear capacity
            If (MyDrawMyResults(36) = True And DS.UseSprings = True) Then
                ' The Su axis (code 7) needs both index 36 and springs; without springs no slot is
                ' created for it.
                MajGrid += 1
                ReDim Preserve AxType(MajGrid)
                AxType(MajGrid) = 7
            End If


            ' Stacked layouts divide the available width among the axes. For example, minN = 400
            ' with three axes gives (400 - 50) / 3 - 30, about 86.7, stored as 87 in the Integer
            ' Xostart. The result is floored at 40 pixels.
            If (StackType <> 0 And MajGrid >= 0) Then
                Xostart = (minN - colX) / (MajGrid + 1) - 30
                Xostart = Math.Max(Xostart, 40)
            End If

            ' AxisSet marks slots whose defaults (units, labels, starting range and grid) have
            ' already been applied. Those defaults are set on the first wall scanned, and later
            ' walls only widen the range.
            ReDim AxisSet(MajGrid)
            For i = 0 To MajGrid
                AxisSet(i) = False
            Next

            ' With CheckALL, every wall feeds the ranges, so the per-wall axes get identical
            ' bounds. Otherwise only wall Windex is scanned.
            If CheckALL = True Then
                jt = 0
                kt = n2
            Else
                jt = Windex
                kt = Windex
            End If
            ' FreshScale lets the moment capacity values widen the range. It is cleared when a NaN
            ' is found in the capacity data and reset after the capacity pass.
            FreshScale = True

            If (MajGrid >= 0) Then


                ' Resizes the caller's settings array to one GraphSetting per axis slot before the
                ' slots are written.
                ReDim Preserve MyG(MajGrid)

                ' The outer loop walks the axis slots and the inner loop the walls. Snapping and
                ' styling run after every wall, so the values left after the last wall are those
                ' of the combined range.
                For ItemInterval = 0 To MajGrid
                    For Yi = jt To kt
                        Select Case AxType(ItemInterval)
                            ' The pressure axis starts from small default bounds, so an axis is
                            ' still drawn when every value is zero.
                            Case 0
                                If Not AxisSet(ItemInterval) Then

                                    ' The defaults depend on the unit system: system 1 uses ksf
                                    ' with a 1 / 0.25 grid, and higher systems use the project's
                                    ' stress unit with a 50 / 10 grid and ±10 starting bounds.
                                    Select Case MyInfo.UnitSystem
                                        Case 1
                                            minx = 1.0#
                                            xmax = 1.0#
                                            MyG(ItemInterval).MajorGridX = 1.0#
                                            MyG(ItemInterval).MinorGridX = 0.25
                                            drU = "(ksf)"
                                        Case Is >= 2
                                            minx = 10.0#
                                            xmax = 10.0#
                                            MyG(ItemInterval).MajorGridX = 50.0#
                                            MyG(ItemInterval).MinorGridX = 10.0#
                                            drU = "(" & MyInfo.UnitS & ")"
                                    End Select
                                    ' LangNumber 1 selects the Italian axis titles; any other
                                    ' value gives English.
                                    If (LangNumber <> 1) Then
                                        drU = "Pressures " & drU
                                    Else
                                        drU = "Pressioni " & drU
                                    End If

                                End If

                                ' The pressure arrays are walked by SpLI rows. The I/J, left/right
                                ' and stage-indexed arrays below are read at the same row index.
                                Dim k1 As Integer = Wres(Yi).SpLI.GetUpperBound(0)


                                For i = 0 To k1
                                    ' Left-side values are negated before entering minx and
                                    ' right-side values enter xmax directly, so left pressures sit
                                    ' on the negative side of the axis. For example, SpLI R = 12
                                    ' and SpRI R = 8 give minx ≤ -12 and xmax ≥ 8.
                                    If (MyDrawMyResults(0)) Then
                                        minMinN = Wres(Yi).SpLI(i).R(MyN)
                                        minx = Math.Min(-minMinN, minx)
                                        minMinN = Wres(Yi).SpLJ(i).R(MyN)
                                        minx = Math.Min(-minMinN, minx)

                                        maxx = Wres(Yi).SpRI(i).R(MyN)
                                        xmax = Math.Max(maxx, xmax)
                                        maxx = Wres(Yi).SpRJ(i).R(MyN)
                                        xmax = Math.Max(maxx, xmax)
                                    End If
                                    If (MyDrawMyResults(1)) Then
                                        minMinN = Wres(Yi).SvTL(i, MyN)
                                        minx = Math.Min(-minMinN, minx)

                                        maxx = Wres(Yi).SvTR(i, MyN)
                                        xmax = Math.Max(maxx, xmax)
                                    End If

                                    If (MyDrawMyResults(2)) Then
                                        minMinN = Wres(Yi).SvL(i, MyN)
                                        minx = Math.Min(-minMinN, minx)

                                        maxx = Wres(Yi).SvR(i, MyN)
                                        xmax = Math.Max(maxx, xmax)
                                    End If

                                    ' The net line load is negated and fed into both bounds, so
                                    ' its sign alone decides which side it widens.
                                    If (MyDrawMyResults(3)) Then
                                        minMinN = -Wres(Yi).WIL(i, MyN)
                                        minx = Math.Min(minMinN, minx)
                                        minMinN = -Wres(Yi).WJL(i, MyN)
                                        minx = Math.Min(minMinN, minx)

                                        maxx = -Wres(Yi).WIL(i, MyN)
                                        xmax = Math.Max(maxx, xmax)
                                        maxx = -Wres(Yi).WJL(i, MyN)
                                        xmax = Math.Max(maxx, xmax)
                                    End If

                                    ' Net water pressure enters both bounds unnegated, unlike the
                                    ' side-split water pressures handled next.
                                    If (MyDrawMyResults(4)) Then
                                        minMinN = Wres(Yi).Wnet(i, MyN)
                                        minx = Math.Min(minMinN, minx)

                                        maxx = Wres(Yi).Wnet(i, MyN)
                                        xmax = Math.Max(maxx, xmax)
                                    End If
                                    If (MyDrawMyResults(6)) Then
                                        minMinN = Wres(Yi).WpresL(i, MyN)
                                        minx = Math.Min(-minMinN, minx)

                                        maxx = Wres(Yi).WpresR(i, MyN)
                                        xmax = Math.Max(maxx, xmax)
                                    End If

                                    If (MyDrawMyResults(7)) Then
                                        minMinN = Wres(Yi).QpresI(i, MyN)
                                        maxx = Wres(Yi).QpresJ(i, MyN)
                                        minx = Math.Min(minMinN, minx)
                                        minx = Math.Min(-maxx, minx)

                                        xmax = Math.Max(minMinN, xmax)
                                        xmax = Math.Max(maxx, xmax)
                                    End If

                                    If (MyDrawMyResults(23)) Then
                                        minMinN = Wres(Yi).EQI(i, MyN)
                                        maxx = Wres(Yi).EQJ(i, MyN)
                                        minx = Math.Min(-minMinN, minx)
                                        minx = Math.Min(-maxx, minx)

                                        xmax = Math.Max(-minMinN, xmax)
                                        xmax = Math.Max(-maxx, xmax)
                                    End If


                                    If (MyDrawMyResults(39)) AndAlso Wres(Yi).TotalApparentEnv IsNot Nothing Then
                                        minMinN = Wres(Yi).TotalApparentEnv(MyN).PressI(i)
                                        maxx = Wres(Yi).TotalApparentEnv(MyN).PressJ(i)

                                        minx = Math.Min(-minMinN, minx)
                                        minx = Math.Min(-maxx, minx)

                                        xmax = Math.Max(-minMinN, xmax)
                                        xmax = Math.Max(-maxx, xmax)
                                    End If


                                    If (MyDrawMyResults(40)) Then
                                        minMinN = Wres(Yi).SpLI(i).Sht(MyN)
                                        minx = Math.Min(-minMinN, minx)
                                        minMinN = Wres(Yi).SpLJ(i).Sht(MyN)
                                        minx = Math.Min(-minMinN, minx)

                                        maxx = Wres(Yi).SpRI(i).Sht(MyN)
                                        xmax = Math.Max(maxx, xmax)
                                        maxx = Wres(Yi).SpRJ(i).Sht(MyN)
                                        xmax = Math.Max(maxx, xmax)
                                    End If

                                    ' Both wave sides enter both bounds unnegated, so the wave
                                    ' range is simply the span of the left and right values.
                                    If (MyDrawMyResults(51)) Then

                                        minMinN = Wres(Yi).uWaveL(i, MyN)
                                        minx = Math.Min(minMinN, minx)

                                        maxx = Wres(Yi).uWaveL(i, MyN)
                                        xmax = Math.Max(maxx, xmax)

                                        minMinN = Wres(Yi).uWaveR(i, MyN)
                                        minx = Math.Min(minMinN, minx)

                                        maxx = Wres(Yi).uWaveR(i, MyN)
                                        xmax = Math.Max(maxx, xmax)

                                    End If

                                Next

                            ' The moment defaults are replaced right away by the stage extremes
                            ' divided by S. For example, MmaxST = 120 and S = 2 give xmax = 60.
                            Case 1
                                If Not AxisSet(ItemInterval) Then
                                    Select Case MyInfo.UnitSystem
                                        Case 1
                                            minx = 10.0#
                                            xmax = 10
                                            drU = "(k-ft/ft)"
                                            MyG(ItemInterval).MajorGridX = 50
                                            MyG(ItemInterval).MinorGridX = 10
                                        Case Is >= 2
                                            minx = 100.0#
                                            xmax = 25
                                            drU = "(" & MyInfo.UnitM & "/" & MyInfo.UnitL & ")"
                                            MyG(ItemInterval).MajorGridX = 50
                                            MyG(ItemInterval).MinorGridX = 10
                                    End Select
                                    If (LangNumber <> 1) Then
                                        drU = "Moment " & drU
                                    Else
                                        drU = "Momento " & drU
                                    End If
                                    xmax = Wres(Yi).RES.MmaxST(MyN) / Wres(Yi).S
                                    minx = Wres(Yi).RES.MminST(MyN) / Wres(Yi).S

                                End If
                                MyG(ItemInterval).UseMinorGridX = True

                                ' A NaN in the first left capacity row turns off the
                                ' capacity-based widening for this wall.
                                If (Wres(Yi).RES.MultL(0, MyN).ToString = "NaN") Then FreshScale = False
                                xmax = Math.Max(xmax, Wres(Yi).RES.MmaxST(MyN) / Wres(Yi).S)
                                minx = Math.Min(minx, Wres(Yi).RES.MminST(MyN) / Wres(Yi).S)

                                ' The stage envelope and the global envelope each widen the range
                                ' when shown, so envelopes drawn later fit on the axis.
                                If (Show_Envelopes) Then
                                    xmax = Math.Max(xmax, Wres(Yi).RES.MmaxP / Wres(Yi).S)
                                    minx = Math.Min(minx, Wres(Yi).RES.MmaxN / Wres(Yi).S)
                                End If


                                If (Show_GlobalEnvelopes) Then
                                    xmax = Math.Max(xmax, Wres(Yi).RES.MmaxPglobal / Wres(Yi).S)
                                    minx = Math.Min(minx, Wres(Yi).RES.MmaxNglobal / Wres(Yi).S)
                                End If

                                ' With capacities shown, each non-NaN row widens the range by its
                                ' negated value. While FreshScale holds, the negated left capacity
                                ' and the right capacity are also included.
                                If (Show_CapacityM) Then
                                    Dim k1 As Integer = Wres(Yi).RES.M.GetUpperBound(0)
                                    For i = 0 To k1
                                        If Not Double.IsNaN(Wres(Yi).RES.M(i, MyN)) Then
                                            minMinN = -(Wres(Yi).RES.M(i, MyN) / Wres(Yi).S)
                                            minx = Math.Min(minMinN, minx)

                                            If (FreshScale) Then minx = Math.Min(minx, -Wres(Yi).RES.MultL(i, MyN) / Wres(Yi).S)

                                            xmax = Math.Max(minMinN, xmax)
                                            If (FreshScale) Then xmax = Math.Max(xmax, Wres(Yi).RES.MultR(i, MyN) / Wres(Yi).S)
                                        End If
                                    Next

                                    ' FreshScale is restored, so a NaN in one wall does not stop
                                    ' capacity widening for the next wall.
                                    FreshScale = True
                                End If
                                ' In unit system 1, a moment range below 10 on either side
                                ' switches to a finer 5 / 1 grid.
                                Select Case MyInfo.UnitSystem
                                    Case 1
                                        If (Math.Abs(minx) < 10 Or Math.Abs(xmax) < 10) Then
                                            MyG(ItemInterval).MajorGridX = 5
                                            MyG(ItemInterval).MinorGridX = 1
                                        End If
                                    Case Is >= 2

                                End Select

                            ' The shear axis uses the same default-then-widen approach, with its
                            ' own unit label built from the force and length units.
                            Case 2
                                If Not AxisSet(ItemInterval) Then
                                    Select Case MyInfo.UnitSystem
                                        Case 1

                                            minx = 10.0#
                                            xmax = 10
                                            drU = "(k/ft)"
                                            MyG(ItemInterval).MajorGridX = 10
                                            MyG(ItemInterval).MinorGridX = 5
                                        Case Is >= 2
                                            minx = 50.0#
                                            xmax = 10
                                            drU = "(" & MyInfo.UnitF & "/" & MyInfo.UnitL & ")"
                                            MyG(ItemInterval).MajorGridX = 50
                                            MyG(ItemInterval).MinorGridX = 10
                                    End Select
                                    If (LangNumber <> 1) Then
                                        drU = "Shear " & drU
                                    Else
                                        drU = "Taglio " & drU
                                    End If
                                End If

                                Dim n5 As Integer = Wres(Yi).RES.VJ.GetUpperBound(0)

                                For i = 0 To n5
                                    If Not Double.IsNaN(Wres(Yi).RES.VJ(i, MyN)) Then
                                        minMinN = Wres(Yi).RES.VJ(i, MyN) / Wres(Yi).S
                                        minx = Math.Min(minMinN, minx)
                                        xmax = Math.Max(minMinN, xmax)

                                        maxx = Wres(Yi).RES.VI(i, MyN) / Wres(Yi).S
                                        minx = Math.Min(maxx, minx)
                                        xmax = Math.Max(maxx, xmax)

                                    End If
                                Next
                                ' Envelopes widen the range by their positive and negative
                                ' extremes divided by S.
                                If (Show_Envelopes) Then
                                    xmax = Math.Max(xmax, Wres(Yi).RES.VmaxP / Wres(Yi).S)
                                    minx = Math.Min(minx, Wres(Yi).RES.VmaxN / Wres(Yi).S)

                                End If


                                If (Show_GlobalEnvelopes) Then
                                    xmax = Math.Max(xmax, Wres(Yi).RES.VmaxGlobal / Wres(Yi).S)
                                    minx = Math.Min(minx, Wres(Yi).RES.VminGlobal / Wres(Yi).S)
                                End If

                                ' Capacity rows that are not NaN widen the range by the negated
                                ' left capacity and the right capacity, both divided by S.
                                If (Show_CapacityV) Then
                                    Dim k1 As Integer = Wres(Yi).RES.VultL.GetUpperBound(0)
                                    For i = 0 To k1

                                        If Not Double.IsNaN(Wres(Yi).RES.VultL(i, MyN)) Then
                                            minx = Math.Min(minx, -Wres(Yi).RES.VultL(i, MyN) / Wres(Yi).S)
                                            xmax = Math.Max(minMinN, xmax)
                                            xmax = Math.Max(xmax, Wres(Yi).RES.VultR(i, MyN) / Wres(Yi).S)
                                        End If
                                    Next
                                End If

                            ' Deflection defaults are 1 inch for unit system 1 and 2 and 0.5 for
                            ' higher systems. Unit system 6 then overrides them with a 0.05 / 0.01
                            ' grid.
                            Case 3
                                If Not AxisSet(ItemInterval) Then
                                    Select Case MyInfo.UnitSystem
                                        Case 1
                                            minx = 1.0#
                                            xmax = 1.0#
                                            drU = "(inch)"
                                            MyG(ItemInterval).MajorGridX = 1
                                            MyG(ItemInterval).MinorGridX = 0.25
                                        Case Is >= 2
                                            minx = 2.0#
                                            xmax = 0.5
                                            drU = "(" & MyInfo.UnitD & ")"
                                            MyG(ItemInterval).MajorGridX = 2.0#
                                            MyG(ItemInterval).MinorGridX = 0.5
                                    End Select
                                    ' This check runs after the Select Case, so system 6's values
                                    ' replace the ≥ 2 defaults.
                                    If (MyInfo.UnitSystem = 6) Then
                                        minx = 0.1
                                        xmax = 0.1
                                        drU = "(" & MyInfo.UnitD & ")"
                                        MyG(ItemInterval).MajorGridX = 0.05
                                        MyG(ItemInterval).MinorGridX = 0.01

                                    End If
                                    If (LangNumber <> 1) Then
                                        drU = "Deflection " & drU
                                    Else
                                        drU = "Deformata " & drU
                                    End If
                                End If

                                ' Deflection values are used without a NaN check. Envelope and
                                ' global envelope extremes widen the range when they are shown.
                                Dim n5 As Integer = Wres(Yi).dx.GetUpperBound(0)
                                For i = 0 To n5
                                    minMinN = Wres(Yi).dx(i, MyN)
                                    minx = Math.Min(minMinN, minx)
                                    xmax = Math.Max(minMinN, xmax)
                                Next
                                If (Show_Envelopes) Then

                                    xmax = Math.Max(xmax, Wres(Yi).DXmax)

                                    minx = Math.Min(minx, Wres(Yi).DXmin)

                                End If

                                If (Show_GlobalEnvelopes) Then
                                    n5 = Wres(Yi).dx.GetUpperBound(0)

                                    For i = 0 To n5
                                        minx = Math.Min(Wres(Yi).DXenvNglobal(i), minx)
                                        xmax = Math.Max(Wres(Yi).DXenvPglobal(i), xmax)
                                    Next

                                End If


                                ' Large ranges get a coarser grid. Past 10 the grid becomes 10 /
                                ' 1, and past 30 the second test raises it to 30 / 5.
                                If (Math.Abs(minx) > 10 Or Math.Abs(xmax) > 10) Then
                                    MyG(ItemInterval).MajorGridX = 10.0#
                                    MyG(ItemInterval).MinorGridX = 1.0#
                                End If

                                If (Math.Abs(minx) > 30 Or Math.Abs(xmax) > 30) Then
                                    MyG(ItemInterval).MajorGridX = 30.0#
                                    MyG(ItemInterval).MinorGridX = 5.0#
                                End If

                            ' The axial axis range takes in both the axial extremes divided by S
                            ' and the hoop extremes for the stage.
                            Case 4 ' normali
                                If Not AxisSet(ItemInterval) Then
                                    Select Case MyInfo.UnitSystem
                                        Case 1
                                            minx = 10.0#
                                            xmax = 10.0#
                                            drU = "(k/ft)"
                                            MyG(ItemInterval).MajorGridX = 10
                                            MyG(ItemInterval).MinorGridX = 5
                                        Case Is >= 2
                                            minx = 50.0#
                                            xmax = 50.0#
                                            drU = "(" & MyInfo.UnitF & "/" & MyInfo.UnitL & ")"
                                            MyG(ItemInterval).MajorGridX = 50
                                            MyG(ItemInterval).MinorGridX = 10

                                    End Select
                                    If (MyDrawMyResults(28)) Then
                                        If (LangNumber <> 1) Then
                                            drU = "Axial " & drU
                                        Else
                                            drU = "Azione assiale " & drU
                                        End If
                                    End If

                                End If
                                ' With envelopes shown, the bounds below are replaced by the
                                ' envelope extremes rather than widened by them.
                                minMinN = Wres(Yi).RES.PminST(MyN) / Wres(Yi).S
                                minx = Math.Min(minMinN, minx)


                                maxx = Wres(Yi).RES.PmaxST(MyN) / Wres(Yi).S
                                xmax = Math.Max(maxx, xmax)

                                minx = Math.Min(Wres(Yi).RES.HoopMin(MyN), minx)

                                xmax = Math.Max(Wres(Yi).RES.HoopMax(MyN), xmax)



                                If (Show_Envelopes) Then

                                    xmax = Wres(Yi).RES.Pmax / Wres(Yi).S
                                    minx = Wres(Yi).RES.Pmin / Wres(Yi).S
                                End If


                            ' The hydraulic-gradient axis uses a 0.5 grid in both unit systems.
                            ' Its title is built from the length unit over itself.
                            Case 5 'Head Hydr.
                                If Not AxisSet(ItemInterval) Then
                                    Select Case MyInfo.UnitSystem
                                        Case 1
                                            minx = 1.0#
                                            xmax = 1.0#
                                            MyG(ItemInterval).MajorGridX = 0.5
                                            MyG(ItemInterval).MinorGridX = 0.5
                                        Case Is >= 2
                                            minx = 1.0#
                                            xmax = 1.0#
                                            MyG(ItemInterval).MajorGridX = 0.5
                                            MyG(ItemInterval).MinorGridX = 0.5
                                    End Select
                                    If (LangNumber <> 1) Then
                                        drU = "Hyd. Grad." & "(" & MyInfo.UnitL & "/" & MyInfo.UnitL & ")"
                                    Else
                                        drU = "Grad. Idr." & "(" & MyInfo.UnitL & "/" & MyInfo.UnitL & ")"
                                    End If
                                End If

                                Dim n5 As Integer = Wres(Yi).iHydL.GetUpperBound(0)

                                For i = 0 To n5
                                    minx = Math.Max(Wres(Yi).iHydL(i, MyN), minx)
                                    xmax = Math.Max(Wres(Yi).iHydR(i, MyN), xmax)
                                Next
                            ' The ratio axis starts at 0 to 1 with a 0.5 / 0.1 grid. Ratios above
                            ' 1 and the envelope maxima push the upper bound out.
                            Case 6 'Ratio check

                                If Not AxisSet(ItemInterval) Then
                                    minx = 0
                                    xmax = 1.0#
                                    MyG(ItemInterval).MajorGridX = 0.5
                                    MyG(ItemInterval).MinorGridX = 0.1
                                    If (LangNumber <> 1) Then
                                        drU = "Ratio Check"
                                    Else
                                        drU = "Tasso sfruttam."
                                    End If
                                End If

                                ' The upper bound is widened by the combined, moment and shear
                                ' ratio values for the enabled flags. The lower bound stays at 0
                                ' from the defaults.
                                Dim n5 As Integer = Wres(Yi).RES.StressCheck.GetUpperBound(0)

                                For i = 0 To n5
                                    If (MyDrawMyResults(30)) Then
                                        minMinN = Wres(Yi).RES.StressCheck(i, MyN)

                                        xmax = Math.Max(minMinN, xmax)
                                    End If

                                    If (MyDrawMyResults(31)) Then
                                        xmax = Math.Max(Wres(Yi).RES.STRmaxMST(MyN), xmax)
                                    End If

                                    If (MyDrawMyResults(32)) Then
                                        minMinN = Wres(Yi).RES.StressCheckV(i, MyN)

                                        xmax = Math.Max(minMinN, xmax)
                                    End If
                                Next

                                If (MyDrawMyResults(30)) Then
                                    If (Show_Envelopes) Then xmax = Math.Max(xmax, Wres(Yi).RES.STRmax)
                                End If

                                If (MyDrawMyResults(31)) Then
                                    If (Show_Envelopes) Then xmax = Math.Max(xmax, Wres(Yi).RES.STRmaxM)
                                End If

                                If (MyDrawMyResults(32)) Then
                                    If (Show_Envelopes) Then xmax = Math.Max(xmax, Wres(Yi).RES.STRmaxV)
                                End If

                            Case 7 'Su Capacity
                                If Not AxisSet(ItemInterval) Then
                                    Select Case MyInfo.UnitSystem
                                        Case 1
                                            minx = 1.0#
                                            xmax = 1.0#
                                            MyG(ItemInterval).MajorGridX = 1
                                            MyG(ItemInterval).MinorGridX = 0.25
                                            drU = "(ksf)"
                                        ' This case sits before Case Is >= 2, so unit system 4
                                        ' takes the 0.5 / 0.25 grid.
                                        Case 4
                                            minx = 1.0#
                                            xmax = 1.0#
                                            MyG(ItemInterval).MajorGridX = 0.5
                                            MyG(ItemInterval).MinorGridX = 0.25
                                            drU = "(" & MyInfo.UnitS & ")"
                                        Case Is >= 2
                                            minx = 10.0#
                                            xmax = 10.0#
                                            MyG(ItemInterval).MajorGridX = 50
                                            MyG(ItemInterval).MinorGridX = 10
                                            drU = "(" & MyInfo.UnitS & ")"
                                    End Select
                                    If (LangNumber <> 1) Then
                                        drU = "Su.calc " & drU
                                    Else
                                        drU = "Su.calc " & drU
                                    End If

                                End If


                                ' The Su range uses active and passive values from both sides. The
                                ' left values are negated into the minimum and the right values go
                                ' directly into the maximum.
                                Dim n5 As Integer = Wres(Yi).SpLI.GetUpperBound(0)

                                For i = 0 To n5
                                    If (MyDrawMyResults(36) = True) Then
                                        minMinN = Wres(Yi).SpLI(i).Tshear_A(MyN)
                                        minx = Math.Min(-minMinN, minx)
                                        minMinN = Wres(Yi).SpLJ(i).Tshear_A(MyN)
                                        minx = Math.Min(-minMinN, minx)

                                        minMinN = Wres(Yi).SpLI(i).Tshear_P(MyN)
                                        minx = Math.Min(-minMinN, minx)
                                        minMinN = Wres(Yi).SpLJ(i).Tshear_P(MyN)
                                        minx = Math.Min(-minMinN, minx)

                                        maxx = Wres(Yi).SpRI(i).Tshear_A(MyN)
                                        xmax = Math.Max(maxx, xmax)
                                        maxx = Wres(Yi).SpRJ(i).Tshear_A(MyN)
                                        xmax = Math.Max(maxx, xmax)

                                        maxx = Wres(Yi).SpRI(i).Tshear_P(MyN)
                                        xmax = Math.Max(maxx, xmax)
                                        maxx = Wres(Yi).SpRJ(i).Tshear_P(MyN)
                                        xmax = Math.Max(maxx, xmax)
                                    End If
                                Next

                        End Select
                        ' A positive minimum is mirrored to its negative, so the axis always
                        ' reaches at or below zero.
                        If (minx > 0) Then minx = -minx

                        ' Rounds the minimum down to a whole number of major grid steps below
                        ' zero. With a grid of 10, -37 becomes -40, while -40 stays as it is.
                        If (-Int(Math.Abs(minx / MyG(ItemInterval).MajorGridX)) * MyG(ItemInterval).MajorGridX <> minx) Then
                            minx = -Int(Math.Abs(minx / MyG(ItemInterval).MajorGridX)) * MyG(ItemInterval).MajorGridX - MyG(ItemInterval).MajorGridX
                        Else
                            minx = -Int(Math.Abs(minx / MyG(ItemInterval).MajorGridX)) * MyG(ItemInterval).MajorGridX
                        End If

                        ' Rounds the maximum up to a grid multiple using Int, which floors. With a
                        ' grid of 10, 23 becomes 30, and -5 becomes 0.
                        If (Int(xmax / MyG(ItemInterval).MajorGridX) * MyG(ItemInterval).MajorGridX <> xmax) Then
                            xmax = Int(xmax / MyG(ItemInterval).MajorGridX) * MyG(ItemInterval).MajorGridX + MyG(ItemInterval).MajorGridX
                        Else
                            xmax = Int(xmax / MyG(ItemInterval).MajorGridX) * MyG(ItemInterval).MajorGridX
                        End If

                        ' Caps the axis at 10 major divisions. The grid is doubled and both bounds
                        ' re-snapped until the cap holds. For example, -40 to 90 on a grid of 10
                        ' is 13 divisions; a grid of 20 gives -40 to 100, which is 7.
                        If ((xmax - minx) / MyG(ItemInterval).MajorGridX > 10) Then

                            Do While ((xmax - minx) / MyG(ItemInterval).MajorGridX > 10)
                                MyG(ItemInterval).MajorGridX *= 2.0#
                                MyG(ItemInterval).MinorGridX *= 2.0#
                                If (-Int(Math.Abs(minx / MyG(ItemInterval).MajorGridX)) * MyG(ItemInterval).MajorGridX <> minx) Then
                                    minx = -Int(Math.Abs(minx / MyG(ItemInterval).MajorGridX)) * MyG(ItemInterval).MajorGridX - MyG(ItemInterval).MajorGridX
                                Else
                                    minx = -Int(Math.Abs(minx / MyG(ItemInterval).MajorGridX)) * MyG(ItemInterval).MajorGridX
                                End If

                                If (Int(xmax / MyG(ItemInterval).MajorGridX) * MyG(ItemInterval).MajorGridX <> xmax) Then
                                    xmax = Int(xmax / MyG(ItemInterval).MajorGridX) * MyG(ItemInterval).MajorGridX + MyG(ItemInterval).MajorGridX
                                Else
                                    xmax = Int(xmax / MyG(ItemInterval).MajorGridX) * MyG(ItemInterval).MajorGridX
                                End If
                            Loop
                        End If

                        ' The snapped bounds are stored on the slot and define the value range
                        ' DrawXAxis draws.
                        MyG(ItemInterval).Xmax = xmax
                        MyG(ItemInterval).Xmin = minx

                        ' The vertical grid and elevation title follow the unit system: 10 / 2 in
                        ' feet for system 1, and 2 / 0.5 in the project length unit otherwise.
                        Select Case MyInfo.UnitSystem
                            Case 1
                                MyG(ItemInterval).MajorGridY = 10
                                MyG(ItemInterval).MinorGridY = 2
                                MyG(ItemInterval).Ytitle = "Z(ft)"
                            Case Is >= 2
                                MyG(ItemInterval).MajorGridY = 2
                                MyG(ItemInterval).MinorGridY = 0.5
                                MyG(ItemInterval).Ytitle = "Z (" & MyInfo.UnitL & ")"

                        End Select

                        ' The pens and tick flags below give every axis the same look, regardless
                        ' of result type.
                        MyG(ItemInterval).XaxisPen = New Pen(Color.Black)
                        MyG(ItemInterval).XaxisPen.Width = 1

                        MyG(ItemInterval).UseAutoScale = False
                        MyG(ItemInterval).MajorGridPenX = New Pen(Color.DarkGray)
                        MyG(ItemInterval).MajorGridPenX.Width = 1
                        MyG(ItemInterval).MajorGridPenY = New Pen(Color.LightGray)
                        MyG(ItemInterval).MajorGridPenY.Width = 1
                        MyG(ItemInterval).MinorGridPenX = New Pen(Color.LightGray)
                        MyG(ItemInterval).MinorGridPenX.Width = 1
                        MyG(ItemInterval).MinorGridPenY = New Pen(Color.DarkGray)
                        MyG(ItemInterval).MinorGridPenY.Width = 1
                        MyG(ItemInterval).LegendLocate = 3


                        MyG(ItemInterval).ShowLegend = True

                        MyG(ItemInterval).TickSizeX = 8
                        MyG(ItemInterval).TickSizeY = 10

                        MyG(ItemInterval).UseMajorGridX = True
                        MyG(ItemInterval).UseMajorGridY = True
                        MyG(ItemInterval).UseMajorTickX = True
                        MyG(ItemInterval).UseMajorTickY = True
                        MyG(ItemInterval).UseMinorGridX = False
                        MyG(ItemInterval).UseMinorGridY = False
                        MyG(ItemInterval).UseMinorTickX = True
                        MyG(ItemInterval).UseMinorTickY = False


                        MyG(ItemInterval).Xtitle = drU
                        ' Every slot takes the global vertical scale and elevation limits, so the
                        ' diagrams line up with the cross-section drawing.
                        MyG(ItemInterval).ScaleY = yScale
                        MyG(ItemInterval).UseAutoScale = False
                        MyG(ItemInterval).ReverseX = False

                        MyG(ItemInterval).Ymax = MyGS.Ymax
                        MyG(ItemInterval).Ymin = MyGS.Ymin

                        ' In the overlay layout, the scale fits both sides. The left room (Xs -
                        ' deltaS) is divided by |minx|, the right room by |xmax|, and the smaller
                        ' result times 0.75 is used. A zero bound yields an infinite ratio, so the
                        ' other side decides.
                        If (StackType = 0) Then
                            Try
                                minMinN = (Xs - deltaS) / Math.Abs(minx)
                                maxx = (cX - (Xs - deltaS)) / Math.Abs(xmax)
                            Catch exc As Exception
                                minMinN = 10
                                maxx = 10
                            End Try
                            MyG(ItemInterval).ScaleX = Math.Min(minMinN, maxx) * 0.75
                        Else
                            ' In stacked layouts, the scale spreads the full value span over
                            ' Xostart pixels, with the span floored at 1. For example, Xostart 87
                            ' over a span of 140 gives about 0.62 pixels per unit.
                            minMinN = Math.Max(Math.Abs(minx) + Math.Abs(xmax), 1)
                            MyG(ItemInterval).ScaleX = Xostart / minMinN

                        End If
                        ' With a custom result scale, the deflection axis uses DpiX / 2.54 (pixels
                        ' per centimetre) divided by the user scale. Unit systems above 1 apply
                        ' their conversion factor on top.
                        If (AxType(ItemInterval) = 3 AndAlso OptionSetCustomResultScale) Then
                            MyG(ItemInterval).ScaleX = g.DpiX / 2.54 / CustomResultUserScale
                            If DS.ProjectInfo.UnitSystem > 1 Then MyG(ItemInterval).ScaleX *= (UnitConvert(DS.ProjectInfo.UnitSystem - 1).Dx / 2.54)
                        End If

                        ' The slot is marked as set, so the next wall scanned widens this range
                        ' instead of resetting its defaults.
                        AxisSet(ItemInterval) = True

                        ' A supplied base array overrides the computed scales slot by slot; the
                        ' calls in this class do not pass one.
                        If Not MyGbase Is Nothing Then
                            MyG(ItemInterval).ScaleX = MyGbase(ItemInterval).ScaleX
                        End If

                    Next

                    ' The ranges are cleared before the next slot, whose defaults are applied by
                    ' its first wall.
                    minx = 0.0#
                    xmax = 0.0#

                Next
            End If

            ' Axes are drawn starting 30 pixels above the wall top.
            ystart -= 30


            ' In the overlay layout, each axis is placed so its zero falls on the wall's pixel
            ' position. Successive axes stack 50 pixels upward.
            If (StackType = 0) Then

                For n3 = 0 To MajGrid
                    MyG(n3).CustomLocateZeroX = False
                    ' The left end sits |Xmin| × ScaleX to the left of the wall. For example, a
                    ' wall at pixel 300 with Xmin -40 and ScaleX 3.9 gives c1 = 144.
                    c1 = Xo + (Wres(Windex).RES.x - MyGS.Xmin) * xmin - Math.Abs(MyG(n3).Xmin) * MyG(n3).ScaleX
                    DrawXAxis(g, c1, ystart, MyG(n3), MyFontTitle, MyFont)

                    ystart -= 50
                Next


            Else

                ' Stacked axes share the row ystart and are placed side by side. CustomLocation.X
                ' stores each axis's zero pixel, and the drawers use it when CustomLocateZeroX is
                ' set.
                If (OptionUseCustomResultPositions = False) Then

                    Select Case StackType
                        Case -1
                            ' In the left layout, slot n3 starts (n3 + 1) × (Xostart + colX)
                            ' pixels left of the wall. For example, Xs = 500 with Xostart = 87
                            ' puts slot 0 at 363 and slot 1 at 226.
                            Xs = Xo + (Wres(Windex).RES.x - MyGS.Xmin) * xmin

                            For n3 = 0 To MajGrid
                                c1 = Xs - Xostart * (n3 + 1) - colX - colX * n3
                                MyG(n3).CustomLocateZeroX = True
                                MyG(n3).CustomLocation.X = c1 + Math.Abs(MyG(n3).Xmin) * MyG(n3).ScaleX
                                DrawXAxis(g, c1, ystart, MyG(n3), MyFontTitle, MyFont)
                            Next
                        Case 1

                            For n3 = 0 To MajGrid
                                ' In the right layout, slots march rightward from Xs plus
                                ' FineDelta, each step being Xostart + colX pixels.
                                c1 = Xs + FineDelta + Xostart * n3 + colX + colX * n3
                                MyG(n3).CustomLocateZeroX = True
                                MyG(n3).CustomLocation.X = c1 + Math.Abs(MyG(n3).Xmin) * MyG(n3).ScaleX
                                DrawXAxis(g, c1, ystart, MyG(n3), MyFontTitle, MyFont)
                            Next
                    End Select
                Else
                    Select Case StackType
                        Case -1
                            ' With custom positions, the left-stacked axes start from a user X
                            ' position plus colX. The second wall uses its own user position.
                            Xs = Xo + (PositionLeftWallResultsX - MyGS.Xmin) * xmin + colX


                            If (Windex = 1) Then Xs = Xo + (PositionRightWallResultsX - MyGS.Xmin) * xmin

                            For n3 = 0 To MajGrid
                                c1 = Xs - Xostart * (n3 + 1) - colX - colX * n3
                                MyG(n3).CustomLocateZeroX = True
                                MyG(n3).CustomLocation.X = c1 + Math.Abs(MyG(n3).Xmin) * MyG(n3).ScaleX
                                DrawXAxis(g, c1, ystart, MyG(n3), MyFontTitle, MyFont)
                            Next
                        Case 1

                            ' In the right-stacked custom layout, the reference point comes from
                            ' the same user positions minus colX, and FineDelta is added per slot
                            ' below.
                            Xs = (PositionLeftWallResultsX - MyGS.Xmin) * xmin - colX

                            If (Windex = 1) Then Xs = (PositionRightWallResultsX - MyGS.Xmin) * xmin - colX
                            For n3 = 0 To MajGrid
                                c1 = Xs + FineDelta + Xostart * n3 + colX + colX * n3
                                MyG(n3).CustomLocateZeroX = True
                                MyG(n3).CustomLocation.X = c1 + Math.Abs(MyG(n3).Xmin) * MyG(n3).ScaleX
                                DrawXAxis(g, c1, ystart, MyG(n3), MyFontTitle, MyFont)
                            Next
                    End Select
                End If
            End If


        End Sub


        'Calcola e disegna le pressioni di coazione laterali, viene chiamata per ogni sigola parete
        Public Shared Sub Draw_SurchargeStresses(ByRef g As Graphics, ByVal MyN As Integer,
                         ByRef MyWW As WallResults, ByRef MyG As GraphSetting, ByVal SCLDraw As Double,
                         ByVal Xo As Double, ByVal Yo As Double, ByRef MyGS As GraphSetting,
                         ByRef MyFont As Font, ByRef MyI As ProjectInformation)

            Dim g1 As Integer
            Dim MyPen As New Pen(Color.Black)

            MyPen.Width = 2

            Dim MyBrush As New SolidBrush(Color.Black)
            Dim MyBrush1 As New SolidBrush(Color.Black)
            Dim Mys As String, decF As Integer

            ' The unit label and decimal count follow the unit system: ksf with 3 decimals for
            ' system 1, and the project stress unit with 2 decimals for higher systems.
            If (MyI.UnitSystem = 1) Then
                Mys = "ksf"
                decF = 3
            ElseIf MyI.UnitSystem >= 2 Then
                Mys = MyI.UnitS
                decF = 2
            End If

            ' Nothing is drawn unless the slot's Y axis is reversed, which the axis settings here
            ' are expected to have.
            If (MyG.ReverseY) Then
                Dim g2 As Integer = (MyWW.RES.M.GetUpperBound(0) * 2) + 1

                Dim X(g2, 0), Y(g2) As Double
                Dim g3 As Integer

                For g1 = 0 To MyWW.RES.M.GetUpperBound(0)
                    g3 = g1 * 2
                    X(g3, 0) = MyWW.QpresI(g1, MyN)
                    X(g3 + 1, 0) = MyWW.QpresJ(g1, MyN)
                    Y(g3) = MyWW.RES.EL(g1)
                    Y(g3 + 1) = MyWW.RES.EL(g1)
                Next


                ' The scale is passed negated, matching the sign convention used when the
                ' surcharge range was computed.
                MODgraphs.Draw_NewSinglePointGraph(g, 0, X, Y, 1.0#, MyG, DrawResultsSettings(7), -SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, Mys, 2, DrawResultsSettings(7).MyFillBrush, True, MyGS, decF, MyFont)
            End If
        End Sub

        'Calcola e disegna le pressioni del terreno (Lateral Soil Pressures) sulla parete
        Public Shared Sub Draw_LateralStresses(ByRef g As Graphics, ByVal MyN As Integer,
                                           ByRef MyWW As WallResults, ByRef MyG As GraphSetting, ByVal SCLDraw As Double,
                                           ByVal Xo As Double, ByVal Yo As Double, ByRef MyGS As GraphSetting,
                                           ByRef MyFont As Font, ByRef ST As Stage, ByRef MyI As ProjectInformation)


            Dim g1 As Integer, g3 As Integer
            Dim MyPen As New Pen(Color.Black)

            MyPen.Width = 2

            Dim MyBrush As New SolidBrush(Color.Black)
            Dim MyBrush1 As New SolidBrush(Color.Black)

            Dim xMGLeft As Integer
            Dim Yscale As Double, Mys As String

            ' Despite its name, Yscale holds the horizontal ScaleX; it is used only for the unused
            ' left-edge pixel below.
            Yscale = MyG.ScaleX

            Dim decF As Integer

            ' Like the other pressure drawers, this one draws nothing unless the slot's Y axis is
            ' reversed.
            If (MyG.ReverseY) Then

                xMGLeft = Xo + (MyWW.RES.x - MyG.Xmin) * Yscale

                If (MyI.UnitSystem = 1) Then
                    Mys = "ksf"
                    decF = 3
                Else
                    Mys = MyI.UnitS
                    decF = 1
                End If

                Dim N = (MyWW.RES.M.GetUpperBound(0) * 2) + 1
                Dim X(N, 0) As Double, Y(N) As Double
                Dim CENTERS As Integer
                For g1 = 0 To MyWW.RES.M.GetUpperBound(0)
                    g3 = g1 * 2
                    ' Left-side pressures are negated so they plot on the negative side, matching
                    ' how Draw_MyXaxis built the pressure range.
                    X(g3, 0) = -MyWW.SpLI(g1).R(MyN)
                    X(g3 + 1, 0) = -MyWW.SpLJ(g1).R(MyN)
                    Y(g3) = MyWW.RES.EL(g1)
                    Y(g3 + 1) = MyWW.RES.EL(g1)
                Next

                ' CENTERS is a point index derived from the stage's iExc row. For example, iExc =
                ' 6 gives (6 - 1) × 2 = 10. Pressure methods 0, 1, 8 and 9 set it to -1, and
                ' method 4 uses iExc × 2, so 12 here.
                CENTERS = MyWW.RES.iExc(MyN) - 1
                CENTERS *= 2

                If (ST.Drive_PressureMethod = 0) Or (ST.Drive_PressureMethod = 8) Or (ST.Drive_PressureMethod = 1) Or (ST.Drive_PressureMethod = 9) Then CENTERS = -1
                If (ST.Drive_PressureMethod = 4) Then
                    CENTERS = MyWW.RES.iExc(MyN)
                    CENTERS *= 2
                End If


                ' The left side is drawn first; the same Y array and CENTERS are reused for the
                ' right side.
                Draw_NewSinglePointGraph_WithMaxAboveI(g, 0, X, Y, 1.0#, MyG, DrawResultsSettings(0), SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, Mys, 2, DrawResultsSettings(0).MyFillBrush, True, MyGS, decF, MyFont, CENTERS)


                ' The right-side values overwrite X in place and are not negated.
                For g1 = 0 To MyWW.RES.M.GetUpperBound(0)
                    g3 = g1 * 2
                    X(g3, 0) = MyWW.SpRI(g1).R(MyN)
                    X(g3 + 1, 0) = MyWW.SpRJ(g1).R(MyN)
                Next

                Draw_NewSinglePointGraph_WithMaxAboveI(g, 0, X, Y, 1.0#, MyG, DrawResultsSettings(0), SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, Mys, 2, DrawResultsSettings(0).MyFillBrush, True, MyGS, decF, MyFont, CENTERS)

            End If


        End Sub


        'Calcola e disegna le pressioni del terreno (Lateral Soil Pressures) sulla parete +coazione
        Public Shared Sub Draw_LateralStressesTotal(ByRef g As Graphics, ByVal MyN As Integer, ByRef MyWW As WallResults, ByRef MyG As GraphSetting, ByVal SCLDraw As Double,
                                           ByVal Xo As Double, ByVal Yo As Double, ByRef MyGS As GraphSetting, ByRef MyFont As Font, ByRef ST As Stage, ByRef MyI As ProjectInformation)



            Dim g1 As Integer, g3 As Integer
            Dim MyPen As New Pen(Color.Black)

            MyPen.Width = 2

            Dim MyBrush As New SolidBrush(Color.Black)
            Dim MyBrush1 As New SolidBrush(Color.Black)

            Dim Mys As String

            Dim decF As Integer

            If (MyG.ReverseY) Then

                If (MyI.UnitSystem = 1) Then
                    Mys = "ksf"
                    decF = 3
                Else
                    Mys = MyI.UnitS
                    decF = 1
                End If

                Dim N = (MyWW.RES.M.GetUpperBound(0) * 2) + 1
                Dim X(N, 0) As Double, Y(N) As Double
                Dim CENTERS As Integer

                For g1 = 0 To MyWW.RES.M.GetUpperBound(0)
                    g3 = g1 * 2
                    ' These are the same steps as Draw_LateralStresses but with the Sht values,
                    ' drawn with style 40 and the fill brush of style 0.
                    X(g3, 0) = -MyWW.SpLI(g1).Sht(MyN)
                    X(g3 + 1, 0) = -MyWW.SpLJ(g1).Sht(MyN)
                    Y(g3) = MyWW.RES.EL(g1)
                    Y(g3 + 1) = MyWW.RES.EL(g1)
                Next

                ' CENTERS is derived from iExc and the pressure method in the same way as for the
                ' lateral stresses.
                CENTERS = MyWW.RES.iExc(MyN) - 1
                CENTERS *= 2

                If (ST.Drive_PressureMethod = 0) Or (ST.Drive_PressureMethod = 8) Or (ST.Drive_PressureMethod = 1) Or (ST.Drive_PressureMethod = 9) Then CENTERS = -1
                If (ST.Drive_PressureMethod = 4) Then
                    CENTERS = MyWW.RES.iExc(MyN)
                    CENTERS *= 2
                End If

                ' The left side is drawn first; the X array is then refilled with the unnegated
                ' right-side values and drawn again with the same settings.
                Draw_NewSinglePointGraph_WithMaxAboveI(g, 0, X, Y, 1.0#, MyG, DrawResultsSettings(ResultsLateralStressesTotal), SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, Mys, 2, DrawResultsSettings(0).MyFillBrush, True, MyGS, decF, MyFont, CENTERS)


                For g1 = 0 To MyWW.RES.M.GetUpperBound(0)
                    g3 = g1 * 2
                    X(g3, 0) = MyWW.SpRI(g1).Sht(MyN)
                    X(g3 + 1, 0) = MyWW.SpRJ(g1).Sht(MyN)
                Next

                Draw_NewSinglePointGraph_WithMaxAboveI(g, 0, X, Y, 1.0#, MyG, DrawResultsSettings(ResultsLateralStressesTotal), SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, Mys, 2, DrawResultsSettings(0).MyFillBrush, True, MyGS, decF, MyFont, CENTERS)

            End If


        End Sub


        'Calcola e disegna le pressioni di stress in condizione sismica
        Public Shared Sub Draw_SeismicStresses(ByRef g As Graphics, ByVal MyN As Integer,
                                           ByRef MyWW As WallResults, ByRef MyG As GraphSetting, ByVal SCLDraw As Double,
                                           ByVal Xo As Double, ByVal Yo As Double, ByRef MyGS As GraphSetting,
                                           ByRef MyFont As Font, ByRef MyI As ProjectInformation)

            Dim g1 As Integer, g3 As Integer

            Dim MyPen As New Pen(Color.DarkGoldenrod)

            MyPen.Width = 2

            Dim MyBrush As New SolidBrush(Color.Black)
            Dim MyBrush1 As New SolidBrush(Color.Black)

            ' Unlike most pressure drawers, this one builds its arrays and draws without checking
            ' ReverseY.
            Dim N = (MyWW.RES.M.GetUpperBound(0) * 2) + 1
            Dim X(N, 0) As Double, Y(N) As Double

            Dim Mys As String, decF As Integer
            If (MyI.UnitSystem = 1) Then
                Mys = "ksf"
                decF = 3
            Else
                Mys = MyI.UnitS
                decF = 1
            End If

            For g1 = 0 To MyWW.RES.M.GetUpperBound(0)
                g3 = g1 * 2
                X(g3, 0) = MyWW.EQI(g1, MyN)
                X(g3 + 1, 0) = MyWW.EQJ(g1, MyN)
                Y(g3) = MyWW.RES.EL(g1)
                Y(g3 + 1) = MyWW.RES.EL(g1)
            Next

            ' The scale is passed negated, matching the negated bounds used for seismic values in
            ' Draw_MyXaxis.
            MODgraphs.Draw_NewSinglePointGraph(g, 0, X, Y, 1.0#, MyG, DrawResultsSettings(23), -SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, Mys, 2, DrawResultsSettings(23).MyFillBrush, True, MyGS, decF, MyFont)


        End Sub

        'Calcola e disegna il taglio +gli stress capacity REINFORCED CONCRETE
        Public Shared Sub Draw_Shear(ByRef g As Graphics, ByVal MyN As Integer,
                                           ByRef MyWW As WallResults, ByRef MyG As GraphSetting, ByVal SCLDraw As Double,
                                           ByVal Xo As Double, ByVal Yo As Double, ByRef MyGS As GraphSetting,
                                           ByRef MyFont As Font, ByRef UseSprings As Boolean, ByRef MyI As ProjectInformation)


            Dim g1 As Integer, g3 As Integer
            Dim MyPen As New Pen(Color.DarkBlue)
            MyPen.Width = 2



            Dim MyBrush As New SolidBrush(Color.Black)
            Dim MyBrush1 As New SolidBrush(Color.Black)
            Dim Yscale As Double, Xscale As Double

            ' The names are swapped: Yscale holds the horizontal ScaleX in pixels per unit, and
            ' Xscale holds the vertical ScaleY.
            Yscale = MyG.ScaleX
            Xscale = MyG.ScaleY

            Dim xMaxL As Double, xMaxR As Double, jL As Integer, jR As Integer
            Dim MaxShear = False
            Dim tH As String


            Dim N = (MyWW.RES.M.GetUpperBound(0) * 2) + 1
            Dim X(N, 0) As Double, Y(N) As Double

            ' The left and right capacities are copied to both points of each node, so the
            ' capacity steps line up with the shear steps.
            Dim XcapL(N, 0) As Double, XcapR(N, 0) As Double
            Dim Ibool(N, 0) As Boolean


            Dim g9 As String = MyI.UnitF & "/" & MyI.UnitL

            For g1 = 0 To MyWW.RES.M.GetUpperBound(0)
                g3 = g1 * 2

                X(g3, 0) = MyWW.RES.VI(g1, MyN)
                X(g3 + 1, 0) = MyWW.RES.VJ(g1, MyN)
                Y(g3) = MyWW.RES.EL(g1)
                Y(g3 + 1) = MyWW.RES.EL(g1)
                XcapL(g3, 0) = MyWW.RES.VultL(g1, MyN)
                XcapL(g3 + 1, 0) = XcapL(g3, 0)

                XcapR(g3, 0) = MyWW.RES.VultR(g1, MyN)
                XcapR(g3 + 1, 0) = XcapR(g3, 0)

                ' The DoNotUseBaseWall flags travel with each point pair. The callee receives them
                ' through the final argument.
                Ibool(g3, 0) = MyWW.RES.DoNotUseBaseWall(g1, MyN)
                Ibool(g3 + 1, 0) = MyWW.RES.DoNotUseBaseWall(g1, MyN)
            Next
            ' With springs, MaxShear is set for the main shear graph call.
            If (UseSprings) Then MaxShear = True

            ' The shear graph gets S as its divisor argument and the stepped capacity arrays for
            ' comparison.
            MODgraphs.Draw_NewSinglePointGraph(g, 0, X, Y, MyWW.S, MyG, DrawResultsSettings(9), SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, g9, DrawResultsSettings(9).CustomType, DrawResultsSettings(9).MyFillBrush, False, MyGS, 1, XcapL, XcapR, MyFont, MaxShear, Ibool)

            ' With capacities shown, the capacity lines are drawn as two polylines, one on each
            ' side of the wall's zero line.
            If (Show_CapacityV) Then

                If (Show_MinMax = True) Then

                    ' Searches for the smallest capacities using a 1e9 sentinel. The names cross
                    ' over: xMaxL holds the smallest right capacity at index jR, and xMaxR the
                    ' smallest left capacity at index jL.
                    xMaxL = 1000000000
                    xMaxR = 1000000000
                    jL = 0
                    jR = 0

                    ' The search runs to Nd(), the same range used by the envelope and ratio
                    ' drawers.
                    For j = 0 To MyWW.Nd()
                        If (MyWW.RES.VultR(j, MyN) < xMaxL) Then
                            xMaxL = MyWW.RES.VultR(j, MyN) : jR = j
                        End If
                        If (MyWW.RES.VultL(j, MyN) < xMaxR) Then
                            xMaxR = MyWW.RES.VultL(j, MyN) : jL = j
                        End If
                    Next
                End If

                MyPen.Color = Color.DarkRed

                ' The zero line is the wall's pixel position, or the stacked axis zero stored by
                ' Draw_MyXaxis when CustomLocateZeroX is set.
                Dim Xo1 As Integer = Xo + (MyWW.RES.x - MyG.Xmin) * Yscale
                If (MyGS.CustomLocateZeroX = True) Then Xo1 = MyGS.CustomLocation.X
                Dim xc1 As Integer = Xo1
                Dim xc2 As Integer
                Dim yc1 As Integer = Yo + (MyG.Ymax - MyWW.RES.Top) * Xscale
                ' The polylines start at the wall top, offset by the first row's capacities. For
                ' example, VultL = 200 with S = 2 and SCLDraw 0.5 puts the left start 50 pixels
                ' left of zero.
                Dim a0 As Integer = xc1 - MyWW.RES.VultL(0, MyN) / MyWW.S * SCLDraw
                Dim b0 As Integer = xc1 + MyWW.RES.VultR(0, MyN) / MyWW.S * SCLDraw

                Dim b1, yd As Integer


                Try
                    Dim j1 As Integer = MyWW.RES.M.GetUpperBound(0)
                    ' Each row adds a segment from the previous point to this row's capacity
                    ' point. The running ends a0 and b0 then move to the new points.
                    For j = 0 To j1
                        yd = Yo + (MyG.Ymax - MyWW.RES.EL(j)) * Xscale
                        xc1 = Xo1 - MyWW.RES.VultL(j, MyN) / MyWW.S * SCLDraw
                        xc2 = Xo1 + MyWW.RES.VultR(j, MyN) / MyWW.S * SCLDraw

                        g.DrawLine(MyPen, a0, yc1, xc1, yd)
                        g.DrawLine(MyPen, b0, yc1, xc2, yd)

                        yc1 = yd
                        a0 = xc1
                        b0 = xc2
                    Next
                Catch exc As Exception

                End Try

                ' Labels for the smallest capacities are drawn in red; a value that is not
                ' positive gets no label.
                If (Show_MinMax = True) Then

                    b0 = Xo + (MyWW.RES.x - MyG.Xmin) * Yscale
                    If (MyGS.CustomLocateZeroX = True) Then b0 = MyGS.CustomLocation.X

                    tH = MyI.UnitF & "/" & MyI.UnitL
                    MyBrush.Color = Color.Red

                    ' A label on the top row is shifted 7 pixels down so it stays below the axis.
                    If (xMaxL > 0) Then
                        yd = Yo + (MyG.Ymax - MyWW.RES.EL(jR)) * Xscale
                        If (jR = 0) Then yd += 7
                        ' Subtracting a negated offset places the right-capacity label to the
                        ' right of zero.
                        xc1 = b0 - -xMaxL / MyWW.S * SCLDraw
                        g.DrawString(Math.Round(xMaxL / MyWW.S, 1) & " " & tH, MyFont, MyBrush, xc1 + 5, yd - 7)
                    End If

                    ' The left-capacity label is right-aligned: its measured width plus 5 pixels
                    ' is subtracted from its position.
                    If (xMaxR > 0) Then
                        yd = Yo + (MyG.Ymax - MyWW.RES.EL(jL)) * Xscale
                        If (jL = 0) Then yd += 7
                        Dim t3 As String = Math.Round(xMaxR / MyWW.S, 1) & " " & tH
                        ' MeasureString is limited to 100 pixels of width, and the resulting size
                        ' is rounded to whole pixels.
                        Dim Wd() As SizeF = {g.MeasureString(t3, MyFont, 100)}
                        Dim Wds = Wd(0).ToSize()

                        b1 = Wds.Width
                        xc2 = b0 - xMaxR / MyWW.S * SCLDraw - b1 - 5
                        g.DrawString(t3, MyFont, MyBrush, xc2, yd - 7)
                    End If
                End If

            End If

        End Sub

        Public Shared Sub Draw_ShearEnvelope(ByRef g As Graphics, ByRef MyWW As WallResults, ByRef MyG As GraphSetting, ByVal SCLDraw As Double,
                                           ByVal Xo As Double, ByVal Yo As Double, ByRef MyGS As GraphSetting,
                                           ByRef MyFont As Font, ByRef ShowMaxMinB As Boolean, ByRef UseSprings As Boolean, ByRef MyI As ProjectInformation)


            Dim g1 As Integer
            Dim MyPen As New Pen(Color.DarkBlue)

            MyPen.Width = 2


            Dim MyBrush As New SolidBrush(Color.Black)
            Dim MyBrush1 As New SolidBrush(Color.Black)
            Dim UseLine As Boolean, ncnt As Integer = 1

            Try

                ' The line setting of style 9 is saved and turned off for the envelope curves,
                ' then restored after the Try so the regular shear diagram keeps its setting.
                UseLine = ModMain.DrawResultsSettings(9).UseLine
                ModMain.DrawResultsSettings(9).UseLine = False


                Dim NN = (MyWW.RES.M.GetUpperBound(0) * 2) + 1
                Dim X(NN, 0) As Double, Y(NN) As Double

                Dim Mys = MyI.UnitF & "/" & MyI.UnitL
                Dim g3 As Integer

                ' The positive envelope fills the paired-point arrays. The row count comes from
                ' VJenvP, while the arrays are sized from M.
                For g1 = 0 To MyWW.RES.VJenvP.GetUpperBound(0)
                    g3 = g1 * 2
                    X(g3, 0) = MyWW.RES.VIenvP(g1)
                    X(g3 + 1, 0) = MyWW.RES.VJenvP(g1)
                    Y(g3) = MyWW.RES.EL(g1)
                    Y(g3 + 1) = MyWW.RES.EL(g1)
                Next

                Dim ST As Boolean = False

                If (UseSprings) Then ST = True

                ' The envelopes are drawn with the capacity arrays and S as divisor, like the
                ' stage diagram.
                MODgraphs.Draw_NewSinglePointGraph(g, 0, X, Y, MyWW.S, MyG, DrawResultsSettings(9), SCLDraw, MyWW.RES.x, Xo, Yo, ShowMaxMinB, Mys, ncnt, DrawResultsSettings(9).MyFillBrush, False, MyGS, 1, MyWW.RES.VultL, MyWW.RES.VultR, MyFont, ST)

                ' The negative envelope refills X over the same row range and reuses the Y array
                ' built above.
                For g1 = 0 To MyWW.RES.VJenvP.GetUpperBound(0)
                    g3 = g1 * 2
                    X(g3, 0) = MyWW.RES.VIenvN(g1)
                    X(g3 + 1, 0) = MyWW.RES.VJenvN(g1)

                Next

                MODgraphs.Draw_NewSinglePointGraph(g, 0, X, Y, MyWW.S, MyG, DrawResultsSettings(9), SCLDraw, MyWW.RES.x, Xo, Yo, ShowMaxMinB, Mys, ncnt, DrawResultsSettings(9).MyFillBrush, False, MyGS, 1, MyWW.RES.VultL, MyWW.RES.VultR, MyFont, ST)


            Catch exc As Exception

            End Try

            ' This runs after the Try block, so the line setting is restored even when drawing
            ' throws.
            ModMain.DrawResultsSettings(9).UseLine = UseLine


        End Sub

        Public Shared Sub Draw_ShearEnvelopeGlobal(ByRef g As Graphics, ByRef MyWW As WallResults, ByRef MyG As GraphSetting, ByVal SCLDraw As Double,
                                           ByVal Xo As Double, ByVal Yo As Double, ByRef MyGS As GraphSetting,
                                           ByRef MyFont As Font, ByRef ShowMaxMinB As Boolean, ByRef DS As DesignSection)

            Dim g1 As Integer
            Dim MyPen As New Pen(Color.DarkBlue)

            MyPen.Width = 2

            Dim MyBrush As New SolidBrush(Color.Black)
            Dim MyBrush1 As New SolidBrush(Color.Black)
            Dim UseLine As Boolean, ncnt As Integer = 1

            Try

                ' The line setting is saved and restored the same way as in Draw_ShearEnvelope,
                ' around the global envelopes.
                UseLine = ModMain.DrawResultsSettings(9).UseLine
                ModMain.DrawResultsSettings(9).UseLine = False


                Dim NN = (MyWW.RES.M.GetUpperBound(0) * 2) + 1
                Dim X(NN, 0) As Double, Y(NN) As Double
                Dim Mys = DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL

                Dim ST As Boolean = False

                ' With springs, ST passes True to both global envelope calls regardless of the
                ' ShowMaxMinB value.
                If (DS.UseSprings) Then ST = True
                Dim g3 As Integer
                For g1 = 0 To MyWW.RES.VJenvGlobalP.GetUpperBound(0)
                    g3 = g1 * 2
                    X(g3, 0) = MyWW.RES.VIenvGlobalP(g1)
                    X(g3 + 1, 0) = MyWW.RES.VJenvGlobalP(g1)
                    Y(g3) = MyWW.RES.EL(g1)
                    Y(g3 + 1) = MyWW.RES.EL(g1)
                Next

                MODgraphs.Draw_NewSinglePointGraph(g, 0, X, Y, MyWW.S, MyG, DrawResultsSettings(9), SCLDraw, MyWW.RES.x, Xo, Yo, ShowMaxMinB, Mys, ncnt, DrawResultsSettings(9).MyFillBrush, False, MyGS, 1, MyWW.RES.VultL, MyWW.RES.VultR, MyFont, ST)

                ' The negative global envelope reuses the Y array from the positive pass. Its row
                ' count comes from VJenvGlobalN.
                For g1 = 0 To MyWW.RES.VJenvGlobalN.GetUpperBound(0)
                    g3 = g1 * 2
                    X(g3, 0) = MyWW.RES.VIenvGlobalN(g1)
                    X(g3 + 1, 0) = MyWW.RES.VJenvGlobalN(g1)
                Next

                MODgraphs.Draw_NewSinglePointGraph(g, 0, X, Y, MyWW.S, MyG, DrawResultsSettings(9), SCLDraw, MyWW.RES.x, Xo, Yo, ShowMaxMinB, Mys, ncnt, DrawResultsSettings(9).MyFillBrush, False, MyGS, 1, MyWW.RES.VultL, MyWW.RES.VultR, MyFont, ST)

            Catch exc As Exception

            End Try

            ' Restored after the Try, so an exception while drawing does not leave style 9 with
            ' its line turned off.
            ModMain.DrawResultsSettings(9).UseLine = UseLine

            MyPen.Dispose()
            MyBrush.Dispose()
            MyBrush1.Dispose()

        End Sub


        'Calcola e disegna il momento flettente+Capacity
        Public Shared Sub Draw_Moment(ByRef g As Graphics, ByVal MyN As Integer,
                                           ByRef MyWW As WallResults, ByRef MyG As GraphSetting, ByVal SCLDraw As Double,
                                           ByVal Xo As Double, ByVal Yo As Double, ByRef ShowStressC As Boolean, ByRef MyGS As GraphSetting, ByRef MyFont As Font, ByRef ST As Stage, ByRef MyI As ProjectInformation)


            Dim g1 As Integer
            Dim MyPen As New Pen(Color.Black)

            MyPen.Width = 2


            Dim MyBrush As New SolidBrush(Color.Black)
            Dim MyBrush1 As New SolidBrush(Color.Black)
            Dim xxy As Double
            ' Yscale holds the horizontal scale and Xscale the vertical one, as in Draw_Shear.
            Dim Yscale As Double = MyG.ScaleX, Xscale As Double = MyG.ScaleY


            Dim SArrayY(,) As Double

            Dim Mys As String, p1 As Integer, p1des As Integer, p2 As Double, p2De As Double
            Dim MyBrushI As New SolidBrush(Color.Blue)
            Dim tH As String
            Dim autoX As Integer = 1

            If (MyG.ReverseY) Then

                ' Finds the largest positive entry (p2 at p1des) and the smallest negative entry
                ' (p2De at p1) of stage MyN. Both start from 0, so an all-positive stage leaves
                ' p2De at 0.
                If (Show_MinMax = True) Then
                    p2 = 0.0#
                    p2De = 0.0#
                    p1 = 0
                    p1des = 0
                    For j = 0 To MyWW.RES.M.GetUpperBound(0)
                        If (MyWW.RES.M(j, MyN) > p2) Then
                            p2 = MyWW.RES.M(j, MyN) : p1des = j
                        End If
                        If (MyWW.RES.M(j, MyN) < p2De) Then
                            p2De = MyWW.RES.M(j, MyN) : p1 = j
                        End If
                    Next
                End If


                Dim MyPath As System.Drawing.Drawing2D.GraphicsPath
                MyPath = New System.Drawing.Drawing2D.GraphicsPath()

                Dim xMGLeft As Integer, xMax As Integer, xd, yd, yu, xx1, xx2 As Integer, n6 As Integer

                ' With ShowStressC set, a strip the width of the wall is coloured per segment by
                ' the ratio of moment to capacity. Flagged rows are skipped.
                If (ShowStressC = True) Then
                    n6 = Xo + (MyWW.RES.x - MyG.Xmin) * Yscale
                    xMGLeft = n6

                    xd = xMGLeft
                    xMax = xMGLeft + MyWW.RES.W * Yscale
                    yd = Yo + (MyG.Ymax - MyWW.RES.EL(0)) * Xscale
                    ' The strip width is at least 1 pixel and each segment at least 3 pixels tall,
                    ' so very thin walls and short segments stay visible.
                    xx2 = Math.Max(MyWW.RES.W * Yscale, 1)
                    For g1 = 1 To MyWW.Nd()
                        yu = Yo + (MyG.Ymax - MyWW.RES.EL(g1)) * Xscale
                        xx1 = Math.Max(yd - yu, 3)
                        If (MyWW.RES.DoNotUseBaseWall(g1, MyN) = False) Then


                            Try
                                ' A non-positive entry is compared against the right capacity and
                                ' a positive one against the left. For example, -40 against a
                                ' capacity of 100 gives 0.4.
                                If (MyWW.RES.M(g1, MyN) <= 0.0#) Then
                                    xxy = Math.Abs(MyWW.RES.M(g1, MyN) / MyWW.RES.MultR(g1, MyN))
                                Else
                                    xxy = Math.Abs(MyWW.RES.M(g1, MyN) / MyWW.RES.MultL(g1, MyN))
                                End If


                                ' interpolatedColor turns the ratio into a fill colour. If
                                ' anything in the Try throws, the segment is painted red.
                                MyBrushI.Color = interpolatedColor(xxy)
                            Catch exc As Exception
                                MyBrushI.Color = Color.Red
                            End Try

                            g.FillRectangle(MyBrushI, xd, yd, xx2, xx1)

                        End If
                        yd = yu
                    Next
                End If


                Mys = MyI.UnitM & "/" & MyI.UnitL

                ' The moment is drawn as one point per row (not paired I/J points), negated,
                ' against the EL array directly.
                ReDim SArrayY(MyWW.RES.M.GetUpperBound(0), 0)


                For g1 = 0 To MyWW.RES.M.GetUpperBound(0)
                    SArrayY(g1, 0) = -MyWW.RES.M(g1, MyN)
                Next

                ' S is passed as the divisor, and the left and right capacity arrays are passed
                ' for the graph to use.
                Draw_NewSinglePointGraph(g, 0, SArrayY, MyWW.RES.EL, MyWW.S, MyG, DrawResultsSettings(8), SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, Mys, DrawResultsSettings(8).CustomType, DrawResultsSettings(8).MyFillBrush, False, MyGS, autoX, MyWW.RES.MultL, MyWW.RES.MultR, MyFont)

                yu = Yo + (MyG.Ymax - MyWW.RES.Top) * Xscale

                xMGLeft = Xo + (MyWW.RES.x - MyG.Xmin) * Yscale


                xMax = Yo + (MyG.Ymax - MyWW.RES.L) * Xscale

                ' With capacities shown, the left and right capacities are drawn as two polylines
                ' around the zero line. With Show_MinMax, red labels mark the smallest values.
                If (Show_CapacityM) Then

                    If (Show_MinMax = True) Then
                        ' Finds the smallest right and left capacities over rows 0 to Nd() using a
                        ' 1e9 sentinel. The right value goes to p2 at p1des and the left to p2De
                        ' at p1.
                        p2 = 1000000000
                        p2De = 1000000000
                        p1 = 0
                        p1des = 0
                        For j = 0 To MyWW.Nd()
                            If (MyWW.RES.MultR(j, MyN) < p2) Then
                                p2 = MyWW.RES.MultR(j, MyN) : p1des = j
                            End If
                            If (MyWW.RES.MultL(j, MyN) < p2De) Then
                                p2De = MyWW.RES.MultL(j, MyN) : p1 = j
                            End If

                        Next
                    End If
                    MyPen.Color = Color.Red

                    n6 = Xo + (MyWW.RES.x - MyG.Xmin) * Yscale
                    If (MyGS.CustomLocateZeroX = True) Then n6 = MyGS.CustomLocation.X
                    xd = n6
                    Dim yi As Integer = 0
                    Try
                        ' The capacity lines start at the first row at or below the wall top, so
                        ' rows above the top are not drawn. If the search throws, yi stays 0.
                        For i = 0 To MyWW.RES.DoNotUseBaseWall.GetUpperBound(0)
                            If (MyWW.RES.EL(i) <= MyWW.RES.Top) Then
                                yi = i : Exit For
                            End If

                        Next
                    Catch exc As Exception
                    End Try
                    ' The first point is offset by that row's capacities divided by S and scaled
                    ' by SCLDraw.
                    yd = Yo + (MyG.Ymax - MyWW.RES.EL(yi)) * Xscale

                    xx1 = n6 - MyWW.RES.MultL(yi, MyN) / MyWW.S * SCLDraw
                    xx2 = n6 + MyWW.RES.MultR(yi, MyN) / MyWW.S * SCLDraw
                    Try

                        Dim j1 As Integer = MyWW.RES.M.GetUpperBound(0)
                        ' Flagged rows draw no segment. Their end points keep the previous values,
                        ' so the next drawn segment starts from the last drawn capacity.
                        For g1 = yi To j1
                            yu = Yo + (MyG.Ymax - MyWW.RES.EL(g1)) * Xscale

                            If (MyWW.RES.DoNotUseBaseWall(g1, MyN) = False) Then
                                n6 = xd - MyWW.RES.MultL(g1, MyN) / MyWW.S * SCLDraw
                                xMax = xd + MyWW.RES.MultR(g1, MyN) / MyWW.S * SCLDraw
                                g.DrawLine(MyPen, xx1, yd, n6, yu)
                                g.DrawLine(MyPen, xx2, yd, xMax, yu)
                            End If

                            yd = yu
                            xx1 = n6
                            xx2 = xMax
                        Next
                    Catch er As Exception
                    End Try

                    ' With Show_MinMax, the smallest capacities are labelled in red; a top-row
                    ' label is shifted 5 pixels up.
                    If (Show_MinMax = True) Then

                        xx2 = Xo + (MyWW.RES.x - MyG.Xmin) * Yscale
                        If (MyGS.CustomLocateZeroX = True) Then xx2 = MyGS.CustomLocation.X

                        Mys = MyI.UnitM & "/" & MyI.UnitL

                        MyBrush.Color = Color.Red

                        ' The right-capacity label goes 10 pixels to the right of its point. The
                        ' left one, further below, is right-aligned using its measured width.
                        If (p2 > 0.0#) Then
                            yu = Yo + (MyG.Ymax - MyWW.RES.EL(p1des)) * Xscale
                            If (p1des = 0) Then yu = yu - 5
                            xx1 = xx2 - -p2 / MyWW.S * SCLDraw
                            g.DrawString(Math.Round(p2 / MyWW.S, 1) & " " & Mys, MyFont, MyBrush, xx1 + 10, yu - 7)
                        End If

                        If (p2De > 0.0#) Then
                            yu = Yo + (MyG.Ymax - MyWW.RES.EL(p1)) * Xscale
                            If (p1 = 0) Then yu = yu - 5


                            tH = Math.Round(p2De / MyWW.S, 1) & " " & Mys
                            Dim Wd() As SizeF = {g.MeasureString(tH, MyFont, 100)}
                            Dim Wds = Wd(0).ToSize()

                            xd = Wds.Width

                            ' The left label's right edge is placed 5 pixels left of the capacity
                            ' point.
                            xx1 = xx2 - p2De / MyWW.S * SCLDraw - xd - 5
                            g.DrawString(tH, MyFont, MyBrush, xx1, yu - 7)
                        End If


                    End If
                End If
            End If

        End Sub

        'Calcola e disegna il momento flettente danno
        Public Shared Sub Draw_MomentEnvelope(ByRef g As Graphics, ByVal MyN As Integer,
                                           ByRef MyWW As WallResults, ByRef MyG As GraphSetting, ByVal SCLDraw As Double,
                                           ByVal Xo As Double, ByVal Yo As Double, ByVal doFILL As Boolean, ByRef MyGS As GraphSetting, ByRef MyFont As Font, ByRef MyI As ProjectInformation)


            Dim g1 As Integer
            Dim MyPen As New Pen(Color.DarkGreen)
            Dim MyPenB As New Pen(Color.Black)
            MyPen.Width = 2

            Dim MyBrush As New SolidBrush(Color.LightGreen)
            Dim MyBrush1 As New SolidBrush(Color.FromArgb(120, 120, 255, 120))
            Dim MyBrush2 As New SolidBrush(Color.Black)
            Dim Yscale As Double = MyG.ScaleX, Xscale As Double = MyG.ScaleY


            Dim MyPath As New System.Drawing.Drawing2D.GraphicsPath()
            Dim MyPathn As New System.Drawing.Drawing2D.GraphicsPath()



            Dim xd, yd, yu As Integer, min1 As String, tmpsize As SizeF, xMGLeft As Integer, xMax As Integer, xp As Integer



            Try
                ' Both envelope outlines start at the wall top on the zero line. Each outline
                ' closes back to zero at the last row, so the envelope shows as a filled band.
                yu = Yo + (MyG.Ymax - MyWW.RES.Top) * Xscale
                If (MyGS.CustomLocateZeroX = False) Then
                    xMGLeft = Xo + (MyWW.RES.x - MyG.Xmin) * Yscale
                Else
                    xMGLeft = MyGS.CustomLocation.X
                End If

                xMax = Yo + (MyG.Ymax - MyWW.RES.L) * Xscale

                xd = xMGLeft
                yd = yu


                ' The MenvN outline steps through rows 0 to Nd(), placing each point MenvN / S ×
                ' SCLDraw pixels left of zero.
                For g1 = 0 To MyWW.Nd()
                    yu = Yo + (MyG.Ymax - MyWW.RES.EL(g1)) * Xscale
                    xp = xMGLeft - (MyWW.RES.MenvN(g1) / MyWW.S * SCLDraw)

                    MyPath.AddLine(xd, yd, xp, yu)

                    xd = xp
                    yd = yu
                Next
                ' A final segment returns to the zero line at the last row's elevation;
                ' CloseFigure then joins back to the start.
                MyPath.AddLine(xd, yd, xMGLeft, yd)
                MyPath.CloseFigure()


                yu = Yo + (MyG.Ymax - MyWW.RES.Top) * Xscale

                xMax = Yo + (MyG.Ymax - MyWW.RES.L) * Xscale

                xd = xMGLeft
                yd = yu
                For g1 = 0 To MyWW.Nd()
                    yu = Yo + (MyG.Ymax - MyWW.RES.EL(g1)) * Xscale
                    ' The MenvP outline follows the same formula with the positive envelope
                    ' values.
                    xp = xMGLeft - (MyWW.RES.MenvP(g1) / MyWW.S * SCLDraw)

                    MyPathn.AddLine(xd, yd, xp, yu)

                    xd = xp
                    yd = yu
                Next
                MyPathn.AddLine(xd, yd, xMGLeft, yd)
                MyPathn.CloseFigure()


                ' doFILL picks a translucent green fill; otherwise both outlines are drawn with a
                ' dark green pen.
                If (doFILL) Then
                    g.FillPath(MyBrush1, MyPath)
                    g.FillPath(MyBrush1, MyPathn)
                Else
                    g.DrawPath(MyPen, MyPath)
                    g.DrawPath(MyPen, MyPathn)
                End If


                ' The labels show the envelope extremes divided by S, rounded to 2 decimals,
                ' followed by the moment and length units.
                min1 = Math.Round(MyWW.RES.MmaxN / MyWW.S, 2)

                min1 = min1 & MyI.UnitM & "/" & MyI.UnitL
                Try
                    tmpsize = g.MeasureString(min1, MyFont)
                Catch exc As Exception
                    ' A failure to measure the label raises a message box, and the text is then
                    ' placed using the width that tmpsize still holds.
                    MsgBox(exc.ToString)
                End Try


                ' The labels sit at the rows given by iMaxN and iMaxP. The negative label is
                ' right-aligned using the measured width; the positive one is offset 5 pixels to
                ' the right.
                yd = Yo + (MyG.Ymax - MyWW.RES.EL(MyWW.RES.iMaxN)) * Xscale

                xd = xMGLeft + (MyWW.RES.MmaxN / MyWW.S * SCLDraw) - tmpsize.Width

                g.DrawString(min1, MyFont, MyBrush2, xd, yd)

                min1 = Math.Round(MyWW.RES.MmaxP / MyWW.S, 2)
                min1 = min1 & MyI.UnitM & "/" & MyI.UnitL

                yd = Yo + (MyG.Ymax - MyWW.RES.EL(MyWW.RES.iMaxP)) * Xscale
                xd = xMGLeft + (MyWW.RES.MmaxP / MyWW.S * SCLDraw) + 5

                g.DrawString(min1, MyFont, MyBrush2, xd, yd)


            Catch exc As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Draws the positive and negative global moment envelopes as two negated one-point-per-row
        ''' curves on the moment axis, with min/max labels forced on.
        ''' </summary>
        Public Shared Function Draw_MomentEnvelopeGlobal(ByRef g As Graphics, ByVal MyN As Integer, ByRef MyWW As WallResults, ByVal MyG As GraphSetting, ByRef SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByVal doFILL As Boolean, ByRef MyGS As GraphSetting, ByRef MyFont As Font, ByRef MyI As ProjectInformation)


            Dim g1 As Integer


            Dim mys1 As String, UseLine As Boolean, ncnt As Integer = 1

            Try


                ' The style 8 line setting is saved and turned off for the envelope curves, then
                ' restored after the Try.
                UseLine = ModMain.DrawResultsSettings(8).UseLine
                ModMain.DrawResultsSettings(8).UseLine = False
                mys1 = MyI.UnitM & "/" & MyI.UnitL


                Dim SArrayY(MyWW.RES.MenvPglobal.GetUpperBound(0), 0) As Double

                For g1 = 0 To MyWW.RES.M.GetUpperBound(0)
                    ' The envelope values are negated, matching the negation Draw_Moment applies
                    ' to the stage moment.
                    SArrayY(g1, 0) = -MyWW.RES.MenvPglobal(g1)
                Next

                ' The Show_MinMax argument is forced to True here, so both envelope curves are
                ' labelled whatever the user setting is.
                Draw_NewSinglePointGraph(g, 0, SArrayY, MyWW.RES.EL, MyWW.S, MyG, ModMain.DrawResultsSettings(8), SCLDraw, MyWW.RES.x, Xo, Yo, True, mys1, ncnt, ModMain.DrawResultsSettings(8).MyFillBrush, False, MyGS, 1, MyFont)

                For g1 = 0 To MyWW.RES.MenvNglobal.GetUpperBound(0)
                    SArrayY(g1, 0) = -MyWW.RES.MenvNglobal(g1)
                Next

                Draw_NewSinglePointGraph(g, 0, SArrayY, MyWW.RES.EL, MyWW.S, MyG, ModMain.DrawResultsSettings(8), SCLDraw, MyWW.RES.x, Xo, Yo, True, mys1, ncnt, ModMain.DrawResultsSettings(8).MyFillBrush, False, MyGS, 1, MyFont)

            Catch exc As Exception
            End Try

            ' Restored after the Try, so Draw_Moment, which draws after this, sees the original
            ' line setting.
            ModMain.DrawResultsSettings(8).UseLine = UseLine

        End Function

        'Calcola e disegna le Deflections
        Public Shared Sub Draw_Deflections(ByRef g As Graphics, ByVal MyN As Integer,
                                           ByRef MyWW As WallResults, ByRef MyG As GraphSetting, ByVal SCLDraw As Double,
                                           ByVal Xo As Double, ByVal Yo As Double, ByRef MyGS As GraphSetting, ByRef MyFont As Font, ByRef MyI As ProjectInformation)

            ' Any error jumps to the end of the method, skipping the remaining drawing.
            On Error GoTo L0

            Dim MyPen As New Pen(Color.DarkGray)
            MyPen.Width = 3
            ' Sets the line setting of style 10 on and leaves it on. The envelope drawers save and
            ' restore around their own changes.
            ModMain.DrawResultsSettings(10).UseLine = True

            Dim MyBrush As New SolidBrush(Color.Black)
            Dim MyBrush1 As New SolidBrush(Color.Black)

            Dim yV As String
            Dim decF As Integer = 2
            ' Unit system 6 shows deflections with 4 decimals; the others use 2.
            If (MyI.UnitSystem = 6) Then decF = 4
            yV = MyI.UnitD

            ' When present, the second deflection set is drawn first with the style 8 fill brush,
            ' so the main curve ends up on top.
            If Not (MyWW.dxSlave Is Nothing) Then Draw_NewSinglePointGraph(g, MyN, MyWW.dxSlave, MyWW.RES.EL, 1.0#, MyG, DrawResultsSettings(10), SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, yV, 2, DrawResultsSettings(8).MyFillBrush, False, MyGS, decF, MyFont)
            ' Passes the full dx array with stage index MyN, whereas the pressure drawers copy the
            ' stage column into a one-column array and pass 0.
            Draw_NewSinglePointGraph(g, MyN, MyWW.dx, MyWW.RES.EL, 1.0#, MyG, DrawResultsSettings(10), SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, yV, 2, DrawResultsSettings(10).MyFillBrush, False, MyGS, decF, MyFont)

L0:
        End Sub

        'Calcola e disegna le Deflections
        Public Shared Sub Draw_DeflectionsEnvelope(ByRef g As Graphics, ByVal MyN As Integer,
                                           ByRef MyWW As WallResults, ByVal MyG As GraphSetting, ByVal SCLDraw As Double,
                                           ByVal Xo As Double, ByVal Yo As Double, ByRef MyGS As GraphSetting, ByRef MyFont As Font, ByRef MyI As ProjectInformation)

            ' On error, control jumps to the label. Because the restore lines follow the label,
            ' the saved settings are restored on both normal and error exits.
            On Error GoTo L0


            Dim MyPen As New Pen(Color.DarkGray)
            MyPen.Width = 3
            ' ShowArrows and UseLine of style 10 are saved and turned off for the envelope curves,
            ' so only the stage curve is drawn with arrows and lines.
            Dim isArrowed As Boolean = ModMain.DrawResultsSettings(10).ShowArrows
            Dim isUseLine As Boolean = ModMain.DrawResultsSettings(10).UseLine

            ModMain.DrawResultsSettings(10).UseLine = False
            ModMain.DrawResultsSettings(10).ShowArrows = False

            Dim MyBrush As New SolidBrush(Color.Black)
            Dim MyBrush1 As New SolidBrush(Color.Black)

            Dim yV As String
            Dim decF As Integer = 2
            If (MyI.UnitSystem = 6) Then decF = 4
            yV = MyI.UnitD


            Draw_NewSingleArrayGraph(g, MyWW.DXenvN, MyWW.RES.EL, 1.0#, MyG, DrawResultsSettings(10), SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, yV, 2, DrawResultsSettings(10).MyFillBrush, False, MyGS, decF, MyFont)
            Draw_NewSingleArrayGraph(g, MyWW.DXenvP, MyWW.RES.EL, 1.0#, MyG, DrawResultsSettings(10), SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, yV, 2, DrawResultsSettings(10).MyFillBrush, False, MyGS, decF, MyFont)

' Restores the saved line setting. The next line restores the arrow setting; together they undo
' the temporary change.
L0:         ModMain.DrawResultsSettings(10).UseLine = isUseLine
            ModMain.DrawResultsSettings(10).ShowArrows = isArrowed
        End Sub


        'Calcola e disegna le Deflections
        Public Shared Sub Draw_DeflectionsGlobal(ByRef g As Graphics, ByVal MyN As Integer,
                                           ByRef MyWW As WallResults, ByRef MyG As GraphSetting, ByVal SCLDraw As Double,
                                           ByVal Xo As Double, ByVal Yo As Double, ByRef MyGS As GraphSetting, ByRef MyFont As Font, ByRef MyI As ProjectInformation)

            ' Uses the same error jump and save/restore pattern as the stage envelope, applied to
            ' the global envelopes.
            On Error GoTo L0


            Dim MyPen As New Pen(Color.DarkGray)
            MyPen.Width = 3
            Dim isArrowed As Boolean = ModMain.DrawResultsSettings(10).ShowArrows
            Dim isUseLine As Boolean = ModMain.DrawResultsSettings(10).UseLine

            ModMain.DrawResultsSettings(10).UseLine = False
            ModMain.DrawResultsSettings(10).ShowArrows = False

            Dim MyBrush As New SolidBrush(Color.Black)
            Dim MyBrush1 As New SolidBrush(Color.Black)

            Dim yV As String
            Dim decF As Integer = 2
            yV = MyI.UnitD

            ' Draws the negative and positive global envelopes with 2 decimals in every unit
            ' system.
            Draw_NewSingleArrayGraph(g, MyWW.DXenvNglobal, MyWW.RES.EL, 1.0#, MyG, DrawResultsSettings(10), SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, yV, 2, DrawResultsSettings(10).MyFillBrush, False, MyGS, decF, MyFont)

            Draw_NewSingleArrayGraph(g, MyWW.DXenvPglobal, MyWW.RES.EL, 1.0#, MyG, DrawResultsSettings(10), SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, yV, 2, DrawResultsSettings(10).MyFillBrush, False, MyGS, decF, MyFont)

L0:         ModMain.DrawResultsSettings(10).UseLine = isUseLine
            ModMain.DrawResultsSettings(10).ShowArrows = isArrowed
        End Sub

        'Calcola e disegna lo stress da carico totale verticale, che comprende pressioni acque esterne e pressioni sottofalda utente
        Public Shared Sub Draw_TotalVerticalStresses(ByRef g As Graphics, ByVal MyN As Integer,
                                           ByRef MyWW As WallResults, ByRef MyG As GraphSetting, ByVal SCLDraw As Double,
                                           ByVal Xo As Double, ByVal Yo As Double, ByRef MyGS As GraphSetting, ByRef MyFont As Font, ByRef MyI As ProjectInformation)


            Dim MyPen As New Pen(Color.Black)
            MyPen.Width = 2

            Dim MyBrush As New SolidBrush(Color.Black)
            Dim MyBrush1 As New SolidBrush(Color.Black)




            ' Draws nothing unless the slot's Y axis is reversed; the unit label and decimals
            ' follow the same pattern as the other pressure drawers.
            If (MyG.ReverseY) Then

                Dim Mys As String, decF As Integer
                If (MyI.UnitSystem = 1) Then
                    Mys = "ksf"
                    decF = 3
                Else
                    Mys = MyI.UnitS
                    decF = 1
                End If


                Dim SArrayY(,) As Double
                ReDim SArrayY(MyWW.RES.M.GetUpperBound(0), 0)

                For g1 = 0 To MyWW.RES.M.GetUpperBound(0)
                    ' The left side is negated and drawn with a positive scale, so it plots on the
                    ' negative side like the range built in Draw_MyXaxis.
                    SArrayY(g1, 0) = -MyWW.SvTL(g1, MyN)
                Next
                Draw_NewSinglePointGraph(g, 0, SArrayY, MyWW.RES.EL, 1.0#, MyG, DrawResultsSettings(1), SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, Mys, 2, DrawResultsSettings(1).MyFillBrush, True, MyGS, decF, MyFont)

                For g1 = 0 To MyWW.RES.M.GetUpperBound(0)
                    ' The right side is drawn as is, reusing the same array.
                    SArrayY(g1, 0) = MyWW.SvTR(g1, MyN)
                Next
                Draw_NewSinglePointGraph(g, 0, SArrayY, MyWW.RES.EL, 1.0#, MyG, DrawResultsSettings(1), SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, Mys, 2, DrawResultsSettings(1).MyFillBrush, True, MyGS, decF, MyFont)

            End If

        End Sub

        'Calcola e disegna lo stress verticale effettivo in funzione delle pressioni neutre e del peso di suolo secco+umido
        Public Shared Sub Draw_EffectiveVerticalStresses(ByRef g As Graphics, ByVal MyN As Integer,
                                           ByRef MyWW As WallResults, ByRef MyG As GraphSetting, ByVal SCLDraw As Double,
                                           ByVal Xo As Double, ByVal Yo As Double, ByRef MyGS As GraphSetting,
                                           ByRef MyFont As Font, ByRef MyI As ProjectInformation)
            Dim MyPen As New Pen(Color.Blue)
            MyPen.Width = 2

            Dim MyBrush As New SolidBrush(Color.Black)
            Dim MyBrush1 As New SolidBrush(Color.Black)


            If (MyG.ReverseY) Then

                Dim Mys As String, decF As Integer
                If (MyI.UnitSystem = 1) Then
                    Mys = "ksf"
                    decF = 3
                Else
                    Mys = MyI.UnitS
                    decF = 1
                End If

                Dim SArrayY(,) As Double
                ReDim SArrayY(MyWW.RES.M.GetUpperBound(0), 0)

                For g1 = 0 To MyWW.RES.M.GetUpperBound(0)
                    ' Here the left side is stored unnegated and drawn with a negated scale
                    ' instead of negated values.
                    SArrayY(g1, 0) = MyWW.SvL(g1, MyN)
                Next
                ' Both effective-stress curves use style 2 and are not filled (the boolean
                ' argument is False), unlike the total vertical stresses.
                Draw_NewSinglePointGraph(g, 0, SArrayY, MyWW.RES.EL, 1.0#, MyG, DrawResultsSettings(2), -SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, Mys, 2, DrawResultsSettings(2).MyFillBrush, False, MyGS, decF, MyFont)

                For g1 = 0 To MyWW.RES.M.GetUpperBound(0)
                    SArrayY(g1, 0) = MyWW.SvR(g1, MyN)
                Next
                Draw_NewSinglePointGraph(g, 0, SArrayY, MyWW.RES.EL, 1.0#, MyG, DrawResultsSettings(2), SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, Mys, 2, DrawResultsSettings(2).MyFillBrush, False, MyGS, decF, MyFont)
            End If

        End Sub

        'Calcola e disegna lo SU profile
        Public Shared Sub Draw_Su_Profile(ByRef g As Graphics, ByVal MyN As Integer,
                                           ByRef MyWW As WallResults, ByRef MyG As GraphSetting, ByVal SCLDraw As Double,
                                           ByVal Xo As Double, ByVal Yo As Double, ByRef MyGS As GraphSetting, ByRef MyFont As Font, ByRef MyI As ProjectInformation)

            If (MyG.ReverseY) Then
                Dim Mys As String, decF As Integer
                If (MyI.UnitSystem = 1) Then
                    Mys = "ksf"
                    decF = 3
                Else
                    Mys = MyI.UnitS
                    decF = 1
                End If

                Dim SArrayY(,) As Double
                ReDim SArrayY(MyWW.RES.M.GetUpperBound(0), 0)

                For g1 = 0 To MyWW.RES.M.GetUpperBound(0)
                    ' Four curves are drawn. Active values use style 36 and passive values style
                    ' 37, with left curves on a negated scale and right curves on a positive one.
                    SArrayY(g1, 0) = MyWW.SpLI(g1).Tshear_A(MyN)
                Next
                Draw_NewSinglePointGraph(g, 0, SArrayY, MyWW.RES.EL, 1.0#, MyG, DrawResultsSettings(36), -SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, Mys, 2, DrawResultsSettings(36).MyFillBrush, False, MyGS, decF, MyFont)

                For g1 = 0 To MyWW.RES.M.GetUpperBound(0)
                    SArrayY(g1, 0) = MyWW.SpRI(g1).Tshear_A(MyN)
                Next
                Draw_NewSinglePointGraph(g, 0, SArrayY, MyWW.RES.EL, 1.0#, MyG, DrawResultsSettings(36), SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, Mys, 2, DrawResultsSettings(36).MyFillBrush, False, MyGS, decF, MyFont)

                For g1 = 0 To MyWW.RES.M.GetUpperBound(0)
                    ' The passive curves take their line style from setting 37 but their fill
                    ' brush from setting 36.
                    SArrayY(g1, 0) = MyWW.SpLI(g1).Tshear_P(MyN)
                Next
                ' The left passive curve uses the negated scale, matching the negated bounds
                ' Draw_MyXaxis used for the left Su values.
                Call Draw_NewSinglePointGraph(g, 0, SArrayY, MyWW.RES.EL, 1.0#, MyG, DrawResultsSettings(37), -SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, Mys, 2, DrawResultsSettings(36).MyFillBrush, False, MyGS, decF, MyFont)

                For g1 = 0 To MyWW.RES.M.GetUpperBound(0)
                    SArrayY(g1, 0) = MyWW.SpRI(g1).Tshear_P(MyN)
                Next
                Call Draw_NewSinglePointGraph(g, 0, SArrayY, MyWW.RES.EL, 1.0#, MyG, DrawResultsSettings(37), SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, Mys, 2, DrawResultsSettings(36).MyFillBrush, False, MyGS, decF, MyFont)

            End If

        End Sub

        'Calcola e disegna le sovrapressioni acque(Water or flood Pressures)
        Public Shared Sub Draw_WaterStresses(ByRef g As Graphics, ByVal MyN As Integer,
                                           ByRef MyWW As WallResults, ByRef MyG As GraphSetting, ByVal SCLDraw As Double,
                                           ByVal Xo As Double, ByVal Yo As Double, ByRef MyGS As GraphSetting, ByRef MyFont As Font, ByRef MyI As ProjectInformation)
            Dim MyPen As New Pen(Color.LightBlue)
            MyPen.Width = 2

            Dim MyBrush As New SolidBrush(Color.Black)
            Dim MyBrush1 As New SolidBrush(Color.Black)

            If (MyG.ReverseY) Then
                Dim Mys As String, decF As Integer
                If (MyI.UnitSystem = 1) Then
                    Mys = "ksf"
                    decF = 3
                Else
                    Mys = MyI.UnitS
                    decF = 1
                End If

                Dim SArrayY(,) As Double
                ReDim SArrayY(MyWW.RES.M.GetUpperBound(0), 0)

                For g1 = 0 To MyWW.RES.M.GetUpperBound(0)
                    ' The left water pressure is drawn with a negated scale and the right one with
                    ' a positive scale, both with style 6.
                    SArrayY(g1, 0) = MyWW.WpresL(g1, MyN)
                Next
                Draw_NewSinglePointGraph(g, 0, SArrayY, MyWW.RES.EL, 1.0#, MyG, DrawResultsSettings(6), -SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, Mys, 2, DrawResultsSettings(6).MyFillBrush, False, MyGS, decF, MyFont)

                For g1 = 0 To MyWW.RES.M.GetUpperBound(0)
                    SArrayY(g1, 0) = MyWW.WpresR(g1, MyN)
                Next
                Draw_NewSinglePointGraph(g, 0, SArrayY, MyWW.RES.EL, 1.0#, MyG, DrawResultsSettings(6), SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, Mys, 2, DrawResultsSettings(6).MyFillBrush, False, MyGS, decF, MyFont)

            End If

        End Sub


        'Calcola e disegna le sovrapressioni acque(Water or flood Pressures)
        Public Shared Sub Draw_NetWaterStresses(ByRef g As Graphics, ByVal MyN As Integer,
                                           ByRef MyWW As WallResults, ByRef MyG As GraphSetting, ByVal SCLDraw As Double,
                                           ByVal Xo As Double, ByVal Yo As Double, ByRef MyGS As GraphSetting,
                                           ByRef MyFont As Font, ByRef MyI As ProjectInformation)

            Dim MyPen As New Pen(Color.DarkGray)
            MyPen.Width = 3

            Dim MyBrush As New SolidBrush(Color.Black)
            Dim MyBrush1 As New SolidBrush(Color.Black)
            Dim Mys As String, decF As Integer = 2
            Mys = MyI.UnitS

            ' The whole Wnet array is passed with stage index MyN, instead of a copied one-column
            ' array with 0, using a fixed 2 decimals.
            Draw_NewSinglePointGraph(g, MyN, MyWW.Wnet, MyWW.RES.EL, 1.0#, MyG, DrawResultsSettings(4), SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, Mys, 2, DrawResultsSettings(4).MyFillBrush, False, MyGS, decF, MyFont)

        End Sub

        Public Shared Sub Draw_WavePressures(ByRef g As Graphics, ByVal MyN As Integer, ByRef MyWW As WallResults, ByRef MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyGS As GraphSetting, ByRef MyFont As Font, ByRef MyI As ProjectInformation)

            Dim MyBrush As New SolidBrush(Color.Black)
            Dim MyBrush1 As New SolidBrush(Color.Black)


            If (MyG.ReverseY) Then
                Dim Mys As String, decF As Integer
                If (MyI.UnitSystem = 1) Then
                    Mys = "ksf"
                    decF = 3
                Else
                    Mys = MyI.UnitS
                    decF = 1
                End If

                Dim SArrayY(,) As Double
                ReDim SArrayY(MyWW.RES.M.GetUpperBound(0), 0)

                For g1 = 0 To MyWW.RES.M.GetUpperBound(0)
                    ' Wave pressures reuse the water-pressure style 6, with the left side on a
                    ' negated scale.
                    SArrayY(g1, 0) = MyWW.uWaveL(g1, MyN)
                Next
                ' The right side follows with the positive scale, reusing SArrayY.
                Draw_NewSinglePointGraph(g, 0, SArrayY, MyWW.RES.EL, 1.0#, MyG, DrawResultsSettings(6), -SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, Mys, 2, DrawResultsSettings(6).MyFillBrush, False, MyGS, decF, MyFont)

                For g1 = 0 To MyWW.RES.M.GetUpperBound(0)
                    SArrayY(g1, 0) = MyWW.uWaveR(g1, MyN)
                Next
                Draw_NewSinglePointGraph(g, 0, SArrayY, MyWW.RES.EL, 1.0#, MyG, DrawResultsSettings(6), SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, Mys, 2, DrawResultsSettings(6).MyFillBrush, False, MyGS, decF, MyFont)

            End If


        End Sub


        Public Shared Sub Draw_FlowPressures(ByRef g As Graphics, ByVal MyN As Integer, ByRef MyWW As WallResults, ByRef MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyGS As GraphSetting, ByRef MyFont As Font, ByRef MyI As ProjectInformation)

            Dim MyBrush As New SolidBrush(Color.Black)
            Dim MyBrush1 As New SolidBrush(Color.Black)


            If (MyG.ReverseY) Then
                Dim Mys As String, decF As Integer
                If (MyI.UnitSystem = 1) Then
                    Mys = "ksf"
                    decF = 3
                Else
                    Mys = MyI.UnitS
                    decF = 1
                End If

                Dim SArrayY(,) As Double
                ReDim SArrayY(MyWW.RES.M.GetUpperBound(0), 0)

                For g1 = 0 To MyWW.RES.M.GetUpperBound(0)
                    ' Flood pressures use style 50, with the left side on a negated scale and the
                    ' right side on a positive one.
                    SArrayY(g1, 0) = MyWW.uFlowL(g1, MyN)
                Next
                ' The array is refilled with uFlowR and drawn with the positive scale right after.
                Draw_NewSinglePointGraph(g, 0, SArrayY, MyWW.RES.EL, 1.0#, MyG, DrawResultsSettings(50), -SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, Mys, 2, DrawResultsSettings(50).MyFillBrush, False, MyGS, decF, MyFont)

                For g1 = 0 To MyWW.RES.M.GetUpperBound(0)
                    SArrayY(g1, 0) = MyWW.uFlowR(g1, MyN)
                Next
                Draw_NewSinglePointGraph(g, 0, SArrayY, MyWW.RES.EL, 1.0#, MyG, DrawResultsSettings(50), SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, Mys, 2, DrawResultsSettings(50).MyFillBrush, False, MyGS, decF, MyFont)

            End If


        End Sub


        'Draw wall load
        Public Shared Sub Draw_NetLineLoadonWall(ByRef g As Graphics, ByVal MyN As Integer,
                                           ByRef MyWW As WallResults, ByVal MyG As GraphSetting, ByVal SCLDraw As Double,
                                           ByVal Xo As Double, ByVal Yo As Double, ByRef MyGS As GraphSetting, ByRef MyFont As Font, ByRef MyI As ProjectInformation)


            Dim g1 As Integer
            Dim MyPen As New Pen(Color.Black)
            MyPen.Width = 2

            Dim MyBrush As New SolidBrush(Color.Black)
            Dim MyBrush1 As New SolidBrush(Color.Black)

            Dim Mys As String, decF As Integer

            If (MyI.UnitSystem = 1) Then
                Mys = "ksf"
                decF = 3
            Else
                Mys = MyI.UnitS
                decF = 1
            End If


            Dim N = (MyWW.RES.M.GetUpperBound(0) * 2) + 1
            Dim X(N, 0) As Double, Y(N) As Double
            Dim g3 As Integer

            ' The loop bound comes from WIL while the arrays are sized from M, so the two are
            ' expected to have the same row count.
            For g1 = 0 To MyWW.WIL.GetUpperBound(0)

                g3 = g1 * 2
                X(g3, 0) = -MyWW.WIL(g1, MyN)
                X(g3 + 1, 0) = -MyWW.WJL(g1, MyN)
                Y(g3) = MyWW.RES.EL(g1)
                Y(g3 + 1) = MyWW.RES.EL(g1)
            Next


            Draw_NewSinglePointGraph(g, 0, X, Y, 1.0#, MyG, DrawResultsSettings(3), SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, Mys, 2, DrawResultsSettings(3).MyFillBrush, False, MyGS, decF, MyFont)


        End Sub

        'Disegna il grafico dei rapporti dovuti a momento flettente
        Public Shared Sub Draw_MomentRatio(ByRef g As Graphics, ByVal MyN As Integer,
                                           ByRef MyWW As WallResults, ByVal MyG As GraphSetting,
                                           ByVal Xo As Double, ByVal Yo As Double, ByRef MyFont As Font)


            Dim g1 As Integer
            Dim MyPen As New Pen(Color.Black)
            MyPen.Width = 2

            Dim MyBrush As New SolidBrush(Color.Black)
            Dim MyBrush1 As New SolidBrush(Color.Black)


            Dim Yscale As Double = MyG.ScaleX, Xscale As Double = MyG.ScaleY

            Dim MyPath As New System.Drawing.Drawing2D.GraphicsPath()

            Dim xMGLeft, xd, xMax, yd, yu, xx1, xx2 As Integer

            Dim MyBrushI As New SolidBrush(Color.Blue)



            Dim coloreRosso As Double, yR As Double, sRosso As Double

            ' sRosso and yR track the elevation and value of the largest unrounded moment ratio.
            ' They default to the wall top and 0 when no ratio exceeds 0.
            sRosso = MyWW.RES.Top
            yR = 0.0#

            If (MyG.ReverseY) Then


                xMGLeft = Xo + (MyWW.RES.x - MyG.Xmin) * Yscale

                xd = xMGLeft
                xMax = xMGLeft + MyWW.RES.W * Yscale
                yd = Yo + (MyG.Ymax - MyWW.RES.EL(0)) * Xscale
                xx2 = Math.Max(MyWW.RES.W * Yscale, 1)
                For g1 = 1 To MyWW.Nd()
                    yu = Yo + (MyG.Ymax - MyWW.RES.EL(g1)) * Xscale
                    ' Each segment is at least 3 pixels tall; one extra pixel is added when
                    ' filling so neighbouring strips overlap without gaps.
                    xx1 = Math.Max(Math.Abs(yd - yu), 3)
                    If (MyWW.RES.DoNotUseBaseWall(g1, MyN) = False) Then
                        Try
                            ' Non-positive entries are divided by the right capacity and positive
                            ' ones by the left, as in Draw_Moment's strip.
                            If (MyWW.RES.M(g1, MyN) <= 0.0#) Then
                                coloreRosso = Math.Abs(MyWW.RES.M(g1, MyN) / MyWW.RES.MultR(g1, MyN))
                            Else
                                coloreRosso = Math.Abs(MyWW.RES.M(g1, MyN) / MyWW.RES.MultL(g1, MyN))
                            End If
                            ' The maximum is tracked before rounding, so the label shows 3
                            ' decimals while the colour uses the value rounded to 1 decimal.
                            If Show_MinMax AndAlso coloreRosso > yR Then
                                sRosso = MyWW.RES.EL(g1)
                                yR = coloreRosso
                            End If

                            ' Rounding to 1 decimal makes the colour change in steps of 0.1; for
                            ' example, 0.46 is coloured as 0.5.
                            coloreRosso = Math.Round(coloreRosso, 1)
                            MyBrushI.Color = interpolatedColor(coloreRosso)
                        Catch exc As Exception
                            MyBrushI.Color = Color.Red
                        End Try


                        g.FillRectangle(MyBrushI, xd, yd, xx2, xx1 + 1)

                    End If
                    yd = yu
                Next

                ' The peak-ratio label is drawn 5 pixels right of the strip, 5 pixels above its
                ' row.
                If (Show_MinMax) Then
                    yd = Yo + (MyG.Ymax - sRosso) * Xscale - 5
                    g.DrawString(Math.Round(yR, 3), MyFont, MyBrush, xMax + 5, yd)
                End If

            End If

            MyPen.Dispose()
            MyBrush.Dispose()
            MyBrush1.Dispose()
            MyPath.Dispose()
            MyBrushI.Dispose()

        End Sub

        'Disegna il grafico dei rapporti covato
        Public Shared Sub Draw_CombinedRatio(ByRef g As Graphics, ByVal MyN As Integer,
                                             ByRef MyWW As WallResults, ByVal MyG As GraphSetting,
                                             ByVal Xo As Double, ByVal Yo As Double, ByRef MyFont As Font)


            Dim g1 As Integer
            Dim MyPen As New Pen(Color.Black)
            MyPen.Width = 2

            Dim MyBrush As New SolidBrush(Color.Black)
            Dim MyBrush1 As New SolidBrush(Color.Black)


            Dim Yscale As Double = MyG.ScaleX, Xscale As Double = MyG.ScaleY

            Dim MyPath As New System.Drawing.Drawing2D.GraphicsPath()
            Dim xMGLeft, xd, xMax, yd, yu, xx1, xx2 As Integer
            Dim MyBrushI As New SolidBrush(Color.Blue)
            Dim coloreRosso As Double, spessoreMuro As Double, yR As Double, sRosso As Double


            If (MyG.ReverseY) Then

                spessoreMuro = MyWW.RES.W

                xMGLeft = Xo + (MyWW.RES.x - MyG.Xmin) * Yscale

                xd = xMGLeft
                xMax = xMGLeft + spessoreMuro * Yscale
                yd = Yo + (MyG.Ymax - MyWW.RES.EL(0)) * Xscale
                xx2 = Math.Max(spessoreMuro * Yscale, 1)
                For g1 = 1 To MyWW.Nd()
                    yu = Yo + (MyG.Ymax - MyWW.RES.EL(g1)) * Xscale
                    xx1 = Math.Max(Math.Abs(yd - yu), 3)
                    If (MyWW.RES.DoNotUseBaseWall(g1, MyN) = False) Then

                        Try

                            ' The combined check value is rounded to 1 decimal before colouring; a
                            ' missing or failing value paints the segment red.
                            coloreRosso = Math.Round(MyWW.RES.StressCheck(g1, MyN), 1)
                            MyBrushI.Color = interpolatedColor(coloreRosso)
                        Catch exc As Exception
                            MyBrushI.Color = Color.Red
                        End Try

                        g.FillRectangle(MyBrushI, xd, yd, xx2, xx1 + 1)

                    End If
                    yd = yu
                Next

                ' The peak search here runs over rows 0 to Nd() without skipping flagged rows,
                ' unlike the strip above.
                If (Show_MinMax) Then

                    sRosso = MyWW.RES.Top
                    yR = 0.0#
                    For g1 = 0 To MyWW.Nd()
                        ' A strict comparison keeps the first row when several rows share the peak
                        ' value.
                        If (MyWW.RES.StressCheck(g1, MyN) > yR) Then
                            sRosso = MyWW.RES.EL(g1)
                            yR = MyWW.RES.StressCheck(g1, MyN)
                        End If
                    Next

                    yd = Yo + (MyG.Ymax - sRosso) * Xscale - 5
                    g.DrawString(Math.Round(yR, 3), MyFont, MyBrush, xMax + 5, yd)
                End If

            End If

            MyPen.Dispose()
            MyBrush.Dispose()
            MyBrush1.Dispose()
            MyPath.Dispose()
            MyBrushI.Dispose()

        End Sub


        'Disegna il grafico dei rapporti covato
        Public Shared Sub Draw_ShearRatio(ByRef g As Graphics, ByVal MyN As Integer,
                                             ByRef MyWW As WallResults, ByRef MyG As GraphSetting,
                                             ByVal Xo As Double, ByVal Yo As Double, ByRef MyFont As Font)


            Dim g1 As Integer
            Dim MyPen As New Pen(Color.Black)
            MyPen.Width = 2

            Dim MyBrush As New SolidBrush(Color.Black)
            Dim MyBrush1 As New SolidBrush(Color.Black)


            Dim Yscale As Double = MyG.ScaleX, Xscale As Double = MyG.ScaleY

            Dim MyPath As New System.Drawing.Drawing2D.GraphicsPath()
            Dim xMGLeft, xd, xMax, yd, yu, xx1, xx2 As Integer

            Dim MyBrushI As New SolidBrush(Color.Blue)
            Dim coloreRosso As Double, yR As Double, sRosso As Double


            If (MyG.ReverseY) Then


                xMGLeft = Xo + (MyWW.RES.x - MyG.Xmin) * Yscale

                xd = xMGLeft
                xMax = xMGLeft + MyWW.RES.W * Yscale
                yd = Yo + (MyG.Ymax - MyWW.RES.EL(0)) * Xscale
                xx2 = Math.Max(MyWW.RES.W * Yscale, 1)
                For g1 = 1 To MyWW.Nd()
                    yu = Yo + (MyG.Ymax - MyWW.RES.EL(g1)) * Xscale
                    xx1 = Math.Max(Math.Abs(yd - yu), 3)
                    If (MyWW.RES.DoNotUseBaseWall(g1, MyN) = False) Then


                        Try
                            ' The shear check value is coloured the same way as the combined
                            ' check, rounded to 1 decimal.
                            coloreRosso = Math.Round(MyWW.RES.StressCheckV(g1, MyN), 1)
                            MyBrushI.Color = interpolatedColor(coloreRosso)
                        Catch exc As Exception
                            MyBrushI.Color = Color.Red
                        End Try

                        g.FillRectangle(MyBrushI, xd, yd, xx2, xx1 + 1)

                    End If
                    yd = yu
                Next

                If (Show_MinMax) Then

                    sRosso = MyWW.RES.Top
                    yR = 0.0#
                    ' The label shows the largest shear check over rows 0 to Nd() at its
                    ' elevation. It stays at 0 and the top elevation when no value exceeds 0.
                    For g1 = 0 To MyWW.Nd()
                        If (MyWW.RES.StressCheckV(g1, MyN) > yR) Then
                            sRosso = MyWW.RES.EL(g1)
                            yR = MyWW.RES.StressCheckV(g1, MyN)
                        End If
                    Next


                    yd = Yo + (MyG.Ymax - sRosso) * Xscale - 5
                    g.DrawString(Math.Round(yR, 3), MyFont, MyBrush, xMax + 5, yd)
                End If

            End If

            MyPen.Dispose()
            MyBrush.Dispose()
            MyBrush1.Dispose()
            MyPath.Dispose()
            MyBrushI.Dispose()

        End Sub

        Public Shared Sub Draw_WallAxialForce(ByRef g As Graphics, ByVal MyN As Integer,
                         ByRef MyWW As WallResults, ByVal MyG As GraphSetting, ByVal SCLDraw As Double,
                         ByVal Xo As Double, ByVal Yo As Double, ByRef ShowStressC As Boolean, ByRef MyGS As GraphSetting, ByRef MyFont As Font, ByRef MyI As ProjectInformation)

            Dim p1 As Integer
            Dim MyPen As New Pen(Color.Black)
            MyPen.Width = 2


            Dim MyBrush As New SolidBrush(Color.Black)
            Dim MyBrush1 As New SolidBrush(Color.Black)
            Dim MyBrushI As New SolidBrush(Color.Blue)
            Dim yybb As Double, yybbD As Double

            Dim autoX As Integer = 1

            If (MyG.ReverseY) Then
                Dim yF As String
                If (Show_MinMax = True) Then
                    yybb = MyWW.RES.PmaxST(MyN)
                    yybbD = MyWW.RES.PminST(MyN)
                End If

                yF = MyI.UnitF & "/" & MyI.UnitL


                ' Sizes the single-column array from the P rows and copies stage MyN's values;
                ' dividing by autoX = 1 leaves them unchanged.
                p1 = MyWW.RES.P.GetUpperBound(0)


                Dim SArrayY(p1, 0) As Double
                Dim xsSTR As Double

                For p1 = 0 To MyWW.RES.P.GetUpperBound(0)
                    ' The values are copied unscaled; S is passed to the graph as its divisor
                    ' argument instead.
                    xsSTR = MyWW.RES.P(p1, MyN) / autoX
                    SArrayY(p1, 0) = xsSTR
                Next


                ' The axial curve takes its line style from setting 28 and its fill brush from
                ' setting 8.
                Draw_NewSinglePointGraph(g, 0, SArrayY, MyWW.RES.EL, MyWW.S, MyG, DrawResultsSettings(28), SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, yF, DrawResultsSettings(28).CustomType, DrawResultsSettings(8).MyFillBrush, False, MyGS, 1, MyFont)


            End If

            MyPen.Dispose()
            MyBrush.Dispose()
            MyBrush1.Dispose()
            MyBrushI.Dispose()

        End Sub

        Public Shared Sub Draw_WallHoopForce(ByRef g As Graphics, ByVal MyN As Integer,
                         ByRef MyWW As WallResults, ByRef MyG As GraphSetting, ByVal SCLDraw As Double,
                         ByVal Xo As Double, ByVal Yo As Double, ByRef MyGS As GraphSetting,
                         ByRef MyFont As Font, ByRef MyST As Stage,
                                           ByRef DS As DesignSection)


            Dim MyPen As New Pen(Color.DarkBlue)
            MyPen.Width = 2
            Dim MyBrush As New SolidBrush(Color.Black)

            Dim xx1, yy1 As Integer, MyBrushH As New SolidBrush(Color.Black)


            Dim Yscale As Double = MyG.ScaleY


            Dim yyMAX, xarray(,) As Double
            Dim Yarray() As Double, Yline(,) As Boolean
            Dim Mys, STR As String

            Dim ncntr As Integer = 1
            Dim g1 As Integer, g3 As Integer

            Dim N = (MyWW.RES.M.GetUpperBound(0) * 2) + 1

            ReDim xarray(N, 0), Yarray(N), Yline(N, 0)


            Mys = DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL


            Dim yHL As Double, ymaxHL As Double, negativeHL As Double, yHLmax As Double


            For g1 = 0 To MyWW.RES.M.GetUpperBound(0)
                g3 = g1 * 2
                xarray(g3, 0) = MyWW.RES.HoopI(g1, MyN)
                xarray(g3 + 1, 0) = MyWW.RES.HoopJ(g1, MyN)

                Yarray(g3) = MyWW.RES.EL(g1)
                Yarray(g3 + 1) = MyWW.RES.EL(g1)

                ' yyMAX starts at 0, so only a positive elevation is recorded here. The
                ' positive-hoop checks below also write yHLmax.
                If (Yarray(g3) > yyMAX) Then
                    yHLmax = MyWW.RES.EL(g1)
                    yyMAX = Yarray(g3)
                End If

                Yline(g3, 0) = MyWW.RES.DoNotUseBaseWall(g1, MyN)
                Yline(g3 + 1, 0) = MyWW.RES.DoNotUseBaseWall(g1, MyN)


                ' ymaxHL ends as the lowest hoop value at or below 0, at elevation yHL. negativeHL
                ' ends as the highest value at or above 0, at elevation yHLmax.
                If (MyWW.RES.HoopI(g1, MyN) < ymaxHL) Then
                    ymaxHL = MyWW.RES.HoopI(g1, MyN)
                    yHL = MyWW.RES.EL(g1)
                End If

                If (MyWW.RES.HoopI(g1, MyN) > negativeHL) Then
                    negativeHL = MyWW.RES.HoopI(g1, MyN)
                    yHLmax = MyWW.RES.EL(g1)
                End If

                If (MyWW.RES.HoopJ(g1, MyN) < ymaxHL) Then
                    ymaxHL = MyWW.RES.HoopJ(g1, MyN)
                    yHL = MyWW.RES.EL(g1)
                End If

                If (MyWW.RES.HoopJ(g1, MyN) > negativeHL) Then
                    negativeHL = MyWW.RES.HoopJ(g1, MyN)
                    yHLmax = MyWW.RES.EL(g1)
                End If
            Next

            ' Min/max labels are turned off in the graph call because this method draws its own
            ' labels below.
            Draw_NewSinglePointGraph(g, 0, xarray, Yarray, 1.0#, MyG, DrawResultsSettings(35), SCLDraw, MyWW.RES.x, Xo, Yo, False, Mys, DrawResultsSettings(9).CustomType, DrawResultsSettings(9).MyFillBrush, False, MyGS, ncntr, MyFont)

            If (Show_MinMax = True) Then


                ' The labels are placed from the axis zero stored in MyGS.CustomLocation.X, so
                ' they depend on Draw_MyXaxis having set that position.
                yy1 = Yo + (MyG.Ymax - yHL) * Yscale
                xx1 = MyGS.CustomLocation.X + ymaxHL * SCLDraw


                If (ymaxHL < 0) Then
                    STR = Math.Round(ymaxHL, ncntr) & " " & Mys
                    Dim Wd() As SizeF = {g.MeasureString(STR, MyFont)}
                    Dim Wds = Wd(0).Width
                    g.DrawString(STR, MyFont, MyBrushH, xx1 - 5 - Wds, yy1 - 7)
                End If


                yy1 = Yo + (MyG.Ymax - yHLmax) * Yscale
                ' The positive-hoop label row comes from yHLmax, as last written in the loop.
                xx1 = MyGS.CustomLocation.X + negativeHL * SCLDraw



                ' Positive hoop values are labelled 5 pixels to the right; negative ones, above,
                ' are right-aligned 5 pixels to the left.
                If (negativeHL > 0) Then
                    STR = Math.Round(negativeHL, ncntr) & " " & Mys

                    g.DrawString(STR, MyFont, MyBrushH, xx1 + 5, yy1 - 7)
                End If
            End If

            MyPen.Dispose()
            MyBrush.Dispose()
            MyBrushH.Dispose()

        End Sub


        Public Shared Sub Draw_WallAxialGeoCap(ByRef g As Graphics, ByVal MyN As Integer,
                         ByRef MyWW As WallResults, ByRef MyG As GraphSetting, ByVal SCLDraw As Double,
                         ByVal Xo As Double, ByVal Yo As Double, ByRef ShowStressC As Boolean, ByRef MyGS As GraphSetting, ByRef MyFont As Font, ByRef MyI As ProjectInformation)


            Dim p1 As Integer

            Dim MyBrush1 As New SolidBrush(Color.Blue)


            Dim autoX As Integer = 1

            If (MyG.ReverseY) Then

                ' Draws geotechnical axial capacities as four curves: compression and its design
                ' value on the positive side, tension and its design value negated to the negative
                ' side.
                Dim Mys As String = MyI.UnitF & "/" & MyI.UnitL

                'Disegna forza assiale capacity
                p1 = MyWW.RES.P.GetUpperBound(0)


                Dim SArrayYcompressionXX(p1, 0) As Double
                Dim SArrayYcompressionDesXX(p1, 0) As Double
                Dim SArrayYTensionXX(p1, 0) As Double
                Dim SArrayYTensionDesXX(p1, 0) As Double


                ' The For bound is evaluated once at loop start, so reusing p1 as both counter and
                ' bound still covers every row.
                For p1 = 0 To p1
                    SArrayYcompressionXX(p1, 0) = MyWW.PaxialCapCompressionGEO(p1, MyN)
                    SArrayYcompressionDesXX(p1, 0) = MyWW.PaxialCapCompressionGEO_DES(p1, MyN)
                    ' Tension capacities are negated so they plot opposite the compression
                    ' capacities.
                    SArrayYTensionXX(p1, 0) = -MyWW.PaxialCapTensionGEO(p1, MyN)
                    SArrayYTensionDesXX(p1, 0) = -MyWW.PaxialCapTensionGEO_DES(p1, MyN)
                Next

                ' The capacities use style 33 and the design capacities style 34, with S passed as
                ' the divisor argument.
                Call Draw_NewSinglePointGraph(g, 0, SArrayYcompressionXX, MyWW.RES.EL, MyWW.S, MyG, DrawResultsSettings(33), SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, Mys, DrawResultsSettings(33).CustomType, DrawResultsSettings(33).MyFillBrush, False, MyGS, 1, MyFont)

                Call Draw_NewSinglePointGraph(g, 0, SArrayYcompressionDesXX, MyWW.RES.EL, MyWW.S, MyG, DrawResultsSettings(34), SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, Mys, DrawResultsSettings(34).CustomType, DrawResultsSettings(34).MyFillBrush, False, MyGS, 1, MyFont)


                Call Draw_NewSinglePointGraph(g, 0, SArrayYTensionXX, MyWW.RES.EL, MyWW.S, MyG, DrawResultsSettings(33), SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, Mys, DrawResultsSettings(33).CustomType, DrawResultsSettings(33).MyFillBrush, False, MyGS, 1, MyFont)

                Call Draw_NewSinglePointGraph(g, 0, SArrayYTensionDesXX, MyWW.RES.EL, MyWW.S, MyG, DrawResultsSettings(34), SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, Mys, DrawResultsSettings(34).CustomType, DrawResultsSettings(34).MyFillBrush, False, MyGS, 1, MyFont)

            End If

        End Sub

        Public Shared Sub Draw_WallShearRatioDiagram(ByRef g As Graphics, ByVal MyN As Integer, ByRef MyWW As WallResults, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef ShowStressC As Boolean, ByRef MyGS As GraphSetting, ByRef MyFont As Font)


            Dim p1 As Integer
            Dim MyPen As New Pen(Color.Black)
            MyPen.Width = 2


            Dim MyBrush As New SolidBrush(Color.Black)
            Dim MyBrush1 As New SolidBrush(Color.Black)
            Dim MyBrushI As New SolidBrush(Color.Blue)


            Dim autoX As Integer = 3

            If (MyG.ReverseY) Then
                Dim yF As String

                yF = " "


                p1 = MyWW.RES.StressCheckV.GetUpperBound(0)


                Dim SArrayY(p1, 0) As Double


                ' Rows flagged DoNotUseBaseWall keep the array's default of 0, so excluded rows
                ' plot at zero ratio.
                For p1 = 0 To MyWW.RES.StressCheckV.GetUpperBound(0)
                    If Not (MyWW.RES.DoNotUseBaseWall(p1, MyN)) Then
                        SArrayY(p1, 0) = MyWW.RES.StressCheckV(p1, MyN)
                    End If

                Next


                ' Passes 3 in the position where other calls pass their decimal count, along with
                ' a blank unit label, since ratios have no unit.
                Draw_NewSinglePointGraph(g, 0, SArrayY, MyWW.RES.EL, 1.0#, MyG, DrawResultsSettings(32), SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, yF, DrawResultsSettings(28).CustomType, DrawResultsSettings(8).MyFillBrush, False, MyGS, autoX, MyFont)

            End If

            MyPen.Dispose()
            MyBrush.Dispose()
            MyBrush1.Dispose()
            MyBrushI.Dispose()

        End Sub


        Public Shared Sub Draw_WallCombinedRatioDiagram(ByRef g As Graphics, ByVal MyN As Integer, ByRef MyWW As WallResults, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef ShowStressC As Boolean, ByRef MyGS As GraphSetting, ByRef MyFont As Font)


            Dim p1 As Integer
            Dim MyPen As New Pen(Color.Black)
            MyPen.Width = 2


            Dim MyBrush As New SolidBrush(Color.Black)
            Dim MyBrush1 As New SolidBrush(Color.Black)
            Dim MyBrushI As New SolidBrush(Color.Blue)


            Dim autoX As Integer = 3

            If (MyG.ReverseY) Then
                Dim yF As String

                yF = " "


                p1 = MyWW.RES.StressCheck.GetUpperBound(0)


                Dim SArrayY(p1, 0) As Double


                ' Flagged rows are left at 0. The loop bound comes from the P rows while the array
                ' is sized from StressCheck.
                For p1 = 0 To MyWW.RES.P.GetUpperBound(0)
                    If Not (MyWW.RES.DoNotUseBaseWall(p1, MyN)) Then
                        SArrayY(p1, 0) = MyWW.RES.StressCheck(p1, MyN)
                    End If

                Next


                Draw_NewSinglePointGraph(g, 0, SArrayY, MyWW.RES.EL, 1.0#, MyG, DrawResultsSettings(30), SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, yF, DrawResultsSettings(28).CustomType, DrawResultsSettings(8).MyFillBrush, False, MyGS, autoX, MyFont)

            End If

            MyPen.Dispose()
            MyBrush.Dispose()
            MyBrush1.Dispose()
            MyBrushI.Dispose()

        End Sub


        Public Shared Sub Draw_WallMomentRatioDiagram(ByRef g As Graphics, ByVal MyN As Integer, ByRef MyWW As WallResults, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef ShowStressC As Boolean, ByRef MyGS As GraphSetting, ByRef MyFont As Font)


            Dim p1 As Integer
            Dim MyPen As New Pen(Color.Black)
            MyPen.Width = 2


            Dim MyBrush As New SolidBrush(Color.Black)
            Dim MyBrush1 As New SolidBrush(Color.Black)
            Dim MyBrushI As New SolidBrush(Color.Blue)


            Dim autoX As Integer = 3

            If (MyG.ReverseY) Then
                Dim yF As String

                yF = " "


                p1 = MyWW.RES.StressCheckM.GetUpperBound(0)


                Dim SArrayY(p1, 0) As Double


                ' Flagged rows stay at 0. The loop runs over the M rows into an array sized from
                ' StressCheckM.
                For p1 = 0 To MyWW.RES.M.GetUpperBound(0)
                    If Not (MyWW.RES.DoNotUseBaseWall(p1, MyN)) Then
                        SArrayY(p1, 0) = MyWW.RES.StressCheckM(p1, MyN)
                    End If

                Next


                Draw_NewSinglePointGraph(g, 0, SArrayY, MyWW.RES.EL, 1.0#, MyG, DrawResultsSettings(31), SCLDraw, MyWW.RES.x, Xo, Yo, Show_MinMax, yF, DrawResultsSettings(28).CustomType, DrawResultsSettings(8).MyFillBrush, False, MyGS, autoX, MyFont)

            End If

            MyPen.Dispose()
            MyBrush.Dispose()
            MyBrush1.Dispose()
            MyBrushI.Dispose()

        End Sub

    End Class


End Module

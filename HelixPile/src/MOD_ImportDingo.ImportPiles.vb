' Converts the piles of a parsed Dingo file into design sections of a 3D project, one section per
' pile, in a single pass over d.Piles. Each pile is first patched from the pile before it or from
' the project reference. It is then built either as a helical anchor appended to
' P3.HelicalAnchors, or as a non-helical pile whose cross sections are appended to the shared
' MOD_3D_Project.NonHelicalSections list and referenced by index. The pile is placed in the next
' design section, chosen by the by-reference counter iDS, with ground, water, piezometric
' envelope, load-test stages and analysis settings taken from the file and from remarks text.
' After the loop the settlement criteria are reset, and a default drilled section is added when
' the project has none.
Imports DeepExLinkCsharp


Partial Module MOD_ImportDingo

    Partial Public Class DingoImporter
        ''' <summary>
        ''' iDS is the index of the last design section already used. It is advanced once for each
        ''' pile that reaches the design-section step, so on return it points at the last section
        ''' filled and a caller can keep appending. A pile that throws is skipped by the Catch at
        ''' the end of the loop, and anything already added for it to the shared anchor or section
        ''' lists stays there.
        ''' </summary>
        Public Sub ImportPilesToDaldaDex(ByRef d As DingoFile, ByRef P3 As Project3D_Deep, ByRef iDS As Integer)

            Dim iPile As Integer = -1
            ' Tip multipliers stay at 1.0 unless the project name mentions base grouting. They are
            ' applied further down only to piles whose remarks say "base grouted"; for example, a
            ' base grouted project gives such piles 3.3 on base resistance and 4.0 on elastic
            ' response.
            Dim tipResponseMulti As Double = 1.0
            Dim tipBaseMulti As Double = 1.0
            If d.ProjectInfo.Name IsNot Nothing Then
                If d.ProjectInfo.Name.ToLower.Contains("base grouted") Then
                    tipBaseMulti = 3.3
                    tipResponseMulti = 4.0
                End If
            End If

            Dim pressureEnv As New List(Of CustomPressureEnvelope)
            Dim sitGWT As Double = 0.0
            If d.ProjectInfo IsNot Nothing Then
                ' The project reference also serves as the site level passed to
                ' GeneratePressureEnvelopes.
                sitGWT = SafeParseDouble(d.ProjectInfo.Reference)
            End If
            If d.Piezometric IsNot Nothing Then
                If d.Piezometric.Count > 0 Then
                    ' Envelopes are generated only when piezometric data exist. Otherwise the list
                    ' stays empty, and every pile keeps the default water table set further down.
                    pressureEnv = GeneratePressureEnvelopes(d.Piezometric, sitGWT, 10.0)
                End If
            End If
            ' Borings are read from index 1 (P3.Borings(1) below), so when the list holds a single
            ' entry a default boring B1 is appended to make index 1 available.
            If P3.Borings.Count = 1 Then
                Dim b1 As New MOD_BoringClass.Boring(False, False)
                b1.Name = "B1"
                b1.MyLayers(1).Ko = 0.5
                P3.Borings.Add(b1)
            End If
            Dim iSection As Integer = -1
            For Each p In d.Piles
                iPile += 1


                Try

                    ' A missing length is inherited from the previous pile, which has itself
                    ' already been patched, so a run of piles without length all take the last
                    ' known value. The first pile defaults to 10.0.
                    If p.Length Is Nothing Then
                        If iPile > 0 Then
                            If d.Piles(iPile - 1).Length IsNot Nothing Then
                                p.Length = d.Piles(iPile - 1).Length
                            End If
                        Else
                            p.Length = 10.0
                        End If
                    End If
                    If p.GroundLevel Is Nothing Then
                        If iPile > 0 Then
                            If d.Piles(iPile - 1).GroundLevel IsNot Nothing Then
                                p.GroundLevel = d.Piles(iPile - 1).GroundLevel
                            End If
                        Else
                            ' For the first pile, a missing ground level falls back to the project
                            ' reference. CDbl throws on non-numeric text, which the Catch below
                            ' turns into skipping this pile.
                            If d.ProjectInfo.Reference IsNot Nothing Then
                                p.GroundLevel = CDbl(d.ProjectInfo.Reference)
                            Else
                                p.GroundLevel = 0.0
                            End If
                        End If
                    End If
                    Dim pl As New MOD_PileClass.Pile
                    pl.MyPile.Name = p.Id
                    Dim LcensoLibero As Double = 0.0
                    Dim oPilesGewi As Boolean = False
                    ' Installation methods beginning with "screwing" or "heli" take the helical
                    ' branch; all others are treated as non-helical piles built from cross
                    ' sections.
                    If p.InstallationMethod.ToLower.StartsWith("screwing") Or p.InstallationMethod.ToLower.StartsWith("heli") Then
                        'elica
                        Dim elica As MOD_Helical.Helical_Anchor = ImportHelicalSection(p, pl, P3.Borings(1), iSection, P3.GeneralInfo)

                        Dim mysec As New Lsection
                        mysec.Li = 0.0
                        mysec.Lf = p.Length
                        mysec.dL = p.Length
                        mysec.NonHelicalIndex = 0
                        ' The anchor is appended by growing P3.HelicalAnchors one slot (index 0
                        ' when the array is still Nothing). The pile's Index points at that slot,
                        ' so plate positions are generated from the shared array.
                        Dim iAnc As Integer = -1
                        If P3.HelicalAnchors IsNot Nothing Then
                            iAnc = P3.HelicalAnchors.GetUpperBound(0)
                        End If
                        iAnc += 1
                        ReDim Preserve P3.HelicalAnchors(iAnc)
                        P3.HelicalAnchors(iAnc) = New Helical_Anchor
                        elica.Copy(elica, P3.HelicalAnchors(iAnc))
                        pl.MyPile.Index = iAnc
                        pl.MyPile.Li.Add(mysec)
                        ' A helical pile gets a fixed 0.5 free length at the head; for example, a
                        ' length of 12.0 gives Lfix 11.5 and Lfree 0.5.
                        pl.MyPile.Lfix = p.Length - 0.5
                        pl.MyPile.Lfree = 0.5
                        pl.MyPile.GeneratePlatePositions(False, P3.HelicalAnchors)
                        pl.MyPile.GeneralType = 1
                        pl.MyPile.kUnbraced = 1.0
                        pl.MyPile.Redim_Support_Nstages(0)
                        pl.Redim_ResultsNstages(0, False)
                        pl.MyPile.IsActive(0) = True
                    Else 'micropalo tubfix barrette
                         'non elica
                        Dim newEl As Object = ImportPileNonHelicalSection(p, pl, P3.Borings(1), iSection)
                        ' The counts before and after AddRange bracket the sections just added:
                        ' they sit at indices iSectioniniziale+1 to iSectionfinale, and the
                        ' difference tells whether the pile has one section or several.
                        Dim iSectioniniziale As Integer = MOD_3D_Project.NonHelicalSections.Count - 1
                        MOD_3D_Project.NonHelicalSections.AddRange(newEl)
                        Dim iSectionfinale As Integer = MOD_3D_Project.NonHelicalSections.Count - 1
                        Dim iSectionMain As Integer = MOD_3D_Project.NonHelicalSections.Count - 1
                        If iSectionfinale - iSectioniniziale = 1 Then
                            Dim mysec As New Lsection
                            mysec.Li = 0.0
                            mysec.Lf = p.Length
                            mysec.dL = p.Length
                            mysec.NonHelicalIndex = iSectionMain
                            pl.MyPile.Li.Add(mysec)
                        Else
                            'multi section
                            Dim yyi As Double = 0.0
                            ' Multi-section piles are split into 3.66 segments. Piles with install
                            ' method 6 and a positive PileTypeDD other than 5 instead get a long
                            ' first segment and a 0.5 end segment.
                            Dim s4 As Double = 3.66
                            Dim downUp As Boolean = False
                            If pl.MyPile.PileInstallMethod = 6 Then
                                If pl.MyPile.PileTypeDD > 0 And pl.MyPile.PileTypeDD <> 5 Then
                                    s4 = 0.5
                                    downUp = True
                                End If
                            End If
                            If downUp = False Then
                                Dim mysec As Lsection
                                ' Segments are stacked from the head downward, starting with the
                                ' last section added. For example, three added sections give
                                ' 0-3.66 (last), 3.66-7.32 and 7.32-10.98 (first), leaving yyi at
                                ' 10.98. With no sections added the loop does not run.
                                For i = iSectionfinale To iSectioniniziale + 1 Step -1
                                    mysec = New Lsection
                                    mysec.Li = yyi
                                    mysec.Lf = yyi + s4
                                    mysec.dL = mysec.Lf - mysec.Li
                                    mysec.NonHelicalIndex = i
                                    pl.MyPile.Li.Add(mysec)
                                    yyi += s4
                                Next
                            Else
                                ' The first segment runs from the head to 0.5 above the tip using
                                ' the first added section, and the second covers the last 0.5
                                ' using the last added section; for example, a length of 15.0
                                ' gives 0-14.5 and 14.5-15.0.
                                Dim mysecA As Lsection = New Lsection
                                mysecA.Li = yyi
                                mysecA.Lf = yyi + p.Length - s4
                                mysecA.dL = mysecA.Lf - mysecA.Li
                                mysecA.NonHelicalIndex = iSectioniniziale + 1
                                pl.MyPile.Li.Add(mysecA)
                                Dim mysecb As Lsection = New Lsection
                                mysecb.Li = mysecA.Lf
                                mysecb.Lf = mysecA.Lf + s4
                                mysecb.dL = mysecb.Lf - mysecb.Li
                                mysecb.NonHelicalIndex = iSectionfinale
                                pl.MyPile.Li.Add(mysecb)
                                yyi += s4
                            End If
                            ' Stacked length beyond the pile length becomes LcensoLibero, which is
                            ' later added to Z so the excess sits above ground; in the
                            ' three-segment example with length 10.0 it is 0.98. In the
                            ' two-segment case yyi is only 0.5, so the excess is nonzero only for
                            ' lengths up to 0.5.
                            If yyi >= p.Length Then
                                LcensoLibero = yyi - p.Length
                            End If
                        End If

                        ' Non-helical piles default to a 0.1 free length, replaced by the casing
                        ' depth only when the casing type mentions a sleeve or an inner casing.
                        pl.MyPile.Lfree = 0.1
                        If p.CasingDepth IsNot Nothing Then
                            If p.CasingType.ToLower.Contains("sleeve") Or p.CasingType.ToLower.Contains("inner") Then
                                pl.MyPile.Lfree = CDbl(p.CasingDepth)
                            End If
                        End If
                        If p.InstallationMethod IsNot Nothing Then
                            ' A "misc" pile in GEWI material is re-tagged as install method 6 with
                            ' PileTypeDD 5, and the flag later changes the adhesion settings. The
                            ' retag runs after the segmenting above, so it does not affect how the
                            ' sections were split.
                            If p.InstallationMethod.ToLower = "misc" Then
                                If p.Material IsNot Nothing Then
                                    If p.Material.ToLower.Contains("gewi") Then
                                        pl.MyPile.PileInstallMethod = 6
                                        pl.MyPile.PileTypeDD = 5
                                        oPilesGewi = True
                                    End If
                                End If
                            End If
                        End If
                        pl.MyPile.Lfix = p.Length - pl.Lfree
                        pl.MyPile.kUnbraced = 1.0
                        pl.MyPile.Redim_Support_Nstages(0)
                        pl.Redim_ResultsNstages(0, False)
                        pl.MyPile.IsActive(0) = True
                        If p.SupportFluid IsNot Nothing Then
                            pl.MyPile.DrillingFluid = RecognizeDrillingFluid(p.SupportFluid)
                        End If

                    End If
                    If p.GroundLevel IsNot Nothing Then
                        pl.MyPile.Z = CDbl(p.GroundLevel)
                        ' A ground level of exactly 0 is treated as unset and replaced by the
                        ' project reference when that converts. If the conversion throws, the
                        ' exception is ignored and Z stays 0.
                        If pl.MyPile.Z = 0 Then
                            If d.ProjectInfo.Reference <> "" Then
                                Try
                                    Dim valoreNuovo As Double = CDbl(d.ProjectInfo.Reference) 'e.g 3.0
                                    pl.MyPile.Z = valoreNuovo
                                Catch ex As Exception
                                End Try
                            End If

                        End If
                    Else
                        If d.ProjectInfo.Reference IsNot Nothing Then
                            If d.ProjectInfo.Reference <> "" Then
                                pl.MyPile.Z = CDbl(d.ProjectInfo.Reference)
                            End If
                        End If
                    End If
                    ' zTerreno keeps the ground elevation without LcensoLibero, so surface and
                    ' water are placed at ground while the pile head may be raised above it.
                    Dim zTerreno As Double = pl.MyPile.Z
                    pl.MyPile.Z += LcensoLibero
                    ' Each pile takes the next design section; the array is extended by one when
                    ' the counter passes its upper bound.
                    iDS += 1
                    If iDS > P3.DesignSections.GetUpperBound(0) Then
                        MOD_DesignSection.ADD_DesignSection(P3.DesignSections, False)
                    End If
                    Dim SZ As MOD_DesignSection.DesignSection = P3.DesignSections(iDS)
                    Dim iSdm As Integer = MOD_BoringClass.Boring.ReturnIndexFromName(P3.Borings, pl.MyPile.Name)
                    ' The boring is looked up by the pile's name, and any result below 1 falls
                    ' back to boring 1.
                    SZ.BoringIndex = Math.Max(1, iSdm)


                    ' A negative level is read as a depth below the boring top when that top is
                    ' positive. For example, EL(1) 5.0 and Z -2.0 give Z 3.0, which also becomes
                    ' the ground elevation. Any LcensoLibero added above is already part of Z at
                    ' this point.
                    If p.GroundLevel IsNot Nothing AndAlso pl.MyPile.Z < 0 Then
                        If P3.Borings(SZ.BoringIndex).EL(1) > 0 Then
                            pl.MyPile.Z = P3.Borings(SZ.BoringIndex).EL(1) + pl.MyPile.Z
                            zTerreno = pl.MyPile.Z
                        End If
                    End If
                    SZ.ResetStages(0)
                    SZ.PileSupports = New List(Of MOD_PileClass.Pile)
                    Dim inS As Integer = SZ.GetNumberOfWalls
                    ' Water unit weight is set to 10 for every staging entry from 0 to
                    ' GetNumberOfWalls inclusive.
                    For i = 0 To inS
                        SZ.Staging(i).Water.g = 10
                    Next
                    SZ.PileSupports.Add(pl)
                    ' The view window spans from 10 above the head to 10 below the tip, and 15 to
                    ' either side. For example, Z 3.0, Lfix 11.5 and Lfree 0.5 give Top 13.0 and
                    ' Bottom -19.0.
                    SZ.ProjectInfo.Top = pl.Z + 10.0
                    SZ.ProjectInfo.Name = "Pile " + p.Id
                    SZ.ProjectInfo.Bottom = pl.Z - pl.Lfix - pl.Lfree - 10.0
                    SZ.ProjectInfo.Right = 15.0
                    SZ.ProjectInfo.Left = -15.0
                    ReDim SZ.Stages(0).SurfaceL(1)
                    SZ.Stages(0).SurfaceL(0).X = SZ.ProjectInfo.Left
                    SZ.Stages(0).SurfaceL(1).X = SZ.ProjectInfo.Right
                    SZ.Stages(0).SurfaceL(0).Y = zTerreno
                    SZ.Stages(0).SurfaceL(1).Y = zTerreno
                    ' Water defaults to 3.0 below ground. A project groundwater level is instead
                    ' measured as a depth below the higher of ground and boring top; for example,
                    ' ground 3.0, boring top 5.0 and level 2.0 give 3.0.
                    SZ.Stages(0).Water.Z = zTerreno - 3.0
                    SZ.Stages(0).Water.Mode = 1
                    If d.ProjectInfo.GroundWaterLevel IsNot Nothing Then
                        SZ.Stages(0).Water.Z = Math.Max(zTerreno, P3.Borings(SZ.BoringIndex).EL(1)) - d.ProjectInfo.GroundWaterLevel
                    End If
                    SZ.Stages(0).HelicalSettings.PerformDepthAnalysis = False   'non deve fare copy e shift
                    SZ.Stages(0).HelicalSettings.BearingCapEquation = 1
                    SZ.Stages(0).HelicalSettings.DFRC = 100.0
                    ' DFRC is 100 for every pile except install method 2, which gets 50.
                    If SZ.PileSupports(0).MyPile.PileInstallMethod = 2 Then
                        SZ.Stages(0).HelicalSettings.DFRC = 50.0
                    End If

                    Dim piezoIndexGlobal As Integer = -1
                    Dim piezoIndexID As Integer = -1
                    ' An envelope named after the pile Id takes precedence over the one named
                    ' SITE. A match is taken via Clone and switches water to mode 4; without a
                    ' match the empty envelope and mode 1 remain.
                    SZ.Stages(0).UPRESSL = New CustomPressureEnvelope
                    If pressureEnv IsNot Nothing Then
                        piezoIndexGlobal = CustomPressureEnvelope.ReturnIndexFromName(pressureEnv, "SITE")
                        piezoIndexID = CustomPressureEnvelope.ReturnIndexFromName(pressureEnv, p.Id)
                        If piezoIndexID >= 0 Then
                            SZ.Stages(0).UPRESSL = pressureEnv(piezoIndexID).Clone
                            SZ.Stages(0).Water.Mode = 4
                        ElseIf piezoIndexGlobal >= 0 Then
                            SZ.Stages(0).UPRESSL = pressureEnv(piezoIndexGlobal).Clone
                            SZ.Stages(0).Water.Mode = 4
                        End If
                    End If

                    SZ.UseCustomLineMode = False
                    SZ.LayerLines = New List(Of SurfaceLine)
                    SZ.ApplyAxialGeoSuggestedSettings()
                    SZ.PileSupports(0).ResetLoad(0, 1.0, 0.0, 0.0)
                    'assegna prova 
                    SZ.Stages(0).LoadTestIndex = MOD_LoadTest.LoadTest.ReturnIndexFromPileID(MOD_3D_Project.LoadTestRecords, p.Id)
                    ' A boring whose top is still at 0 is moved by the pile's Z, and only when
                    ' that Z is positive.
                    If P3.Borings(SZ.BoringIndex).EL(1) = 0 Then
                        If pl.MyPile.Z > 0 Then
                            P3.Borings(SZ.BoringIndex).Move(0.0, pl.MyPile.Z)
                        End If
                    End If
                    SZ.SPTindex = -1
                    SZ.Name = "Pile: " + pl.MyPile.Name
                    If p.Remarks IsNot Nothing AndAlso p.Remarks <> "" Then
                        ' Remarks mentioning both "void" and "base" switch bearing capacity to the
                        ' user formula and tag the section name.
                        If p.Remarks.ToLower.Contains("void") And p.Remarks.ToLower.Contains("base") Then
                            SZ.Stages(0).HelicalSettings.BearingCapacityFormulation = CalculationMethodCapacity.UserFormula
                            SZ.Name += " (voided base)"
                        End If
                    End If

                    ' MySteelCode and MySupportConcCodeALL are kept equal to the code indices set
                    ' here.
                    SZ.ConcCodeIndex = 22
                    SZ.SteelCodeIndex = 26
                    SZ.MySteelCode = SZ.SteelCodeIndex
                    SZ.MySupportConcCodeALL = SZ.ConcCodeIndex
                    SZ.Stages(0).HelicalSettings.IgnoreCPTsoilStrengths = False
                    ' A matched load test names the section and stage after it. It also enables a
                    ' settlement analysis with Settlement_Ymax 5.0, MaxDepth 30.0 and DeltaDepth
                    ' 0.25, and keeps the depth analysis off.
                    If SZ.Stages(0).LoadTestIndex >= 0 Then
                        SZ.Name += " - Test: " + MOD_3D_Project.LoadTestRecords(SZ.Stages(0).LoadTestIndex).Name
                        SZ.Stages(0).Name = "Test: " + MOD_3D_Project.LoadTestRecords(SZ.Stages(0).LoadTestIndex).Name
                        SZ.Stages(0).HelicalSettings.PerformSettlementAnalysis = True
                        SZ.Stages(0).HelicalSettings.PerformDepthAnalysis = False
                        SZ.Stages(0).HelicalSettings.Settlement_Ymax = 5.0
                        SZ.Stages(0).HelicalSettings.MaxDepth = 30.0
                        SZ.Stages(0).HelicalSettings.DeltaDepth = 0.25
                    End If
                    ' Any remarks switch disturbance effects on. "not base grouted" is tested
                    ' first because it also contains "base grouted", and it resets both tip
                    ' multipliers to 1.0. Voided base is tested after base grouting, so its
                    ' near-zero base resistance wins when remarks mention both.
                    If p.Remarks IsNot Nothing Then
                        SZ.Stages(0).HelicalSettings.ConsiderDisturbanceEffects = True
                        If p.Remarks.ToLower.Contains("not base grouted") Then
                            SZ.Stages(0).HelicalSettings.ConsiderDisturbanceEffects = True
                            SZ.Stages(0).HelicalSettings.ConsiderCustomTipResponse = False
                            SZ.Stages(0).HelicalSettings.mTipBaseResistance = 1.0
                            SZ.Stages(0).HelicalSettings.mTipElasticResponse = 1.0
                        Else
                            If p.Remarks.ToLower.Contains("base grouted") Then
                                SZ.Stages(0).HelicalSettings.ConsiderDisturbanceEffects = False
                                SZ.Stages(0).HelicalSettings.ConsiderCustomTipResponse = True
                                SZ.Stages(0).HelicalSettings.mTipBaseResistance = tipBaseMulti
                                SZ.Stages(0).HelicalSettings.mTipElasticResponse = tipResponseMulti
                            End If
                            If p.Remarks.ToLower.Contains("voided") And p.Remarks.ToLower.Contains("base") Then
                                SZ.Stages(0).HelicalSettings.ConsiderDisturbanceEffects = False
                                SZ.Stages(0).HelicalSettings.ConsiderCustomTipResponse = True
                                SZ.Stages(0).HelicalSettings.mTipBaseResistance = 0.0001
                                SZ.Stages(0).HelicalSettings.mTipElasticResponse = 1.0
                            End If
                        End If
                    End If

                    SZ.GlobalXY.Xmin = SZ.ProjectInfo.Left
                    SZ.GlobalXY.Xmax = SZ.ProjectInfo.Right
                    SZ.GlobalXY.Ymax = SZ.ProjectInfo.Top
                    SZ.GlobalXY.Ymin = SZ.ProjectInfo.Bottom
                    SZ.MyInfo = SZ.ProjectInfo
                    ' GEWI piles flagged above get adhesion mode 1 with Cmult 0.7.
                    If oPilesGewi = True Then
                        SZ.Stages(0).HelicalSettings.MyTB.Adhesion_Mode = 1
                        SZ.Stages(0).HelicalSettings.MyTB.Cmult = 0.7
                    End If


                    ' Stage 0 holds the test found above. Each test after the first in the list
                    ' adds stage i linked to vTest(i), so n tests give stages 0 to n-1.
                    Dim vTest As List(Of Integer) = MOD_LoadTest.LoadTest.ReturnListFromPileID(MOD_3D_Project.LoadTestRecords, p.Id)
                    If vTest IsNot Nothing AndAlso vTest.Count > 1 Then
                        For i = 1 To vTest.Count - 1
                            SZ.AddStage(SZ.Stages, i)
                            SZ.Stages(i).LoadTestIndex = vTest(i)
                            SZ.Stages(i).Name = "Test: " + MOD_3D_Project.LoadTestRecords(SZ.Stages(i).LoadTestIndex).Name
                        Next
                    End If
                    ' Loads are set stage by stage. Each stage with a test gets a unit axial load:
                    ' -1.0 for tension tests and 1.0 otherwise. Stages without a test keep their
                    ' existing value.
                    SZ.PileSupports(0).MyLoads.MyLoads(0).IsSameAllStages = False
                    For js = 0 To SZ.GetNumberOfStages
                        If SZ.Stages(js).LoadTestIndex >= 0 Then
                            If MOD_3D_Project.LoadTestRecords(SZ.Stages(js).LoadTestIndex).IsTensionTest Then
                                SZ.PileSupports(0).MyLoads.MyLoads(0).VAL(js).FZ = -1.0
                            Else
                                SZ.PileSupports(0).MyLoads.MyLoads(0).VAL(js).FZ = 1.0
                            End If
                        End If
                    Next

                    ' Lateral tests reuse existing stages from index 0 and add stages only beyond
                    ' the current last one. A shared stage keeps its axial test index, but its
                    ' name is replaced with the lateral test name.
                    Dim vTestlat As List(Of Integer) = MOD_LoadTest.LoadTest.ReturnListFromPileID(MOD_3D_Project.LoadTestRecordsLat, p.Id)
                    If vTestlat IsNot Nothing AndAlso vTestlat.Count > 0 Then
                        Dim imax As Integer = SZ.GetNumberOfStages
                        For i = 0 To vTestlat.Count - 1
                            If i > imax Then SZ.AddStage(SZ.Stages, i)
                            SZ.Stages(i).LateralLoadIndex = vTestlat(i)
                            SZ.Stages(i).Name = "Lat Test: " + MOD_3D_Project.LoadTestRecordsLat(SZ.Stages(i).LateralLoadIndex).Name
                        Next
                    End If

                    ' SPT records are matched by pile name only when any exist; otherwise SPTindex
                    ' stays -1 as set above.
                    If P3.SPT_Records.Count > 0 Then
                        SZ.SPTindex = SPT_Record.ReturnIndexFromName(P3.SPT_Records, pl.MyPile.Name, True)
                    End If

                Catch ex As Exception
                    ' Any failure abandons the rest of this pile and moves on to the next one. iDS
                    ' has advanced only if the failure came after the design-section step.
                    iPile = iPile
                End Try
            Next
            ' An existing settlement criteria array is cut to one entry set to the Davisson
            ' criterion in the project unit system. A Nothing array is left as it is.
            If PileSettlementCriteria IsNot Nothing Then
                ReDim Preserve PileSettlementCriteria(0)
                PileSettlementCriteria(0) = New PileSettlementAcceptance
                PileSettlementCriteria(0).SetFrom_Davisson(P3.GeneralInfo.UnitSystem)
            End If
            Dim aggiungi1PilozzoBase As Boolean = False
            ' When the project has no non-helical sections, a default circular drilled RC section,
            ' built by the wizard from rebar entry 3, is added so that at least one exists.
            If P3.NonHelicalSections Is Nothing Then aggiungi1PilozzoBase = True
            If aggiungi1PilozzoBase = False Then
                If P3.NonHelicalSections.Count = 0 Then aggiungi1PilozzoBase = True
            End If
            If aggiungi1PilozzoBase Then
                Dim sez As New ConcreteCirSec("Drilled RC Pile" + CStr(MOD_3D_Project.NonHelicalSections.Count))
                sez.WizardInput(60, 10, MOD_3D_Project.Rebars(3).Ast, 8, MOD_3D_Project.Rebars(3).Name, 0, 0)
                sez.ParametrizationConcreteSection()
                sez.Name = Mod_Math.GREEK_PHI & "600"
                P3.NonHelicalSections.Add(sez)
            End If

        End Sub


    End Class
End Module

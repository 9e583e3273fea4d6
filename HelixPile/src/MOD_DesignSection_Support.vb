' Relabels result data series in English or Italian, builds the visibility mask for the result
' legend and draws it, adds, deletes or inserts construction stages while keeping child sections
' in step with their parent, and builds a section's default stage list. Each array-based stage
' editor finds the children of nSection and the parent section by index and copies the parent onto
' each child. It then applies the same stage edit to each child and then to the parent, through
' the single-section overload or directly, and afterwards refreshes stage names or clamps the
' current stage. The single-section overloads keep Nstages equal to the last stage index and call
' ResetCalculatedDesignSection, so any stage change invalidates earlier analysis.
Partial Module MOD_DesignSection

    ''' <summary>
    ''' Lnumber 1 selects the Italian titles and any other value selects the English ones. Only
    ''' slots 0-4, 6-10, 23, 24 and 26-34 are rewritten; every other slot keeps its existing titles,
    ''' so MyDS needs at least 35 entries. A shorter array raises inside the Try, which swallows it,
    ''' leaving slots before the bad index renamed and the rest unchanged. Nothing is returned, so
    ''' the result is always Nothing.
    ''' </summary>
    Function ResetResultDataSeriesSettingsLanguage(ByRef MyDS() As MODgraphs.DataSeriesSettings, ByRef Lnumber As Integer)
        Try
            Dim Mya As Integer
            ' Both branches write the same set of indices, so a series added to one language needs
            ' the same index in the other.
            If Lnumber <> 1 Then
                Mya = 0
                MyDS(Mya).Title = "Effective hor. soil pressures"
                MyDS(Mya).ShortTitle = "Soil sh'"
                Mya = 1
                MyDS(Mya).Title = "Total vertical soil pressures"
                MyDS(Mya).ShortTitle = "Soil svt"
                Mya = 2
                MyDS(Mya).Title = "Effective vertical soil pressures"
                MyDS(Mya).ShortTitle = "Soil sv'"
                Mya = 3
                MyDS(Mya).Title = "Net total wall pressures (factored)"
                MyDS(Mya).ShortTitle = "Net hor. WL"
                Mya = 4
                MyDS(Mya).Title = "Net Factored Water Pressures"
                MyDS(Mya).ShortTitle = "Water uNet"

                Mya = 6    ' as such, it is not used in the calculations to produce summaries
                MyDS(Mya).Title = "Water Pressures"
                MyDS(Mya).ShortTitle = "Water u"
                Mya = 7
                MyDS(Mya).Title = "Surcharge"
                MyDS(Mya).ShortTitle = "Sur. q"

                'Pile and wall:
                Mya = 8
                MyDS(Mya).Title = "Wall Bending"
                MyDS(Mya).ShortTitle = "Moment"
                Mya = 9
                MyDS(Mya).Title = "Wall Shear"
                MyDS(Mya).ShortTitle = "Shear"
                Mya = 10
                MyDS(Mya).Title = "Wall Displacement"
                MyDS(Mya).ShortTitle = "Wall Dx"

                'Seismic pressures:
                Mya = 23
                MyDS(Mya).Title = "Seismic pressures"
                MyDS(Mya).ShortTitle = "EQ."

                Mya = 24
                MyDS(Mya).Title = "Pile head settlement"
                MyDS(Mya).ShortTitle = "Settlement y"

                Mya = 26
                MyDS(Mya).Title = "Axial load"
                MyDS(Mya).ShortTitle = "Axial load"

                Mya = 27
                MyDS(Mya).Title = "Shear capacity"
                MyDS(Mya).ShortTitle = "Wall Vcap"


                Mya = 28
                MyDS(Mya).Title = "Axial design capacity (+comp)"
                MyDS(Mya).ShortTitle = "Cap.geo.DES (+Comp)"

                Mya = 29
                MyDS(Mya).Title = "Hydraulic Gradient"
                MyDS(Mya).ShortTitle = "iHYD"


                'Wall Ratios:
                Mya = 30
                MyDS(Mya).Title = "Combined wall check ratio"
                MyDS(Mya).ShortTitle = "Wall comb."
                Mya = 31
                MyDS(Mya).Title = "Moment wall check ratio"
                MyDS(Mya).ShortTitle = "Moment RAT."
                Mya = 32
                MyDS(Mya).Title = "Shear wall check ratio"
                MyDS(Mya).ShortTitle = "Shear RAT."


                Mya = 33
                MyDS(Mya).Title = "Ultimate cumulative axial geotech capacity (comp)"
                MyDS(Mya).ShortTitle = "Cap.geo.ULT (+Comp)"

                Mya = 34
                MyDS(Mya).Title = "Design cumulative axial geotech capacity (comp)"
                MyDS(Mya).ShortTitle = "Cap.geo.DES (+Comp)"

            Else


                Mya = 0
                MyDS(Mya).Title = "Sforzi efficaci orizzontali"
                MyDS(Mya).ShortTitle = "Terreno sh'"
                Mya = 1
                MyDS(Mya).Title = "Sforzi totali verticali"
                MyDS(Mya).ShortTitle = "Terreno svt"
                Mya = 2
                MyDS(Mya).Title = "Sforzi efficaci verticali"
                MyDS(Mya).ShortTitle = "Terreno sv'"
                Mya = 3
                MyDS(Mya).Title = "Sforzi totali netti (fattorizzati)"
                MyDS(Mya).ShortTitle = "Netti or. WL"
                Mya = 4
                MyDS(Mya).Title = "Pressioni dell'acqua nette fatorrizzate"
                MyDS(Mya).ShortTitle = "Acqua uNet"
                Mya = 6  ' as such, it is not used in the calculations to produce summaries
                MyDS(Mya).Title = "Pressioni dell'acqua"
                MyDS(Mya).ShortTitle = "Acqua u"
                Mya = 7
                MyDS(Mya).Title = "Sovraccarico"
                MyDS(Mya).ShortTitle = "Sovr. q"

                'Pile and wall:
                Mya = 8
                MyDS(Mya).Title = "Momenti flettenti"
                MyDS(Mya).ShortTitle = "Momento"
                Mya = 9
                MyDS(Mya).Title = "Azioni taglianti"
                MyDS(Mya).ShortTitle = "Taglio"
                Mya = 10
                MyDS(Mya).Title = "Spostamenti"
                MyDS(Mya).ShortTitle = "Paratia Dx"

                'Seismic pressures:
                Mya = 23
                MyDS(Mya).Title = "Pressioni sismiche"
                MyDS(Mya).ShortTitle = "Sisma"

                Mya = 24
                MyDS(Mya).Title = "Cedimenti"
                MyDS(Mya).ShortTitle = "Cedimento Dz"

                Mya = 26
                MyDS(Mya).Title = "Momento resistente"
                MyDS(Mya).ShortTitle = "Paratia Mcap"

                Mya = 27
                MyDS(Mya).Title = "Capacita' a taglio"
                MyDS(Mya).ShortTitle = "Paratia Vcap"

                Mya = 28
                MyDS(Mya).Title = "Azione assiale (+comp.)"
                MyDS(Mya).ShortTitle = "Assiale (+comp.)"


                Mya = 29
                MyDS(Mya).Title = "Gradiente idraulico"
                MyDS(Mya).ShortTitle = "iHYD"


                'Wall Ratios:
                Mya = 30
                MyDS(Mya).Title = "Tasso di sfruttamento combinato"
                MyDS(Mya).ShortTitle = "Paratia comb."

                Mya = 31
                MyDS(Mya).Title = "Tasso di sfruttamento momento"
                MyDS(Mya).ShortTitle = "Momento RAT."

                Mya = 32
                MyDS(Mya).Title = "Tasso di sfruttamento taglio"
                MyDS(Mya).ShortTitle = "Taglio RAT."

                Mya = 33
                ' Slots 33 and 34 keep English text in both branches.
                MyDS(Mya).Title = "Ultimate cumulative axial geotech capacity (comp)"
                MyDS(Mya).ShortTitle = "Cap.geo.ULT (+Comp)"

                Mya = 34
                MyDS(Mya).Title = "Design cumulative axial geotech capacity (comp)"
                MyDS(Mya).ShortTitle = "Cap.geo.DES (+Comp)"


            End If

        Catch ex As Exception

        End Try

    End Function
    ''' <summary>
    ''' Builds a separate legend mask (Mya) from the diagram flags in DRB, so a series can be listed
    ''' without its own flag, or hidden despite it. DRB must reach index 48. A shorter array
    ''' throws inside the Try and no legend is drawn.
    ''' </summary>
    Sub DrawDesignSectionResultLegend(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyWidth As Integer, _
                                ByRef DRB() As Boolean, ByRef MyDS() As MODgraphs.DataSeriesSettings, ByRef AllignToBottom As Boolean, ByRef MyFont As Font, ByRef DoNotDrawOnRightB As Boolean, ByRef Xaddition As Integer,
                                ByRef DS As DesignSection)

        ' Mya has the same upper bound as DRB and starts all False; only entries set below are
        ' listed, and for some indices the result differs from the DRB flag.
        Dim Mya(DRB.GetUpperBound(0)) As Boolean
        ' Only the main series flags raise isDrawn; companion entries such as 27, 33, 34, 36, 41,
        ' 42, 44 and 48 never raise it alone, so with only those set no legend is drawn.
        Dim isDrawn As Boolean
        Try
            Dim Yadd As Integer
            If DRB(0) Then
                Mya(0) = True
                isDrawn = True
            End If
            If DRB(1) Then
                Mya(1) = True
                isDrawn = True
            End If
            If DRB(2) Then
                Mya(2) = True
                isDrawn = True
            End If
            If DRB(3) Then
                Mya(3) = True
                isDrawn = True
            End If


            If DRB(4) Then
                Mya(4) = True
                isDrawn = True
            End If

            If DRB(6) Then
                Mya(6) = True
                isDrawn = True
            End If


            If DRB(7) Then
                Mya(7) = True
                isDrawn = True
            End If

            If DRB(26) Then
                Mya(26) = True
                isDrawn = True
            End If

            ' Slot 27 is cleared in the caller's array on every call. It is raised again only when
            ' shear (9) is shown and ModMain.Show_CapacityV is on, so the shear capacity entry
            ' appears only alongside the shear diagram.
            DRB(27) = False
            If DRB(9) Then
                Mya(9) = True
                If ModMain.Show_CapacityV Then
                    DRB(27) = True
                End If
                Mya(27) = DRB(27)
                isDrawn = True        'Pile shear capacity is now only superimposed!
            End If
            If DRB(10) Then
                Mya(10) = True
                isDrawn = True
            End If

            If DRB(23) Then
                Mya(23) = True
                isDrawn = True
            End If
            If DRB(24) Then
                Mya(24) = True
                isDrawn = True
                ' This setting of Mya(36) is overwritten by the load-test check further down.
                If DRB(36) Then Mya(36) = True
            End If

            If DRB(28) Then
                Mya(28) = True
                ' With EnablePiles, the capacity entries 33 and 34 join the axial series (28);
                ' entry 41 follows its own flag, but only when 28 is shown.
                If EnablePiles Then Mya(33) = True
                If EnablePiles Then Mya(34) = True

                Mya(41) = DRB(41)
                isDrawn = True
            End If
            If DRB(29) Then
                Mya(29) = True
                isDrawn = True
            End If

            ' Ratio entries 30-32 are listed only when ModMain.Show_WallRatiosAsDiagrams is on,
            ' whatever their flags say.
            If ModMain.Show_WallRatiosAsDiagrams Then
                If DRB(30) Then
                    Mya(30) = True
                    isDrawn = True
                End If
                If DRB(31) Then
                    Mya(31) = True
                    isDrawn = True
                End If
                If DRB(32) Then
                    Mya(32) = True
                    isDrawn = True
                End If
            End If

            ' This check settles slot 36. It is listed only when its flag is set, stage 0 has a
            ' LoadTestIndex of 0 or more, and Project3D.LoadTestRecords exists, regardless of the
            ' settlement flag.
            If DRB(36) Then
                Mya(36) = False
                If DS.Stages(0).LoadTestIndex >= 0 AndAlso Project3D.LoadTestRecords IsNot Nothing Then
                    Mya(36) = True
                End If

            End If
            If DRB(37) Then
                Mya(37) = True
                isDrawn = True
            End If

            If DRB(38) Then
                Mya(38) = True
                isDrawn = True
            End If


            ' AndAlso keeps an empty PileSupports list from being indexed. Helical entries need
            ' the first pile support to be helical, and 40 is listed only together with 39.
            If DS.PileSupports.Count > 0 AndAlso DS.PileSupports(0).IsHelical Then

                If DRB(39) Then
                    Mya(39) = True
                    isDrawn = True
                    If DRB(40) Then
                        Mya(40) = True
                        isDrawn = True
                    End If

                End If

            End If

            'Special Results
            '.. Unconstrained disp.
            If DRB(42) Then
                Mya(42) = True
            End If

            If DRB(44) Then
                Mya(44) = True
            End If

            If DRB(48) Then
                Mya(48) = True
            End If

            ' The default legend top is 20 pixels below Yo.
            Yadd = Yo + 20
            If isDrawn Then
                ' Aligning to the bottom puts Y 10 pixels above the plot's lower edge; e.g. Yo 50,
                ' ScaleY 10 and Ymax-Ymin 30 give 50+300-10 = 340.
                If AllignToBottom Then Yadd = Yo + MyG.ScaleY * (MyG.Ymax - MyG.Ymin) - 10
                If Not DoNotDrawOnRightB Then
                    ' The right-hand legend anchors 20 pixels inside the plot's right edge (Xo +
                    ' ScaleX*(Xmax-Xmin)), shifted by Xaddition; the left-hand one sits 20 pixels
                    ' right of Xo and ignores Xaddition.
                    DrawLegendAtXY_Custom(g, Xo, Yo, MyG, MyDS, Xo + MyG.ScaleX * (MyG.Xmax - MyG.Xmin) - 20 + Xaddition, Yadd, Mya, False, True, AllignToBottom, MyFont)
                Else
                    DrawLegendAtXY_Custom(g, Xo, Yo, MyG, MyDS, Xo + 20, Yadd, Mya, False, False, AllignToBottom, MyFont)
                End If

            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Appends one stage to the parent section and to every child of nSection, so the whole family
    ''' keeps the same stage count.
    ''' </summary>
    Public Sub AddStageDS(ByRef DS() As DesignSection, ByRef nSection As Integer)

        Dim iSecsChildren() As Integer, nChild As Integer, nSecChild As Integer, nSecParent As Integer

        ' The Is Nothing checks below cover the case where FindAllChildrenIndexes leaves the array
        ' unset, and then only the parent is edited.
        FindAllChildrenIndexes(iSecsChildren, nSection)
        ' Edits go to the section returned by GetMyDSparent and to the children of nSection;
        ' nSection itself changes only if it is one of these.
        nSecParent = GetMyDSparent(DS, nSection)

        'copy parent to children
        If Not iSecsChildren Is Nothing Then
            For nChild = 0 To iSecsChildren.GetUpperBound(0)
                ' A failing child is skipped silently; the remaining children and the parent are
                ' still edited.
                Try
                    nSecChild = iSecsChildren(nChild)
                    ' Each child is overwritten from the parent's state before the parent receives
                    ' its new stage; the boolean pattern chooses what Copy_DesignSection carries
                    ' over.
                    Call Copy_DesignSection(DS(nSecParent), DS(nSecChild),
                                            True, True, True, True, True, True, False,
                                            False, False, False)

                    'make recursion
                    AddStageDS(DS(nSecChild))
                Catch ex As Exception

                End Try

            Next
        End If


        'make recursion
        AddStageDS(DS(nSecParent))


        'reset parent
        DS(nSecParent).ExamineStageNames()


        ' Stage names are rechecked only after every section has its new stage.
        If Not iSecsChildren Is Nothing Then
            'reset children
            For nChild = 0 To iSecsChildren.GetUpperBound(0)
                nSecChild = iSecsChildren(nChild)
                DS(nSecChild).ExamineStageNames()
            Next
        End If

    End Sub
    ''' <summary>
    ''' Appends one stage at the end of a single section and makes it the current stage.
    ''' </summary>
    Public Sub AddStageDS(ByRef DS As DesignSection)

        ' Calculated results are cleared before the change because they belong to the old stage
        ' list.
        Call ResetCalculatedDesignSection(DS, False)
        ' Nstages is the last stage index, not a count. Syncing it first makes Nstages+1 equal
        ' Stages.Count, so AddStage appends. For example, with 3 stages Nstages is 2, the new
        ' stage goes at 3, Count becomes 4, and Nstages and StageCur become 3.
        DS.Nstages = DS.Stages.Count - 1

        DS.AddStage(DS.Stages, DS.Nstages + 1)
        DS.Nstages = DS.Stages.Count - 1

        DS.StageCur = DS.Nstages


    End Sub
    ''' <summary>
    ''' Deletes stage MyN from the parent and from every child of nSection, following the same
    ''' copy-then-edit order as AddStageDS.
    ''' </summary>
    Public Sub DeleteStageDS(ByRef DS() As DesignSection, ByRef nSection As Integer, ByRef MyN As Integer, ByRef ResetStageCur As Boolean)

        Dim iSecsChildren() As Integer, nChild As Integer, nSecChild As Integer, nSecParent As Integer

        FindAllChildrenIndexes(iSecsChildren, nSection)
        nSecParent = GetMyDSparent(DS, nSection)

        'copy parent to children
        If Not iSecsChildren Is Nothing Then
            For nChild = 0 To iSecsChildren.GetUpperBound(0)
                Try
                    nSecChild = iSecsChildren(nChild)
                    ' Children are refreshed from the parent before their own delete, so each
                    ' child removes MyN from a stage list taken from the parent's state.
                    Call Copy_DesignSection(DS(nSecParent), DS(nSecChild),
                                            True, True, True, True, True, True, False,
                                            False, False, False)

                    'make recursion
                    DeleteStageDS(DS(nSecChild), MyN)

                    ' StageCur is clamped to the new last index; e.g. StageCur 4 with 4 stages
                    ' left becomes 3. When ResetStageCur is False, StageCur is left as it is even
                    ' if it now points past the end.
                    If ResetStageCur Then
                        DS(nSecChild).StageCur = Math.Min(DS(nSecChild).StageCur, DS(nSecChild).Stages.Count - 1)
                    End If
                Catch ex As Exception

                End Try

            Next
        End If


        'make recursion
        DeleteStageDS(DS(nSecParent), MyN)

        If ResetStageCur Then
            DS(nSecParent).StageCur = Math.Min(DS(nSecParent).StageCur, DS(nSecParent).Stages.Count - 1)
        End If


    End Sub
    ''' <summary>
    ''' ModMain.IsCalculated is cleared first, so the global flag drops even if the delete fails.
    ''' </summary>
    Public Sub DeleteStageDS(ByRef DS As DesignSection, ByRef MyN As Integer)

        ModMain.IsCalculated = False

        Try
            DS.Nstages = DS.Stages.Count - 1
            DS.DeleteStage(DS.Stages, MyN)


        Catch ex As Exception
            ' A failed DeleteStage is reported in a message box with the full exception text, and
            ' the reset and resync below still run.
            MsgBox(ex.ToString, , "DEEP: ERROR DELETING STAGE")

        End Try

        Call ResetCalculatedDesignSection(DS, False)

        ' Resync so that Nstages again equals Stages.Count - 1 after one fewer stage.
        DS.Nstages = DS.Stages.Count - 1

    End Sub
    ''' <summary>
    ''' The stage is inserted at position MyN on each section directly through InsertStage, not
    ''' through a single-section overload. StageCur and ModMain.IsCalculated are left unchanged
    ''' here.
    ''' </summary>
    Public Sub InsertStageDS(ByRef DS() As DesignSection, ByRef nSection As Integer, ByRef MyN As Integer)
        Dim iSecsChildren() As Integer, nChild As Integer, nSecChild As Integer, nSecParent As Integer

        FindAllChildrenIndexes(iSecsChildren, nSection)
        nSecParent = GetMyDSparent(DS, nSection)

        'copy parent to children
        If Not iSecsChildren Is Nothing Then
            For nChild = 0 To iSecsChildren.GetUpperBound(0)
                Try
                    ' Each child is copied from the parent before either one has the new stage, so
                    ' both insert at the same position MyN.
                    nSecChild = iSecsChildren(nChild)
                    Call Copy_DesignSection(DS(nSecParent), DS(nSecChild),
                                            True, True, True, True, True, True, False,
                                            False, False, False)

                    'make recursion

                    DS(nSecChild).InsertStage(DS(nSecChild).Stages, MyN)
                    ' Each section's results are reset right after its own insert, since their
                    ' stage indices have shifted.
                    Call ResetCalculatedDesignSection(DS(nSecChild), False)
                Catch ex As Exception

                End Try

            Next
        End If


        'make recursion
        DS(nSecParent).InsertStage(DS(nSecParent).Stages, MyN)
        Call ResetCalculatedDesignSection(DS(nSecParent), False)


        'reset parent
        DS(nSecParent).ExamineStageNames()


        ' Names are rechecked only after all inserts, so every section sees its final stage list.
        If Not iSecsChildren Is Nothing Then
            'reset children
            For nChild = 0 To iSecsChildren.GetUpperBound(0)
                nSecChild = iSecsChildren(nChild)
                DS(nSecChild).ExamineStageNames()
            Next
        End If


    End Sub
    ''' <summary>
    ''' Replaces ST with a new list and fills stages 0..Nstages1 with defaults. Nstages1 is forced
    ''' to 0 and written back to the caller, so exactly one stage is created. It needs
    ''' DS.ProjectInfo Left and Right, and needs Project3D.Borings(DS.BoringIndex) to have a layer
    ''' at index 1. The first loop sets the ground line and the second sets the analysis options;
    ''' section-wide STAT values follow.
    ''' </summary>
    Public Sub SetUpDefaultStages(ByRef ST As List(Of Stage), ByRef Nstages1 As Integer, ByRef DS As DesignSection)
        Dim i As Integer
        Dim LTextraL As Double
        Nstages1 = 0
        'set default values to the stages
        If VersionDemo Then
            Nstages1 = 0

        End If


        ST = New List(Of Stage)
        For i = 0 To Nstages1
            ST.Add(New Stage())
            ' A New array declared with (3) has four points, indices 0 to 3.
            ST(i).SurfaceL = New MODgraphs.Dpoint(3) {}
            ST(i).Name = "Stage " & i
            ST(i).SurfaceL(0).X = DS.ProjectInfo.Left
            ' The ground surface is flat at the elevation of layer index 1 of the section's
            ' boring.
            ST(i).SurfaceL(0).Y = Project3D.Borings(DS.BoringIndex).MyLayers(1).EL
            ' The inner points split Left..Right into thirds, rounded to 2 decimals; e.g. Left -30
            ' and Right 30 give X = -30, -10, 10, 30.
            ST(i).SurfaceL(1).X = System.Math.Round(((DS.ProjectInfo.Right - ST(i).SurfaceL(0).X) / 3) + ST(i).SurfaceL(0).X, 2)
            ST(i).SurfaceL(2).X = System.Math.Round((((DS.ProjectInfo.Right - ST(i).SurfaceL(0).X) * 2) / 3) + ST(i).SurfaceL(0).X, 2)
            ST(i).SurfaceL(3).X = DS.ProjectInfo.Right
            ST(i).SurfaceL(1).Y = ST(i).SurfaceL(0).Y
            ST(i).SurfaceL(2).Y = ST(i).SurfaceL(0).Y
            ST(i).SurfaceL(3).Y = ST(i).SurfaceL(0).Y


            ST(i).FlowNetIsCalculated = False

            ST(i).HelicalSettings = New Helical_Analysis_Settings(GeneralInfo())

        Next

        If VersionDemo Then
            i = 2
            If i <= Nstages1 Then
                ST(i).SurfaceL(2).X = -12
                ST(i).SurfaceL(2).Y = ST(i).SurfaceL(2).Y + 10
                ST(i).SurfaceL(1).Y = ST(i).SurfaceL(2).Y
                ST(i).SurfaceL(0).Y = ST(i).SurfaceL(2).Y

                i = 3
                If i <= Nstages1 Then
                    ST(i).SurfaceL(0).Y = ST(i).SurfaceL(0).Y
                    ST(i).SurfaceL(1).Y = ST(i).SurfaceL(1).Y
                    i = 4
                    If i <= Nstages1 Then
                        ST(i).SurfaceL(0).Y = ST(i).SurfaceL(0).Y + 15
                        ST(i).SurfaceL(1).Y = ST(i).SurfaceL(1).Y + 15
                    End If
                End If
            End If
        End If

        For i = 0 To Nstages1
            ST(i).MultCode = New List(Of MultCodeUse)
            ST(i).MultCode.Add(New MultCodeUse With {.UserCodeIndex = 0, .UseCode = False})

            'make sure slopes defaulted to be available
            ST(i).CustomSlopeSurface.Clear()

            'remember these defaults in general analysis
            If ST(i).HelicalSettings Is Nothing Then
                ST(i).HelicalSettings = New Helical_Analysis_Settings(GeneralInfo())
            End If

            ' Both helical factors of safety default to 2 on each stage, whether the settings
            ' object is new or reused.
            ST(i).HelicalSettings.FS_HelicalBearing = 2
            ST(i).HelicalSettings.FS_HelicalShaft = 2

            ST(i).UseConventional = True
            ST(i).UseSprings = True
            ST(i).UseFE = False
            ST(i).Drive_Ka = True
            ST(i).Drive_Ko = False
            ST(i).Drive_Peck = False
            ST(i).Drive_KaTrapezoid = False

            ST(i).Drive_Ka_Mult = 1.3 ' default to 1.3 to account for surcharge, redistribtion effects on traditionally retained walls

            ST(i).Drive_Ka_Htri = 25.0

            ST(i).Drive_TwoStep_Rect = False
            ST(i).Drive_Custom = False
            ' Unit system 1 takes the ratios directly. Other systems scale the base ratios by
            ' LTextraL, which is UnitConvert(1).S divided by UnitConvert(UnitSystem - 1).S, and
            ' round to 2 decimals. With LTextraL 1 this gives 9.58/254*100 = 3.77 and 4.79/254*100
            ' = 1.89.
            If GeneralInfo().UnitSystem = 1 Then
                ST(i).Drive_TwoStep_RM1 = 0.024
                ST(i).Drive_TwoStep_RM2 = 0.012
            Else
                'these numbers are from Clough-Campwell 1974
                LTextraL = (UnitConvert(1).S / UnitConvert(GeneralInfo().UnitSystem - 1).S)
                ST(i).Drive_TwoStep_RM1 = System.Math.Round(9.58 / 254.0 * 100 * LTextraL, 2)
                ST(i).Drive_TwoStep_RM2 = System.Math.Round(4.79 / 254.0 * 100 * LTextraL, 2)
            End If
            ST(i).Drive_Zero_BelowSubgrade = False ' No lateral loads below the subgrade...
            ST(i).Drive_ForceKaBelowSubgrade = False
            ST(i).Resist_Ko = False
            ST(i).Resist_Kp = True
            ST(i).Resist_Ko_Custom = False
            ST(i).Resist_Ko_M = 1.5 ' default Ko multiplier to account for surcharge, soil layer redistribution, at-rest movement
            ST(i).Resist_KpDIV = 1.5 'default value - note that all Kp current methods use 50% base factor of safety
            ST(i).Resist_KpMult = False
            ST(i).Resist_CaquotEquation = False
            ST(i).FreeEarth = True ' free earth support by default
            ST(i).FixedEarth = False
            ST(i).Multi_Auto = False
            ST(i).Multi_Fixed = True ' Default to Fixed support
            ST(i).Mutli_PreviousDx = False
            ST(i).Use_FS_PAS = True 'Factor of safety against passive resistance
            ST(i).Use_FS_ROT = True 'Factor of safety against rotation
            ST(i).Use_FS_Embed = True 'Factor of safety against basal heave
            ST(i).UseWallFRA = False 'Use a Friction Reduction Angle for the active earth pressure coefficients
            ST(i).UseWallFRP = False ' Use a Friction Reduction Angle for the passive earth pressure coefficients
            ST(i).UseWallKaC = False ' use the two-part wedge method to determine active earth pressure
            ST(i).UseWallKpC = False ' use the two-part wedge method to determine passive earth pressure
            ST(i).UseWallAxial = False ' use axial stiffness
            ST(i).UseWallFS = True 'use structural resistance on active side
            ST(i).FS_STR_Wall = 1.7 ' wall bending, shear, axial FS
            ST(i).EQ_Use = False 'don't include effects of seismic loading
            ST(i).EQ_ax = 0#
            ST(i).EQ_az = 0#
            ST(i).EQ_Method = 0
            ST(i).EQ_CodeIndex = 0
            ST(i).EQ_B = 0.75 ' this gives a default surcharge factor that matches that in EM 1110-2-2502; this value is often 1.0
            ST(i).EQ_St = 1.0
            ST(i).Clough_Calculate = True ' calculate a Clough adjustment for wall deflection
            ST(i).Calculate_BasalFS = True
            ST(i).mElasticLoads = 1
            ' Stages are scheduled back to back: stage i starts 30*i days after today and ends 30
            ' days later, so stage 1 runs from day 30 to day 60.
            ST(i).Stage_StartDate = Today.Date.AddDays(30 * i)
            ST(i).Stage_Duration = 30
            ST(i).Stage_EndDate = ST(i).Stage_StartDate.AddDays(30)
            ST(i).Stage_Overlap = 0#
            ST(i).EQ_Fo = 0#
            ST(i).EQ_R = 1#
            ST(i).EQ_Gamma = 1#
            ST(i).EQ_S = 1#
            ST(i).EQ_DXallowDes = 0#
            ST(i).EQ_aHbase = 0#
            ST(i).EQ_aMax = 0#
            ST(i).EQ_vMax = 0#
            ST(i).EQ_VmaxByAmax = 0#
            ST(i).EQ_Tc = 0#
            ST(i).EQ_kFlag = 0 ' default to the larger horizontal seismic force resultant
            ST(i).EQ_Kv_DH = 0#
            ST(i).EQ_Kv_UH = 0#
            ST(i).EQ_ZS = 0#
            ST(i).EQ_Ubot = 0#
            ST(i).EQ_Utop = 0#
            ST(i).EQ_Zbot = 0#
            ST(i).EQ_Ztop = 0#
            ST(i).EQ_UseCodeAx = False ' do not use the code specified axial seismic loading by default
            ST(i).EQ_SoilType = "None" 'use as a default to prevent problems with some codes
            ST(i).EQ_WallIsRigid = False
            ST(i).EQ_ITA_alpha = 0#
            ST(i).EQ_ITA_Us = 0#
            ST(i).EQ_ITA_beta = 0#
            ST(i).EQ_UseCustomHwall = False
            ST(i).EQ_UseWallInertia = False
            ST(i).IncludeInReport = True ' default to true
            ST(i).UseNetWaterForceMethod = True ' default to the net water force method for water pressures (this was the preferred method before the gradient method)
            ST(i).UndrainedAnalysis = 2 '  use total stress analysis by default for all stages
            ST(i).UseMaxPassivePressure = False
            ST(i).PassiveMaxPressure = 3
            ST(i).PARATIE_UseConventionalFS = False ' default to the post-1992 approach. Setting to true will cause results to be different from earlier versions
            ST(i).STRIP_BETA = 45
            ST(i).UseWedgeOptimization = True
            ST(i).Wedge_ForceACT = False
            ST(i).Wedge_ForcePAS = False
            ST(i).Wedge_ACT_DX = 0.25
            ST(i).Wedge_PAS_DX = 0.25
            ST(i).Wedge_ACTmax = 1.25
            ST(i).Wedge_ACTmin = 0.75
            ST(i).Wedge_PASmax = 1.25
            ST(i).Wedge_PASmin = 0.75
            ST(i).Use_UserTiebackSTRFS = False
            ST(i).FS_TiebackSTR = 0.6
            ST(i).UseDifferentCenterWaterEL = False
            ST(i).IncludeWallFrictionForClays = False
            ST(i).IncludeInReport = True
            ST(i).SlopeCharacterize = 0 'default to doing a clay fs.
            ST(i).FSslopeMinSuggested = -1.0
            ST(i).UseSprings = False
        Next
        ' The STAT settings belong to the section, not to a stage, so they are set once after the
        ' loop.
        DS.STAT_Use = False
        DS.STAT_nITER = 400
        DS.STAT_Confidence = 95
        DS.STAT_AutoSTRconfidence = False

        If VersionDemo Then
            ' In the demo build, the project top is set 20 above the ground surface of stage 0 and
            ' copied to the section's MyInfo and ProjectInfo.
            Project3D.GeneralInfo.Top = ST(0).SurfaceL(0).Y + 20
            DS.MyInfo.Top = GeneralInfo().Top
            DS.ProjectInfo.Top = GeneralInfo().Top
        End If
    End Sub

End Module

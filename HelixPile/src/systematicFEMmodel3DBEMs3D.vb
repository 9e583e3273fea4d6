' Copies one construction stage of results from the 3D finite-element model into the project's
' result objects for walls, wales, struts, anchors, helical piles in support groups, and piles
' under footings and buildings. Each parser finds the FE component through getComponent by a tag,
' samples its force and displacement functions at distances along the member, and writes the
' values into arrays indexed by the stage number passed in. Forces are read at LL - TolLength and
' LL + TolLength so that a jump at a node gives one value on each side. The resize routines size
' pile results for nST stages and must run before the pile parsers write stage MyN; pile stress
' points are dimensioned only when MyN is 0, so stage 0 must be parsed first.
Partial Class systematicFEMmodel3D

#Region "Parse ZalreRel classes"

    Sub ParseToBeamsnonContinuousWalls_DKclasses(ByRef stg As Integer)

        ' When no wall result sets exist, nothing is written.
        If IsNothing(project.WallResultsFEM3D_STR) = False Then

            For i = 0 To project.WallResultsFEM3D_STR.Count - 1
                For j = 0 To project.WallResultsFEM3D_STR(i).RES.Count - 1

                    ' The perimeter is the one the result set records in WallPerimeterIndex.
                    If UseContinuousWallModelForWallSegment(project.WallPerimeters(project.WallResultsFEM3D_STR(i).WallPerimeterIndex).SEGS(j), project.WallPerimeters(project.WallResultsFEM3D_STR(i).WallPerimeterIndex)) = False Then

                        ' Each result column k has its own beam component, found through the tag
                        ' GetFEMtag builds from the perimeter index and k.
                        For k = 0 To project.WallResultsFEM3D_STR(i).RES(j).RES.Count - 1
                            Dim FEMtag As String = project.WallResultsFEM3D_STR(i).RES(j).GetFEMtag(project.WallResultsFEM3D_STR(i).WallPerimeterIndex, k)
                            Dim component As FEgenericBeam3D = getComponent(FEMtag)
                            For ii = 0 To project.WallResultsFEM3D_STR(i).RES(j).RES(k).EL.Count - 1
                                ' EL and Xp are overwritten with the beam's node elevation (zv)
                                ' and horizontal coordinate (xv); the loop expects beamNodes to
                                ' have at least as many entries as EL.
                                project.WallResultsFEM3D_STR(i).RES(j).RES(k).EL(ii) = component.beamNodes(ii).zv
                                project.WallResultsFEM3D_STR(i).RES(j).RES(k).Xp(ii) = component.beamNodes(ii).xv
                                With project.WallResultsFEM3D_STR(i).RES(j).RES(k)
                                    ' LL is the distance from the first node to node ii using only
                                    ' the EL and Xp coordinates; e.g. EL(0)=0, Xp(0)=0, EL(ii)=-3,
                                    ' Xp(ii)=4 gives LL=5.
                                    Dim LL As Double = Math.Sqrt((.EL(ii) - .EL(0)) ^ 2 + (.Xp(ii) - .Xp(0)) ^ 2) 'vista la possibilita' di piccoli passi...
                                    ' Axial force and both moments are sign-flipped and read only
                                    ' just before the node, while the shears are stored for both
                                    ' sides of the node.
                                    .P(ii, stg) = -component.GetN(LL - TolLength)
                                    .VI(ii, stg) = component.GetQ2(LL - TolLength)
                                    .VJ(ii, stg) = component.GetQ2(LL + TolLength)
                                    .VYI(ii, stg) = component.GetQ1(LL - TolLength)
                                    .VYJ(ii, stg) = component.GetQ1(LL + TolLength)
                                    .M(ii, stg) = -component.GetM1(LL - TolLength)
                                    .MYY(ii, stg) = -component.GetM2(LL - TolLength)
                                End With
                            Next
                        Next

                    End If

                Next j
            Next i

        End If

    End Sub

    ''' <summary>
    ''' For each wale segment, samples its beam component at every station l(j) on both sides of the
    ''' station, projects the plan displacements onto one horizontal direction, and folds the stage
    ''' maxima into the wale's envelopes.
    ''' </summary>
    Sub ParseToWalers_DKclasses(ByRef stg As Integer)
        'SE IL MURO E' FEMHYBRID O FEMBEAMS sono, invece, già stati analizzati assieme al muro
        For i = 0 To project.WaleSegments.Count - 1
            Dim component As FEgenericBeam3D = getComponent(project.WaleSegments(i).Tag) 'this is ok for straigth segmnets if there are curved should apply some corrections...
            ' ang is the segment's horizontal angle plus 90 degrees, the plan direction normal to
            ' the segment; e.g. a segment at angle 0 gives ang = pi/2, so DYI reduces to the Y
            ' displacement.
            Dim ang As Double = project.WaleSegments(i).GetHorizontalAngleRAD(project.NODES, project.NODES_VAR, project.WallPerimeters, False) + Math.PI / 2
            For j = 0 To project.WaleSegments(i).MyWaler.l.Count - 1
                project.WaleSegments(i).MyWaler.RES(stg).PI(j) = -component.GetN(project.WaleSegments(i).MyWaler.l(j) - TolLength)
                project.WaleSegments(i).MyWaler.RES(stg).PJ(j) = -component.GetN(project.WaleSegments(i).MyWaler.l(j) + TolLength)
                project.WaleSegments(i).MyWaler.RES(stg).VI(j) = component.GetQ2(project.WaleSegments(i).MyWaler.l(j) - TolLength)
                project.WaleSegments(i).MyWaler.RES(stg).VJ(j) = component.GetQ2(project.WaleSegments(i).MyWaler.l(j) + TolLength)
                project.WaleSegments(i).MyWaler.RES(stg).MI(j) = -component.GetM1(project.WaleSegments(i).MyWaler.l(j) - TolLength)
                project.WaleSegments(i).MyWaler.RES(stg).MJ(j) = -component.GetM1(project.WaleSegments(i).MyWaler.l(j) + TolLength)
                Dim giax As Double = component.GetDX(project.WaleSegments(i).MyWaler.l(j) - TolLength)
                Dim giay As Double = component.GetDY(project.WaleSegments(i).MyWaler.l(j) - TolLength)
                project.WaleSegments(i).MyWaler.RES(stg).DYI(j) = giax * Math.Cos(ang) + giay * Math.Sin(ang)
                giax = component.GetDX(project.WaleSegments(i).MyWaler.l(j) + TolLength)
                giay = component.GetDY(project.WaleSegments(i).MyWaler.l(j) + TolLength)
                project.WaleSegments(i).MyWaler.RES(stg).DYJ(j) = giax * Math.Cos(ang) + giay * Math.Sin(ang)
                project.WaleSegments(i).SetMaxMomentShearStage(project.WaleSegments(i).MyWaler.RES(stg))
                ' Math.Max against the stored envelope means MMax, Vmax, Wmax, QLmax and Pmax can
                ' only grow as stages are parsed; the comparison is algebraic, not by magnitude.
                project.WaleSegments(i).MyWaler.MMax = Math.Max(project.WaleSegments(i).MyWaler.MMax, project.WaleSegments(i).MyWaler.RES(stg).Mmax)
                project.WaleSegments(i).MyWaler.Vmax = Math.Max(project.WaleSegments(i).MyWaler.Vmax, project.WaleSegments(i).MyWaler.RES(stg).Vmax)
                project.WaleSegments(i).MyWaler.Wmax = Math.Max(project.WaleSegments(i).MyWaler.Wmax, project.WaleSegments(i).MyWaler.RES(stg).Wmax)
                project.WaleSegments(i).MyWaler.QLmax = Math.Max(project.WaleSegments(i).MyWaler.QLmax, project.WaleSegments(i).MyWaler.RES(stg).QLmax)
                project.WaleSegments(i).MyWaler.Pmax = Math.Max(project.WaleSegments(i).MyWaler.Pmax, project.WaleSegments(i).MyWaler.RES(stg).Pmax)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Stores the sign-flipped axial force just inside each end and the negated minimum axial
    ''' force, a governing moment, and, for active struts, a sampled force profile along every
    ''' element.
    ''' </summary>
    Sub ParseToStruts_DKclasses(ByRef stg As Integer)
        For i = 0 To project.Struts3D.Count - 1
            Dim component As FEgenericBeam3D = getComponent(project.Struts3D(i).Tag)
            project.Struts3D(i).MySupport.FxST(stg) = -component.GetN(TolLength)
            project.Struts3D(i).MySupport.Fx(stg) = -component.GetNmin
            project.Struts3D(i).MySupport.FxEND(stg) = -component.GetN(component.L - TolLength)
            ' The governing moment is the extreme of either bending axis with the larger
            ' magnitude, sign kept; e.g. Mmax = 12 and Mmin = -15 stores -15.
            Dim Mmax As Double = Math.Max(component.GetM2max, component.GetM1max)
            Dim Mmin As Double = Math.Min(component.GetM2min, component.GetM1min)
            If Math.Abs(Mmin) > Math.Abs(Mmax) Then Mmax = Mmin
            project.Struts3D(i).MySupport.M(stg) = Mmax
            ' sup_stg clamps the stage to the last index of the strut's IsActive array, so later
            ' stages reuse its last entry; e.g. upper bound 3 and stg 5 read IsActive(3).
            Dim sup_stg As Integer = Math.Min(MOD_3D_Project.Project3D.Struts3D(i).IsActive.GetUpperBound(0), stg)
            If MOD_3D_Project.Project3D.Struts3D(i).IsActive(sup_stg) = False Then
                project.Struts3D(i).MySupport.M(stg) = 0.0# 'frame may have a fake one
            End If

            ' iteration runs across all elements; each element adds 11 points (k = 0 to 10), so
            ' FEMres(stg) arrays need 11 times the element count, and a node shared by two
            ' elements is written twice.
            Dim iteration As Integer = 0
            If MOD_3D_Project.Project3D.Struts3D(i).IsActive(sup_stg) = True Then

                For j = 0 To component.beamElements.Count - 1
                    For k As Integer = 0 To 10
                        project.Struts3D(i).MySupport.FEMres(stg).x(iteration) = component.beamElements(j).nodei.x + k / 10 * (component.beamElements(j).nodej.x - component.beamElements(j).nodei.x)
                        project.Struts3D(i).MySupport.FEMres(stg).y(iteration) = component.beamElements(j).nodei.y + k / 10 * (component.beamElements(j).nodej.y - component.beamElements(j).nodei.y)
                        project.Struts3D(i).MySupport.FEMres(stg).z(iteration) = component.beamElements(j).nodei.z + k / 10 * (component.beamElements(j).nodej.z - component.beamElements(j).nodei.z)
                        With project.Struts3D(i).MySupport.FEMres(stg)
                            ' LL is the straight-line distance from the component's first node,
                            ' which matches the position along the member when the strut is
                            ' straight.
                            Dim LL As Double = Math.Sqrt((.x(iteration) - component.beamNodes(0).x) ^ 2 + (.y(iteration) - component.beamNodes(0).y) ^ 2 + (.z(iteration) - component.beamNodes(0).z) ^ 2)
                            .Nt(iteration) = -component.GetN(LL - TolLength)
                            .Nb(iteration) = -component.GetN(LL + TolLength)
                            .Mt(iteration) = component.GetM1(LL - TolLength)
                            .Mb(iteration) = component.GetM1(LL + TolLength)
                            .Qt(iteration) = component.GetQ2(LL - TolLength)
                            .Qb(iteration) = component.GetQ2(LL + TolLength)
                            .QtY(iteration) = component.GetQ1(LL - TolLength)
                            .QbY(iteration) = component.GetQ1(LL + TolLength)
                            .MtY(iteration) = component.GetM2(LL - TolLength)
                            .MbY(iteration) = component.GetM2(LL + TolLength)
                        End With
                        iteration += 1
                    Next
                Next

            End If
        Next
    End Sub

    ''' <summary>
    ''' The component is late-bound as Object: a tieback reads the axial force of its cable, an
    ''' anchor its own, and the magnitude is stored in Fx, FxST and FxBasic; a component of any
    ''' other type leaves this stage's values unchanged.
    ''' </summary>
    Sub ParseToAnchors3D_DKclasses(ByRef stg As Integer)
        For i = 0 To project.Anchors3D.Count - 1
            Dim component As Object = getComponent(project.Anchors3D(i).Tag)
            If component.GetType = GetType(FEtieback3D) Then
                Dim N As Double = component.cable.getN
                project.Anchors3D(i).MySupport.Fx(stg) = Math.Abs(N) 'OLD NODES: ΔF = EA/L * Δu   EA/L...
                project.Anchors3D(i).MySupport.FxST(stg) = project.Anchors3D(i).MySupport.Fx(stg)
                project.Anchors3D(i).MySupport.FxBasic(stg) = project.Anchors3D(i).MySupport.Fx(stg)
            ElseIf component.GetType = GetType(FEanchor3D) Then
                'OLD NODES: ΔF = EA/L * Δu   EA/L...
                Dim N As Double = component.getN
                project.Anchors3D(i).MySupport.Fx(stg) = Math.Abs(N)
                project.Anchors3D(i).MySupport.FxST(stg) = project.Anchors3D(i).MySupport.Fx(stg)
                project.Anchors3D(i).MySupport.FxBasic(stg) = project.Anchors3D(i).MySupport.Fx(stg)
            End If
        Next
    End Sub

#End Region

#Region "Parse piles to DeepEx classes"
    ''' <summary>
    ''' Gives every helical pile in the support groups a result object, sized for nST stages and its
    ''' plate count, before the stage parsers write into it.
    ''' </summary>
    Sub ParseResizeDKsupportElementResults(ByRef nST As Integer)
        For Each gr As MOD_SupportElementGroup.SupportElementGroup In project.SupportElementGroups
            For Each o As MOD_SupportElement.SupportElement In gr.Items
                If o.Type = MOD_SupportElement.SupportElement.enumType.HELICALPILE Then
                    If o.MyRes Is Nothing Then
                        o.MyRes = New MOD_HelicalPileResults.HelicalPileResults
                    End If
                    o.MyRes.Redim_ResultsNstages(nST, False, o.MyPile.MyPile.nPlates)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' When piles is Nothing, no support group pile is parsed.
    ''' </summary>
    Sub ParsePilesTo_DKsupportElementGroups(ByRef MyN As Integer)
        If piles Is Nothing = False Then
            For Each gr As MOD_SupportElementGroup.SupportElementGroup In project.SupportElementGroups
                ParsePilesElementsForSupportElementGroup(gr, MyN)
            Next
        End If

    End Sub

    Sub ParsePilesElementsForSupportElementGroup(ByRef gr As MOD_SupportElementGroup.SupportElementGroup, ByRef MyN As Integer)
        For Each o As MOD_SupportElement.SupportElement In gr.Items
            If o.Type = MOD_SupportElement.SupportElement.enumType.HELICALPILE Then

                ParsePilesToSupportElementDK(o, MyN)

            End If
        Next
    End Sub

    ''' <summary>
    ''' If the tag has no pile component the results stay untouched; otherwise the support's
    ''' activity flag for stage MyN is copied first, because the parser fills forces only for active
    ''' stages.
    ''' </summary>
    Sub ParsePilesToSupportElementDK(ByRef o As MOD_SupportElement.SupportElement, ByRef MyN As Integer)

        Dim r As FEpile3D = getComponent(o.Tag)

        If r Is Nothing = False Then
            Dim nPLATES As Integer = o.MyPile.MyPile.nPlates
            o.MyRes.IsActive(MyN) = o.IsActive(MyN)
            ParseFEgenericBeamToHelicalPileResults(r, MyN, o.MyRes, nPLATES)
        End If

    End Sub

    Sub ParseFEgenericBeamToHelicalPileResults(ByRef r As FEpile3D, ByRef MyN As Integer, ByRef MyRes As MOD_HelicalPileResults.HelicalPileResults, ByRef nPLATES As Integer)

        ' Only the first pile segment is read, and nJ is the index of its last node.
        Dim nJ As Integer = r.pileSegments(0).beamNodes.Count - 1

        ' MyRes is passed ByRef, so a result object created here replaces the caller's reference.
        If MyRes Is Nothing Then MyRes = New MOD_HelicalPileResults.HelicalPileResults

        If MyN = 0 Then

            ' Stress point arrays are dimensioned for nJ only on stage 0; later stages rely on
            ' that sizing.
            MyRes.RedimStressPoints(MyRes.StressPoints, nJ)

        End If

        Dim nEND As Integer = 0
        Dim nLOW As Integer = nJ
        Dim dN As Integer = 1
        ' Points are stored from the top down: if node 0 is lower than node nJ the loop runs nJ to
        ' 0. E.g. nJ = 4, node 0 at z = -10 and node 4 at z = 0 gives nEND = 4, nLOW = 0, dN = -1,
        ' so j = 0 is the node at z = 0.
        If r.pileSegments(0).beamNodes(0).z < r.pileSegments(0).beamNodes(nJ).z Then
            SwapValues(nEND, nLOW)
            dN = -1
        End If

        Dim i As Integer
        Dim j As Integer = -1
        For i = nEND To nLOW Step dN

            j += 1

            MyRes.StressPoints(MyN).X(j) = r.pileSegments(0).beamNodes(i).x
            MyRes.StressPoints(MyN).Y(j) = r.pileSegments(0).beamNodes(i).y
            MyRes.StressPoints(MyN).Z(j) = r.pileSegments(0).beamNodes(i).z

        Next

        ' Coordinates are stored on every stage, forces and displacements only when the pile is
        ' active.
        If MyRes.IsActive(MyN) Then

            j = -1
            Dim LL As Double, ConvLD As Double = project.GeneralInfo.ConvLD
            For i = nEND To nLOW Step dN

                j += 1
                ' LL is always measured from beamNodes(0), the component's own start, whatever
                ' direction the j order runs.
                LL = Math.Sqrt(((r.pileSegments(0).beamNodes(0).x - r.pileSegments(0).beamNodes(i).x) ^ 2 +
                (r.pileSegments(0).beamNodes(0).y - r.pileSegments(0).beamNodes(i).y) ^ 2 +
                (r.pileSegments(0).beamNodes(0).z - r.pileSegments(0).beamNodes(i).z) ^ 2))

                With MyRes.StressPoints(MyN).PYpileRES(j)
                    .Paxial = -r.pileSegments(0).GetN(LL - TolLength)
                    .PaxialBot = -r.pileSegments(0).GetN(LL + TolLength)
                    .MTOP_XX = r.pileSegments(0).GetM1(LL - TolLength) 'N.mm/mm per ciascuna striscirt
                    .MBOT_XX = r.pileSegments(0).GetM1(LL + TolLength)
                    .MTOP_YY = r.pileSegments(0).GetM2(LL - TolLength)
                    .MBOT_YY = r.pileSegments(0).GetM2(LL + TolLength)
                End With
                ' Only displacements are scaled by ConvLD; forces keep the units of the FE model.
                MyRes.StressPoints(MyN).PYpileRES(j).DX = r.pileSegments(0).GetDX(LL) * ConvLD
                MyRes.StressPoints(MyN).PYpileRES(j).DY = r.pileSegments(0).GetDY(LL) * ConvLD
                MyRes.StressPoints(MyN).PYpileRES(j).DZ = r.pileSegments(0).GetDZ(LL) * ConvLD

                With MyRes.StressPoints(MyN).PYpileRES(j)

                    .VTOP_XX = r.pileSegments(0).GetQ1(LL - TolLength)
                    .VBOT_XX = r.pileSegments(0).GetQ1(LL + TolLength)
                    .VTOP_YY = r.pileSegments(0).GetQ2(LL - TolLength)
                    .VBOT_YY = r.pileSegments(0).GetQ2(LL + TolLength)

                End With

            Next
            ' The head's axial force is replaced by the value at LL + TolLength; when the head is
            ' node 0 this is the value just inside the member rather than just before its start.
            MyRes.StressPoints(MyN).PYpileRES(0).Paxial = MyRes.StressPoints(MyN).PYpileRES(0).PaxialBot
            ' The head force splits by sign: e.g. Paxial = -20 gives Fx = 0 and FxTension = -20,
            ' while Paxial = 35 gives Fx = 35 and FxTension = 0.
            MyRes.Fx(MyN) = Math.Max(MyRes.StressPoints(MyN).PYpileRES(0).Paxial, 0.0#)
            MyRes.FxTension(MyN) = Math.Min(MyRes.StressPoints(MyN).PYpileRES(0).Paxial, 0.0#)
            ' Head loads use the values on the inner side of the top point.
            MyRes.LoadVx(MyN) = MyRes.StressPoints(MyN).PYpileRES(0).VBOT_XX
            MyRes.LoadVy(MyN) = MyRes.StressPoints(MyN).PYpileRES(0).VBOT_YY
            MyRes.LoadMxx(MyN) = MyRes.StressPoints(MyN).PYpileRES(0).MBOT_XX
            MyRes.LoadMyy(MyN) = MyRes.StressPoints(MyN).PYpileRES(0).MBOT_YY

        End If

    End Sub
#End Region

#Region "Parse piles to Footings Results"
    ''' <summary>
    ''' Gives each footing pile a result object sized for nST stages and its plate count before
    ''' stage parsing.
    ''' </summary>
    Sub ParseResizeDKfootingPileResults(ByRef nST As Integer)
        For Each f As MOD_Footings.Footing In project.Footings
            For Each fp As MOD_Footings.FootingPile In f.Piles
                If fp.MyPile.MyRes Is Nothing Then
                    fp.MyPile.MyRes = New MOD_HelicalPileResults.HelicalPileResults
                End If
                fp.MyPile.MyRes.Redim_ResultsNstages(nST, False, fp.MyPile.nPlates)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Footings that are Nothing in the list are skipped.
    ''' </summary>
    Sub ParseDKfootingPiles(ByRef L As List(Of MOD_Footings.Footing), ByRef MyN As Integer)
        For Each dt As MOD_Footings.Footing In L
            If dt Is Nothing = False Then
                ParseDKfootingPiles(dt, MyN)
            End If
        Next
    End Sub
    Sub ParseDKfootingPiles(ByRef F As MOD_Footings.Footing, ByRef MyN As Integer)
        ' A nonzero pile count converts to True, so footings without piles are skipped.
        If F.Piles.Count Then
            For i = 0 To F.Piles.Count - 1
                ' The tag pairs the footing TAG with the pile's position in F.Piles; the first
                ' pile without a component ends the loop, so later piles of that footing are not
                ' parsed.
                Dim FEMtag As String = "FTPILE_" & F.TAG & "_" & CStr(i)
                Dim r As FEpile3D = getComponent(FEMtag)
                If r Is Nothing = True Then Exit For
                Dim nPLATES As Integer = F.Piles(i).MyPile.nPlates()
                ' The stage is clamped to the footing's last IsActive index, as for struts; the
                ' pile's own flag is taken first and then forced False when the footing is
                ' inactive.
                Dim sup_stg As Integer = Math.Min(MyN, F.IsActive.GetUpperBound(0))
                F.Piles(i).MyPile.MyRes.IsActive(MyN) = F.Piles(i).MyPile.IsActive(sup_stg)
                If F.IsActive(sup_stg) = False Then
                    F.Piles(i).MyPile.MyRes.IsActive(MyN) = False 'frame may have a fake one
                End If
                ParseFEgenericBeamToHelicalPileResults(r, MyN, F.Piles(i).MyPile.MyRes, nPLATES)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same resizing as for stand-alone footings, applied to footings owned by buildings.
    ''' </summary>
    Sub ParseResizeDKBuildingFooringPileResults(ByRef nST As Integer)
        For Each B As MOD_Buildings.Building In project.Buildings
            For Each f As MOD_Footings.Footing In B.Foot
                For Each fp As MOD_Footings.FootingPile In f.Piles
                    If fp.MyPile.MyRes Is Nothing Then
                        fp.MyPile.MyRes = New MOD_HelicalPileResults.HelicalPileResults
                    End If
                    fp.MyPile.MyRes.Redim_ResultsNstages(nST, False, fp.MyPile.nPlates)
                Next
            Next
        Next
    End Sub

    Sub ParseBuildingPiles(ByRef L As List(Of MOD_Buildings.Building), ByRef MyN As Integer)
        For Each B As MOD_Buildings.Building In L
            ParseBuildingPiles(B, MyN)
        Next
    End Sub
    ''' <summary>
    ''' Footings or pile lists that are Nothing are skipped; each remaining footing is parsed with
    ''' the stand-alone footing routine.
    ''' </summary>
    Sub ParseBuildingPiles(ByRef B As MOD_Buildings.Building, ByRef MyN As Integer)
        For Each f As MOD_Footings.Footing In B.Foot
            If f Is Nothing = False Then
                If f.Piles Is Nothing = False Then
                    ParseDKfootingPiles(f, MyN)
                End If
            End If
        Next
    End Sub
#End Region


End Class

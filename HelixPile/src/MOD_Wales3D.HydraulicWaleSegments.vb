' Extends WaleSegment with stage activation handling and the layout of hydraulic walers. IsActive
' holds one flag per stage. It is rebuilt from design-section supports and loading patterns, or
' grown and reset on demand. For hydraulic walers, autoCompleteHydWale fills the segment length
' with standard pipes plus one hydraulic component, and adjustHydraulics spreads any length change
' over the hydraulic components. getPinOffset sets the start and end pin offsets from the joint
' types and the neighbouring wale's geometry, and generateHydWaleSegList lays the components along
' the node line as positioned pieces kept in HYDsegs. Offsets must be set before the length and
' the piece list are computed, because the list starts at LpinOffsetStart while the offsets depend
' on the first and last components.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ProgressBar
Imports DeepEx2.RoundedBars
Imports DevExpress.Utils.Drawing.Helpers
Imports HelixPile.CalnotoCad

Partial Module MOD_Wales3D


    Partial Class WaleSegment

        ''' <summary>
        ''' Draws a red horizontal dimension from X1 to X2 at height Yplot, labelled with the design
        ''' section index, the support's Z and index, and the assumed line load. Stage rows beyond
        ''' the support's stored range reuse its last row, because the row index is clamped to the
        ''' upper bound of the support's IsActive.
        ''' </summary>
        Private Sub DrawHorizontalLoadAssume(ByRef g As Graphics, ByRef Yplot As Double, ByRef MyN1 As Integer, ByRef MyDSindex As Integer, ByRef MySPindex As Integer, ByRef DS() As DesignSection, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As GraphSetting, ByRef X1 As Double, ByRef X2 As Double, ByRef MyI As ProjectInformation)
            'disegno del carico assunto rispetto all'effettivo (solo per il primo elemento sollecitazione presente nella prima fase attiva)
            On Error GoTo errHand
            'inizializzo var
            Dim MyrowIndex As Integer = System.Math.Min(MyN1, DS(MyDSindex).Supports(MySPindex).IsActive.GetUpperBound(0))
            Dim VoceLegenda As String = "DS: " & MyDSindex
            VoceLegenda &= " Support (El. " & System.Math.Round(DS(MyDSindex).Supports(MySPindex).Z, 3) & "): " & MySPindex
            ' The line load is Fx for the stage row divided by S, then divided by the cosine of
            ' Angle (in degrees) and made positive. Example: Fx -100, S 2, Angle 60 gives -50,
            ' then |-50 / 0.5| = 100, shown in the legend with UnitF/UnitL.
            Dim LinForce As Double = DS(MyDSindex).Supports(MySPindex).Fx(MyrowIndex) / DS(MyDSindex).Supports(MySPindex).S
            'proiezione della forza
            LinForce = System.Math.Abs(LinForce / System.Math.Cos(DS(MyDSindex).Supports(MySPindex).Angle * System.Math.PI / 180))
            VoceLegenda &= "= " & System.Math.Round(LinForce, 3) & MyI.UnitF & "/" & MyI.UnitL

            'disegno la quota dell'asta rispetto al monte (considero la y di tutti i punti uguali)
            'X1 e X2:sono le X dal punto 1 e 2 del wall line
            Dim X1Screen As Integer = (Xo + (X1 - MyG.Xmin) * MyG.ScaleX)
            ' World X is mapped to pixels relative to Xmin, and the Integer assignment rounds the
            ' result. Example: Xo 50, X1 3, Xmin 1, ScaleX 20 gives 90.
            Dim X2Screen As Integer = (Xo + (X2 - MyG.Xmin) * MyG.ScaleX)
            ' Screen Y grows downward, so the height is measured down from Ymax and larger Yplot
            ' values plot higher. Example: Yo 20, Ymax 10, Yplot 4, ScaleY 5 gives 20 + 6*5 = 50.
            Dim YScreen As Integer = (Yo + (MyG.Ymax - (Yplot)) * MyG.ScaleY)
            ' Both ends use the same YScreen, so the dimension line is horizontal; the legend text
            ' built above is its label.
            Call DrawDimension(g, X1Screen, YScreen, X2Screen, YScreen, 10, -10, VoceLegenda, Color.Red, MyFontSmall)
            ' A normal exit skips the handler label. On any runtime error above, control jumps to
            ' errHand, which falls straight into fine, so a failure only leaves the dimension
            ' undrawn.
            GoTo fine
errHand:
fine:
            On Error GoTo 0
        End Sub
        ''' <summary>
        ''' True when any MI entry of the stored results for the stage row is non-zero after
        ''' rounding to two decimals, so 0.004 counts as zero while 0.006 does not. The stage row is
        ''' clamped to this segment's IsActive upper bound. The loop runs over the PI range, so MI
        ''' must have at least as many entries as PI.
        ''' </summary>
        Public Function HasForceMomentResult(ByRef MyN1 As Integer) As Boolean
            Dim MyrowIndex As Integer = System.Math.Min(MyN1, IsActive.GetUpperBound(0))
            HasForceMomentResult = False
            Dim I As Integer
            For I = 0 To MyWaler.RES(MyrowIndex).PI.GetUpperBound(0)
                If System.Math.Round(MyWaler.RES(MyrowIndex).MI(I), 2) <> 0 Then
                    HasForceMomentResult = True
                    Exit For
                End If
            Next
        End Function
        ''' <summary>
        ''' Extends IsActive to cover stage nST and copies the last known state into the new stages;
        ''' the array is never shrunk. Example: with upper bound 3, IsActive(3) True and nST 5,
        ''' stages 4 and 5 become True, while nST 2 leaves the array unchanged.
        ''' </summary>
        Public Sub RecheckStages(ByRef nST As Integer)
            Dim ACTmaxSTAGE As Integer = IsActive.GetUpperBound(0)
            If nST > ACTmaxSTAGE Then
                ReDim Preserve IsActive(nST)
                Dim I As Integer
                For I = ACTmaxSTAGE + 1 To nST
                    IsActive(I) = IsActive(ACTmaxSTAGE)
                Next
            End If
        End Sub
        ''' <summary>
        ''' ReDim without Preserve clears every stage to False, then stages Nact through nST are set
        ''' True. Example: nST 4, Nact 2 gives False, False, True, True, True. Nact 0 activates
        ''' every stage, and Nact above nST leaves all of them False.
        ''' </summary>
        Public Sub ResetActivations(ByRef nST As Integer, ByRef Nact As Integer)
            ReDim IsActive(nST)
            Dim I As Integer
            If Nact <= nST Then
                For I = Nact To nST
                    IsActive(I) = True
                Next
            End If
        End Sub
        ''' <summary>
        ''' Rebuilds IsActive with nMAX + 1 stages, all False, then switches on each stage in which
        ''' this segment's own support or any loading-pattern support is active, a logical OR over
        ''' those supports. A segment with a negative WS_Index is active in every stage.
        ''' </summary>
        Public Sub SetActivationsFromDesignSections(ByRef DS() As DesignSection, ByRef WP As WallPerimeter, ByRef nMAX As Integer)
            ReDim IsActive(nMAX)
            Dim NmaxReached As Integer
            If WS_Index >= 0 Then

                Dim MyDSindex As Integer
                ' The segment's own design section takes priority over the perimeter-wide one when
                ' UseCustomDS is set.
                If WP.SEGS(WS_Index).UseCustomDS Then
                    MyDSindex = WP.SEGS(WS_Index).DSindex
                Else
                    MyDSindex = WP.DS_Index
                End If
                Dim MySPindex As Integer = SP_Index
                ' A negative support index means there is no own support, so only loading patterns
                ' can activate stages.
                If MySPindex >= 0 Then
                    Call SetActivationsTrueFromSupport(DS(MyDSindex).Supports(MySPindex), NmaxReached)
                End If
                ' Loading-pattern supports are read through each pattern's own design section and
                ' support indices, independent of MyDSindex.
                If UseLoadingPatters = True Then
                    If LoadingPatterns.Count <> 0 Then
                        For J = 0 To LoadingPatterns.Count - 1
                            Call SetActivationsTrueFromSupport(DS(LoadingPatterns.Item(J).DSindex).Supports(LoadingPatterns.Item(J).SPindex), NmaxReached)
                        Next
                    End If


                End If

            Else
                ' ResetActivations with Nact 0 marks every stage from 0 to nMAX active.
                Call ResetActivations(nMAX, 0)

            End If


        End Sub
        ''' <summary>
        ''' Merges a support's activation into this segment: stages where the support is active
        ''' become True, and nothing is ever set back to False. NmaxReached is raised to the highest
        ''' such stage within the overlap of the two arrays.
        ''' </summary>
        Private Function SetActivationsTrueFromSupport(ByRef SP As Support, ByRef NmaxReached As Integer)
            'da usare per settare il comportamento delle wales load dependent
            Dim MyIndex As Integer = Math.Min(SP.IsActive.GetUpperBound(0), Me.IsActive.GetUpperBound(0))
            Dim I As Integer
            For I = 0 To MyIndex
                If SP.IsActive(I) = True Then
                    Me.IsActive(I) = True
                    NmaxReached = System.Math.Max(NmaxReached, I)
                End If
            Next

            ' Stages beyond the support's array inherit its last state, but only when that state
            ' is True. Example: support flags False, True, True (upper bound 2) with this array
            ' reaching 5 make stages 1 to 5 True. If the support's last flag were False, stages 3
            ' to 5 would be left as they were.
            Dim N1 As Integer = SP.IsActive.GetUpperBound(0)
            If Me.IsActive.GetUpperBound(0) > N1 Then
                If SP.IsActive(SP.IsActive.GetUpperBound(0)) = True Then
                    For I = N1 + 1 To Me.IsActive.GetUpperBound(0)
                        Me.IsActive(I) = True
                    Next

                End If
            End If



        End Function
        ''' <summary>
        ''' When the segment belongs to wall perimeter MyIndex and uses loading patterns, appends
        ''' each pattern's design section index to AA. Values already present in AA are not filtered
        ''' out.
        ''' </summary>
        Public Sub SetWaleSegmentDesignSectionArray(ByRef AA As ArrayList, ByRef MyIndex As Integer)
            If WP_Index = MyIndex Then
                If UseLoadingPatters = True Then
                    If LoadingPatterns.Count <> 0 Then
                        For J = 0 To LoadingPatterns.Count - 1
                            AA.Add(LoadingPatterns.Item(J).DSindex)
                        Next
                    End If


                End If
            End If
        End Sub

        ''' <summary>
        ''' Resets the hydraulic layout to one plain pipe running from 0 to the full node-to-node
        ''' distance, discarding any previous pieces.
        ''' </summary>
        Public Sub SetHYDwaleSegs(ByRef NN1 As NODE, ByRef NN2 As NODE)
            Dim Lmonte As Double = Node_Distance(NN1, NN2)
            HYDsegs.Clear()
            Dim HYD_NEW As New HYDwaleSEG
            HYD_NEW.L1 = 0
            HYD_NEW.L2 = Lmonte
            HYD_NEW.Type = HYDwaleComponent.WALECOMP_PIPE
            HYDsegs.Add(HYD_NEW)
        End Sub
        ''' <summary>
        ''' Inserts a joint into the piece list H by splitting the piece found at Hins.Lhyd at
        ''' position Lx. Only joint-only requests that land on a pipe change H; any other request
        ''' returns with H untouched.
        ''' </summary>
        Public Sub HYDsegInsert(ByRef Lbasic As Double, ByRef H As List(Of HYDwaleSEG), ByRef Hins As HYDwaleLocationData, ByRef HWSEC As HydraulicWale)

            'inizio:se ok taglio il tubo e inserisco solo il joint



            Dim Lx As Double
            ' Lx is measured from the start, or from the far end when OptLocateFromEnd is set.
            ' Example: Lbasic 12 and xStart 3 give 3 or 9.
            If Hins.OptLocateFromEnd = False Then Lx = Hins.xStart Else Lx = Lbasic - Hins.xStart
            'una caratteristica che non verrà mai tranciata è la lunghezza della tubo, il joint ne o il carico assunto in mezzeria sono caratteristiche date
            Dim indLoAD As Boolean = Hins.IsOnlyJoint 'solo se non lo modifico
            Dim ind As Integer = HYDsegIndexAtLength(H, Hins.Lhyd)

            If Hins.IsOnlyJoint = True Then
                ' Only a pipe is split; if the piece at that length is any other type, the list is
                ' left as it is.
                If H.Item(ind).Type = HYDwaleComponent.WALECOMP_PIPE Then 'modifica al 28 genn 2021, non inserisco più joint in un joint
                    Dim NSEG1 As New HYDwaleSEG
                    Dim NSEG2 As New HYDwaleSEG
                    'NSEG1
                    NSEG1.L1 = H.Item(ind).L1 ' 'qta inizione della waler
                    ' The first piece keeps the original start and ends at the cut. For a pipe
                    ' from 0 to 10 cut at 4, it runs 0 to 4, while the second piece runs 4 to 10
                    ' and keeps the original's other data.
                    NSEG1.L2 = Lx
                    NSEG1.Type = HYDwaleComponent.WALECOMP_PIPE
                    copyHYDwaleSeg(H.Item(ind), NSEG2)
                    NSEG2.L1 = Lx
                    'inserisco e tolgo
                    H.Insert(ind, NSEG1)
                    ' After Insert the original piece has shifted to ind + 1, so the second half
                    ' is written there, making that piece start at Lx.
                    copyHYDwaleSeg(NSEG2, H.Item(ind + 1))


                End If
            Else
                'non gestita la modifica in carico asdsunto
            End If


        End Sub

        ''' <summary>
        ''' Returns the index of the last piece whose span, taken in either direction, contains Lx
        ''' with both ends inclusive, or -1 if none does. Because the loop does not stop early, a
        ''' shared boundary resolves to the later piece: with pieces 0-4 and 4-9, Lx 4 returns 1.
        ''' </summary>
        Private Function HYDsegIndexAtLength(ByRef H As List(Of HYDwaleSEG), ByRef Lx As Double) As Integer
            HYDsegIndexAtLength = -1
            If H.Count >= 1 Then
                Dim I As Integer
                For I = 0 To H.Count - 1
                    If Lx >= Math.Min(H.Item(I).L1, H.Item(I).L2) And Lx <= Math.Max(H.Item(I).L1, H.Item(I).L2) Then HYDsegIndexAtLength = I
                Next
            End If
        End Function
        ''' <summary>
        ''' Stops at the first hydraulic-type segment. A Nothing list, or one without such a
        ''' segment, returns the Boolean default False.
        ''' </summary>
        Public Function HYDwalersExist(ByRef WL3 As List(Of WaleSegment)) As Boolean
            If WL3 IsNot Nothing Then
                Dim J As Integer
                For J = 0 To WL3.Count - 1
                    If WL3.Item(J).WalerSectionType = WALERSCETION_HYDRAULIC_TYPE Then
                        Return True
                    End If
                Next
            End If

        End Function
        ''' <summary>
        ''' For every segment in WL3, refreshes the pin offsets and tries to fit the existing
        ''' hydraulic components to the new length. If that fails, because a component had to be
        ''' clamped to its limits or there is none, the component list is regenerated from scratch
        ''' and fitted once more. HYDsegs is rebuilt last, so it reflects the final offsets and
        ''' lengths.
        ''' </summary>
        Public Sub ReadjustHYDwalersAtNodeIndex(ByRef WL3 As List(Of WaleSegment), ByRef NDindex As Integer, ByRef P3 As Project3D_Deep)
            For Each WS In WL3
                Call WS.adjustPinOffsets(P3)
                Dim WSnewTotalLength = WS.HYDwaleSegmentLength(P3)
                Dim wasAbleToModify As Boolean = WS.adjustHydraulics(WSnewTotalLength, WS.HYDcomponents, P3.HydraulicWalers.Item(WS.WL_Index))
                If wasAbleToModify = False Then
                    WS.AutoGenerateHYDwale(P3)
                    Call WS.adjustPinOffsets(P3)
                    WSnewTotalLength = WS.HYDwaleSegmentLength(P3)
                    Call WS.adjustHydraulics(WSnewTotalLength, WS.HYDcomponents, P3.HydraulicWalers.Item(WS.WL_Index)) 'adjust a second time
                End If
                WS.HYDsegs = WS.generateHydWaleSegList(P3)
            Next
        End Sub
        ''' <summary>
        ''' Lists the start and end positions of pipe pieces whose joint is flagged free. Two
        ''' adjacent pipes sharing a free joint report the same position, for example 3 from a pipe
        ''' ending at 3 and from the next one starting there, so duplicates are removed whenever
        ''' more than one value was found.
        ''' </summary>
        Public Function HYDpinJointLocations() As List(Of Double)
            HYDpinJointLocations = New List(Of Double)
            If HYDsegs.Count < 1 Then Exit Function
            Dim I As Integer
            For I = 0 To HYDsegs.Count - 1
                If HYDsegs(I).Type = HYDwaleComponent.WALECOMP_PIPE Then
                    If HYDsegs(I).JointStart_Free = True Then HYDpinJointLocations.Add(HYDsegs.Item(I).L1)
                    If HYDsegs(I).JointEnd_Free = True Then HYDpinJointLocations.Add(HYDsegs.Item(I).L2)

                End If
            Next
            If HYDpinJointLocations.Count <= 1 Then Exit Function
            Call ListRemoveDuplicates(HYDpinJointLocations)
        End Function
        'bisogna collocare solo un pin alla volta
        'adesea i pin sono collocati troppo vicini alle estremità e non si sviluppa una configurazioen sicura
        Public Function HYDpinJointLocationsnl(ByVal LJM As List(Of Double), ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef wp As List(Of WallPerimeter), ByRef WLS As List(Of WaleSegment), ByVal OptConsiderWalerEXT As Boolean) As List(Of Double)
            ' Returns the absolute positions of free joints, measured from the start node. The
            ' list is empty when there are fewer than two components, and positions already in LJM
            ' or already collected are skipped.
            HYDpinJointLocationsnl = New List(Of Double)
            If HYDcomponents.Count <= 1 Then Exit Function
            Dim I As Integer
            ' The running position starts at the plan distance from the start node to the first
            ' piece's first node, so HYDsegs must not be empty.
            Dim MyposAbs As Double = Mod_Math.Node_DistancePlan(GetStartEndNodes(NN, NV, wp, WLS, OptConsiderWalerEXT)(0), HYDsegs(0).NN1)
            For I = 0 To HYDcomponents.Count - 1
                MyposAbs += HYDcomponents(I).Length
                ' The length is added before the test, so the recorded position is the end of the
                ' component even when only its start joint is free. Example: a start distance of
                ' 0.5 with components of 3 and 4 gives candidates 3.5 and 7.5.
                If HYDcomponents.Item(I).JointEnd_Free = True Or HYDcomponents.Item(I).JointStart_Free = True Then
                    Dim Ingoe As Boolean = False
                    Dim k As Integer
                    For k = 0 To LJM.Count - 1
                        ' Positions are compared after rounding to seven decimals, so sums of
                        ' lengths that differ only by floating-point noise count as the same
                        ' point.
                        If Math.Round(LJM.Item(k), 7) = Math.Round(MyposAbs, 7) Then
                            Ingoe = True
                        End If
                    Next
                    For k = 0 To HYDpinJointLocationsnl.Count - 1
                        If Math.Round(HYDpinJointLocationsnl.Item(k), 7) = Math.Round(MyposAbs, 7) Then
                            Ingoe = True
                        End If
                    Next
                    If Ingoe = False Then   'relativi solo ai punti non proiettati
                        HYDpinJointLocationsnl.Add(MyposAbs)
                    End If

                End If
            Next
        End Function
        Public Sub AutoGenerateHYDwale(ByRef P3 As Project3D_Deep)
            adjustPinOffsets(P3) 'non considera le tubolari
            Dim mySegmentLength As Double = HYDwaleSegmentLength(P3)
            HYDcomponents = autoCompleteHydWale(mySegmentLength, P3.HydraulicWalers.Item(WL_Index))
            adjustPinOffsets(P3) 'considera le tubolari inserite
            ' HYDsegs is generated last, since it starts at the recomputed LpinOffsetStart and
            ' walks the new component list.
            HYDsegs = generateHydWaleSegList(P3)
        End Sub

        ''' <summary>
        ''' Rebuilds the hydraulic layout of every segment in WL3 except CAD-type ones; a Nothing
        ''' list does nothing.
        ''' </summary>
        Public Sub AutoGenerateHYDwale(ByRef WL3 As List(Of WaleSegment), ByRef P3 As Project3D_Deep)
            If WL3 IsNot Nothing Then
                Dim J As Integer
                For J = 0 To WL3.Count - 1
                    If WL3.Item(J).WalerSectionType <> WALERSCETION_CAD_TYPE Then
                        Call WL3.Item(J).AutoGenerateHYDwale(P3)
                    End If
                Next
            End If

        End Sub
        ''' <summary>
        ''' Builds a component list that fills segmentlength with pipes of the standard lengths in
        ''' STDL, longest first, and ends with one hydraulic component placed at the front. Lmin and
        ''' LmAx are the hydraulic component's length limits, widened by the transition length when
        ''' there is one. A length not above Lmin yields an empty list, and STDL must hold at least
        ''' one value.
        ''' </summary>
        Public Function autoCompleteHydWale(ByVal segmentlength As Double, ByRef refWale As HydraulicWale) As List(Of HYDwaleComponent)
            autoCompleteHydWale = New List(Of HYDwaleComponent)
            Dim Lmin As Double = refWale.HYD_Lmin
            Dim LmAx As Double = refWale.HYD_Lmax
            If refWale.HasTransition = True Then
                Lmin += refWale.Ltrans
                LmAx += refWale.Ltrans
            End If

            Dim hasPutDiametersClosestToL As Boolean = False

            Dim listDiam As New List(Of Double)
            listDiam.AddRange(refWale.STDL)
            listDiam.Sort()
            ' Sorted in descending order, so the longest standard pipe is tried first.
            listDiam.Reverse()

            Dim lRemaining As Double = segmentlength
            Dim index = 0
            Dim mydiameter As Double = listDiam(index)
            Dim flagAtLeastOneAdded As Boolean = False
            autoCompleteHydWale.Clear()

            'controllo che il segmento sia più grande della lunghezza di max di un diametro della waler
            Do Until lRemaining <= Lmin
                ' Each pass adds a pipe, moves to the next shorter length, or adds the hydraulic
                ' component and stops. Example: Lmin 1, LmAx 2, STDL 3 and 1.5, length 7.2. Add 3
                ' (4.2 left), add 3 (1.2 left); 1.2 lies between 1 and 2, so a hydraulic component
                ' of 1.2 is inserted first, giving hydraulic, pipe, pipe.
                If lRemaining = mydiameter And hasPutDiametersClosestToL = True Then
                    Dim mycomponent1 As New HYDwaleComponent With {.Type = HYDwaleComponent.WALECOMP_PIPE, .Length = mydiameter}
                    autoCompleteHydWale.Add(mycomponent1)
                    lRemaining -= mydiameter
                    Exit Do
                ElseIf lRemaining > Lmin And lRemaining < LmAx Or flagAtLeastOneAdded = True Then
                    Dim mycomponent1 As New HYDwaleComponent With {.Type = HYDwaleComponent.WALECOMP_HY, .LengthOut = refWale.HYDout_L, .Length = Math.Min(lRemaining, LmAx), .useTransition = refWale.HasTransition, .LengthTrans = refWale.Ltrans}
                    autoCompleteHydWale.Insert(0, mycomponent1)
                    lRemaining = 0
                    Exit Do
                Else
                    ' A pipe is added only if the remainder left after it is still above Lmin, so
                    ' a hydraulic component can still fit; otherwise the next shorter length is
                    ' tried.
                    If lRemaining - mydiameter > Lmin Then
                        Dim mycomponent1 As New HYDwaleComponent With {.Type = HYDwaleComponent.WALECOMP_PIPE, .Length = mydiameter}
                        autoCompleteHydWale.Add(mycomponent1)
                        lRemaining -= mydiameter
                    Else
                        If index < listDiam.Count - 1 Then
                            index += 1
                            mydiameter = listDiam(index)
                        Else
                            ' With no shorter length left, this flag makes the next pass add the
                            ' hydraulic component.
                            flagAtLeastOneAdded = True
                        End If
                    End If
                End If
            Loop

        End Function
        ''' <summary>
        ''' Counts the hydraulic components in segList; an empty list gives 0.
        ''' </summary>
        Public Function getHydraulicsCount(ByRef segList As List(Of HYDwaleComponent)) As Integer
            Dim counter As Double 'vlaori float apdandte davirgole
            For Each segComponent In segList
                If segComponent.Type = HYDwaleComponent.WALECOMP_HY Then
                    counter += 1
                End If
            Next
            Return counter
        End Function
        ''' <summary>
        ''' Returns totalLength minus the summed component lengths, counting each hydraulic
        ''' component at its rangeMin instead of its current length when
        ''' flagRemaingWithHydFullyCompressed is set. Example: total 10, a pipe of 6 and a hydraulic
        ''' component of length 3 with rangeMin 1.5 leave 2.5 with the flag and 1 without it.
        ''' </summary>
        Public Function getRemainingLength(ByVal totalLength As Double, ByRef segList As List(Of HYDwaleComponent), ByVal flagRemaingWithHydFullyCompressed As Boolean) As Double
            Dim tempSum As Double
            For Each segComponent In segList
                If segComponent.Type = HYDwaleComponent.WALECOMP_HY And flagRemaingWithHydFullyCompressed = True Then
                    tempSum += segComponent.rangeMin
                Else
                    tempSum += segComponent.Length
                End If
            Next
            Return totalLength - tempSum
        End Function
        ''' <summary>
        ''' Resizes every hydraulic component so the components fill totalLength, and clamps each to
        ''' the limits, which are widened by the transition length. Returns False when there is no
        ''' hydraulic component or any of them had to be clamped, and True otherwise.
        ''' </summary>
        Public Function adjustHydraulics(ByVal totalLength As Double, ByRef segList As List(Of HYDwaleComponent), ByRef refWale As HydraulicWale) As Boolean
            Dim numerOfHydInSeg As Integer = getHydraulicsCount(segList)
            If numerOfHydInSeg = 0 Then Return False
            Dim flagegual As Boolean
            flagegual = True
            Dim Lrifmin As Double = refWale.HYD_Lmin
            Dim LrifMax As Double = refWale.HYD_Lmax
            If refWale.HasTransition = True Then
                Lrifmin += refWale.Ltrans
                LrifMax += refWale.Ltrans
            End If
            ' The free length is shared equally among all rams. Example: totalLength 10, one pipe
            ' 6, one ram with rangeMin 1.5 gives 2.5 beyond rangeMin, so the ram length 4 is used
            ' if it lies within the limits.
            Dim HydSpla As Double = getRemainingLength(totalLength, segList, True) / numerOfHydInSeg
            For Each SGx In segList
                If SGx.Type = HYDwaleComponent.WALECOMP_HY Then

                    ' Example with limits 2 to 5: a target of 1.8 becomes 2 and a target of 5.6
                    ' becomes 5, and both make the result False. A target of 3.4 is kept and
                    ' leaves the result True.
                    Dim newHydL As Double = SGx.rangeMin + HydSpla
                    If newHydL >= Lrifmin Then
                        SGx.Length = Math.Min(newHydL, LrifMax)
                        If newHydL > LrifMax Then
                            SGx.Length = LrifMax
                            flagegual = False
                        End If
                    Else
                        flagegual = False
                        SGx.Length = Lrifmin

                    End If
                End If

            Next
            Return flagegual
        End Function

        ''' <summary>
        ''' Uses this segment's nodes N1 and N2 from the project as the start and end of the line.
        ''' </summary>
        Public Function generateHydWaleSegList(ByRef P3 As Project3D_Deep) As List(Of HYDwaleSEG)
            Return generateHydWaleSegList(P3.NODES.Item(N1), P3.NODES.Item(N2))
        End Function

        ''' <summary>
        ''' Lays HYDcomponents one after another along the straight line from nodeStart to NodeEnd,
        ''' starting at LpinOffsetStart when it is positive. A pipe becomes one piece, and a
        ''' hydraulic component becomes an inner part, an outer part and an optional transition, in
        ''' reverse order when isReverse is set. Components of type 99 only advance the position.
        ''' </summary>
        Public Function generateHydWaleSegList(ByRef nodeStart As NODE, ByRef NodeEnd As NODE) As List(Of HYDwaleSEG)
            Dim outlist As New List(Of HYDwaleSEG)
            Dim LpinStart As Double = LpinOffsetStart
            Dim SVa As New sVertexType(nodeStart.X, nodeStart.Y, nodeStart.Z)
            Dim VSb As New sVertexType(NodeEnd.X, NodeEnd.Y, NodeEnd.Z)
            Dim segLength As Double = SVa.distanceToVertex(VSb)
            Dim SLine As New slineType(SVa, VSb, "0", "ByLayer")

            Dim mypointer As Double = 0
            If LpinStart > 0 Then
                mypointer += LpinStart
            End If
            For Each segComponent In HYDcomponents 'usato per creare il modello di componenti e poi trasformato in segmenti
                Select Case segComponent.Type
                    Case HYDwaleComponent.WALECOMP_PIPE
                        Dim newseg As New HYDwaleSEG
                        newseg.Type = HYDwaleComponent.WALECOMP_PIPE
                        newseg.L1 = mypointer
                        newseg.L2 = mypointer + segComponent.Length
                        mypointer += segComponent.Length
                        newseg.JointEnd_Free = segComponent.JointEnd_Free
                        newseg.JointStart_Free = segComponent.JointStart_Free
                        outlist.Add(newseg)
                    Case HYDwaleComponent.WALECOMP_HY
                        ' In the reversed order the transition comes first, then the outer part of
                        ' LengthOut, and the inner part takes what is left. Example: Length 4,
                        ' LengthTrans 0.5 and LengthOut 1.5 at position 2 give 2-2.5, 2.5-4 and
                        ' 4-6.
                        If segComponent.isReverse = True Then
                            Dim resL As Double = segComponent.Length
                            If segComponent.useTransition Then
                                Dim segPipeOut_trans As New HYDwaleSEG
                                segPipeOut_trans.Type = HYDwaleComponent.WALECOMP_TRANSITION
                                segPipeOut_trans.L1 = mypointer
                                segPipeOut_trans.L2 = mypointer + segComponent.LengthTrans
                                mypointer += segComponent.LengthTrans
                                outlist.Add(segPipeOut_trans)
                                resL -= segComponent.LengthTrans
                            End If
                            Dim segPipeOut As New HYDwaleSEG
                            segPipeOut.Type = HYDwaleComponent.WALECOMP_PIPEOUT
                            segPipeOut.L1 = mypointer
                            segPipeOut.L2 = mypointer + segComponent.LengthOut
                            mypointer += segComponent.LengthOut
                            outlist.Add(segPipeOut)

                            Dim resLin As Double = resL - segComponent.LengthOut
                            Dim segPipeIn As New HYDwaleSEG
                            segPipeIn.Type = HYDwaleComponent.WALECOMP_PIPEIN
                            segPipeIn.L1 = mypointer
                            segPipeIn.L2 = mypointer + resLin
                            mypointer += resLin
                            outlist.Add(segPipeIn)
                        Else
                            ' The normal order mirrors the reversed one: inner part, then outer
                            ' part, then transition. The same example gives 2-4, 4-5.5 and 5.5-6,
                            ' so both orders occupy exactly Length.
                            Dim resLin As Double = segComponent.Length
                            If segComponent.useTransition Then    'faccio una lambda fittizio di poco minore a quello di transizione piu la lunghezza intenra 
                                resLin -= segComponent.LengthTrans
                            End If
                            Dim resL As Double = resLin - segComponent.LengthOut
                            Dim segPipeIn As New HYDwaleSEG
                            segPipeIn.Type = HYDwaleComponent.WALECOMP_PIPEIN
                            segPipeIn.L1 = mypointer
                            segPipeIn.L2 = mypointer + resL
                            mypointer += resL
                            outlist.Add(segPipeIn)

                            Dim segPipeOut As New HYDwaleSEG
                            segPipeOut.Type = HYDwaleComponent.WALECOMP_PIPEOUT
                            segPipeOut.L1 = mypointer
                            segPipeOut.L2 = mypointer + segComponent.LengthOut
                            mypointer += segComponent.LengthOut
                            outlist.Add(segPipeOut)

                            If segComponent.useTransition Then
                                Dim segPipeOut_trans As New HYDwaleSEG
                                segPipeOut_trans.Type = HYDwaleComponent.WALECOMP_TRANSITION
                                segPipeOut_trans.L1 = mypointer
                                segPipeOut_trans.L2 = mypointer + segComponent.LengthTrans
                                mypointer += segComponent.LengthTrans
                                outlist.Add(segPipeOut_trans)
                            End If
                        End If
                    ' Type 99 leaves a gap of its Length with no piece.
                    Case 99
                        mypointer += segComponent.Length

                End Select
            Next

            Dim outlistXY As New List(Of HYDwaleSEG)
            For Each SEGHYD In outlist
                Dim VdaStart As sVertexType = SLine.getPointAtDistanceFraction(SEGHYD.L1 / segLength)
                Dim VdaEnd As sVertexType = SLine.getPointAtDistanceFraction(SEGHYD.L2 / segLength)
                Dim N1 As New NODE(False) With {.X = VdaStart.x, .Y = VdaStart.y} 'XY supposta molto facile
                Dim N2 As New NODE(False) With {.X = VdaEnd.x, .Y = VdaEnd.y} 'XY supposta molto facile
                Dim XXX As New HYDwaleSEG With {.Type = SEGHYD.Type, .L1 = SEGHYD.L1, .L2 = SEGHYD.L2, .NN1 = N1.Clone(False), .NN2 = N2.Clone(False)}
                XXX.JointEnd_Free = SEGHYD.JointEnd_Free
                XXX.JointStart_Free = SEGHYD.JointStart_Free
                outlistXY.Add(XXX)
            Next
            Return outlistXY

        End Function
        ''' <summary>
        ''' Returns the type of the first piece whose L1 to L2 range contains pos, both ends
        ''' included, or -1 when none does. Unlike HYDsegIndexAtLength, a shared boundary resolves
        ''' to the earlier piece, and L1 must not exceed L2.
        ''' </summary>
        Public Function getSegmentTypeAt(ByVal pos As Double, ByRef refSeg As List(Of HYDwaleSEG)) As Integer
            Dim outValue As Integer = -1
            For Each segComponent In refSeg
                If pos >= segComponent.L1 And pos <= segComponent.L2 Then
                    outValue = segComponent.Type
                    Return outValue
                End If
            Next
            Return outValue

        End Function
        ''' <summary>
        ''' Returns the D value of the section that matches a piece type, scaled by ConvDX. Types
        ''' without a section, such as -1 from getSegmentTypeAt, give 0.
        ''' </summary>
        Public Function getWidthByType(ByVal myType As Integer, ByRef HydraulicWalers As List(Of HydraulicWale), ByRef MyI As ProjectInformation) As Double
            Select Case myType
                Case HYDwaleComponent.WALECOMP_PIPE
                    Return HydraulicWalers.Item(WL_Index).MainSection.D * MyI.ConvDX
                Case HYDwaleComponent.WALECOMP_PIPEOUT
                    Return HydraulicWalers.Item(WL_Index).HYDout.D * MyI.ConvDX
                Case HYDwaleComponent.WALECOMP_PIPEIN
                    Return HydraulicWalers.Item(WL_Index).HYDinn.D * MyI.ConvDX
                Case HYDwaleComponent.WALECOMP_TRANSITION
                    Return HydraulicWalers.Item(WL_Index).TRANS.D * MyI.ConvDX
                Case Else
                    Return 0
            End Select
        End Function
        ''' <summary>
        ''' Both ends are recomputed together, because each depends on the joint and on the first or
        ''' last component at that end.
        ''' </summary>
        Public Sub adjustPinOffsets(ByRef P3 As Project3D_Deep)
            'compatibile cn tubi ibridi
            LpinOffsetStart = getPinOffset(False, P3)
            LpinOffsetEnd = getPinOffset(True, P3)

        End Sub
        ''' <summary>
        ''' Distance along this segment's axis from its start or end node to the pin centre. It is
        ''' found by offsetting this axis and the neighbouring wale's axis by widths derived from
        ''' piece and joint sizes, then intersecting the two offset lines. Returns 0 when no
        ''' neighbour is set at that end.
        ''' </summary>
        Public Function getPinOffset(ByVal getEndOffset As Boolean, ByRef P3 As Project3D_Deep)
            Dim offsetLength As Double = 0 'offset(under the waler plane) pin center from nodepoint
            Dim flagUseStart As Boolean
            Dim otherWaleIndex As Integer
            If getEndOffset = True Then
                otherWaleIndex = EndWalerIndex
            Else
                otherWaleIndex = StartWalerIndex
            End If
            If otherWaleIndex < 0 Then
                Return 0
            End If

            Dim otherWale As WaleSegment = P3.WaleSegments(otherWaleIndex)
            Dim myHydWale As HydraulicWale = P3.HydraulicWalers(WL_Index)
            Dim OtherHydWale As HydraulicWale = P3.HydraulicWalers(otherWale.WL_Index)

            ' Finds which end of the neighbour meets the shared node: True when the neighbour's N2
            ' is that node, so its end joint and last component are used. When neither node
            ' matches, an end offset pairs with the neighbour's start and a start offset pairs
            ' with its end.
            If getEndOffset = True Then
                If otherWale.N1 = N2 Then
                    flagUseStart = False
                ElseIf otherWale.N2 = N2 Then
                    flagUseStart = True
                Else
                    flagUseStart = Not getEndOffset
                End If
            Else
                If otherWale.N1 = N1 Then
                    flagUseStart = False
                ElseIf otherWale.N2 = N1 Then
                    flagUseStart = True
                Else
                    flagUseStart = Not getEndOffset
                End If
            End If

            Dim myJointType As Integer
            Dim myJoinData As JointDimensions
            ' The end joint uses its own data only when the option exists and this segment does
            ' not force the main type; the start always uses StartJoint.
            If getEndOffset = True Then
                If myHydWale.EndJointTypeOptionAvailable = True And Not (EndJointUseMainType) Then
                    myJoinData = myHydWale.EndJoint
                    myJointType = myHydWale.EndJoint.Type
                Else
                    myJoinData = myHydWale.MainJoint
                    myJointType = myHydWale.MainJoint.Type
                End If
            Else
                myJoinData = myHydWale.StartJoint
                myJointType = myHydWale.StartJoint.Type
            End If

            Dim otherJoinType As Integer
            Dim otherJoinData As JointDimensions
            If flagUseStart = True Then
                If OtherHydWale.EndJointTypeOptionAvailable = True And Not (otherWale.EndJointUseMainType) Then
                    otherJoinData = OtherHydWale.EndJoint
                    otherJoinType = OtherHydWale.EndJoint.Type
                Else
                    otherJoinData = OtherHydWale.MainJoint
                    otherJoinType = OtherHydWale.MainJoint.Type
                End If
            Else
                otherJoinData = OtherHydWale.StartJoint
                otherJoinType = OtherHydWale.StartJoint.Type
            End If

            Dim myJointIndex As Integer
            Dim otherJointIndex As Integer

            ' Type of the component touching the node; it stays 0 when the list is empty.
            If getEndOffset = True Then
                If HYDcomponents.Count > 0 Then myJointIndex = HYDcomponents(HYDcomponents.Count - 1).getTypeAtStartEnd(HYDwaleComponent.END_T)
            Else
                If HYDcomponents.Count > 0 Then myJointIndex = HYDcomponents(0).getTypeAtStartEnd(HYDwaleComponent.START)
            End If


            If flagUseStart = True Then
                If otherWale.HYDcomponents.Count > 0 Then otherJointIndex = otherWale.HYDcomponents(otherWale.HYDcomponents.Count - 1).getTypeAtStartEnd(HYDwaleComponent.END_T)
            Else
                If otherWale.HYDcomponents.Count > 0 Then otherJointIndex = otherWale.HYDcomponents(0).getTypeAtStartEnd(HYDwaleComponent.START)
            End If

            'qui devo decidere l'offset da dare
            'dipende dal tipo di giunto
            'caso 1 basta dare un offset al centro joint
            'caso tubquadro(joint e tubs) parte della sezione del giunto sommata a quella del tubo, se il tubo è più grande devo usare la risultante

            Dim myPipeOffset As Double = getWidthByType(myJointIndex, P3.HydraulicWalers, P3.GeneralInfo)
            Dim otherPipeOffset As Double = getWidthByType(otherJointIndex, P3.HydraulicWalers, P3.GeneralInfo)

            ' Joint rules: type A uses half the piece width, types C and D use the joint Width,
            ' and type B uses the full piece width plus half the joint Width. Example: type A with
            ' a piece width of 0.4 gives 0.2.
            If myJointType = HydraulicWale.JT_TYPE_A Then myPipeOffset /= 2
            If otherJoinType = HydraulicWale.JT_TYPE_A Then otherPipeOffset /= 2

            If myJointType = HydraulicWale.JT_TYPE_C Or myJointType = HydraulicWale.JT_TYPE_D Then myPipeOffset = myJoinData.Width
            If otherJoinType = HydraulicWale.JT_TYPE_C Or otherJoinType = HydraulicWale.JT_TYPE_D Then otherPipeOffset = otherJoinData.Width

            If myJointType = HydraulicWale.JT_TYPE_B Then myPipeOffset += myJoinData.Width / 2
            If otherJoinType = HydraulicWale.JT_TYPE_B Then otherPipeOffset += otherJoinData.Width / 2

            Dim myLine As New slineType(P3.NODES(N1).X, P3.NODES(N1).Y, P3.NODES(N2).X, P3.NODES(N2).Y, "0", "ByLayer")
            Dim myLineOff As slineType = myLine.calcOffset(myPipeOffset)
            Dim otherLine As New slineType(P3.NODES(otherWale.N1).X, P3.NODES(otherWale.N1).Y, P3.NODES(otherWale.N2).X, P3.NODES(otherWale.N2).Y, "0", "ByLayer")

            Dim otherLineOff As slineType = otherLine.calcOffset(otherPipeOffset) 'offsetare al contrario per la linea in other direction
            ' The intersection of the two offset lines is projected back onto this axis and
            ' measured from the node. For perpendicular axes the result equals the neighbour's
            ' offset, for example 0.2 from the corner.
            Dim intersecPoint0 As sVertexType = myLineOff.calcIntersectionWithLine(otherLineOff)
            Dim intersecPoint As sVertexType = intersecPoint0.projectOnLine(myLine)

            If getEndOffset = True Then
                offsetLength = intersecPoint.distanceToVertex(New sVertexType(P3.NODES(N2).X, P3.NODES(N2).Y, 0))
            Else
                offsetLength = intersecPoint.distanceToVertex(New sVertexType(P3.NODES(N1).X, P3.NODES(N1).Y, 0))
            End If
            ' Type B joints add half of PinOffset on top of the geometric distance.
            If myJointType = HydraulicWale.JT_TYPE_B Then
                offsetLength += myJoinData.PinOffset / 2
            End If

            Return offsetLength
        End Function
    End Class

End Module

' Builds member-check data for struts that have splayed struts (splays) attached along their
' length, and for struts analysed with 3D finite-element results. For splays, SplaysAreConnected
' reports whether any active splay attaches to this strut. SetupSplayedStrutBeamChecksCompleteLoad
' then sorts the attachment points, splits the plan length into segments and fills a Beam_Check
' list and a BeamLoad list that are paired by index, using SetBasicBeamCheck and the base-position
' helpers. VerticalReactionAtEnds repeats the same attachment scan to find the end reactions, and
' both methods write MySupport.Lfree, which GenerateSummaryTable prints. For FEM results,
' Has3FEMresults guards SetBeamChecksFor3DFEM and SetBeamLoadsFor3DFEM, which return one entry per
' FEM result point in the same order.
Partial Module MOD_Struts3D
    Partial Class Strut3DD

        '-------------------------------------------START CONNECTION TO SHEETPILE/PILE/.....

        Public Function SplaysAreConnected(ByRef MyN1 As Integer, ByRef SL As List(Of Strut3DD))
            ' The stage is clamped to this strut's IsActive bound, and again to each splay's own
            ' bound, so a stage past a strut's last entry reads that last entry instead of going
            ' out of range. Type 2 splays count only through their end tag; type 3 splays count
            ' through either end.
            Dim jStage As Integer = Math.Min(MyN1, Me.IsActive.GetUpperBound(0))
            Dim jStage1 As Integer

            For Each S1 As Strut3DD In SL
                jStage1 = Math.Min(jStage, S1.IsActive.GetUpperBound(0))
                If S1.IsActive(jStage1) = True Then
                    If S1.GENERALTYPE = 2 Or S1.GENERALTYPE = 3 Then
                        If S1.EndConnectionItemTag = Me.Tag Then
                            Return True
                        End If
                    End If


                    If S1.GENERALTYPE = 3 Then
                        If S1.StartConnectionItemTag = Me.Tag Then
                            Return True
                        End If
                    End If
                End If
            Next

            Return False

        End Function

        ''' <summary>
        ''' Clears bm and MyL, then adds one check and one load per segment between consecutive
        ''' attachment points, plus a midspan entry, and adds the splays' transverse moments into
        ''' Myy. When no splay attaches strictly inside the span, both lists stay empty.
        ''' </summary>
        Public Sub SetupSplayedStrutBeamChecksCompleteLoad(ByRef MyN1 As Integer, ByRef SL As List(Of Strut3DD), ByRef NN As List(Of NODE), ByRef MyI As ProjectInformation, ByRef WP As List(Of WallPerimeter), ByRef WLS As List(Of WaleSegment), ByRef bm As List(Of Beam_Check), ByRef MyL As List(Of BeamLoad), ByRef P3 As Project3D_Deep)

            bm.Clear()
            MyL.Clear()

            Dim jStage As Integer = Math.Min(MyN1, Me.IsActive.GetUpperBound(0))
            Dim xx As New List(Of Double)
            Dim sArrayOrder As New List(Of Integer)
            Dim jj As Integer = -1
            Dim n1 As New NODE
            Dim n2 As New NODE
            Dim WW0, WW As Double


            Me.SetStartAndEndNodes(n1, n2, NN, WW0, WW, WP, WLS, False, P3, False, False)

            ' Splay angles are taken relative to this direction, so their cosines give the axial
            ' share and their sines the transverse share.
            Dim MyAngle As Double = FindAnglefromX(n1, n2)
            Dim MidL As Double = Node_DistancePlan(n1, n2)


            Dim Angijplus1 As New List(Of Double)
            Dim Apos As New List(Of Boolean)


            ' Index 0 is the strut start at x = 0. An sArrayOrder value of -1 marks a position
            ' with no splay, and xx, Angijplus1, sArrayOrder and Apos stay parallel by index.
            xx.Add(0)
            Angijplus1.Add(0)
            sArrayOrder.Add(-1)
            Apos.Add(False)

            ' Lfree is set to the whole plan length, not to a segment length.
            Me.MySupport.Lfree = MidL

            For Each S1 In SL
                jj += 1

                Dim j As Integer = Math.Min(jStage, S1.IsActive.GetUpperBound(0))
                If S1.IsActive(j) Then
                    If S1.GENERALTYPE = 2 Or S1.GENERALTYPE = 3 Then

                        'start
                        If S1.EndConnectionItemTag = Me.Tag Then
                            Dim x1 As Double = 0
                            ' OFFset2 places the splay's end on this strut, measured back from
                            ' this strut's end when OffsetFromEnd is set; for example, MidL 10 and
                            ' OFFset2 3 give x1 = 7.
                            If S1.OffsetFromEnd Then
                                x1 = MidL - S1.OFFset2
                            Else
                                x1 = S1.OFFset2
                            End If

                            ' Attachments at or beyond either end add no interior point and are
                            ' skipped.
                            If x1 > 0 And x1 < MidL Then
                                sArrayOrder.Add(jj)
                                xx.Add(x1)
                                Dim n1a As New NODE
                                Dim n2a As New NODE
                                S1.SetStartAndEndNodes(n1a, n2a, NN, WW0, WW, WP, WLS, False, P3, False, False)


                                ' The splay's direction from its end node toward its start node,
                                ' expressed relative to this strut's direction.
                                Dim MySplayAngle As Double = FindAnglefromX(n2a, n1a)
                                MySplayAngle -= MyAngle
                                Angijplus1.Add(MySplayAngle)
                                ' True records that the splay's end attaches here, so FxST is used
                                ' later; False, for a start attachment, selects FxEND.
                                Apos.Add(True)


                            End If
                        End If

                        'end
                        If S1.GENERALTYPE = 3 Then

                            If S1.StartConnectionItemTag = Me.Tag Then
                                Dim x1 As Double = 0
                                If S1.OffsetStartFromEnd Then
                                    x1 = MidL - S1.OFFset1
                                Else
                                    x1 = S1.OFFset1
                                End If

                                If x1 > 0 And x1 < MidL Then
                                    sArrayOrder.Add(jj)
                                    xx.Add(x1)
                                    Dim n1a As New NODE
                                    Dim n2a As New NODE

                                    S1.SetStartAndEndNodes(n1a, n2a, NN, WW0, WW, WP, WLS, False, P3, False, False)

                                    Dim MySplayAngle As Double = FindAnglefromX(n2a, n1a)
                                    MySplayAngle -= MyAngle
                                    Angijplus1.Add(MySplayAngle)
                                    Apos.Add(False)
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            ' Only the start entry is present, so there is no interior attachment and both output
            ' lists stay empty.
            If xx.Count < 2 Then Exit Sub

            Dim i, k, k1 As Integer

            ' The exchange sort starts at index 1 so the start entry stays first. Every swap is
            ' applied to all four lists, so each position keeps its own splay, angle and end flag.
            If xx.Count > 2 Then
                For i = 1 To xx.Count - 2
                    For k = i + 1 To xx.Count - 1
                        If xx(k) < xx(i) Then
                            SwapValues(xx(k), xx(i))
                            SwapValues(sArrayOrder(k), sArrayOrder(i))
                            SwapValues(Angijplus1(k), Angijplus1(i))
                            SwapValues(Apos(k), Apos(i))
                        End If
                    Next
                Next
            End If


            ' The end entry at MidL gets no Apos entry. Apos is read only where sArrayOrder is 0
            ' or more, which never holds at the end.
            xx.Add(MidL)
            Angijplus1.Add(0)
            sArrayOrder.Add(-1)

            Dim Nx As New List(Of Double)
            Dim NxsplayForce As New List(Of Double)

            ' Entry i-1 is the axial force between xx(i-1) and xx(i). It starts from this strut's
            ' start force, and each splay, taken left to right, adds minus its force times the
            ' cosine of its relative angle. For example, a start force of 100 and one splay of 40
            ' at 60 degrees give 100 and then 80.
            NxsplayForce.Add(Me.MySupport.FxST(jStage))
            Dim NX_Pos As Double = Me.MySupport.FxST(jStage)

            ' Nx holds vertical point loads aligned with xx: half of each splay's weight at its
            ' attachment point, and zero at both ends.
            Nx.Add(0)

            For i = 1 To sArrayOrder.Count - 2
                If sArrayOrder(i) >= 0 Then
                    Dim S As Strut3DD = SL(sArrayOrder(i))
                    Dim jstageStrut As Integer = Math.Min(jStage, S.IsActive.GetUpperBound(0))
                    Dim NSplayspecific As Double

                    If Apos(i) Then
                        NSplayspecific = -S.MySupport.FxST(jstageStrut) * Math.Cos(Angijplus1(i))
                    Else
                        NSplayspecific = -S.MySupport.FxEND(jstageStrut) * Math.Cos(Angijplus1(i))
                    End If

                    NX_Pos += NSplayspecific
                    NxsplayForce.Add(NX_Pos)

                    Dim Gfx As Double = S.Return_Weight_ForceUnits(P3) / 2
                    Nx.Add(Gfx)
                End If
            Next


            ' The last entry closes the balance with minus the end force; it is read only as the
            ' neighbouring value in the midspan check.
            NX_Pos += -Me.MySupport.FxEND(jStage)
            NxsplayForce.Add(NX_Pos)
            Nx.Add(0)

            Dim nMax As Integer = xx.Count - 1
            Dim MomentByLoads As New List(Of Double)

            For k1 = 0 To nMax
                MomentByLoads.Add(0)
            Next

            ' Simply supported moments at each interior point from all point loads. A load P at a
            ' gives P·a·(L−x)/L where x ≥ a, and P·(L−a)·x/L where x < a. For example, with MidL
            ' 10, a load of 2 at x = 4 gives 2·4·6/10 = 4.8 at its own point.
            For i = 1 To nMax - 1
                Dim L1 As Double = xx(i)
                Dim L2 As Double = MidL - L1
                MomentByLoads(i) += Nx(i) * L1 * L2 / MidL

                For k = 1 To nMax - 1
                    If i <> k Then
                        If xx(k) <= xx(i) Then
                            MomentByLoads(i) += Nx(k) * xx(k) * L2 / MidL
                        Else
                            MomentByLoads(i) += Nx(k) * (MidL - xx(k)) * L1 / MidL
                        End If
                    End If
                Next
            Next

            ' This strut's weight spread over the plan length adds w·x·(L−x)/2 at x; for example,
            ' a weight of 10 over 10 gives 0.5·1·4·6 = 12 at x = 4.
            Dim UDL As Double = Me.Return_Weight_ForceUnits(P3) / MidL

            For i = 1 To nMax - 1
                MomentByLoads(i) += 0.5 * UDL * xx(i) * (MidL - xx(i))
            Next

            ' bm(i-1) takes the segment length as its unbraced length, and MyL(i-1) pairs it with
            ' that segment's axial force and the moment at the segment's right-hand point, which
            ' is 0 for the last segment.
            For i = 1 To nMax
                Dim BC As Beam_Check
                Dim MyBL As BeamLoad

                BC = Nothing
                BC = SetBasicBeamCheck(Lfree:=xx(i) - xx(i - 1), Ltot:=MidL, P3:=P3)

                bm.Add(BC)

                MyBL = Nothing
                MyBL.P = NxsplayForce(i - 1)
                MyBL.Mx = MomentByLoads(i)
                MyL.Add(MyBL)
            Next

            'now add base level moment along the strut
            Dim x0 As Double = MidL / 2
            ' A midspan entry is added only when MidL/2 falls strictly inside a segment; if it
            ' coincides with a stored point, none is made. Its axial force is the larger of this
            ' segment's value and the next one, and its moment is the straight-line value between
            ' the stored moments at the two segment points, plus the self-weight term at x0.
            For i = 1 To nMax
                If x0 > xx(i - 1) And x0 < xx(i) Then
                    Dim P As Double = Math.Max(NxsplayForce(i - 1), NxsplayForce(i))
                    Dim M As Double = Mod_Math.Find_VALinBetweenX(x0, xx(i - 1), MomentByLoads(i - 1), xx(i), MomentByLoads(i))

                    M += 0.5 * UDL * x0 * (MidL - x0)


                    Dim BC As Beam_Check = Nothing
                    BC = SetBasicBeamCheck(Lfree:=xx(i) - xx(i - 1), Ltot:=MidL, P3:=P3)

                    ' The midspan check is inserted at the same index in bm and MyL so the two
                    ' lists stay paired. xx, Apos, Angijplus1 and sArrayOrder get an entry at that
                    ' index too.
                    bm.Insert(i, BC)

                    Dim MyBL As BeamLoad = Nothing
                    MyBL.P = P
                    MyBL.Mx = M
                    MyL.Insert(i, MyBL)

                    xx.Insert(i, x0)
                    Apos.Insert(i, False)
                    Angijplus1.Insert(i, 0)
                    sArrayOrder.Insert(i, -1)
                    Exit For
                End If
            Next


            ' Positions for which ListSameValueIndexes returns more than one index act as lateral
            ' supports. Each splay at a position that is not shared is applied as a transverse
            ' point load on the simple span between the nearest such supports, or the strut ends
            ' when there are none.
            For i = 1 To nMax
                Dim valueindexes As New List(Of Integer)
                valueindexes = ListSameValueIndexes(xx, xx(i), 2)


                Dim ok1 As Boolean
                If valueindexes.Count > 1 Then
                    ok1 = False
                Else
                    ok1 = True
                    If sArrayOrder(i) < 0 Then ok1 = False
                End If



                If ok1 Then
                    Dim J0 As Integer = PreviousBasePosition(i, xx)
                    Dim J1 As Integer = NextBasePosition(i, xx)

                    Dim S As Strut3DD = SL(sArrayOrder(i))
                    Dim JstageStrut As Integer = Math.Min(jStage, S.IsActive.GetUpperBound(0))
                    ' Uses the same FxST or FxEND choice as the axial part, multiplied by the sine
                    ' of the relative angle.
                    Dim NSplayY As Double = If(Apos(i), S.MySupport.FxST(JstageStrut), S.MySupport.FxEND(JstageStrut)) * Math.Sin(Angijplus1(i))


                    ' This is a point load at distance L14 from J0 on a span of length L12. For
                    ' example, L12 6, L14 2 and NSplayY 3 give 3·2·4/6 = 4 at the load point. Only
                    ' positions strictly between J0 and J1 receive Myy.
                    Dim L12 As Double = xx(J1) - xx(J0)
                    Dim L14 As Double = xx(i) - xx(J0)
                    Dim L24 As Double = L12 - L14

                    For k = J0 + 1 To J1 - 1
                        Dim Mv As Double
                        If xx(k) - xx(J0) <= L14 Then
                            Mv = NSplayY * (xx(k) - xx(J0)) * L24 / L12
                        Else
                            Mv = NSplayY * (L12 - (xx(k) - xx(J0))) * L14 / L12
                        End If

                        ' MyL(k) is matched by index with xx(k) as it stands after the midspan
                        ' insert.
                        AddBeamLoadMyy(MyL(k), Mv)
                    Next
                End If
            Next

        End Sub


        ''' <summary>
        ''' The BeamLoad is taken by reference. When the argument is a list element, VB writes the
        ''' changed value back into the list after the call, which is how the Myy values in MyL get
        ''' updated.
        ''' </summary>
        Public Sub AddBeamLoadMyy(ByRef myL As BeamLoad, ByRef Myy1 As Double)
            myL.Myy += Myy1
        End Sub

        ''' <summary>
        ''' Walks back from i-1 to 1 and returns the first index whose value differs from L(i) at
        ''' two decimals and for which ListSameValueIndexes returns more than one index. Returns 0,
        ''' the strut start, when no index qualifies.
        ''' </summary>
        Public Function PreviousBasePosition(ByRef i As Integer, ByRef L As List(Of Double)) As Integer

            Dim x1 As Double = L(i)
            Dim i2 As Integer
            For i2 = i - 1 To 1 Step -1
                If Math.Round(L(i2), 2) <> Math.Round(x1, 2) Then
                    Dim valueindexes As New List(Of Integer)
                    valueindexes = ListSameValueIndexes(L, L(i2), 2)

                    Dim ok1 As Boolean
                    If valueindexes.Count > 1 Then
                        ok1 = True
                    Else
                        ok1 = False
                    End If
                    If ok1 Then
                        Return i2
                    End If
                End If
            Next

            Return 0

        End Function

        ''' <summary>
        ''' Same search as PreviousBasePosition but walking forward up to the second-last index.
        ''' Returns the last index, the strut end, when no index qualifies.
        ''' </summary>
        Public Function NextBasePosition(ByRef i As Integer, ByRef L As List(Of Double)) As Integer

            Dim x1 As Double = L(i)
            Dim i2 As Integer
            For i2 = i + 1 To L.Count - 2
                If Math.Round(L(i2), 2) <> Math.Round(x1, 2) Then
                    Dim valueindexes As New List(Of Integer)
                    valueindexes = ListSameValueIndexes(L, L(i2), 2)

                    Dim ok1 As Boolean
                    If valueindexes.Count > 1 Then
                        ok1 = True
                    Else
                        ok1 = False
                    End If
                    If ok1 Then
                        Return i2
                    End If
                End If
            Next

            Return L.Count - 1

        End Function

        ''' <summary>
        ''' Ly and Lb take the segment length, while Lx and Ltotal take the whole length. All K, Cb
        ''' and Cm factors are 1, and self weight is excluded because the splay setup already puts
        ''' it into the moments.
        ''' </summary>
        Public Function SetBasicBeamCheck(ByRef Lfree As Double, ByRef Ltot As Double, ByRef P3 As Project3D_Deep) As Beam_Check
            Dim BC As New Beam_Check
            Dim jZsupport As Double = Lfree

            BC.AnA = 0
            BC.AnB = 0
            BC.Cb = 1
            BC.CmX = 1
            BC.CmY = 1
            BC.Kx = 1
            BC.Ky = 1
            BC.Lb = jZsupport
            BC.Lx = Ltot
            BC.Ly = jZsupport
            BC.Ltotal = Ltot
            BC.UseAngleA = True
            BC.IncludeWeight = False


            ' AnB becomes 90 only for pipe-section struts whose entry in P3.Struts at SP_Index is
            ' a circular pipe, circular rod or I-beam flagged IsFlat; every other case gives 0.
            Select Case Me.StrutSectionType
                Case StrutType.Pipe
                    Dim Mystrut As Strut
                    Mystrut = P3.Struts(Me.SP_Index)
                    If Mystrut.BM.Type = GT.Circhular_Pipe Or Mystrut.BM.Type = GT.Circhular_Rod Or Mystrut.BM.Type = GT.I_Beam Then
                        If Mystrut.BM.IsFlat Then
                            BC.AnB = 90
                        Else
                            BC.AnB = 0
                        End If
                    Else
                        BC.AnB = 0
                    End If
                Case StrutType.RC
                    BC.AnB = 0
                Case StrutType.Spring
                    BC.AnB = 0
            End Select


            Return BC
        End Function

        ''' <summary>
        ''' Returns {start, end} vertical reactions from this strut's weight and the weight of type
        ''' 2 splays whose end attaches strictly inside the span. Each such splay adds half its
        ''' weight as a point load, split between the ends by the lever rule. For example, a splay
        ''' weight of 4 at x1 = 3 on MidL 10 gives 2·7/10 = 1.4 at the start and 0.6 at the end.
        ''' Type 3 splays are not counted.
        ''' </summary>
        Public Function VerticalReactionAtEnds(ByRef MyN1 As Integer, ByRef SL As List(Of Strut3DD), ByRef NN As List(Of NODE), ByRef MyI As ProjectInformation, ByRef WP As List(Of WallPerimeter), ByRef WLS As List(Of WaleSegment), ByRef P3 As Project3D_Deep) As List(Of Double)

            Dim jStage As Integer = Math.Min(MyN1, Me.IsActive.GetUpperBound(0))
            Dim xx As New List(Of Double)
            Dim sArrayOrder As New List(Of Integer)
            Dim jj As Integer = -1
            Dim n1 As New NODE
            Dim n2 As New NODE
            Dim WW0, WW As Double

            Me.SetStartAndEndNodes(n1, n2, NN, WW0, WW, WP, WLS, False, P3, False, False)
            Dim MyAngle As Double = FindAnglefromX(n1, n2)
            Dim MidL As Double = Node_DistancePlan(n1, n2)

            Dim Angijplus1 As New List(Of Double)

            xx.Add(0)
            Angijplus1.Add(0)
            sArrayOrder.Add(-1)

            Me.MySupport.Lfree = MidL

            Dim Wd1 As Double = 0
            Dim Wd2 As Double = 0


            For Each S1 As Strut3DD In SL
                jj += 1
                Dim j As Integer = Math.Min(jStage, S1.IsActive.GetUpperBound(0))

                If S1.IsActive(j) Then

                    If S1.GENERALTYPE = 2 Then
                        'start

                        If S1.EndConnectionItemTag = Me.Tag Then
                            Dim x1 As Double = 0
                            If S1.OffsetFromEnd Then
                                x1 = MidL - S1.OFFset2
                            Else
                                x1 = S1.OFFset2
                            End If

                            If x1 > 0 And x1 < MidL Then
                                sArrayOrder.Add(jj)
                                xx.Add(x1)
                                Dim n1a As New NODE
                                Dim n2a As New NODE

                                S1.SetStartAndEndNodes(n1a, n2a, NN, WW0, WW, WP, WLS, False, P3, False, False)

                                Wd1 += (0.5 * S1.Return_Weight(P3) * (MidL - x1)) / MidL
                                Wd2 += (0.5 * S1.Return_Weight(P3) * x1) / MidL

                            End If
                        End If

                    End If
                End If


            Next

            ' Half of this strut's own weight goes to each end.
            Dim w1 As Double = Return_Weight(P3) / 2
            Wd1 += w1
            Wd2 += w1

            Return New List(Of Double)({Wd1, Wd2})
        End Function

        ''' <summary>
        ''' True only when stage MyN has a FEM result entry with coordinates. The two FEM methods
        ''' below index FemRes(MyN).x without repeating these checks.
        ''' </summary>
        Public Function Has3FEMresults(ByRef MyN As Integer) As Boolean
            If MySupport Is Nothing Then Return False
            If MySupport.FEMres Is Nothing Then Return False
            Dim UB = MySupport.FEMres.GetUpperBound(0)
            If UB < 0 Then Return False
            If UB < MyN Then Return False
            If MySupport.FEMres(MyN).x Is Nothing Then Return False
            Return True

        End Function

        ''' <summary>
        ''' Calculator3D.SetUnbracedLengthsForStrut3D fills Lseq and LseqY. Each FEM point's
        ''' straight-line distance from the first point selects the interval it falls in, and that
        ''' interval's length becomes Lx or Ly.
        ''' </summary>
        Public Function SetBeamChecksFor3DFEM(ByRef P3 As Project3D_Deep, ByRef indx As Integer, ByRef MyN As Integer) As List(Of Beam_Check)
            Dim BM As New List(Of Beam_Check)

            Dim Lseq As New List(Of Double)
            Dim LseqY As New List(Of Double)

            Dim jlo As supportElement_FEMresults

            Call Calculator3D.SetUnbracedLengthsForStrut3D(Me, P3, indx, MyN, Lseq, LseqY)

            jlo = MySupport.FEMres(MyN)

            Dim i, i1, j1 As Integer
            Dim L1 As Double

            For i = 0 To jlo.x.GetUpperBound(0)
                L1 = Math.Sqrt((jlo.x(i) - jlo.x(0)) ^ 2 + (jlo.y(i) - jlo.y(0)) ^ 2 + (jlo.z(i) - jlo.z(0)) ^ 2)
                i1 = LengthSequenceFindIndex(Lseq, L1)

                j1 = LengthSequenceFindIndex(LseqY, L1)

                Dim nL As New Beam_Check
                nL.Kx = 1
                nL.Ky = 1
                nL.Lx = GetNetLengthSequence(Lseq, i1)
                nL.Ly = GetNetLengthSequence(LseqY, j1)
                ' A LseqY with fewer than two entries yields 0, so the Lx value is reused.
                If nL.Ly = 0 Then nL.Ly = nL.Lx
                nL.Ltotal = Math.Max(nL.Lx, nL.Ly)
                nL.Lb = nL.Ly
                nL.Cb = 1
                nL.CmX = 1
                nL.CmY = 1
                nL.IncludeWeight = False
                BM.Add(nL)
            Next

            ' For GENERALTYPE 4, Lx, Ly and Lb are doubled for every point.
            If Me.GENERALTYPE = 4 Then
                For idx As Integer = 0 To BM.Count - 1
                    Dim nn As Beam_Check = BM(idx)
                    nn.Lx *= 2
                    nn.Ly *= 2
                    nn.Lb *= 2
                    BM(idx) = nn
                Next
            End If

            Return BM
        End Function

        ''' <summary>
        ''' Builds one load per FEM result point, in the same order as SetBeamChecksFor3DFEM, taking
        ''' the bending moments, shears and axial force at that point.
        ''' </summary>
        Public Function SetBeamLoadsFor3DFEM(ByRef P3 As Project3D_Deep, ByRef Indx As Integer, ByRef MyN As Integer) As List(Of BeamLoad)
            Dim jlo As supportElement_FEMresults
            jlo = MySupport.FEMres(MyN)

            Dim BL As New List(Of BeamLoad)

            Dim i As Integer
            Dim jload As New BeamLoad

            For i = 0 To jlo.x.GetUpperBound(0)
                jload = Nothing
                jload.Mx = jlo.Mb(i)
                jload.Myy = jlo.MbY(i)
                jload.Vx = jlo.Qb(i)
                jload.Vy = jlo.QbY(i)
                jload.P = jlo.Nb(i)
                BL.Add(jload)
            Next

            Return BL
        End Function

        ''' <summary>
        ''' Returns the last index when L1 is beyond the last entry; otherwise returns the highest i
        ''' below it with L1 ≥ L(i), or 0 when L1 is below L(0). For example, with {0,2,5,9}, L1 = 3
        ''' gives 1, 9 gives 2 and 10 gives 3. The list needs at least one entry.
        ''' </summary>
        Public Function LengthSequenceFindIndex(ByRef L As List(Of Double), ByRef L1 As Double) As Integer
            Dim jmax = L.Count - 1

            If L1 > L(jmax) Then Return jmax

            Dim i As Integer


            For i = jmax - 1 To 0 Step -1
                If L1 >= L(i) Then
                    Return i
                End If
            Next
            Return 0

        End Function


        ''' <summary>
        ''' Returns the length of interval i1, clamped to the first and last intervals; for example,
        ''' {0,2,5,9} gives 3 for index 1 and 4 for index 3.
        ''' </summary>
        Public Function GetNetLengthSequence(ByRef L As List(Of Double), ByRef i1 As Integer) As Double
            Dim jmax = L.Count - 1
            If jmax <= 0 Then Return 0
            If i1 <= 0 Then Return (L(1) - L(0))
            If i1 >= jmax Then Return L(jmax) - L(jmax - 1)
            Return L(i1 + 1) - L(i1)
        End Function

        ''' <summary>
        ''' Resizes S to 5 columns with one row per stage, plus two header rows when OptHeaderB is
        ''' set, and shifts the data rows down by that offset. Numbers are rounded and stored as
        ''' strings.
        ''' </summary>
        Public Sub GenerateSummaryTable(ByRef S(,) As String, ByRef OptHeaderB As Boolean, ByRef MyI As ProjectInformation)
            Dim jmax As Integer = Me.IsActive.GetUpperBound(0)
            Dim i As Integer
            Dim MyOffset As Integer
            If OptHeaderB Then MyOffset = 2

            ReDim S(4, jmax + MyOffset)

            If OptHeaderB Then
                'incolonna 0 scrivo i due titoli separati

                i = 0
                S(0, i) = "Stage"
                S(1, i) = "Length"
                S(2, i) = "Axial force"
                S(3, i) = "Moment"
                S(4, i) = "RAT"

                i = 1
                S(0, i) = "Number"
                S(1, i) = "(" & MyI.UnitL & ")"
                S(2, i) = "(" & MyI.UnitF & ")"
                S(3, i) = "(" & MyI.UnitM & ")"
                S(4, i) = "-"

            End If

            For i = 0 To jmax
                Dim j As Integer = i + MyOffset

                S(0, j) = "Stage " & i


                If Me.IsActive(i) Then


                    ' The same single Lfree value is printed for every active stage.
                    S(1, j) = Math.Round(MySupport.Lfree, 3)
                    S(2, j) = Math.Round(MySupport.Fx(i), MyI.RoundF)


                    ' NC is written when no moment array exists.
                    If MySupport.M IsNot Nothing Then
                        S(3, j) = Math.Round(MySupport.M(i), MyI.RoundM)
                    Else
                        S(3, j) = "NC"
                    End If


                    S(4, j) = Math.Round(MySupport.StressCheck(i), 3)

                Else
                    Dim J1 As Integer
                    ' Inactive stages show "-" in columns 1 to 4; column 0 keeps the stage label.
                    For J1 = 1 To S.GetUpperBound(0)
                        S(J1, j) = "-"
                    Next
                End If

            Next

        End Sub


    End Class
End Module

' Stores per-stage load and result arrays for wale beams and works out the beam actions for each
' stage. AddStage, DeleteStage and InsertStage keep every per-stage array aligned when a stage is
' added, removed or duplicated. SolveWaleBeams drives the solve. It resizes each waler's arrays,
' builds a load factor for each stage and copies each waler's active flag from its support. It
' then runs SolveWaleBeam and CalculateWalebeamLoads on the active walers, followed by
' CalculateCapacity and SetEnvelopeStages. CalculateWalebeamLoads turns a support reaction into a
' line or point load, splits it into two directions and gets moments and shears from
' SolveUniformLoads or SolvePointLoads.
Imports DeepEx2.MOD_SoilCodes
Imports DeepEx2.SectionTriangulation

Partial Module MOD_WaleBeams
    Partial Public Class WaleBeam
        ''' <summary>
        ''' Unbraced length of braces in Y-system
        ''' </summary>
        ''' <remarks></remarks>
        Public LunbracedY As Double
        ''' <summary>
        ''' Total supported length
        ''' </summary>
        ''' <remarks></remarks>
        Public Ltotal As Double
        ''' <summary>
        ''' Horizontal spacing (via support)
        ''' </summary>
        ''' <remarks></remarks>
        Public Lx As Double
        ''' <summary>
        ''' Number of parallel beams used as bracing
        ''' </summary>
        ''' <remarks></remarks>
        Public nBeams As Integer
        ''' <summary>
        '''     0=simple span
        '''     1=2 spans
        '''     2=3 spans
        '''     3=4 spans
        '''     4=5 spans
        '''     5=cantilever left
        '''     6=cantilever right
        '''     7=double cantilevers
        '''     8=3 span with 2 cantilevers
        ''' </summary>
        ''' <remarks></remarks>
        Public BaseType As Integer
        ''' <summary>
        ''' 0=No Point Loads (Distributed Loads)
        ''' 1=Point Loads due to abutment
        ''' </summary>
        ''' <remarks></remarks>
        Public IsPointLoad As Boolean
        ''' <summary>
        ''' Pointer on DS.Walebeam()
        ''' </summary>
        ''' <remarks></remarks>
        Public Index As Integer
        ''' <summary>
        ''' 0=Designer Section
        ''' otherwise (>0)= Pointer on DS.WalerSection()
        ''' </summary>
        ''' <remarks></remarks>
        Public WalerSectionType As Integer
        ''' <summary>
        ''' Per-stage active flag. Its upper bound is taken as the last stage index by AddStage,
        ''' DeleteStage and InsertStage, so its length sets this waler's stage count. SolveWaleBeams
        ''' overwrites it from the support's flag for each stage.
        ''' </summary>
        Public IsActive() As Boolean
        ''' <summary>
        ''' Index with respect to DS.Staging(Index)
        ''' </summary>
        ''' <remarks></remarks>
        Public Wallindex As Integer
        ''' <summary>
        ''' Index with respect to DS.Supports(Index)
        ''' </summary>
        ''' <remarks></remarks>
        Public Supportindex As Integer
        ''' <summary>
        ''' Angle Waleer with respect to y-axis (vertical axis) in degrees
        ''' left -, right +
        ''' </summary>
        ''' <remarks></remarks>
        Public Angle As Double
        ''' <summary>
        ''' Moment in lengthwise bracing {Compression(-), Tension(+)}
        ''' </summary>
        ''' <remarks></remarks>
        Public Mxx() As Double
        ''' <summary>
        ''' Moment in Transverse bracing {Compression(-), Tension(+)}
        ''' </summary>
        ''' <remarks></remarks>
        Public Myy() As Double
        ''' <summary>
        ''' Bracing Load: positive for Compression and Negative for Tension
        ''' This not include the inco-planar bracings at the level of the Walebeam
        ''' </summary>
        ''' <remarks></remarks>
        Public P() As Double
        ''' <summary>
        ''' Lengthwise Shear Loads
        ''' </summary>
        ''' <remarks></remarks>
        Public Vxx() As Double
        ''' <summary>
        ''' Transverse Shear Loads
        ''' </summary>
        ''' <remarks></remarks>
        Public Vyy() As Double
        '
        Public MxDL() As Double
        ''' <summary>
        ''' Dead-load moments for each stage, from a simple-span wL²/8 over LunbracedY split by the
        ''' waler angle (sine part to MxDL, cosine part here) and multiplied by nBeams.
        ''' </summary>
        Public MyDL() As Double
        ''' <summary>
        ''' Support moments from the beam formulas, stored with a negative sign because
        ''' SolveUniformLoads negates Msup before returning it. They are not combined into Mxx or
        ''' Myy.
        ''' </summary>
        Public MxLLsup() As Double
        Public MyLLsup() As Double
        ''' <summary>
        ''' Span moments from the beam formulas for the current BaseType, before any factor. These
        ''' are the live-load parts that Mxx and Myy combine with the dead-load moments.
        ''' </summary>
        Public MxLLspan() As Double
        Public MyLLspan() As Double
        '
        Public PDL() As Double
        ''' <summary>
        ''' Axial load from SetAxialLoad for each stage. P takes this value unfactored.
        ''' </summary>
        Public PLL() As Double
        '
        Public MxULT() As Double
        Public MxALL() As Double
        '
        Public MyULT() As Double
        Public MyALL() As Double
        '
        Public PULT() As Double
        Public PALL() As Double
        Public StressCheck() As Double      ' Interaction
        Public StressCheckM() As Double     ' Flexure
        Public StressCheckV() As Double     ' Shear
        '
        Public Sub AddStage(ByVal OptionIncludeResults As Boolean)
            Dim nFINALs As Integer
            Dim nFINAL As Integer
            '
            nFINALs = IsActive.GetUpperBound(0)
            nFINAL = nFINALs + 1
            '
            Call ResetInputStages(nFINAL)
            '
            If OptionIncludeResults Then
                ' Result arrays are reset only when the flag is True, so callers should pass the
                ' same flag to DeleteStage and InsertStage to keep result arrays the same length
                ' as IsActive.
                Call ResetResults(nFINAL, True)
            End If

            Call copystage(nFINALs, nFINAL, OptionIncludeResults)
        End Sub
        ''' <summary>
        ''' List form: applies AddStage to every waler in WE. The instance it is called on does no
        ''' work of its own, and an empty list returns at once.
        ''' </summary>
        Public Sub AddStage(ByVal OptionIncludeResults As Boolean, ByRef WE As List(Of WaleBeam))
            Dim k As Integer
            '
            If WE.Count = 0 Then Exit Sub
            For k = 0 To WE.Count - 1
                WE(k).AddStage(OptionIncludeResults)
            Next k
            Return
        End Sub
        ''' <summary>
        ''' Removes stage n by moving every later entry down one slot, then trimming IsActive and P
        ''' by one. With IsActive bounded at 4 and n=1, entries 2..4 move to 1..3 and the new upper
        ''' bound is 3. When n is the last index the loop does not run and only the trim removes it.
        ''' n is ByRef but is not changed.
        ''' </summary>
        Public Sub DeleteStage(ByRef n As Integer, ByVal optionDeleteResults As Boolean)
            Dim i As Integer
            Dim k1 As Integer
            Dim nFINALs As Integer
            '
            nFINALs = IsActive.GetUpperBound(0)
            ' With only one stage (upper bound 0) nothing is removed, so a waler always keeps at
            ' least one stage.
            If nFINALs = 0 Then Exit Sub
            For i = n To nFINALs - 1
                IsActive(i) = IsActive(i + 1)
                P(i) = P(i + 1)
            Next i
            ReDim Preserve IsActive(nFINALs - 1)
            ReDim Preserve P(nFINALs - 1)
            '
            If optionDeleteResults Then
                ' Result arrays are shifted by the same rule, then ResetResults is called with the
                ' new last index. Any exception is caught and ignored, so the call returns
                ' normally even when result arrays are shorter than IsActive.
                Try

                    For i = n To nFINALs - 1
                        k1 = i + 1
                        Mxx(i) = Mxx(k1)
                        Myy(i) = Myy(k1)
                        MxDL(i) = MxDL(k1)
                        MyDL(i) = MyDL(k1)
                        MxLLspan(i) = MxLLspan(k1)
                        MyLLspan(i) = MyLLspan(k1)
                        MxLLsup(i) = MxLLsup(k1)
                        MyLLsup(i) = MyLLsup(k1)
                        PDL(i) = PDL(k1)
                        PLL(i) = PLL(k1)
                        MxULT(i) = MxULT(k1)
                        MxALL(i) = MxALL(k1)
                        MyULT(i) = MyULT(k1)
                        MyALL(i) = MyALL(k1)
                        PULT(i) = PULT(k1)
                        PALL(i) = PALL(k1)
                        StressCheck(i) = StressCheck(k1)
                        StressCheckM(i) = StressCheckM(k1)
                        StressCheckV(i) = StressCheckV(k1)
                        Vxx(i) = Vxx(k1)
                        Vyy(i) = Vyy(k1)
                    Next i
                    Call ResetResults(nFINALs - 1)
                Catch ex As Exception
                End Try
            End If
        End Sub
        ''' <summary>
        ''' List form: deletes stage n from every waler in WE so all walers keep matching stage
        ''' indices. An empty list returns at once.
        ''' </summary>
        Public Sub DeleteStage(ByRef n As Integer, ByVal optionDeleteResults As Boolean, ByRef WE As List(Of WaleBeam))
            Dim k As Integer
            '
            If WE.Count = 0 Then Exit Sub
            For k = 0 To WE.Count - 1
                WE(k).DeleteStage(n, optionDeleteResults)
            Next k
            Return
        End Sub

        ''' <summary>
        ''' Duplicates stage n. AddStage appends a slot, then entries n..old last move up one, so
        ''' stage n is held at both n and n+1. With stages 0..3 and n=1 the result is 0, 1, 1, 2, 3.
        ''' Whatever AddStage put in the new last slot is overwritten by the shift.
        ''' </summary>
        Public Sub InsertStage(ByRef n As Integer, ByVal optionInsertResults As Boolean)
            Dim i As Integer
            Dim k1 As Integer
            Dim nFINALs As Integer

            Call AddStage(optionInsertResults)
            ' Read after AddStage, so this is the new upper bound. The shift depends on AddStage
            ' having left IsActive one element longer.
            nFINALs = IsActive.GetUpperBound(0)
            ' The loop runs downward so each entry is read before the slot above it is
            ' overwritten. An upward loop would copy stage n into every later slot.
            For i = nFINALs To n + 1 Step -1
                IsActive(i) = IsActive(i - 1)
                P(i) = P(i - 1)
            Next i
            If optionInsertResults Then
                ' Result arrays are shifted in the same downward order only when the flag is set.
                ' Exceptions are caught and ignored.
                Try

                    For i = nFINALs To n + 1 Step -1
                        k1 = i - 1
                        Mxx(i) = Mxx(k1)
                        Myy(i) = Myy(k1)
                        MxDL(i) = MxDL(k1)
                        MyDL(i) = MyDL(k1)
                        MxLLspan(i) = MxLLspan(k1)
                        MyLLspan(i) = MyLLspan(k1)
                        MxLLsup(i) = MxLLsup(k1)
                        MyLLsup(i) = MyLLsup(k1)
                        PDL(i) = PDL(k1)
                        PLL(i) = PLL(k1)
                        MxULT(i) = MxULT(k1)
                        MxALL(i) = MxALL(k1)
                        MyULT(i) = MyULT(k1)
                        MyALL(i) = MyALL(k1)
                        PULT(i) = PULT(k1)
                        PALL(i) = PALL(k1)
                        StressCheck(i) = StressCheck(k1)
                        StressCheckM(i) = StressCheckM(k1)
                        StressCheckV(i) = StressCheckV(k1)
                        Vxx(i) = Vxx(k1)
                        Vyy(i) = Vyy(k1)
                    Next i
                Catch ex As Exception
                End Try
            End If
        End Sub
        ''' <summary>
        ''' List form: inserts the duplicate stage into every waler in WE. An empty list returns at
        ''' once.
        ''' </summary>
        Public Sub InsertStage(ByRef n As Integer, ByVal optionInsertResults As Boolean, ByRef WE As List(Of WaleBeam))
            Dim k As Integer
            '
            If WE.Count = 0 Then Exit Sub
            For k = 0 To WE.Count - 1
                WE(k).InsertStage(n, optionInsertResults)
            Next k
            '
            Return
        End Sub
        ''' <summary>
        ''' Drives the whole solve for the list WB. The instance it runs on is not used directly.
        ''' nSTAGEs from DS is used as the last stage index, so per-stage arrays span 0..nSTAGEs
        ''' inclusive. Each waler's arrays are reset before any stage is solved, because later steps
        ''' write to them by stage index.
        ''' </summary>
        Public Sub SolveWaleBeams(ByRef WB As List(Of WaleBeam),
                                  ByRef DS As DesignSection,
                                  ByRef WLS As List(Of WaleSection),
                                  ByRef SoilCodeIndex1 As Integer,
                                  ByRef nDES As Integer,
                                  ByRef MyS As Steel_Code,
                                  ByRef MyC As ConcreteCode,
                                  ByRef MyScratch As ScratchWriter,
                                  ByRef P3 As Project3D_Deep)
            Dim k As Integer
            Dim i As Integer
            Dim nWB As Integer
            Dim nSTAGEs As Integer
            Dim tempUserCode As General_SoilCode = New General_SoilCode
            Dim F_LP() As Double
            Dim OptionNoSolve() As Boolean
            '
            nWB = WB.Count - 1
            nSTAGEs = DS.GetNumberOfStages
            ReDim F_LP(nSTAGEs)
            ReDim OptionNoSolve(nSTAGEs)
            For k = 0 To nWB
                Call WB(k).ResetResults(nSTAGEs, True)
                Call WB(k).ResetInputStages(nSTAGEs)
            Next k
            '
            'Solve Pressure Loadings
            '
            Try
                For i = 0 To nSTAGEs
                    ' tempUserCode is one object refilled for each stage. SolveWaleBeam later
                    ' reads its S(0).F_LP as the dead-load factor for that stage.
                    Call DS.Return_TempUserCode(i, SoilCodeIndex1, tempUserCode)
                    If Not MyScratch Is Nothing Then
                        MyScratch.WriteSoilCodeCaseTable(tempUserCode, 0)
                    End If
                    '
                    F_LP(i) = 1
                    OptionNoSolve(i) = False
                    If DS.Staging(0).S(i).UseWallFS = True Then
                        OptionNoSolve(i) = True
                        F_LP(i) = DS.Staging(0).S(i).FS_STR_Wall
                    End If
                    If tempUserCode.S(0).UseWallFS = True Then
                        OptionNoSolve(i) = True
                        F_LP(i) = tempUserCode.S(0).F_Wall
                    End If
                    '
                    For k = 0 To nWB
                        ' Activation comes only from the support at Supportindex for this stage.
                        ' Inactive walers are skipped here, and CalculateWalebeamLoads also exits
                        ' early for them, so their arrays keep their reset values.
                        WB(k).IsActive(i) = DS.Supports(WB(k).Supportindex).IsActive(i)
                        If WB(k).IsActive(i) Then
                            ' Each waler and stage has its own Try, so a failure skips only that
                            ' waler for that stage and the rest are still solved.
                            Try
                                Call WB(k).SolveWaleBeam(i, DS, WLS, tempUserCode, MyScratch, P3)
                            Catch ex As Exception
                            End Try
                        End If
                    Next k
                Next i
            Catch ex As Exception

            End Try
            '
            'Check Stess Ratio
            '
            Try

                For k = 0 To nWB
                    Try
                        ' CalculateCapacity receives the waler's list index k and the whole
                        ' per-stage F_LP array built above. Exceptions for one waler are ignored
                        ' and the loop moves on.
                        Call WB(k).CalculateCapacity(nDES, k, MyS, MyC, P3.Concrete, P3.Steel, P3.RebarSteel, DS.ProjectInfo, DS, F_LP, WLS, P3)
                    Catch ex As Exception
                    End Try
                Next k
            Catch ex As Exception

            End Try
            '
            Call WB(0).SetEnvelopeStages(WB)
        End Sub
        ''' <summary>
        ''' Calls CalculateWalebeamLoads with a factor of 1 in the FS_LL position and the soil
        ''' code's S(0).F_LP in the FS_DL position. This F_LP is a different value from the F_LP
        ''' array that SolveWaleBeams passes to CalculateCapacity.
        ''' </summary>
        Public Sub SolveWaleBeam(ByRef MyN As Integer,
                                 ByRef DS As DesignSection,
                                 ByRef WLS As List(Of WaleSection),
                                 ByRef tempUserCode As General_SoilCode,
                                 ByRef MyScratch As ScratchWriter,
                                 ByRef P3 As Project3D_Deep)
            Dim nSTAGES As Integer
            Dim F_LP As Double
            Dim F_LA As Double
            '
            nSTAGES = DS.GetNumberOfStages
            F_LP = tempUserCode.S(0).F_LP
            F_LA = 1
            '
            Call Me.CalculateWalebeamLoads(MyN, DS, WLS, F_LA, F_LP, MyScratch, P3)
        End Sub
        ''' <summary>
        ''' For stage MyN, converts the support reaction to a load per unit length and resolves it
        ''' into the two waler directions. It then gets span moments, support moments and shears for
        ''' each direction, adds a dead-load part and stores the factored Mxx, Myy, Vxx and Vyy.
        ''' </summary>
        Public Sub CalculateWalebeamLoads(ByRef MyN As Integer,
                                          ByRef DS As DesignSection,
                                          ByRef WLS As List(Of WaleSection),
                                          ByRef FS_LL As Double,
                                          ByRef FS_DL As Double,
                                          ByRef MyScratch As ScratchWriter,
                                          ByRef P3 As Project3D_Deep)


            Dim MySupportSpacing As Double
            Dim w As Double
            Dim WalerLoad As Double
            Dim Lspan As Double
            Dim uLx As Double
            Dim AngleBack As Double
            Dim MdlMIDDLE As Double
            Dim V As Double
            Dim MdlMIDDLEy As Double
            Dim Vy As Double
            Dim wDL As Double
            Dim wx As Double
            Dim wy As Double
            Dim V_NO_LL As Double
            Dim V_NO_DL As Double
            Dim Px As Double
            Dim Py As Double
            Dim c As Double
            Dim s As Double
            Dim nBWs As Integer
            Dim msg As String

            With Me
                If Not .IsActive(MyN) Then Exit Sub
                ' The reaction is divided by this spacing in Double arithmetic, so a zero spacing
                ' gives an infinite or NaN load rather than an exception.
                MySupportSpacing = DS.Supports(.Supportindex).S
                With DS.Staging(.Wallindex)
                    Lspan = .MyWall.S
                End With
                ' With one wall the support's Fx is used. With UseRightWall, FxST is used when
                ' this waler's wall is the support's own WallIndex, and FxEND otherwise. Math.Abs
                ' makes the load magnitude positive whatever the reaction sign.
                If Not DS.UseRightWall Then
                    WalerLoad = Math.Abs(DS.Supports(.Supportindex).Fx(MyN) / MySupportSpacing)
                Else
                    If .Wallindex = DS.Supports(.Supportindex).WallIndex Then
                        WalerLoad = Math.Abs(DS.Supports(.Supportindex).FxST(MyN) / MySupportSpacing)
                    Else
                        WalerLoad = Math.Abs(DS.Supports(.Supportindex).FxEND(MyN) / MySupportSpacing)
                    End If
                End If

                ' Angle between support and waler in radians. Support 30° and waler 0° give 0.5236
                ' rad, and w=10 then splits into wx≈8.66 and wy=5.0. The Math.Abs calls below keep
                ' both parts non-negative for either sign of the difference.
                AngleBack = (DS.Supports(.Supportindex).Angle - .Angle) * Math.PI / 180

                Dim tempMdlMIDDLE As Double
                Dim tempMLLSspan As Double
                Dim tempMLLSsup As Double
                Dim tempMLLSspany As Double
                Dim tempMLLSsupy As Double
                ' Defaults to one beam. A count above 1 is used only for a designer section
                ' (WalerSectionType 0) whose WLS entry has Type 1, a BM.Type other than 3 and
                ' UseMultipleBeams set. The count multiplies the dead-load moments only, not the
                ' shears or the live-load parts.
                nBWs = 1
                If .WalerSectionType = 0 Then
                    If WLS(.Index).Type = 1 Then
                        If Not WLS(.Index).BM.Type = 3 Then
                            If WLS(.Index).UseMultipleBeams Then
                                nBWs = WLS(.Index).nBeams
                            End If
                        End If
                    End If
                End If
                .nBeams = nBWs
                If Not MyScratch Is Nothing Then
                    msg = "            Number of walers used: " & CStr(.nBeams)
                    Call MyScratch.WriteMSG(msg)
                End If
                If Not MyScratch Is Nothing Then
                    msg = "            Waler's Angle: A= " & CStr(.Angle)
                    Call MyScratch.WriteMSG(msg)
                End If
                If Not MyScratch Is Nothing Then
                    msg = "            Support Angle: B= " & CStr(DS.Supports(.Supportindex).Angle)
                    Call MyScratch.WriteMSG(msg)
                End If
                ' Point-load mode treats the load over the wall's S as one reaction R = line load
                ' × S, with that S as the span. Distributed mode keeps the line load and uses the
                ' support spacing as the span.
                If .IsPointLoad Then
                    uLx = Lspan
                    w = WalerLoad * Lspan
                    If Not MyScratch Is Nothing Then
                        msg = "            Point Load Magnitude: R= " & CStr(w)
                        Call MyScratch.WriteMSG(msg)
                    End If
                    Px = (w * Math.Abs(Math.Cos(AngleBack)))
                    Py = (w * Math.Abs(Math.Sin(AngleBack)))
                    If Not MyScratch Is Nothing Then
                        msg = "            Horizontal Point Load Magnitude: Rx= R * cos(B-A)= " & CStr(Px)
                        Call MyScratch.WriteMSG(msg)
                    End If
                    If Not MyScratch Is Nothing Then
                        msg = "            Horizontal Point Load Magnitude: Ry= R * sin(B-A)= " & CStr(Py)
                        Call MyScratch.WriteMSG(msg)
                    End If
                Else
                    uLx = MySupportSpacing
                    w = WalerLoad
                    c = Math.Abs(Math.Cos(AngleBack))
                    s = Math.Abs(Math.Sin(AngleBack))
                    wx = w * c
                    wy = w * s
                    If Not MyScratch Is Nothing Then
                        msg = "            Uniform Load Magnitude: w= " & CStr(w)
                        Call MyScratch.WriteMSG(msg)
                    End If
                    If Not MyScratch Is Nothing Then
                        msg = "            Horizontal Uniform Load Magnitude: Wx= w * cos(B-A)= " & CStr(wx)
                        Call MyScratch.WriteMSG(msg)
                    End If
                    If Not MyScratch Is Nothing Then
                        msg = "            Horizontal Uniform Load Magnitude: Wy= w * sin(B-A)= " & CStr(wy)
                        Call MyScratch.WriteMSG(msg)
                    End If
                End If
                If Not MyScratch Is Nothing Then
                    msg = "            Safety Factors for Live and Dead Loads: FS_LL= " & CStr(FS_LL) & " , FS_DL= " & CStr(FS_DL)
                    Call MyScratch.WriteMSG(msg)
                End If

                ' Lx records the span used for the x-direction analysis: the wall's S in
                ' point-load mode, the support spacing otherwise.
                .Lx = uLx
                If Not MyScratch Is Nothing Then
                    msg = "            Horizontal Spacing: Lx= " & CStr(uLx)
                    Call MyScratch.WriteMSG(msg)
                End If
                'Live Loads
                If .IsPointLoad Then
                    ' The x-direction solve uses the waler's BaseType. Its span moment, support
                    ' moment and shear land in tempMdlMIDDLE, tempMLLSsup and V.
                    Call SolvePointLoads(Px, uLx, .BaseType, tempMdlMIDDLE, tempMLLSsup, V, MyScratch)
                Else
                    Call SolveUniformLoads(wx, uLx, .BaseType, tempMdlMIDDLE, tempMLLSsup, V, MyScratch)
                End If
                '
                LunbracedY = SetMyUnbracedLy(DS)
                .LunbracedY = LunbracedY
                Ltotal = Math.Max(LunbracedY, uLx)
                wDL = SetDeadLoad(DS.ProjectInfo, WLS, P3)
                If Not MyScratch Is Nothing Then
                    msg = "            Dead Load: wDL= " & CStr(wDL)
                    Call MyScratch.WriteMSG(msg)
                End If

                If Not MyScratch Is Nothing Then
                    msg = "            Vertical Spacing: Ly= " & CStr(LunbracedY)
                    Call MyScratch.WriteMSG(msg)
                End If
                'Live Loads
                If .IsPointLoad Then
                    ' The y direction uses the same BaseType over LunbracedY with the Py or wy
                    ' component, giving span moment, support moment and shear Vy.
                    Call SolvePointLoads(Py, LunbracedY, .BaseType, tempMLLSspany, tempMLLSsupy, Vy, MyScratch)
                Else
                    Call SolveUniformLoads(wy, LunbracedY, .BaseType, tempMLLSspany, tempMLLSsupy, Vy, MyScratch)
                End If

                ' Dead load acts as a simple span over LunbracedY, split by the waler angle. With
                ' wDL=0.5, Angle=0, Ly=4 and 2 beams, MxDL is 0 and MyDL is 0.5·1·16/8·2 = 2.0.
                ' The shears are V_NO_LL=0 and V_NO_DL=0.5·4/2=1.0, with no beam multiplier.
                MdlMIDDLE = wDL * Math.Sin(.Angle * Math.PI / 180) * (LunbracedY ^ 2) / 8# * nBWs
                MdlMIDDLEy = wDL * Math.Cos(.Angle * Math.PI / 180) * (LunbracedY ^ 2) / 8# * nBWs
                V_NO_LL = wDL * Math.Sin(.Angle * Math.PI / 180) * LunbracedY / 2#
                V_NO_DL = wDL * Math.Cos(.Angle * Math.PI / 180) * LunbracedY / 2#
                .MxDL(MyN) = MdlMIDDLE
                .MyDL(MyN) = MdlMIDDLEy
                '
                .MxLLspan(MyN) = tempMdlMIDDLE
                .MyLLspan(MyN) = tempMLLSspany
                .MxLLsup(MyN) = tempMLLSsup
                .MyLLsup(MyN) = tempMLLSsupy
                .PLL(MyN) = SetAxialLoad(DS, MyN)

                ' Factored moments combine the live-load span part times FS_LL with the dead part
                ' times FS_DL. From SolveWaleBeam FS_LL is 1, so MxLLspan 20, MxDL 2 and FS_DL 1.2
                ' give Mxx = 20 + 2.4 = 22.4.
                .Mxx(MyN) = .MxLLspan(MyN) * FS_LL + .MxDL(MyN) * FS_DL
                .Myy(MyN) = .MyLLspan(MyN) * FS_LL + .MyDL(MyN) * FS_DL
                ' P is the axial load without any factor.
                .P(MyN) = .PLL(MyN)
                '
                .Vxx(MyN) = V * FS_LL + V_NO_LL * FS_DL
                .Vyy(MyN) = Vy * FS_LL + V_NO_DL * FS_DL
            End With
        End Sub
        ''' <summary>
        ''' Gives span moment, support moment and end shear for a line load w over span L, with
        ''' coefficients chosen by Type1, the BaseType code. Msup is negated before return. A Type1
        ''' outside 0..8 matches no case: Mspan and V keep the values passed in, and Msup is only
        ''' negated.
        ''' </summary>
        Public Sub SolveUniformLoads(ByVal w As Double,
                                     ByVal L As Double,
                                     ByVal Type1 As Integer,
                                     ByRef Mspan As Double,
                                     ByRef Msup As Double,
                                     ByRef V As Double,
                                     ByRef MyScratch As ScratchWriter)
            Dim msg As String
            '
            Select Case Type1
                ' For w=10 and L=6: Mspan = 360/8 = 45, Msup = 0 and V = 30.
                Case 0  'uniformly loaded single span
                    Mspan = w * L * L / 8
                    Msup = 0

                    V = w * L / 2
                    If Not MyScratch Is Nothing Then
                        msg = "            Mspan = w * L * L / 8 = " & CStr(Mspan)
                        Call MyScratch.WriteMSG(msg)
                    End If
                    If Not MyScratch Is Nothing Then
                        ' Each log prints Msup·-1 because the final negation runs after the
                        ' Select, so the logged value has the same sign as the returned one.
                        msg = "            Msup= " & CStr(Msup * -1)
                        Call MyScratch.WriteMSG(msg)
                    End If
                    If Not MyScratch Is Nothing Then
                        msg = "            V= w * L / 2 = " & CStr(V)
                        Call MyScratch.WriteMSG(msg)
                    End If

                ' For w=10 and L=6: Mspan = 0.07·360 = 25.2, Msup = 45 (returned as -45) and V =
                ' 37.5.
                Case 1  'two equal span, w/ moment redistribution
                    Mspan = 0.07 * w * L * L
                    Msup = 0.125 * w * L * L

                    V = 5 * w * L / 8
                    If Not MyScratch Is Nothing Then
                        msg = "            Mspan = 0.07 * w * L * L   = " & CStr(Mspan)
                        Call MyScratch.WriteMSG(msg)
                    End If
                    If Not MyScratch Is Nothing Then
                        msg = "            Msup = 0.125 * w * L * L = " & CStr(Msup * -1)
                        Call MyScratch.WriteMSG(msg)
                    End If
                    If Not MyScratch Is Nothing Then
                        msg = "            V = 5 * w * L / 8 = " & CStr(V)
                        Call MyScratch.WriteMSG(msg)
                    End If

                Case 2  'three equal span, w/o moment redistribution
                    Mspan = 0.08 * w * L * L
                    Msup = 0.1 * w * L * L

                    V = 6 * w * L / 10
                    If Not MyScratch Is Nothing Then
                        msg = "            Mspan = 0.08 * w * L * L  = " & CStr(Mspan)
                        Call MyScratch.WriteMSG(msg)
                    End If
                    If Not MyScratch Is Nothing Then
                        msg = "            Msup = 0.1 * w * L * L = " & CStr(Msup * -1)
                        Call MyScratch.WriteMSG(msg)
                    End If
                    If Not MyScratch Is Nothing Then
                        msg = "            V = 6 * w * L / 10 = " & CStr(V)
                        Call MyScratch.WriteMSG(msg)
                    End If

                ' For w=10 and L=6: V = 17·60/28 ≈ 36.43 and Msup = 0.107·360 = 38.52 before
                ' negation.
                Case 3  'more than three equal span, w/ moment redistribution
                    Mspan = 0.077 * w * L * L
                    Msup = 0.107 * w * L * L

                    V = 17 * w * L / 28
                    If Not MyScratch Is Nothing Then
                        msg = "            Mspan = 0.077 * w * L * L  = " & CStr(Mspan)
                        Call MyScratch.WriteMSG(msg)
                    End If
                    If Not MyScratch Is Nothing Then
                        msg = "            Msup = 0.107 * w * L * L = " & CStr(Msup * -1)
                        Call MyScratch.WriteMSG(msg)
                    End If
                    If Not MyScratch Is Nothing Then
                        msg = "            V = 17 * w * L / 28 = " & CStr(V)
                        Call MyScratch.WriteMSG(msg)
                    End If

                Case 4  'more than three equal span, w/o moment redistribution
                    Mspan = 0.078 * w * L * L
                    Msup = 0.105 * w * L * L

                    V = 23 * w * L / 38
                    If Not MyScratch Is Nothing Then
                        msg = "            Mspan = 0.078 * w * L * L  = " & CStr(Mspan)
                        Call MyScratch.WriteMSG(msg)
                    End If
                    If Not MyScratch Is Nothing Then
                        msg = "            Msup = 0.105 * w * L * L = " & CStr(Msup * -1)
                        Call MyScratch.WriteMSG(msg)
                    End If
                    If Not MyScratch Is Nothing Then
                        msg = "            V = 23 * w * L / 38 = " & CStr(V)
                        Call MyScratch.WriteMSG(msg)
                    End If

                ' No positive span moment is given for this type, so only Msup and V contribute.
                Case 5  'cantilever, left, fixed at right
                    Mspan = 0
                    Msup = 0.125 * w * L * L

                    V = 0.5 * w * L
                    If Not MyScratch Is Nothing Then
                        msg = "            Mspan = " & CStr(Mspan)
                        Call MyScratch.WriteMSG(msg)
                    End If
                    If Not MyScratch Is Nothing Then
                        msg = "            Msup = 0.125 * w * L * L = " & CStr(Msup * -1)
                        Call MyScratch.WriteMSG(msg)
                    End If
                    If Not MyScratch Is Nothing Then
                        msg = "            V = 0.5 * w * L = " & CStr(V)
                        Call MyScratch.WriteMSG(msg)
                    End If

                Case 6  'cantilever, right, fixed at left
                    Mspan = 0.033 * w * L * L
                    Msup = 0.125 * w * L * L

                    V = 0.562 * w * L
                    If Not MyScratch Is Nothing Then
                        msg = "            Mspan = 0.033 * w * L * L  = " & CStr(Mspan)
                        Call MyScratch.WriteMSG(msg)
                    End If
                    If Not MyScratch Is Nothing Then
                        msg = "            Msup = 0.125 * w * L * L = " & CStr(Msup * -1)
                        Call MyScratch.WriteMSG(msg)
                    End If
                    If Not MyScratch Is Nothing Then
                        msg = "            V = 0.562 * w * L = " & CStr(V)
                        Call MyScratch.WriteMSG(msg)
                    End If

                Case 7  'double cantilevers, equal length
                    Mspan = 0.05 * w * L * L
                    Msup = 0.125 * w * L * L

                    V = 0.55 * w * L
                    If Not MyScratch Is Nothing Then
                        msg = "            Mspan = 0.05 * w * L * L = " & CStr(Mspan)
                        Call MyScratch.WriteMSG(msg)
                    End If
                    If Not MyScratch Is Nothing Then
                        msg = "            Msup = 0.125 * w * L * L = " & CStr(Msup * -1)
                        Call MyScratch.WriteMSG(msg)
                    End If
                    If Not MyScratch Is Nothing Then
                        msg = "            V = 0.55 * w * L = " & CStr(V)
                        Call MyScratch.WriteMSG(msg)
                    End If

                Case 8  'simple end spans, two interior cantilever spans

                    Mspan = 0.045 * w * L * L
                    Msup = 0.125 * w * L * L

                    V = 0.554 * w * L
                    If Not MyScratch Is Nothing Then
                        msg = "            Mspan = 0.045 * w * L * L = " & CStr(Mspan)
                        Call MyScratch.WriteMSG(msg)
                    End If
                    If Not MyScratch Is Nothing Then
                        msg = "            Msup = 0.125 * w * L * L = " & CStr(Msup * -1)
                        Call MyScratch.WriteMSG(msg)
                    End If
                    If Not MyScratch Is Nothing Then
                        msg = "            V = 0.554 * w * L = " & CStr(V)
                        Call MyScratch.WriteMSG(msg)
                    End If

            End Select
            ' Support moments are always returned as negative values and span moments as positive
            ' ones. Callers store them as given, so MxLLsup and MyLLsup hold negative numbers.
            Msup = Msup * -1
        End Sub


    End Class
End Module

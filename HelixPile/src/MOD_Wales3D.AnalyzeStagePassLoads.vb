' Builds the line and point loads that act on one wale segment for one construction stage, runs a
' beam finite-element solve on them and folds the stage results into the segment's running maxima.
' AnalyzeStage drives the work. It writes loads into the MyWaler.RES(MyN) arrays (wi, wj, QL)
' through the PassLoad… and Distribute… helpers. It then rescales them with
' AdjustLoadsForWalerCustomAngle and picks one of three solvers. A support force becomes a load
' per unit length as |Fx(stage)·cos(Angle°)/S|. The loads for stage MyN must be in place before
' the solver is called, because every step here reads or writes that same stage slot.
Imports HelixPile.MOD_DesignSection

Partial Module MOD_Wales3D

    Partial Public Class WaleSegment

        ''' <summary>
        ''' Takes one of two loading paths, either through a bracing line or through an internal
        ''' excavation. Both paths then get the same angle correction, solver choice and envelope
        ''' update.
        ''' </summary>
        Private Sub AnalyzeStage(ByRef MyN As Integer, ByRef DS() As MOD_DesignSection.DesignSection, MyIndex As Integer, ByRef WP As List(Of WallPerimeter),
                                 ByRef P3 As Project3D_Deep, OptConsiderWalerExtensions As Boolean)

            ' The result object is created fresh for each stage and only passed on to whichever
            ' FEM solver runs.
            Dim MyXML_Result As New MyXML_Result
            If Name.StartsWith("WL-5") Then
            End If

            '*************  METHOD OF INTERNAL AND OFFSET ANALYSIS FOR PERIMETER -> BRACING LINES
            Dim bbb As Double
            ' Both indices stay at -1 unless the internal path runs with extensions. In that case
            ' they take the extension start and end positions and are passed to the arching
            ' analysis and the solvers.
            Dim StageStartIndex As Integer = -1
            Dim StageEndIndex As Integer = -1
            ' On the bracing-line path, the bracing line's load patterns are written into this
            ' segment's own MyWaler arrays, because DistributeLoadCustom always targets Me.
            If ConnectToBracingLine Then
                ' If no bracing line matches the tag, no pattern or pile loads are applied, but
                ' the arching analysis below still runs.
                Dim BrL As BracingLine3D = GetBracingLineByTag(Me.ConnectedBracingLineTag, WP)
                If BrL IsNot Nothing Then
                    'apply load on Bracing Lines
                    With BrL
                        PassLoadFromLoadPatternsClass(.LoadingPatterns, DS, MyN)
                    End With
                    ' Pile point loads here come from the bracing line's geometry, not from this
                    ' segment's own position range.
                    PlacePilePointLoadsForBracingLine(MyN, P3.WallPerimeters, P3.NODES, P3.NODES_VAR, BrL, DS, P3.Anchors3D, P3.Struts3D, P3.WaleSegments, P3, False)
                End If
                'APPLY LOAD ON THE OWNER WALL
                '*******APPLY LOAD FROM PREVIOUS STAGES (FOR ARCHING ANALYSIS)
                PerformArchingAnalysis(P3.WallPerimeters, MyN, P3.Surfaces3D, P3.NODES, P3.NODES_VAR, 0, StageStartIndex, StageEndIndex)
            Else
                'METHOD OF INTERNAL EXCAVATION
                '***************************************************************************************
                '*************** FOR EXCAVATION
                'APPLY LOAD ON WALER FROM SUPPORTS
                Dim L1 As Double = PassLoadFromSupport(P3.WallPerimeters(WP_Index), DS, MyN, P3)
                'IF CONSIDER_WALER_EXTENSION======================================================================================================
                Dim WMAX As Integer = MyWaler.RES(MyN).MI.GetUpperBound(0)
                ' Without extensions the uniform load covers elements 0 to the upper bound of MI.
                ' With extensions it covers only STX to WMAX, and bbb goes to
                ' PositionIndexStartPoint before it is used as the pattern offset.
                Dim STX As Integer
                If OptConsiderWalerExtensions Then
                    STX = PositionIndexStartPoint(P3.NODES, P3.NODES_VAR, WP, P3.WaleSegments, True, bbb)
                    WMAX = PositionIndexENDPoint(P3.NODES, P3.NODES_VAR, WP, P3.WaleSegments, True)
                    StageStartIndex = STX
                    StageEndIndex = WMAX
                Else
                    STX = 0
                End If
                ' For example, L1 = 25, STX = 2 and WMAX = 5 set wi and wj to 25 on elements 2 to
                ' 5. Entries outside that range keep what they held before.
                For I As Integer = STX To WMAX
                    MyWaler.Res(MyN).wi(I) = L1
                    MyWaler.Res(MyN).wj(I) = L1
                Next
                'STARTING WALER LENGTH FROM FIRST ELEMENTS OF RESULTS ARRAY
                If OptConsiderWalerExtensions Then
                    ' Wall segments that run parallel inside the extensions receive the same
                    ' support load L1 as this segment.
                    Dim ListOfParallelWallSegments As List(Of WallSegment) = GenerateParallelWallSegmentsWithinExtensions(P3, MyIndex, MyN, WP(WP_Index))
                    If ListOfParallelWallSegments IsNot Nothing Then
                        If ListOfParallelWallSegments.Count > 0 Then
                            For Each ws In ListOfParallelWallSegments
                                PassParallelWallSegmentDistributedLoad(MyN, ws, P3, L1)
                            Next
                        End If
                    End If
                End If


                ' This runs after the uniform fill. The start of element STX and the end of
                ' element WMAX drop to zero, so those two elements carry load only at their inner
                ' ends.
                If OptConsiderWalerExtensions Then
                    MyWaler.Res(MyN).wi(STX) = 0
                    MyWaler.Res(MyN).wj(WMAX) = 0
                End If


                'APPLY LOAD ON WALER FROM LOADPATTERNS
                PassLoadFromLoadPatterns(LoadingPatterns, DS, MyN, bbb)
                'VERIFY IF OTHER WALES EXIST ON START AND END PERIMETER 
                CalculateLineLoadsDueToAdjacentWallSegments(MyN, P3.WallPerimeters, P3.NODES, P3.NODES_VAR, STX, WMAX)

                ' Pile loads are limited to the STX..WMAX range, so they fall only on elements
                ' that actually received line load.
                PlacePilePointLoads(MyN, P3.WallPerimeters, P3.NODES, P3.NODES_VAR, P3, bbb, STX, WMAX)


                '*******APPLY LOAD FROM PREVIOUS STAGES (FOR ARCHING ANALYSIS)
                If Me.OffsetFromWallType > 0 Then
                    ' Bracket point loads are added only when the wale is offset from the wall.
                    PlaceBracketPointLoads(MyN, P3.WallPerimeters, P3.NODES, P3.NODES_VAR, P3, 0, STX, WMAX)
                End If
                ' The arching analysis gets the same bbb offset and stage range as the load
                ' patterns, so its loads line up with the patterns' positions.
                PerformArchingAnalysis(P3.WallPerimeters, MyN, P3.Surfaces3D, P3.NODES, P3.NODES_VAR, bbb, StageStartIndex, StageEndIndex)
                If OptConsiderWalerExtensions Then
                    ' This reads the connecting segments' stage-MyN results. The values used are
                    ' whatever those segments have stored at the time of this call.
                    PassLoadOnExtendedWalerFromConnectedWalers(MyN, P3)
                End If
            End If

            ' This runs for both paths, so every load written above is rescaled once.
            AdjustLoadsForWalerCustomAngle(MyN, DS, WP, P3.WaleSections)

            Dim Opt_BeamPinJointsAnalysis As Boolean = False
            ' For section type 1, pin joints come from the joint location list. A second list is
            ' built only when JointCapMout_ALL is 0. Either list being non-empty switches on the
            ' pin-joint solver. Other section types use it only when MC_L has entries.
            If WalerSectionType = 1 Then
                Dim JCD As New List(Of Double)
                JCD = HYDpinJointLocations()
                Dim JCDNL As New List(Of Double)

                If P3.HydraulicWalers(Me.WL_Index).JointCapMout_ALL = 0 Then JCDNL = HYDpinJointLocationsnl(JCD, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, OptConsiderWalerExtensions)     'CREATE A NEW LIST TO MONITOR S.MIDHINGES LOCATIONS FOR NEW METHOD

                If JCD.Count > 0 Or JCDNL.Count > 0 Then Opt_BeamPinJointsAnalysis = True
            ElseIf Me.MC_L.Count > 0 Then
                Opt_BeamPinJointsAnalysis = True
            End If

            'FEM ANALYSIS
            Dim MX As Integer
            Dim MY As Integer

            ' A negative MX or MY later routes the solve to the free-ends solver. The separate
            ' _HYD copies keep the true indices used to place pile forces on the geometry.
            MX = StartWalerIndex
            MY = EndWalerIndex

            Dim MX_HYD As Integer = MX
            Dim MY_HYD As Integer = MY

            ' Without extensions, a connection loaded from the previous waler forces -3, and the
            ' _HYD values follow. With extensions, -3 is applied only when the true start or end
            ' index equals this segment's own index.
            If OptConsiderWalerExtensions = False Then
                If StartConnectionIsLoadedFromPreviousWaler Then MX = -3    'SINCE LOADS WERE PLACED ON EXTENSIONS FROM LOADS OF CONNECTING WAELR, THERES NO NEED TO INCLUDE PREVIOUS WALER EXTENSION
                If EndConnectionIsLoadedFromPreviousWaler Then MY = -3
                MX_HYD = MX
                MY_HYD = MY
            Else
                'GET TRUE STARTING WALER INDEXES IN ORDER TO LOAD PILE FORCES ON POLYLINE GEOMETRY PROPERLY
                MX_HYD = GetStartWalerIndex(P3.WaleSegments, True)
                MY_HYD = GetEndWalerIndex(P3.WaleSegments, True)
                If MX_HYD = Me.StartWalerIndex Then
                    If StartConnectionIsLoadedFromPreviousWaler Then MX = -3    'SINCE LOADS WERE PLACED ON EXTENSIONS FROM LOADS OF CONNECTING WAELR, THERES NO NEED TO INCLUDE PREVIOUS WALER EXTENSION
                End If
                If MY_HYD = Me.EndWalerIndex Then
                    If EndConnectionIsLoadedFromPreviousWaler Then MY = -3
                End If

            End If

            ' The order of these checks sets the priority. A negative end index wins even when pin
            ' joints exist, so MX = -3 with Opt_BeamPinJointsAnalysis = True still uses the
            ' free-ends solver.
            If MX < 0 Or MY < 0 Then
                'FEM ANALYSIS
                'BEAM WITH FREEENDS (TRANSVERSAL BEAM IS SUPPORTED BY A CANTILEVER)
                FEM_SolutionFreeEndsNewTest(MyN, False, MyXML_Result, MyIndex, MX, MY, MyWaler.Res(MyN), P3, OptConsiderWalerExtensions, MX_HYD, MY_HYD, bbb, StageStartIndex, StageEndIndex, False)
            ElseIf Opt_BeamPinJointsAnalysis Then
                'OLD METHOD OF FEM WITH HINGES
                FEM_SolutionWithPinJointsNewTest(MyN, False, MyXML_Result, MyIndex, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3, OptConsiderWalerExtensions, MX_HYD, MY_HYD, bbb, StageStartIndex, StageEndIndex)
            Else
                FEM_SolutionNewTest(MyN, False, MyXML_Result, MyIndex, P3, OptConsiderWalerExtensions, MX_HYD, MY_HYD, bbb, StageStartIndex, StageEndIndex)
            End If

            ' Stage maxima are computed first and then merged with Math.Max. Each envelope value
            ' therefore keeps the largest value seen over all stages analysed so far.
            SetMaxMomentShearStage(MyWaler.Res(MyN))

            MyWaler.MMax = Math.Max(MyWaler.MMax, MyWaler.Res(MyN).Mmax)
            MyWaler.Vmax = Math.Max(MyWaler.Vmax, MyWaler.Res(MyN).Vmax)
            MyWaler.Wmax = Math.Max(MyWaler.Wmax, MyWaler.Res(MyN).Wmax)
            MyWaler.QLmax = Math.Max(MyWaler.QLmax, MyWaler.Res(MyN).QLmax)
        End Sub

        ''' <summary>
        ''' Adds a point load to QL where a connecting waler meets this segment's extension. The
        ''' size is |Qo·sin(angle)|, with the angle in radians as passed to Math.Sin. For example,
        ''' Qo = 40 with an angle of π/6 adds 20. A right angle adds the full 40.
        ''' </summary>
        Private Sub PassLoadOnExtendedWalerFromConnectedWalers(ByRef MyN As Integer, ByRef P3 As Project3D_Deep)
            'WHEN WALER HAS EXTENSIONS LOADS SHOULD BE EXTENDED FROM CONNECTING WAELR. BECAUSE WITHOUT LOADING THE CONNECTING 
            'WALER PORTION, ONLY THE VALUES ADJACENT TO THE END OF THE EXTENSION WILL BE CONSIDERED, ALTHOUGH ANCHDES MIGHT BE 
            'LOCATED AFTER (FURTHER AWAY FROM. THE START OR END OF THE EXTENSION)
            'WE NEED TO UPDATE THE LOADS (FROM CONNECTING WAELR PORTION) OF THE EXTENDED WALER
            Dim Xo As List(Of NODE) = GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, False)
            ' The two plan distances run from the first end node to each start/end node. Find_iAtX
            ' turns them into element indices on this waler.
            Dim XEnd As List(Of NODE) = GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, True)
            Dim DXstart As Double = Mod_Math.Node_DistancePlan(XEnd(0), Xo(0))
            Dim dXEnd As Double = Mod_Math.Node_DistancePlan(XEnd(0), Xo(1))
            'LOADS ON EXTENSIONS FROM CONNECTING WALERBEAMS
            If Me.HasExtensionStart(P3.WaleSegments) = True Then
                Dim CWaler As WaleSegment = Me.GetStartWaler(P3.WaleSegments, False)
                If CWaler IsNot Nothing Then
                    'ON START EXTENSION
                    If Me.WaleStartMatchesW2PlanNodesOnStart(CWaler) = True Then
                        ' Only a connecting waler without its own extension at that end qualifies,
                        ' and its index must be -4 or non-negative. The force is taken from PJ of
                        ' its first element.
                        If CWaler.HasExtensionStart(P3.WaleSegments) = False AndAlso (CWaler.StartWalerIndex = -4 Or CWaler.StartWalerIndex >= 0) Then
                            Dim I As Integer = 0
                            Dim Qo As Double = CWaler.MyWaler.RES(MyN).PJ(I)
                            'GET THE i VALUE ON EXTENDED WALER
                            Dim ix2 As Integer = Find_iAtX(DXstart)
                            Dim AngleBetWales As Double = GetAngleBetweenMatchingWales(P3.WaleSegments, CWaler, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, False, True, False)
                            ' The += means the start and end contributions add together when both
                            ' map to the same index.
                            Me.MyWaler.RES(MyN).QL(ix2) += Math.Abs(Qo * Math.Sin(AngleBetWales))
                        End If
                    ElseIf Me.WaleStartMatchesW2PlanNodesOnEnd(CWaler) = True Then
                        If CWaler.HasExtensionEnd(P3.WaleSegments) = False AndAlso (CWaler.EndWalerIndex = -4 Or CWaler.EndWalerIndex >= 0) Then
                            ' When the match is at the connecting waler's end, the force comes
                            ' from PI of its last element, whose index is the upper bound of x.
                            Dim I As Integer = CWaler.MyWaler.x.GetUpperBound(0)
                            Dim Qo As Double = CWaler.MyWaler.RES(MyN).PI(I)
                            'GET THE i VALUE ON EXTENDED WALER
                            Dim ix2 As Integer = Find_iAtX(DXstart)
                            Dim AngleBetWales As Double = GetAngleBetweenMatchingWales(P3.WaleSegments, CWaler, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, False, True, False)
                            Me.MyWaler.RES(MyN).QL(ix2) += Math.Abs(Qo * Math.Sin(AngleBetWales))
                        End If
                    End If
                End If
            End If
            If Me.HasExtensionEnd(P3.WaleSegments) = True Then
                'LOADS ON EXTENSIONS FROM CONNECTING WALERBEAMS
                Dim CWaler As WaleSegment = Me.GetEndWaler(P3.WaleSegments, False)
                If CWaler IsNot Nothing Then
                    'ON START EXTENSION
                    If Me.WaleEndMatchesW2PlanNodesOnStart(CWaler) = True Then
                        If CWaler.HasExtensionStart(P3.WaleSegments) = False AndAlso (CWaler.StartWalerIndex = -4 Or CWaler.StartWalerIndex >= 0) Then
                            Dim I As Integer = 0
                            Dim Qo As Double = CWaler.MyWaler.RES(MyN).PJ(I)
                            'GET THE i VALUE ON EXTENDED WALER
                            Dim ix2 As Integer = Find_iAtX(dXEnd)
                            Dim AngleBetWales As Double = GetAngleBetweenMatchingWales(P3.WaleSegments, CWaler, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, False, True, False)
                            Me.MyWaler.RES(MyN).QL(ix2) += Math.Abs(Qo * Math.Sin(AngleBetWales))
                        End If
                    ElseIf Me.WaleEndMatchesW2PlanNodesOnEnd(CWaler) = True Then
                        ' This mirrors the start-extension case, but positions the load with dXEnd
                        ' instead of DXstart.
                        If CWaler.HasExtensionEnd(P3.WaleSegments) = False AndAlso (CWaler.EndWalerIndex = -4 Or CWaler.EndWalerIndex >= 0) Then
                            Dim I As Integer = CWaler.MyWaler.x.GetUpperBound(0)
                            Dim Qo As Double = CWaler.MyWaler.RES(MyN).PI(I)
                            'GET THE i VALUE ON EXTENDED WALER
                            Dim ix2 As Integer = Find_iAtX(dXEnd)
                            Dim AngleBetWales As Double = GetAngleBetweenMatchingWales(P3.WaleSegments, CWaler, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, False, True, False)
                            Me.MyWaler.RES(MyN).QL(ix2) += Math.Abs(Qo * Math.Sin(AngleBetWales))
                        End If
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Returns the support force of the segment's design section as a positive load per unit
        ''' length. Example: Fx = -120, Angle = 30 and S = 2.5 give |-120·0.866/2.5| ≈ 41.57.
        ''' </summary>
        Private Function PassLoadFromSupport(ByRef WP As WallPerimeter, ByRef DS() As MOD_DesignSection.DesignSection, ByRef MyN As Integer, ByRef P3 As Project3D_Deep) As Double
            'DIAPHRAGM WALL OF BRICKS AND BEAMS
            Dim Fx As Double
            Dim CAS As Integer
            Dim SP_temp As Integer
            Dim DS_Temp As Integer
            Try
                ' A segment-level custom design section overrides the perimeter's default one.
                If WP.SEGS(WS_Index).UseCustomDS Then
                    DS_Temp = WP.SEGS(WS_Index).DSindex
                Else
                    DS_Temp = WP.DS_Index
                End If
                SP_temp = SP_Index
                If DS(DS_Temp).Supports.Count = 0 Then Return 0
                ' The support index is clamped to the last support, so SP_Index = 3 with two
                ' supports uses support 1. A negative index returns 0.
                SP_temp = Math.Min(SP_temp, DS(DS_Temp).Supports.Count - 1)
                If SP_temp < 0 Then Return 0
                ' A stage number beyond the stored stages uses the last stored stage.
                CAS = Math.Min(MyN, DS(DS_Temp).Supports(SP_temp).IsActive.GetUpperBound(0))
                Fx = DS(DS_Temp).Supports(SP_temp).Fx(CAS)
                'max of linked design sections
            Catch ex As Exception
            End Try
            'PASS MAX LOAD OF LINKED DESIGN SECTIONS
            If WP.SEGS(WS_Index).LinkedDSpassWorstLoad Then
                'FIND IF MORE THAN ONE DESIGN SECTION ARE LINKED TO RESPECTIVE DS
                Dim LinkedDS As New List(Of Integer)
                ' The worst load is taken only when more than one section is linked. The support
                ' and stage indices computed for DS_Temp are reused for every linked section.
                LinkedDS = DesignSection.ListOfLinkedDS(P3.DesignSections, DS_Temp)
                If LinkedDS.Count > 1 Then
                    Try
                        Fx = Math.Abs(Fx)
                        For ILDS As Integer = 0 To LinkedDS.Count - 1
                            ' An exception ends the scan and keeps the largest absolute value
                            ' found so far.
                            Fx = Math.Max(Fx, Math.Abs(DS(LinkedDS(ILDS)).Supports(SP_temp).Fx(CAS)))
                        Next
                    Catch ex As Exception
                    End Try
                End If
            End If

            ' If an exception occurs here, Fx is returned without the angle and spacing
            ' conversion.
            Try
                Fx *= Math.Cos(DS(DS_Temp).Supports(SP_temp).Angle * Math.PI / 180)
                Fx = Math.Abs(Fx / DS(DS_Temp).Supports(SP_temp).S)
            Catch ex As Exception
            End Try

            Return Fx
        End Function
        ''' <summary>
        ''' Spreads one uniform support load over every element of stage MyN, so nothing written
        ''' earlier survives.
        ''' </summary>
        Private Sub DistributeLoad(ByRef WP As WallPerimeter, ByRef DS() As MOD_DesignSection.DesignSection, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)

            Dim Fx As Double = PassLoadFromSupport(WP, DS, MyN, P3)
            For I As Integer = 0 To Me.MyWaler.RES(MyN).wi.GetUpperBound(0)
                Me.MyWaler.RES(MyN).wi(I) = Fx
                Me.MyWaler.RES(MyN).wj(I) = Fx
            Next

        End Sub
        ''' <summary>
        ''' Patterns are applied in list order. DistributeLoadCustom assigns rather than adds, so a
        ''' later pattern overwrites any overlapping elements.
        ''' </summary>
        Private Sub PassLoadFromLoadPatterns(ByRef L As List(Of WaleLoadingPattern), ByRef DS() As MOD_DesignSection.DesignSection, ByRef MyN As Integer, ByRef Loffset As Double)
            If L IsNot Nothing Then


                For I As Integer = 0 To L.Count - 1
                    PassLoadFromLoadPattern(L(I), DS, MyN, Loffset)
                Next

            End If
        End Sub
        ''' <summary>
        ''' Pattern positions are shifted by Loffset before lookup. The clamp to IMAX compares the
        ''' unshifted L1 and L2 with LMAX. The indices are then ordered, and any negative index is
        ''' raised to 0.
        ''' </summary>
        Private Sub PassLoadFromLoadPattern(ByRef L As WaleLoadingPattern, ByRef DS() As MOD_DesignSection.DesignSection, ByRef MyN As Integer, ByRef Loffset As Double)
            Dim i1 As Integer
            Dim i2 As Integer
            Dim IMAX As Integer = Me.MyWaler.l.GetUpperBound(0)
            Dim LMAX As Double = Me.MyWaler.l(IMAX)

            i1 = Find_iAtX(L.L1 + Loffset)
            i2 = Find_iAtX(L.L2 + Loffset)
            ' For example, with LMAX = 20 at IMAX = 10, a pattern ending at L2 = 25 ends at
            ' element 10.
            If L.L1 >= LMAX Then i1 = IMAX
            If L.L2 >= LMAX Then i2 = IMAX
            If i2 < i1 Then SwapValues(i1, i2)
            i1 = Math.Max(0, i1)
            i2 = Math.Max(0, i2)


            Dim VAL As Double
            Dim DSi As Integer
            Dim SPi As Integer
            Dim CSi As Integer

            DSi = L.DSindex
            SPi = L.SPindex

            ' A section with no supports contributes no load from this pattern.
            If DS(DSi).Supports.Count = 0 Then Exit Sub

            SPi = Math.Min(SPi, DS(DSi).Supports.Count - 1)
            CSi = Math.Min(MyN, DS(DSi).Supports(SPi).IsActive.GetUpperBound(0))

            ' This is the same conversion as PassLoadFromSupport, but without any exception
            ' handling.
            VAL = DS(DSi).Supports(SPi).Fx(CSi)
            VAL *= Math.Cos(DS(DSi).Supports(SPi).Angle * Math.PI / 180)
            VAL = Math.Abs(VAL / DS(DSi).Supports(SPi).S)
            DistributeLoadCustom(VAL, i1, i2, MyN)

        End Sub

        Private Sub PassLoadFromLoadPatternsClass(ByRef L As List(Of WaleLoadingPatternClass), ByRef DS() As MOD_DesignSection.DesignSection, ByRef MyN As Integer)
            If L IsNot Nothing Then
                For I As Integer = 0 To L.Count - 1
                    PassLoadFromLoadPatternClass(L(I), DS, MyN)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Full-length patterns cover elements 0 to IMAX. Other patterns use raw positions with no
        ''' offset, then the same clamping and ordering.
        ''' </summary>
        Private Sub PassLoadFromLoadPatternClass(ByRef L As WaleLoadingPatternClass, ByRef DS() As MOD_DesignSection.DesignSection, ByRef MyN As Integer)


            Dim i1 As Integer
            Dim i2 As Integer
            Dim IMAX As Integer = Me.MyWaler.l.GetUpperBound(0)
            Dim LMAX As Double = Me.MyWaler.l(IMAX)
            If L.ApplyToFullLength Then
                i1 = 0
                i2 = IMAX
            Else

                i1 = Find_iAtX(L.L1)
                i2 = Find_iAtX(L.L2)
                If L.L1 >= LMAX Then i1 = IMAX
                If L.L2 >= LMAX Then i2 = IMAX
                If i2 < i1 Then SwapValues(i1, i2)
                i1 = Math.Max(0, i1)
                i2 = Math.Max(0, i2)

            End If

            Dim VAL As Double
            Dim DSi As Integer
            Dim SPi As Integer
            Dim CSi As Integer

            DSi = L.DSindex
            SPi = L.SPindex

            ' A section with no supports contributes no load from this pattern.
            If DS(DSi).Supports.Count = 0 Then Exit Sub

            SPi = Math.Min(SPi, DS(DSi).Supports.Count - 1)
            CSi = Math.Min(MyN, DS(DSi).Supports(SPi).IsActive.GetUpperBound(0))

            VAL = DS(DSi).Supports(SPi).Fx(CSi)
            VAL *= Math.Cos(DS(DSi).Supports(SPi).Angle * Math.PI / 180)
            VAL = Math.Abs(VAL / DS(DSi).Supports(SPi).S)
            DistributeLoadCustom(VAL, i1, i2, MyN)

        End Sub

        ''' <summary>
        ''' Element i1 gets only wj, elements strictly between get both values, and i2 gets only wi.
        ''' For example, i1 = 2 and i2 = 5 set wj(2), wi/wj(3..4) and wi(5). When i1 = i2, that
        ''' element gets both.
        ''' </summary>
        Private Sub DistributeLoadCustom(ByRef VAL As Double, ByRef i1 As Integer, ByRef i2 As Integer, ByRef MyN As Integer)
            ' Nothing is written when i1 is at or beyond the upper bound of x.
            If i1 < Me.MyWaler.x.GetUpperBound(0) Then
                For I As Integer = i1 To i1
                    Me.MyWaler.RES(MyN).wj(I) = VAL
                Next
                For I As Integer = i1 + 1 To i2 - 1
                    Me.MyWaler.RES(MyN).wi(I) = VAL
                    Me.MyWaler.RES(MyN).wj(I) = VAL
                Next
                For I As Integer = i2 To i2
                    Me.MyWaler.RES(MyN).wi(I) = VAL
                Next
            End If
        End Sub

        ''' <summary>
        ''' Scales wi, wj and QL by 1/|cos(Ang)|, where Ang is the section angle minus 90. A section
        ''' angle of 90 leaves loads unchanged. An Ang whose cosine is 0.5 doubles every load.
        ''' </summary>
        Private Sub AdjustLoadsForWalerCustomAngle(ByRef MyN As Integer, ByRef DS() As MOD_DesignSection.DesignSection, ByRef WP As List(Of WallPerimeter), ByRef WSEC As List(Of WaleSection))
            'TILL THE END OF THIS SECTION, LOADS ARE REFERING TO PECULIAR (IN PLANERY) CO-ORDINATES
            'This procedure is used when calculated values a = Reactions, and MU' is not horizontal.
            'It resolves the reactions and MU values into horizontal values.

            Dim Ang As Double = Return_WalerSectionAngle(DS, WP, WSEC) - 90

            If Ang = 0 Then Exit Sub

            Dim Cs As Double = 1 / Math.Abs(Math.Cos(RAD(Ang)))
            For I As Integer = 0 To Me.MyWaler.Res(MyN).wi.GetUpperBound(0)
                Me.MyWaler.Res(MyN).wi(I) *= Cs
                Me.MyWaler.Res(MyN).wj(I) *= Cs
                Me.MyWaler.Res(MyN).QL(I) *= Cs
            Next

        End Sub
        ''' <summary>
        ''' Multiplies each reaction by |cos(Ang)|, the inverse of the factor used on the loads. It
        ''' does nothing when Ang is 0 or FX is Nothing.
        ''' </summary>
        Private Sub AdjustReactionsToHorizontal(ByRef FX() As Double, ByRef DS() As MOD_DesignSection.DesignSection, ByRef WP As List(Of WallPerimeter), ByRef WSEC As List(Of WaleSection))
            'TILL THE END OF THIS SECTION, LOADS ARE REFERING TO PECULIAR (IN PLANERY) CO-ORDINATES
            'This procedure is used when calculated values a = Reactions, and MU' is not horizontal.
            'It resolves the reactions and MU values into horizontal values.

            Dim Ang As Double = Return_WalerSectionAngle(DS, WP, WSEC) - 90

            If Ang = 0 Then Exit Sub
            If FX Is Nothing Then Exit Sub

            Dim Cs As Double = Math.Abs(Math.Cos(RAD(Ang)))
            For I As Integer = 0 To FX.GetUpperBound(0)
                FX(I) *= Cs
            Next

        End Sub

    End Class

End Module

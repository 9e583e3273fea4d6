' Derives the finite-element inputs for a strut: section and material properties converted to
' model units, start and end node coordinates, end stiffness arrays and connection codes, end
' tags, and stage activation with prestress. Stage activation lives in the IsActive array, which
' grows by copying its last entry so added stages inherit the final state, while GetActiveState
' clamps stage numbers past the end to that last entry. End nodes come from wale base nodes, from
' the strut's own SetStartAndEndNodes, or by interpolating along another strut found by tag,
' depending on GENERALTYPE. Shared helpers compare struts in plan and filter or delete list
' entries by index.
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Math
Partial Module MOD_Struts3D

    Partial Public Class Strut3DD


        ''' <summary>
        ''' StrutSectionType picks the source: 0 steel section, 1 hydraulic strut, 2 timber section,
        ''' 3 slab; any other value leaves A, E, Ixx, Iyy, J and v as the caller passed them.
        ''' Weight, unit conversion and G are then applied for every type. For example E = 200000
        ''' and v = 0.3 give G = 200000 / 2.6 ≈ 76923.
        ''' </summary>
        Public Sub SetFEMProperties(ByRef P3 As Project3D_Deep, ByRef A As Double, ByRef Ixx As Double, ByRef Iyy As Double, ByRef E As Double, ByRef G As Double, ByRef J As Double, ByRef W As Double, ByRef THETAmember As Double, ByRef v As Double)
            Dim LL As Double = Return_Length(P3)

            ' Reset so only flat steel sections end up rotated by PI / 2.
            THETAmember = 0
            Select Case StrutSectionType
                Case 0
                    A = P3.Struts(SP_Index).BM.A
                    ' Only the area is doubled for a double member; Ixx, Iyy and J keep the
                    ' single-section values.
                    If P3.Struts(SP_Index).IsDoubleMember Then A = A * 2
                    E = P3.Steel(P3.Struts(SP_Index).SteelMatIndex).E

                    Ixx = P3.Struts(SP_Index).BM.Ixx
                    Iyy = P3.Struts(SP_Index).BM.Iyy
                    J = P3.Struts(SP_Index).BM.J

                    v = P3.Steel(P3.Struts(SP_Index).SteelMatIndex).v
                    ' A missing or zero Poisson ratio falls back to 0.15 here and for slabs, and
                    ' to 0.25 for timber, so G never divides by 1 + 0.
                    If v <= 0 Then v = 0.15

                    Select Case P3.Struts(SP_Index).BM.Type
                        ' Section types 1 and 5 jump past the IsFlat test, so their THETAmember
                        ' stays 0.
                        Case 1, 5 : GoTo EndFunctionAfterAreaPP
                        Case Else
                            If P3.Struts(SP_Index).BM.IsFlat Then
                                THETAmember = PI / 2
                            End If
                    End Select

                Case 1 ' = Hydraulic Struts
                    ' LL is used only here, for the hydraulic strut's equivalent area together
                    ' with the main section modulus.
                    A = P3.HydraulicStruts(SP_Index).ReturnEquivalenArea(LL, P3.HydraulicStruts(SP_Index).MainStrutSection.BM.E)

                    E = P3.HydraulicStruts(SP_Index).MainStrutSection.BM.E

                    Ixx = P3.HydraulicStruts(SP_Index).MainStrutSection.BM.Ixx
                    Iyy = P3.HydraulicStruts(SP_Index).MainStrutSection.BM.Iyy
                    J = P3.HydraulicStruts(SP_Index).MainStrutSection.BM.J
                    ' Hydraulic struts carry no material index of their own, so the ratio comes
                    ' from the first steel material.
                    v = P3.Steel(0).v
                    If v <= 0 Then v = 0.15

                Case 2 'Timber Struts
                    A = P3.TimberStrutSections(SP_Index).A
                    E = P3.TimberStrutSections(SP_Index).ReturnE(P3.GeneralInfo, P3.Timber)
                    Ixx = P3.TimberStrutSections(SP_Index).ReturnIxx()
                    Iyy = P3.TimberStrutSections(SP_Index).ReturnIyy()
                    ' J is approximated from the two bending inertias, e.g. Ixx = 3 and Iyy = 4
                    ' give J = 5.
                    J = Sqrt(Ixx ^ 2 + Iyy ^ 2)
                    v = P3.Timber(P3.TimberStrutSections(SP_Index).TimbMatIndex).v
                    If v <= 0 Then v = 0.25

                Case 3  'Concrete Slab
                    A = P3.Slabs(SP_Index).A
                    E = P3.Concrete(P3.Slabs(SP_Index).ConcMatIndex).E
                    v = P3.Concrete(P3.Slabs(SP_Index).ConcMatIndex).v
                    Ixx = P3.Slabs(SP_Index).Ixx
                    Iyy = P3.Slabs(SP_Index).Iyy
                    J = Sqrt(Ixx ^ 2 + Iyy ^ 2)
                    If v <= 0 Then v = 0.15
            End Select
' Reached both by falling out of the Select and by the GoTo above, so the steps below run for
' every section type.
EndFunctionAfterAreaPP:
            W = Return_Weight_perunitlength_ForceUnits(P3)

            'CONVERT
            A = A * P3.GeneralInfo.ConvDX ^ 2
            ' E is force per area, so it takes the force factor over the length factor squared;
            ' inertias take length to the fourth power.
            E = E * (P3.GeneralInfo.ConvFY / P3.GeneralInfo.ConvDX ^ 2)
            Ixx = Ixx * P3.GeneralInfo.ConvDX ^ 4
            Iyy = Iyy * P3.GeneralInfo.ConvDX ^ 4
            J = J * P3.GeneralInfo.ConvDX ^ 4

            ' Computed after conversion, so G is in the same model units as E.
            G = E / (2 * (1 + v))

        End Sub


        ''' <summary>
        ''' Extends IsActive up to index nST and fills each new stage with the last existing value;
        ''' e.g. upper bound 2 and nST = 5 copy IsActive(2) into 3, 4 and 5. The array is never
        ''' shrunk, and it must already exist.
        ''' </summary>
        Public Sub RecheckStages(ByRef nST As Integer)
            Dim nnST As Integer = IsActive.GetUpperBound(0)
            If nST > nnST Then
                ReDim Preserve IsActive(nST)
                For I = (nnST + 1) To nST
                    IsActive(I) = IsActive(nnST)
                Next
            End If
        End Sub 'RecheckStages
        ''' <summary>
        ''' Works on clones of PT(0) and PT(1), so the stored points are not handed to
        ''' Find_NodeBetweenNodes; returns Nothing when no node is found at xOFF.
        ''' </summary>
        Public Function GetNodeAlongAxis(ByRef xOFF As Double, ByRef P As Project3D_Deep, OptConsiderLimits As Boolean) As NODE
            Dim P0, P1 As NODE, Pi As New NODE(False)
            P0 = PT(0).Clone(False)
            P1 = PT(1).Clone(False)
            If Find_NodeBetweenNodes(P0, P1, xOFF, Pi, OptConsiderLimits) Then
                Return Pi
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' A strut with no activation array counts as active. Stages past the end reuse the last
        ''' entry, so the final state persists indefinitely; MyN must not be negative.
        ''' </summary>
        Public Function GetActiveState(ByRef MyN As Integer) As Boolean
            If IsActive Is Nothing Then Return True
            Dim nMax As Integer = IsActive.GetUpperBound(0)
            nMax = Min(MyN, nMax)
            Return IsActive(nMax)
        End Function 'GetActiveState
        ''' <summary>
        ''' Scans stages 0 to nMAX in order and returns the first active one, or -1 if none is
        ''' active.
        ''' </summary>
        Public Function GetFirstActiveStage(ByRef nMAX As Integer) As Integer
            For I = 0 To nMAX
                If GetActiveState(I) Then Return I
            Next
            Return -1
        End Function
        '_________________________________________________________________________________
        Public Function GetFirstDeactivatedStage(ByRef nMAX As Integer) As Integer
            ' Looks for deactivation only after first activation; e.g. states False, True, True,
            ' False give Istart = 1 and a result of 3. Returns -1 if the strut is never active or
            ' stays active through nMAX.
            Dim Istart As Integer = GetFirstActiveStage(nMAX)
            If Istart < 0 Then Return -1
            For I = Istart To nMAX
                If Not GetActiveState(I) Then Return I
            Next
            Return -1
        End Function
        ''' <summary>
        ''' Sets stages iST1 to iST2 to val, growing the array first. New entries copy the old last
        ''' value; e.g. upper bound 3 and a call with 5 to 7 give entry 4 the old IsActive(3), then
        ''' 5 to 7 become val. If iST1 &gt; iST2 nothing is set.
        ''' </summary>
        Public Sub SetActiveState(ByRef iST1 As Integer, ByRef iST2 As Integer, ByRef val As Boolean)
            Try
                ' A freshly created array starts all False and already has the needed bound, so
                ' the copy step below is skipped.
                If IsActive Is Nothing Then ReDim IsActive(Max(iST1, iST2))

                Dim n As Integer = IsActive.GetUpperBound(0)
                If n < Max(iST1, iST2) Then
                    Dim nnnu As Integer = Max(iST1, iST2)
                    ReDim Preserve IsActive(nnnu)
                    If n >= 0 Then
                        For I = n To nnnu
                            IsActive(I) = IsActive(n)
                        Next I
                    End If
                End If
            Catch ex As Exception

            End Try
            ' Any exception from resizing or from an out-of-range index is caught and dropped, so
            ' a bad range just leaves entries unchanged.
            Try 'The user has entered the full range...
                For i = iST1 To iST2
                    IsActive(i) = val
                Next
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Type 3 places the start on another strut named by StartConnectionItemTag; a
        ''' self-reference or an unknown tag returns Nothing. Type 5 uses this strut's own start
        ''' node, and every other type uses the base node of wale WL1_Index.
        ''' </summary>
        Public Function getStartNodeFEM(ByRef P3 As Project3D_Deep) As NODE
            Dim NW As NODE 'Node along wall
            Select Case Me.GENERALTYPE
                Case 3
                    If Me.StartConnectionItemTag = Me.Tag Then GoTo AfterEndNodeProcessing
                    Dim SL As Strut3DD = MOD_Struts3D.Strut3DD.ReturnFromTag(P3.Struts3D, Me.StartConnectionItemTag)
                    If SL Is Nothing Then GoTo AfterEndNodeProcessing
                    Dim N1 As New NODE(False)
                    Dim N2 As New NODE(False)
                    Dim S As NODE
                    SL.SetStartAndEndNodes(N1, N2, P3.NODES, 0, 0, P3.WallPerimeters, P3.WaleSegments, False, P3, False, False)
                    ' The fraction along the host uses plan distance, and Z is interpolated with
                    ' the same fraction. E.g. DH = 10 and OFFset1 = 2 put S 20% of the way from
                    ' N1, or 80% when measured from the end.
                    Dim DH As Double = Node_DistancePlan(N1, N2)
                    S = New NODE(False)
                    If Me.OffsetStartFromEnd Then
                        S.X = N1.X + (DH - Me.OFFset1) / DH * (N2.X - N1.X)
                        S.Y = N1.Y + (DH - Me.OFFset1) / DH * (N2.Y - N1.Y)
                        S.Z = N1.Z + (DH - Me.OFFset1) / DH * (N2.Z - N1.Z)
                    Else

                        S.X = N1.X + Me.OFFset1 / DH * (N2.X - N1.X)
                        S.Y = N1.Y + Me.OFFset1 / DH * (N2.Y - N1.Y)
                        S.Z = N1.Z + Me.OFFset1 / DH * (N2.Z - N1.Z)
                    End If
                    Return S

                Case 5
                    Dim N2 As New NODE(False)
                    ' NW is declared without a value here and is returned exactly as
                    ' SetStartAndEndNodes leaves it.
                    SetStartAndEndNodes(NW, N2, P3.NODES, 0, 0, P3.WallPerimeters, P3.WaleSegments, False, Project3D, False, False)
                    Return NW

                Case Else
                    NW = GetBaseNodeAtWaler(P3.WaleSegments(Me.WL1_Index), True, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments)
                    Return NW
            End Select
AfterEndNodeProcessing:
            Return Nothing
        End Function

        ''' <summary>
        ''' Types 1, 4 and 5 take this strut's own end node; types 2 and 3 interpolate along the
        ''' strut named by EndConnectionItemTag using OFFset2; other types use the base node of wale
        ''' WL2_Index.
        ''' </summary>
        Public Function getEndNodeFEM(ByRef P3 As Project3D_Deep) As NODE
            Dim S As NODE = New NODE(False)
            Select Case Me.GENERALTYPE
                Case 1, 4, 5  '1 = II - II strut 
                    Dim N1 As New NODE(False)
                    SetStartAndEndNodes(N1, S, P3.NODES, 0, 0, P3.WallPerimeters, P3.WaleSegments, False, Project3D, False, False)
                Case 2, 3 'I--II
                    ' Unlike the start node, a self-reference or unknown tag here returns a
                    ' default new node rather than Nothing.
                    If Me.EndConnectionItemTag = Me.Tag Then
                        GoTo endD
                    End If
                    Dim SL As Strut3DD = MOD_Struts3D.Strut3DD.ReturnFromTag(P3.Struts3D, Me.EndConnectionItemTag)
                    If SL Is Nothing Then GoTo endD

                    Dim N1 As New NODE(False)
                    Dim N2 As New NODE(False)
                    SL.SetStartAndEndNodes(N1, N2, P3.NODES, 0, 0, P3.WallPerimeters, P3.WaleSegments, False, P3, False, False)
                    Dim DH As Double = Node_DistancePlan(N1, N2)

                    If Me.OffsetFromEnd Then

                        S.X = N1.X + (DH - Me.OFFset2) / DH * (N2.X - N1.X)
                        S.Y = N1.Y + (DH - Me.OFFset2) / DH * (N2.Y - N1.Y)
                        S.Z = N1.Z + (DH - Me.OFFset2) / DH * (N2.Z - N1.Z)

                    Else

                        S.X = N1.X + Me.OFFset2 / DH * (N2.X - N1.X)
                        S.Y = N1.Y + Me.OFFset2 / DH * (N2.Y - N1.Y)
                        S.Z = N1.Z + Me.OFFset2 / DH * (N2.Z - N1.Z)
                    End If
                    Return S


                Case Else
                    S = GetBaseNodeAtWaler(P3.WaleSegments(Me.WL2_Index), False, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments)
                    Return S
            End Select
' Types 1, 4 and 5 also reach this label, returning the node filled in above.
endD:
            Return S
        End Function

        ''' <summary>
        ''' Types 0, 1, 2 and 4 start at wale WL1_TAG, type 3 at the connected item's tag; type 5
        ''' and any other type give an empty tag.
        ''' </summary>
        Public Function getStartTagForFEM() As String
            Select Case Me.GENERALTYPE

                Case 0
                    Return WL1_TAG
                Case 1
                    Return WL1_TAG
                Case 2
                    Return WL1_TAG
                Case 3
                    Return StartConnectionItemTag
                Case 4
                    Return WL1_TAG
                Case Else
                    Return ""
            End Select

        End Function
        ''' <summary>
        ''' Kcon holds six spring stiffnesses: the first three are large translational values and
        ''' the last three are 1, a hinge, unless StartConnectionFixity is 1. Type 4 is fully fixed.
        ''' The returned code is always 0.
        ''' </summary>
        Public Function StartConnectionTypeFEM(ByRef Kcon() As Double) As Integer

            Kcon = {90000000.0, 90000000.0, 90000000.0, 1, 1, 1}
            If Me.StartConnectionFixity = 1 Then
                Kcon(3) = 90000000.0
                Kcon(4) = Kcon(3)
                Kcon(5) = Kcon(3)
            End If
            If Me.GENERALTYPE = 4 Then
                Kcon = {90000000.0, 90000000.0, 90000000.0, 90000000.0, 90000000.0, 90000000.0}
            End If
            Return 0

        End Function
        ''' <summary>
        ''' Kcon is built as for the start end. The returned code depends on GENERALTYPE and
        ''' ConnectEndItemType, and an end tag of "-1" gives code 5 in every branch that tests it.
        ''' </summary>
        Public Function EndConnectionTypeFEM(ByRef Kcon() As Double) As Integer
            'fixed fixed fixed Fixed Fixed Fixed existing
            'fixed fixed fixed 1 1 1 Hinge Hinge NEW_HINGE
            'infinite stiffness through the transverse directions
            Kcon = {90000000.0, 90000000.0, 90000000.0, 1, 1, 1}
            If Me.EndConnectionFixity = 1 Then
                Kcon(3) = 90000000.0
                Kcon(4) = Kcon(3)
                Kcon(5) = Kcon(3)
            End If

            Select Case Me.GENERALTYPE
                Case 0  'location
                    Return 0
                Case 1 ' = II-II strut
                    Select Case Me.ConnectEndItemType
                        Case 0
                            If EndConnectionItemTag = "-1" Then Return 5
                            Return 4
                        Case 1 ' = Slabs3d
                            If EndConnectionItemTag = "-1" Then Return 5
                            ' Reads the global Project3D rather than a parameter; volume-element
                            ' slabs give code 3, others give 1.
                            Dim I As Integer = Slab3D.ReturnIndexFromTag(Project3D.Slabs3D, EndConnectionItemTag)
                            If Project3D.Slabs3D(I).ModelAsVolumeElement Then
                                Return 3
                            Else
                                Return 1
                            End If
                        Case Else
                            Return 5
                    End Select

                Case 2,
                     3 'I--II
                    If EndConnectionItemTag = "-1" Then Return 5
                    Return 0

                Case 4 ' This is a vertical hinge 'connection with wales
                    If EndConnectionItemTag = "-1" Then Return 5
                    ' Overrides the fixity-based array, so type 4 is always fully fixed; type 5
                    ' keeps the hinge or fixity values set above.
                    Kcon = {90000000.0, 90000000.0, 90000000.0, 90000000.0, 90000000.0, 90000000.0}
                    Select Case Me.ConnectEndItemType
                        Case 3
                            Return 0
                        Case Else
                            Return 1
                    End Select

                Case 5
                    If EndConnectionItemTag = "-1" Then Return 5

                    Select Case Me.ConnectEndItemType
                        Case 3
                            Return 0
                        Case Else
                            Return 1
                    End Select

                Case Else
                    Return 5
            End Select
        End Function


        ''' <summary>
        ''' Type 1 returns the end tag only for item type 1; type 4 returns it unless the item type
        ''' is 3; both cases otherwise, type 5 and other types fall through to an empty tag.
        ''' </summary>
        Public Function getEndTagForFEM() As String
            Select Case Me.GENERALTYPE
                Case 0  'location
                    Return WL2_TAG
                Case 1 ' = II--II strut
                    Dim S As Integer = Me.ConnectEndItemType
                    Select Case S
                        Case 0
                            Return ""
                        Case 1
                            Return Me.EndConnectionItemTag
                    End Select
                    Return ""

                Case 2,
                     3 'I--II
                    Return EndConnectionItemTag

                Case 4
                    If Not (Me.ConnectEndItemType = 3) Then Return Me.EndConnectionItemTag

                    Dim NI As Integer = Project3D.WaleSegments(Me.WL1_Index).WP_Index
            End Select
            Return ""
        End Function



        ''' <summary>
        ''' The IsActive parameter is the caller's array, while Me.IsActive is the strut's own
        ''' field; the caller's array must be at least as long. Prestress values are taken from the
        ''' first active stage.
        ''' </summary>
        Public Sub getActivationPrestressFEM(ByRef IsActive() As Boolean, ByRef Prestress As Double, ByRef HasPrestress As Boolean)

            Dim i As Integer
            Dim I1 As Integer = -1

            For I = 0 To Me.IsActive.GetUpperBound(0)
                IsActive(I) = Me.IsActive(I)
                If I1 < 0 And IsActive(I) = True Then I1 = I
            Next I
            Dim Pr As SupportStageProperties

            ' With no active stage, or no properties for it, Prestress and HasPrestress keep
            ' whatever the caller passed.
            If I1 >= 0 Then
                Pr = Me.GetStageProperties(I1, True)
                If Not (Pr Is Nothing) Then
                    HasPrestress = Pr.IsPrestressed
                    Prestress = Pr.Prestress
                    Prestress = -Abs(Prestress) ' Prestress forces pull outwards
                End If
            End If


        End Sub


        ''' <summary>
        ''' Compares stage-0 start and end nodes of both struts; either strut lacking two nodes
        ''' gives False. The intersection point in NODi is discarded.
        ''' </summary>
        Public Shared Function ItemsIntersectPlan(ByRef S1 As Strut3DD, ByRef s2 As Strut3DD, ByRef P3 As Project3D_Deep) As Boolean
            Dim N1 As List(Of NODE) = S1.GetStartEndNodes(0, P3.NODES, P3.GeneralInfo, P3.WaleSegments, False, P3, False, False)
            Dim N2 As List(Of NODE) = s2.GetStartEndNodes(0, P3.NODES, P3.GeneralInfo, P3.WaleSegments, False, P3, False, False)
            If N1 Is Nothing Then Return False
            If N2 Is Nothing Then Return False
            If N1.Count < 2 Then Return False
            If N2.Count < 2 Then Return False
            Dim NODi As New NODE(False)

            If LineSegmentsIntesect(N1(0), N1(1), N2(0), N2(1), NODi) Then
                Return True
            End If

            Return False
        End Function
        ''' <summary>
        ''' Plan distance between the two start nodes, with -1 marking that either strut has no
        ''' usable node pair.
        ''' </summary>
        Public Shared Function DistanceStartPlanItems(ByRef S1 As Strut3DD, ByRef S2 As Strut3DD, ByRef P3 As Project3D_Deep) As Double
            Dim N1 As List(Of NODE) = S1.GetStartEndNodes(0, P3.NODES, P3.GeneralInfo, P3.WaleSegments, False, P3, False, False)
            Dim N2 As List(Of NODE) = S2.GetStartEndNodes(0, P3.NODES, P3.GeneralInfo, P3.WaleSegments, False, P3, False, False)
            If N1 Is Nothing Then Return -1
            If N2 Is Nothing Then Return -1
            If N1.Count < 2 Then Return -1
            If N2.Count < 2 Then Return -1
            Return Node_DistancePlan(N1(0), N2(0))
        End Function
        ''' <summary>
        ''' Returns positions in L of struts of type GENTYPE attached to the wale at either end; the
        ''' ElseIf adds each strut at most once.
        ''' </summary>
        Public Shared Function ReturnListFromCriteriaOnWaler(ByRef GENTYPE As Integer, ByRef MatchingWalerIndex As Integer, ByRef L As List(Of Strut3DD)) As List(Of Integer)

            Dim LF As New List(Of Integer)
            For I = 0 To L.Count - 1
                If L(I).GENERALTYPE = GENTYPE Then
                    If L(I).UseWaleN1 AndAlso L(I).WL1_Index = MatchingWalerIndex Then
                        LF.Add(I)
                    ElseIf L(I).UseWaleN2 AndAlso L(I).WL2_Index = MatchingWalerIndex Then
                        LF.Add(I)
                    End If
                End If
            Next
            Return LF
        End Function
        ''' <summary>
        ''' Sorts the caller's index list in place, then removes from the highest index down so
        ''' earlier removals don't shift later targets; e.g. {4, 1} removes item 4 then item 1. A
        ''' repeated index removes the item that slid into that position.
        ''' </summary>
        Public Shared Sub DeleteFromList(ByRef L As List(Of Strut3DD), ByRef iDEL As List(Of Integer))

            If iDEL Is Nothing Then Exit Sub
            If L Is Nothing Then Exit Sub
            If iDEL.Count = 0 Then Exit Sub
            If L.Count = 0 Then Exit Sub

            iDEL.Sort()
            For I = iDEL.Count - 1 To 0 Step -1
                L.RemoveAt(iDEL(I))
            Next
        End Sub

        ''' <summary>
        ''' Uses the strut's first active stage to get its endpoints and the projection Ni of pt
        ''' onto the strut. A negative distance or a projection outside the segment gives False;
        ''' otherwise the plan distance from Ni to pt must not exceed TOL.
        ''' </summary>
        Public Function IsWithinDistanceFromNodePlan(ByRef pt As MOD_NodeClass.NODE, ByRef P3 As Project3D_Deep, ByRef nST As Integer, Optional TOL As Double = 0.1) As Boolean

            Dim SI As List(Of Integer) = Me.ReturnListOfActiveStages(False, 0)
            If SI Is Nothing Then Return False
            If SI.Count = 0 Then Return False
            Dim II As Integer = SI(0)
            Dim DD As List(Of NODE) = Me.GetStartEndNodes(II, P3.NODES, P3.GeneralInfo, P3.WaleSegments, True, P3, False, False)
            Dim Ni As New NODE(False)
            If Me.ReturnDistanceFromStartNode(pt, P3, II, Ni) < 0 Then Return False
            If Not PointBelongsToLine(DD(0), DD(1), Ni, 6) Then Return False

            If Node_DistancePlan(Ni, pt) <= TOL Then Return True 'we expect the interesction to lie exactly on the line segment tagged
            Return False
        End Function

        ''' <summary>
        ''' Returns Nothing when the project has no struts, and an empty list when struts exist but
        ''' none is within TOL.
        ''' </summary>
        Public Shared Function ListWithinDistanceFromNodePlan(ByRef pt As MOD_NodeClass.NODE, ByRef P3 As Project3D_Deep, ByRef nST As Integer, Optional TOL As Double = 0.1) As List(Of Integer)
            If P3.Struts3D.Count = 0 Then Return Nothing
            Dim SI As New List(Of Integer)
            For I = 0 To P3.Struts3D.Count - 1
                If P3.Struts3D(I).IsWithinDistanceFromNodePlan(pt, P3, nST, TOL) Then
                    SI.Add(I)
                End If
            Next
            Return SI
        End Function

        ''' <summary>
        ''' Finds the connection matching this strut's tag and its WL1 wale tag. It returns Nothing
        ''' unless the first trim flag is set, and otherwise returns the untrimmed start and the
        ''' stub's fixed node.
        ''' </summary>
        Public Function GetStubStartEndCoordinate(ByRef P3 As Project3D_Deep) As List(Of NODE)
            Dim CN As SteelConnectionInstance = SteelConnectionInstance.ReturnMatch(P3.SteelConnections, Me.Tag, P3.WaleSegments(Me.WL1_Index).tag)
            Dim Nfix As New NODE(False)
            Dim N1 As New NODE(False)
            Dim N2 As New NODE(False)
            N1 = P3.NODES(Me.N1).Clone(False)
            If Me.N2 >= 0 Then N2 = P3.NODES(Me.N2).Clone(False)

            Dim ANGz1 As Double = 0
            Dim ANGz2 As Double = 0

            ' A type 4 strut uses the wale's horizontal angle at both ends.
            If Me.GENERALTYPE = 4 Then 'This is a wale so we'll use the rotation
                ANGz1 = P3.WaleSegments(Me.WL1_Index).GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, False)
                ANGz2 = ANGz1
            End If

            Dim X1, X2 As Boolean
            SetStartAndEndNodes(N1, N2, P3.NODES, ANGz1, ANGz2, P3.WallPerimeters, P3.WaleSegments, True, P3, X1, X2)
            If Not X1 Then Return Nothing

            Dim N3 As New NODE(False) 'if we have trimmmed
            Dim N4 As New NODE(False) 'if we have trimmmed

            ' N3 is filled only when a trim flag is set; otherwise it stays a default new node.
            If X1 Or X2 Then
                SetStartAndEndNodes(N3, N4, P3.NODES, ANGz1, ANGz2, P3.WallPerimeters, P3.WaleSegments, False, P3, False, False)
            End If

            Dim DH As Double = Node_DistancePlan(N1, N2)
            ' Beam type 3 fixes the stub at N1; otherwise Stub_L is converted by ConvDX and taken
            ' as a plan fraction, e.g. Stub_L = 0.5, ConvDX = 1 and DH = 5 put Nfix 10% of the way
            ' from N1 to N2.
            If CN.ConnectionBeamType = 3 Then
                Nfix.X = N1.X
                Nfix.Y = N1.Y
                Nfix.Z = N1.Z
            Else
                Nfix.X = N1.X + CN.Stub_L * P3.GeneralInfo.ConvDX / DH * (N2.X - N1.X)
                Nfix.Y = N1.Y + CN.Stub_L * P3.GeneralInfo.ConvDX / DH * (N2.Y - N1.Y)
                Nfix.Z = N1.Z + CN.Stub_L * P3.GeneralInfo.ConvDX / DH * (N2.Z - N1.Z)
            End If
            Return New List(Of NODE) From {N3.Clone(False), Nfix.Clone(False)}
        End Function

    End Class 'Strut3DD

End Module

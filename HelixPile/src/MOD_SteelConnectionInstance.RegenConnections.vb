' Keeps a project's steel strut-to-waler connections in step with its struts and waler segments.
' RegenAll and RegenOnlyChangedStrutConnections first prune connections whose strut or waler is
' gone or whose waler section no longer qualifies, resizing stiffeners on those kept. They then
' rebuild the start and end connection of each selected strut through SetFromWalerAndStrut.
' Connections are matched by the pair of strut tag and waler tag, so an existing instance is
' updated in place and a new one is appended. Each connection instance can also move its
' stiffeners and weld paths as one rigid body, and can drop strut welds that share a side.
Partial Module MOD_SteelConnectionInstance
    'Partial Class
    Partial Public Class SteelConnectionInstance
#Region "Properties"

#End Region

#Region "Transpose and Rotate"
        ''' <summary>
        ''' Each point is rotated about NREF first and then shifted by DX, DY, so the rotation pivot
        ''' is taken in the unmoved frame. Stiffener end nodes, stiffener paths, and strut,
        ''' connector and base plate weld paths all get the same transform, which keeps the
        ''' connection geometry rigid.
        ''' </summary>
        Public Sub TransposeAndRotate(ByRef DX As Double, ByRef DY As Double, ByRef NREF As NODE, ByRef THETArad As Double)
            For Each S In Stiffeners
                Rotate_Coordinates(S.N1.X, S.N1.Y, NREF.X, NREF.Y, THETArad)
                Rotate_Coordinates(S.N2.X, S.N2.Y, NREF.X, NREF.Y, THETArad)
                S.N1.X += DX
                S.N1.Y += DY
                S.N2.X += DX
                S.N2.Y += DY
                For Each N3 In S.Path
                    Rotate_Coordinates(N3.X, N3.Y, NREF.X, NREF.Y, THETArad)
                    N3.X += DX : N3.Y += DY
                Next
            Next

            For Each W In StrutWelds
                For Each N3 In W.Path
                    Rotate_Coordinates(N3.X, N3.Y, NREF.X, NREF.Y, THETArad)
                    N3.X += DX : N3.Y += DY
                Next
            Next

            For Each W In ConnectorWelds
                For Each N3 In W.Path
                    Rotate_Coordinates(N3.X, N3.Y, NREF.X, NREF.Y, THETArad)
                    N3.X += DX : N3.Y += DY
                Next
            Next

            For Each W In BasePlateWelds
                For Each N3 In W.Path
                    Rotate_Coordinates(N3.X, N3.Y, NREF.X, NREF.Y, THETArad)
                    N3.X += DX : N3.Y += DY
                Next
            Next

        End Sub


#End Region
#Region "Remove Duplicates"
        ''' <summary>
        ''' Keeps the first strut weld for each SideIndex and deletes later ones. Example: SideIndex
        ''' [1,2,1,3,2] becomes [1,2,3,2] at i=0, then [1,2,3] at i=1.
        ''' </summary>
        Public Sub RemoveDuplicateWelds()
            If StrutWelds.Count <= 1 Then Exit Sub

            Dim Sm As Integer = 0
LOOP_1:
            ' The For upper bound is fixed when the loop starts, so after any removal the loop
            ' restarts at i+1 with the shrunken Count.
            For i = Sm To StrutWelds.Count - 2
                Dim OK_TO_EXIT As Boolean = False

                ' Scanning j downward means RemoveAt never shifts an index that has not been
                ' checked yet.
                For j = StrutWelds.Count - 1 To (i + 1) Step -1
                    If StrutWelds(i).SideIndex = StrutWelds(j).SideIndex Then
                        StrutWelds.RemoveAt(j)
                        OK_TO_EXIT = True
                    End If
                Next
                If OK_TO_EXIT Then
                    Sm = i + 1
                    GoTo LOOP_1

                End If

            Next

        End Sub
#End Region
#Region "Size"
        ''' <summary>
        ''' Only a plain waler section, with WalerSectionType 0 and section Type 0, resizes the
        ''' stiffeners. Any exception is swallowed and leaves the stiffeners unchanged.
        ''' </summary>
        Public Sub ResetPlateSizes(ByRef P3 As Project3D_Deep)
            Try
                Dim CWL As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, WALER_TAG)
                If CWL.WalerSectionType = 0 Then
                    Dim WS As WaleSection = P3.WaleSections(CWL.WL_Index)
                    If WS.Type = 0 Then
                        ' Clear depth between the flanges. Example: D=12 and tf=0.5 give 11.
                        Dim D As Double = WS.BM.D - 2 * WS.BM.tf
                        ' Flange width less the web. Example: bf=8 and tw=0.5 give 7.5, which
                        ' BM.Type 0 halves to 3.75, the outstand on one side of the web.
                        Dim W As Double = WS.BM.bf - WS.BM.tw
                        If WS.BM.Type = 0 Then
                            'SINGLE SECTION...
                            W = 0.5 * W
                        End If

                        For Each ST In Stiffeners
                            ST.Width = D
                            ST.Height = W
                        Next

                    End If
                End If
            Catch ex As Exception
            End Try
        End Sub
#End Region

    End Class

    Partial Public Class SteelConnectionGenerator

#Region "Regen Connections"
        ''' <summary>
        ''' Prunes stale connections first so that the rebuild only adds missing ones, then
        ''' regenerates waler-to-waler connections last.
        ''' </summary>
        Public Shared Sub RegenAll(ByVal OptRegenWelds As Boolean, ByRef P3 As Project3D_Deep)
            RemoveNonMatchingConnections(P3.SteelConnections, P3.WaleSegments, P3.Struts3D)
            SetForAllStruts(P3.SteelConnections, P3.WaleSegments, P3.Struts3D, P3.WallPerimeters, Project3D.GeneralInfo, P3.NODES, P3.NODES_VAR, OptRegenWelds, P3)
            SetWalerToWalerConnections(P3.SteelConnections, P3)
        End Sub
        ''' <summary>
        ''' HasChanged is indexed in parallel with P3.Struts3D, and only flagged struts are rebuilt.
        ''' Waler-to-waler connections are not regenerated here.
        ''' </summary>
        Public Shared Sub RegenOnlyChangedStrutConnections(ByVal OptRegenWelds As Boolean, ByRef P3 As Project3D_Deep, ByRef HasChanged As List(Of Boolean))
            RemoveNonMatchingConnections(P3.SteelConnections, P3.WaleSegments, P3.Struts3D)
            Dim Sel As New List(Of Strut3DD)
            For i = 0 To HasChanged.Count - 1
                If HasChanged(i) Then
                    Sel.Add(P3.Struts3D(i))
                End If
            Next
            If Sel.Count > 0 Then SetForAllStruts(P3.SteelConnections, P3.WaleSegments, Sel, P3.WallPerimeters, Project3D.GeneralInfo, P3.NODES, P3.NODES_VAR, OptRegenWelds, P3)

        End Sub

        Public Shared Sub RemoveNonMatchingConnections(ByRef CL As List(Of SteelConnectionInstance), ByRef WLS As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD))
            Try
                If CL.Count = 0 Then Exit Sub
                ' Walks backward so that RemoveAt does not skip the next entry.
                For i = (CL.Count - 1) To 0 Step -1
                    With CL(i)
                        Dim CW As WaleSegment = Nothing
                        ' Type 0 links a strut to a waler. Type 1 uses STRUT_TAG as a second waler
                        ' segment tag. Other values go straight to resizing.
                        Select Case .STRUT_TAG_TYPE
                            Case 0
                                Dim CS As Strut3DD = Strut3DD.ReturnFromTag(S3, .STRUT_TAG)
                                CW = WaleSegment.ReturnFromTag(WLS, .WALER_TAG)
                                ' A connection is dropped when either tagged member is missing,
                                ' when the waler's WalerSectionType is not 0, or when its section
                                ' Type is 1. These are the same tests the rebuild uses before
                                ' adding a connection.
                                If CS Is Nothing Or CW Is Nothing Then
                                    CL.RemoveAt(i)
                                    GoTo SkipToNext
                                Else
                                    If CW.WalerSectionType = 0 Then
                                        Select Case Project3D.WaleSections(CW.WL_Index).Type
                                            Case 1
                                                CL.RemoveAt(i)
                                                GoTo SkipToNext
                                        End Select
                                    Else
                                        CL.RemoveAt(i)
                                        GoTo SkipToNext

                                    End If
                                End If
                            Case 1
                                Dim CW1 As WaleSegment = WaleSegment.ReturnFromTag(WLS, .STRUT_TAG)
                                CW = WaleSegment.ReturnFromTag(WLS, .WALER_TAG)
                                If CW1 Is Nothing Or CW Is Nothing Then
                                    CL.RemoveAt(i)
                                    GoTo SkipToNext
                                Else
                                    If CW.WalerSectionType = 0 Then
                                        Select Case Project3D.WaleSections(CW.WL_Index).Type
                                            Case 1
                                                CL.RemoveAt(i)
                                                GoTo SkipToNext
                                        End Select
                                    Else
                                        CL.RemoveAt(i)
                                        GoTo SkipToNext

                                    End If
                                End If
                        End Select
                        ' Only surviving connections reach this line, because every removal jumps
                        ' past it. Sizes come from the project's shared Project3D rather than a
                        ' passed-in project.
                        .ResetPlateSizes(Project3D)
SkipToNext:
                    End With
                Next

            Catch ex As Exception


            End Try

        End Sub
        Public Shared Sub SetForAllStruts(ByRef CL As List(Of SteelConnectionInstance), ByRef WLS As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD), ByRef WP As List(Of WallPerimeter), ByRef MyI As ProjectInformation, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByVal OptRegenWelds As Boolean, ByRef P3 As Project3D_Deep)

            ' Handles the start end and then the end end for each strut. The end call returns
            ' without changes unless the strut qualifies.
            For Each S In S3

                SetStartStrutConnection(CL, WLS, S, WP, MyI, NN, NV, OptRegenWelds, P3)
                SetEndStrutConnection(CL, WLS, S, WP, MyI, NN, NV, OptRegenWelds, P3)


            Next

        End Sub
        Public Shared Sub SetStartStrutConnection(ByRef CL As List(Of SteelConnectionInstance), ByRef WLS As List(Of WaleSegment), ByRef S As Strut3DD, ByRef WP As List(Of WallPerimeter), ByRef MyI As ProjectInformation, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByVal OptRegenWelds As Boolean, ByRef P3 As Project3D_Deep)

            ' The start end of a strut always refers to the waler at WL1_Index.
            Dim WALERTAG As String = WLS(S.WL1_Index).Tag 'Bit redundant to pass in walertag and waler segment...

            Dim C As SteelConnectionInstance = SteelConnectionInstance.ReturnMatch(CL, S.Tag, WALERTAG)
            Dim ExistedAlready As Boolean = False
            ' ExistedAlready is True only for a newly created instance, and it marks that instance
            ' to be appended once it has been configured.
            If C Is Nothing Then
                ExistedAlready = True
                C = New SteelConnectionInstance(P3.GeneralInfo, True)
            End If

            C.STRUT_TAG = S.Tag
            C.WALER_TAG = WALERTAG


            Dim CWL As WaleSegment = WLS(S.WL1_Index)
            ' A connection that fails this test is neither configured nor added. An existing match
            ' keeps its tags but is left otherwise as it was.
            If CWL.WalerSectionType = 0 AndAlso P3.WaleSections(CWL.WL_Index).Type <> 1 Then

                C.Z = CWL.Z

                ' True selects the strut's first node, and a matching existing instance is updated
                ' in place.
                SetFromWalerAndStrut(C, CWL, S, WP, NN, NV, True, True, WLS, MyI, OptRegenWelds, P3)
                If ExistedAlready Then CL.Add(C)

            End If
        End Sub
        Public Shared Sub SetEndStrutConnection(ByRef CL As List(Of SteelConnectionInstance), ByRef WLS As List(Of WaleSegment), ByRef S As Strut3DD, ByRef WP As List(Of WallPerimeter), ByRef MyI As ProjectInformation, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByVal OptRegenWelds As Boolean, ByRef P3 As Project3D_Deep)

            ' Only GENERALTYPE 0 struts that use a second waler get an end connection.
            If S.GENERALTYPE <> 0 Then Exit Sub
            If S.UseWaleN2 = False Then Exit Sub
            Dim WALERTAG As String = WLS(S.WL2_Index).Tag 'Bit pointless having this...
            Dim C As SteelConnectionInstance = SteelConnectionInstance.ReturnMatch(CL, S.Tag, WALERTAG)
            Dim ExistedAlready As Boolean = False
            If C Is Nothing Then
                ExistedAlready = True
                C = New SteelConnectionInstance(P3.GeneralInfo, True)
            End If

            Dim CWL As WaleSegment = WLS(S.WL2_Index)
            If CWL.WalerSectionType = 0 AndAlso P3.WaleSections(CWL.WL_Index).Type <> 1 Then

                ' False selects the strut's second node. Tags and Z are assigned after the
                ' geometry call here, the reverse of the start routine.
                SetFromWalerAndStrut(C, CWL, S, WP, NN, NV, False, True, WLS, MyI, OptRegenWelds, P3)
                C.STRUT_TAG = S.Tag
                C.WALER_TAG = WALERTAG
                C.Z = CWL.Z
                If ExistedAlready Then CL.Add(C)

            End If


        End Sub

        ''' <summary>
        ''' Rebuilds one existing connection from its stored WALER_TAG. It infers which strut end it
        ''' belongs to and then calls the full overload with the project's own lists.
        ''' </summary>
        Public Shared Sub SetFromWalerAndStrut(ByRef v As SteelConnectionInstance, ByRef S3 As Strut3DD, ByVal OptRegenWelds As Boolean, ByRef P3 As Project3D_Deep)

            'IF STRUT IS HALF LINK BEAM THEN WHICH WALER...
            Dim W As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, v.WALER_TAG)
            Dim USE_N1 As Boolean = True
            ' The second node is used only when the strut qualifies for an end connection and its
            ' WL2 segment carries this connection's waler tag. Otherwise the first node is
            ' assumed.
            If S3.GENERALTYPE = 0 AndAlso S3.UseWaleN2 AndAlso P3.WaleSegments(S3.WL2_Index).Tag = v.WALER_TAG Then USE_N1 = False

            ' The eighth argument is False here, whereas the strut regeneration path passes True.
            SetFromWalerAndStrut(v, W, S3, P3.WallPerimeters, P3.NODES, P3.NODES_VAR, USE_N1, False, P3.WaleSegments, Project3D.GeneralInfo, OptRegenWelds, P3)

        End Sub

#End Region

    End Class


End Module

' Fills the per-node length arrays Lux and Lb for one wall's beam-result nodes at stage MyN. There
' are three variants: soldier pile, continuous wall and combined wall. Each one collects the node
' indices of the supports on the wall, sorts them by node index, drops those past the stage's
' excavation node and appends that node as the last bracing level. Each node above excavation then
' gets the vertical span between the bracing levels around it, and nodes below get fixed values.
' If no supports are found, the span runs from EL(0) to the lower of the two ground surfaces.
' SetFromWallSegment3D builds Support objects from the wales, anchors and slabs matched to a 3D
' wall segment and hands them to SetFromWallType; the methods share the class fields n, Lux, Lb,
' i_SP, N_SP, nSP, iBase and tempY.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports DeepEx

Imports System.Math
Imports HelixPile.Mod_Math
Imports DeepEx.Mod_Math
Imports HelixPile.ModFileIO
Imports zedgraph
Imports HelixPile.DXF_FILE
Imports HelixPile.Mod_HPD_FileOps


Partial Module MOD_Walls

    Partial Public Class WallUnbracedLengthTemporary

        ' INPUT:
        ' Windex index / name of wall
        ' seg = wallSegment
        ' iWp wall perimeter index
        ' iSEg wall segment


        Public Sub SetFromWallResultsSoldierPile(ByRef MyW As WallBeamResults,
                                          ByRef MySP As List(Of Support),
                                          ByRef Windex As Integer, ByRef MyN As Integer, ByRef MyST As Stage,
                                                 ByRef LbWallSection As Double)
            ' Lux and Lb get one entry per result node (indices 0 to ND), and i_SP and N_SP are
            ' cleared so that the ReDim Preserve calls below rebuild them from scratch.
            n = MyW.ND
            ReDim Lux(n)
            ReDim Lb(n)
            i_SP = Nothing
            N_SP = Nothing

            Try
                For i = 0 To MySP.Count - 1
                    ' Or binds after AndAlso, so a support whose WallIndexEnd equals Windex is
                    ' taken whether or not it is active at stage MyN; any other support must be
                    ' active and have WallIndex equal to Windex.
                    If (MySP(i).IsActive(MyN) = True AndAlso MySP(i).WallIndex = Windex) Or (MySP(i).WallIndexEnd = Windex) Then
                        nSP = nSP + 1
                        ReDim Preserve i_SP(nSP)
                        ReDim Preserve N_SP(nSP)
                        ' i_SP holds the result-node index at the support elevation, found by
                        ' Find_iAtEL, and N_SP holds the support's position in MySP, so the sort
                        ' below can move each pair together.
                        i_SP(nSP) = Find_iAtEL(MyW, MySP(i).Z)
                        N_SP(nSP) = i
                    End If
                Next
            Catch ex As Exception
                ' Any failure while collecting sets nSP to -1, which sends the wall to the
                ' unsupported branch below.
                nSP = -1
            End Try

            Try
                ' Unsupported case: tempY is the lower of the last left-surface point and the
                ' first right-surface point. Example: EL(0)=0 and tempY=-4 give Lux=4 at every
                ' node with EL at or above -4, a span under 1 is raised to 1, and nodes below
                ' tempY get 1. Errors in this branch are swallowed and flow goes on to the
                ' supported path.
                If nSP < 0 Then
                    iBase = MyST.SurfaceL.GetUpperBound(0) ' base excavation
                    tempY = Math.Min(MyST.SurfaceL(iBase).Y, MyST.SurfaceR(0).Y)
                    For i = 0 To MyW.ND
                        If MyW.EL(i) >= tempY Then ' upper soil
                            Lux(i) = Math.Max(MyW.EL(0) - tempY, 1.0)
                            Lb(i) = LbWallSection
                        Else ' lower soil
                            Lux(i) = 1
                            Lb(i) = 1
                        End If
                    Next
                    Exit Sub
                End If
            Catch ex As Exception
            End Try

            ' sort to pile depths descending order
            For i = 0 To nSP
                ' Exchange sort on ascending i_SP that swaps N_SP in step, so i_SP(0) is the
                ' support node with the lowest index and the spans below can be walked in order
                ' from node 0.
                For j = i To nSP
                    If i_SP(i) > i_SP(j) Then
                        Dim tempi As Integer = i_SP(i)
                        Dim tempn As Integer = N_SP(i)
                        i_SP(i) = i_SP(j)
                        N_SP(i) = N_SP(j)
                        i_SP(j) = tempi
                        N_SP(j) = tempn
                    End If
                Next j
            Next i

            ' iExc(MyN) is the excavation node of this stage. The arrays are truncated just before
            ' the first support past it; if the first support is already past it, nSP becomes -1
            ' and both arrays become empty.
            iBase = MyW.iExc(MyN)

            For i = 0 To nSP
                If (i_SP(i) > iBase) Then
                    nSP = i - 1
                    ReDim Preserve i_SP(nSP)
                    ReDim Preserve N_SP(nSP)
                    Exit For
                End If
            Next i

            ' The excavation node is appended as the last bracing level, so the lowest span closes
            ' at excavation and nSP is at least 0 from here on. Only i_SP grows, so N_SP stays one
            ' entry shorter.
            nSP += 1
            ReDim Preserve i_SP(nSP)

            i_SP(nSP) = MyW.iExc(MyN)

            iBase = MyST.SurfaceL.GetUpperBound(0) ' base excavation
            tempY = Math.Min(MyST.SurfaceL(iBase).Y, MyST.SurfaceR(0).Y)
            Dim tempLu As Double
            Try
                ' The first span runs from EL(0) to the first bracing node.
                tempLu = MyW.EL(0) - MyW.EL(i_SP(0))
                iBase = 0
                For i = 0 To MyW.ND
                    ' oberhalb 
                    If i <= MyW.iExc(MyN) Then
                        '' below WaleIndex
                        Lux(i) = tempLu
                        Lb(i) = LbWallSection
                        ' The span switches one node after each bracing node, because Lux(i) is
                        ' written before this test. Example: with i_SP={5,12,20}, nodes 0–6 get
                        ' EL(0)-EL(5), nodes 7–13 get EL(5)-EL(12) and nodes 14–20 get
                        ' EL(12)-EL(20). When nSP=0 (excavation only), the first span is kept all
                        ' the way down.
                        If i > i_SP(iBase) And nSP > 0 Then
                            iBase = iBase + 1
                            tempLu = MyW.EL(i_SP(iBase - 1)) - MyW.EL(i_SP(iBase))
                        End If
                    Else ' unterhalb
                        ' Nodes below excavation get unit lengths before the floor below is
                        ' applied.
                        Lux(i) = 1 : Lb(i) = 1
                    End If
                    ' Both arrays are floored at LbWallSection, so a 0.5 span with
                    ' LbWallSection=0.8 becomes 0.8, and below excavation both become
                    ' LbWallSection if it exceeds 1.
                    Lux(i) = Max(Lux(i), LbWallSection)
                    Lb(i) = Max(Lb(i), LbWallSection)
                Next
            Catch ex As Exception
                ' If the span walk fails, one span from EL(0) to the excavation node is used for
                ' every node above excavation, and this path applies no LbWallSection floor.
                tempLu = MyW.EL(0) - MyW.EL(MyW.iExc(MyN))
                For i = 0 To MyW.ND
                    ' oberhalb 
                    If i <= MyW.iExc(MyN) Then
                        '' below WaleIndex
                        Lux(i) = tempLu : Lb(i) = LbWallSection
                    Else ' unterhalb
                        Lux(i) = 1 : Lb(i) = 1
                    End If
                Next
                Exit Sub
            End Try

        End Sub
        ''' <summary>
        ''' Uses the same collection, sort, truncation and span walk as the soldier-pile variant. On
        ''' the supported path, every node's Lb is LbBelowExcavation; LbAboveExcavation is read only
        ''' when no supports are found.
        ''' </summary>
        Public Sub SetFromWallResultsContinuousWall(ByRef MyW As WallBeamResults,
                                                  ByRef MySP As List(Of Support),
                                                  ByRef Windex As Integer, ByRef MyN As Integer, ByRef MyST As Stage,
                                            Optional LbBelowExcavation As Double = 0.01,
                                            Optional LbAboveExcavation As Double = 0.01)
            ' Lb always below excavation level 10 cm
            ' As Lux is used for both above and below EL excavation, one need to check if N_sp(1) <> 0 to define Lb below excavation
            ' if N_sp(1) = 0 (no supports below excavation then no lateral resistance.
            n = MyW.ND
            ReDim Lux(n)
            ReDim Lb(n)
            i_SP = Nothing
            N_SP = Nothing

            Try
                For i = 0 To MySP.Count - 1
                    If (MySP(i).IsActive(MyN) = True AndAlso MySP(i).WallIndex = Windex) Or (MySP(i).WallIndexEnd = Windex) Then
                        nSP = nSP + 1
                        ReDim Preserve i_SP(nSP)
                        ReDim Preserve N_SP(nSP)
                        i_SP(nSP) = Find_iAtEL(MyW, MySP(i).Z)
                        N_SP(nSP) = i
                    End If
                Next
            Catch ex As Exception
                nSP = -1
            End Try

            Try
                If nSP < 0 Then
                    iBase = MyST.SurfaceL.GetUpperBound(0) ' base excavation
                    tempY = Math.Min(MyST.SurfaceL(iBase).Y, MyST.SurfaceR(0).Y)
                    For i = 0 To MyW.ND
                        If MyW.EL(i) >= tempY Then ' upper soil
                            Lux(i) = Math.Max(MyW.EL(0) - tempY, 1.0)
                            ' Above ground the unsupported Lb is LbAboveExcavation; the floors
                            ' after the branch then raise it to at least LbBelowExcavation and
                            ' keep Lux at 1 or more.
                            Lb(i) = LbAboveExcavation
                        Else ' lower soil
                            Lux(i) = 1
                            Lb(i) = 1
                        End If
                        Lux(i) = Max(Lux(i), 1.0)
                        Lb(i) = Max(Lb(i), LbBelowExcavation)
                    Next
                    Exit Sub
                End If
            Catch ex As Exception
            End Try

            ' sort to pile depths descending order
            For i = 0 To nSP
                For j = i To nSP
                    If i_SP(i) > i_SP(j) Then
                        Dim tempi As Integer = i_SP(i)
                        Dim tempn As Integer = N_SP(i)
                        i_SP(i) = i_SP(j)
                        N_SP(i) = N_SP(j)
                        i_SP(j) = tempi
                        N_SP(j) = tempn
                    End If
                Next j
            Next i

            iBase = MyW.iExc(MyN)

            For i = 0 To nSP
                If (i_SP(i) > iBase) Then
                    nSP = i - 1
                    ReDim Preserve i_SP(nSP)
                    ReDim Preserve N_SP(nSP)
                    Exit For
                End If
            Next i

            nSP += 1
            ReDim Preserve i_SP(nSP)

            i_SP(nSP) = MyW.iExc(MyN)

            iBase = MyST.SurfaceL.GetUpperBound(0) ' base excavation
            tempY = Math.Min(MyST.SurfaceL(iBase).Y, MyST.SurfaceR(0).Y)
            Dim tempLu As Double
            Try
                tempLu = MyW.EL(0) - MyW.EL(i_SP(0))
                iBase = 0
                For i = 0 To MyW.ND
                    ' oberhalb 
                    If i <= MyW.iExc(MyN) Then
                        '' below WaleIndex
                        Lux(i) = tempLu
                        ' Lb stays LbBelowExcavation above excavation as well; only Lux follows
                        ' the span walk described for the soldier-pile variant.
                        Lb(i) = LbBelowExcavation
                        If i > i_SP(iBase) And nSP > 0 Then
                            iBase = iBase + 1
                            tempLu = MyW.EL(i_SP(iBase - 1)) - MyW.EL(i_SP(iBase))
                        End If
                    Else ' unterhalb
                        ' Below excavation only Lux is reset to 1; Lb keeps LbBelowExcavation, and
                        ' no final floor is applied to either array on this path.
                        Lux(i) = 1 : Lb(i) = LbBelowExcavation
                    End If
                Next
            Catch ex As Exception
                ' The fallback uses one span from EL(0) to the excavation node and keeps
                ' LbBelowExcavation at every node.
                tempLu = MyW.EL(0) - MyW.EL(MyW.iExc(MyN))
                For i = 0 To MyW.ND
                    ' oberhalb 
                    If i <= MyW.iExc(MyN) Then
                        '' below WaleIndex
                        Lux(i) = tempLu : Lb(i) = LbBelowExcavation
                    Else ' unterhalb
                        Lux(i) = 1 : Lb(i) = LbBelowExcavation
                    End If
                Next
                Exit Sub
            End Try

        End Sub
        ''' <summary>
        ''' Uses the same pipeline with Lb fixed at 0.01 on the supported path and Lux floored at 1
        ''' as each span is written.
        ''' </summary>
        Public Sub SetFromCombinedWall(ByRef MyWres As WallBeamResults,
                                          ByRef MySP As List(Of Support),
                                          ByRef Windex As Integer, ByRef MyN As Integer, ByRef MyST As Stage)
            n = MyWres.ND
            i_SP = Nothing
            N_SP = Nothing
            ReDim Lux(n)
            ReDim Lb(n)
            Try
                For i = 0 To MySP.Count - 1
                    If (MySP(i).IsActive(MyN) = True AndAlso MySP(i).WallIndex = Windex) Or (MySP(i).WallIndexEnd = Windex) Then
                        nSP = nSP + 1
                        ReDim Preserve i_SP(nSP)
                        ReDim Preserve N_SP(nSP)
                        i_SP(nSP) = Find_iAtEL(MyWres, MySP(i).Z)
                        N_SP(nSP) = i
                    End If
                Next
            Catch ex As Exception
                nSP = -1
            End Try

            Try
                If nSP < 0 Then
                    iBase = MyST.SurfaceL.GetUpperBound(0) ' base excavation
                    tempY = Math.Min(MyST.SurfaceL(iBase).Y, MyST.SurfaceR(0).Y)
                    For i = 0 To MyWres.ND
                        If MyWres.EL(i) >= tempY Then ' upper soil
                            Lux(i) = Math.Max(MyWres.EL(0) - tempY, 1.0)
                            ' Unsupported case: Lb is fixed at 0.01 above tempY, both arrays are 1
                            ' below it, and no later floor is applied.
                            Lb(i) = 0.01
                        Else ' lower soil
                            Lux(i) = 1
                            Lb(i) = 1
                        End If
                    Next
                    Exit Sub
                End If
            Catch ex As Exception
            End Try

            ' sort to pile depths descending order
            For i = 0 To nSP
                For j = i To nSP
                    If i_SP(i) > i_SP(j) Then
                        Dim tempi As Integer = i_SP(i)
                        Dim tempn As Integer = N_SP(i)
                        i_SP(i) = i_SP(j)
                        N_SP(i) = N_SP(j)
                        i_SP(j) = tempi
                        N_SP(j) = tempn
                    End If
                Next j
            Next i

            ' erase supports below excavation
            iBase = MyWres.iExc(MyN)
            For i = 0 To nSP
                If (i_SP(i) > iBase) Then
                    nSP = i - 1
                    ReDim Preserve i_SP(nSP)
                    ReDim Preserve N_SP(nSP)
                    Exit For
                End If
            Next i

            nSP += 1
            ReDim Preserve i_SP(nSP)

            i_SP(nSP) = MyWres.iExc(MyN)

            iBase = MyST.SurfaceL.GetUpperBound(0) ' base excavation
            tempY = Math.Min(MyST.SurfaceL(iBase).Y, MyST.SurfaceR(0).Y)
            Dim tempLu As Double
            Try
                tempLu = MyWres.EL(0) - MyWres.EL(i_SP(0))
                iBase = 0
                For i = 0 To MyWres.ND
                    ' oberhalb 
                    If i <= MyWres.iExc(MyN) Then
                        '' below WaleIndex
                        Lux(i) = Math.Max(tempLu, 1.0)
                        ' Lux was floored at 1 as it was written (a 0.6 span becomes 1.0), whereas
                        ' the catch path below writes tempLu unfloored.
                        Lb(i) = 0.01
                        If i > i_SP(iBase) And nSP > 0 Then
                            iBase = iBase + 1
                            tempLu = MyWres.EL(i_SP(iBase - 1)) - MyWres.EL(i_SP(iBase))
                        End If
                    Else ' unterhalb
                        ' Below excavation Lux is 1 and Lb keeps the fixed 0.01.
                        Lux(i) = 1 : Lb(i) = 0.01
                    End If
                Next
            Catch ex As Exception
                ' The fallback uses one span from EL(0) to the excavation node for every node
                ' above it.
                tempLu = MyWres.EL(0) - MyWres.EL(MyWres.iExc(MyN))
                For i = 0 To MyWres.ND
                    ' oberhalb 
                    If i <= MyWres.iExc(MyN) Then
                        '' below WaleIndex
                        Lux(i) = tempLu : Lb(i) = 0.01
                    Else ' unterhalb
                        Lux(i) = 1 : Lb(i) = 0.01
                    End If
                Next
                Exit Sub
            End Try

        End Sub

        ''' <summary>
        ''' Turns the wales, anchors and slabs attached to this wall segment at stage MyN into
        ''' Support objects, each with only a stage flag and an elevation set, and passes them to
        ''' SetFromWallType with wall index 0.
        ''' </summary>
        Public Sub SetFromWallSegment3D(ByRef MyWres As WallBeamResults,
                                              ByRef ST As Stage, ByRef MyN As Integer,
                                              ByRef seg As WallSegment, ByRef iWP As Integer, ByRef iSEG As Integer,
                                              ByRef P3 As Project3D_Deep, ByRef MyWsec As Wall)


            Dim MySP As New List(Of Support)
            Dim WS As New List(Of WaleSegment)

            ' zWall is the result point at the wall top; the wale and slab lookups use it, and
            ' ptsA and ptsB below are built from it.
            Dim zWall As New NODE(False)
            zWall.X = MyWres.x : zWall.Y = MyWres.y : zWall.Z = MyWres.Top
            Dim ptsWSeg As New List(Of NODE)
            ptsWSeg.Add(seg.GetStartVertexDX(P3.NODES, P3.NODES_VAR))
            ptsWSeg.Add(seg.GetEndVertexDX(P3.NODES, P3.NODES_VAR))
            ' ptsA and ptsB lie half the spacing S on either side of zWall along the segment
            ' direction theta. For example, S=2 and theta=0 give X-1 and X+1 at the same Y and Z,
            ' and the anchor lookup is given these two points.
            Dim theta = FindAnglefromX(ptsWSeg(0), ptsWSeg(1))
            Dim ptsA = New NODE(False) With {.X = zWall.X, .Y = zWall.Y, .Z = zWall.Z}
            Dim ptsB = New NODE(False) With {.X = zWall.X, .Y = zWall.Y, .Z = zWall.Z}
            MoveNode(ptsA, -MyWres.S * 0.5 * Cos(theta), -MyWres.S * 0.5 * Sin(theta))
            MoveNode(ptsB, MyWres.S * 0.5 * Cos(theta), MyWres.S * 0.5 * Sin(theta))
            Dim Swall As Double = MyWres.L

            ' Wale segments of perimeter iWP and segment iSEG matching this stage and point become
            ' the first supports.
            WS = WaleSegment.ReturnMatchingWallSegment(iWP, iSEG, P3.WaleSegments, True, MyN, seg, P3, zWall)

            ' supports
            Dim zsp As New List(Of Double)
            For Each w In WS
                Dim b As New Support
                ' ResizeStageInput(MyN) is called before IsActive(MyN) is set, and the support is
                ' marked active for stage MyN.
                b.ResizeStageInput(MyN)
                b.IsActive(MyN) = True
                b.Z = w.Z
                ' zsp collects the wale elevations and is passed to the anchor and slab lookups.
                MySP.Add(b) : zsp.Add(w.Z)
            Next
            ' anchors
            Dim MyAnc As New List(Of Anchor3D)
            ' Each matched anchor gives a support at the elevation returned by GetStartElev.
            MyAnc.AddRange(Anchor3D.ReturnListMatchingOnWallSegment(P3.Anchors3D, 3, "", MyN, seg, ptsA, ptsB, P3, True, zsp))
            For Each w In MyAnc
                Dim b As New Support
                b.ResizeStageInput(MyN)
                b.IsActive(MyN) = True
                b.Z = w.GetStartElev(P3.DesignSections, P3.NODES, 0, P3.WaleSegments, P3.WallPerimeters, False, P3)
                MySP.Add(b)
            Next
            ' slabs
            Dim ms As List(Of Slab3D) = Slab3D.ReturnListOfAttachedSlabsToWallSegment(MyN, P3.Slabs3D, zWall, theta, Swall, True, zsp, P3)
            ' Each slab attached at this point, direction and length L gives a support at the
            ' slab's Z.
            For Each w In ms
                Dim b As New Support
                b.ResizeStageInput(MyN)
                b.IsActive(MyN) = True
                b.Z = w.Z
                MySP.Add(b)
            Next
            ' wall results to soldier pile
            SetFromWallType(MyWres, MySP, 0, MyN, ST, MyWsec)
        End Sub

    End Class

    ''' <summary>
    ''' Plain value holder with no logic; because it is a Structure, its two array fields stay
    ''' Nothing until a caller assigns them.
    ''' </summary>
    Public Structure IntersectionSpanResult
        Public HasIntersections As Boolean
        Public MainPileSpacing As Double
        Public NumberOfSecondaryPiles As Integer
        Public NumberOfIntersections As Integer
        Public FirstIntersectionX As Double
        Public LastIntersectionX As Double
        Public DistanceBetweenFirstAndLast As Double
        Public IntersectionPoints() As Double
        Public OverlapDepths() As Double
        Public AverageOverlapDepth As Double
        Public MaxOverlapDepth As Double
    End Structure

End Module

' Writes one pile of a pile group as an OpenSees Tcl model, and the commands that dump its
' results, to the file opened as number 1 by the caller. ModelTclPilegroup emits, in order: soil
' p-y materials per node, PZ and plate materials, optional nonlinear pile materials and sections,
' nodes, fixities, zero-length soil elements, the geometric transformation and the beam elements.
' It then advances the caller's ByRef material and section id counters so the next pile starts on
' fresh ids. The Recorders subs emit Tcl loops over this pile's node and element id ranges, so
' they read the same lists and belong after the model is written.
Option Explicit On
Imports System.Numerics
Imports OpenTK
Imports OpenTK.Mathematics
Imports SAP2000v1
Imports HelixPile.MOD_Helical
Imports HelixPile.MOD_soil
Imports HelixPile.MOD_pySoilElements
Imports HelixPile.MOD_structuralElements
Imports Word = Microsoft.Office.Interop.Word
Imports MathNet.Numerics
Imports MathNet.Numerics.RootFinding
Imports System.Math
Imports HelixPile.Plot_Functions
Imports HelixPile.MOD_OpenSees
Imports DataTable = System.Data.DataTable
Imports HelixPile.GlobalVariables
Imports HelixPile.MOD_HelicalSmallFunctions


Partial Module MOD_PyPile
    Partial Public Class PyPile

        ''' <summary>
        ''' Returns the id of PileNodes(0) as an untyped Object. matid and sectionid are base
        ''' offsets on entry and are advanced on exit. FS_RES scales soil resistance: 1 leaves the
        ''' p-y curves unscaled, and any other value divides them through kmulti.
        ''' </summary>
        Public Function ModelTclPilegroup(ByRef pile As Helical_Pile, ByRef matid As Integer, ByRef sectionid As Integer, ByRef geotrid As Integer, ByRef FS_RES As Double)
            ' The two halves differ only in the extra kmulti factor given to MaterialRecorder; any
            ' change to the id scheme or the arguments must be made in both halves.
            If FS_RES = 1 Then
                If UseSoilPropertiesFromStressPoints = True Then
                    ' Each node i owns two material ids: matid+2(i-1)+1 for the x curve and
                    ' matid+2(i-1)+2 for the y curve. With matid=100, node 1 gets 101/102 and node
                    ' 3 gets 105/106. The PYElements loop below relies on these same ids.
                    For i = 1 To PileNodes.Count
                        ' Only nodes at or below Depth0 get soil materials here; the PYElements
                        ' loop uses the same test to choose a zero-length element over a plain
                        ' spring.
                        If PileNodes(i - 1).z <= Depth0 Then
                            If lateralinfo.UsePYmultipliers Then
                                ' Distance in the x-z plane from the pile head (pile.X, pile.Z) to
                                ' the node, so it measures along an inclined pile. Head at (0,0)
                                ' and node at x=3, z=-4 give a depth of 5. The multiplier tables
                                ' are looked up at this distance.
                                Dim depth = Sqrt((-PileNodes(i - 1).z + pile.Z) ^ 2 + (-PileNodes(i - 1).x + pile.X) ^ 2)
                                ' lateralinfo supplies the x-direction p and y multipliers and
                                ' lateralinfoY supplies the y-direction ones, each looked up at
                                ' the same depth.
                                SoilLayersBySTP(i - 1).MaterialRecorder(matid + 2 * (i - 1) + 1, PileNodes(i - 1).z, PileNodes(i - 1).Dx, PileNodes(i - 1).ProjectionLength, thetaSign * theta, lateralinfo.ReturnPYmultsAtDepth(depth).p, lateralinfo.ReturnPYmultsAtDepth(depth).y)
                                SoilLayersBySTP(i - 1).MaterialRecorder(matid + 2 * (i - 1) + 2, PileNodes(i - 1).z, PileNodes(i - 1).Dy, PileNodes(i - 1).ProjectionLength, thetaSign * theta, lateralinfoY.ReturnPYmultsAtDepth(depth).p, lateralinfoY.ReturnPYmultsAtDepth(depth).y)
                            Else
                                SoilLayersBySTP(i - 1).MaterialRecorder(matid + 2 * (i - 1) + 1, PileNodes(i - 1).z, PileNodes(i - 1).Dx, PileNodes(i - 1).ProjectionLength, thetaSign * theta)
                                SoilLayersBySTP(i - 1).MaterialRecorder(matid + 2 * (i - 1) + 2, PileNodes(i - 1).z, PileNodes(i - 1).Dy, PileNodes(i - 1).ProjectionLength, thetaSign * theta)
                            End If
                        End If
                    Next i
                Else
                    If lateralinfo.UsePYmultipliers Then
                        For i = 1 To PileNodes.Count
                            For J = 1 To SoilLayers.Count
                                ' Picks the first layer whose top zi is at or above the node and
                                ' whose bottom zf is strictly below it. A node exactly on a
                                ' boundary goes to the upper layer. A node outside every layer
                                ' gets no material.
                                If SoilLayers(J - 1).zi >= PileNodes(i - 1).z And PileNodes(i - 1).z > SoilLayers(J - 1).zf Then
                                    Dim depth = Sqrt((-PileNodes(i - 1).z + pile.Z) ^ 2 + (-PileNodes(i - 1).x + pile.X) ^ 2)
                                    SoilLayers(J - 1).MaterialRecorder(matid + 2 * (i - 1) + 1, PileNodes(i - 1).z, PileNodes(i - 1).Dx, PileNodes(i - 1).ProjectionLength, thetaSign * theta, lateralinfo.ReturnPYmultsAtDepth(depth).p, lateralinfo.ReturnPYmultsAtDepth(depth).y)
                                    SoilLayers(J - 1).MaterialRecorder(matid + 2 * (i - 1) + 2, PileNodes(i - 1).z, PileNodes(i - 1).Dy, PileNodes(i - 1).ProjectionLength, thetaSign * theta, lateralinfoY.ReturnPYmultsAtDepth(depth).p, lateralinfoY.ReturnPYmultsAtDepth(depth).y)
                                    ' Stops at the first matching layer so a node never writes its
                                    ' material ids twice.
                                    Exit For
                                End If
                            Next J
                        Next i
                    Else
                        For i = 1 To PileNodes.Count
                            For J = 1 To SoilLayers.Count
                                If SoilLayers(J - 1).zi >= PileNodes(i - 1).z And PileNodes(i - 1).z > SoilLayers(J - 1).zf Then
                                    SoilLayers(J - 1).MaterialRecorder(matid + 2 * (i - 1) + 1, PileNodes(i - 1).z, PileNodes(i - 1).Dx, PileNodes(i - 1).ProjectionLength, thetaSign * theta)
                                    SoilLayers(J - 1).MaterialRecorder(matid + 2 * (i - 1) + 2, PileNodes(i - 1).z, PileNodes(i - 1).Dy, PileNodes(i - 1).ProjectionLength, thetaSign * theta)
                                    Exit For
                                End If
                            Next J
                        Next i
                    End If
                End If
            Else
                ' FS_RES=2 gives kmulti=0.5, halving the p multiplier (or the sole multiplier when
                ' p-y multipliers are off). The y multiplier is left untouched.
                Dim kmulti = 1.0 / FS_RES
                If UseSoilPropertiesFromStressPoints = True Then
                    For i = 1 To PileNodes.Count
                        If PileNodes(i - 1).z <= Depth0 Then
                            If lateralinfo.UsePYmultipliers Then
                                Dim depth = Sqrt((-PileNodes(i - 1).z + pile.Z) ^ 2 + (-PileNodes(i - 1).x + pile.X) ^ 2)
                                SoilLayersBySTP(i - 1).MaterialRecorder(matid + 2 * (i - 1) + 1, PileNodes(i - 1).z, PileNodes(i - 1).Dx, PileNodes(i - 1).ProjectionLength, thetaSign * theta, kmulti * lateralinfo.ReturnPYmultsAtDepth(depth).p, lateralinfo.ReturnPYmultsAtDepth(depth).y)
                                SoilLayersBySTP(i - 1).MaterialRecorder(matid + 2 * (i - 1) + 2, PileNodes(i - 1).z, PileNodes(i - 1).Dy, PileNodes(i - 1).ProjectionLength, thetaSign * theta, kmulti * lateralinfoY.ReturnPYmultsAtDepth(depth).p, lateralinfoY.ReturnPYmultsAtDepth(depth).y)
                            Else
                                ' Without p-y multipliers, kmulti is passed alone as the single
                                ' scaling argument.
                                SoilLayersBySTP(i - 1).MaterialRecorder(matid + 2 * (i - 1) + 1, PileNodes(i - 1).z, PileNodes(i - 1).Dx, PileNodes(i - 1).ProjectionLength, thetaSign * theta, kmulti)
                                SoilLayersBySTP(i - 1).MaterialRecorder(matid + 2 * (i - 1) + 2, PileNodes(i - 1).z, PileNodes(i - 1).Dy, PileNodes(i - 1).ProjectionLength, thetaSign * theta, kmulti)
                            End If
                        End If
                    Next i
                Else
                    If lateralinfo.UsePYmultipliers Then
                        For i = 1 To PileNodes.Count
                            For J = 1 To SoilLayers.Count
                                If SoilLayers(J - 1).zi >= PileNodes(i - 1).z And PileNodes(i - 1).z > SoilLayers(J - 1).zf Then
                                    Dim depth = Sqrt((-PileNodes(i - 1).z + pile.Z) ^ 2 + (-PileNodes(i - 1).x + pile.X) ^ 2)
                                    SoilLayers(J - 1).MaterialRecorder(matid + 2 * (i - 1) + 1, PileNodes(i - 1).z, PileNodes(i - 1).Dx, PileNodes(i - 1).ProjectionLength, thetaSign * theta, kmulti * lateralinfo.ReturnPYmultsAtDepth(depth).p, lateralinfo.ReturnPYmultsAtDepth(depth).y)
                                    SoilLayers(J - 1).MaterialRecorder(matid + 2 * (i - 1) + 2, PileNodes(i - 1).z, PileNodes(i - 1).Dy, PileNodes(i - 1).ProjectionLength, thetaSign * theta, kmulti * lateralinfoY.ReturnPYmultsAtDepth(depth).p, lateralinfoY.ReturnPYmultsAtDepth(depth).y)
                                    Exit For
                                End If
                            Next J
                        Next i
                    Else
                        For i = 1 To PileNodes.Count
                            For J = 1 To SoilLayers.Count
                                If SoilLayers(J - 1).zi >= PileNodes(i - 1).z And PileNodes(i - 1).z > SoilLayers(J - 1).zf Then
                                    SoilLayers(J - 1).MaterialRecorder(matid + 2 * (i - 1) + 1, PileNodes(i - 1).z, PileNodes(i - 1).Dx, PileNodes(i - 1).ProjectionLength, thetaSign * theta, kmulti)
                                    SoilLayers(J - 1).MaterialRecorder(matid + 2 * (i - 1) + 2, PileNodes(i - 1).z, PileNodes(i - 1).Dy, PileNodes(i - 1).ProjectionLength, thetaSign * theta, kmulti)
                                    Exit For
                                End If
                            Next J
                        Next i
                    End If
                End If
            End If


            ' Starts at the second node, so PZElements(0) writes no material here; the element
            ' loop below skips it with the same bound.
            For i = 2 To PileNodes.Count
                PZElements(i - 1).recordUniaxialMaterials()
            Next i

            For i = 1 To PZPlateElements.Count
                PZPlateElements(i - 1).recordUniaxialMaterials()
            Next i

            ' Pile materials and sections are written only for a nonlinear pile. Material ids are
            ' offset by matid and section ids by sectionid+i, so they follow this pile's id block.
            If lateralinfo.NonLinearPile Then
                For i = 1 To materials.Count
                    materials(i - 1).printmaterial(matid + materials(i - 1).id)
                Next i
                For i = 1 To PileSections.Count
                    PileSections(i - 1).SectionRecorder(sectionid + i)
                Next i
            End If

            'Pile Nodes
            For i = 1 To PileNodes.Count
                PileNodes(i - 1).recordNode3D()
            Next i
            For i = 1 To restrictedNodes.Count
                restrictedNodes(i - 1).recordNode3D()
            Next i

            ' Restricted nodes are fixed in all six degrees of freedom.
            For i = 1 To restrictedNodes.Count
                restrictedNodes(i - 1).recordfixity3D(1, 1, 1, 1, 1, 1)
            Next i
            ' The first pile node restrains only its sixth degree of freedom.
            PileNodes(0).recordfixity3D(0, 0, 0, 0, 0, 1)

            For i = 1 To PYElements.Count
                ' PYElements(i-1) is paired with PileNodes(i-1) and with the material ids written
                ' above, so the three lists must stay index-aligned.
                If PileNodes(i - 1).z <= Depth0 Then
                    PYElements(i - 1).recordZeroElement3D(matid + 2 * (i - 1) + 1, matid + 2 * (i - 1) + 2, theta, planAngle)
                Else 'this is a spring
                    PYElements(i - 1).recordZeroSpring3D(theta, planAngle)
                End If
            Next i


            For i = 2 To PileNodes.Count
                If PZElements(i - 1).enable Then
                    ' Each enabled PZ or plate element uses its own matId, acting in direction 3.
                    PZElements(i - 1).recordZeroElement(PZElements(i - 1).matId, 3, theta, planAngle)
                End If
            Next i

            For i = 1 To PZPlateElements.Count
                If PZPlateElements(i - 1).enable Then
                    PZPlateElements(i - 1).recordZeroElement(PZPlateElements(i - 1).matId, 3, theta, planAngle)
                End If
            Next i

            '3. geometric transformation
            Dim linearorNOT = "Linear"
            ' The choice of PDelta or Linear decides whether the beam elements include
            ' second-order effects.
            If lateralinfo.IncludePdeltaEffects = True Then linearorNOT = "PDelta"

            ' The vecxz vector is (-sin a, cos a, 0), with planAngle a in degrees. planAngle=90
            ' gives roughly (-1, 0, 0). The zero case prints the same direction as the formula
            ' gives at 0.
            If planAngle = 0 Then
                PrintLine(1, "geomTransf " & linearorNOT & " " & geotrid & " 0 1 0")
            Else
                PrintLine(1, "geomTransf " & linearorNOT & " " & geotrid & " " & -Sin(planAngle / 360 * 2 * Math.PI) & " " & Cos(planAngle / 360 * 2 * Math.PI) & " 0")
            End If

            For i = 1 To PileElements.Count 'Pile Elements
                ' Turns the element's stored section id back into an index in PileSections by
                ' subtracting the base sectionid, clamping negatives to 0. This uses the base
                ' value, before it is advanced below.
                PileElements(i - 1).recordElement3D(PileSections(Math.Max(PileElements(i - 1).sectionId - sectionid, 0)), geotrid)
            Next i
            ' Advancing the ByRef counters reserves this pile's id block. With 10 nodes and 2
            ' plates, matid grows by 2+30=32, covering the two p-y ids per node plus the remaining
            ' per-node and per-plate ids.
            sectionid += PileSections.Count
            matid += PZPlateElements.Count + 3 * PileNodes.Count
            Return PileNodes(0).id
        End Function
        ''' <summary>
        ''' The emitted loops run from the first to the last id inclusive (i &lt; last+1), so they
        ''' assume this pile's node and element ids are consecutive and ascending. Each file is
        ''' opened in w+ mode, so every run overwrites it.
        ''' </summary>
        Public Sub RecordersTclPileroup(ByRef index As String)
            PrintLine(1, "set Disp  [ open " & Chr(34) & "disp" & index & ".txt" & Chr(34) & " w+]")
            ' The bounds are fixed into the script as numbers when it is written; only $i varies
            ' at Tcl run time.
            PrintLine(1, "for {set i " & PileNodes(0).id & "} {$i < " & PileNodes(PileNodes.Count - 1).id + 1 & "} {incr i} {")
            PrintLine(1, "puts $Disp [nodeDisp $i]")
            PrintLine(1, "}")
            PrintLine(1, "close $Disp")

            PrintLine(1, "set stressPile  [ open " & Chr(34) & "stressPile" & index & ".txt" & Chr(34) & " w+]")
            PrintLine(1, "for {set i " & PileElements(0).id & "} {$i < " & PileElements(PileElements.Count - 1).id + 1 & "} {incr i} {")
            PrintLine(1, "puts $stressPile [eleResponse $i  localForces]")
            PrintLine(1, "}")
            PrintLine(1, "close $stressPile")

            PrintLine(1, "set stressPY  [ open " & Chr(34) & "StressPY" & index & ".txt" & Chr(34) & " w+]")
            PrintLine(1, "for {set i " & PYElements(0).id & "} {$i < " & PYElements(PYElements.Count - 1).id + 1 & "} {incr i} {")
            PrintLine(1, "puts $stressPY [eleResponse $i  localForces]")
            PrintLine(1, "}")
            PrintLine(1, "close $stressPY")

        End Sub
        Public Sub RecordersTclPileroupdyn(ByRef index As String)
            ' $tid is left unexpanded for Tcl to resolve at run time, so each dynamic step can
            ' write its own file. That variable must be set in the script before these lines run.
            PrintLine(1, "set Disp  [ open " & Chr(34) & "disp" & index & "dyn$tid.txt" & Chr(34) & " w+]")
            PrintLine(1, "for {set i " & PileNodes(0).id & "} {$i < " & PileNodes(PileNodes.Count - 1).id + 1 & "} {incr i} {")
            PrintLine(1, "puts $Disp [nodeDisp $i]")
            PrintLine(1, "}")
            PrintLine(1, "close $Disp")

            PrintLine(1, "set stressPile  [ open " & Chr(34) & "stressPile" & index & "dyn$tid.txt" & Chr(34) & " w+]")
            PrintLine(1, "for {set i " & PileElements(0).id & "} {$i < " & PileElements(PileElements.Count - 1).id + 1 & "} {incr i} {")
            PrintLine(1, "puts $stressPile [eleResponse $i  localForces]")
            PrintLine(1, "}")
            PrintLine(1, "close $stressPile")

            PrintLine(1, "set stressPY  [ open " & Chr(34) & "StressPY" & index & "dyn$tid.txt" & Chr(34) & " w+]")
            PrintLine(1, "for {set i " & PYElements(0).id & "} {$i < " & PYElements(PYElements.Count - 1).id + 1 & "} {incr i} {")
            PrintLine(1, "puts $stressPY [eleResponse $i  localForces]")
            PrintLine(1, "}")
            PrintLine(1, "close $stressPY")
        End Sub
        ''' <summary>
        ''' Same as the static recorders but without the p-y element forces, writing only node
        ''' displacements and pile element forces.
        ''' </summary>
        Public Sub RecordersTclPileroupFEM(ByRef index As String)
            PrintLine(1, "set Disp  [ open " & Chr(34) & "disp" & index & ".txt" & Chr(34) & " w+]")
            PrintLine(1, "for {set i " & PileNodes(0).id & "} {$i < " & PileNodes(PileNodes.Count - 1).id + 1 & "} {incr i} {")
            PrintLine(1, "puts $Disp [nodeDisp $i]")
            PrintLine(1, "}")
            PrintLine(1, "close $Disp")

            PrintLine(1, "set stressPile  [ open " & Chr(34) & "stressPile" & index & ".txt" & Chr(34) & " w+]")
            PrintLine(1, "for {set i " & PileElements(0).id & "} {$i < " & PileElements(PileElements.Count - 1).id + 1 & "} {incr i} {")
            PrintLine(1, "puts $stressPile [eleResponse $i  localForces]")
            PrintLine(1, "}")
            PrintLine(1, "close $stressPile")
        End Sub
        Public Sub RecordersTclPileroupEigen(ByRef eigenmode As Integer, ByRef index As String)
            ' Writes one file per mode and pile, named from eigenmode and index. The loop prints
            ' each node's eigenvector for that mode, so the eigen analysis must run in the script
            ' before these lines.
            PrintLine(1, "set eigen  [ open " & Chr(34) & "eigen" & eigenmode & "pile" & index & ".txt" & Chr(34) & " w+]")
            PrintLine(1, "for {set i " & PileNodes(0).id & "} {$i < " & PileNodes(PileNodes.Count - 1).id + 1 & "} {incr i} {")
            PrintLine(1, "puts $eigen [ nodeEigenvector  $i " & eigenmode & " ]")
            PrintLine(1, "}")
            PrintLine(1, "close $eigen")

        End Sub

    End Class

End Module

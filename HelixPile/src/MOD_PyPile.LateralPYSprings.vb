' Builds lateral p-y spring curves for the pile nodes and writes Tcl script text for OpenSees
' loads and a transient analysis. getLateralPYsprings takes soil for each node from one of two
' sources: stress-point soils in SoilLayersBySTP, indexed in step with PileNodes, or the first
' layer in SoilLayers whose zi..zf range holds the node depth. It has that soil's
' MaterialRecorderDeepFEM fill the shared P and Y arrays, then copies them into PYresponse objects
' through createPYres. When FS_RES is not exactly 1, the P multiplier is scaled by 1/FS_RES.
' TCLloads and recordDynamicANalysis print to file number 1, which must already be open. The
' output commands assume nodes and p-y elements are tagged from 1 and pile elements are tagged
' right after the p-y elements.
Imports STDeepFEM
Imports HelixPile.MOD_HelicalPileResults


Partial Module MOD_PyPile
    Partial Public Class PyPile



#Region "OpenSees TCLGen"


        ''' <summary>
        ''' Returns one PYresponse per node with z &lt;= Depth0, in PileNodes order. Each
        ''' MaterialRecorderDeepFEM call overwrites P and Y, and createPYres copies their values
        ''' before the next node is processed.
        ''' </summary>
        Public Function getLateralPYsprings(ByRef pile As MOD_Helical.Helical_Pile, ByRef FS_RES As Double) As PYresponse()
            Dim PYresponses = New List(Of PYresponse)
            Dim P() As Object
            Dim Y() As Object
            If FS_RES = 1 Then
                ' In this path SoilLayersBySTP(i - 1) pairs with PileNodes(i - 1), so the list
                ' needs at least as many entries as there are nodes.
                If UseSoilPropertiesFromStressPoints Then

                    For i = 1 To PileNodes.Count
                        If PileNodes(i - 1).z <= Depth0 Then
                            If lateralinfo.UsePYmultipliers Then
                                Dim DPY As Double ' Distance from pile
                                ' DPY is the distance in the x-z plane from the node to the pile's
                                ' X and Z. A node at x=0, z=-3 and a pile at X=4, Z=0 give
                                ' sqrt(3^2 + 4^2) = 5. The P and y multipliers are looked up by
                                ' this distance.
                                DPY = ((-PileNodes(i - 1).z + pile.Z) ^ 2 + (-PileNodes(i - 1).x + pile.X) ^ 2) ^ 0.5
                                SoilLayersBySTP(i - 1).MaterialRecorderDeepFEM(P, Y, 0, PileNodes(i - 1).z, PileNodes(i - 1).Dx, PileNodes(i - 1).ProjectionLength, thetaSign * theta, lateralinfo.ReturnPYmultsAtDepth(DPY).P, lateralinfo.ReturnPYmultsAtDepth(DPY).y)
                            Else
                                ' With multipliers off, the call passes no multiplier arguments.
                                SoilLayersBySTP(i - 1).MaterialRecorderDeepFEM(P, Y, 0, PileNodes(i - 1).z, PileNodes(i - 1).Dx, PileNodes(i - 1).ProjectionLength, thetaSign * theta)
                            End If
                            If PileNodes(i - 1).z <= Depth0 Then
                                PYresponses.Add(createPYres(PileNodes(i - 1).z, P, Y))
                            End If
                        End If
                    Next
                Else
                    If lateralinfo.UsePYmultipliers Then


                        For i = 1 To PileNodes.Count

                            For j = 1 To SoilLayers.Count
                                ' A node matches the layer whose upper bound zi is at or above it
                                ' and whose lower bound zf is strictly below it. For a layer with
                                ' zi=0 and zf=-5, a node at exactly -5 falls to the next layer.
                                ' Exit For keeps the first match only.
                                If SoilLayers(j - 1).zi >= PileNodes(i - 1).z And PileNodes(i - 1).z > SoilLayers(j - 1).zf Then
                                    Dim DPY As Double ' Distance from pile
                                    DPY = ((-PileNodes(i - 1).z + pile.Z) ^ 2 + (-PileNodes(i - 1).x + pile.X) ^ 2) ^ 0.5
                                    SoilLayers(j - 1).MaterialRecorderDeepFEM(P, Y, 0, PileNodes(i - 1).z, PileNodes(i - 1).Dx, PileNodes(i - 1).ProjectionLength, thetaSign * theta, lateralinfo.ReturnPYmultsAtDepth(DPY).P, lateralinfo.ReturnPYmultsAtDepth(DPY).y)
                                    Exit For
                                End If
                            Next
                            ' Every node runs the layer search, but only nodes at or above Depth0
                            ' add a response.
                            If PileNodes(i - 1).z <= Depth0 Then
                                PYresponses.Add(createPYres(PileNodes(i - 1).z, P, Y))
                            End If

                        Next
                    Else
                        For i = 1 To PileNodes.Count


                            For j = 1 To SoilLayers.Count
                                If SoilLayers(j - 1).zi >= PileNodes(i - 1).z And PileNodes(i - 1).z > SoilLayers(j - 1).zf Then
                                    SoilLayers(j - 1).MaterialRecorderDeepFEM(P, Y, 0, PileNodes(i - 1).z, PileNodes(i - 1).Dx, PileNodes(i - 1).ProjectionLength, thetaSign * theta)
                                    Exit For

                                End If
                            Next
                            If PileNodes(i - 1).z <= Depth0 Then
                                PYresponses.Add(createPYres(PileNodes(i - 1).z, P, Y))
                            End If
                        Next
                    End If
                End If
            Else
                ' For example, FS_RES = 1.5 gives Factor of about 0.667, so resistance is reduced
                ' while displacements stay unscaled.
                Dim Factor = 1 / FS_RES
                If UseSoilPropertiesFromStressPoints Then

                    For i = 1 To PileNodes.Count
                        If PileNodes(i - 1).z <= Depth0 Then
                            If lateralinfo.UsePYmultipliers Then
                                Dim DPY As Double ' Distance from pile
                                DPY = ((-PileNodes(i - 1).z + pile.Z) ^ 2 + (-PileNodes(i - 1).x + pile.X) ^ 2) ^ 0.5
                                ' Factor scales only the P multiplier. The y multiplier is passed
                                ' unchanged.
                                SoilLayersBySTP(i - 1).MaterialRecorderDeepFEM(P, Y, 0, PileNodes(i - 1).z, PileNodes(i - 1).Dx, PileNodes(i - 1).ProjectionLength, thetaSign * theta, Factor * lateralinfo.ReturnPYmultsAtDepth(DPY).P, lateralinfo.ReturnPYmultsAtDepth(DPY).y)
                            Else
                                ' With multipliers off, Factor is passed alone as the resistance
                                ' scale.
                                SoilLayersBySTP(i - 1).MaterialRecorderDeepFEM(P, Y, 0, PileNodes(i - 1).z, PileNodes(i - 1).Dx, PileNodes(i - 1).ProjectionLength, thetaSign * theta, Factor)
                            End If
                            If PileNodes(i - 1).z <= Depth0 Then
                                PYresponses.Add(createPYres(PileNodes(i - 1).z, P, Y))
                            End If
                        End If
                    Next
                Else
                    If lateralinfo.UsePYmultipliers Then


                        For i = 1 To PileNodes.Count

                            For j = 1 To SoilLayers.Count
                                If SoilLayers(j - 1).zi >= PileNodes(i - 1).z And PileNodes(i - 1).z > SoilLayers(j - 1).zf Then
                                    Dim DPY As Double ' Distance from pile
                                    DPY = ((-PileNodes(i - 1).z + pile.Z) ^ 2 + (-PileNodes(i - 1).x + pile.X) ^ 2) ^ 0.5
                                    SoilLayers(j - 1).MaterialRecorderDeepFEM(P, Y, 0, PileNodes(i - 1).z, PileNodes(i - 1).Dx, PileNodes(i - 1).ProjectionLength, thetaSign * theta, Factor * lateralinfo.ReturnPYmultsAtDepth(DPY).P, lateralinfo.ReturnPYmultsAtDepth(DPY).y)
                                    Exit For
                                End If
                            Next
                            If PileNodes(i - 1).z <= Depth0 Then
                                PYresponses.Add(createPYres(PileNodes(i - 1).z, P, Y))
                            End If

                        Next
                    Else
                        For i = 1 To PileNodes.Count


                            For j = 1 To SoilLayers.Count
                                If SoilLayers(j - 1).zi >= PileNodes(i - 1).z And PileNodes(i - 1).z > SoilLayers(j - 1).zf Then
                                    SoilLayers(j - 1).MaterialRecorderDeepFEM(P, Y, 0, PileNodes(i - 1).z, PileNodes(i - 1).Dx, PileNodes(i - 1).ProjectionLength, thetaSign * theta, Factor)
                                    Exit For

                                End If
                            Next
                            If PileNodes(i - 1).z <= Depth0 Then
                                PYresponses.Add(createPYres(PileNodes(i - 1).z, P, Y))
                            End If
                        Next
                    End If
                End If
            End If

            ' Copies the list into an array. An empty list gives Dim PYresp(-1), which is a
            ' zero-length array.
            Dim PYresp(PYresponses.Count - 1) As PYresponse
            For i = 0 To PYresponses.Count - 1
                PYresp(i) = PYresponses(i)
            Next
            Return PYresp
        End Function

        ''' <summary>
        ''' Sizes the result arrays from the upper bounds of P and Y. The loop runs to P's bound and
        ''' also reads Y(j), so Y must be at least as long as P.
        ''' </summary>
        Public Function createPYres(ByRef pos As Object, ByRef P() As Object, ByRef Y() As Object) As PYresponse
            Dim res As PYresponse = New PYresponse
            res.POS = pos
            ReDim res.P(P.GetUpperBound(0))
            ReDim res.y(Y.GetUpperBound(0))
            For j = 0 To P.GetUpperBound(0)
                res.P(j) = P(j)
                res.y(j) = Y(j)
            Next
            Return res
        End Function

        ''' <summary>
        ''' Emits the point load for each node first, then the trapezoidal load for each pile
        ''' element, in list order.
        ''' </summary>
        Public Sub TCLloads()

            For i = 1 To PileNodes.Count

                PileNodes(i - 1).recordPointLoad3D()
            Next
            For i = 1 To PileElements.Count
                'full length PE elements
                PileElements(i - 1).recordtrapezoidalLoad3D()
            Next
        End Sub

        ''' <summary>
        ''' CustomTol is a percentage that is divided by 100, so 0.5 becomes 0.005. dt and dtnumber
        ''' set the step size and the total time dtnumber * dt.
        ''' </summary>
        Public Sub recordDynamicANalysis(ByRef UseCustomTol As Boolean, ByRef CustomTol As Double, dt As Double, dtnumber As Integer)
            Dim newTol = "1.e-3"
            If UseCustomTol Then
                newTol = CustomTol / 100
                PrintLine(1, "test RelativeNormUnbalance " & newTol & " 500 0;")
            Else
                PrintLine(1, "test RelativeNormUnbalance 1.e-3 500 0;")
            End If

            PrintLine(1, "set DtAnalysis" & vbTab & " " & dt & ";")
            PrintLine(1, "set TmaxAnalysis [expr " & dtnumber * dt & " ]")
            PrintLine(1, " ")
            PrintLine(1, " ")
            PrintLine(1, "set Tol 1.e-3; ")
            PrintLine(1, "set maxNumIter 100;  ")
            ' Without a custom tolerance, this later test command replaces the
            ' RelativeNormUnbalance test printed above. With a custom tolerance, the relative test
            ' stays active.
            If Not UseCustomTol Then PrintLine(1, "test NormUnbalance $Tol $maxNumIter")
            PrintLine(1, "constraints Transformation")
            PrintLine(1, "numberer RCM")
            PrintLine(1, "system SparseSYM")
            PrintLine(1, "algorithm KrylovNewton")

            ' Newmark with gamma 0.5 and beta 0.25 is the constant average acceleration scheme.
            PrintLine(1, "integrator Newmark 0.5 0.25 ")
            PrintLine(1, "analysis Transient")


            ' Nsteps is int(TmaxAnalysis / DtAnalysis), which is about dtnumber steps; int
            ' truncates any remainder from floating-point division.
            PrintLine(1, " set Nsteps [expr int($TmaxAnalysis/$DtAnalysis)];")
            PrintLine(1, "for {set tid 0} {$tid < $Nsteps} {incr tid} {")
            PrintLine(1, "set ok [analyze 1 $DtAnalysis];")
            PrintLine(1, "puts $tid")
            ' If a step fails, the script retries with a looser tolerance of 5e-3 and 400
            ' iterations, then with NewtonLineSearch at 0.8. These settings are not reset, so they
            ' stay in effect for later steps.
            PrintLine(1, "if {$ok != 0} {      ;")
            PrintLine(1, "set Tol 5.e-3; ")
            PrintLine(1, "set maxNumIter 400;")
            PrintLine(1, "test  NormUnbalance $Tol $maxNumIter  0")
            PrintLine(1, "set ok [analyze 1 $DtAnalysis]")
            PrintLine(1, "if {$ok != 0}  {")
            PrintLine(1, "algorithm NewtonLineSearch .8")
            PrintLine(1, "set ok [analyze 1 $DtAnalysis]")
            PrintLine(1, "}")
            PrintLine(1, "#if {$ok != 0} {")
            PrintLine(1, "#algorithm Newton -initial")
            PrintLine(1, "#Set ok [analyze 1 $DtAnalysis]")
            PrintLine(1, "#}")
            ' If every retry fails, the loop breaks before this step's output files are written.
            PrintLine(1, "if {$ok != 0} {")
            PrintLine(1, " break")
            PrintLine(1, "}")
            PrintLine(1, "}; ")
            ' Each converged step writes its own files, named with the step index tid, for node
            ' displacements, pile element forces and p-y element forces.
            PrintLine(1, "set Disp  [ open ""disp$tid.txt"" w+]")
            ' Node tags are taken to run from 1 to PileNodes.Count.
            PrintLine(1, "for {set i 1} {$i < " & PileNodes.Count + 1 & "} {incr i} {")
            PrintLine(1, "puts $Disp [nodeDisp $i]")
            PrintLine(1, "}")
            PrintLine(1, "close $Disp")

            PrintLine(1, "set stressPile  [ open ""stressPile$tid.txt"" w+]")
            ' Pile element tags run from PYElements.Count + 1 to PYElements.Count +
            ' PileElements.Count, which follows the p-y elements tagged 1 to PYElements.Count.
            PrintLine(1, "for {set i " & PYElements.Count + 1 & "} {$i < " & PYElements.Count + PileElements.Count + 1 & "} {incr i} {")
            PrintLine(1, "puts $stressPile [eleResponse $i  localForces]")
            PrintLine(1, "}")
            PrintLine(1, "close $stressPile")

            PrintLine(1, "set stressPY  [ open ""StressPY$tid.txt"" w+]")
            PrintLine(1, "for {set i 1} {$i < " & PYElements.Count + 1 & "} {incr i} {")
            PrintLine(1, "puts $stressPY [eleResponse $i  localForces]")
            PrintLine(1, "}")
            PrintLine(1, "close $stressPY")

            PrintLine(1, "}")
            ' ExitCode.txt records the last ok value, which is 0 when every step converged.
            PrintLine(1, "set ExitCode  [ open ""ExitCode.txt"" w+]")
            PrintLine(1, "puts $ExitCode  $ok")
            PrintLine(1, "close $ExitCode")

            ' Holds the applied loads constant and resets the domain time to zero for any analysis
            ' that follows.
            PrintLine(1, "loadConst -time 0.0")
        End Sub


#End Region


    End Class
End Module

' Builds a three-dimensional OpenSees Tcl model of a single pile, writes it through file handle 1,
' then runs it with RunTcl. ModelTclsingle3D writes the script in a fixed order: soil spring
' materials for each pile node (scaled by 1 / FS_RES when FS_RES is not 1), then the pile's own
' materials and sections, nodes and fixities, zero-length soil and axial springs, the geometric
' transformation and the beam elements. The end of the script depends on lateralinfo.AnalysisType.
' Static writes a load pattern and result dumps, pushover writes a displacement history file and a
' pushover driver, and dynamic adds time histories, extra load patterns and a transient run. Node
' and element tags follow list positions, so the Tcl result loops only read the right objects
' while PileNodes, PYElements and PileElements keep the tag order those loops assume.
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.LinearAlgebra.Complex
Imports MathNet.Numerics
Imports System.Drawing
Imports DeepEx
Imports DeepEx.MOD_GeneralFunctions
Imports System.IO
Imports HelixPile.MOD_3D_Project
Imports DeepEx.MOD_ConstitutiveModels
Imports DeepEx.DeepExOpenSeesOperator
Imports HelixPile.MOD_Parallelization
Imports System.Runtime.InteropServices
Imports DeepEx.MOD_csvhelper



Partial Module MOD_PyPile


#Region "TCL 3D"
    Partial Public Class PyPile

        ''' <summary>
        ''' tclsavedir is joined to the file name by plain concatenation, so it must already end
        ''' with a path separator. pushoverdir is a zero-based direction index that is turned into a
        ''' one-based DOF.
        ''' </summary>
        Sub ModelTclsingle3D(tclsavedir As String, tclfilename As String, ByRef pile As Helical_Pile, ByRef FS_RES As Double, Optional pushoverdir As Integer = 0)
            ' None of these is ever assigned, so all three stay 0. Spring material tags therefore
            ' reduce to 2i-1 and 2i, material and section tags to their own ids, and the
            ' transformation tag to 0.
            Dim matid, SectionId, transfTag As Integer
            Dim tclfile As String = tclsavedir & tclfilename & ".tcl"

            ' Handle 1 may still be open if an earlier run stopped mid-write; any error from
            ' closing it is ignored.
            Try 'close in case it was still open from last run
                FileClose(1)
            Catch ex As Exception

            End Try
            ' Open tcl file in append mode. 
            FileOpen(1, tclfile, OpenMode.Output)

            ' OpenMode.Output on the preceding open truncates any existing script. Six DOFs per
            ' node (three translations, three rotations) is why every fixity and load line below
            ' carries six values.
            PrintLine(1, "model BasicBuilder -ndm 3 -ndf 6")

            PrintLine(1, "uniaxialMaterial Elastic 10000001 0.0001")

            ' FS_RES equal to 1 writes the springs unscaled. Any other value divides the p
            ' multipliers by FS_RES, so FS_RES = 2 halves them.
            If FS_RES = 1 Then
                ' SoilLayersBySTP is indexed like PileNodes, one soil description per node, so it
                ' needs an entry for every node that passes the Depth0 test.
                If UseSoilPropertiesFromStressPoints Then
                    For i = 1 To PileNodes.Count
                        ' Nodes skipped here get recordZeroSpring3D further down, which is given
                        ' no material tags.
                        If PileNodes(i - 1).z <= Depth0 Then ' to avoid creating infinite PY springs for nodes that can not be in compression for the Pz springs to be anchored to

                            If lateralinfo.UsePYmultipliers Then

                                ' Distance in the x–z plane from (pile.X, pile.Z) to the node,
                                ' used as the lookup key for the multipliers. For example, a pile
                                ' at (0, 0) and a node at x = 0, z = -3 give D = 3.
                                Dim D = Math.Sqrt((-PileNodes(i - 1).z + pile.Z) ^ 2 + (-PileNodes(i - 1).x + pile.X) ^ 2)

                                ' Each node owns two consecutive tags: odd 2i-1 for the Dx spring
                                ' with lateralinfo multipliers and even 2i for the Dy spring with
                                ' lateralinfoY, so node 3 gets tags 5 and 6.
                                SoilLayersBySTP(i - 1).MaterialRecorder(matid + 2 * (i - 1) + 1, PileNodes(i - 1).z, PileNodes(i - 1).Dx, PileNodes(i - 1).ProjectionLength, thetaSign * theta, lateralinfo.ReturnPYmultsAtDepth(D).P, lateralinfo.ReturnPYmultsAtDepth(D).y)
                                SoilLayersBySTP(i - 1).MaterialRecorder(matid + 2 * (i - 1) + 2, PileNodes(i - 1).z, PileNodes(i - 1).Dy, PileNodes(i - 1).ProjectionLength, thetaSign * theta, lateralinfoY.ReturnPYmultsAtDepth(D).P, lateralinfoY.ReturnPYmultsAtDepth(D).y)

                            Else ' use default pys with multiplier equal to 1 for all subpile sections
                                ' Omitting the multiplier arguments leaves both directions with
                                ' the MaterialRecorder defaults.
                                SoilLayersBySTP(i - 1).MaterialRecorder(matid + 2 * (i - 1) + 1, PileNodes(i - 1).z, PileNodes(i - 1).Dx, PileNodes(i - 1).ProjectionLength, thetaSign * theta)
                                SoilLayersBySTP(i - 1).MaterialRecorder(matid + 2 * (i - 1) + 2, PileNodes(i - 1).z, PileNodes(i - 1).Dy, PileNodes(i - 1).ProjectionLength, thetaSign * theta)
                            End If
                        End If

                    Next
                Else
                    ' Here the layer is found by depth instead of per node, and there is no Depth0
                    ' test. Nodes above Depth0 still get materials, but their PY elements later
                    ' use recordZeroSpring3D.
                    If lateralinfo.UsePYmultipliers Then 'helical pile

                        For i = 1 To PileNodes.Count

                            For j = 1 To SoilLayers.Count
                                ' The first layer with zi >= z > zf wins because of Exit For. A
                                ' node exactly at a layer's zf falls to the layer whose zi equals
                                ' it, and a node outside every layer gets no spring material.
                                If SoilLayers(j - 1).zi >= PileNodes(i - 1).z And PileNodes(i - 1).z > SoilLayers(j - 1).zf Then

                                    Dim D = Math.Sqrt((-PileNodes(i - 1).z + pile.Z) ^ 2 + (-PileNodes(i - 1).x + pile.X) ^ 2)

                                    SoilLayers(j - 1).MaterialRecorder(matid + 2 * (i - 1) + 1, PileNodes(i - 1).z, PileNodes(i - 1).Dx, PileNodes(i - 1).ProjectionLength, thetaSign * theta, lateralinfo.ReturnPYmultsAtDepth(D).P, lateralinfo.ReturnPYmultsAtDepth(D).y)
                                    SoilLayers(j - 1).MaterialRecorder(matid + 2 * (i - 1) + 2, PileNodes(i - 1).z, PileNodes(i - 1).Dy, PileNodes(i - 1).ProjectionLength, thetaSign * theta, lateralinfoY.ReturnPYmultsAtDepth(D).P, lateralinfoY.ReturnPYmultsAtDepth(D).y)
                                    Exit For
                                End If
                            Next
                        Next
                    Else ' use default pys with multiplier equal to 1 for all  sections
                        For i = 1 To PileNodes.Count

                            For j = 1 To SoilLayers.Count
                                If SoilLayers(j - 1).zi >= PileNodes(i - 1).z And PileNodes(i - 1).z > SoilLayers(j - 1).zf Then
                                    SoilLayers(j - 1).MaterialRecorder(matid + 2 * (i - 1) + 1, PileNodes(i - 1).z, PileNodes(i - 1).Dx, PileNodes(i - 1).ProjectionLength, thetaSign * theta)
                                    SoilLayers(j - 1).MaterialRecorder(matid + 2 * (i - 1) + 2, PileNodes(i - 1).z, PileNodes(i - 1).Dy, PileNodes(i - 1).ProjectionLength, thetaSign * theta)
                                    Exit For
                                End If
                            Next
                        Next
                    End If
                End If
            Else
                ' Double division, so FS_RES = 0 gives infinity rather than an exception. FS_RES =
                ' 1.5 gives a factor of about 0.667.
                Dim scaleFactor = 1 / FS_RES
                If UseSoilPropertiesFromStressPoints Then
                    For i = 1 To PileNodes.Count
                        If PileNodes(i - 1).z <= Depth0 Then ' to avoid creating infinite PY springs for nodes that can not be in compression for the Pz springs to be anchored to
                            If lateralinfo.UsePYmultipliers Then
                                Dim D = Math.Sqrt((-PileNodes(i - 1).z + pile.Z) ^ 2 + (-PileNodes(i - 1).x + pile.X) ^ 2)
                                ' Only the P multiplier is scaled; the y multiplier passes
                                ' through. A P multiplier of 0.8 with FS_RES = 2 becomes 0.4.
                                SoilLayersBySTP(i - 1).MaterialRecorder(matid + 2 * (i - 1) + 1, PileNodes(i - 1).z, PileNodes(i - 1).Dx, PileNodes(i - 1).ProjectionLength, thetaSign * theta, scaleFactor * lateralinfo.ReturnPYmultsAtDepth(D).P, lateralinfo.ReturnPYmultsAtDepth(D).y)
                                SoilLayersBySTP(i - 1).MaterialRecorder(matid + 2 * (i - 1) + 2, PileNodes(i - 1).z, PileNodes(i - 1).Dy, PileNodes(i - 1).ProjectionLength, thetaSign * theta, scaleFactor * lateralinfoY.ReturnPYmultsAtDepth(D).P, lateralinfoY.ReturnPYmultsAtDepth(D).y)

                            Else ' use default pys with multiplier equal to 1 for all subpile sections
                                ' With no table multipliers, scaleFactor alone takes the
                                ' multiplier slot, so the default springs are still weakened by 1
                                ' / FS_RES.
                                SoilLayersBySTP(i - 1).MaterialRecorder(matid + 2 * (i - 1) + 1, PileNodes(i - 1).z, PileNodes(i - 1).Dx, PileNodes(i - 1).ProjectionLength, thetaSign * theta, scaleFactor)
                                SoilLayersBySTP(i - 1).MaterialRecorder(matid + 2 * (i - 1) + 2, PileNodes(i - 1).z, PileNodes(i - 1).Dy, PileNodes(i - 1).ProjectionLength, thetaSign * theta, scaleFactor)
                            End If
                        End If
                    Next

                Else
                    If lateralinfo.UsePYmultipliers Then
                        For i = 1 To PileNodes.Count
                            For j = 1 To SoilLayers.Count
                                ' Same first-match layer lookup as the unscaled branch, so
                                ' boundary nodes resolve the same way.
                                If SoilLayers(j - 1).zi >= PileNodes(i - 1).z And PileNodes(i - 1).z > SoilLayers(j - 1).zf Then
                                    Dim D = Math.Sqrt((-PileNodes(i - 1).z + pile.Z) ^ 2 + (-PileNodes(i - 1).x + pile.X) ^ 2)
                                    SoilLayers(j - 1).MaterialRecorder(matid + 2 * (i - 1) + 1, PileNodes(i - 1).z, PileNodes(i - 1).Dx, PileNodes(i - 1).ProjectionLength, thetaSign * theta, scaleFactor * lateralinfo.ReturnPYmultsAtDepth(D).P, lateralinfo.ReturnPYmultsAtDepth(D).y)
                                    SoilLayers(j - 1).MaterialRecorder(matid + 2 * (i - 1) + 2, PileNodes(i - 1).z, PileNodes(i - 1).Dy, PileNodes(i - 1).ProjectionLength, thetaSign * theta, scaleFactor * lateralinfoY.ReturnPYmultsAtDepth(D).P, lateralinfoY.ReturnPYmultsAtDepth(D).y)
                                    Exit For
                                End If
                            Next
                        Next
                    Else ' use default pys with multiplier equal to 1 for all  sections
                        For i = 1 To PileNodes.Count
                            For j = 1 To SoilLayers.Count
                                If SoilLayers(j - 1).zi >= PileNodes(i - 1).z And PileNodes(i - 1).z > SoilLayers(j - 1).zf Then

                                    SoilLayers(j - 1).MaterialRecorder(matid + 2 * (i - 1) + 1, PileNodes(i - 1).z, PileNodes(i - 1).Dx, PileNodes(i - 1).ProjectionLength, thetaSign * theta, scaleFactor)
                                    SoilLayers(j - 1).MaterialRecorder(matid + 2 * (i - 1) + 2, PileNodes(i - 1).z, PileNodes(i - 1).Dy, PileNodes(i - 1).ProjectionLength, thetaSign * theta, scaleFactor)
                                    Exit For
                                End If
                            Next
                        Next

                    End If
                End If
            End If
            ' The loop starts at index 1, so the first node has no PZ material. PZElements must
            ' hold at least PileNodes.Count entries.
            For i = 2 To PileNodes.Count
                PZElements(i - 1).recordUniaxialMaterials()
            Next

            'record uniaxialmaterials for plate elements

            For i = 1 To PZPlateElements.Count
                ' Plate element materials must exist before their zero-length elements are written
                ' below.
                PZPlateElements(i - 1).recordUniaxialMaterials()
            Next

            ''''''''''doesnt print uniaxial elements''''''''''
            If lateralinfo.NonLinearPile Then

                ' Pile materials and sections are written only for a nonlinear pile. Since matid
                ' and SectionId are 0, material tags equal their ids and section tags run 1 to
                ' PileSections.Count.
                For im As Integer = 1 To materials.Count 'graft creating uniaxials
                    materials(im - 1).printmaterial(matid + materials(im - 1).id)
                Next
                For im As Integer = 1 To PileSections.Count
                    PileSections(im - 1).SectionRecorder(SectionId + im)
                Next

            End If


            ''''''''''''nodes definitions'''''''''''
            For i = 1 To PileNodes.Count
                ' All nodes are declared before any fixity or element refers to them.
                PileNodes(i - 1).recordNode3D()
            Next

            For i = 1 To restrictedNodes.Count
                ' restrictedNodes are fully fixed in all six DOFs and act as the ground ends that
                ' the springs are anchored to.
                restrictedNodes(i - 1).recordNode3D()
            Next
            For i = 1 To restrictedNodes.Count
                restrictedNodes(i - 1).recordfixity3D(1, 1, 1, 1, 1, 1)
            Next

            ' A free head fixes only DOF 6, the rotation about z. A fixed head fixes all three
            ' rotations, and its translations stay free either way.
            If lateralinfo.HeadIsFixedForRotation = False Then
                PileNodes(0).recordfixity3D(0, 0, 0, 0, 0, 1)
            Else
                PileNodes(0).recordfixity3D(0, 0, 0, 1, 1, 1)
            End If


            ''''''''''''''''' zero lenght element for lpile end connection '''''''''''''''

            For i = 1 To PYElements.Count
                If PileNodes(i - 1).z <= Depth0 Then ' to avoid creating infinite PY springs for nodes that can not be in compression for the Pz springs to be anchored to
                    ' PY element i takes node i's tag pair, so PYElements must line up with
                    ' PileNodes and must not outnumber them.
                    PYElements(i - 1).recordZeroElement3D(matid + 2 * (i - 1) + 1, matid + 2 * (i - 1) + 2, theta, planAngle)
                Else

                    ' These springs are written without the per-node materials, matching nodes
                    ' that got none above.
                    PYElements(i - 1).recordZeroSpring3D(theta, planAngle)
                End If

            Next

            For i = 2 To PileNodes.Count
                ' Disabled PZ elements are left out of the script. Each enabled one uses its own
                ' matId and acts in direction 3.
                If PZElements(i - 1).enable = True Then PZElements(i - 1).recordZeroElement(PZElements(i - 1).matId, 3, theta, planAngle)
            Next

            For i = 1 To PZPlateElements.Count
                If PZPlateElements(i - 1).enable = True Then PZPlateElements(i - 1).recordZeroElement(PZPlateElements(i - 1).matId, 3, theta, planAngle)
            Next

            If lateralinfo.IncludePdeltaEffects Then
                ' Both transforms use tag 0 with vector 0 1 0. The transformation is declared
                ' before the beam elements that reference it.
                PrintLine(1, "geomTransf PDelta " & transfTag & " 0 1 0")
            Else
                PrintLine(1, "geomTransf Linear " & transfTag & " 0 1 0")
            End If

            For i = 1 To PileElements.Count
                ' Math.Max clamps a negative section index to 0, so the first section is used
                ' instead of an out-of-range lookup.
                PileElements(i - 1).recordElement3D(PileSections(Math.Max(PileElements(i - 1).sectionId - SectionId, 0)), transfTag)
            Next

            If lateralinfo.AnalysisType = HelicalAnalysisType.Static Then

                ' Pattern 1 with a Linear time series scales every point and trapezoidal load with
                ' pseudo-time during the static analysis.
                PrintLine(1, "pattern	Plain 1 Linear {")
                For i = 1 To PileNodes.Count
                    PileNodes(i - 1).recordPointLoad3D()
                Next
                For i = 1 To PileElements.Count
                    PileElements(i - 1).recordtrapezoidalLoad3D()
                Next

                PrintLine(1,
                          "}")

                ' The analysis commands go between the loads and the dumps, so the dumps record
                ' the solved state.
                recordStaticANalysis(lateralinfo.UseCustomTolerance, lateralinfo.CustomTolerancePercent)



                PrintLine(1, "set Disp  [ open " & Chr(34) & "disp.txt" & Chr(34) & " w+]")
                ' The loop reads node tags 1 to PileNodes.Count, which assumes the pile nodes
                ' carry exactly those tags.
                PrintLine(1, "for {set i 1} {$i < " & PileNodes.Count + 1 & "} {incr i} {")
                PrintLine(1, "puts $Disp [nodeDisp $i]")
                PrintLine(1, "}")
                PrintLine(1, "close $Disp")


                PrintLine(1, "set stressPile  [ open " & Chr(34) & "stressPile.txt" & Chr(34) & " w+]")
                ' PY elements take tags 1 to PYElements.Count and pile elements follow them. For
                ' example, 40 PY elements and 39 pile elements give tags 41 to 79, looping while i
                ' < 80.
                PrintLine(1, "for {set i " & PYElements.Count + 1 & "} {$i < " & PYElements.Count + PileElements.Count + 1 & "} {incr i} {")

                PrintLine(1, "puts $stressPile [eleResponse $i  localForces]") 'section force in order to read the shear at the ends of a lpile element


                PrintLine(1, "}")
                PrintLine(1, "close $stressPile")

                ' Tags 1 to PYElements.Count, the same range as the PY elements written earlier.
                PrintLine(1, "set stressPY  [ open " & Chr(34) & "StressPY.txt" & Chr(34) & " w+]")

                PrintLine(1, "for {set i 1} {$i < " & PYElements.Count + 1 & "} {incr i} {")

                PrintLine(1, "puts $stressPY [eleResponse $i  localForces]") 'section force in order to read the shear at the ends of a lpile element


                PrintLine(1, "}")
                PrintLine(1, "close $stressPY")


                ' The script must be closed before RunTcl reads it.
                FileClose(1)

            ElseIf lateralinfo.AnalysisType = HelicalAnalysisType.Pushover Then


                ' pushoverdir + 1 converts the zero-based direction to the one-based DOF that the
                ' recorder expects.
                PileNodes(0).recordDispRecorder(pushoverdir + 1)
                ' These Tcl variables carry the same node and element tag bounds as the static
                ' loops, for use by the pushover script.
                PrintLine(1, "set numdisp " & PileNodes.Count + 1)
                PrintLine(1, "set numpile1 " & PYElements.Count + 1)
                PrintLine(1, "set numpile2 " & PYElements.Count + PileElements.Count + 1)

                PrintLine(1, "set numpy " & PYElements.Count + 1)

                Try
                    FileClose(2)
                Catch ex As Exception

                End Try
                ' disphist.out holds one target displacement per line, one line per entry in
                ' lateralinfo.DX.
                FileOpen(2, tclsavedir & "disphist.out", OpenMode.Output)

                For z = 1 To lateralinfo.DX.GetUpperBound(0) + 1
                    ' Each step is converted with GeneralInfo.ConvDX, and an exact zero is written
                    ' as 1e-7.
                    Dim dx = lateralinfo.DX(z - 1) * GeneralInfo.ConvDX

                    If dx = 0 Then dx = 0.0000001
                    PrintLine(2, dx)

                Next
                FileClose(2)
                Dim numpile1 As Single = PYElements.Count + 1
                Dim numpile2 As Single = PYElements.Count + PileElements.Count + 1
                ' The step count passed here equals the number of lines written to disphist.out.
                recordPushoverANalysis3D(1, pushoverdir + 1, numpile1, numpile2, lateralinfo.DX.GetUpperBound(0) + 1, pushoverdir, lateralinfo.UseCustomTolerance, lateralinfo.CustomTolerancePercent)



                FileClose(1)

            ElseIf lateralinfo.AnalysisType = HelicalAnalysisType.Dynamic Then
                ' The dynamic run first applies the same static loads as pattern 1 and analyses
                ' them, so the time-history loads act on the loaded pile.
                PrintLine(1, "pattern	Plain 1 Linear {")
                For i = 1 To PileNodes.Count
                    PileNodes(i - 1).recordPointLoad3D()
                Next
                For i = 1 To PileElements.Count
                    PileElements(i - 1).recordtrapezoidalLoad3D()
                Next

                PrintLine(1,
                          "}")

                recordStaticANalysis(lateralinfo.UseCustomTolerance, lateralinfo.CustomTolerancePercent)



                PrintLine(1, "set Disp  [ open " & Chr(34) & "disp.txt" & Chr(34) & " w+]")
                PrintLine(1, "for {set i 1} {$i < " & PileNodes.Count + 1 & "} {incr i} {")
                PrintLine(1, "puts $Disp [nodeDisp $i]")
                PrintLine(1, "}")
                PrintLine(1, "close $Disp")


                PrintLine(1, "set stressPile  [ open " & Chr(34) & "stressPile.txt" & Chr(34) & " w+]")
                PrintLine(1, "for {set i " & PYElements.Count + 1 & "} {$i < " & PYElements.Count + PileElements.Count + 1 & "} {incr i} {")

                PrintLine(1, "puts $stressPile [eleResponse $i  localForces]") 'section force in order to read the shear at the ends of a lpile element


                PrintLine(1, "}")
                PrintLine(1, "close $stressPile")

                PrintLine(1, "set stressPY  [ open " & Chr(34) & "StressPY.txt" & Chr(34) & " w+]")

                PrintLine(1, "for {set i 1} {$i < " & PYElements.Count + 1 & "} {incr i} {")

                PrintLine(1, "puts $stressPY [eleResponse $i  localForces]") 'section force in order to read the shear at the ends of a lpile element


                PrintLine(1, "}")
                PrintLine(1, "close $stressPY")

                'record time histories for remaining dimensionles records
                For i = 0 To DynamicExcitation.TimeHistoryMultipliers.Count - 1 ' add additional excitaitons and save time histories
                    ' Time histories are recorded with tags i + 1, starting at 1.
                    DynamicExcitation.TimeHistoryMultipliers(i).record(i + 1, tclsavedir)
                Next

                'define remaining patterns

                Dim patternnum = 2
                ' Numbering starts at 2 because pattern 1 holds the static loads. Each pattern
                ' uses series excitationid + 1, the same plus-one offset as the record calls
                ' above.
                For i = 0 To PointDynamicLoads.Count - 1 ' add additional excitaitons and save time histories
                    PrintLine(1, "pattern Plain " & patternnum & " " & PointDynamicLoads(i).excitationid + 1 & " {")
                    ' Dynamic loads act only on the first pile node, and the sixth value, the
                    ' moment about z, is always 0.
                    PrintLine(1, "load " & PileNodes(0).id & " " & PointDynamicLoads(i).Px & " " & PointDynamicLoads(i).Py & " " & PointDynamicLoads(i).Pz & " " & PointDynamicLoads(i).Mxx & " " & PointDynamicLoads(i).Myy & " " & 0)
                    PrintLine(1, "}")
                    patternnum = patternnum + 1
                Next

                'record dynamic analysis
                recordDynamicANalysis(lateralinfo.UseCustomTolerance, lateralinfo.CustomTolerancePercent, lateralinfo.DYN_dt, lateralinfo.DYN_N)


                ' The script is closed in every branch before it is run.
                FileClose(1)

            End If

            ' The exit code is read only for static and dynamic runs; a pushover run is not
            ' checked here.
            RunTcl(tclsavedir, tclfilename, 0)
            If lateralinfo.AnalysisType = HelicalAnalysisType.Static Or lateralinfo.AnalysisType = HelicalAnalysisType.Dynamic Then getExitCode(tclsavedir, 0)


        End Sub



    End Class
#End Region

End Module

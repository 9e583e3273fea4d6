' Computes the total and effective vertical stress at each wall node for stage MyN, on the left
' side and also on the right side when a right surface exists. Results go into column MyN of
' SvTL/SvTR (total) and SvL/SvR (effective). Total stress is built from the top node down: each
' node adds unit weight times the part of its interval that lies below the ground surface. Ponded
' water, slab surcharges and lining uplift then adjust the totals. Effective stress is total minus
' WpresL/WpresR, so those pore pressures must already be filled for MyN. Sample calculations are
' written to MyXML.
Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Node 0 is the top of the wall. Each interval adds Math.Min(EL(i-1), Y) - EL(i), which is
    ''' positive only when elevations fall as the index rises. All stress arrays are indexed (node,
    ''' stage).
    ''' </summary>
    Public Sub Calculate_VerticalStresses_Soil_BASE(ByVal MyN As Integer,
                                                         ByRef MyW As WallResults,
                                                         ByVal MyB As Boring,
                                                         ByVal MyST As Stage,
                                                         ByVal MyGWT As GroundWater,
                                                         ByRef MyU As Integer,
                                                         ByRef MySoils As List(Of Soil),
                                                         ByRef MyI As ProjectInformation,
                                                         ByRef DS As DesignSection,
                                                         ByRef Windex As Integer,
                                                         ByRef UseCustomLineMode As Boolean,
                                                         ByRef tempUserCode As General_SoilCode,
                                                         ByRef IncludeSlabsB As Boolean,
                                                         ByRef MyXML As MyXML_Result,
                                                         ByRef MyWinst As WallInstance, ByRef P3 As Project3D_Deep)

        Dim i As Integer
        Dim k As Integer = 1
        Dim ZsiL As Integer
        Dim ZsiR As Integer
        Dim gamma As Double, sig, SpX As Double
        Dim conv = 1000.0
        ' topz starts at the highest node elevation. A wall instance top replaces it, and a
        ' wall-element top replaces that; if the wall-element lookup throws, the earlier value
        ' stays.
        Dim topz As Double = Array_FindMax(MyW.RES.EL)
        If MyWinst IsNot Nothing Then topz = MyWinst.Top

        Dim p As Integer

        'top elevation from wall elements
        Try
            If DS.WallElements IsNot Nothing Then
                Dim nWallElements As Integer = DS.WallElements.Count - 1
                topz = DS.WallElements(0).WallElementsTopEL(MyWinst, DS.WallElements, Windex)
            End If
        Catch ex As Exception
        End Try


        ' Clears stage column MyN because later steps use += and must not build on values from an
        ' earlier call for the same stage.
        For i = 0 To MyW.RES.EL.GetUpperBound(0)
            MyW.SvTL(i, MyN) = 0
            MyW.SvTR(i, MyN) = 0
            MyW.SvL(i, MyN) = 0
            MyW.SvR(i, MyN) = 0
        Next i
        ' Dividing by conv multiplies by ConvG. For example, ConvG = 0.001 gives conv = 1000, so
        ' gt = 20 becomes 0.02.
        conv = 1 / MyI.ConvG
        ' The left ground level is taken from the last point of SurfaceL and the right from the
        ' first point of SurfaceR, and these levels are used for every check below.
        ZsiL = MyST.SurfaceL.GetUpperBound(0) 'excavation surface
        ZsiR = 0 'excavation surface
        Dim WaterElevationL As Double = MyST.Water.Z
        Dim WaterElevationR As Double = MyST.Water.Zexc
        ' A custom water surface is read at the wall x for the left side. The right side reads it
        ' at the first right-surface X, or reuses the left value when there is no right surface.
        If MyST.Water.UseCustomSurface = True Then
            WaterElevationL = MyST.Water.CustomSurface.Y_Surface(MyW.RES.x)
            WaterElevationR = WaterElevationL
            If MyST.SurfaceR IsNot Nothing Then WaterElevationR = MyST.Water.CustomSurface.Y_Surface(MyST.SurfaceR(0).X)
        End If
        MyW.SvTL(0, MyN) = 0
        MyW.SvTL(0, MyN) = 0

        'slabs vertical stress
        If topz < MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y Then
            ' Slab surcharge is applied at node 0 only when the wall top is below the left ground.
            ' Each node adds to the one above it, so this value carries down to every node below.
            SpX = MOD_SVE.SVE(P3.Slabs, MyN, MyW.RES.x, topz, WaterElevationL, 0, MyST, MyB, MyWinst, True, MyU, MySoils, DS, False, UseCustomLineMode, MOD_SoilCodes.SoilCodes(0), False, P3)
            MyW.SvTL(0, MyN) += SpX
        End If

        'vertical stress layered soils left side
        If MyB.Nlayers() = 1 Then
            ' With one layer, layer 1 supplies the unit weight for every node.
            k = 1
            For i = 1 To MyW.SvTL.GetUpperBound(0)
                MyW.SvTL(i, MyN) = 0
                ' Nodes at or below the water level use the total unit weight gt, and nodes above
                ' it use the dry weight gd.
                If MyW.RES.EL(i) <= WaterElevationL Then
                    gamma = MySoils(MyB.MyLayers.Item(k).LayerIndx).gt / conv
                Else
                    gamma = MySoils(MyB.MyLayers.Item(k).LayerIndx).gd / conv
                End If
                ' Nodes above ground keep zero. Example: EL(i-1) = 10, EL(i) = 8 and ground Y = 9
                ' add gamma × (9 - 8), so only the 1 unit below ground counts.
                If MyW.RES.EL(i) < MyST.SurfaceL(ZsiL).Y Then
                    MyW.SvTL(i, MyN) = MyW.SvTL(i - 1, MyN) + gamma * (Math.Min(MyW.RES.EL(i - 1), MyST.SurfaceL(ZsiL).Y) - MyW.RES.EL(i))
                End If
            Next i
        ElseIf MyB.Nlayers > 1 Then
            k = 1
            For i = 1 To MyW.SvTL.GetUpperBound(0)
                ' k is a 1-based layer index and moves down past every layer top that the node
                ' lies below.
                Do While k + 1 <= MyB.Nlayers() AndAlso MyW.RES.EL(i) < MyB.MyLayers.Item(k + 1).EL
                    k = k + 1
                Loop
                ' k only moves forward across nodes, so the layer lookup relies on node elevations
                ' falling with index. The Min keeps k within the layer count.
                k = Math.Min(k, MyB.Nlayers())
                If MyW.RES.EL(i) <= WaterElevationL Then
                    gamma = MySoils(MyB.MyLayers.Item(k).LayerIndx).gt / conv
                Else
                    gamma = MySoils(MyB.MyLayers.Item(k).LayerIndx).gd / conv
                End If
                If MyW.RES.EL(i) < MyST.SurfaceL(ZsiL).Y Then
                    MyW.SvTL(i, MyN) = MyW.SvTL(i - 1, MyN) + gamma * (Math.Min(MyW.RES.EL(i - 1), MyST.SurfaceL(ZsiL).Y) - MyW.RES.EL(i))
                End If
            Next i
        End If

        'water if any
        If WaterElevationL > MyST.SurfaceL(ZsiL).Y Then
            ' Handles water standing above the left ground. The first node at or below the water
            ' level starts a pass over it and every node below.
            For i = 0 To MyW.RES.EL.GetUpperBound(0)
                If MyW.RES.EL(i) <= WaterElevationL Then
                    ' gamma is reused here for the pressure of the water column above ground, for
                    ' example (WaterElevationL - Y) × g scaled by ConvG.
                    gamma = (WaterElevationL - MyST.SurfaceL(ZsiL).Y) * MyGWT.g / conv
                    For p = i To MyW.Nd()
                        If MyW.RES.EL(p) >= MyST.SurfaceL(ZsiL).Y Then
                            ' Nodes inside the ponded water but at or above ground take the pore
                            ' pressure alone as their total stress. Nodes below ground carry the
                            ' full column weight on top of the soil.
                            MyW.SvTL(p, MyN) = MyW.WpresL(p, MyN)
                        ElseIf MyW.RES.EL(p) < MyST.SurfaceL(ZsiL).Y Then
                            MyW.SvTL(p, MyN) = MyW.SvTL(p, MyN) + gamma
                        End If
                    Next p
                    ' The inner loop has already covered every lower node, so the search stops at
                    ' the first submerged node.
                    Exit For
                End If
            Next i
        End If

        ' The right side repeats the left-side steps using SurfaceR(0), WaterElevationR and
        ' WpresR, looping to Nd.
        If MyST.SurfaceR IsNot Nothing Then 'right side 

            'right wall 
            MyW.SvTR(0, MyN) = 0

            'slabs
            If topz < MyST.SurfaceR(0).Y Then
                SpX = MOD_SVE.SVE(P3.Slabs, MyN, MyST.SurfaceR(0).X, topz, WaterElevationR, 0, MyST, MyB, MyWinst, True, MyU, MySoils, DS, False, UseCustomLineMode, MOD_SoilCodes.SoilCodes(0), False, P3)
                MyW.SvTR(0, MyN) += SpX
            End If

            'vertical stress layered soils right side
            If MyB.Nlayers() = 1 Then
                k = 1
                For i = 1 To MyW.Nd
                    MyW.SvTR(i, MyN) = 0
                    If MyW.RES.EL(i) <= WaterElevationR Then
                        gamma = MySoils(MyB.MyLayers.Item(k).LayerIndx).gt / conv
                    Else
                        gamma = MySoils(MyB.MyLayers.Item(k).LayerIndx).gd / conv
                    End If
                    If MyW.RES.EL(i) < MyST.SurfaceR(ZsiR).Y Then
                        MyW.SvTR(i, MyN) = MyW.SvTR(i - 1, MyN) + gamma * (Math.Min(MyW.RES.EL(i - 1), MyST.SurfaceR(ZsiR).Y) - MyW.RES.EL(i))
                    End If
                Next i
            ElseIf MyB.Nlayers > 1 Then
                k = 1
                For i = 1 To MyW.Nd
                    MyW.SvTR(i, MyN) = 0
                    ' As on the left, k advances monotonically through the layers while nodes
                    ' descend.
                    Do While k + 1 <= MyB.Nlayers() AndAlso MyW.RES.EL(i) < MyB.MyLayers.Item(k + 1).EL
                        k = k + 1
                    Loop
                    k = Math.Min(k, MyB.Nlayers())
                    If MyW.RES.EL(i) <= WaterElevationR Then
                        gamma = MySoils(MyB.MyLayers.Item(k).LayerIndx).gt / conv
                    Else
                        gamma = MySoils(MyB.MyLayers.Item(k).LayerIndx).gd / conv
                    End If
                    If MyW.RES.EL(i) < MyST.SurfaceR(ZsiR).Y Then
                        MyW.SvTR(i, MyN) = MyW.SvTR(i - 1, MyN) + gamma * (Math.Min(MyW.RES.EL(i - 1), MyST.SurfaceR(ZsiR).Y) - MyW.RES.EL(i))
                    End If
                Next i
            End If

            'water if any
            If WaterElevationR > MyST.SurfaceR(ZsiR).Y Then
                ' Ponded water on the right, treated the same way as on the left.
                For i = 0 To MyW.Nd()
                    If MyW.RES.EL(i) <= WaterElevationR Then
                        gamma = (WaterElevationR - MyST.SurfaceR(ZsiR).Y) * MyGWT.g / conv
                        For p = i To MyW.Nd()
                            If MyW.RES.EL(p) >= MyST.SurfaceR(ZsiR).Y Then
                                MyW.SvTR(p, MyN) = MyW.WpresR(p, MyN)
                            ElseIf MyW.RES.EL(p) < MyST.SurfaceR(ZsiR).Y Then
                                MyW.SvTR(p, MyN) = MyW.SvTR(p, MyN) + gamma
                            End If
                        Next p
                        Exit For
                    End If
                Next i
            End If

        End If
        'slabs

        If IncludeSlabsB Then
            ' After each loop qL and qR hold the values at the last node, which is the wall
            ' bottom. Those are the values reported to MyXML.
            Dim qL As Double
            Dim qR As Double
            If MyST.SurfaceR IsNot Nothing Then
                For i = 0 To MyW.Nd
                    qL = Slab_VerticalStressAtXZ(MyN, MyW.RES.x, MyW.RES.EL(i), DS, tempUserCode, P3.Slabs)
                    ' The right-side surcharge is sampled at the x of the first right-surface
                    ' point rather than at the wall x.
                    qR = Slab_VerticalStressAtXZ(MyN, MyST.SurfaceR(0).X, MyW.RES.EL(i), DS, tempUserCode, P3.Slabs)
                    MyW.SvTL(i, MyN) += qL
                    MyW.SvTR(i, MyN) += qR
                Next i
                If qL > 0.0 Then MyXML.Add_SimpleEqual("Slab weight at wall bottom on left side added to vertical stress, q", "slabs", Math.Round(qL, 3), DS.ProjectInfo.UnitS)
                If qR > 0.0 Then MyXML.Add_SimpleEqual("Slab weight at wall bottom on right side added to vertical stress, q", "slabs", Math.Round(qR, 3), DS.ProjectInfo.UnitS)
            Else
                ' With no right surface, the left slab stress is added to both sides.
                For i = 0 To MyW.Nd
                    qL = Slab_VerticalStressAtXZ(MyN, MyW.RES.x, MyW.RES.EL(i), DS, tempUserCode, P3.Slabs)
                    MyW.SvTL(i, MyN) += qL
                    MyW.SvTR(i, MyN) += qL
                Next i
                If qL > 0.0 Then MyXML.Add_SimpleEqual("Slab weight at wall bottom on left side added to vertical stress, q", "slabs", Math.Round(qL, 3), DS.ProjectInfo.UnitS)
                If qL > 0.0 Then MyXML.Add_SimpleEqual("Slab weight at wall bottom on right side added to vertical stress, q", "slabs", Math.Round(qL, 3), DS.ProjectInfo.UnitS)
            End If

        End If

        'lining
        If MyST.Water.UseLining Then
            MyXML.Add_SimpleText("Lining is used (excavation side does not permit water to pass).")
            'left side
            If MyST.WaterIsPluggedLeft Then
                MyXML.Add_SimpleText("Left excavation side is plugged.")
                ' A plugged left side removes the water column standing above the excavation. It
                ' applies only to nodes at or below both the water level and the ground. Example:
                ' water at 5, ground at 3 and g = 10 subtract 2 × 10 × ConvG.
                Dim Y As Double = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y
                gamma = WaterElevationL - Y
                gamma = Math.Max(gamma, 0)
                ' Multiplying by ConvG gives the same scaling as dividing by conv used earlier.
                gamma = gamma * MyGWT.g * MyI.ConvG
                If gamma > 0.0 Then
                    For i = 0 To MyW.Nd()
                        If MyW.RES.EL(i) <= WaterElevationL And MyW.RES.EL(i) <= Y Then
                            MyW.SvTL(i, MyN) += -gamma
                        End If
                    Next i
                End If
            End If
            'right side
            If MyST.WaterIsPluggedRight Then
                MyXML.Add_SimpleText("Right excavation side is plugged.")
                ' The right plug uses the first right-surface point as its ground level, matching
                ' the right-side stress build-up.
                Dim Y As Double = MyST.SurfaceR(0).Y
                gamma = WaterElevationR - Y
                gamma = Math.Max(gamma, 0)
                gamma = gamma * MyGWT.g * MyI.ConvG
                If gamma > 0.0 Then
                    For i = 0 To MyW.Nd()
                        If MyW.RES.EL(i) <= WaterElevationR And MyW.RES.EL(i) <= Y Then
                            MyW.SvTR(i, MyN) += -gamma
                        End If
                    Next i
                End If
            End If
        End If

        i = 0
        Dim SpLI = MyW.SpLI(i).SoilIndex(MyN)
        Dim SpRI = MyW.SpRI(i).SoilIndex(MyN)
        If MyST.SurfaceR IsNot Nothing Then
            For i = 0 To MyW.Nd
                ' Effective stress is total stress minus pore water pressure at the same node.
                MyW.SvL(i, MyN) = MyW.SvTL(i, MyN) - MyW.WpresL(i, MyN)
                MyW.SvR(i, MyN) = MyW.SvTR(i, MyN) - MyW.WpresR(i, MyN)
                ' ZsiL no longer holds a surface index here; it tracks the last reported soil
                ' index. A sample is written whenever the node's soil index changes, and at the
                ' bottom node, provided the effective stress is nonzero.
                If MyW.SpLJ(i).SoilIndex(MyN) <> ZsiL Or i = MyW.Nd() Then
                    If MyW.SvL(i, MyN) <> 0.0 Then
                        MyXML.Add_SimpleText("Sample vertical effective stress calculation on left wall side at El. " & Math.Round(MyW.RES.EL(i), 3) & " " & DS.ProjectInfo.UnitL)
                        MyXML.Add_SimpleEqual("Total vertical stress on left side " & GREEK_Sigma, "v.total.L", Math.Round(MyW.SvTL(i, MyN), 3), DS.ProjectInfo.UnitS)
                        MyXML.Add_SimpleEqual("Water pressure on left side at point u", "water.L", Math.Round(MyW.WpresL(i, MyN), 3), DS.ProjectInfo.UnitS)
                        MyXML.Add_TwoParameterSubtract(GREEK_Sigma, "v.eff", GREEK_Sigma, "v.total.L", "u", "water.L", Math.Round(MyW.SvL(i, MyN), 3), DS.ProjectInfo.UnitS)
                    End If
                    ZsiL = MyW.SpLJ(i).SoilIndex(MyN)
                End If
                ' The right side uses ZsiR the same way, starting from 0.
                If MyW.SpRJ(i).SoilIndex(MyN) <> ZsiR Or i = MyW.Nd() Then
                    If MyW.SvR(i, MyN) <> 0.0 Then
                        MyXML.Add_SimpleText("Sample vertical effective stress calculation on right wall side at El. " & Math.Round(MyW.RES.EL(i), 3) & " " & DS.ProjectInfo.UnitL)
                        MyXML.Add_SimpleEqual("Total vertical stress on right side " & GREEK_Sigma, "v.total.R", Math.Round(MyW.SvTR(i, MyN), 3), DS.ProjectInfo.UnitS)
                        MyXML.Add_SimpleEqual("Water pressure on right side at point u", "water.R", Math.Round(MyW.WpresR(i, MyN), 3), DS.ProjectInfo.UnitS)
                        MyXML.Add_TwoParameterSubtract(GREEK_Sigma, "v.eff", GREEK_Sigma, "v.total.R", "u", "water.R", Math.Round(MyW.SvR(i, MyN), 3), DS.ProjectInfo.UnitS)
                    End If
                    ZsiR = MyW.SpRJ(i).SoilIndex(MyN)
                End If
            Next i
        Else
            ' Without a right surface, only left effective stress is computed, and SvR keeps the
            ' zero set at the start.
            For i = 0 To MyW.Nd
                MyW.SvL(i, MyN) = MyW.SvTL(i, MyN) - MyW.WpresL(i, MyN)
                If MyW.SpLJ(i).SoilIndex(MyN) <> ZsiL Or i = MyW.Nd() Then
                    If MyW.SvL(i, MyN) <> 0.0 Then
                        MyXML.Add_SimpleText("Sample vertical effective stress calculation on left wall side at El. " & Math.Round(MyW.RES.EL(i), 3) & " " & DS.ProjectInfo.UnitL)
                        MyXML.Add_SimpleEqual("Total vertical stress on left side " & GREEK_Sigma, "v.total.L", Math.Round(MyW.SvTL(i, MyN), 3), DS.ProjectInfo.UnitS)
                        MyXML.Add_SimpleEqual("Water pressure on left side at point u", "water.L", Math.Round(MyW.WpresL(i, MyN), 3), DS.ProjectInfo.UnitS)
                        MyXML.Add_TwoParameterSubtract(GREEK_Sigma, "v.eff", GREEK_Sigma, "v.total.L", "u", "water.L", Math.Round(MyW.SvL(i, MyN), 3), DS.ProjectInfo.UnitS)
                    End If
                    ZsiL = MyW.SpLJ(i).SoilIndex(MyN)
                End If
            Next i
        End If

    End Sub

End Module

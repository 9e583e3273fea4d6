' Builds, for one stage MyN, the vertical stress at every wall node on each side of the wall,
' working down from the excavation level and stored in WallResults as totals (SvTL, SvTR) and
' effective values (SvL, SvR) indexed by node and stage. The two side routines zero these arrays
' and then rebuild them in order: soil weight, ponded water, slabs, lining offset, and finally
' effective stress, writing sample steps to MyXML. Elastic_VerticalStresses adds onto the totals
' the stress spread from the soil above each excavation level, which EQVS_Stress weighs strip by
' strip. A side routine run afterward would wipe that contribution. Set_WallStresses_AtRest reads
' the effective values, so it must run after them.
Imports Microsoft.Office.Interop.Word
Imports DevExpress.Utils.Drawing.Helpers
Imports DevExpress.Utils.DPI
Imports System.Math
Imports DXSectionTriangulator
Imports DeepExCloud


Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' Fills the left-side total (SvTL) and effective (SvL) vertical stress at each wall node for
    ''' stage MyN. Both arrays are cleared first, so anything added earlier for this stage is
    ''' discarded. Nodes at or above the left excavation level keep zero total stress unless the
    ''' water or slab steps give them a value.
    ''' </summary>
    Public Sub Calculate_VerticalStresses_SoilLeftSide(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef MyB As MOD_BoringClass.Boring, ByRef MyST As MOD_StageClass.Stage, ByRef MyGWT As MODwater.GroundWater, ByRef MyU As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef MyI As MODprojectInfo.ProjectInformation, ByRef DS As MOD_DesignSection.DesignSection, ByRef Windex As Integer, ByRef UseCustomLineMode As Boolean, ByRef tempUserCode As General_SoilCode, ByRef IncludeSlabsB As Boolean, ByRef MyXML As MyXML_Result, ByRef MyWinst As MOD_WallResults.WallInstance, ByRef P3 As Project3D_Deep)


        Dim I1 As Integer, I2 As Integer
        Dim current_layer As Integer = 1
        Dim prevES As Integer
        Dim wat As Double, wat2 As Double, gi As Double
        Dim ConvW As Double = 1000

        Dim WallTop As Double = MyWinst.Top
        ' If the wall element lookup throws, the wall instance's own top elevation is used
        ' instead.
        Try
            Dim LastWallEle As Integer = (DS.WallElements.Count - 1)
            WallTop = DS.WallElements(0).WallElementsTopEL(MyWinst, DS.WallElements, Windex)
        Catch ex As Exception
            WallTop = MyWinst.Top
        End Try

        For I1 = 0 To MyW.RES.EL.GetUpperBound(0)
            MyW.SvTL(I1, MyN) = 0
            MyW.SvL(I1, MyN) = 0
        Next
        ' ConvW is the reciprocal of ConvG, so dividing a unit weight by ConvW multiplies it by
        ' ConvG.
        ConvW = 1 / MyI.ConvG
        ' prevES starts at the last left surface point, whose Y serves as the left excavation
        ' level in the steps below; later it is reused to hold soil indices.
        prevES = MyST.SurfaceL.GetUpperBound(0)


        wat = MyST.Water.Z
        ' With a custom water surface, the level is read at the wall x instead of the flat Z.
        If MyST.Water.UseCustomSurface Then wat = MyST.Water.CustomSurface.Y_Surface(MyW.RES.x)

        ' v.total.l1(for the left side within every layer) at El. wall top
        MyW.SvTL(0, MyN) = 0
        MyW.SvTL(0, MyN) = 0
        Dim v As Double = 0
        ' SVE gives node 0 a starting stress only when the wall top lies below the excavation
        ' level; otherwise node 0 starts from zero.
        If WallTop < MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y Then
            v = SVE(P3.Slabs, MyN, MyW.RES.x, WallTop, wat, 0, MyST, MyB, MyWinst, True, MyU, MySoils, DS, False, UseCustomLineMode, SoilCodes(0), False, P3)
            MyW.SvTL(0, MyN) = MyW.SvTL(0, MyN) + v
        End If
        If MyB.Nlayers = 1 Then
            'one layer----------
            Dim gamma As Double
            current_layer = 1
            For I1 = 1 To MyW.SvTL.GetUpperBound(0)
                MyW.SvTL(I1, MyN) = 0
                If MyW.RES.EL(I1) <= wat Then
                    ' At or below the water level the total unit weight gt is used, above it the
                    ' dry weight gd, both scaled by ConvG.
                    gamma = MySoils(MyB.MyLayers(current_layer).LayerIndx).gt / ConvW
                Else
                    gamma = MySoils(MyB.MyLayers(current_layer).LayerIndx).gd / ConvW
                End If
                ' Each node adds the weight of the slice between it and the node above, clipped at
                ' the excavation level so only soil below the surface counts. Example: surface 10,
                ' node above at 12, this node at 8, gamma 18 gives 0 + 18 × (10 − 8) = 36.
                If MyW.RES.EL(I1) < MyST.SurfaceL(prevES).Y Then MyW.SvTL(I1, MyN) = MyW.SvTL(I1 - 1, MyN) + gamma * (Min(MyW.RES.EL(I1 - 1), MyST.SurfaceL(prevES).Y) - MyW.RES.EL(I1))

            Next I1
        ElseIf MyB.Nlayers > 1 Then
            'the wall has multi-layers---------
            current_layer = 1
            For I1 = 1 To MyW.SvTL.GetUpperBound(0)

                'here, add the boring layer properties at left wall side
                If current_layer + 1 <= MyB.Nlayers Then
                    ' The next layer's EL acts as its upper boundary. The index moves at most one
                    ' layer per node, so when two boundaries fall between adjacent nodes it
                    ' catches up only at the following nodes.
                    If MyW.RES.EL(I1) < MyB.MyLayers(current_layer + 1).EL Then current_layer += 1

                End If
                current_layer = Min(current_layer, MyB.Nlayers)
                Dim gamma As Double
                If MyW.RES.EL(I1) <= wat Then
                    gamma = MySoils(MyB.MyLayers(current_layer).LayerIndx).gt / ConvW
                Else
                    gamma = MySoils(MyB.MyLayers(current_layer).LayerIndx).gd / ConvW
                End If
                If MyW.RES.EL(I1) < MyST.SurfaceL(prevES).Y Then MyW.SvTL(I1, MyN) = MyW.SvTL(I1 - 1, MyN) + gamma * (Min(MyW.RES.EL(I1 - 1), MyST.SurfaceL(prevES).Y) - MyW.RES.EL(I1))


            Next I1


        End If

        'water pressure value reqruired!---------
        If wat > MyST.SurfaceL(prevES).Y Then

            ' Runs only when water stands above the excavation level. The first node at or below
            ' the water starts a single downward sweep (Exit For stops the search). Nodes still at
            ' or above ground take the plain water pressure. Nodes below ground gain gi, the
            ' weight of the water column. Example: water 12, surface 10, g 10, ConvG 1 give gi 20.
            ' The search starts at node 1, so node 0 is never the starting node.
            For I1 = 1 To MyW.RES.EL.GetUpperBound(0)
                If MyW.RES.EL(I1) <= wat Then
                    gi = (wat - MyST.SurfaceL(prevES).Y) * MyGWT.g / ConvW
                    For I2 = I1 To MyW.Nd
                        If MyW.RES.EL(I2) >= MyST.SurfaceL(prevES).Y Then
                            MyW.SvTL(I2, MyN) = MyW.WpresL(I2, MyN)

                        ElseIf MyW.RES.EL(I2) < MyST.SurfaceL(prevES).Y Then
                            MyW.SvTL(I2, MyN) = MyW.SvTL(I2, MyN) + gi
                        End If
                    Next I2
                    Exit For
                End If
            Next I1
        End If
        'the existence of slabs added to the vertical stress at left excavation side----------
        Dim v0 As Double
        If IncludeSlabsB = True Then
            For I1 = 0 To MyW.Nd
                ' Slab stress is evaluated at the wall x for each node's elevation.
                v0 = Slab_VerticalStressAtXZ(MyN, MyW.RES.x, MyW.RES.EL(I1), DS, tempUserCode, P3.Slabs)
                MyW.SvTL(I1, MyN) += v0
            Next I1
            ' After the loop v0 holds the value at node Nd, the wall bottom, which is the one
            ' reported.
            If v0 > 0 Then MyXML.Add_SimpleEqual("Slab weight at wall bottom on left side added to vertical stress, q", "slabs", CStr(Round(v0, 3)), DS.ProjectInfo.UnitS)
        End If

        'with lining on a plugged left side, the water head above the excavation is taken off the total vertical stress
        If MyST.Water.UseLining Then
            MyXML.Add_SimpleText("Lining is used (excavation side does not permit water to pass).")

            'find whether it is plugged
            If MyST.WaterIsPluggedLeft = True Then
                MyXML.Add_SimpleText("Left excavation side is plugged.")
                Dim excav0 As Double
                'calculate the same wat as above
                excav0 = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y
                ' wat2 is the water height above the excavation level times g and ConvG, the same
                ' quantity as gi above. Clamping at zero means a water table below the excavation
                ' takes nothing off.
                wat2 = wat - excav0
                wat2 = Max(wat2, 0)
                wat2 *= MyGWT.g * MyI.ConvG
                If wat2 > 0 Then
                    For I1 = 0 To MyW.Nd
                        ' Nodes at or below both the water and the excavation level lose wat2,
                        ' which removes the gi added to nodes below the surface in the
                        ' ponded-water step.
                        If MyW.RES.EL(I1) <= wat And MyW.RES.EL(I1) <= excav0 Then
                            MyW.SvTL(I1, MyN) += -wat2
                        End If
                    Next I1
                End If
            End If
        End If

        'calculate effective vertical stress -------
        ' vTotal here is looped befor---
        'calculates thesoil side j or i so as to find the value of vertical stress----
        For I1 = 0 To MyW.Nd
            ' Effective stress is total minus the pore pressure WpresL, which must already be
            ' filled for this stage.
            MyW.SvL(I1, MyN) = (MyW.SvTL(I1, MyN) - MyW.WpresL(I1, MyN))
            ' prevES now holds the soil index of the last reported node. A sample is written where
            ' SpLJ's soil index for this stage changes, and at the bottom node, but only for
            ' nonzero effective stress. The first comparison is against the surface index still
            ' held in prevES.
            If MyW.SpLJ(I1).SoilIndex(MyN) <> prevES Or I1 = MyW.Nd Then

                If MyW.SvL(I1, MyN) <> 0 Then
                    MyXML.Add_SimpleText("Sample vertical effective stress calculation on left wall side at El. " & Round(MyW.RES.EL(I1), 3) & " " & DS.ProjectInfo.UnitL)
                    MyXML.Add_SimpleEqual("Total vertical stress on left side " & GREEK_Sigma, "v.total.L", Round(MyW.SvTL(I1, MyN), 3), DS.ProjectInfo.UnitS)
                    MyXML.Add_SimpleEqual("Water pressure on left side at point u", "water.L", Round(MyW.WpresL(I1, MyN), 3), DS.ProjectInfo.UnitS)
                    MyXML.Add_TwoParameterSubtract(GREEK_Sigma, "v.eff", GREEK_Sigma, "v.total.L", "u", "water.L", Round(MyW.SvL(I1, MyN), 3), DS.ProjectInfo.UnitS)
                End If
                prevES = MyW.SpLJ(I1).SoilIndex(MyN)

            End If
        Next I1

    End Sub

    ''' <summary>
    ''' Mirrors the left routine for SvTR and SvR. The differences are that it uses water level
    ''' Zexc, takes the first right surface point SurfaceR(0) as excavation level and as the x for
    ''' SVE and custom water, starts the water sweep at node 0, and updates both sides in the slab
    ''' step.
    ''' </summary>
    Public Sub Calculate_VerticalStresses_SoilRightSide(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef MyB As MOD_BoringClass.Boring, ByRef MyST As MOD_StageClass.Stage, ByRef MyGWT As MODwater.GroundWater, ByRef MyU As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef MyI As MODprojectInfo.ProjectInformation, ByRef DS As MOD_DesignSection.DesignSection, ByRef Windex As Integer, ByRef UseCustomLineMode As Boolean, ByRef tempUserCode As General_SoilCode, ByRef IncludeSlabsB As Boolean, ByRef MyXML As MyXML_Result, ByRef MyWinst As MOD_WallResults.WallInstance, ByRef P3 As Project3D_Deep)


        Dim I1 As Integer, I2 As Integer
        Dim current_layer As Integer = 1
        Dim prevES As Integer
        Dim wat As Double, wat2 As Double, gi As Double
        Dim ConvW As Double = 1000


        Dim WallTop As Double = MyWinst.Top
        Try
            Dim LastWallEle As Integer = (DS.WallElements.Count - 1)
            WallTop = DS.WallElements(0).WallElementsTopEL(MyWinst, DS.WallElements, Windex)
        Catch ex As Exception
            WallTop = MyWinst.Top
        End Try

        For I1 = 0 To MyW.RES.EL.GetUpperBound(0)
            MyW.SvTR(I1, MyN) = 0
            MyW.SvR(I1, MyN) = 0
        Next
        ConvW = 1 / MyI.ConvG
        ' Index 0 selects the first right surface point as the excavation level.
        prevES = 0

        wat = MyST.Water.Zexc
        ' The custom water surface is read at SurfaceR(0).X, not at the wall x.
        If MyST.Water.UseCustomSurface Then wat = MyST.Water.CustomSurface.Y_Surface(MyST.SurfaceR(0).X)

        ' v.total.l at El. wall top
        MyW.SvTR(0, MyN) = 0

        If WallTop < MyST.SurfaceR(0).Y Then
            Dim v As Double = SVE(P3.Slabs, MyN, MyST.SurfaceR(0).X, WallTop, wat, 0, MyST, MyB, MyWinst, True, MyU, MySoils, DS, False, UseCustomLineMode, SoilCodes(0), False, P3)
            MyW.SvTR(0, MyN) = MyW.SvTR(0, MyN) + v
        End If

        If MyB.Nlayers = 1 Then
            'one layer----------
            Dim gamma As Double
            current_layer = 1
            ' The loop bound is Nd here, where the left side uses the upper bound of SvTL.
            For I1 = 1 To MyW.Nd
                MyW.SvTR(I1, MyN) = 0
                If MyW.RES.EL(I1) <= wat Then
                    gamma = MySoils(MyB.MyLayers(current_layer).LayerIndx).gt / ConvW
                Else
                    gamma = MySoils(MyB.MyLayers(current_layer).LayerIndx).gd / ConvW
                End If
                If MyW.RES.EL(I1) < MyST.SurfaceR(prevES).Y Then MyW.SvTR(I1, MyN) = MyW.SvTR(I1 - 1, MyN) + gamma * (Min(MyW.RES.EL(I1 - 1), MyST.SurfaceR(prevES).Y) - MyW.RES.EL(I1))

            Next I1
        ElseIf MyB.Nlayers > 1 Then
            'the wall has multi-layers---------



            current_layer = 1


            For I1 = 1 To MyW.Nd
                MyW.SvTR(I1, MyN) = 0.0#
                'here, add the boring layer properties at right wall side
                If current_layer + 1 <= MyB.Nlayers Then
                    ' The layer index advances one step at most per node, as on the left.
                    If MyW.RES.EL(I1) < MyB.MyLayers(current_layer + 1).EL Then current_layer += 1

                End If
                current_layer = Min(current_layer, MyB.Nlayers)
                Dim gamma As Double
                If MyW.RES.EL(I1) <= wat Then
                    gamma = MySoils(MyB.MyLayers(current_layer).LayerIndx).gt / ConvW
                Else
                    gamma = MySoils(MyB.MyLayers(current_layer).LayerIndx).gd / ConvW
                End If
                If MyW.RES.EL(I1) < MyST.SurfaceR(prevES).Y Then MyW.SvTR(I1, MyN) = MyW.SvTR(I1 - 1, MyN) + gamma * (Min(MyW.RES.EL(I1 - 1), MyST.SurfaceR(prevES).Y) - MyW.RES.EL(I1))

            Next I1


        End If

        'water pressure here where wat is above the right excavation surface
        If wat > MyST.SurfaceR(prevES).Y Then

            For I1 = 0 To MyW.Nd
                If MyW.RES.EL(I1) <= wat Then
                    ' gi is the weight of the water column between the water level and the right
                    ' excavation level, scaled by ConvG.
                    gi = (wat - MyST.SurfaceR(prevES).Y) * MyGWT.g / ConvW
                    For I2 = I1 To MyW.Nd
                        If MyW.RES.EL(I2) >= MyST.SurfaceR(prevES).Y Then
                            MyW.SvTR(I2, MyN) = MyW.WpresR(I2, MyN)

                        ElseIf MyW.RES.EL(I2) < MyST.SurfaceR(prevES).Y Then
                            MyW.SvTR(I2, MyN) = MyW.SvTR(I2, MyN) + gi
                        End If
                    Next I2
                    Exit For
                End If
            Next I1
        End If
        'the existence of slabs added to the vertical stress in the left and right excavation sides----------
        Dim v0 As Double, v0B As Double
        If IncludeSlabsB = True Then
            For I1 = 0 To MyW.Nd
                v0 = Slab_VerticalStressAtXZ(MyN, MyW.RES.x, MyW.RES.EL(I1), DS, tempUserCode, P3.Slabs)
                v0B = Slab_VerticalStressAtXZ(MyN, MyST.SurfaceR(0).X, MyW.RES.EL(I1), DS, tempUserCode, P3.Slabs)
                ' Both totals receive slab stress here: the left at the wall x, the right at
                ' SurfaceR(0).X. SvL is not recomputed in this routine, so the extra left slab
                ' stress reaches only SvTL.
                MyW.SvTL(I1, MyN) += v0
                MyW.SvTR(I1, MyN) += v0B
            Next I1
            ' v0 and v0B hold the bottom-node values after the loop.
            If v0 > 0 Then MyXML.Add_SimpleEqual("Slab weight at wall bottom on left side added to vertical stress, q", "slabs", CStr(Round(v0, 3)), DS.ProjectInfo.UnitS)
            If v0B > 0 Then MyXML.Add_SimpleEqual("Slab weight at wall bottom on right side added to vertical stress, q", "slabs", CStr(Round(v0B, 3)), DS.ProjectInfo.UnitS)
        End If

        'with lining on a plugged right side, the water head above the excavation is taken off the total vertical stress
        If MyST.Water.UseLining Then
            MyXML.Add_SimpleText("Lining is used (excavation side does not permit water to pass).")

            'find whether it is plugged
            If MyST.WaterIsPluggedRight = True Then
                MyXML.Add_SimpleText("Right excavation side is plugged.")
                Dim excav0 As Double
                'calculate the same wat as above
                excav0 = MyST.SurfaceR(0).Y
                ' Same offset as on the left, measured from the first right surface point.
                wat2 = wat - excav0
                wat2 = Max(wat2, 0)
                wat2 *= MyGWT.g * MyI.ConvG
                If wat2 > 0 Then
                    For I1 = 0 To MyW.Nd
                        If MyW.RES.EL(I1) <= wat And MyW.RES.EL(I1) <= excav0 Then
                            MyW.SvTR(I1, MyN) += -wat2
                        End If
                    Next I1
                End If
            End If
        End If
        'calculates thesoil side j or i so as to find the value of vertical stress----
        For I1 = 0 To MyW.Nd
            MyW.SvR(I1, MyN) = (MyW.SvTR(I1, MyN) - MyW.WpresR(I1, MyN))
            ' prevES started at 0 here, so the first comparison is against soil index 0.
            If MyW.SpRJ(I1).SoilIndex(MyN) <> prevES Or I1 = MyW.Nd Then

                If MyW.SvR(I1, MyN) <> 0 Then
                    MyXML.Add_SimpleText("Sample vertical effective stress calculation on right wall side at El. " & Round(MyW.RES.EL(I1), 3) & " " & DS.ProjectInfo.UnitL)
                    MyXML.Add_SimpleEqual("Total vertical stress on right side " & GREEK_Sigma, "v.total.R", Round(MyW.SvTR(I1, MyN), 3), DS.ProjectInfo.UnitS)
                    MyXML.Add_SimpleEqual("Water pressure on right side at point u", "water.R", Round(MyW.WpresR(I1, MyN), 3), DS.ProjectInfo.UnitS)
                    MyXML.Add_TwoParameterSubtract(GREEK_Sigma, "v.eff", GREEK_Sigma, "v.total.R", "u", "water.R", Round(MyW.SvR(I1, MyN), 3), DS.ProjectInfo.UnitS)
                End If
                prevES = MyW.SpRJ(I1).SoilIndex(MyN)
            End If
        Next I1

    End Sub

    ''' <summary>
    ''' Adds to SvTL and SvTR the vertical stress spread onto the wall nodes by the soil above each
    ''' side's excavation level. The surface is treated as strips of width dx, each carrying the
    ''' soil weight from EQVS_Stress. Only the totals change; SvL and SvR are left as they were.
    ''' </summary>
    Public Sub Elastic_VerticalStresses(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByVal MyB As MOD_BoringClass.Boring, ByRef MyST As MOD_StageClass.Stage, ByRef MyGWT As MODwater.GroundWater, ByRef MyU As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Winst As MOD_WallResults.WallInstance, ByRef P3 As Project3D_Deep)
        Dim I1 As Integer
        Dim dx As Double
        Dim al As Double, x As Double, y As Double, R2 As Double, zeta As Double
        Dim q As Double, qtotal As Double
        ' Poisson ratio fixed at 0.25 inside the elastic term.
        Dim ni As Double = 0.25


        Dim nw As Integer = MyW.Nd
        ' With upper bound nw each array has Nd + 1 entries, one per node.
        Dim array1(nw) As Double, array2(nw) As Double
        For I1 = 0 To MyW.Nd
            array1(I1) = 0
            array2(I1) = 0
        Next


        'left side-------------------------
        Dim jp As Integer = MyST.SurfaceL.GetUpperBound(0)

        ' Strip width equals node spacing. Example: nodes from 10 down to 0 with Nd 20 give dx
        ' 0.5.
        dx = (MyW.RES.EL(0) - MyW.RES.EL(MyW.Nd)) / (MyW.Nd)

        qtotal = 0
        ' Steps from the last left surface point toward SurfaceL(0).X. With a negative step the
        ' body runs only if SurfaceL(0).X is no greater than the starting X.
        For al = MyST.SurfaceL(jp).X To MyST.SurfaceL(0).X Step -dx
            q = EQVS_Stress(al, MyN, MyST, MyB, True, Winst, MyU, MySoils, MyI, P3)
            ' Trapezoid rule: the previous q (kept in qtotal by the assignment after the node
            ' loop) plus the current q, times dx / 2, gives the strip load. Example: 10 and 14
            ' with dx 0.5 give 6. On the first strip the previous value is zero, so only q × dx /
            ' 2 counts.
            qtotal = (qtotal + q) * dx / 2
            ' Horizontal distance from the wall to the strip, offset by half a strip.
            x = MyW.RES.x - al + dx / 2
            'here we seek to find the contribution of stress qTotal, on every point of the wall's resolution [nm, mmax]

            For I1 = 0 To nw
                ' Vertical distance between the node and the ground height that Y_Surface returns
                ' for x.
                y = Abs(MyW.RES.EL(I1) - Y_Surface(MyN, x, MyST, Winst, P3, False))
                R2 = y ^ 2 + x ^ 2
                If R2 > 0 And qtotal <> 0 Then
                    ' Elastic term with ni 0.25, so (3-2ni)/2 is 1.25 and 2π(1-ni) is 1.5π.
                    ' Example: qtotal 6, y 4 and x 3 give R2 25 and zeta about 0.2037 × (1.25 -
                    ' 0.36) ≈ 0.181. R2 is tested so the division never runs with zero.
                    zeta = qtotal * y / (2 * PI * (1 - ni) * R2) * ((3 - 2 * ni) / 2 - (x ^ 2 / R2))
                Else
                    zeta = 0
                End If
                ' Nodes at or above the left excavation level receive no elastic stress.
                If MyW.RES.EL(I1) >= MyST.SurfaceL(jp).Y Then zeta = 0
                array1(I1) = array1(I1) + zeta
            Next I1
            ' The raw q is kept so the next strip's trapezoid can use it.
            qtotal = q
        Next al

        'local total stress=qtotal-local water pressure distribution----------
        For I1 = 0 To nw
            MyW.SvTL(I1, MyN) = MyW.SvTL(I1, MyN) + array1(I1) 'local vertical stress
        Next I1

        'right side-----------------

        jp = MyST.SurfaceR.GetUpperBound(0)

        dx = (MyW.RES.EL(0) - MyW.RES.EL(MyW.Nd)) / (MyW.Nd)
        q = 0
        qtotal = 0
        ' Steps outward from the first right surface point by +dx. The body runs only if the last
        ' point's X is at least the first's.
        For al = MyST.SurfaceR(0).X To MyST.SurfaceR(jp).X Step dx
            q = EQVS_Stress(al, MyN, MyST, MyB, False, Winst, MyU, MySoils, MyI, P3)


            qtotal = (qtotal + q) * dx / 2

            ' Distance is measured from the first right surface point, not from the wall x.
            x = al - MyST.SurfaceR(0).X + dx / 2

            For I1 = 0 To nw

                y = Abs(MyW.RES.EL(I1) - Y_Surface(MyN, x, MyST, Winst, P3, False))
                R2 = y ^ 2 + x ^ 2

                If R2 > 0 And qtotal <> 0 Then
                    zeta = (qtotal * y / (2 * PI * (1 - ni) * R2)) * ((3 - 2 * ni) / 2 - (x ^ 2 / R2))
                Else
                    zeta = 0
                End If
                ' Nodes at or above the right excavation level receive no elastic stress.
                If MyW.RES.EL(I1) >= MyST.SurfaceR(0).Y Then zeta = 0
                array2(I1) = array2(I1) + zeta

            Next I1
            qtotal = q

        Next al

        For I1 = 0 To nw
            MyW.SvTR(I1, MyN) = MyW.SvTR(I1, MyN) + array2(I1)

        Next I1

    End Sub


    ''' <summary>
    ''' Returns the weight of the soil column between the side's excavation level Zprev and the
    ''' ground height Zcal at X, scaled by ConvG. It is positive when the ground at X is above Zprev
    ''' and negative when below. The total unit weight gt is used throughout, with no water check.
    ''' </summary>
    Public Function EQVS_Stress(ByVal X As Double, ByVal MyN As Integer, ByRef MyST As MOD_StageClass.Stage, ByRef MyB As MOD_BoringClass.Boring, ByVal IsAtLeft As Boolean, ByRef MyW As MOD_WallResults.WallInstance, ByVal MyU As Integer, ByRef MySoils As List(Of Soil), ByRef MyI As MODprojectInfo.ProjectInformation, ByRef P3 As Project3D_Deep) As Double
        Dim MyConversion As Double = 1000
        Select Case MyU 'check units
            Case 1 'MPa units
                MyConversion = 1000
            Case 2 'kPa units
                MyConversion = 1
        End Select
        ' The conversion used is always 1 / ConvG, replacing whatever the Select Case set.
        MyConversion = 1 / MyI.ConvG
        Dim cur_layer As Double = MyB.Nlayers

        'calculation of previous elevation and GammaPrev
        Dim Zprev As Double
        Dim Zcal As Double
        Dim esprev As Double
        ' The left side takes its excavation level from the last left surface point, the right
        ' side from the first right point; both read Zcal from Y_Surface at X.
        If IsAtLeft Then
            esprev = MyST.SurfaceL.GetUpperBound(0)
            Zprev = MyST.SurfaceL(esprev).Y
            Zcal = Y_Surface(MyN, X, MyST, MyW, P3, False)
        End If
        If IsAtLeft = False Then
            esprev = 0
            Zprev = MyST.SurfaceR(esprev).Y
            Zcal = Y_Surface(MyN, X, MyST, MyW, P3, False)
        End If

        Dim I1 As Integer
        Dim L2 As Integer
        Dim L1 As Integer
        If cur_layer > 1 Then
            L1 = 1
            L2 = 1
            ' Scanning from the deepest layer upward, L1 becomes the deepest layer whose EL is at
            ' or above Zprev; if no layer from 2 down qualifies, it stays 1. The next loop finds
            ' L2 for Zcal the same way.
            For I1 = CInt(cur_layer) To 2 Step -1
                If Zprev <= MyB.MyLayers(I1).EL Then
                    L1 = I1 'the layer in which the X belongs
                    Exit For
                End If
            Next I1
            For I1 = CInt(cur_layer) To 2 Step -1
                If Zcal <= MyB.MyLayers(I1).EL Then
                    L2 = I1 'the layer in which the X belongs
                    Exit For
                End If
            Next I1

        Else

            L2 = 1
            L1 = 1
        End If

        'so far, we know in whihc Layer we are at for both L1 and L2
        'V3 can be expressed as the total vertiacl stress at zprev elevation-----------
        Dim elN As Double
        Dim gammai As Double
        ' gammai starts at zero, the default for a Double.
        If Zcal <= Zprev Then
            If L2 > L1 Then
                'check exact space between zprev and lowest layer's can be <ac-----------
                elN = Zprev
                ' When this loop ends, I1 equals L2, so the final segment down to Zcal uses layer
                ' L2's weight.
                For I1 = L1 To L2 - 1
                    gammai -= (elN - MyB.MyLayers(I1 + 1).EL) * MySoils(MyB.MyLayers(I1).LayerIndx).gt
                    elN = MyB.MyLayers(I1 + 1).EL
                Next I1
                gammai -= (elN - Zcal) * MySoils(MyB.MyLayers(I1).LayerIndx).gt
            Else

                gammai = -(Zprev - Zcal) * MySoils(MyB.MyLayers(L1).LayerIndx).gt

            End If
        Else

            If L1 > L2 Then
                'use Zcal as the layer---------
                elN = Zcal
                For I1 = L2 To L1 - 1
                    ' When this loop ends, I1 equals L1, so the final segment down to Zprev uses
                    ' layer L1's weight.
                    gammai += (elN - MyB.MyLayers(I1 + 1).EL) * MySoils(MyB.MyLayers(I1).LayerIndx).gt
                    elN = MyB.MyLayers(I1 + 1).EL
                Next I1
                ' Example: Zprev 2, Zcal 8, layer 2 EL 6, gt 18 in layer 1 and 20 in layer 2. This
                ' gives L2 = 1, L1 = 2 and gammai = (8 − 6) × 18 + (6 − 2) × 20 = 116.
                gammai += (elN - Zprev) * MySoils(MyB.MyLayers(I1).LayerIndx).gt

            Else

                ' Single layer: Zprev 5, Zcal 8 and gt 20 give 60.
                gammai = (Zcal - Zprev) * MySoils(MyB.MyLayers(L1).LayerIndx).gt

            End If
        End If

        ' Dividing by MyConversion multiplies by ConvG.
        Return gammai / MyConversion
    End Function

    Public Function Set_WallStresses_AtRest(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByVal LeftSpr As Boolean, ByVal RightSpr As Boolean)
        Dim I1 As Integer
        If LeftSpr = True Then 'based on the current design model two springs are acting on each side, still., there is a soil reaction vector defined on each wall node on both of the left and right wall sides. The value of So2 for every node and every of the "two" springs has to be calculated------------------
            For I1 = 0 To MyW.Nd
                ' Example: SvL 50 and Ko 0.5 give So 25. Both springs share the node's vertical
                ' stress but each uses its own Ko.
                MyW.SpLI(I1).So(MyN) = MyW.SvL(I1, MyN) * MyW.SpLI(I1).Ko(MyN)
                MyW.SpLJ(I1).So(MyN) = MyW.SvL(I1, MyN) * MyW.SpLJ(I1).Ko(MyN)
            Next
        End If

        If RightSpr = True Then
            For I1 = 0 To MyW.Nd
                ' The right side uses SvR in the same way.
                MyW.SpRI(I1).So(MyN) = MyW.SvR(I1, MyN) * MyW.SpRI(I1).Ko(MyN)
                MyW.SpRJ(I1).So(MyN) = MyW.SvR(I1, MyN) * MyW.SpRJ(I1).Ko(MyN)
            Next
        End If
    End Function


End Module

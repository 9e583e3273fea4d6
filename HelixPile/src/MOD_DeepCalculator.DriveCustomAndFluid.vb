Imports System.Math
Imports HelixPile.ModMain

Partial Module MOD_DeepCalculator

    Public Sub Drive_Zero_BelowSubgrade(ByVal MyN As Integer, ByVal DR_Side As Integer, ByRef MyW As MOD_WallResults.WallResults)
        Dim i As Integer
        Dim exL As Double

        If DR_Side = -1 Then 'left side

            exL = MyW.SpLI(MyW.RES.iExc(MyN)).R(MyN) ' Keep exc. soil pressure
            For i = MyW.RES.iExc(MyN) To MyW.Nd
                MyW.SpLI(i).R(MyN) = 0
                MyW.SpLJ(i).R(MyN) = 0
            Next

            MyW.SpLI(MyW.RES.iExc(MyN)).R(MyN) = exL ' Bring back exc. soil pressure
            MyW.SpLJ(MyW.Nd).R(MyN) = 0

        Else 'right side

            exL = MyW.SpRI(MyW.RES.iExc(MyN)).R(MyN) ' Keep exc. soil pressure
            For i = MyW.RES.iExc(MyN) To MyW.Nd
                MyW.SpRI(i).R(MyN) = 0
                MyW.SpRJ(i).R(MyN) = 0
            Next

            MyW.SpRI(MyW.RES.iExc(MyN)).R(MyN) = exL ' Bring back exc. soil pressure
            MyW.SpRJ(MyW.Nd).R(MyN) = 0

        End If

    End Sub

    ''' <summary>
    ''' Custom resisting side pressures.
    ''' </summary>
    Public Sub Drive_Custom(ByRef MyN As Integer, ByRef DR_Side As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef ST As MOD_StageClass.Stage)
        Dim i As Integer
        Dim II As Integer
        Dim UP As Integer
        Dim Slope As Double
        Dim tmpX As Double
        Dim Pleft(MyW.Nd) As Double
        Dim Pright(MyW.Nd) As Double

        ' UP is the index of the last point. An empty list gives -1 and writes zero everywhere,
        ' one point gives a constant pressure below it, and two or more points are read as
        ' segments.
        UP = ST.DR_PRESS.PT.Count - 1

        If UP > 0 Then

            For II = 0 To UP - 1
                ' Only segments whose second point is lower are interpolated; segments that rise
                ' are ignored.
                If ST.DR_PRESS.Y(II + 1) < ST.DR_PRESS.Y(II) Then 'For all segments going down
                    Try
                        ' Example: points (Y=10, P=0) and (Y=0, P=50) give Slope = 50 / -10 = -5,
                        ' so a node at EL 4 gets 0 + (-5)(4 - 10) = 30.
                        Slope = (ST.DR_PRESS.P(II + 1) - ST.DR_PRESS.P(II)) / (ST.DR_PRESS.Y(II + 1) - ST.DR_PRESS.Y(II))
                    Catch ex As Exception

                    End Try
                    For i = 0 To MyW.Nd
                        ' Both segment ends are inclusive, so a node shared by two segments takes
                        ' the value of the later segment.
                        If MyW.RES.EL(i) <= ST.DR_PRESS.Y(II) And MyW.RES.EL(i) >= ST.DR_PRESS.Y(II + 1) Then
                            tmpX = ST.DR_PRESS.P(II) + Slope * (MyW.RES.EL(i) - ST.DR_PRESS.Y(II))
                            Pleft(i) = tmpX
                            Pright(i) = tmpX
                        End If
                        ' Leaving the loop here relies on elevations falling with the index, so no
                        ' later node can lie inside this segment.
                        If MyW.RES.EL(i) < ST.DR_PRESS.Y(II + 1) Then Exit For
                    Next
                ElseIf ST.DR_PRESS.Y(II) = ST.DR_PRESS.Y(II + 1) Then
                    For i = 0 To MyW.Nd - 1
                        If ST.DR_PRESS.Y(II) <= MyW.RES.EL(i) And ST.DR_PRESS.Y(II) > MyW.RES.EL(i + 1) Then
                            Pleft(i) = ST.DR_PRESS.P(II)
                            Pright(i) = ST.DR_PRESS.P(II + 1)
                        End If
                    Next
                End If
            Next
        ElseIf UP = 0 Then
            ' A single point (Y0, P0) applies P0 to every node below Y0. A node exactly at Y0 gets
            ' I = 0 and J = P0, which starts the pressure there as a step.
            tmpX = ST.DR_PRESS.P(0)
            For i = 0 To MyW.Nd
                If MyW.RES.EL(i) < ST.DR_PRESS.Y(0) Then
                    Pleft(i) = tmpX
                    Pright(i) = tmpX
                End If
                If MyW.RES.EL(i) = ST.DR_PRESS.Y(0) Then
                    Pleft(i) = 0
                    Pright(i) = tmpX
                End If
            Next
        End If

        'Bottom is always 0
        Pright(MyW.Nd) = 0
        ' Only -1 writes the left arrays and only 1 writes the right arrays; any other flag leaves
        ' the wall results unchanged.
        If DR_Side = -1 Then
            For i = 0 To MyW.Nd
                MyW.SpLI(i).R(MyN) = Pleft(i)
                MyW.SpLJ(i).R(MyN) = Pright(i)
            Next
        ElseIf DR_Side = 1 Then
            For i = 0 To MyW.Nd
                MyW.SpRI(i).R(MyN) = Pleft(i)
                MyW.SpRJ(i).R(MyN) = Pright(i)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Calculates side pressures above and below water table.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Drive_FluidPressures(ByRef MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef Dr_Side As Integer, ByRef ST As MOD_StageClass.Stage)

        Dim Lwa As Double
        Dim Rwa As Double
        ' Lwa and Rwa receive the water elevations on each side at the wall position RES.x.
        ST.GetLeftRightWaterElev(Lwa, Rwa, MyW.RES.x)

        Dim gamma As Double
        Dim gamma1 As Double

        Select Case ST.Drive_FluidPressureMode
            Case DrvFluidPressureModes.ConstantGamma

                ' Zero or negative flags load the left side.
                If Dr_Side <= 0 Then
                    ' Pressure stacks on left side of the wall

                    Dim srfEL As Double = ST.GetSurfaceELleft
                    ' i is the node at the ground surface. If the surface is not above the bottom
                    ' node, the sub exits without writing anything.
                    Dim i As Integer = MOD_Walls.Find_iAtEL(MyW.RES.EL, srfEL)
                    Dim nd As Integer = MyW.GetNd
                    If Not (srfEL > MyW.RES.EL(nd)) Then Exit Sub

                    ' Clamping keeps a negative search result from being used as an index. Nodes
                    ' above i are left as they were.
                    i = Max(i, 0)
                    i = Max(i, 0)

                    MyW.SpLI(i).R(MyN) = 0
                    MyW.SpLJ(i).R(MyN) = 0

                    ' dpth is the dry soil thickness above the water table, and it is zero when
                    ' the water is at or above the surface.
                    Dim dpth As Double = Max((srfEL - Lwa), 0)

                    For j = i + 1 To nd

                        If MyW.RES.EL(j) < Lwa Then
                            ' Example: surface 10, water 6, dry weight 18, submerged weight 10 and
                            ' node EL 2 give 4*18 + (6 - 2)*10 = 112. With the water at 12
                            ' instead, dpth is 0 and Min caps the wet depth at the surface, giving
                            ' (10 - 2)*10 = 80.
                            MyW.SpLI(j).R(MyN) = dpth * ST.mDriveFluid_AboveGWT + (Min(Lwa, srfEL) - MyW.RES.EL(j)) * ST.mDriveFluid_GWT
                        Else
                            MyW.SpLI(j).R(MyN) = ST.mDriveFluid_AboveGWT * (srfEL - MyW.RES.EL(j))
                        End If
                        ' J equals I, so the pressure has no jump at interior nodes.
                        MyW.SpLJ(j).R(MyN) = MyW.SpLI(j).R(MyN)
                    Next
                    ' Zeroing the bottom J value keeps the pressure at the wall tip at zero.
                    MyW.SpLJ(nd).R(MyN) = 0 'bottom always has zero soil pressure

                Else
                    ' Right side of the wall

                    Dim srfEL As Double = ST.GetSurfaceELright
                    ' Mirrors the left branch, using the right surface, Rwa and the SpR arrays.
                    Dim i As Integer = MOD_Walls.Find_iAtEL(MyW.RES.EL, srfEL)
                    Dim nd As Integer = MyW.GetNd
                    If Not (srfEL > MyW.RES.EL(nd)) Then Exit Sub

                    i = Max(i, 0)

                    MyW.SpRI(i).R(MyN) = 0
                    MyW.SpRJ(i).R(MyN) = 0

                    Dim dpth As Double = Max((srfEL - Rwa), 0)

                    For j = i + 1 To nd
                        If MyW.RES.EL(j) < Rwa Then
                            MyW.SpRI(j).R(MyN) = dpth * ST.mDriveFluid_AboveGWT + (Min(Rwa, srfEL) - MyW.RES.EL(j)) * ST.mDriveFluid_GWT
                        Else
                            MyW.SpRI(j).R(MyN) = ST.mDriveFluid_AboveGWT * (srfEL - MyW.RES.EL(j))
                        End If
                        MyW.SpRJ(j).R(MyN) = MyW.SpRI(j).R(MyN)
                    Next
                    MyW.SpRJ(nd).R(MyN) = 0 ' Bottom always has zero soil pressure

                End If

            ' In this mode pressure is built node by node from the one above it instead of from a
            ' closed formula.
            Case DrvFluidPressureModes.JMSqurz

                If Dr_Side <= 0 Then
                    ' Pressure stacks on left side of the wall

                    Dim srfEL As Double = ST.GetSurfaceELleft
                    Dim i As Integer = MOD_Walls.Find_iAtEL(MyW.RES.EL, srfEL)
                    Dim nd As Integer = MyW.GetNd
                    If Not (srfEL > MyW.RES.EL(nd)) Then Exit Sub

                    i = Max(i, 0)
                    i = Max(i, 0)

                    MyW.SpLI(i).R(MyN) = 0
                    MyW.SpLJ(i).R(MyN) = 0

                    For j = i + 1 To nd

                        ' gamma holds the element thickness between nodes j-1 and j. gamma1 holds
                        ' the unit weight, picked by comparing the upper node with the water
                        ' elevation.
                        gamma = MyW.RES.EL(j - 1) - MyW.RES.EL(j)
                        gamma1 = ST.mDriveFluid_AboveGWT
                        If MyW.RES.EL(j - 1) < Lwa Then gamma1 = ST.mDriveFluid_GWT

                        ' The result is the previous node's value plus the layer weight minus
                        ' WpresL(j, MyN), and it cannot fall below zero. For example, 30 + 18*2 -
                        ' 10 = 56. Each subtraction carries into every node below it.
                        MyW.SpLI(j).R(MyN) = Max(MyW.SpLI(j - 1).R(MyN) + gamma1 * gamma - MyW.WpresL(j, MyN), 0)
                        MyW.SpLJ(j).R(MyN) = MyW.SpLI(j).R(MyN)
                    Next

                Else
                    ' Right side of the wall

                    Dim srfEL As Double = ST.GetSurfaceELright
                    ' Mirrors the left branch with the right surface, Rwa and WpresR.
                    Dim i As Integer = MOD_Walls.Find_iAtEL(MyW.RES.EL, srfEL)
                    Dim nd As Integer = MyW.GetNd
                    If Not (srfEL > MyW.RES.EL(nd)) Then Exit Sub

                    i = Max(i, 0)

                    MyW.SpRI(i).R(MyN) = 0
                    MyW.SpRJ(i).R(MyN) = 0

                    For j = i + 1 To nd

                        gamma = MyW.RES.EL(j - 1) - MyW.RES.EL(j)
                        gamma1 = ST.mDriveFluid_AboveGWT
                        If MyW.RES.EL(j - 1) < Rwa Then gamma1 = ST.mDriveFluid_GWT

                        MyW.SpRI(j).R(MyN) = Max(MyW.SpRI(j - 1).R(MyN) + gamma1 * gamma - MyW.WpresR(j, MyN), 0)
                        MyW.SpRJ(j).R(MyN) = MyW.SpRI(j).R(MyN)
                    Next

                End If
        End Select
    End Sub

    ''' <summary>
    ''' Defines driving side pressures according to user load model.
    ''' </summary>
    Public Sub Drive_UserDefinedSlopeMethod(ByRef MyN As Integer, ByRef DR_Side As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef ST As MOD_StageClass.Stage, ByRef DS As MOD_DesignSection.DesignSection,
                                            ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result)

        'Will work only for one side at a time. This is by intend.

        Dim wtLoc As Double
        Dim WLEl As Double
        Dim elr As Double
        Dim elL As Double

        ' A nonpositive flag reads the first point of the right surface, and a positive flag reads
        ' the last point of the left surface. The point's Y is the starting elevation and its X
        ' locates the water table lookup.
        If DR_Side <= 0 Then

            WLEl = ST.SurfaceR(0).Y
            elL = ST.SurfaceR(0).X

        Else

            WLEl = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
            elL = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X

        End If

        elr = WLEl

        ' If the start lies at or below the active wall bottom, there is no envelope to build and
        ' nothing is applied.
        If elr <= ST.WallBottomActive Then Exit Sub

        ' The water elevation is taken at that X for stage MyN.
        wtLoc = Water_EL(MyN, elL, DS, 0, DS.Staging(0).S(MyN)) 'water elevation

        'Define new pressure driver
        Dim i As Integer
        ' i is the bottom node index; the envelope's last point is placed at that node's
        ' elevation.
        i = MyW.RES.EL.GetUpperBound(0)
        Dim Pleft(i) As Double
        Dim Pright(i) As Double

        Dim TmpCustomPressure As New ModMain.CustomPressureEnvelope
        Dim tmpP As Double = ST.Drive_ActiveSlopeSettingsBelowGrade.PressureStart
        Dim H1elR As Double
        ' With UseH the start pressure scales with the retained height instead of using
        ' PressureStart. For example, surfaces at 20 and 12 with WLEl 12 give H = 8, and mH = 0.5
        ' gives a start pressure of 4.
        If ST.Drive_ActiveSlopeSettingsBelowGrade.UseH Then
            H1elR = Max(Max(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ST.SurfaceR(0).Y) - WLEl, 0)
            tmpP = ST.Drive_ActiveSlopeSettingsBelowGrade.mH * H1elR
        End If

        ' The XML entries only report the inputs and results; they change none of the pressures.
        If OptRecordXML Then
            MyXML.Add_SimpleText("Calculate active side pressures below excavation with user defined passive slope method.")
            If Not ST.Drive_ActiveSlopeSettingsBelowGrade.UseH Then
                MyXML.Add_SimpleEqual("P", "ao", Round(ST.Drive_ActiveSlopeSettingsBelowGrade.PressureStart, 4), DS.ProjectInfo.UnitS & " assumed starting passive pressure at")
            Else
                ' Wall will potentially develop active pressure higher above EXC. surface
                ' This will allow to consider soil arching effect.
                MyXML.Add_TwoParameterMultiply("P", "ao", "m", "", "H", "exc", Round(tmpP, 4) & DS.ProjectInfo.UnitS,
                                               " ", Round(ST.Drive_ActiveSlopeSettingsBelowGrade.mH, 4), Round(H1elR, 3))
                MyXML.Add_SimpleEqual("P", "ao", Round(ST.Drive_ActiveSlopeSettingsBelowGrade.PressureStart, 4), DS.ProjectInfo.UnitS & " assumed starting passive pressure at")
            End If
            MyXML.Add_OneParameterMergeTwoParameterFraction("Active slope above water m", "a1", Round(ST.Drive_ActiveSlopeSettingsBelowGrade.ActiveSlope, 3), "", "", DS.ProjectInfo.UnitF, "", DS.ProjectInfo.UnitL & "3", "", " ", " ")
            MyXML.Add_OneParameterMergeTwoParameterFraction("Active slope below water m", "a2", Round(ST.Drive_ActiveSlopeSettingsBelowGrade.ActiveSlopeBelowGWT, 3), "", "", DS.ProjectInfo.UnitF, "", DS.ProjectInfo.UnitL & "3", "", " ", " ")
            MyXML.Add_SimpleEqual("EL", "exc", Round(WLEl, 3) & DS.ProjectInfo.UnitL, " excavation elevation.")
            MyXML.Add_TwoParameterSubtract("EL", "o", "EL", "exc", "D", "o", Round(elr, 3) & DS.ProjectInfo.UnitL, " elevation for starting passive pressure.")
            MyXML.Add_SimpleEqual("EL", "water", Round(wtLoc, 3) & DS.ProjectInfo.UnitL, " water table elevation.")

        End If

        ' Example with water between the start and the bottom: start 10, pressure 5, water 6,
        ' bottom 0, slopes 2 above and 1 below water. This gives 5 + 4*2 = 13 at the water table
        ' and 13 + 6*1 = 19 at the bottom.
        If wtLoc > MyW.RES.EL(i) And wtLoc < elr Then
            ' Water table if below drive point of a custom pressure function and above the bottom of the wall

            TmpCustomPressure.PT = New List(Of MODgraphs.Dpoint) From {Nothing, Nothing, Nothing}

            'This point is set to location of at the bottom of the excavation
            TmpCustomPressure.PT(0) = New MODgraphs.Dpoint With {.Y = elr, .X = tmpP}

            'This point is set to water elevation
            TmpCustomPressure.PT(1) = New MODgraphs.Dpoint With {.Y = wtLoc, .X = TmpCustomPressure.P(0) + (elr - wtLoc) * ST.Drive_ActiveSlopeSettingsBelowGrade.ActiveSlope}

            'This point is set to the bottom elevation of the wall
            TmpCustomPressure.PT(2) = New MODgraphs.Dpoint With {.Y = MyW.RES.EL(i), .X = TmpCustomPressure.P(1) + (wtLoc - MyW.RES.EL(i)) * ST.Drive_ActiveSlopeSettingsBelowGrade.ActiveSlopeBelowGWT}

            If OptRecordXML Then
                MyXML.Add_SimpleText("Water table is between starting passive pressure elevation and wall bottom.")
                MyXML.Add_TwoParameterSubtract("d", "1", "EL", "o", "EL", "water", Round(elr - wtLoc, 3), DS.ProjectInfo.UnitL)
                MyXML.Add_ThreeParameterMerge("P", "aw.El(" & Round(wtLoc, 3) & ")", "P", "ao", "", "+", "", "d", "1", "", "", "m", "a1", "", "", Round(TmpCustomPressure.P(1), 4), DS.ProjectInfo.UnitS & ", active pressure at water El.")
                MyXML.Add_SimpleEqual("EL", "bottom", Round(MyW.RES.EL(i), 3), DS.ProjectInfo.UnitL)
                MyXML.Add_TwoParameterSubtract("d", "2", "EL", "water", "EL", "bottom", Round(wtLoc - MyW.RES.EL(i), 3), DS.ProjectInfo.UnitL)
                MyXML.Add_ThreeParameterMerge("P", "aw.El(" & Round(MyW.RES.EL(i), 3) & ")", "P", "w.El(" & Round(wtLoc, 3) & ")", "", "+", "", "d", "2", "", "", "m", "a2", "", "", Round(TmpCustomPressure.P(2), 4), DS.ProjectInfo.UnitS & ", active pressure at bottom El.")
            End If
        ElseIf wtLoc >= elr Then
            ' Water table is above or equal to the starting active pressure point

            TmpCustomPressure.PT = New List(Of MODgraphs.Dpoint) From {Nothing, Nothing}
            ' Water at or above the start puts the whole depth below water, so only the
            ' below-water slope is used.
            TmpCustomPressure.PT(0) = New MODgraphs.Dpoint With {.Y = elr, .X = tmpP}
            TmpCustomPressure.PT(1) = New MODgraphs.Dpoint With {.Y = MyW.RES.EL(i), .X = TmpCustomPressure.P(0) + (elr - MyW.RES.EL(i)) * ST.Drive_ActiveSlopeSettingsBelowGrade.ActiveSlopeBelowGWT}
            If OptRecordXML Then
                MyXML.Add_SimpleText("Water table is at or above starting active pressure elevation.")
                MyXML.Add_SimpleEqual("EL", "bottom", Round(MyW.RES.EL(i), 3), DS.ProjectInfo.UnitL)
                MyXML.Add_TwoParameterSubtract("d", "2", "EL", "o", "EL", "bottom", Round(elr - MyW.RES.EL(i), 3), DS.ProjectInfo.UnitL)
                MyXML.Add_ThreeParameterMerge("P", "aw.El(" & Round(MyW.RES.EL(i), 3) & ")", "P", "ao", "", "+", "", "d", "2", "", "", "m", "a2", "", "", Round(TmpCustomPressure.P(1), 4), DS.ProjectInfo.UnitS & ", active pressure at bottom El.")
            End If

        Else

            ' Water at or below the wall bottom leaves the whole depth dry, so only the
            ' above-water slope is used.
            TmpCustomPressure.PT = New List(Of MODgraphs.Dpoint) From {Nothing, Nothing}

            'This point is set to location of at the bottom of the excavation
            TmpCustomPressure.PT(0) = New MODgraphs.Dpoint With {.Y = elr, .X = tmpP}

            'This point is set at the bottom of the wall and gamma is the slope above water table.
            TmpCustomPressure.PT(1) = New MODgraphs.Dpoint With {.Y = MyW.RES.EL(i), .X = TmpCustomPressure.P(0) + (elr - MyW.RES.EL(i)) * ST.Drive_ActiveSlopeSettingsBelowGrade.ActiveSlope}


            If OptRecordXML Then
                MyXML.Add_SimpleText("Water table is at or below bottom elevation.")
                MyXML.Add_SimpleEqual("EL", "bottom", Round(MyW.RES.EL(i), 3), DS.ProjectInfo.UnitL)
                MyXML.Add_TwoParameterSubtract("d", "1", "EL", "o", "EL", "bottom", Round(elr - MyW.RES.EL(i), 3), DS.ProjectInfo.UnitL)
                MyXML.Add_ThreeParameterMerge("P", "aw.El(" & Round(wtLoc, 3) & ")", "P", "ao", "", "+", "", "d", "1", "", "", "m", "1", "", "", Round(TmpCustomPressure.P(1), 4), DS.ProjectInfo.UnitS & ", active pressure at bottom El.")
            End If
        End If

        'Now apply custom pressure function to the wall
        'Add the custom pressure to the first soil spring at the bottom of the excavation
        i = MyW.RES.iExc(MyN)
        ' The envelope is applied starting at the excavation node. Clamping to 0 keeps a negative
        ' iExc from being passed on.
        i = Max(i, 0)
        CustomPressure_ApplyToWall(MyN, DR_Side, MyW, TmpCustomPressure, i)

    End Sub


End Module

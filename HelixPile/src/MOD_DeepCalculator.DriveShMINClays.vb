Imports System.Math
Imports MathNet.Numerics.RootFinding
Imports GeometryLibNet
Imports MathNet.Numerics.Statistics
Imports MathNet.Numerics.LinearAlgebra
Imports System.Net.NetworkInformation
Imports DevExpress.Utils.VisualEffects
Imports DevExpress.DataProcessing.CorrespondenceAnalysis
Partial Module MOD_DeepCalculator
    ''' <summary>
    ''' MyN selects the stage column of every per-stage value used here: IsActive, SoilIndex, R and
    ''' the Sv arrays. DR_Side = -1 works on SpLI/SpLJ with SvL and takes subgrade from the first
    ''' point of ST.SurfaceR. DR_Side = 1 works on SpRI/SpRJ with SvR and the last point of
    ''' ST.SurfaceL. Any other value changes no pressure and only adds a line break to TempECHO.
    ''' Every SoilIndex and LayerIndx reached must be a valid index into MySoils.
    ''' </summary>
    Public Sub Drive_ShMIN_Clays(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByVal DR_Side As Integer, ByRef ST As MOD_StageClass.Stage, ByRef MyB As MOD_BoringClass.Boring, ByVal CheckAboveSubgrade As Boolean, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef TempECHO As String, ByRef MySpaceS As String, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation)
        Dim i, k As Integer
        Dim SubGrade As Double
        Dim TempN As Double
        Dim minSoil As Integer
        ' minSoil holds the soil index of the last reported floor. Starting at -1, which no list
        ' index can equal, makes the first clay spring always report. It is shared by the I, J and
        ' boundary steps and kept across nodes, so a soil reports again only after another soil
        ' has reported in between. For example, nodes in soils 3, 3, 5, 3 produce reports for 3,
        ' 5, 3.
        minSoil = -1

        ' Appended before any test, so the echo gains a line break even when no clay spring is
        ' found.
        TempECHO = TempECHO & vbCrLf
        If DR_Side = -1 Then
            ' Nodes are compared against this level to choose between the above-subgrade and
            ' below-subgrade branches, and to gate the boundary step.
            SubGrade = ST.SurfaceR(0).Y
            ' The loop bound comes from SpLI alone. SpLJ, RES.EL and the first dimension of SvL
            ' are indexed by the same node i, so each must have at least as many entries.
            For i = 0 To MyW.SpLI.GetUpperBound(0)
                ' A spring inactive in this stage is skipped, and its R keeps whatever value it
                ' already had.
                If MyW.SpLI(i).IsActive(MyN) Then
                    ' At or above subgrade the floor applies only when CheckAboveSubgrade is True.
                    ' With it False, such a node falls to the ElseIf, whose strict below-subgrade
                    ' test also fails, so both springs at that node stay unchanged.
                    If MyW.RES.EL(i) >= SubGrade And CheckAboveSubgrade = True Then
                        ' SoilType 1 is the only type treated as clay here; a spring in any other
                        ' soil is left as it is.
                        If MySoils(MyW.SpLI(i).SoilIndex(MyN)).SoilType = 1 Then    'this is a clay
                            ' The two Math.Max steps can only raise R, never lower it, so R ends
                            ' as max(R, MinSh, Sv*MinK). Example: R = 12, MinSh = 10, SvL = 100
                            ' and MinK = 0.25 give max(12, 10) = 12, then TempN = 25, so R becomes
                            ' 25.
                            MyW.SpLI(i).R(MyN) = Math.Max(MyW.SpLI(i).R(MyN), MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinSh)
                            ' TempN keeps the unrounded coefficient floor. It is reused below both
                            ' in the report and in the test of whether a floor governed.
                            TempN = MyW.SvL(i, MyN) * MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinK
                            MyW.SpLI(i).R(MyN) = Math.Max(MyW.SpLI(i).R(MyN), TempN)

                            ' The pressure has already been raised before this test, so skipping a
                            ' report never skips the calculation. Only the output depends on
                            ' minSoil.
                            If minSoil <> MyW.SpLI(i).SoilIndex(MyN) Then
                                TempECHO = TempECHO & MySpaceS & vbTab & "* Minimum Pressure for Clays: min sh' = " & Round(MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinSh, 3) & MyI.UnitS & vbCrLf
                                TempECHO = TempECHO & MySpaceS & vbTab & "* Minimum ka for Clays: ka = " & Round(MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinK, 3) & vbCrLf
                                ' The XML block mirrors the echo lines. It records the elevation
                                ' and soil name, the two floor inputs, the Sv*K product and the
                                ' resulting pressure, with inputs rounded to three places.
                                With MyXML
                                    ' The elevation shown is this node's RES.EL, so each soil's
                                    ' block carries the elevation of the first node where that
                                    ' soil was reported.
                                    .Add_SimpleText("Minimum pressures for clays at El. " & Round(MyW.RES.EL(i), 3) & MyI.UnitL & ", soil type: " & MySoils(MyW.SpLI(i).SoilIndex(MyN)).Name)
                                    .Add_SimpleEqual("Minimum lateral pressure " & GREEK_Sigma, "min", Round(MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinSh, 3), MyI.UnitS)
                                    .Add_SimpleEqual("Minimum lateral pressure K", "a.min", Round(MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinK, 3), " ")
                                    ' TempN is passed unrounded while MinK and SvL are rounded to
                                    ' three places. The stress unit is concatenated onto the Sv
                                    ' text rather than passed as its own argument.
                                    .Add_TwoParameterMultiply("Thus from Ka.min " & GREEK_Sigma, "h.min", "K", "h.min", GREEK_Sigma, "v.eff", TempN, MyI.UnitS, Round(MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinK, 3), Round(MyW.SvL(i, MyN), 3) & MyI.UnitS)
                                    ' After the Max steps, R equals TempN or MinSh exactly only
                                    ' when a floor won, so exact equality decides the wording. In
                                    ' the example above, R = 25 = TempN gives "controls". Had R
                                    ' started at 30 it would stay 30 and give "does not control".
                                    ' A starting R that already equals a floor also reads as
                                    ' controlling.
                                    If MyW.SpLI(i).R(MyN) = TempN Or MyW.SpLI(i).R(MyN) = MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinSh Then
                                        .Add_SimpleEqual("Minimum lateral pressure controls " & GREEK_Sigma, "h", Round(MyW.SpLI(i).R(MyN), 3), MyI.UnitS)
                                    Else
                                        .Add_SimpleEqual("Minimum lateral pressure does not control " & GREEK_Sigma, "h", Round(MyW.SpLI(i).R(MyN), 3), MyI.UnitS)
                                    End If
                                End With
                                ' Set after the report, so later springs in the same soil stay
                                ' silent until a different soil reports.
                                minSoil = MyW.SpLI(i).SoilIndex(MyN)
                            End If
                        End If
                    ElseIf MyW.RES.EL(i) < SubGrade AndAlso MySoils(MyW.SpLI(i).SoilIndex(MyN)).SoilType = 1 Then
                        ' Below subgrade, clay always gets the floor whatever CheckAboveSubgrade
                        ' says. The update and report match the above-subgrade branch. minSoil is
                        ' set before the XML block rather than after it, which does not change the
                        ' output.
                        MyW.SpLI(i).R(MyN) = Math.Max(MyW.SpLI(i).R(MyN), MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinSh)
                        TempN = MyW.SvL(i, MyN) * MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinK
                        MyW.SpLI(i).R(MyN) = Math.Max(MyW.SpLI(i).R(MyN), TempN)
                        'write output
                        If minSoil <> MyW.SpLI(i).SoilIndex(MyN) Then
                            TempECHO = TempECHO & MySpaceS & vbTab & "* Minimum Pressure for Clays: min sh' = " & Round(MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinSh, 3) & MyI.UnitS & vbCrLf
                            TempECHO = TempECHO & MySpaceS & vbTab & "* Minimum ka for Clays: ka = " & Round(MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinK, 3) & vbCrLf
                            minSoil = MyW.SpLI(i).SoilIndex(MyN)
                            'Xml
                            With MyXML
                                .Add_SimpleText("Minimum pressures for clays at El. " & Round(MyW.RES.EL(i), 3) & MyI.UnitL & ", soil type: " & MySoils(MyW.SpLI(i).SoilIndex(MyN)).Name)
                                .Add_SimpleEqual("Minimum lateral pressure " & GREEK_Sigma, "min", Round(MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinSh, 3), MyI.UnitS)
                                .Add_SimpleEqual("Minimum lateral pressure K", "a.min", Round(MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinK, 3), " ")
                                .Add_TwoParameterMultiply("Thus from Ka.min " & GREEK_Sigma, "h.min", "K", "h.min", GREEK_Sigma, "v.eff", TempN, MyI.UnitS, Round(MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinK, 3), Round(MyW.SvL(i, MyN), 3) & MyI.UnitS)
                                If MyW.SpLI(i).R(MyN) = TempN Or MyW.SpLI(i).R(MyN) = MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinSh Then
                                    .Add_SimpleEqual("Minimum lateral pressure controls " & GREEK_Sigma, "h", Round(MyW.SpLI(i).R(MyN), 3), MyI.UnitS)
                                Else
                                    .Add_SimpleEqual("Minimum lateral pressure does not control " & GREEK_Sigma, "h", Round(MyW.SpLI(i).R(MyN), 3), MyI.UnitS)
                                End If
                            End With
                        End If
                    End If
                End If
                If MyW.SpLJ(i).IsActive(MyN) Then
                    If MyW.RES.EL(i) >= SubGrade And CheckAboveSubgrade = True Then
                        If MySoils(MyW.SpLJ(i).SoilIndex(MyN)).SoilType = 1 Then    'this is a clay
                            MyW.SpLJ(i).R(MyN) = Math.Max(MyW.SpLJ(i).R(MyN), MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinSh)
                            TempN = MyW.SvL(i, MyN) * MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinK
                            MyW.SpLJ(i).R(MyN) = Math.Max(MyW.SpLJ(i).R(MyN), TempN)

                            If minSoil <> MyW.SpLJ(i).SoilIndex(MyN) Then
                                TempECHO = TempECHO & MySpaceS & vbTab & "* Minimum Pressure for Clays: min sh' = " & Round(MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinSh, 3) & MyI.UnitS & vbCrLf
                                TempECHO = TempECHO & MySpaceS & vbTab & "* Minimum ka for Clays: ka = " & Round(MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinK, 3) & vbCrLf
                                minSoil = MyW.SpLJ(i).SoilIndex(MyN)
                                With MyXML
                                    .Add_SimpleText("Minimum pressures for clays at El. " & Round(MyW.RES.EL(i), 3) & MyI.UnitL & ", soil type: " & MySoils(MyW.SpLJ(i).SoilIndex(MyN)).Name)
                                    .Add_SimpleEqual("Minimum lateral pressure " & GREEK_Sigma, "min", Round(MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinSh, 3), MyI.UnitS)
                                    .Add_SimpleEqual("Minimum lateral pressure K", "a.min", Round(MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinK, 3), " ")
                                    .Add_TwoParameterMultiply("Thus from Ka.min " & GREEK_Sigma, "h.min", "K", "h.min", GREEK_Sigma, "v.eff", TempN, MyI.UnitS, Round(MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinK, 3), Round(MyW.SvL(i, MyN), 3) & MyI.UnitS)
                                    If MyW.SpLJ(i).R(MyN) = TempN Or MyW.SpLJ(i).R(MyN) = MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinSh Then
                                        .Add_SimpleEqual("Minimum lateral pressure controls " & GREEK_Sigma, "h", Round(MyW.SpLJ(i).R(MyN), 3), MyI.UnitS)
                                    Else
                                        .Add_SimpleEqual("Minimum lateral pressure does not control " & GREEK_Sigma, "h", Round(MyW.SpLJ(i).R(MyN), 3), MyI.UnitS)
                                    End If
                                End With
                            End If
                        End If
                    ElseIf MyW.RES.EL(i) < SubGrade AndAlso MySoils(MyW.SpLJ(i).SoilIndex(MyN)).SoilType = 1 Then
                        MyW.SpLJ(i).R(MyN) = Math.Max(MyW.SpLJ(i).R(MyN), MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinSh)
                        TempN = MyW.SvL(i, MyN) * MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinK
                        MyW.SpLJ(i).R(MyN) = Math.Max(MyW.SpLJ(i).R(MyN), TempN)
                        'write output
                        If minSoil <> MyW.SpLJ(i).SoilIndex(MyN) Then
                            TempECHO = TempECHO & MySpaceS & vbTab & "* Minimum Pressure for Clays: min sh' = " & Round(MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinSh, 3) & MyI.UnitS & vbCrLf
                            TempECHO = TempECHO & MySpaceS & vbTab & "* Minimum ka for Clays: ka = " & Round(MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinK, 3) & vbCrLf
                            minSoil = MyW.SpLJ(i).SoilIndex(MyN)
                            'Xml
                            With MyXML
                                .Add_SimpleText("Minimum pressures for clays at El. " & Round(MyW.RES.EL(i), 3) & MyI.UnitL & ", soil type: " & MySoils(MyW.SpLJ(i).SoilIndex(MyN)).Name)
                                .Add_SimpleEqual("Minimum lateral pressure " & GREEK_Sigma, "min", Round(MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinSh, 3), MyI.UnitS)
                                .Add_SimpleEqual("Minimum lateral pressure K", "a.min", Round(MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinK, 3), " ")
                                .Add_TwoParameterMultiply("Thus from Ka.min " & GREEK_Sigma, "h.min", "K", "h.min", GREEK_Sigma, "v.eff", TempN, MyI.UnitS, Round(MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinK, 3), Round(MyW.SvL(i, MyN), 3) & MyI.UnitS)
                                If MyW.SpLJ(i).R(MyN) = TempN Or MyW.SpLJ(i).R(MyN) = MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinSh Then
                                    .Add_SimpleEqual("Minimum lateral pressure controls " & GREEK_Sigma, "h", Round(MyW.SpLJ(i).R(MyN), 3), MyI.UnitS)
                                Else
                                    .Add_SimpleEqual("Minimum lateral pressure does not control " & GREEK_Sigma, "h", Round(MyW.SpLJ(i).R(MyN), 3), MyI.UnitS)
                                End If
                            End With
                        End If
                    End If
                End If
                'the bottom
                If MyB.Nlayers > 1 AndAlso Not ((MyW.RES.EL(i) > SubGrade) And (CheckAboveSubgrade = False)) Then
                    ' This step runs only when the boring has more than one layer. It is skipped
                    ' only for nodes strictly above subgrade while CheckAboveSubgrade is False, so
                    ' a node exactly at subgrade is still checked. It does not test the J spring's
                    ' IsActive flag.
                    For k = 2 To MyB.Nlayers
                        ' Layers are scanned from index 2, so the first layer's elevation is never
                        ' matched. A match needs exact floating-point equality between the node
                        ' and layer elevations, so a node lying near but not on a boundary is not
                        ' handled here.
                        If MyW.RES.EL(i) = MyB.MyLayers(k).EL Then
                            If Not MySoils(MyB.MyLayers(k).LayerIndx).SoilType = 1 Then Exit For 'so if it is not a "clay" type just exit - no need for min pressure
                            ' Only the J spring is raised here. It uses the soil of the layer
                            ' starting at this elevation, not the spring's own SoilIndex. A
                            ' boundary node's J spring therefore ends at the larger of its earlier
                            ' result and this layer's floor.
                            MyW.SpLJ(i).R(MyN) = Math.Max(MyW.SpLJ(i).R(MyN), MySoils(MyB.MyLayers(k).LayerIndx).MinSh)
                            TempN = MyW.SvL(i, MyN) * MySoils(MyB.MyLayers(k).LayerIndx).MinK
                            MyW.SpLJ(i).R(MyN) = Math.Max(MyW.SpLJ(i).R(MyN), TempN)
                            ' When this layer's soil was the last one reported, the pressure is
                            ' already raised and the scan ends with no new report.
                            If minSoil = MyB.MyLayers(k).LayerIndx Then Exit For
                            TempECHO = TempECHO & MySpaceS & vbTab & "* Minimum Pressure for Clays: min sh' = " & Round(MySoils(MyB.MyLayers(k).LayerIndx).MinSh, 3) & MyI.UnitS & vbCrLf
                            TempECHO = TempECHO & MySpaceS & vbTab & "* Minimum ka for Clays: ka = " & Round(MySoils(MyB.MyLayers(k).LayerIndx).MinK, 3) & vbCrLf
                            minSoil = MyB.MyLayers(k).LayerIndx
                            'Xml
                            With MyXML
                                ' The node elevation printed here equals the matched layer's
                                ' elevation, because of the exact match above.
                                .Add_SimpleText("Minimum pressures for clays at El. " & Round(MyW.RES.EL(i), 3) & MyI.UnitL & ", soil type: " & MySoils(MyB.MyLayers(k).LayerIndx).Name)
                                .Add_SimpleEqual("Minimum lateral pressure " & GREEK_Sigma, "min", Round(MySoils(MyB.MyLayers(k).LayerIndx).MinSh, 3), MyI.UnitS)
                                .Add_SimpleEqual("Minimum lateral pressure K", "a.min", Round(MySoils(MyB.MyLayers(k).LayerIndx).MinK, 3), " ")
                                .Add_TwoParameterMultiply("Thus from Ka.min " & GREEK_Sigma, "h.min", "K", "h.min", GREEK_Sigma, "v.eff", TempN, MyI.UnitS, Round(MySoils(MyB.MyLayers(k).LayerIndx).MinK, 3), Round(MyW.SvL(i, MyN), 3) & MyI.UnitS)
                                If MyW.SpLJ(i).R(MyN) = TempN Or MyW.SpLJ(i).R(MyN) = MySoils(MyB.MyLayers(k).LayerIndx).MinSh Then
                                    .Add_SimpleEqual("Minimum lateral pressure controls " & GREEK_Sigma, "h", Round(MyW.SpLJ(i).R(MyN), 3), MyI.UnitS)
                                Else
                                    .Add_SimpleEqual("Minimum lateral pressure does not control " & GREEK_Sigma, "h", Round(MyW.SpLJ(i).R(MyN), 3), MyI.UnitS)
                                End If
                            End With
                            ' Only the first matching layer is handled for each node; after
                            ' reporting, the scan stops.
                            Exit For
                        End If
                    Next
                End If
            Next
        ElseIf DR_Side = 1 Then
            ' For DR_Side = 1 the right-side springs are processed with SvR under the same rules
            ' as the branch above. Subgrade here is the Y of the last point of SurfaceL.
            SubGrade = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
            ' The bound comes from SpRI, so SpRJ, RES.EL and the first dimension of SvR must be at
            ' least as long.
            For i = 0 To MyW.SpRI.GetUpperBound(0)
                If MyW.SpRI(i).IsActive(MyN) Then
                    ' With CheckAboveSubgrade False, a node at or above subgrade is left
                    ' unchanged, as on the other side.
                    If MyW.RES.EL(i) >= SubGrade And CheckAboveSubgrade = True Then
                        If MySoils(MyW.SpRI(i).SoilIndex(MyN)).SoilType = 1 Then    'this is a clay
                            MyW.SpRI(i).R(MyN) = Math.Max(MyW.SpRI(i).R(MyN), MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinSh)
                            ' Example: SvR = 80 and MinK = 0.3 give TempN = 24. With MinSh = 15
                            ' and an existing R of 18, R becomes max(max(18, 15), 24) = 24, and
                            ' the report says the minimum controls.
                            TempN = MyW.SvR(i, MyN) * MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinK
                            MyW.SpRI(i).R(MyN) = Math.Max(MyW.SpRI(i).R(MyN), TempN)
                            ' The report is skipped when the soil matches the last reported one,
                            ' even if that report came from the previous node's J spring or
                            ' boundary step.
                            If minSoil <> MyW.SpRI(i).SoilIndex(MyN) Then
                                TempECHO = TempECHO & MySpaceS & vbTab & "* Minimum Pressure for Clays: min sh' = " & Round(MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinSh, 3) & MyI.UnitS & vbCrLf
                                TempECHO = TempECHO & MySpaceS & vbTab & "* Minimum ka for Clays: ka = " & Round(MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinK, 3) & vbCrLf
                                minSoil = MyW.SpRI(i).SoilIndex(MyN)
                                With MyXML
                                    .Add_SimpleText("Minimum pressures for clays at El. " & Round(MyW.RES.EL(i), 3) & MyI.UnitL & ", soil type: " & MySoils(MyW.SpRI(i).SoilIndex(MyN)).Name)
                                    .Add_SimpleEqual("Minimum lateral pressure " & GREEK_Sigma, "min", Round(MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinSh, 3), MyI.UnitS)
                                    .Add_SimpleEqual("Minimum lateral pressure K", "a.min", Round(MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinK, 3), " ")
                                    .Add_TwoParameterMultiply("Thus from Ka.min " & GREEK_Sigma, "h.min", "K", "h.min", GREEK_Sigma, "v.eff", TempN, MyI.UnitS, Round(MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinK, 3), Round(MyW.SvR(i, MyN), 3) & MyI.UnitS)
                                    If MyW.SpRI(i).R(MyN) = TempN Or MyW.SpRI(i).R(MyN) = MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinSh Then
                                        .Add_SimpleEqual("Minimum lateral pressure controls " & GREEK_Sigma, "h", Round(MyW.SpRI(i).R(MyN), 3), MyI.UnitS)
                                    Else
                                        .Add_SimpleEqual("Minimum lateral pressure does not control " & GREEK_Sigma, "h", Round(MyW.SpRI(i).R(MyN), 3), MyI.UnitS)
                                    End If
                                End With
                            End If
                        End If
                    ElseIf MyW.RES.EL(i) < SubGrade AndAlso MySoils(MyW.SpRI(i).SoilIndex(MyN)).SoilType = 1 Then
                        ' Below subgrade the clay floor applies regardless of CheckAboveSubgrade.
                        MyW.SpRI(i).R(MyN) = Math.Max(MyW.SpRI(i).R(MyN), MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinSh)
                        TempN = MyW.SvR(i, MyN) * MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinK
                        MyW.SpRI(i).R(MyN) = Math.Max(MyW.SpRI(i).R(MyN), TempN)
                        'write output
                        If minSoil <> MyW.SpRI(i).SoilIndex(MyN) Then
                            TempECHO = TempECHO & MySpaceS & vbTab & "* Minimum Pressure for Clays: min sh' = " & Round(MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinSh, 3) & MyI.UnitS & vbCrLf
                            TempECHO = TempECHO & MySpaceS & vbTab & "* Minimum ka for Clays: ka = " & Round(MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinK, 3) & vbCrLf
                            minSoil = MyW.SpRI(i).SoilIndex(MyN)
                            With MyXML
                                .Add_SimpleText("Minimum pressures for clays at El. " & Round(MyW.RES.EL(i), 3) & MyI.UnitL & ", soil type: " & MySoils(MyW.SpRI(i).SoilIndex(MyN)).Name)
                                .Add_SimpleEqual("Minimum lateral pressure " & GREEK_Sigma, "min", Round(MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinSh, 3), MyI.UnitS)
                                .Add_SimpleEqual("Minimum lateral pressure K", "a.min", Round(MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinK, 3), " ")
                                .Add_TwoParameterMultiply("Thus from Ka.min " & GREEK_Sigma, "h.min", "K", "h.min", GREEK_Sigma, "v.eff", TempN, MyI.UnitS, Round(MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinK, 3), Round(MyW.SvR(i, MyN), 3) & MyI.UnitS)
                                If MyW.SpRI(i).R(MyN) = TempN Or MyW.SpRI(i).R(MyN) = MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinSh Then
                                    .Add_SimpleEqual("Minimum lateral pressure controls " & GREEK_Sigma, "h", Round(MyW.SpRI(i).R(MyN), 3), MyI.UnitS)
                                Else
                                    .Add_SimpleEqual("Minimum lateral pressure does not control " & GREEK_Sigma, "h", Round(MyW.SpRI(i).R(MyN), 3), MyI.UnitS)
                                End If
                            End With
                        End If
                    End If
                End If
                If MyW.SpRJ(i).IsActive(MyN) Then
                    If MyW.RES.EL(i) >= SubGrade And CheckAboveSubgrade = True Then
                        If MySoils(MyW.SpRJ(i).SoilIndex(MyN)).SoilType = 1 Then    'this is a clay
                            MyW.SpRJ(i).R(MyN) = Math.Max(MyW.SpRJ(i).R(MyN), MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinSh)
                            TempN = MyW.SvR(i, MyN) * MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinK
                            MyW.SpRJ(i).R(MyN) = Math.Max(MyW.SpRJ(i).R(MyN), TempN)
                            If minSoil <> MyW.SpRJ(i).SoilIndex(MyN) Then
                                TempECHO = TempECHO & MySpaceS & vbTab & "* Minimum Pressure for Clays: min sh' = " & Round(MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinSh, 3) & MyI.UnitS & vbCrLf
                                TempECHO = TempECHO & MySpaceS & vbTab & "* Minimum ka for Clays: ka = " & Round(MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinK, 3) & vbCrLf
                                minSoil = MyW.SpRJ(i).SoilIndex(MyN)
                                With MyXML
                                    .Add_SimpleText("Minimum pressures for clays at El. " & Round(MyW.RES.EL(i), 3) & MyI.UnitL & ", soil type: " & MySoils(MyW.SpRJ(i).SoilIndex(MyN)).Name)
                                    .Add_SimpleEqual("Minimum lateral pressure " & GREEK_Sigma, "min", Round(MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinSh, 3), MyI.UnitS)
                                    .Add_SimpleEqual("Minimum lateral pressure K", "a.min", Round(MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinK, 3), " ")
                                    .Add_TwoParameterMultiply("Thus from Ka.min " & GREEK_Sigma, "h.min", "K", "h.min", GREEK_Sigma, "v.eff", TempN, MyI.UnitS, Round(MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinK, 3), Round(MyW.SvR(i, MyN), 3) & MyI.UnitS)
                                    If MyW.SpRJ(i).R(MyN) = TempN Or MyW.SpRJ(i).R(MyN) = MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinSh Then
                                        .Add_SimpleEqual("Minimum lateral pressure controls " & GREEK_Sigma, "h", Round(MyW.SpRJ(i).R(MyN), 3), MyI.UnitS)
                                    Else
                                        .Add_SimpleEqual("Minimum lateral pressure does not control " & GREEK_Sigma, "h", Round(MyW.SpRJ(i).R(MyN), 3), MyI.UnitS)
                                    End If
                                End With
                            End If
                        End If
                    ElseIf MyW.RES.EL(i) < SubGrade AndAlso MySoils(MyW.SpRJ(i).SoilIndex(MyN)).SoilType = 1 Then
                        MyW.SpRJ(i).R(MyN) = Math.Max(MyW.SpRJ(i).R(MyN), MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinSh)
                        TempN = MyW.SvR(i, MyN) * MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinK
                        MyW.SpRJ(i).R(MyN) = Math.Max(MyW.SpRJ(i).R(MyN), TempN)
                        'write output
                        If minSoil <> MyW.SpRJ(i).SoilIndex(MyN) Then
                            TempECHO = TempECHO & MySpaceS & vbTab & "* Minimum Pressure for Clays: min sh' = " & Round(MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinSh, 3) & MyI.UnitS & vbCrLf
                            TempECHO = TempECHO & MySpaceS & vbTab & "* Minimum ka for Clays: ka = " & Round(MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinK, 3) & vbCrLf
                            minSoil = MyW.SpRJ(i).SoilIndex(MyN)
                            'Xml
                            With MyXML
                                .Add_SimpleText("Minimum pressures for clays at El. " & Round(MyW.RES.EL(i), 3) & MyI.UnitL & ", soil type: " & MySoils(MyW.SpRJ(i).SoilIndex(MyN)).Name)
                                .Add_SimpleEqual("Minimum lateral pressure " & GREEK_Sigma, "min", Round(MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinSh, 3), MyI.UnitS)
                                .Add_SimpleEqual("Minimum lateral pressure K", "a.min", Round(MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinK, 3), " ")
                                .Add_TwoParameterMultiply("Thus from Ka.min " & GREEK_Sigma, "h.min", "K", "h.min", GREEK_Sigma, "v.eff", TempN, MyI.UnitS, Round(MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinK, 3), Round(MyW.SvR(i, MyN), 3) & MyI.UnitS)
                                If MyW.SpRJ(i).R(MyN) = TempN Or MyW.SpRJ(i).R(MyN) = MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinSh Then
                                    .Add_SimpleEqual("Minimum lateral pressure controls " & GREEK_Sigma, "h", Round(MyW.SpRJ(i).R(MyN), 3), MyI.UnitS)
                                Else
                                    .Add_SimpleEqual("Minimum lateral pressure does not control " & GREEK_Sigma, "h", Round(MyW.SpRJ(i).R(MyN), 3), MyI.UnitS)
                                End If
                            End With
                        End If
                    End If
                End If
                'the bottom
                If MyB.Nlayers > 1 AndAlso Not ((MyW.RES.EL(i) > SubGrade) And (CheckAboveSubgrade = False)) Then
                    ' This is the same boundary check as on the left side, but it raises SpRJ
                    ' using SvR, and it likewise does not test SpRJ's IsActive flag.
                    For k = 2 To MyB.Nlayers
                        If MyW.RES.EL(i) = MyB.MyLayers(k).EL Then
                            ' The first layer whose elevation matches decides the outcome: a
                            ' non-clay layer ends the scan with no change to SpRJ.
                            If Not MySoils(MyB.MyLayers(k).LayerIndx).SoilType = 1 Then Exit For 'so if it is not a "clay" type just exit - no need for min pressure
                            MyW.SpRJ(i).R(MyN) = Math.Max(MyW.SpRJ(i).R(MyN), MySoils(MyB.MyLayers(k).LayerIndx).MinSh)
                            TempN = MyW.SvR(i, MyN) * MySoils(MyB.MyLayers(k).LayerIndx).MinK
                            MyW.SpRJ(i).R(MyN) = Math.Max(MyW.SpRJ(i).R(MyN), TempN)
                            ' The pressure has already been raised when this exit is taken, so
                            ' only the report is skipped.
                            If minSoil = MyB.MyLayers(k).LayerIndx Then Exit For
                            TempECHO = TempECHO & MySpaceS & vbTab & "* Minimum Pressure for Clays: min sh' = " & Round(MySoils(MyB.MyLayers(k).LayerIndx).MinSh, 3) & MyI.UnitS & vbCrLf
                            TempECHO = TempECHO & MySpaceS & vbTab & "* Minimum ka for Clays: ka = " & Round(MySoils(MyB.MyLayers(k).LayerIndx).MinK, 3) & vbCrLf
                            minSoil = MyB.MyLayers(k).LayerIndx
                            'add xml
                            With MyXML
                                .Add_SimpleText("Minimum pressures for clays at El. " & Round(MyW.RES.EL(i), 3) & MyI.UnitL & ", soil type: " & MySoils(MyB.MyLayers(k).LayerIndx).Name)
                                .Add_SimpleEqual("Minimum lateral pressure " & GREEK_Sigma, "min", Round(MySoils(MyB.MyLayers(k).LayerIndx).MinSh, 3), MyI.UnitS)
                                .Add_SimpleEqual("Minimum lateral pressure K", "a.min", Round(MySoils(MyB.MyLayers(k).LayerIndx).MinK, 3), " ")
                                .Add_TwoParameterMultiply("Thus from Ka.min " & GREEK_Sigma, "h.min", "K", "h.min", GREEK_Sigma, "v.eff", TempN, MyI.UnitS, Round(MySoils(MyB.MyLayers(k).LayerIndx).MinK, 3), Round(MyW.SvR(i, MyN), 3) & MyI.UnitS)
                                If MyW.SpRJ(i).R(MyN) = TempN Or MyW.SpRJ(i).R(MyN) = MySoils(MyB.MyLayers(k).LayerIndx).MinSh Then
                                    .Add_SimpleEqual("Minimum lateral pressure controls " & GREEK_Sigma, "h", Round(MyW.SpRJ(i).R(MyN), 3), MyI.UnitS)
                                Else
                                    .Add_SimpleEqual("Minimum lateral pressure does not control " & GREEK_Sigma, "h", Round(MyW.SpRJ(i).R(MyN), 3), MyI.UnitS)
                                End If
                            End With
                            ' The scan ends after the first matched layer whether or not it
                            ' reported, so at most one layer affects each node.
                            Exit For
                        End If
                    Next
                End If
            Next
        End If
    End Sub

End Module

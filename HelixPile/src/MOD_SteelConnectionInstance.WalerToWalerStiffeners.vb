' Builds plan geometry for a joint where two wale segments meet end to end: a reference point
' inside the joint, four stiffener plates between the flanges of the first waler, recommended weld
' lengths for HP wale profiles, and the drawing outlines of those welds. The geometry methods read
' both segments' start and end nodes and work out which ends coincide after rounding. They turn a
' connection angle into a 1/|cos| factor that stretches sizes measured across a skewed section.
' Outlines are built in a local frame at the origin, then rotated by a waler direction and moved
' onto a reference node. SetRecommendedWeldsOnCornerWaler sets weld sizes on the connection, and
' the path methods clear and redraw every strut weld it holds.
Imports HelixPile.MOD_Strongback2D
Imports HelixPile.MOD_RC_Slab
Partial Module MOD_SteelConnectionInstance


    Partial Public Class SteelConnectionGenerator

        ''' <summary>
        ''' Returns a new node found from W1's shared end. It steps half of W2's plan width along
        ''' W1's direction, then W1's plan width along W2's direction. Both steps are stretched by
        ''' 1/|cos(SlopeD1)|. The walers' own nodes are left unmoved.
        ''' </summary>
        Public Shared Function WalerToWalerReferenceNode(ByRef W1 As WaleSegment,
                                                         ByRef W2 As WaleSegment,
                                                         ByRef V As SteelConnectionInstance,
                                                         ByRef NN As List(Of NODE),
                                                         ByRef NV As List(Of NODE_VAR),
                                                         ByRef WP As List(Of WallPerimeter),
                                                         ByRef WLS As List(Of WaleSection),
                                                         ByRef MyI As ProjectInformation,
                                                         ByRef P3 As Project3D_Deep) As NODE

            'Get Segments Nodes:

            Dim WN1 = W1.GetStartEndNodes(NN, NV, WP, P3.WaleSegments, True)
            Dim WN2 = W2.GetStartEndNodes(NN, NV, WP, P3.WaleSegments, True)


            ' ClosestSidesM is set when W1's start node coincides with either end of W2, and
            ' ClosestSidesM1 when W1's end node does. Both can be set at once, or neither can.
            Dim ClosestSidesM As Boolean
            Dim ClosestSidesM1 As Boolean

            Dim AngF1 As Double = Mod_Math.FindAnglefromX(WN1(0), WN1(1))
            Dim AngF2 As Double = Mod_Math.FindAnglefromX(WN2(0), WN2(1))

            ' Coordinates are compared after rounding to three decimals, so nodes that differ only
            ' past the third decimal count as the same point. Z is not compared.
            If Math.Round(WN1(0).X, 3) = Math.Round(WN2(0).X, 3) And Math.Round(WN1(0).Y, 3) = Math.Round(WN2(0).Y, 3) Then ClosestSidesM = True
            If Math.Round(WN1(0).X, 3) = Math.Round(WN2(1).X, 3) And Math.Round(WN1(0).Y, 3) = Math.Round(WN2(1).Y, 3) Then ClosestSidesM = True
            If Math.Round(WN1(1).X, 3) = Math.Round(WN2(0).X, 3) And Math.Round(WN1(1).Y, 3) = Math.Round(WN2(0).Y, 3) Then ClosestSidesM1 = True
            If Math.Round(WN1(1).X, 3) = Math.Round(WN2(1).X, 3) And Math.Round(WN1(1).Y, 3) = Math.Round(WN2(1).Y, 3) Then ClosestSidesM1 = True
            ' Plan widths are taken from each segment's own section index, so the two walers may
            ' have different widths.
            Dim WidthP1 As Double = W1.Return_MyPlanWidth(WLS, P3.HydraulicWalers, W1.WL_Index, P3, True)
            Dim WidthP2 As Double = W2.Return_MyPlanWidth(WLS, P3.HydraulicWalers, W2.WL_Index, P3, True)


            Dim RefNode As New NODE(False)
            Dim SlopeD1 As Double


            ' Example with W1 from (0,0) to (10,0), so AngF1 = 0, and W2 from (10,0) to (10,10) at
            ' π/2. W1's end is shared, so SlopeD1 = π/2 − 1.5π = −π, and |cos| = 1 leaves widths
            ' unstretched. At a π/3 joint, SlopeD1 = −7π/6 and |cos| ≈ 0.866, so widths grow by
            ' about 15%.
            If ClosestSidesM1 = False Then
                ' When W1's end is not shared, W2's direction is flipped to run from its end node
                ' to its start node. This flipped AngF2 is also the direction used for the final
                ' shift.
                AngF2 = Mod_Math.FindAnglefromX(WN2(1), WN2(0))
                SlopeD1 = AngF2 - (AngF1 - Math.PI / 2)
            Else

                SlopeD1 = AngF2 - (AngF1 + Math.PI * 1.5)
                ' Adding 2π brings results below −1.5π back up. The cosine is unchanged, but the
                ' signed slope stays in a bounded range.
                If SlopeD1 < -Math.PI * 1.5 Then
                    SlopeD1 = 2.0 * Math.PI + SlopeD1
                End If

            End If

            'Depends in Angle Between Walers, Towards Which Will the Connection Stiffener be Discarded
            ' W1 - We will define some "Closest Members"

            Dim W1Sect = WLS(W1.WL_Index)
            Dim W1BM = W1Sect.BM
            Dim W1W = W1BM.D
            Dim W1T = W1BM.tf

            Dim W1htEx As Double = (W1W - W1T) * MyI.ConvDX / Math.Abs(Math.Cos(SlopeD1))

            Dim W2Sect = WLS(W2.WL_Index)
            Dim W2BM = W2Sect.BM

            Dim W2htEx As Double = W2BM.tf / 2 / Math.Abs(Math.Cos(SlopeD1))
            Dim W2htT As Double = (W2BM.D - W2BM.tf / 2) / Math.Abs(Math.Cos(SlopeD1))
            ' H2 is the full depth of W2's section, converted by ConvDX and stretched by the skew
            ' factor. It is used as the offset back from W1's end node.
            Dim H2 As Double = W2BM.D * MyI.ConvDX / Math.Abs(Math.Cos(SlopeD1))


            Dim Nod3DH4 As New List(Of Node3D)
            Dim Nod3DW4 As New List(Of Node3D)
            Dim StartNode4 As New NODE(False)

            'Center  between walers
            Dim H1 As Double = WidthP2 * 0.5 / Math.Abs(Math.Cos(SlopeD1))

            ' The reference corner is W1's start when that start is shared. Otherwise it is W1's
            ' end node offset by −H2 along AngF1, which also covers the case where no end matched.
            If ClosestSidesM = True Then

                RefNode = WN1(0)
                ' StartNode4 takes copies of the coordinates, so the shifts below never change
                ' RefNode or W1's node.
                StartNode4.X = RefNode.X
                StartNode4.Y = RefNode.Y
                StartNode4.Z = RefNode.Z

                StartNode4.X += H1 * Math.Cos(AngF1)
                StartNode4.Y += H1 * Math.Sin(AngF1)
            Else
                RefNode = Mod_Math.OffSetNodeObj(WN1(1), -H2, AngF1, 0)
                StartNode4.X = RefNode.X
                StartNode4.Y = RefNode.Y
                StartNode4.Z = RefNode.Z

                StartNode4.X += H1 * Math.Cos(AngF1)
                StartNode4.Y += H1 * Math.Sin(AngF1)

            End If

            ' Example: with WidthP1 = 0.3 and |cos| = 1 at the square joint above, the point moves
            ' 0.3 along W2's direction, which is +Y there.
            StartNode4.X += WidthP1 / Math.Abs(Math.Cos(SlopeD1)) * Math.Cos(AngF2)
            StartNode4.Y += WidthP1 / Math.Abs(Math.Cos(SlopeD1)) * Math.Sin(AngF2)

            Return StartNode4
        End Function

        ''' <summary>
        ''' Replaces the paths of four stiffener plates on V between the flanges of W1, at W1's
        ''' bottom and top levels. It uses the same shared-end test and reference corner as
        ''' WalerToWalerReferenceNode, but takes the skew angle from V.AngHOR. After this call
        ''' V.Stiffeners holds exactly four plates.
        ''' </summary>
        Public Shared Sub SetStiffenersWalerToWaler(ByRef W1 As WaleSegment,
                                                    ByRef W2 As WaleSegment,
                                                    ByRef V As SteelConnectionInstance,
                                                    ByRef NN As List(Of NODE),
                                                    ByRef NV As List(Of NODE_VAR),
                                                    ByRef WP As List(Of WallPerimeter),
                                                    ByRef WLS As List(Of WaleSection),
                                                    ByRef MyI As ProjectInformation,
                                                    ByRef tStiff As Double,
                                                    ByRef tBaseWeld As Double,
                                                    ByRef P3 As Project3D_Deep)

            'Get Segments Nodes:
            Dim WN1 = W1.GetStartEndNodes(NN, NV, WP, P3.WaleSegments, True)
            Dim WN2 = W2.GetStartEndNodes(NN, NV, WP, P3.WaleSegments, True)

            Dim ClosestSidesM As Boolean

            Dim ClosestSidesM1 As Boolean

            Dim AngF1 As Double = Mod_Math.FindAnglefromX(WN1(0), WN1(1))
            Dim AngF2 As Double = Mod_Math.FindAnglefromX(WN2(0), WN2(1))

            'FIND IF BOTH ENDS CLOSEST:
            If Math.Round(WN1(0).X, 3) = Math.Round(WN2(0).X, 3) And Math.Round(WN1(0).Y, 3) = Math.Round(WN2(0).Y, 3) Then ClosestSidesM = True
            If Math.Round(WN1(0).X, 3) = Math.Round(WN2(1).X, 3) And Math.Round(WN1(0).Y, 3) = Math.Round(WN2(1).Y, 3) Then ClosestSidesM = True
            If Math.Round(WN1(1).X, 3) = Math.Round(WN2(0).X, 3) And Math.Round(WN1(1).Y, 3) = Math.Round(WN2(0).Y, 3) Then ClosestSidesM1 = True
            If Math.Round(WN1(1).X, 3) = Math.Round(WN2(1).X, 3) And Math.Round(WN1(1).Y, 3) = Math.Round(WN2(1).Y, 3) Then ClosestSidesM1 = True


            Dim WidthP1 As Double = W1.Return_MyPlanWidth(WLS, P3.HydraulicWalers, W1.WL_Index, P3, True)
            Dim WidthP2 As Double = W2.Return_MyPlanWidth(WLS, P3.HydraulicWalers, W2.WL_Index, P3, True)


            Dim RefNode As New NODE(False)
            ' V.AngHOR is in degrees. An angle of 90 makes |cos| nearly zero, so every size
            ' divided by it becomes very large.
            Dim SlopeD As Double = Mod_Math.RAD(V.AngHOR)


            ' As in the reference-node method, W2's direction is flipped when W1's end is not one
            ' of the shared points.
            If ClosestSidesM1 = False Then

                AngF2 = Mod_Math.FindAnglefromX(WN2(1), WN2(0))

            End If



            'Depends in Angle Between Walers, Towards Which Will the Connection Stiffener be Discarded
            ' W1 - We will define some "Closest Members"

            Dim W1Sect = WLS(W1.WL_Index)
            Dim W1BM = W1Sect.BM
            Dim W1W = W1BM.D
            Dim W1T = W1BM.tf

            ' The inner edge offset W1htT is the plain flange thickness. The outer edge offset
            ' W1htEx runs to the far flange and is stretched by the skew factor.
            Dim W1htT As Double = W1T * MyI.ConvDX
            Dim W1htEx As Double = (W1W - W1T) * MyI.ConvDX / Math.Abs(Math.Cos(SlopeD))

            Dim W2Sect = WLS(W2.WL_Index)
            Dim W2BM = W2Sect.BM

            Dim W2htEx As Double = W2BM.tf / 2 / Math.Abs(Math.Cos(SlopeD))
            Dim W2htT As Double = (W2BM.D - W2BM.tf / 2) / Math.Abs(Math.Cos(SlopeD))

            ' Plate thickness is stretched the same way, so the plate keeps its true thickness
            ' when it is cut across a skewed joint.
            Dim tStiffPlan As Double = tStiff * MyI.ConvDX / Math.Abs(Math.Cos(SlopeD))
            Dim H2 As Double = W2BM.D * MyI.ConvDX / Math.Abs(Math.Cos(SlopeD))

            Dim Nod3DH4 As New List(Of Node3D)
            Dim Nod3DW4 As New List(Of Node3D)
            Dim StartNode4 As New NODE(False)

            Dim H1 As Double = WidthP2 * 0.5 / Math.Abs(Math.Cos(SlopeD))

            Dim StiffenerTop As Double
            Dim StiffenerBase As Double


            ' The reference corner is chosen exactly as in WalerToWalerReferenceNode. The outlines
            ' below are placed relative to RefNode, not to StartNode4.
            If ClosestSidesM = True Then


                RefNode = WN1(0).Clone(False)
                StartNode4.X = RefNode.X
                StartNode4.Y = RefNode.Y
                StartNode4.Z = RefNode.Z

                StartNode4.X += H1 * Math.Cos(AngF1)
                StartNode4.Y += H1 * Math.Sin(AngF1)


            Else


                RefNode = Mod_Math.OffSetNodeObj(WN1(1), -H2, AngF1, 0)
                StartNode4.X = RefNode.X
                StartNode4.Y = RefNode.Y
                StartNode4.Z = RefNode.Z

                StartNode4.X += H1 * Math.Cos(AngF1)
                StartNode4.Y += H1 * Math.Sin(AngF1)


            End If

            StartNode4.X += WidthP1 / Math.Abs(Math.Cos(SlopeD)) * Math.Cos(AngF2)
            StartNode4.Y += WidthP1 / Math.Abs(Math.Cos(SlopeD)) * Math.Sin(AngF2)


            'Stiffener 

            'Add Points in W1="+" and W2= "-" because the calculation of Slope provides 
            'angle 90 degrees less than the actual waler to waler angle
            Nod3DH4.Add(New Node3D With {.X = 0 + W1htT * Math.Sin(SlopeD), .Y = 0 - W1htT, .Z = W1.Z})
            ' Example at AngHOR = 0 with D = 300, tf = 20, tStiff = 12 and ConvDX = 1. The first
            ' outline is the rectangle (0,−20), (0,−280), (12,−280), (12,−20), spanning W1's clear
            ' depth between its flanges.
            Nod3DH4.Add(New Node3D With {.X = 0 + W1htEx * Math.Sin(SlopeD), .Y = 0 - W1htEx * Math.Cos(SlopeD), .Z = W1.Z})

            ' Points 2 and 3 repeat points 1 and 0 shifted by the plan thickness, so the four
            ' points run around the plate in order.
            Nod3DH4.Add(New Node3D With {.X = Nod3DH4(1).X + tStiffPlan, .Y = Nod3DH4(1).Y, .Z = W1.Z})
            Nod3DH4.Add(New Node3D With {.X = Nod3DH4(0).X + tStiffPlan, .Y = Nod3DH4(0).Y, .Z = W1.Z})
            'FULL Flange
            H2 = H2 + -W2BM.tf * MyI.ConvDX

            ' The second outline repeats the first, shifted along local X by W2's stretched depth
            ' less one W2 flange. With W2 D = 300 and tf = 20, that shift is 280.
            For J = 0 To 3
                Nod3DW4.Add(New Node3D)
                Nod3DW4(J).X = Nod3DH4(J).X + H2
                Nod3DW4(J).Y = Nod3DH4(J).Y
                Nod3DW4(J).Z = Nod3DH4(J).Z

            Next

            ' Rotation is about the local origin, so it must come before the move. Moving first
            ' would swing the outlines about the project origin instead of the reference corner.
            Mod_Math.Rotate_CoordinatesMult(Nod3DH4, 0, 0, AngF1)
            Mod_Math.Rotate_CoordinatesMult(Nod3DW4, 0, 0, AngF1)

            Node3D.MoveList(Nod3DH4, RefNode.X, RefNode.Y, 0)
            Node3D.MoveList(Nod3DW4, RefNode.X, RefNode.Y, 0)
            ' The base level sits half a web thickness below W1.Z, and the top level sits half the
            ' section depth above it.
            StiffenerTop = W1.Z + W1BM.D / 2 * MyI.ConvDX
            StiffenerBase = W1.Z - W1BM.tw / 2 * MyI.ConvDX
            ' WidthPos is the flange outstand beside the web, and HeightPos is the clear web depth
            ' stretched by the skew factor. Both stay in section units, without ConvDX.
            Dim WidthPos As Double = (W1BM.bf - W1BM.tw) * 0.5
            Dim HeightPos As Double = (W1BM.D - 2 * W1BM.tf) / Math.Abs(Math.Cos(SlopeD))

            Dim LastIndex As Integer = V.Stiffeners.Count - 1
            For I = 0 To 3
                '..DIMENSIONS OF OPPOSITE ELEMENTS-ADD FAKE ROW

                If I > LastIndex Then
                    ' Only newly created plates receive tStiff, tBaseWeld and a PL name. Plates
                    ' that already exist keep their T, Weld and Name, and only their geometry is
                    ' refreshed.
                    V.Stiffeners.Add(New SteelStiffener With {.Name = "PL" & CStr(I),
                                                              .T = tStiff,
                                                                 .Height = WidthPos,
                                                       .Width = HeightPos,
                                                              .Weld = tBaseWeld})
                End If
                Dim STIF4 = V.Stiffeners(I)

                ' The path is cleared first so that a reused plate does not keep points from an
                ' earlier run.
                STIF4.Path.Clear()
                ' N1 and N2 are the midpoints of the first outline's two short edges for all four
                ' plates. They keep W1.Z, because SetZ below changes only the path.
                STIF4.N1 = Node3D.NodeMiddle(Nod3DH4(0), Nod3DH4(3))
                STIF4.N2 = Node3D.NodeMiddle(Nod3DH4(1), Nod3DH4(2))
                STIF4.Width = HeightPos
                STIF4.Height = WidthPos
                ' Plates 0 and 2 use the first outline and plates 1 and 3 the shifted one.
                ' LocationType is 1 for the first pair and 0 for the second. The first pair is
                ' flattened to StiffenerBase and the second to StiffenerTop.
                Select Case I
                    Case 0
                        ' Each plate gets its own cloned list. Plates 0 and 2 come from the same
                        ' outline, so SetZ on one of them must not move the other's points.
                        STIF4.Path.AddRange(Node3D.CloneList(Nod3DH4))
                        STIF4.LocationType = 1
                        Node3D.SetZ(STIF4.Path, StiffenerBase)
                    Case 1
                        STIF4.Path.AddRange(Node3D.CloneList(Nod3DW4))
                        STIF4.LocationType = 1
                        Node3D.SetZ(STIF4.Path, StiffenerBase)
                    Case 2

                        STIF4.Path.AddRange(Node3D.CloneList(Nod3DH4))
                        STIF4.LocationType = 0
                        Node3D.SetZ(STIF4.Path, StiffenerTop)

                    Case 3
                        STIF4.Path.AddRange(Node3D.CloneList(Nod3DW4))
                        STIF4.LocationType = 0
                        Node3D.SetZ(STIF4.Path, StiffenerTop)


                End Select
            Next


            ' Extra plates left over from an earlier, larger set are dropped, leaving plates 0 to
            ' 3.
            If V.Stiffeners.Count > 4 Then
                V.Stiffeners.RemoveRange(4, V.Stiffeners.Count - 4)
            End If

        End Sub

        ''' <summary>
        ''' Sets recommended weld sizes on V for a wale made of an HP profile. Flange, web and
        ''' secondary welds are sized from the section. The web length is stretched by
        ''' 1/|cos(AngDIF)| for a skewed joint. Any other section type or beam type leaves V
        ''' unchanged.
        ''' </summary>
        Public Shared Sub SetRecommendedWeldsOnCornerWaler(ByRef V As SteelConnectionInstance,
                                                           ByRef S3 As WaleSegment,
                                                           ByRef AngDIF As Double,
                                                           IsStartB As Boolean, ByRef P3 As Project3D_Deep)

            Select Case S3.WalerSectionType

                Case WaleSectionType.WaleProfile

                    Dim WL = P3.WaleSections(S3.WL_Index).BM
                    ' IsFlat is set on the section's beam object taken from P3.WaleSections before
                    ' any size is read.
                    WL.IsFlat = True
                    Dim H As Double
                    Select Case WL.Type
                        Case BeamType.HP
                            H = WL.bf
                            ' The flange weld goes on side 1 when IsStartB is true and on side 7
                            ' otherwise. These numbers match the SideIndex cases drawn by
                            ' SetWeldDrawingPathsPlanWaler.
                            If IsStartB Then

                                V.AddOrAdjustMatchingWeld(H, 1, False)
                            Else


                                V.AddOrAdjustMatchingWeld(H, 7, False)

                            End If

                            ' Example with D = 300, k = 30 and bf = 300. At AngDIF = 0, side 10
                            ' gets 240 and sides 11 and 9 get 120 each. At AngDIF = 30°, side 10
                            ' grows to 240 / 0.866 ≈ 277.
                            H = (WL.D - 2 * WL.k) / Math.Abs(Math.Cos(AngDIF))
                            V.AddOrAdjustMatchingWeld(H, 10, False)
                            H = WL.bf / 2 - WL.k

                            V.AddOrAdjustMatchingWeld(H, 11, False)
                            V.AddOrAdjustMatchingWeld(H, 9, False)

                    End Select

            End Select

        End Sub

        ''' <summary>
        ''' Redraws the plan outline of every strut weld on V in a local frame. X runs across the
        ''' weld thickness and Y across the section, centred on zero. The outlines are then rotated
        ''' by AngRadWaler − AngDIF and moved to NSTR. Only HP wale profiles produce outlines, and
        ''' only for the side indices listed.
        ''' </summary>
        Public Shared Sub SetWeldDrawingPathsPlanWaler(ByRef V As SteelConnectionInstance,
                                                       ByRef S3 As WaleSegment,
                                                       ByRef AngDIF As Double,
                                                       ByRef MyI As ProjectInformation,
                                                       ByRef AngRadWaler As Double,
                                                       ByRef NSTR As NODE, ByRef P3 As Project3D_Deep)

            ' Every path is cleared first. Welds whose section type, beam type or side index has
            ' no case stay empty and are skipped at the end.
            For Each W In V.StrutWelds
                W.Path.Clear()
            Next

            Select Case S3.WalerSectionType
                Case WaleSectionType.WaleProfile
                    Dim WL = P3.WaleSections(S3.WL_Index).BM
                    WL.IsFlat = True
                    Select Case WL.Type
                        Case BeamType.HP
                            ' HFRG is the full depth and HWEB the clear web depth. Both are
                            ' stretched by the skew factor and converted by ConvDX.
                            Dim HFRG As Double = WL.D / Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX
                            Dim HWEB As Double = (WL.D - 2 * WL.tf) / Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX
                            Dim ThickW As Double
                            Dim HSHIFT As Double
                            For Each W In V.StrutWelds
                                ' The weld leg is narrowed by |cos| across X, and its far edge
                                ' slides by t·sin(AngDIF) along Y, so the leg follows the skewed
                                ' face.
                                ThickW = W.t * Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX
                                HSHIFT = W.t * Math.Sin(AngDIF) * MyI.ConvDX 'also find the rotated shift
                                Select Case W.SideIndex
                                    Case 0   'Flange Side

                                        ' Example with D = 300, t = 8, ConvDX = 1 and AngDIF = 0.
                                        ' The flange weld is (0,154), (0,−154), (8,−150), (8,150):
                                        ' wider by one leg at each end on the near edge.
                                        Dim HH = HFRG + 2 * W.t * MyI.ConvDX
                                        Dim PATH1 As New List(Of Node3D)
                                        PATH1.Add(New Node3D With {.X = 0, .Y = 0.5 * HH})
                                        PATH1.Add(New Node3D With {.X = 0, .Y = -0.5 * HH})
                                        PATH1.Add(New Node3D With {.X = ThickW, .Y = -0.5 * HFRG + HSHIFT})

                                        PATH1.Add(New Node3D With {.X = ThickW, .Y = 0.5 * HFRG + HSHIFT})
                                        W.Path.AddRange(PATH1)


                                    Case 7  'Exwise
                                        Dim PATH1 As New List(Of Node3D)
                                        Dim HFRG1 As Double = HFRG + 2 * W.t * MyI.ConvDX
                                        ' Side 7 is a triangle at the negative flange tip, growing
                                        ' outward by one leg. Side 1 below mirrors it at the
                                        ' positive tip.
                                        PATH1.Add(New Node3D With {.X = 0, .Y = -0.5 * HFRG})
                                        PATH1.Add(New Node3D With {.X = 0, .Y = -0.5 * HFRG1})
                                        PATH1.Add(New Node3D With {.X = ThickW, .Y = -0.5 * HFRG + HSHIFT})
                                        W.Path.AddRange(PATH1)
                                    Case 9  'web

                                        Dim PATH1 As New List(Of Node3D)
                                        Dim HWEB1 As Double = HWEB - 2 * W.t * MyI.ConvDX

                                        ' The web triangles sit inside the clear web. With tf = 20
                                        ' and t = 8, side 9 is (0,−130), (0,−122), (8,−130), and
                                        ' side 11 mirrors it on the positive side.
                                        PATH1.Add(New Node3D With {.X = 0, .Y = -0.5 * HWEB})
                                        PATH1.Add(New Node3D With {.X = 0, .Y = -0.5 * HWEB1})
                                        PATH1.Add(New Node3D With {.X = ThickW, .Y = -0.5 * HWEB + HSHIFT})
                                        W.Path.AddRange(PATH1)
                                    Case 11 'ex 

                                        Dim PATH1 As New List(Of Node3D)
                                        Dim HWEB1 As Double = HWEB - 2 * W.t * MyI.ConvDX

                                        PATH1.Add(New Node3D With {.X = 0, .Y = +0.5 * HWEB})
                                        PATH1.Add(New Node3D With {.X = 0, .Y = +0.5 * HWEB1})
                                        PATH1.Add(New Node3D With {.X = ThickW, .Y = +0.5 * HWEB + HSHIFT})
                                        W.Path.AddRange(PATH1)
                                    Case 1  'xstop
                                        Dim PATH1 As New List(Of Node3D)
                                        Dim HFRG1 As Double = HFRG + 2 * W.t * MyI.ConvDX
                                        PATH1.Add(New Node3D With {.X = 0, .Y = +0.5 * HFRG})
                                        PATH1.Add(New Node3D With {.X = 0, .Y = 0.5 * HFRG1})
                                        PATH1.Add(New Node3D With {.X = ThickW, .Y = 0.5 * HFRG + HSHIFT})
                                        W.Path.AddRange(PATH1)

                                    Case 10  'Secondary Plate Both Sides Web

                                        Dim PATH1 As New List(Of Node3D)
                                        ' Secondary plate welds take their length from the weld's
                                        ' own L, centred on zero, rather than from the section
                                        ' depth.
                                        Dim HH As Double = W.L * MyI.ConvDX * 0.5
                                        PATH1.Add(New Node3D With {.X = 0, .Y = HH})
                                        PATH1.Add(New Node3D With {.X = 0, .Y = -HH})
                                        PATH1.Add(New Node3D With {.X = ThickW, .Y = -HH + HSHIFT})
                                        PATH1.Add(New Node3D With {.X = ThickW, .Y = +HH + HSHIFT})
                                        W.Path.AddRange(PATH1)

                                    Case 4   'Secondary Plate Flanges
                                        Dim PATH1 As New List(Of Node3D)
                                        Dim HH As Double = W.L * MyI.ConvDX * 0.5
                                        PATH1.Add(New Node3D With {.X = 0, .Y = HH})
                                        PATH1.Add(New Node3D With {.X = 0, .Y = -HH})
                                        PATH1.Add(New Node3D With {.X = ThickW, .Y = -HH + HSHIFT})
                                        PATH1.Add(New Node3D With {.X = ThickW, .Y = +HH + HSHIFT})
                                        W.Path.AddRange(PATH1)

                                End Select
                            Next

                    End Select

            End Select

            ' When called from SetWeldDrawingPathsPlanFullWaler, AngDIF holds V.AngHOR in radians
            ' and AngRadWaler holds S3's direction, so the turn is S3's angle minus the connection
            ' angle.
            Dim Aturn = AngRadWaler - AngDIF
            For Each W In V.StrutWelds
                ' Only welds that received an outline are rotated about the local origin and then
                ' moved. The move includes NSTR.Z, so the outlines take the node's level.
                If W.Path.Count > 0 Then
                    Mod_Math.Rotate_CoordinatesMult(W.Path, 0, 0, Aturn)
                    Node3D.MoveList(W.Path, NSTR.X, NSTR.Y, NSTR.Z)

                End If
            Next


        End Sub


        ''' <summary>
        ''' Draws the strut weld outlines for a joint between S3 and W. It takes S3's start-to-end
        ''' direction and a reference node from ReturnReferenceNodeWaleToWale, then hands both to
        ''' SetWeldDrawingPathsPlanWaler.
        ''' </summary>
        Public Shared Sub SetWeldDrawingPathsPlanFullWaler(ByRef V As SteelConnectionInstance,
                                                           ByRef S3 As WaleSegment,
                                                           ByRef W As WaleSegment,
                                                           ByRef MyI As ProjectInformation,
                                                           ByRef NN As List(Of NODE),
                                                           ByRef NV As List(Of NODE_VAR),
                                                           ByRef WP As List(Of WallPerimeter),
                                                           ByRef WLS As List(Of WaleSection), ByRef P3 As Project3D_Deep)

            Dim WN1 As New List(Of NODE)
            WN1 = W.GetStartEndNodes(NN, NV, WP, P3.WaleSegments, True)
            Dim WN2 As List(Of NODE)
            WN2 = S3.GetStartEndNodes(NN, NV, WP, P3.WaleSegments, True)

            ' AngF2 is S3's direction from its start node to its end node, with no flip for shared
            ' ends.
            Dim AngF2 As Double = Mod_Math.FindAnglefromX(WN2(0), WN2(1))

            Dim AngRadWaler As Double = V.AngHOR * Math.PI / 180

            Dim StartNode4 As NODE = ReturnReferenceNodeWaleToWale(V, S3, W, MyI, NN, NV, WP, WLS, P3)
            ' The argument order puts the connection angle into the AngDIF parameter and S3's
            ' direction into AngRadWaler. The welds are therefore turned by AngF2 minus the
            ' connection angle and moved onto StartNode4.
            SetWeldDrawingPathsPlanWaler(V, S3, AngRadWaler, MyI, AngF2, StartNode4, P3)

        End Sub


    End Class

End Module

' Works out recommended weld lengths for a strut's steel connection and gathers the plan geometry
' used to draw its weld paths. Weld lengths are keyed by a side index, where 1 and 7 are flange
' widths, 4 and 10 are web depths, 3, 5, 9 and 11 are flange half-widths inside the k distance,
' and 2, 6, 8 and 12 are flange thicknesses. SetRecommendedWelds writes these lengths into the
' connection through AddOrAdjustMatchingWeld. GetWeldLengthHbeam computes a single side's length
' for an H beam. SetWeldDrawingPathsPlan finds the connection's waler segment and strut by tag,
' picks the strut end and hands the derived nodes and angles to its ten-argument overload.
#Region "Imports"

Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Rebar

#End Region 'Imports

Partial Module MOD_SteelConnectionInstance

    Partial Public Class SteelConnectionGenerator

#Region "Generate Conections"

        ''' <summary>
        ''' Returns the weld length of one side of an H beam. Sides cut across the angle angDIF,
        ''' which is in radians since it goes to Math.Cos, are lengthened by 1/|cos(angDIF)|. For
        ''' example, angDIF = π/3 gives cos 0.5, so a 20 tf side becomes 40. The divisor shrinks
        ''' toward zero as angDIF nears a right angle, so those lengths grow without bound.
        ''' </summary>
        Public Shared Function GetWeldLengthHbeam(ByRef bms As MOD_SteelBeams.SteelBeam, ByRef SideIndex As Integer, ByRef angDIF As Double, ByRef Hmax As Double) As Double
            ' A SideIndex outside 1 to 12 matches no Case, so the function returns the Double
            ' default of 0.
            Dim result As Double
            ' Flat and upright beams swap which sides carry the angle factor. When flat, the
            ' thickness and web sides are stretched. Otherwise, the width and half-width sides are
            ' stretched, except side 7.
            If (bms.IsFlat) Then
                Select Case SideIndex
                    Case 1
                        result = bms.bf
                        ' Hmax caps the usable flange width in the flat case. With bf = 300 and
                        ' Hmax = 250, side 1 gives 250.
                        result = Math.Min(result, Hmax)
                    Case 2
                        result = bms.tf / Math.Abs(Math.Cos(angDIF))
                    Case 3
                        ' Half the capped width less k. With bf = 300, Hmax = 250 and k = 30, this
                        ' gives 250/2 - 30 = 95.
                        result = Math.Min(bms.bf, Hmax) / 2 - bms.k
                    Case 4
                        ' The web's clear depth between the k zones, D - 2k, stretched by the
                        ' angle.
                        result = (bms.D - 2 * bms.k) / Math.Abs(Math.Cos(angDIF))
                    Case 5
                        result = Math.Min(bms.bf, Hmax) / 2 - bms.k
                    Case 6
                        result = bms.tf / Math.Abs(Math.Cos(angDIF))
                    Case 7
                        result = Math.Min(bms.bf, Hmax)
                    Case 8
                        result = bms.tf / Math.Abs(Math.Cos(angDIF))
                    Case 9
                        result = Math.Min(bms.bf, Hmax) / 2 - bms.k
                    Case 10
                        result = (bms.D - 2 * bms.k) / Math.Abs(Math.Cos(angDIF))
                    Case 11
                        result = Math.Min(bms.bf, Hmax) / 2 - bms.k
                    Case 12
                        result = bms.tf / Math.Abs(Math.Cos(angDIF))
                End Select
            Else
                Select Case SideIndex
                    Case 1
                        result = bms.bf / Math.Abs(Math.Cos(angDIF))
                    Case 2
                        result = bms.tf
                    Case 3
                        result = (bms.bf / 2 - bms.k) / Math.Abs(Math.Cos(angDIF))
                    Case 4
                        result = bms.T
                    Case 5
                        result = (bms.bf / 2 - bms.k) / Math.Abs(Math.Cos(angDIF))
                    Case 6
                        result = bms.tf
                    Case 7
                        result = bms.bf
                    Case 8
                        result = bms.tf
                    Case 9
                        result = (bms.bf / 2 - bms.k) / Math.Abs(Math.Cos(angDIF))
                    Case 10
                        result = bms.T
                    Case 11
                        result = (bms.bf / 2 - bms.k) / Math.Abs(Math.Cos(angDIF))
                    Case 12
                        result = bms.tf
                End Select

            End If
            Return result
        End Function 'GetWeldLengthHbeam

        ''' <summary>
        ''' Returns a new node placed Lpos along the plan length from N1 toward N2, then moved
        ''' OFFSET sideways. The sideways direction is the FindAnglefromX angle less a quarter turn.
        ''' N1 and N2 must differ in plan, because PlanDistance is a divisor.
        ''' </summary>
        Public Shared Function ProjectionNode(ByRef N1 As MOD_NodeClass.NODE, ByRef N2 As MOD_NodeClass.NODE, ByRef Lpos As Double, ByRef OFFSET As Double) As MOD_NodeClass.NODE
            Dim thisAngle As Double = Mod_Math.FindAnglefromX(N1, N2) - Math.PI / 2
            Dim PlanDistance As Double = Mod_Math.Node_DistancePlan(N1, N2)
            ' All three coordinates use the same plan fraction, so Z is interpolated linearly.
            ' With a plan distance of 10 and Lpos = 4, the fraction is 0.4, so Z moves 40% of the
            ' way from N1.Z to N2.Z.
            Dim MidNode As New MOD_NodeClass.NODE(False) With {
                    .X = N1.X + (N2.X - N1.X) * Lpos / PlanDistance,
                    .Y = N1.Y + (N2.Y - N1.Y) * Lpos / PlanDistance,
                    .Z = N1.Z + (N2.Z - N1.Z) * Lpos / PlanDistance
                }

            ' The offset is applied in X and Y only, so the node's elevation stays on the N1–N2
            ' line.
            MidNode.X += Math.Cos(thisAngle) * OFFSET
            MidNode.Y += Math.Sin(thisAngle) * OFFSET

            ProjectionNode = MidNode
        End Function 'ProjectionNode


#Region "STRUTS IN HORIZONTAL SECTION"

        ''' <summary>
        ''' Fills in recommended welds on connection v for strut S3, using AngDIF as the angle
        ''' factor. Each length is passed to AddOrAdjustMatchingWeld with its side index. A section
        ''' type that matches no Case adds nothing.
        ''' </summary>
        Public Shared Sub SetRecommendedWelds(ByRef v As SteelConnectionInstance, ByRef S3 As MOD_Struts3D.Strut3DD, ByRef AngDIF As Double, ByRef P3 As Project3D_Deep)
            Dim NewWeldLength As Double
            Dim TargetBeam As MOD_SteelBeams.SteelBeam
            ' Only StrutSectionType 0 is handled. Any other value leaves v unchanged.
            Select Case S3.StrutSectionType
                Case 0
                    ' Uses the strut section's own beam when the connection takes its beam from
                    ' the strut. Otherwise it uses the connection's connector beam, marked flat.
                    If v.ConnectionBeamType = ConnectionBeamTypeEnum.FromStrut Then
                        TargetBeam = P3.Struts(S3.SP_Index).BM
                    Else
                        TargetBeam = v.ConnectorBeam
                        TargetBeam.IsFlat = True
                    End If

                    Select Case TargetBeam.Type
                        Case 1

                            ' π·D is the full circumference for diameter D, stretched by the angle
                            ' factor. This stays the result when a bearing plate is attached.
                            NewWeldLength = Math.PI * TargetBeam.D / Math.Abs(Math.Cos(AngDIF))

                            Dim TempPlate As MOD_SlopeStabl.BearingPlate

                            ' Selects the bearing plate tag from whichever strut end this
                            ' connection sits at.
                            If v.IsAtStartOfStrut(S3, P3.WaleSegments) Then
                                TempPlate = MOD_SlopeStabl.BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, S3.AttachedStartPlateTag)
                            Else
                                TempPlate = MOD_SlopeStabl.BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, S3.AttachedEndPlateTag)
                            End If

                            ' With no plate, the weld is limited by the wale's width. If the waler
                            ' segment cannot be found, the Sub exits without adding any weld.
                            If TempPlate Is Nothing Then
                                Dim TargetWaleSegment As MOD_Wales3D.WaleSegment = MOD_Wales3D.WaleSegment.ReturnFromTag(P3.WaleSegments, v.WALER_TAG)

                                If TargetWaleSegment IsNot Nothing Then
                                    Dim TargetWalerSection As MOD_Wales.WaleSection = P3.WaleSections(TargetWaleSegment.WL_Index)

                                    Dim WaleClearSpacing As Double = TargetWalerSection.BM.bf
                                    If TargetWalerSection.UseMultipleBeams Then
                                        ' Across several wale beams, the spacing is all flange
                                        ' widths plus the clear gaps between them. For example, 2
                                        ' beams of bf 300 with Cclear 100 give 700.
                                        WaleClearSpacing = TargetWalerSection.BM.bf * TargetWalerSection.nBeams + TargetWalerSection.Cclear * (TargetWalerSection.nBeams - 1)
                                    End If

                                    ' When the wale is narrower than D, only four arcs of angle θ
                                    ' on radius D/2 are welded. For D = 600 and spacing 300, θ =
                                    ' atan(0.5) ≈ 0.464, which gives 4·0.464·300 ≈ 556 instead of
                                    ' about 1885.
                                    If WaleClearSpacing < TargetBeam.D Then
                                        Dim Thetha As Double = Math.Abs(Math.Atan(WaleClearSpacing / TargetBeam.D))
                                        NewWeldLength = 4 * Thetha * TargetBeam.D / 2 / Math.Abs(Math.Cos(AngDIF))
                                    End If
                                Else
                                    Exit Sub
                                End If
                            End If

                            ' Side index 0 carries the single round weld.
                            v.AddOrAdjustMatchingWeld(NewWeldLength, 0, True)
                        Case 2
                            If TargetBeam.IsFlat Then
                                ' Width and depth are each reduced by 6·tP. For example, bf = 300
                                ' and tP = 10 give 240 for sides 7 and 1.
                                NewWeldLength = TargetBeam.bf - 6 * TargetBeam.tP
                                v.AddOrAdjustMatchingWeld(NewWeldLength, 7, False)
                                v.AddOrAdjustMatchingWeld(NewWeldLength, 1, False)

                                NewWeldLength = (TargetBeam.D - 6 * TargetBeam.tP) / Math.Abs(Math.Cos(AngDIF))
                                v.AddOrAdjustMatchingWeld(NewWeldLength, 4, False)
                                v.AddOrAdjustMatchingWeld(NewWeldLength, 10, False)
                            Else
                                NewWeldLength = (TargetBeam.bf - 6 * TargetBeam.tP) / Math.Abs(Math.Cos(AngDIF))
                                v.AddOrAdjustMatchingWeld(NewWeldLength, 7, False)
                                v.AddOrAdjustMatchingWeld(NewWeldLength, 1, False)

                                NewWeldLength = TargetBeam.D - 6 * TargetBeam.tP
                                v.AddOrAdjustMatchingWeld(NewWeldLength, 4, False)
                                v.AddOrAdjustMatchingWeld(NewWeldLength, 10, False)
                            End If
                        Case Else

                            ' Sets T to the web clear depth D - 2k before it is used below. This
                            ' overwrites whatever T the target beam held.
                            TargetBeam.T = TargetBeam.D - 2 * TargetBeam.k
                            ' The flat branch writes sides 7, 1, 10, 9 and 11 with the angle
                            ' factor on the web only. The other branch writes sides 7, 10, 4, 3
                            ' and 5 with the angle factor on the width sides.
                            If TargetBeam.IsFlat Then
                                NewWeldLength = TargetBeam.bf
                                v.AddOrAdjustMatchingWeld(NewWeldLength, 7, False)
                                v.AddOrAdjustMatchingWeld(NewWeldLength, 1, False)

                                NewWeldLength = TargetBeam.T / Math.Abs(Math.Cos(AngDIF))
                                v.AddOrAdjustMatchingWeld(NewWeldLength, 10, False)

                                NewWeldLength = TargetBeam.bf / 2 - TargetBeam.k
                                v.AddOrAdjustMatchingWeld(NewWeldLength, 9, False)
                                v.AddOrAdjustMatchingWeld(NewWeldLength, 11, False)
                            Else
                                NewWeldLength = TargetBeam.bf / Math.Abs(Math.Cos(AngDIF))
                                v.AddOrAdjustMatchingWeld(NewWeldLength, 7, False)

                                NewWeldLength = TargetBeam.T
                                v.AddOrAdjustMatchingWeld(NewWeldLength, 10, False)

                                v.AddOrAdjustMatchingWeld(NewWeldLength, 4, False)

                                NewWeldLength = (TargetBeam.bf / 2 - TargetBeam.k) / Math.Abs(Math.Cos(AngDIF))
                                v.AddOrAdjustMatchingWeld(NewWeldLength, 3, False)
                                v.AddOrAdjustMatchingWeld(NewWeldLength, 5, False)
                            End If

                    End Select

            End Select
        End Sub 'SetRecommendedWelds
#End Region 'STRUTS IN HORIZONTAL SECTION

#End Region 'Generate Conections

#Region "CREATE DRAWING PATHS"

        ''' <summary>
        ''' Resolves connection C's waler segment and strut from their tags, then decides which
        ''' strut end meets this waler. It derives the intersection node and the wale angle and
        ''' passes everything to the overload that builds the plan weld paths.
        ''' </summary>
        Public Shared Sub SetWeldDrawingPathsPlan(ByRef C As SteelConnectionInstance, ByRef P3 As Project3D_Deep)
            ' Any exception, such as a lookup that yields Nothing and then has a member called on
            ' it, ends the routine silently without building paths.
            Try
                Dim TargetWalerSegment As MOD_Wales3D.WaleSegment = MOD_Wales3D.WaleSegment.ReturnFromTag(P3.WaleSegments, C.WALER_TAG)

                Dim WalerNodes As List(Of NODE) = New List(Of NODE)
                WalerNodes = TargetWalerSegment.GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, True)   'THIS WILL GET LOCALLY UPDEPTHED WALER NODES IF AVAILABLE OTHERWISE USE ORIGINAL WALEE NODES

                Dim TargetStrut As MOD_Struts3D.Strut3DD = MOD_Struts3D.Strut3DD.ReturnFromTag(P3.Struts3D, C.STRUT_TAG)

                ' AngHOR is converted with Mod_Math.RAD and passed on as the overload's AngVert
                ' argument.
                Dim AngVert As Double = Mod_Math.RAD(C.AngHOR)
                Dim StrutNodes As List(Of NODE) = New List(Of NODE)

                Dim IsStrutAtStart As Boolean = True
                StrutNodes = TargetStrut.GetStartEndNodes(0, P3.NODES, MOD_3D_Project.Project3D.GeneralInfo, P3.WaleSegments, False, P3, False, False)
                Dim IP As New NODE(False)
                ' The strut's far end is used only for general type 0 struts flagged UseWaleN2
                ' whose second waler segment is this connection's waler. Every other case keeps
                ' the start end.
                If TargetStrut.GENERALTYPE = 0 AndAlso TargetStrut.UseWaleN2 AndAlso C.WALER_TAG = P3.WaleSegments(TargetStrut.WL2_Index).Tag Then
                    IsStrutAtStart = False
                End If

                ' IP is a clone of the chosen end node, so the overload receives its own node
                ' rather than the list item.
                If IsStrutAtStart Then
                    IP = StrutNodes.Item(0).Clone(False)
                Else
                    IP = StrutNodes.Item(1).Clone(False)
                End If

                Dim AngHorizonatWale As Double = Mod_Math.FindAnglefromX(WalerNodes.Item(0), WalerNodes.Item(1))
                Dim AngHorizontalStrut As Double = Mod_Math.FindAnglefromX(StrutNodes.Item(0), StrutNodes.Item(1))
                Dim StrutRealIntersectiionNode As NODE = IP.Clone(False)

                If IsStrutAtStart Then
                    ' Tags of two characters or fewer are treated as no attached plate, so the
                    ' intersection node stays at IP.
                    If TargetStrut.AttachedStartPlateTag.Length > 2 Then
                        Dim TargetPlate0 As MOD_SlopeStabl.BearingPlate = MOD_SlopeStabl.BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, TargetStrut.AttachedStartPlateTag)
                        If TargetPlate0 IsNot Nothing Then
                            'Revert to the real node
                            Dim ConnectionPlateOffset As Double = TargetPlate0.t1 * MOD_3D_Project.Project3D.GeneralInfo.ConvDX
                            ' Moves the strut end by the plate thickness t1, scaled by ConvDX, at
                            ' right angles to the wale direction. This recovers the point where
                            ' the strut actually meets the waler.
                            StrutRealIntersectiionNode = Mod_Math.OffSetNodeObj(StrutNodes.Item(0), ConnectionPlateOffset, AngHorizonatWale - Math.PI / 2, 0)

                        End If
                    End If
                Else
                    If TargetStrut.AttachedEndPlateTag.Length > 2 Then
                        Dim TargetPlate0 As MOD_SlopeStabl.BearingPlate = MOD_SlopeStabl.BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, TargetStrut.AttachedEndPlateTag)
                        If TargetPlate0 IsNot Nothing Then
                            'Revert to the real node
                            Dim ConnectionPlateOffset As Double = TargetPlate0.t1 * MOD_3D_Project.Project3D.GeneralInfo.ConvDX
                            StrutRealIntersectiionNode = Mod_Math.OffSetNodeObj(StrutNodes.Item(1), ConnectionPlateOffset, AngHorizonatWale - Math.PI / 2, 0)
                        End If
                    End If
                End If

                ' Passes the offset intersection node and the unadjusted end node IP separately,
                ' so the overload has both.
                Call SetWeldDrawingPathsPlan(C, TargetStrut, AngVert, IsStrutAtStart, MOD_3D_Project.Project3D.GeneralInfo, AngHorizonatWale, StrutRealIntersectiionNode, TargetWalerSegment, IP, P3)

            Catch ex As Exception

            End Try
        End Sub 'SetWeldDrawingPathsPlan

#End Region 'CREATE DRAWING PATHS

    End Class 'SteelConnectionGenerator

End Module 'MOD_SteelConnectionInstance

Partial Module MOD_Struts3D

    ''' <summary>
    ''' This represents a strut pile as a straight line, typically a strongback system. 
    ''' </summary>
    ''' <remarks></remarks>
    Partial Class Strut3DD



        'GENERATION NODES. THESE ARE THE JOINTS THAT CONNECT THE PILES TO THE PILE CAP: THE ONLY WAY THEY DIFFER FROM I AND J IS THAT THEY LIE ON THE FACE OF THE PILE CAP


        ''' <summary>
        ''' Sets the start node (NN1) and end node (NN2) based on the node index, with additional considerations for special strut nodes.
        ''' </summary>
        ''' <param name="NN1">The starting node for the strut (output parameter). This node is determined based on the wall perimeter and elevation data.</param>
        ''' <param name="NN2">The ending node for the strut (output parameter). This node can be adjusted based on the strut type and connections.</param>
        ''' <param name="NN">A list of nodes used as reference for determining the location of the starting (NN1) and ending (NN2) nodes.</param>
        ''' <param name="WP">A list of wall perimeters used to determine the wall index and related properties.</param>
        ''' <param name="WLS">A list of waler segments used for finding geometric properties that influence node placement.</param>
        ''' <param name="P3">The 3D project model containing structural components, design sections, nodes, and relationships.</param>
        ''' <param name="THETA1w">The rotation angle of the waler connected to the strut's start node (NN1).</param>
        ''' <param name="THETA2w">The rotation angle of the waler connected to the strut's end node (NN2), if applicable.</param>
        ''' <remarks>
        ''' This subroutine is designed to handle several types of struts (e.g., para-plumb with waler connections, end connections).
        ''' It refines the nodes based on waler geometry and the strut's relationship with the walers. Special conditions such as wall angles, 
        ''' relative distances from endpoints, or offsets are considered when repositioning nodes.</remarks>
        Public Sub SetStartAndEndNodesAtMemberCenters(ByRef NN1 As NODE, ByRef NN2 As NODE, ByRef NN As List(Of NODE), ByRef WP As List(Of MOD_WallPerimeters.WallPerimeter), ByRef WLS As List(Of WaleSegment), ByRef P3 As Project3D_Deep, Optional ByRef THETA1w As Double = 0, Optional ByRef THETA2w As Double = 0)

            Dim AddNewN1 As NODE = New NODE(False)
            Dim AddNewN2 As NODE = New NODE(False)
            Dim AddNewN1N2 As NODE = New NODE(False)
            Dim AddNewN2N2 As NODE = New NODE(False)

            ' Default end points are nodes N1 and N2. The branches below replace coordinates only
            ' where a waler, angle or connection places that end.
            NN1 = NN(N1).Clone(False)


            NN2 = NN(N2).Clone(False)

            Dim ww As Integer

            'NOW SET ACTUAL START AND END NODES OF STRUT
            If GENERALTYPE <> 3 Then

                Dim W1x As Double = 0
                Dim W2x As Double = 0


                'DETERMINE OFFSETS FROM THE WALER-CENTERLINE-POINTS TO THE STRUT INTERSECTION WITH THE WALER
                If UseWaleN1 = True Then
                    W1x = OFFset1

                End If

                If UseWaleN2 = True Then
                    W2x = OFFset2

                End If


                If UseWaleN1 = True Then

                    Dim sn1 As Integer = WLS(WL1_Index).GetStartNodeIndex(WP)
                    Dim en1 As Integer = WLS(WL1_Index).GetEndNodeIndex(WP)

                    THETA1w = WLS(WL1_Index).GetHorizontalAngleRAD(NN, P3.NODES_VAR, WP, False)

                    ' Rotates the waler's horizontal direction by -90 degrees to get its normal. A
                    ' waler along +X (0 rad) gives -PI/2.
                    THETA1w = THETA1w - Math.PI / 2

                    Dim NNODES_TEMP As List(Of NODE) = WLS(WL1_Index).GetStartEndNodes(NN, P3.NODES_VAR, WP, P3.WaleSegments, False)

                    ' Orders the waler's two end nodes so that OFFset1 is measured from whichever
                    ' end N1 sits on. Without this, the offset would run from the wrong end when
                    ' N1 is the waler's end node.
                    If (Me.N1 = sn1) Then
                        AddNewN1 = NNODES_TEMP(0).Clone(False)
                        AddNewN2 = NNODES_TEMP(1).Clone(False)
                    Else
                        AddNewN1 = NNODES_TEMP(1).Clone(False)
                        AddNewN2 = NNODES_TEMP(0).Clone(False)
                    End If

                    Dim d1Temp As Double
                    ' Plan length and unit direction of the waler. For example, ends (0,0) and
                    ' (3,4) give d = 5, u = 0.6, v = 0.8, so OFFset1 = 2.5 puts NN1 at (1.5, 2.0).
                    d1Temp = Math.Sqrt((AddNewN2.X - AddNewN1.X) ^ 2 + (AddNewN2.Y - AddNewN1.Y) ^ 2)
                    Dim u1Temp As Double = (AddNewN2.X - AddNewN1.X) / d1Temp
                    Dim v1Temp As Double = (AddNewN2.Y - AddNewN1.Y) / d1Temp


                    NN1.X = (AddNewN1.X) + W1x * u1Temp
                    NN1.Y = (AddNewN1.Y) + W1x * v1Temp
                    ' Elevation comes from the waler, not from node N1, so the strut end sits at
                    ' waler level.
                    NN1.Z = WLS(WL1_Index).Z

                    ' Records the waler's wall perimeter for the design-section lookup in case 1.
                    ' When UseWaleN1 is False, ww stays 0.
                    ww = WLS(WL1_Index).WP_Index
                End If

                Select Case Me.GENERALTYPE
                    Case 0 'FROM N(LEFT) TO N(RIGHT)
                        If UseWaleN2 Then

                            Dim sn2 As Integer = WLS(WL2_Index).GetStartNodeIndex(WP)
                            Dim en2 As Integer = WLS(WL2_Index).GetEndNodeIndex(WP)

                            THETA2w = WLS(WL2_Index).GetHorizontalAngleRAD(NN, P3.NODES_VAR, WP, False)

                            THETA2w = THETA2w - Math.PI / 2

                            Dim NNODES_TEMP As List(Of NODE) = WLS(WL2_Index).GetStartEndNodes(NN, P3.NODES_VAR, WP, P3.WaleSegments, False)

                            If (Me.N2 = sn2) Then
                                AddNewN1N2 = NNODES_TEMP(0).Clone(False)
                                AddNewN2N2 = NNODES_TEMP(1).Clone(False)
                            Else
                                AddNewN1N2 = NNODES_TEMP(1).Clone(False)
                                AddNewN2N2 = NNODES_TEMP(0).Clone(False)
                            End If

                            Dim d2Temp As Double
                            d2Temp = Math.Sqrt((AddNewN2N2.X - AddNewN1N2.X) ^ 2 + (AddNewN2N2.Y - AddNewN1N2.Y) ^ 2)
                            Dim u1Temp As Double = (AddNewN2N2.X - AddNewN1N2.X) / d2Temp
                            Dim v1Temp As Double = (AddNewN2N2.Y - AddNewN1N2.Y) / d2Temp


                            NN2.X = (AddNewN1N2.X) + W2x * u1Temp
                            NN2.Y = (AddNewN1N2.Y) + W2x * v1Temp
                            NN2.Z = WLS(WL2_Index).Z


                        End If

                    Case 1 'From Point N1 with ANGLE and LENGTH
                        Dim LL As Double
                        ' Length comes from the free length of the waler's support in the design
                        ' section. It falls back to Luser when the waler has no support index
                        ' (below 0). Any exception during the lookup gives LL = 0.
                        If UseCustomL = False Then
                            'usedesign section length
                            Try
                                Dim sp_index_temp As Integer = WLS(WL1_Index).SP_Index
                                If sp_index_temp >= 0 Then
                                    LL = P3.DesignSections(WP(ww).DS_Index).Supports(sp_index_temp).Lfree 'DO NOT CONSIDER EX SINCE STRUT USES THE FREE LENGTH HERE
                                Else
                                    LL = Luser
                                End If
                            Catch ex As Exception
                                LL = 0
                            End Try

                        Else
                            LL = Luser
                        End If

                        ' Degrees to radians, for example 30 becomes 0.5236.
                        Dim angZrad As Double = AngleZ * Math.PI / 180
                        Dim angXYrad As Double = AngleXY * Math.PI / 180

                        '25_06_03 CHANGED- USE DISTANCE FROM NODE TO CENTERLINE
                        Dim ThetaRad As Double = WLS(WL1_Index).GetHorizontalAngleRAD(NN, P3.NODES_VAR, WP, False) - Math.PI / 2 + angXYrad

                        NN2 = Mod_Math.Return_NodeFromPolarRotation(NN1, LL, ThetaRad, angZrad, True)

                    Case 2 ' From Point at Strut on theYZ plane
                        ' A tag equal to the strut's own Tag means "no connection", which stops
                        ' the strut being placed on itself. If the tag is not found, NN2 keeps
                        ' node N2.
                        If EndConnectionItemTag <> Tag Then
                            Dim StrARGETNEW As Strut3DD = Strut3DD.ReturnFromTag(P3.Struts3D, EndConnectionItemTag)
                            If Not IsNothing(StrARGETNEW) Then
                                Dim NN1NEW As New NODE(False)
                                Dim NN2NEW As New NODE(False)
                                Dim d1NEW As Double, d2NEW As Double

                                ' The host strut's end points are worked out again on each call,
                                ' so this end follows any change to the host.
                                StrARGETNEW.SetStartAndEndNodes(NN1NEW, NN2NEW, NN, d1NEW, d2NEW, WP, WLS, False, P3, False, False)

                                Dim TotSL As Double = Mod_Math.Node_DistancePlan(NN1NEW, NN2NEW)

                                If OffsetFromEnd Then
                                    ' TotSL is the host's plan length. For a host from (0,0) to
                                    ' (10,0) with OFFset2 = 3, the end lands at (7,0) when
                                    ' OffsetFromEnd is True and at (3,0) otherwise. Only X and Y
                                    ' move, so Z stays at node N2's elevation.
                                    NN2.X = NN1NEW.X + ((TotSL - OFFset2) / TotSL) * (NN2NEW.X - NN1NEW.X)
                                    NN2.Y = NN1NEW.Y + ((TotSL - OFFset2) / TotSL) * (NN2NEW.Y - NN1NEW.Y)

                                    THETA2w = Mod_Math.FindAnglefromX(NN1NEW, NN2NEW)
                                Else
                                    NN2.X = NN1NEW.X + ((OFFset2 / TotSL)) * (NN2NEW.X - NN1NEW.X)
                                    NN2.Y = NN1NEW.Y + ((OFFset2 / TotSL)) * (NN2NEW.Y - NN1NEW.Y)

                                    THETA2w = Mod_Math.FindAnglefromX(NN1NEW, NN2NEW)
                                End If

                            End If

                        End If


                End Select


                If GENERALTYPE = 2 Then
                    'IF STRUT IS PERPENDICULAR TO A WALER, DISPLACE THE NODE TO LIE AT ITS CENTER
                    Dim ThetaStrut1 As Double = Mod_Math.FindAnglefromX(NN1, NN2)
                    ' Turns THETA2w from the host strut's direction, set in case 2 above, into its
                    ' normal. This is the same -PI/2 rule the waler ends use, so
                    ' SetStrutAnglesThetaOneTwoDegrees treats both kinds of end the same way.
                    THETA2w = THETA2w - Math.PI / 2

                    Dim POINT1 As New NODE(False)
                    Dim POINT2 As New NODE(False)
                    POINT1.X = NN2.X
                    POINT1.Y = NN2.Y
                    POINT2.X = NN2.X
                    POINT2.Y = NN2.Y

                    Dim CC1 As Double = Mod_Math.Node_DistancePlan(POINT1, NN1)
                    Dim CC2 As Double = Mod_Math.Node_DistancePlan(NN1, POINT2)


                    If CC1 <= CC2 Then
                        NN2.X = POINT1.X
                        NN2.Y = POINT1.Y

                    Else
                        NN2.X = POINT2.X
                        NN2.Y = POINT2.Y

                    End If


                End If

            Else
                'IF GENERALTYPE =3 (NESTED) THEN STRUT FROM CONNECTION TO CONNECTION

                If Me.StartConnectionItemTag <> Me.Tag Then
                    Dim ss As Strut3DD = Strut3DD.ReturnFromTag(P3.Struts3D, Me.StartConnectionItemTag)

                    If Not IsNothing(ss) Then

                        Dim NN1NEW As New NODE(False)
                        Dim NN2NEW As New NODE(False)
                        Dim d1NEW As Double, d2NEW As Double

                        ss.SetStartAndEndNodes(NN1NEW, NN2NEW, NN, d1NEW, d2NEW, WP, WLS, False, P3, False, False)

                        Dim TotSL As Double = Mod_Math.Node_DistancePlan(NN1NEW, NN2NEW)

                        If Me.OffsetStartFromEnd Then
                            NN1.X = NN1NEW.X + ((TotSL - Me.OFFset1) / TotSL) * (NN2NEW.X - NN1NEW.X)
                            NN1.Y = NN1NEW.Y + ((TotSL - Me.OFFset1) / TotSL) * (NN2NEW.Y - NN1NEW.Y)
                            ' The ±PI/2 picks one of the two normals of the host strut, and the
                            ' choice follows OffsetStartFromEnd. For example, a host running along
                            ' +X (0 rad) gives -PI/2 when measured from its end and +PI/2 when
                            ' measured from its start.
                            THETA1w = FindAnglefromX(NN1NEW, NN2NEW) - Math.PI / 2
                        Else
                            NN1.X = NN1NEW.X + ((Me.OFFset1 / TotSL)) * (NN2NEW.X - NN1NEW.X)
                            NN1.Y = NN1NEW.Y + ((Me.OFFset1 / TotSL)) * (NN2NEW.Y - NN1NEW.Y)
                            THETA1w = FindAnglefromX(NN1NEW, NN2NEW) + Math.PI / 2
                        End If
                    End If

                End If

                If Me.EndConnectionItemTag <> Me.Tag Then
                    Dim ss As Strut3DD = Strut3DD.ReturnFromTag(P3.Struts3D, Me.EndConnectionItemTag)

                    If Not IsNothing(ss) Then
                        Dim NN1NEW As New NODE(False)
                        Dim NN2NEW As New NODE(False)
                        Dim d1NEW As Double, d2NEW As Double

                        ss.SetStartAndEndNodes(NN1NEW, NN2NEW, NN, d1NEW, d2NEW, WP, WLS, False, P3, False, False)

                        Dim TotSL As Double = Mod_Math.Node_DistancePlan(NN1NEW, NN2NEW)

                        If Me.OffsetFromEnd Then
                            NN2.X = NN1NEW.X + ((TotSL - OFFset2) / TotSL) * (NN2NEW.X - NN1NEW.X)
                            NN2.Y = NN1NEW.Y + ((TotSL - OFFset2) / TotSL) * (NN2NEW.Y - NN1NEW.Y)

                            ' The end side uses the opposite sign to the start side for the same
                            ' offset reference. Measured from the end gives +PI/2 here but -PI/2
                            ' at the start.
                            THETA2w = Mod_Math.FindAnglefromX(NN1NEW, NN2NEW) + Math.PI / 2
                        Else
                            NN2.X = NN1NEW.X + ((OFFset2 / TotSL)) * (NN2NEW.X - NN1NEW.X)
                            NN2.Y = NN1NEW.Y + ((OFFset2 / TotSL)) * (NN2NEW.Y - NN1NEW.Y)

                            THETA2w = FindAnglefromX(NN1NEW, NN2NEW) - Math.PI / 2
                        End If
                    End If

                End If


            End If

        End Sub


        ''' <summary>
        ''' Determines if the strut has connecting wale 'connections' at its start or end nodes for more accurate PDA wall analysis.
        ''' </summary>
        ''' <param name="NN1">The starting node of the strut.</param>
        ''' <param name="NN2">The ending node of the strut, used to compute the horizontal angle.</param>
        ''' <param name="NN">A list of nodes representing the 3D structure, used to determine the geometric location of the strut.</param>
        ''' <param name="THETA1w">The horizontal angle in radians of the waler at the strut's start node.</param>
        ''' <param name="THETA2w">The horizontal angle in radians of the waler at the strut's end node.</param>
        ''' <param name="WP">A list of wall perimeters used for geometric computations and determining the strut's position.</param>
        ''' <param name="WLS">A list of waler segments connected to the strut.</param>
        ''' <param name="OptConsiderWaleConnectors">A boolean flag indicating whether to consider waler connectors during calculations.</param>
        ''' <param name="P3">The 3D project containing nodes, struts, and associated structural members.</param>
        ''' <param name="ConnectorFoundStart">An output boolean parameter that will be set to True if an appropriate connector is identified at the strut's start node.</param>
        ''' <param name="ConnectorFoundEnd">An output boolean parameter that will be set to True if an appropriate connector is identified at the strut's end node.</param>
        ''' <remarks>
        ''' Steel connections must be manually constructed with two waler end plates, then connected via a horizontally rotatable wale connector.  </remarks>
        Public Sub HasStartEndConnectors(ByRef NN1 As NODE, ByRef NN2 As NODE, ByRef NN As List(Of NODE), _
                                             ByRef THETA1w As Double, ByRef THETA2w As Double, _
                                             ByRef WP As List(Of MOD_WallPerimeters.WallPerimeter), ByRef WLS As List(Of WaleSegment), _
                                             ByVal OptConsiderWaleConnectors As Boolean, _
                                             ByRef P3 As Project3D_Deep, _
                                             Optional ByRef ConnectorFoundStart As Boolean = False, _
                                             Optional ByRef ConnectorFoundEnd As Boolean = False)

            ' The outputs are only ever set to True and never reset. The caller must start them at
            ' False.
            If OptConsiderWaleConnectors Then
                Dim lSteel As List(Of SteelConnectionInstance) = SteelConnectionInstance.ReturnListForStrutTag(P3.SteelConnections, Me.Tag)
                If lSteel.Count > 0 Then
                    Dim ThetaStrut1 As Double = Mod_Math.FindAnglefromX(NN1, NN2)
                    Dim TotPlanWidth As Double = PlanWidth(P3)

                    'Must find if we have START and END connections
                    Dim iStart As Integer = -1
                    Dim iEnd As Integer = -1

                    If Me.UseWaleN1 Then
                        For q = 0 To lSteel.Count - 1
                            ' The first steel connection whose WALER_TAG matches the start waler
                            ' wins, and later matches are ignored.
                            Dim ss As WaleSegment = WLS(WL1_Index)
                            Dim s As SteelConnectionInstance = lSteel(q)

                            If ss.Tag = s.WALER_TAG Then
                                iStart = q
                                Exit For
                            End If
                        Next
                    End If

                    ' Only type 0 places its end on a waler (WL2_Index), so only type 0 is
                    ' searched for an end connector.
                    If Me.GENERALTYPE = 0 Then
                        If Me.UseWaleN2 Then
                            For q = 0 To lSteel.Count - 1
                                Dim ss As WaleSegment = WLS(WL2_Index)
                                Dim s As SteelConnectionInstance = lSteel(q)

                                If ss.Tag = s.WALER_TAG Then
                                    iEnd = q
                                    Exit For
                                End If
                            Next
                        End If

                    End If

                    If iStart >= 0 Then
                        Dim s As SteelConnectionInstance = lSteel(iStart)
                        ' A matching connection with ConnectionBeamType 0 does not count as a
                        ' connector.
                        If s.ConnectionBeamType > 0 Then
                            ConnectorFoundStart = True
                        End If

                    End If

                    If iEnd >= 0 Then
                        Dim s As SteelConnectionInstance = lSteel(iEnd)
                        If s.ConnectionBeamType > 0 Then
                            ConnectorFoundEnd = True
                        End If
                    End If

                End If

            End If

        End Sub


        ''' <summary>
        ''' Sets the drawing nodes and walers angles
        ''' </summary>
        ''' <param name="NN">          </param>
        ''' <param name="WP">          </param>
        ''' <param name="WLS">         </param>
        ''' <param name="P3">          </param>
        ''' <param name="ConnectorFoundStart">     By ref (Optional)</param>
        ''' <param name="ConnectorFoundEnd">   By ref (Optional)</param>
        ''' <remarks></remarks>
        Public Sub SetDrawNodesAndWalerAngles(ByRef NN As List(Of NODE), ByRef WP As List(Of MOD_WallPerimeters.WallPerimeter), ByRef WLS As List(Of WaleSegment), _
                                              ByVal OptConsiderWaleConnectors As Boolean, _
                                              ByRef P3 As Project3D_Deep, _
                                              Optional ByRef ConnectorFoundStart As Boolean = False, _
                                              Optional ByRef ConnectorFoundEnd As Boolean = False)

            'IDENTIFY IF STRUT IS CONNECTED TO WALER STRONGBACK TO CHANGE THE RATIO_AXIAL

            Dim NN1 As NODE = Nothing
            Dim NN2 As NODE = Nothing
            Dim THETA1w As Double = 0
            Dim THETA2w As Double = 0


            ' PT and the THETAWL angles are filled only from this call. Other drawing code reading
            ' PT needs this method to have run first.
            SetStartAndEndNodes(NN1, NN2, NN, THETA1w, THETA2w, WP, WLS, True, P3, ConnectorFoundStart, ConnectorFoundEnd)

            ' A new two-item list: PT(0) is the start point and PT(1) is the end point.
            PT = New List(Of NODE)
            PT.Add(NN1)
            PT.Add(NN2)

            THETAWL1 = THETA1w
            THETAWL2 = THETA2w

        End Sub


        ''' <summary>
        ''' Determines whether the strut connects two walers with elevations within a specified range
        ''' </summary>
        ''' <param name="WLS">    A list of wale segments used to check elevations</param>
        ''' <param name="Zlowest">The reference lowest elevation value to compare against</param>
        ''' <param name="DZ">     The vertical margin of tolerance for elevation comparison</param>
        ''' <param name="STR3">   A list of 3D struts involved in the connection check</param>
        ''' <returns>Returns True if the strut connects walers whose elevations are within the tolerance range of Zlowest otherwise False</returns>
        ''' <remarks></remarks>
        Function IsWithinElevation(ByRef WLS As List(Of WaleSegment), ByRef Zlowest As Double, ByRef DZ As Double, ByRef STR3 As List(Of Strut3DD)) As Boolean 'True if strut connects 2 walers OR strut connects strut that connects to a waler
            ' A nested strut has no waler of its own. It passes the test if either strut it
            ' connects to passes, checked recursively. A missing tag is skipped.
            If Me.GENERALTYPE <> 3 Then
                ' Type 5 is tested on its stored end elevations z1 and z2 instead of on waler
                ' elevations.
                If GENERALTYPE = 5 Then
                    If VAL_IsWithinTolerance(Me.z1, Zlowest, DZ) Then
                        Return True
                    ElseIf VAL_IsWithinTolerance(Me.z2, Zlowest, DZ) Then
                        Return True
                    End If
                Else
                    ' Either end being within DZ of Zlowest is enough.
                    If Me.UseWaleN1 Then
                        If VAL_IsWithinTolerance(WLS(Me.WL1_Index).Z, Zlowest, DZ) Then Return True
                    End If

                    If Me.UseWaleN2 Then
                        If VAL_IsWithinTolerance(WLS(Me.WL2_Index).Z, Zlowest, DZ) Then Return True
                    End If
                End If

            Else
                Dim ssStart As Strut3DD = Strut3DD.ReturnFromTag(STR3, Me.StartConnectionItemTag)
                If ssStart IsNot Nothing Then
                    If ssStart.IsWithinElevation(WLS, Zlowest, DZ, STR3) Then
                        Return True
                    End If
                End If

                Dim ssEnd As Strut3DD = Strut3DD.ReturnFromTag(STR3, Me.EndConnectionItemTag)
                If ssEnd IsNot Nothing Then
                    If ssEnd.IsWithinElevation(WLS, Zlowest, DZ, STR3) Then
                        Return True
                    End If
                End If

            End If

            Return False
        End Function


        ''' <summary>
        ''' Calculates the plan width of the strut based on its section type and dimensions within a 3D project
        ''' </summary>
        ''' <param name="P3">The 3D project containing definitions for struts and dimensions</param>
        ''' <returns>Returns the plan width of the strut taking into account its section type and dimensions</returns>
        ''' <remarks></remarks>
        Public Function PlanWidth(ByRef P3 As Project3D_Deep) As Double
            Dim H As Double
            Try

                ' Non-W sections take bf as the plan width, or D when flat. returnMemberHeight
                ' takes the other dimension, so width and height together span the section. For
                ' WBEAM both methods use D.
                Select Case Me.StrutSectionType
                    Case 0
                        H = P3.Struts(Me.SP_Index).BM.bf
                        If P3.Struts(Me.SP_Index).BM.Type <> SteelSections.HeadType.WBEAM Then
                            If P3.Struts(Me.SP_Index).BM.IsFlat Then
                                H = P3.Struts(Me.SP_Index).BM.D
                            End If
                        Else
                            H = P3.Struts(Me.SP_Index).BM.D
                        End If
                        ' Hspace is added after scaling by ConvDX. For example, bf = 12 with
                        ' ConvDX = 1/12 gives 1.0, and Hspace 0.5 makes 1.5.
                        H *= P3.GeneralInfo.ConvDX

                        'CHECK  IF WIT IS DOUBLE
                        If P3.Struts(Me.SP_Index).IsDoubleMember Then
                            H += P3.Struts(Me.SP_Index).Hspace
                        End If

                    Case 1
                        H = P3.HydraulicStruts(Me.SP_Index).MainStrutSection.BM.bf
                        If P3.HydraulicStruts(Me.SP_Index).MainStrutSection.BM.Type <> SteelSections.HeadType.WBEAM Then
                            If P3.HydraulicStruts(Me.SP_Index).MainStrutSection.BM.IsFlat Then
                                H = P3.HydraulicStruts(Me.SP_Index).MainStrutSection.BM.D
                            End If
                        Else
                            H = P3.HydraulicStruts(Me.SP_Index).MainStrutSection.BM.D
                        End If
                        H *= P3.GeneralInfo.ConvDX

                        If P3.HydraulicStruts(Me.SP_Index).MainStrutSection.IsDoubleMember Then
                            H += P3.HydraulicStruts(Me.SP_Index).MainStrutSection.Hspace
                        End If
                    ' Timber sections use b with no double-member spacing.
                    Case 2
                        H = P3.TimberStrutSections(Me.SP_Index).b
                        H *= P3.GeneralInfo.ConvDX

                End Select
            Catch ex As Exception
                Return 0
            End Try

            Return H
        End Function


        ''' <summary>
        ''' Retrieves the height of a member based on its type and dimensions stored in a 3D project
        ''' </summary>
        ''' <param name="P3">The 3D project containing member definitions with dimensions</param>
        ''' <returns>Returns the height of the member as a double</returns>
        ''' <remarks></remarks>
        Function returnMemberHeight(ByRef P3 As Project3D_Deep) As Double
            Dim H As Double
            Try

                ' Height takes no Hspace term; double members only widen PlanWidth.
                Select Case Me.StrutSectionType
                    Case 0
                        H = P3.Struts(Me.SP_Index).BM.D
                        If P3.Struts(Me.SP_Index).BM.Type <> SteelSections.HeadType.WBEAM Then
                            If P3.Struts(Me.SP_Index).BM.IsFlat Then
                                H = P3.Struts(Me.SP_Index).BM.bf
                            End If
                        Else
                            H = P3.Struts(Me.SP_Index).BM.D
                        End If
                        H *= P3.GeneralInfo.ConvDX


                    Case 1
                        If P3.HydraulicStruts(Me.SP_Index).MainStrutSection.BM.Type <> SteelSections.HeadType.WBEAM Then
                            H = P3.HydraulicStruts(Me.SP_Index).MainStrutSection.BM.D
                            If P3.HydraulicStruts(Me.SP_Index).MainStrutSection.BM.IsFlat Then
                                H = P3.HydraulicStruts(Me.SP_Index).MainStrutSection.BM.bf
                            End If
                        Else
                            H = P3.HydraulicStruts(Me.SP_Index).MainStrutSection.BM.D
                        End If
                        H *= P3.GeneralInfo.ConvDX
                    ' Timber height uses D, the counterpart of b in PlanWidth.
                    Case 2
                        H = P3.TimberStrutSections(Me.SP_Index).D
                        H *= P3.GeneralInfo.ConvDX
                End Select

            Catch ex As Exception
                Return 0
            End Try

            Return H
        End Function

        ''' <summary>
        ''' Draws the start plate of the object on the specified graphic if is an outward horizonally projecting bearing plate or stiffener and returns the plan offset
        ''' </summary>
        ''' <param name="g">     The graphics object used for drawing</param>
        ''' <param name="MyG">   The graphing settings to use for drawing</param>
        ''' <param name="Xo">    The x-coordinate offset for the drawing</param>
        ''' <param name="Yo">    The y-coordinate offset for the drawing</param>
        ''' <param name="NREF">  The reference node for drawing the plate</param>
        ''' <param name="ANGWrad">  The angle in radians for rotating the plate</param>
        ''' <param name="tOffset">  Output parameter that will store the depth that the start plate is offset the start node -i.e. recess depth into the wall
        ''' Onto which offset</param>
        ''' <param name="GRP">   The graphics path used in drawing the plate</param>
        ''' <param name="BearingPlates">   The list of available bearing plates for identifying the plate by tag</param>
        ''' <param name="MyI">  The project information used within the drawing</param>
        ''' <remarks></remarks>
        Public Sub DrawStartPlate(ByRef g As System.Drawing.Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef NREF As NODE, ByRef ANGWrad As Double, ByRef tOffset As Double, ByRef GRP As System.Drawing.Drawing2D.GraphicsPath, ByRef BearingPlates As List(Of MOD_SlopeStabl.BearingPlate), ByRef MyI As MODprojectInfo.ProjectInformation)
            ' Reset first, so tOffset is 0 whenever no plate is drawn.
            tOffset = 0
            ' Tags of 2 characters or fewer are treated as no plate.
            If Me.AttachedStartPlateTag.Length > 2 Then
                Dim ss As MOD_SlopeStabl.BearingPlate = MOD_SlopeStabl.BearingPlate.ReturnPlateBasedOnTag(BearingPlates, Me.AttachedStartPlateTag)
                If Not IsNothing(ss) Then
                    ' The offset is the plate thickness t1 scaled by ConvDX.
                    tOffset += (ss.t1) * MyI.ConvDX
                    ss.DrawPlan(g, NREF, MyG, Xo, Yo, MyI, ANGWrad, Color.Yellow, GRP)
                End If

            End If

        End Sub
        ''' <summary>
        ''' Draws the end plate of the object on the specified graphic if is an outward horizonally projecting bearing plate or stiffener and returns the plan offset
        ''' </summary>
        ''' <param name="g">     The graphics object used for drawing</param>
        ''' <param name="MyG">   The graphing settings to use for drawing</param>
        ''' <param name="Xo">    The x-coordinate offset for the drawing</param>
        ''' <param name="Yo">    The y-coordinate offset for the drawing</param>
        ''' <param name="NREF">  The reference node for drawing the plate</param>
        ''' <param name="ANGWrad">  The angle in radians for rotating the plate</param>
        ''' <param name="tOffset">  Output parameter that will store the depth that the end plate is offset the start node - i.e. recess depth into the wall
        ''' Onto which offset</param>
        ''' <param name="GRP">   The graphics path used in drawing the plate</param>
        ''' <param name="BearingPlates">   The list of available bearing plates for identifying the plate by tag</param>
        ''' <param name="MyI">  The project information used within the drawing</param>
        ''' <remarks></remarks>
        Public Sub DrawEndPlate(ByRef g As System.Drawing.Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef NREF As NODE, ByRef ANGWrad As Double, ByRef tOffset As Double, ByRef GRP As System.Drawing.Drawing2D.GraphicsPath, ByRef BearingPlates As List(Of MOD_SlopeStabl.BearingPlate), ByRef MyI As MODprojectInfo.ProjectInformation)
            ' Reset first, so tOffset is 0 whenever no plate is drawn.
            tOffset = 0
            ' Tags of 2 characters or fewer are treated as no plate.
            If Me.AttachedEndPlateTag.Length > 2 Then

                Dim ss As MOD_SlopeStabl.BearingPlate = MOD_SlopeStabl.BearingPlate.ReturnPlateBasedOnTag(BearingPlates, Me.AttachedEndPlateTag)
                If Not IsNothing(ss) Then
                    tOffset += (ss.t1) * MyI.ConvDX

                    ss.DrawPlan(g, NREF, MyG, Xo, Yo, MyI, ANGWrad, Color.Yellow, GRP)
                End If

            End If

        End Sub


        ''' <summary>
        ''' Returns the distance from the start node of the strut to the projection of a point onto the strut
        ''' </summary>
        ''' <param name="PT">  The test point</param>
        ''' <param name="P3">  The 3D Project object containing relevant lists: nodes, waler segments for elevation reference purposes and general information
        ''' </param>
        ''' <param name="MyN"></param>
        ''' <param name="prj"></param>
        ''' <returns>The distance, or -1 if the projection cannot be found</returns>
        ''' <remarks></remarks>
        Function ReturnDistanceFromStartNode(ByRef PT As NODE, ByRef P3 As Project3D_Deep, ByRef MyN As Integer, ByRef prj As NODE) As Double
            ' Uses the strut's end points for row MyN. Fewer than two points, or no projection,
            ' gives -1.
            Dim LLL2 As List(Of NODE) = Me.GetStartEndNodes(MyN, P3.NODES, P3.GeneralInfo, P3.WaleSegments, False, P3, False, False)
            If LLL2 Is Nothing Then Return -1
            If LLL2.Count <= 1 Then
                Return -1
            End If


            If Mod_Math.FindProjectionPointToLine(LLL2(0), LLL2(1), PT, prj) = False Then Return -1

            Dim LsegP As Double = (Mod_Math.Node_DistancePlan(LLL2(0), LLL2(1)))
            Dim LptT As Double = (Mod_Math.Node_DistancePlan(LLL2(0), prj))

            'ADD Z TO PT1
            prj.Z = LLL2(0).Z + (LLL2(1).Z - LLL2(0).Z) * LptT / LsegP
            ' The distance is along the sloping strut, not in plan. Plan 4 with a 0.8 drop gives
            ' about 4.079. prj returns the projected point.
            Return (Node_Distance(LLL2(0), prj))
        End Function
        Function ReturnNodeFromStartOffset(ByRef Loff1 As Double, ByRef P3 As Project3D_Deep) As NODE
            Dim n As Integer = 0
            ' Uses the first active row. If no row is active, n stays 0.
            For nn = 0 To Me.IsActive.GetUpperBound(0)
                If Me.IsActive(nn) = True Then
                    n = nn
                    Exit For
                End If
            Next
            Dim LLL2 As List(Of NODE) = Me.GetStartEndNodes(n, P3.NODES, P3.GeneralInfo, P3.WaleSegments, False, P3, False, False)
            If LLL2 Is Nothing Then Return Nothing
            If LLL2.Count <= 1 Then
                Return Nothing
            End If


            Dim NODE_OFFSET As New NODE(False)


            Dim LsegP As Double = (Mod_Math.Node_Distance(LLL2(0), LLL2(1)))
            ' Loff1 is measured from the start point LLL2(0).
            If (Mod_Math.Find_NodeBetweenNodes(LLL2(0), LLL2(1), Loff1, NODE_OFFSET, True)) = False Then Return Nothing

            Return NODE_OFFSET
        End Function
        Function ReturnDistanceFromStartLength(ByRef L As Double, ByVal IsFromEND As Boolean, ByRef P3 As Project3D_Deep) As Double
            ' Converts a distance from the end into one from the start. For example, length 12 and
            ' L = 3 from the end give 9.
            If IsFromEND = False Then
                Return L
            Else
                Return (Me.Return_Length(P3) - L)
            End If
        End Function


        ''' <summary>
        ''' Set strut angles as degrees
        ''' </summary>
        ''' <param name="THETA1">    </param>
        ''' <param name="THETA2">    </param>
        ''' <param name="NN1">       </param>
        ''' <param name="NN2">       </param>
        ''' <param name="THETA1w">   </param>
        ''' <param name="THETA2w">   </param>
        ''' <param name="NN">        </param>
        ''' <param name="WP">        </param>
        ''' <param name="WLS">       </param>
        ''' <param name="P3">        </param>
        ''' <param name="thetaStrut1">   (By Ref)</param>
        ''' <remarks></remarks>
        Public Sub SetStrutAnglesThetaOneTwoDegrees(ByRef THETA1 As Double, ByRef THETA2 As Double, ByRef NN1 As NODE, ByRef NN2 As NODE, ByRef THETA1w As Double, ByRef THETA2w As Double, ByRef NN As List(Of NODE), ByRef WP As List(Of MOD_WallPerimeters.WallPerimeter), ByRef WLS As List(Of WaleSegment), ByRef P3 As Project3D_Deep, ByRef thetaStrut1 As Double)

            ' For types other than 3 with no start waler, THETA1 is left as passed in.
            If Me.GENERALTYPE <> 3 Then
                If Me.UseWaleN1 Then
                    'CONVERT FROM WL1X TO STRUT SURFACE ANGLE AT NN1
                    'AT THE POSITIVE I END - J END ANGLE IS THE SAME AS THE WALER HORIZONTAL ANGLE

                    THETA1 = Mod_Math.FindAnglefromX(NN1, NN2) * 180 / Math.PI
                    THETA1 = THETA1w * 180 / Math.PI + 180 - THETA1

                End If

            Else
                ' A nested strut always has a start host, so THETA1 uses THETA1w from the
                ' connection branch.
                THETA1 = Mod_Math.FindAnglefromX(NN1, NN2) * 180 / Math.PI
                THETA1 = THETA1w * 180 / Math.PI + 180 - THETA1

            End If


            Select Case Me.GENERALTYPE
                Case 0  'FROM N(LEFT) TO N(RIGHT)
                    If Me.UseWaleN2 Then
                        thetaStrut1 = Mod_Math.FindAnglefromX(NN2, NN1)
                        THETA2 = thetaStrut1 * 180 / Math.PI

                        'CONVERT FROM THETAWL2 TO STRUT SURFACE ANGLE AT NN2
                        'AT THE NEGATIVE J END - ANGLE IS THE OPPOSITE
                        THETA2 = THETA2w * 180 / Math.PI + 180 - THETA2

                    End If

                ' Type 1 leaves THETA2 and thetaStrut1 as passed in.
                Case 1 ' From Node N1 with Angle and LENGTH

                Case 2 ' From Point at Strut on the YZ plane
                    thetaStrut1 = Mod_Math.FindAnglefromX(NN2, NN1)
                    THETA2 = thetaStrut1 * 180 / Math.PI

                    'CONVERT FROM THETAWL2 TO STRUT SURFACE ANGLE AT NN2
                    'AT THE NEGATIVE J END - ANGLE IS THE OPPOSITE
                    THETA2 = THETA2w * 180 / Math.PI + 180 - THETA2

                Case 3

                    thetaStrut1 = Mod_Math.FindAnglefromX(NN2, NN1)
                    THETA2 = thetaStrut1 * 180 / Math.PI

                    'CONVERT FROM THETAWL2 TO STRUT SURFACE ANGLE AT NN2
                    'AT THE NEGATIVE J END - ANGLE IS THE OPPOSITE
                    THETA2 = THETA2w * 180 / Math.PI + 180 - THETA2


                ' Type 4 zeroes both end angles but still sets thetaStrut1, again from NN2 to NN1.
                Case 4
                    'animation
                    THETA2 = 0
                    THETA1 = 0
                    thetaStrut1 = Mod_Math.FindAnglefromX(NN2, NN1)

            End Select


        End Sub

    End Class

End Module

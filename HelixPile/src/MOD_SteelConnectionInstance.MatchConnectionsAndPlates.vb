' Sizes, matches and positions steel connections between struts, wale segments and bearing plates
' in the project model. The plate routines work out a plate length and width from the strut
' section and add a clearance. They then look for an existing plate within a tolerance band in the
' shared plate list, and otherwise append a new one, so later calls can reuse plates made earlier.
' The match routines copy a prototype connection onto other connections whose member has the same
' section index, then rebuild weld paths and stiffeners. Position regeneration reads the plate
' tags that the plate routines store on the strut, so plates must be attached first for plate
' thickness to affect the reference point.
Partial Module MOD_SteelConnectionInstance
#Region "CLASSES"


    Partial Public Class SteelConnectionGenerator


        ''' <summary>
        ''' Returns the plan point where a wale-to-wale connection meets the second waler. A start
        ''' point on W is stepped half of S3's plan width along W, then W's full plan width along
        ''' S3's direction, with both widths scaled by 1/|cos| of the horizontal angle. Example:
        ''' AngHOR 60 gives factor 2, so Wsu 300 moves 300 along W and Wwl 400 moves 800 along S3.
        ''' </summary>
        Shared Function ReturnReferenceNodeWaleToWale(ByRef v As SteelConnectionInstance _
                                                      , ByRef S3 As WaleSegment _
                                                      , ByRef W As WaleSegment _
                                                      , ByRef MyI As ProjectInformation _
                                                      , ByRef NN As List(Of NODE) _
                                                      , ByRef NV As List(Of NODE_VAR) _
                                                      , ByRef WP As List(Of WallPerimeter) _
                                                      , ByRef WLS As List(Of WaleSection) _
                                                      , ByRef P3 As Project3D_Deep) As NODE

            Dim ALL As New List(Of NODE)
            W.GetStartEndNodes(NN, NV, WP, P3.WaleSegments, True)
            Dim PP = W.GetStartEndNodes(NN, NV, WP, P3.WaleSegments, True)
            Dim N = S3.GetStartEndNodes(NN, NV, WP, P3.WaleSegments, True)
            Dim angWalers, angB2 As Double
            ' Axis angles from each member's start node to its end node; angWalers orients the
            ' step along W and angB2 the step along S3.
            angWalers = FindAnglefromX(PP(0), PP(1))
            angB2 = FindAnglefromX(N(0), N(1))

            Dim angBetaUsed As Double
            ' AngHOR is held in degrees and converted to radians for Math.Cos.
            angBetaUsed = (v.AngHOR * Math.PI / 180)

            'find junction point on PP(0) side
            Dim CASEORIGINAL As Boolean = False
            ' Ends are compared by X and Y rounded to three decimals, so float noise still counts
            ' as a shared node, and Z is ignored. The flag becomes true when W's start node meets
            ' either end of S3.
            If Math.Round(PP(0).X, 3) = Math.Round(N(0).X, 3) And Math.Round(PP(0).Y, 3) = Math.Round(N(0).Y, 3) Then
                CASEORIGINAL = True
            End If
            If Math.Round(PP(0).X, 3) = Math.Round(N(1).X, 3) And Math.Round(PP(0).Y, 3) = Math.Round(N(1).Y, 3) Then
                CASEORIGINAL = True
            End If

            'if caseoriginal then both first nodes represent a common begining, else if caseoriginal false then the to be connected components get drawn from the same side which is PP(0) as well.

            Dim Wwl As Double
            Dim Wsu As Double
            Wwl = W.Return_MyPlanWidth(WLS, P3.HydraulicWalers, W.WL_Index, P3, True)
            Wsu = S3.Return_MyPlanWidth(WLS, P3.HydraulicWalers, S3.WL_Index, P3, True)
            Dim B1 As Double
            ' S3's section depth, converted by ConvDX and widened by the angle; it is used only
            ' when the members do not share W's start node.
            B1 = WLS(S3.WL_Index).BM.D * MyI.ConvDX / Math.Abs(Math.Cos(angBetaUsed))
            Dim N0 As NODE
            Dim N1 As NODE
            N0 = New NODE(False)
            N1 = New NODE(False)
            Dim BR As Double
            'this was added in new updates 'assume symmetric
            BR = Wsu * 0.5 / Math.Abs(Math.Cos(angBetaUsed))

            If CASEORIGINAL Then

                ' Shared start: the junction begins at a copy of W's start node.
                N0 = PP(0).Clone(True)
                ' N1 is a separate node with copied coordinates, so the shifts below leave N0 as
                ' it is.
                N1.X = N0.X
                N1.Y = N0.Y
                N1.Z = N0.Z
                N1.X += BR * Math.Cos(angWalers)
                N1.Y += BR * Math.Sin(angWalers)

            Else

                ' No shared start: the start point is W's end node offset by -B1 along W's angle
                ' through OffSetNodeObj.
                N0 = OffSetNodeObj(PP(1), -B1, angWalers, 0)
                N1.X = N0.X
                N1.Y = N0.Y
                N1.Z = N0.Z
                N1.X += BR * Math.Cos(angWalers)
                N1.Y += BR * Math.Sin(angWalers)

            End If

            ' Applied in both cases: a step across W's plan width along S3's direction.
            N1.X += Wwl / Math.Abs(Math.Cos(angBetaUsed)) * Math.Cos(angB2)
            N1.Y += Wwl / Math.Abs(Math.Cos(angBetaUsed)) * Math.Sin(angB2)

            Return N1
        End Function

        ''' <summary>
        ''' Runs the single-plate routine on each connection with Project3D.GeneralInfo and
        ''' P3.BearingPlates; connections that the routine filters out are left unchanged.
        ''' </summary>
        Shared Sub AttachPlatesToAllStrutConnections(ByRef cl As List(Of SteelConnectionInstance) _
                                                     , ByRef P3 As Project3D_Deep)
            For Each s In cl
                SteelConnectionGenerator.AttachPlateToStrutConnection(s _
                                                                      , Project3D.GeneralInfo _
                                                                      , P3.BearingPlates _
                                                                      , P3)
            Next
        End Sub
        ''' <summary>
        ''' Only acts on strut-tagged connections (STRUT_TAG_TYPE 0) whose strut exists, has
        ''' GENERALTYPE 0 and has no connector beam (ConnectionBeamType 0 or below); any other
        ''' connection returns with nothing changed. A positive tPreffer sets the thickness of a
        ''' newly created plate only, while a matched plate keeps its own.
        ''' </summary>
        Shared Sub AttachPlateToStrutConnection(ByRef v As SteelConnectionInstance _
                                                , ByRef MyI As ProjectInformation _
                                                , ByRef PL As List(Of BearingPlate) _
                                                , ByRef P3 As Project3D_Deep _
                                                , Optional ByVal tPreffer As Double = 0)

            If v.STRUT_TAG_TYPE <> 0 Then Exit Sub
            Dim S = Strut3DD.ReturnFromTag(P3.Struts3D, v.STRUT_TAG)
            If S Is Nothing Then Exit Sub

            If S.GENERALTYPE <> 0 Then Exit Sub
            If v.ConnectionBeamType > 0 Then Exit Sub

            ' Section properties come from P3.Struts through the strut's SP_Index.
            Dim S2 = P3.Struts(S.SP_Index)

            Dim B = S2.BM
            Dim plateLength_Start As Double
            Dim plateWidth_Start As Double
            Dim plateLength_End As Double
            Dim plateWidth_End As Double
            ' Clearance is 4 when UnitSystem is 1 or below, else 0.05 times ConvLD. scaleFac stays
            ' proportional to it (1 for the default), and maxM and maxM2 are matcher tolerances
            ' scaled from the same clearance.
            Dim Bclearance As Double = 4
            Dim scaleFac As Double = 1
            If MyI.UnitSystem > 1 Then Bclearance = 0.05 * MyI.ConvLD
            scaleFac = Bclearance / 4
            Dim maxM As Double = 0.5 * Bclearance
            Dim maxM2 As Double = 1.25 * Bclearance

            ' Plate footprint of the section on an inclined seat: length is divided by |cos| of
            ' the vertical angle and width by |cos| of the horizontal angle, and a flat BOX swaps
            ' bf and D. Other section types leave both at zero, so the plate is sized from
            ' clearance alone. Example: CHS D 10.75 at AngHOR 30 gives width 12.41.
            Select Case B.Type
                Case 1  '"CHS"
                    plateLength_Start = B.D / Math.Abs(Math.Cos(RAD(v.AngVER)))
                    plateWidth_Start = B.D / Math.Abs(Math.Cos(RAD(v.AngHOR)))
                Case 2  '"BOX"
                    If B.IsFlat Then
                        plateLength_Start = B.bf / Math.Abs(Math.Cos(RAD(v.AngVER)))
                        plateWidth_Start = B.D / Math.Abs(Math.Cos(RAD(v.AngHOR)))
                    Else
                        plateLength_Start = B.D / Math.Abs(Math.Cos(RAD(v.AngVER)))
                        plateWidth_Start = B.bf / Math.Abs(Math.Cos(RAD(v.AngHOR)))
                    End If
            End Select

            ' Clearance is added, each start size is rounded through RoundNumberUpToInterval in
            ' steps of scaleFac, and each end size is set one clearance higher, giving the search
            ' band. Example: width 12.41 becomes 16.41 before rounding.
            plateLength_Start += Bclearance
            plateWidth_Start += Bclearance
            plateLength_Start = RoundNumberUpToInterval(plateLength_Start, scaleFac)
            plateLength_End = plateLength_Start + Bclearance
            plateWidth_Start = RoundNumberUpToInterval(plateWidth_Start, scaleFac)
            plateWidth_End = plateWidth_Start + Bclearance

            ' The matcher returns indices into PL; the first match is used and only its ShapeType
            ' is forced to 1. Because PL is shared, that change reaches every strut already tagged
            ' with this plate.
            Dim L = BearingPlate.ReturnListOfMatchingPlates(PL, plateLength_Start, plateLength_End, plateWidth_Start, plateWidth_End, maxM, maxM2)
            Dim PLREF As BearingPlate
            If L.Count > 0 Then
                PLREF = PL(L(0))    'select first in List..
                PLREF.ShapeType = 1
            Else
                ' No match: a new plate is built at the rounded start sizes, named from length,
                ' width and thickness, and appended to PL so later connections can match it
                ' instead of creating another.
                PLREF = New BearingPlate(True)
                PLREF.B = plateLength_Start
                PLREF.Btop = plateWidth_Start
                If tPreffer > 0 Then
                    PLREF.t1 = tPreffer
                Else
                    PLREF.t1 = RoundNumberUpToInterval(B.tP, scaleFac)
                End If
                PLREF.ShapeType = 1
                PLREF.Name = "PL" & plateLength_Start & "x" & plateWidth_Start & "x" & PLREF.t1
                PL.Add(PLREF)
            End If
            ' The tag goes to the strut end this connection sits on; RegeneratePosition later
            ' reads these tags to offset the reference point by plate thickness.
            If v.IsAtStartOfStrut(S, P3.WaleSegments) Then
                S.AttachedStartPlateTag = PLREF.TAG
            Else
                S.AttachedEndPlateTag = PLREF.TAG
            End If

            ' Weld drawing paths are rebuilt after the plate tag changes.
            SetWeldDrawingPathsPlan(v, P3)

        End Sub

        ''' <summary>
        ''' Sizes or matches a cover plate and stores its tag on the connection rather than on the
        ''' strut. Unlike the bearing-plate routine, it skips the GENERALTYPE and ConnectionBeamType
        ''' checks and does not widen sizes by connection angles. Clearance, tolerance band,
        ''' matching and creation follow the same steps.
        ''' </summary>
        Shared Sub GenerateOrMatchStubCoverPlate(ByRef v As SteelConnectionInstance _
                                                , ByRef MyI As ProjectInformation _
                                                , ByRef PL As List(Of BearingPlate) _
                                                , ByRef P3 As Project3D_Deep _
                                                , Optional ByVal tPreffer As Double = 0)

            If v.STRUT_TAG_TYPE <> 0 Then Exit Sub
            Dim S = Strut3DD.ReturnFromTag(P3.Struts3D, v.STRUT_TAG)
            If S Is Nothing Then Exit Sub

            Dim S2 = P3.Struts(S.SP_Index)

            Dim B = S2.BM
            Dim plateLength_Start As Double
            Dim plateWidth_Start As Double
            Dim plateLength_End As Double
            Dim plateWidth_End As Double
            Dim Bclearance As Double = 4
            Dim scaleFac As Double = 1
            If MyI.UnitSystem > 1 Then Bclearance = 0.05 * MyI.ConvLD
            scaleFac = Bclearance / 4
            Dim maxM As Double = 0.5 * Bclearance
            Dim maxM2 As Double = 1.25 * Bclearance

            Select Case B.Type
                Case 1  '"CHS"
                    plateLength_Start = B.D
                    plateWidth_Start = B.D
                Case 2  '"BOX"
                    If B.IsFlat Then
                        plateLength_Start = B.bf
                        plateWidth_Start = B.D
                    Else
                        plateLength_Start = B.D
                        plateWidth_Start = B.bf
                    End If
            End Select


            ' The plate grows to cover the connector beam: type 1 compares against the beam's tw
            ' and D, and every other type, zero included, against bf and D. The larger value wins,
            ' so strut D 10 against beam bf 12 gives length 12.
            Select Case v.ConnectionBeamType
                Case 1  '"CHS"
                    plateLength_Start = Math.Max(plateLength_Start, v.ConnectorBeam.tw)
                    plateWidth_Start = Math.Max(plateWidth_Start, v.ConnectorBeam.D)
                Case Else  '"BOX"
                    plateLength_Start = Math.Max(plateLength_Start, v.ConnectorBeam.bf)
                    plateWidth_Start = Math.Max(plateWidth_Start, v.ConnectorBeam.D)
            End Select


            plateLength_Start += Bclearance
            plateWidth_Start += Bclearance
            plateLength_Start = RoundNumberUpToInterval(plateLength_Start, scaleFac)
            plateLength_End = plateLength_Start + Bclearance
            plateWidth_Start = RoundNumberUpToInterval(plateWidth_Start, scaleFac)
            plateWidth_End = plateWidth_Start + Bclearance

            Dim L = BearingPlate.ReturnListOfMatchingPlates(PL, plateLength_Start, plateLength_End, plateWidth_Start, plateWidth_End, maxM, maxM2)
            Dim PLREF As BearingPlate
            If L.Count > 0 Then
                PLREF = PL(L(0))    'select first in List..
                PLREF.ShapeType = 1
            Else
                PLREF = New BearingPlate(True)
                PLREF.B = plateLength_Start
                PLREF.Btop = plateWidth_Start
                If tPreffer > 0 Then
                    PLREF.t1 = tPreffer
                Else
                    PLREF.t1 = RoundNumberUpToInterval(B.tP, scaleFac)
                End If
                PLREF.ShapeType = 1
                PLREF.Name = "PL" & plateLength_Start & "x" & plateWidth_Start & "x" & PLREF.t1
                PL.Add(PLREF)
            End If
            ' The tag is kept on the connection, not on the strut.
            v.CoverPlateTag = PLREF.TAG

        End Sub


        ''' <summary>
        ''' Applies the exact deep copy of properties from PROTOTYPE to the list of strut connections which are connected to same typology.
        ''' <para> the list does not include the PROTOTYPE </para>
        ''' </summary>
        Shared Sub MatchStrutConnections(ByRef PROTOTYPE As SteelConnectionInstance _
                                         , ByRef vl As List(Of SteelConnectionInstance) _
                                         , ByRef MyI As ProjectInformation _
                                         , ByRef PL As List(Of BearingPlate) _
                                         , ByRef P3 As Project3D_Deep)


            ' Only prototypes with StrutSectionType 0 are propagated; MT is the section index that
            ' each candidate must share.
            Dim S As Strut3DD = Strut3DD.ReturnFromTag(P3.Struts3D, PROTOTYPE.STRUT_TAG)
            If S Is Nothing Then Exit Sub
            If S.StrutSectionType <> 0 Then Exit Sub
            Dim MT = S.SP_Index

            For Each c In vl


                ' A candidate is skipped if it has the prototype's name, is not a strut
                ' connection, has no strut, a non-zero section type or a different section index.
                ' The prototype can therefore sit in vl harmlessly.
                If c.NAME = PROTOTYPE.NAME Then Continue For
                If c.STRUT_TAG_TYPE <> 0 Then Continue For

                Dim S2 As Strut3DD = Strut3DD.ReturnFromTag(P3.Struts3D, c.STRUT_TAG)
                If S2 Is Nothing Then Continue For
                If S2.StrutSectionType <> 0 Then Continue For
                If S2.SP_Index <> MT Then Continue For

                ' Prototype properties are copied onto c, then weld paths are rebuilt from c's own
                ' geometry.
                PROTOTYPE.CopyProperties(c)
                SetWeldDrawingPathsPlan(c, P3)


                ' Stiffeners are regenerated rather than copied, using the thickness and weld of
                ' the prototype's first stiffener and each candidate's own waler geometry.
                If PROTOTYPE.Stiffeners.Count > 0 Then
                    Dim S1 = WaleSegment.ReturnFromTag(P3.WaleSegments, c.WALER_TAG)
                    Dim ShouldCustomCheck As Boolean = True
                    Dim LL As New List(Of String)
                    ' The custom check is turned off when the strut uses its second waler
                    ' (UseWaleN2) and this connection sits on that second waler.
                    If S2.GENERALTYPE = 0 Then
                        If S2.UseWaleN2 Then
                            If c.WALER_TAG = P3.WaleSegments(S2.WL2_Index).Tag Then
                                ShouldCustomCheck = False
                            End If
                        End If
                    End If


                    ' The last size argument is half of flange width minus web thickness of the
                    ' waler section, the flange outstand beside the web. Example: bf 300 and tw 10
                    ' give 145.
                    SetStiffeners(c, S1, S2, P3.WallPerimeters, P3.NODES, P3.NODES_VAR, ShouldCustomCheck, P3.WaleSegments, MyI, PROTOTYPE.Stiffeners(0).T, PROTOTYPE.Stiffeners(0).Weld _
                                  , 0.5 * (P3.WaleSections(S1.WP_Index).BM.bf - P3.WaleSections(S1.WP_Index).BM.tw), P3)
                End If



            Next
        End Sub
        ''' <summary>
        ''' Waler-to-waler version of strut matching: the prototype's STRUT_TAG is looked up among
        ''' wale segments. Candidates need STRUT_TAG_TYPE 1, WalerSectionType 0 and the prototype's
        ''' WL_Index.
        ''' </summary>
        Shared Sub MatchWalerConnections(ByRef PROTOTYPE As SteelConnectionInstance _
                                         , ByRef vl As List(Of SteelConnectionInstance) _
                                         , ByRef MyI As ProjectInformation _
                                         , ByRef PL As List(Of BearingPlate) _
                                         , ByRef P3 As Project3D_Deep)


            Dim S As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, PROTOTYPE.STRUT_TAG)
            If S Is Nothing Then Exit Sub
            If S.WalerSectionType <> 0 Then Exit Sub
            Dim MT = S.WL_Index

            For Each c In vl


                If c.NAME = PROTOTYPE.NAME Then Continue For
                If c.STRUT_TAG_TYPE <> 1 Then Continue For

                Dim S2 As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, c.STRUT_TAG)
                If S2 Is Nothing Then Continue For
                If S2.WalerSectionType <> 0 Then Continue For
                If S2.WL_Index <> MT Then Continue For

                PROTOTYPE.CopyProperties(c)
                SetWeldDrawingPathsPlan(c, P3)


                If PROTOTYPE.Stiffeners.Count > 0 Then
                    Dim S1 = WaleSegment.ReturnFromTag(P3.WaleSegments, c.WALER_TAG)
                    Dim LL As New List(Of String)


                    ' Stiffeners between c's waler and the connected segment S2 are rebuilt with
                    ' the prototype's first stiffener thickness and weld.
                    SetStiffenersWalerToWaler(S1, S2, c, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSections, P3.GeneralInfo, PROTOTYPE.Stiffeners(0).T, PROTOTYPE.Stiffeners(0).Weld, P3)

                End If



            Next
        End Sub


        ''' <summary>
        ''' Repositions every strut connection on the given waler. angDif stays 0, so plate offsets
        ''' in RegeneratePosition use plain thickness because |cos 0| is 1.
        ''' </summary>
        Shared Sub RegenerateForMatchingWaleSegment(ByRef walerTag As String _
                                                    , ByRef P3 As Project3D_Deep)

            Dim angDif As Double = 0

            For Each c In P3.SteelConnections

                If c.WALER_TAG <> walerTag Then Continue For
                If c.STRUT_TAG_TYPE <> 0 Then Continue For
                Dim s3 = Strut3DD.ReturnFromTag(P3.Struts3D, c.STRUT_TAG)
                If s3 Is Nothing Then Continue For

                RegeneratePosition(c, P3, s3, angDif)

            Next

        End Sub
        ''' <summary>
        ''' Recomputes a strut connection's reference points from current waler and strut geometry
        ''' and its attached plate, then rebuilds weld paths and connection data. Any exception,
        ''' such as a waler tag with no segment, is swallowed, leaving the connection wholly or
        ''' partly unchanged with no error reported.
        ''' </summary>
        Shared Sub RegeneratePosition(ByRef c As SteelConnectionInstance, ByRef P3 As Project3D_Deep, ByRef s3 As Strut3DD, ByRef angDIF As Double)
            Try
                Dim S1 As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, c.WALER_TAG)

                Dim PP As New List(Of NODE)
                PP = S1.GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, True)  'edited to return reinforcing waleN2 but only at one side (now front waler is switched to rear and vice versa)

                Dim Nleft As New List(Of NODE)
                Dim CASEORIGINAL As Boolean = True

                Nleft = s3.GetStartEndNodes(0, P3.NODES, Project3D.GeneralInfo, P3.WaleSegments, False, P3, False, False)
                Dim NRef As NODE = New NODE(False)

                ' The strut's start end is the default; a strut using its second waler, connected
                ' on that waler, uses its end end instead.
                If s3.GENERALTYPE = 0 Then
                    If s3.UseWaleN2 Then
                        If c.WALER_TAG = P3.WaleSegments(s3.WL2_Index).Tag Then
                            CASEORIGINAL = False
                        End If
                    End If
                End If

                If CASEORIGINAL Then
                    NRef = Nleft(0)  'this point matches with PP(0)
                Else
                    NRef = Nleft(1)  'this point matches with PP(1)
                End If

                Dim angWalers, angB2 As Double
                angWalers = FindAnglefromX(PP(0), PP(1))
                angB2 = FindAnglefromX(Nleft(0), Nleft(1))

                Dim N1 As NODE

                ' N1 keeps the unshifted strut end, while NRef may be moved below by plate
                ' thickness; both are passed on.
                N1 = NRef.Clone(False)

                ' Plate tags of two characters or fewer count as no plate. When the plate is
                ' found, NRef becomes the strut end offset by -B2 along the strut angle, with B2 =
                ' t1 × ConvDX / |cos angDIF|. Example: t1 20, ConvDX 1 and angDIF 0 give 20.
                If CASEORIGINAL Then
                    'Nb1 should be 0 
                    If s3.AttachedStartPlateTag.Length > 2 Then
                        Dim pl = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, s3.AttachedStartPlateTag)
                        Dim B2 As Double = 0
                        If pl IsNot Nothing Then
                            B2 += pl.t1 * Project3D.GeneralInfo.ConvDX / Math.Abs(Math.Cos(angDIF))
                            NRef = OffSetNodeObj(Nleft(0), -B2, angB2, 0)
                        End If
                    End If
                Else

                    ' Same offset for the strut's end end, using the end plate tag.
                    If s3.AttachedEndPlateTag.Length > 2 Then
                        Dim pl = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, s3.AttachedEndPlateTag)
                        Dim B2 As Double = 0
                        If pl IsNot Nothing Then
                            B2 += pl.t1 * Project3D.GeneralInfo.ConvDX / Math.Abs(Math.Cos(angDIF))
                            NRef = OffSetNodeObj(Nleft(1), -B2, angB2, 0)
                        End If
                    End If

                End If

                ' Weld paths receive both the plate-shifted NRef and the unshifted N1, and the
                ' connection is then rebuilt from the waler and strut.
                SetWeldDrawingPathsPlan(c, s3, angDIF, CASEORIGINAL, Project3D.GeneralInfo _
                                        , angWalers, NRef, S1, N1, P3)
                SetFromWalerAndStrut(c, S1, s3, P3.WallPerimeters, P3.NODES, P3.NODES_VAR, CASEORIGINAL, False, P3.WaleSegments, Project3D.GeneralInfo, False, P3)

            Catch ex As Exception

            End Try

        End Sub

    End Class


    Partial Public Class SteelConnectionDraw

    End Class




#End Region

End Module

' Builds and updates the steel connection where a strut meets a waler. The work covers the plan
' angle between the two members, the stiffener plate pairs inside the waler beam, and the weld
' lengths. SetFromWalerAndStrut does the full pass in this order: it derives the angle and stores
' it in v.AngHOR, picks the connecting beam and computes stiffener positions along the waler,
' rounds the stiffener thickness up, refreshes the welds and their plan paths, then reconciles
' v.Stiffeners. SetStiffeners repeats only the stiffener placement, using caller-supplied sizes
' and the stored v.AngHOR, so it relies on that angle having been set already. v.Stiffeners is
' kept as top/bottom pairs at indices 2k and 2k+1; pairs are reused in place when present,
' appended when missing and trimmed when surplus. The two AdjustWeldLength overloads set Weld.L
' from the section shape and the weld's SideIndex, one for strut-side and one for waler-side
' welds.
Partial Module MOD_SteelConnectionInstance


    Partial Public Class SteelConnectionGenerator
        ''' <summary>
        ''' Recomputes connection v for the strut end selected by IsStart. When OptRegenWelds is
        ''' False the existing welds keep their sizes and only their lengths are recalculated.
        ''' Stiffeners that are reused keep their thickness, weld and plate sizes; only their
        ''' coordinates move.
        ''' </summary>
        Shared Sub SetFromWalerAndStrut(ByRef v As MOD_SteelConnectionInstance.SteelConnectionInstance, ByRef W As MOD_Wales3D.WaleSegment,
                                        ByRef S3 As MOD_Struts3D.Strut3DD,
                                        ByRef WP As List(Of WallPerimeter),
                                        ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef IsStart As Boolean,
                                        OptResetWelds As Boolean, ByRef WLS As List(Of MOD_Wales3D.WaleSegment),
                                        ByRef MyI As ProjectInformation,
                                        OptRegenWelds As Boolean,
                                        ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim NODES_NEAR_STRUT As List(Of MOD_NodeClass.NODE) = New List(Of MOD_NodeClass.NODE)
            ' The returned waler end nodes replace the empty list. Entries 0 and 1 define the
            ' reference line used for thetaP and for every stiffener projection below.
            NODES_NEAR_STRUT = W.GetStartEndNodes(NN, NV, WP, WLS, True)
            ' The default name is written only when the name is blank, so a name already set is
            ' kept.
            If v.NAME = "" Then v.NAME = "WALE: " & W.Name & "-" & "STRUT: " & S3.Name
            ' xx is the strut's distance along the waler from the start wale node. Stiffener
            ' positions are measured as offsets either side of it.
            Dim xx As Double = S3.DistanceFromStartWaleNode(W, IsStart, NN, NV, WP, WLS, True)
            Dim STRUT_NODES_AND_ANGLES As List(Of MOD_NodeClass.NODE) = New List(Of MOD_NodeClass.NODE)
            ' Entry 0 is the strut start node and entry 1 the end node; IsStart picks between them
            ' below.
            STRUT_NODES_AND_ANGLES = S3.GetStartEndNodes(0, NN, MOD_3D_Project.Project3D.GeneralInfo, WLS, False, P3, False, False)
            Dim te As MOD_Struts3D.Strut3DD
            ' For GENERALTYPE 3 struts, the strut found by StartConnectionItemTag supplies the
            ' reference line instead of the waler. If the tag finds nothing, the waler nodes
            ' remain in use.
            If S3.GENERALTYPE = 3 Then
                te = MOD_Struts3D.Strut3DD.ReturnFromTag(P3.Struts3D, S3.StartConnectionItemTag)
                If te IsNot Nothing Then
                    NODES_NEAR_STRUT = te.GetStartEndNodes(0, NN, MyI, WLS, False, P3, False, False)
                End If
            End If
            'COMPUTING WALER STRUT INTERSECTION COORDINATES AND ELEVATION


            Dim thetaP As Double = FindAnglefromX(NODES_NEAR_STRUT(0), NODES_NEAR_STRUT(1))
            ' theta_Waler is the normal to the reference line, 90 degrees on from its direction.
            Dim theta_Waler As Double = thetaP + Math.PI / 2
            Dim theta_Strut As Double 'CALCULATES THE ANGLE TO THE HORIZONTAL
            If IsStart Then
                ' At the start end the direction runs end-to-start, and at the far end
                ' start-to-end. Either way the direction points into the connection being built.
                theta_Strut = FindAnglefromX(STRUT_NODES_AND_ANGLES(1), STRUT_NODES_AND_ANGLES(0))
            Else
                theta_Strut = FindAnglefromX(STRUT_NODES_AND_ANGLES(0), STRUT_NODES_AND_ANGLES(1))
            End If
            ' angDIF is zero when the strut runs along the waler normal, i.e. square to the waler.
            ' Later widths are divided by |cos(angDIF)| to stretch them along the waler.
            Dim angDIF As Double = -(theta_Waler - theta_Strut)
            v.AngHOR = angDIF * 180 / Math.PI
            ' Folds the degree value: -200 becomes 160 and 200 becomes 20. Code that uses the
            ' cosine is unaffected because |cos(x-180°)| = |cos x|.
            If v.AngHOR < -180 Then
                v.AngHOR = 360 + v.AngHOR
            ElseIf v.AngHOR > 180 Then
                v.AngHOR = v.AngHOR - 180
            End If

            ' The return value is discarded. The call must run before W.Z is read two lines down.
            W.Return_MyPlanWidth(P3.WaleSections, P3.HydraulicWalers, W.WL_Index, P3, True) 'JUST TO UPDATE THE WALER TOP DEPTH
            Dim BM As MOD_SteelBeams.SteelBeam = W.Return_SteelBeam(P3.WaleSections, P3.HydraulicWalers, W.WL_Index) 'ALWAYS RETURNS TOP BEAM
            Dim WALER_TOP As Double = W.Z
            ' D1 is the clear depth between the waler flanges and becomes each stiffener's Width.
            ' For example, D=400 and tf=20 give 360.
            Dim D1 As Double = BM.D - 2 * BM.tf
            ' W1 is the flange outstand on one side of the web. For example, bf=300 and tw=12 give
            ' 144. It is used as the stiffener Height and to place the top level.
            Dim W1 As Double = 0.5 * (BM.bf - BM.tw)
            ' Starts at the waler flange thickness and is raised below by the connecting beam's
            ' plate, flange or web where that is thicker.
            Dim tStiff As Double = BM.tf
            Dim StiffTopZLevel As Double = WALER_TOP + W1 * MyI.ConvDX
            Dim StiffBotZLevel As Double = WALER_TOP - BM.tw / 2 * MyI.ConvDX
            Dim StiffWeld As Double = v.StiffenerWeld
            Dim STIFF_NODES As List(Of Double) = New List(Of Double)
            ' dw is the strut plan width, scaled by ConvLD. It is only used to enforce the minimum
            ' connector depth for ConnectionBeamType 1.
            Dim dw As Double = S3.PlanWidth(P3) * MyI.ConvLD
            Dim beam_stiff As MOD_SteelBeams.SteelBeam
            Dim ConnPoint As Double
            Dim IS_H_BEAM As Boolean
            ' Only section type 0 adds stiffener positions. Plate struts leave STIFF_NODES empty,
            ' which makes the reconciliation below delete every stored stiffener.
            Select Case S3.StrutSectionType
                Case 0

                    ' Type 0 uses the strut's own beam. Types 1, 2 and 3 use v.ConnectorBeam
                    ' flagged IsFlat, which changes which offset formula applies below.
                    Select Case v.ConnectionBeamType
                        Case 0
                            beam_stiff = P3.Struts(S3.SP_Index).BM
                        Case 1

                            ' A type 1 connector must be deeper than dw plus ten connector weld
                            ' sizes. For example, dw=300 and ConnectorWeld=8 reset a shallower D
                            ' to 380, rounded to RoundDX-1 decimals.
                            If v.ConnectorBeam.D <= dw + v.ConnectorWeld * 10 Then
                                v.ConnectorBeam.D = Math.Round(dw + v.ConnectorWeld * 10, MyI.RoundDX - 1)
                            End If
                            beam_stiff = v.ConnectorBeam
                            beam_stiff.IsFlat = True
                        Case 2, 3
                            beam_stiff = v.ConnectorBeam
                            beam_stiff.IsFlat = True
                    End Select
                    Select Case beam_stiff.Type
                        Case 1

                            ' Two positions at ±0.9·D/2, stretched by 1/|cos angDIF|. For example,
                            ' D=500 gives ±225 when square and ±450 at 60 degrees, then scaled by
                            ' ConvDX.
                            Dim oPX As Double = Math.Round(0.9 * beam_stiff.D / 2 / Math.Abs(Math.Cos(angDIF)), MyI.RoundDX) * MyI.ConvDX
                            STIFF_NODES.Add(xx - oPX)
                            STIFF_NODES.Add(xx + oPX)
                            tStiff = Math.Max(tStiff, beam_stiff.tP)
                        Case 2
                            If beam_stiff.IsFlat = False Then

                                ' For a non-flat type 2 beam the spacing comes from bf less one
                                ' tP. The flat case below uses D instead.
                                Dim oPX As Double = Math.Round((beam_stiff.bf - beam_stiff.tP) / 2 / Math.Abs(Math.Cos(angDIF)), MyI.RoundDX) * MyI.ConvDX
                                STIFF_NODES.Add(xx - oPX)
                                STIFF_NODES.Add(xx + oPX)
                                tStiff = Math.Max(tStiff, beam_stiff.tP)
                            Else

                                Dim oPX As Double = Math.Round((beam_stiff.D - beam_stiff.tP) / 2 / Math.Abs(Math.Cos(angDIF)), MyI.RoundDX) * MyI.ConvDX
                                STIFF_NODES.Add(xx - oPX)
                                STIFF_NODES.Add(xx + oPX)
                                tStiff = Math.Max(tStiff, beam_stiff.tP)
                            End If
                        Case Else
                            'ASSUME THAT THIS IS A HBEAM BECAUSE MANY WALER HEBAMS HAS A CLOSE SPECIFICATION - SO WE SHALL PICK THE H BEAM
                            IS_H_BEAM = True
                            If beam_stiff.IsFlat = True Then

                                ' A flat beam gets a pair at ±(D − tf)/2 stretched by the angle.
                                Dim oPX As Double = Math.Round((beam_stiff.D - beam_stiff.tf) / 2 / Math.Abs(Math.Cos(angDIF)),
                                    MyI.RoundDX) * MyI.ConvDX
                                STIFF_NODES.Add(xx - oPX)
                                STIFF_NODES.Add(xx + oPX)
                                tStiff = Math.Max(tStiff, beam_stiff.tf)
                            Else
                                ' A non-flat beam gets a single stiffener pair at xx, sized
                                ' against the web thickness.
                                tStiff = Math.Max(tStiff, beam_stiff.tw)
                                STIFF_NODES.Add(xx)
                            End If

                    End Select
                Case 1
                    'DO NOTHING FOR PLATE STRUTS
            End Select
            ' Takes 75% of the governing thickness, then always rounds up by a full step. For
            ' example, 0.5 becomes 0.375, which is an exact multiple of 0.125, and still steps to
            ' 0.5.
            tStiff = tStiff * 0.75
            If MyI.UnitSystem = 1 Then
                tStiff = Int(tStiff / 0.125) * 0.125 + 0.125
            Else
                ' For other unit systems the step is 0.0025 scaled by ConvDX.
                Dim TOL_MM As Double = 0.0025 * MyI.ConvDX
                tStiff = Int(tStiff / TOL_MM) * TOL_MM + TOL_MM
            End If

            If IS_H_BEAM Then
                If v.IncludesWeldOnSide(0) Then
                    ' Iterates backwards so RemoveAt does not shift entries that have not been
                    ' visited yet.
                    For iW As Integer = v.StrutWelds.Count - 1 To 0 Step -1
                        If v.StrutWelds(iW).SideIndex = 0 Then
                            v.StrutWelds.RemoveAt(iW)
                        End If
                    Next
                End If
            End If

            'SET DRAWING-PATHS FOR WELDS


            If OptRegenWelds Then
                ' OptRegenWelds chooses between SetRecommendedWelds and the length-only loop
                ' below.
                SetRecommendedWelds(v, S3, angDIF, P3)
            Else
                'DO NOTHING
                'SOMETIMES, JUST RECALCULATING THE LENGTHS OF THE WELDS WITHOUT AFFECTING SIZES IS MORE PRUDENT:
                For Each wv As Weld In v.StrutWelds

                    ' S3 is a strut here, so the strut overload of AdjustWeldLength is the one
                    ' called.
                    AdjustWeldLength(S3, wv, angDIF, v, P3)
                Next
            End If

            'SET CONNECTOR POSITION
            If IsStart Then
                ' SN keeps a clone of the strut end node taken before any plate offset. It is
                ' passed alongside the shifted node.
                Dim SN As NODE = STRUT_NODES_AND_ANGLES(0).Clone(False)
                ' A tag longer than two characters is treated as naming an attached bearing plate.
                ' When the plate is found, the connection point moves by its thickness t1 in the
                ' thetaP − 90° direction. ConnPoint starts at 0, so the shift equals t1·ConvDX.
                If S3.AttachedStartPlateTag.Length > 2 Then
                    Dim SP = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, S3.AttachedStartPlateTag)
                    If SP IsNot Nothing Then
                        ConnPoint += SP.t1 * Project3D.GeneralInfo.ConvDX
                        STRUT_NODES_AND_ANGLES(0) = OffSetNodeObj(STRUT_NODES_AND_ANGLES(0), ConnPoint, thetaP - Math.PI / 2, 0)
                    End If
                End If
                ' Receives the possibly shifted node together with the unshifted clone.
                SetWeldDrawingPathsPlan(v, S3, angDIF, IsStart, MyI, thetaP, STRUT_NODES_AND_ANGLES(0), W, SN, P3)
            Else
                ' Mirrors the start branch, using the end node and AttachedEndPlateTag.
                Dim SN As NODE = STRUT_NODES_AND_ANGLES(1).Clone(False)
                If S3.AttachedEndPlateTag.Length > 2 Then
                    Dim SP = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, S3.AttachedEndPlateTag)
                    If SP IsNot Nothing Then
                        ConnPoint += SP.t1 * Project3D.GeneralInfo.ConvDX
                        STRUT_NODES_AND_ANGLES(1) = OffSetNodeObj(STRUT_NODES_AND_ANGLES(1), ConnPoint, thetaP - Math.PI / 2,
                                                                  0)
                    End If
                End If
                SetWeldDrawingPathsPlan(v, S3, angDIF, IsStart, MyI, thetaP, STRUT_NODES_AND_ANGLES(1), W, SN, P3)
            End If

            'NOW DRAW THE STIFFNERS
            Dim S_LOW As Integer = CInt(((v.Stiffeners.Count / 2) - 1)) 'AND THE COUNT SHOULD BE EXACTLY HALF.
            Dim S_HIGH As Integer = STIFF_NODES.Count - 1
            Dim S_TOPHIGH As Integer = STIFF_NODES.Count * 2 - 1
            ' Trims surplus pairs from the tail. For example, 6 stored with 2 positions gives
            ' S_LOW=2>1, then RemoveRange(4, 2) leaves 4. With no positions, 4 stored becomes
            ' RemoveRange(0, 4), which empties the list.
            If S_LOW > S_HIGH Then
                S_LOW = v.Stiffeners.Count - 1
                v.Stiffeners.RemoveRange(S_TOPHIGH + 1, S_LOW - S_TOPHIGH)
            End If
            ' After trimming, pair Xval is reused when its top entry 2·Xval exists, and appended
            ' otherwise. For example, 2 stored and 2 positions: Xval 0 is reused and Xval 1 is
            ' appended as indices 2 and 3. Ascending order keeps the pairing intact.
            S_LOW = v.Stiffeners.Count - 1
            ' PLX1 and PLX2 are passed to ProjectionNode with each along-waler position. Their
            ' difference is D − 2tf, which matches D1.
            Dim PLX1 As Double = BM.tf * MyI.ConvDX
            Dim PLX2 As Double = (BM.D - BM.tf) * MyI.ConvDX
            ' Plate sizes are reset before the stiffener loop.
            v.ResetPlateSizes(P3)
            For Xval = 0 To S_HIGH
                'CREATE A PARALLEL LINE TO STRUT FROM LINE v.STRUT_NODE ON THE lEFT AND RIGHT OF stiff_nodes() value
                Dim Np1 As NODE = ProjectionNode(NODES_NEAR_STRUT(0), NODES_NEAR_STRUT(1), STIFF_NODES(Xval), PLX1)
                Np1.Z = StiffTopZLevel
                Dim Np2 As NODE = ProjectionNode(NODES_NEAR_STRUT(0), NODES_NEAR_STRUT(1), STIFF_NODES(Xval), PLX2)
                Np2.Z = StiffTopZLevel
                Dim Np1B As NODE = Np1.Clone(False)
                Dim Np2B As NODE = Np2.Clone(False)
                Np1B.Z = StiffBotZLevel
                Np2B.Z = StiffBotZLevel
                If Xval * 2 > S_LOW Then
                    ' A new pair takes the rounded tStiff, the connection's StiffenerWeld, D1 as
                    ' width and W1 as height. It is named PLn_T and PLn_B, with n = Xval+1.
                    Dim STF As SteelStiffener = New SteelStiffener With {.T = tStiff, .Weld = StiffWeld, .Width = D1,
                                                                         .Height = W1}
                    STF.Name = "PL" & CStr(Xval + 1) & "_T"
                    STF.N1.X = Np1.X
                    STF.N1.Y = Np1.Y
                    STF.N1.Z = Np1.Z
                    STF.N2.X = Np2.X
                    STF.N2.Y = Np2.Y
                    STF.N2.Z = Np2.Z
                    Dim StfB As SteelStiffener = New SteelStiffener With {.T = tStiff, .Weld = StiffWeld, .Width = D1,
                                                                          .Height = W1}
                    StfB.Name = "PL" & CStr(Xval + 1) & "_B"
                    StfB.N1.X = Np1.X
                    StfB.N1.Y = Np1.Y
                    StfB.N1.Z = StiffBotZLevel
                    StfB.N2.X = Np2.X
                    StfB.N2.Y = Np2.Y
                    StfB.N2.Z = StiffBotZLevel
                    ' LocationType 1 marks the bottom member of a pair. Reused bottom members are
                    ' marked the same way below.
                    StfB.LocationType = 1
                    ' SetPath runs after the coordinates are set so that the paths follow the new
                    ' nodes.
                    STF.SetPath(MyI)
                    StfB.SetPath(MyI)
                    v.Stiffeners.Add(STF)
                    v.Stiffeners.Add(StfB)
                Else 'JUST CHANGE THE COORDINATES PRESENT IN 2*xVal ENTRY IN THE v LIST
                    ' Only coordinates change here. T, Weld, Width and Height of existing
                    ' stiffeners are left as stored.
                    Dim TOPINDEX As Integer = Xval * 2
                    Dim BOTINDEX As Integer = Xval * 2 + 1
                    Dim STF As SteelStiffener = v.Stiffeners(TOPINDEX)
                    STF.N1.X = Np1.X
                    STF.N1.Y = Np1.Y
                    STF.N1.Z = Np1.Z
                    STF.N2.X = Np2.X
                    STF.N2.Y = Np2.Y
                    STF.N2.Z = Np2.Z
                    Dim STF2 As SteelStiffener = v.Stiffeners(BOTINDEX)
                    STF2.LocationType = 1
                    STF2.N1.X = Np1.X
                    STF2.N1.Y = Np1.Y
                    STF2.N1.Z = StiffBotZLevel
                    STF2.N2.X = Np2.X
                    STF2.N2.Y = Np2.Y
                    STF2.N2.Z = StiffBotZLevel
                    STF.SetPath(MyI)
                    STF2.SetPath(MyI)
                End If
            Next
            'RESET: WELDS ARE NOT NON-DRAWINGS, HENCE THEY DO NOT REQUIRE DRAWING PATHS RESET.
        End Sub

        ''' <summary>
        ''' Places stiffener pairs using the caller's thickness, weld and height. Unlike
        ''' SetFromWalerAndStrut, it does not touch welds, does not round tStiff, does not reset
        ''' plate sizes and always uses the waler as the reference line. tStiff is ByRef and can be
        ''' raised to the beam's tP or tw, and that change reaches the caller.
        ''' </summary>
        Shared Sub SetStiffeners(ByRef v As MOD_SteelConnectionInstance.SteelConnectionInstance,
                                 ByRef W As MOD_Wales3D.WaleSegment,
                                 ByRef S3 As MOD_Struts3D.Strut3DD,
                                 ByRef WP As List(Of WallPerimeter), ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR),
                                 ByRef IsStart As Boolean, ByRef WLS As List(Of MOD_Wales3D.WaleSegment),
                                 ByRef MyI As ProjectInformation,
                                 ByRef tStiff As Double, ByRef tWeld As Double, ByRef Hstiff As Double,
                                 ByRef P3 As MOD_3D_Project.Project3D_Deep)

            Dim STIFF_NODES As List(Of Double) = New List(Of Double)
            ' The angle comes from the stored AngHOR, so v must already have been processed by
            ' SetFromWalerAndStrut. Folding AngHOR by 180 does not change |cos| used below.
            Dim AngleDifference As Double = Mod_Math.RAD(v.AngHOR)

            'ASSUME DRAWINGPATHS OF STRUT AND WALER HAVE BEEN SET.
            Dim NODES_NEAR_STRUT As List(Of MOD_NodeClass.NODE) = New List(Of MOD_NodeClass.NODE)
            ' There is no GENERALTYPE 3 substitution here; the reference line is always the
            ' waler's.
            NODES_NEAR_STRUT = W.GetStartEndNodes(NN, NV, WP, WLS, True)
            If v.NAME = "" Then v.NAME = "WALE: " & W.Name & "-" & "STRUT: " & S3.Name
            Dim DistanceFromWaleNode As Double = S3.DistanceFromStartWaleNode(W, IsStart, NN, NV, WP, WLS, True)
            Dim BW As MOD_SteelBeams.SteelBeam = W.Return_SteelBeam(P3.WaleSections, P3.HydraulicWalers, W.WL_Index)
            'COMPUTING WALER STRUT INTERSECTION COORDINATES AND ELEVATION
            Dim STRUT_NODES_AND_ANGLES As List(Of MOD_NodeClass.NODE) = New List(Of MOD_NodeClass.NODE)
            STRUT_NODES_AND_ANGLES = S3.GetStartEndNodes(0, NN, MOD_3D_Project.Project3D.GeneralInfo, WLS, False, P3, False, False)
            Dim thetaP As Double = FindAnglefromX(NODES_NEAR_STRUT(0), NODES_NEAR_STRUT(1))
            Dim theta_Waler As Double = thetaP + Math.PI / 2
            Dim D1 As Double = BW.D - 2 * BW.tf
            Dim theta_Strut As Double 'CALCULATES THE ANGLE TO THE HORIZONTAL
            If IsStart Then
                theta_Strut = FindAnglefromX(STRUT_NODES_AND_ANGLES(1), STRUT_NODES_AND_ANGLES(0))
            Else
                theta_Strut = FindAnglefromX(STRUT_NODES_AND_ANGLES(0), STRUT_NODES_AND_ANGLES(1))
            End If
            Dim WALER_TOP As Double = W.Z
            ' The top level uses the caller's Hstiff where SetFromWalerAndStrut used the flange
            ' outstand W1.
            Dim StiffTopZLevel As Double = WALER_TOP + Hstiff * MyI.ConvDX
            Dim StiffBotZLevel As Double = WALER_TOP - BW.tw / 2 * MyI.ConvDX
            Select Case S3.StrutSectionType
                Case 0

                    Dim beam_stiff As MOD_SteelBeams.SteelBeam
                    ' Any non-zero ConnectionBeamType uses the connector as flat, with no
                    ' minimum-depth check.
                    If v.ConnectionBeamType = 0 Then
                        beam_stiff = P3.Struts(S3.SP_Index).BM
                    Else
                        beam_stiff = v.ConnectorBeam
                        beam_stiff.IsFlat = True
                    End If
                    Select Case beam_stiff.Type
                        Case 1

                            ' Same offset formulas as SetFromWalerAndStrut. Here tStiff is only
                            ' raised in the non-flat type 2 and non-flat H-beam branches.
                            Dim oPX As Double = Math.Round(0.9 * beam_stiff.D / 2 / Math.Abs(Math.Cos(AngleDifference)),
                                MyI.RoundDX) * MyI.ConvDX
                            STIFF_NODES.Add(DistanceFromWaleNode - oPX)
                            STIFF_NODES.Add(DistanceFromWaleNode + oPX)

                        Case 2

                            If beam_stiff.IsFlat = False Then

                                Dim oPX As Double = Math.Round((beam_stiff.bf - beam_stiff.tP) / 2 / Math.Abs(Math.Cos(AngleDifference)),
                                    MyI.RoundDX) * MyI.ConvDX
                                STIFF_NODES.Add(DistanceFromWaleNode - oPX)
                                STIFF_NODES.Add(DistanceFromWaleNode + oPX)
                                tStiff = Math.Max(tStiff, beam_stiff.tP)
                            Else

                                Dim oPX As Double = Math.Round((beam_stiff.D - beam_stiff.tP) / 2 / Math.Abs(Math.Cos(AngleDifference)),
                                    MyI.RoundDX) * MyI.ConvDX
                                STIFF_NODES.Add(DistanceFromWaleNode - oPX)
                                STIFF_NODES.Add(DistanceFromWaleNode + oPX)
                            End If
                        Case Else
                            'ASSUME THAT THIS IS A HBEAM BECAUSE MANY WALER HEBAMS HAS A CLOSE SPECIFICATION - SO WE SHALL PICK THE H BEAM
                            If beam_stiff.IsFlat = True Then

                                Dim oPX As Double = Math.Round((beam_stiff.D - beam_stiff.tf) / 2 / Math.Abs(Math.Cos(AngleDifference)),
                                    MyI.RoundDX) * MyI.ConvDX
                                STIFF_NODES.Add(DistanceFromWaleNode - oPX)
                                STIFF_NODES.Add(DistanceFromWaleNode + oPX)
                            Else
                                tStiff = Math.Max(tStiff, beam_stiff.tw)
                                STIFF_NODES.Add(DistanceFromWaleNode)

                            End If
                    End Select
                Case 1
                    'DO NOTHING FOR PLATE STRUTS
            End Select

            'NOW DRAW THE STIFFNERS
            Dim S_LOW As Integer = CInt(((v.Stiffeners.Count / 2) - 1)) 'AND THE COUNT SHOULD BE EXACTLY HALF.
            Dim S_HIGH As Integer = STIFF_NODES.Count - 1
            Dim S_TOPHIGH As Integer = STIFF_NODES.Count * 2 - 1
            If S_LOW > S_HIGH Then
                S_LOW = v.Stiffeners.Count - 1
                v.Stiffeners.RemoveRange(S_TOPHIGH + 1, S_LOW - S_TOPHIGH)
            End If
            ' Reset to the last index after trimming; a pair is reused while its top index 2·Xval
            ' is within this bound.
            S_LOW = v.Stiffeners.Count - 1
            Dim PLX1 As Double = BW.tf * MyI.ConvDX
            Dim PLX2 As Double = (BW.D - BW.tf) * MyI.ConvDX
            For Xval = 0 To S_HIGH
                'CREATE A PARALLEL LINE TO STRUT FROM LINE v.STRUT_NODE ON THE lEFT AND RIGHT OF stiff_nodes() value
                Dim Np1 As NODE = ProjectionNode(NODES_NEAR_STRUT(0), NODES_NEAR_STRUT(1), STIFF_NODES(Xval), PLX1)
                Np1.Z = StiffTopZLevel
                Dim Np2 As NODE = ProjectionNode(NODES_NEAR_STRUT(0), NODES_NEAR_STRUT(1), STIFF_NODES(Xval), PLX2)
                Np2.Z = StiffTopZLevel
                Dim Np1B As NODE = Np1.Clone(False)
                Dim Np2B As NODE = Np2.Clone(False)
                Np1B.Z = StiffBotZLevel
                Np2B.Z = StiffBotZLevel
                ' New pairs take tStiff, tWeld, D1 and Hstiff as passed in.
                If Xval * 2 > S_LOW Then
                    Dim STF As SteelStiffener = New SteelStiffener With {.T = tStiff, .Weld = tWeld, .Width = D1,
                                                                         .Height = Hstiff}
                    STF.Name = "PL" & CStr(Xval + 1) & "_T"
                    STF.N1.X = Np1.X
                    STF.N1.Y = Np1.Y
                    STF.N1.Z = Np1.Z
                    STF.N2.X = Np2.X
                    STF.N2.Y = Np2.Y
                    STF.N2.Z = Np2.Z
                    Dim StfB As SteelStiffener = New SteelStiffener With {.T = tStiff, .Weld = tWeld, .Width = D1,
                                                                          .Height = Hstiff}
                    StfB.Name = "PL" & CStr(Xval + 1) & "_B"
                    StfB.N1.X = Np1.X
                    StfB.N1.Y = Np1.Y
                    StfB.N1.Z = StiffBotZLevel
                    StfB.N2.X = Np2.X
                    StfB.N2.Y = Np2.Y
                    StfB.N2.Z = StiffBotZLevel
                    StfB.LocationType = 1
                    STF.SetPath(MyI)
                    StfB.SetPath(MyI)
                    v.Stiffeners.Add(STF)
                    v.Stiffeners.Add(StfB)
                Else 'JUST CHANGE THE COORDINATES PRESENT IN 2*xVal ENTRY IN THE v LIST
                    Dim TOPINDEX As Integer = Xval * 2
                    Dim BOTINDEX As Integer = Xval * 2 + 1
                    Dim STF As SteelStiffener = v.Stiffeners(TOPINDEX)
                    ' Unlike the other method, reused stiffeners get all sizes overwritten, not
                    ' just their coordinates.
                    STF.T = tStiff
                    STF.Weld = tWeld
                    STF.Height = Hstiff
                    STF.Width = D1
                    STF.N1.X = Np1.X
                    STF.N1.Y = Np1.Y
                    STF.N1.Z = Np1.Z
                    STF.N2.X = Np2.X
                    STF.N2.Y = Np2.Y
                    STF.N2.Z = Np2.Z
                    Dim STF2 As SteelStiffener = v.Stiffeners(BOTINDEX)
                    STF2.LocationType = 1
                    STF2.T = tStiff
                    STF2.Weld = tWeld
                    STF2.Height = Hstiff
                    STF2.Width = D1
                    STF2.N1.X = Np1.X
                    STF2.N1.Y = Np1.Y
                    STF2.N1.Z = StiffBotZLevel
                    STF2.N2.X = Np2.X
                    STF2.N2.Y = Np2.Y
                    STF2.N2.Z = StiffBotZLevel
                    STF.SetPath(MyI)
                    STF2.SetPath(MyI)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Sets the length of one strut-side weld from the strut or connector section, the
        ''' SideIndex and angDIF.
        ''' </summary>
        Shared Sub AdjustWeldLength(ByRef S3 As MOD_Struts3D.Strut3DD,
                                   ByRef v As MOD_SteelConnectionData.Weld,
                                   ByRef angDIF As Double,
                                    ByRef CI As SteelConnectionInstance,
                                   ByRef P3 As MOD_3D_Project.Project3D_Deep)
            'ASSUMES THAT THE UPDATED SECTION BEING PASSED IS OF TYPE PLATE
            'ALSO ASSUMES THAT WELD TYPES ARE NOT CHECKED SO THAT IF SOMEONE ACCIDENTALLY CHANGES THEM, THIS WILL NOT AFFECT THEM.
            Dim WbyNGD_Limit As Double
            Dim WGD_Limit As Double
            ' WbyNGD_Limit caps the angle-stretched flange-side welds, SideIndex 1 and 7.
            WbyNGD_Limit = CI.ConnectionDepthLimit(P3.WaleSegments, P3.WaleSections, P3)
            Select Case S3.StrutSectionType
                Case 0
                    Select Case CI.ConnectionBeamType
                        Case 0
                            ' Uses the strut's own beam when ConnectionBeamType is 0.
                            Dim BM As MOD_SteelBeams.SteelBeam = P3.Struts(S3.SP_Index).BM
                            Select Case BM.Type
                                Case 1
                                    ''Note for future: top and bottom welds lengths will be recalculated in FEMX
                                    WGD_Limit = Math.PI * BM.D / Math.Abs(Math.Cos(angDIF))
                                    If v.SideIndex = 0 Then
                                        v.L = WGD_Limit
                                    End If
                                    Dim PLX As BearingPlate
                                    ' Looks up the bearing plate at the strut end that this
                                    ' connection sits on.
                                    If CI.IsAtStartOfStrut(S3, P3.WaleSegments) = True Then
                                        'that is the edit was made to the start plate.
                                        PLX = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, S3.AttachedStartPlateTag) 'weldlength should be based on FLANGE WIDTH OF THE BEAM OR STRUTS OF THE SAME D
                                    Else
                                        PLX = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, S3.AttachedEndPlateTag) 'this could be nothing
                                    End If
                                    ' With no plate, and a waler found by WALER_TAG, the weld
                                    ' length follows from the waler's flange width. For multiple
                                    ' beams that width is nBeams·bf plus the clear gaps between
                                    ' them.
                                    If PLX Is Nothing Then
                                        Dim W As MOD_Wales3D.WaleSegment = MOD_Wales3D.WaleSegment.ReturnFromTag(P3.WaleSegments, CI.WALER_TAG)
                                        If W IsNot Nothing Then
                                            Dim WS As MOD_Wales.WaleSection = P3.WaleSections(W.WL_Index)
                                            Dim waleFlange As Double = WS.BM.bf
                                            If WS.UseMultipleBeams Then
                                                waleFlange = WS.BM.bf * WS.nBeams + WS.Cclear * (WS.nBeams - 1)
                                            End If
                                            If waleFlange < BM.D Then
                                                ' Applies to whichever side is passed and overrides
                                                ' the circumference set above. For example, a flange
                                                ' of 200 and D=400 give atan(0.5)≈0.464, so
                                                ' L≈4·0.464·200≈371 when square.
                                                Dim angSubtend As Double = Math.Abs(Math.Atan(waleFlange / BM.D)) ''larger is the subtended angle, lower is the weld length
                                                v.L = 4 * angSubtend * BM.D / 2 / Math.Abs(Math.Cos(angDIF))
                                            End If
                                        End If
                                    End If
                                Case 2
                                    Select Case v.SideIndex
                                        Case 7
                                            ' For example, bf=200 and tP=10 give 140 when square,
                                            ' then the depth limit applies.
                                            WGD_Limit = (BM.bf - 6 * BM.tP) / Math.Abs(Math.Cos(angDIF))
                                            WGD_Limit = Math.Min(WGD_Limit, WbyNGD_Limit)
                                        Case 1
                                            WGD_Limit = (BM.bf - 6 * BM.tP) / Math.Abs(Math.Cos(angDIF))
                                            WGD_Limit = Math.Min(WGD_Limit, WbyNGD_Limit)
                                        Case 4
                                            ' Sides 4 and 10 use D − 6tP, which is not stretched
                                            ' by the angle.
                                            WGD_Limit = (BM.D - 6 * BM.tP)
                                        Case 10
                                            WGD_Limit = (BM.D - 6 * BM.tP)
                                    End Select
                                    ' Any SideIndex other than 1, 4, 7 or 10 leaves WGD_Limit at
                                    ' its default of 0, so L becomes 0.
                                    v.L = WGD_Limit
                                Case Else
                                    ' All other beam types take their length from
                                    ' GetWeldLengthHbeam, with the depth limit passed in.
                                    v.L = GetWeldLengthHbeam(BM, v.SideIndex, angDIF, WbyNGD_Limit)
                            End Select
                        Case 1
                            Dim BMX As SteelBeam = CI.ConnectorBeam
                            'Only the webs and tube sides will be taken as primary welds
                            'there should be no liimtation on the connectorweld since we will be jetting the piles parallel to the strut for all hackels
                            Select Case v.SideIndex
                                Case 4
                                    ' Sides 4 and 10 get the connector depth stretched by 1/|cos
                                    ' angDIF|. Other sides receive L = 0.
                                    WGD_Limit = BMX.D / Math.Abs(Math.Cos(angDIF))
                                Case 10
                                    WGD_Limit = BMX.D / Math.Abs(Math.Cos(angDIF))
                            End Select
                            v.L = WGD_Limit
                        Case 2, 3
                            'FOR H BEAM OR CHS CONNECTORS, THE INSOLID BEAM SHOULD BE USED TO APPROXIMATE THE WELD TO THE BEAM AT A RIGHT ANGLE
                            Dim BMX As SteelBeam = CI.ConnectorBeam
                            ' Forces the flat flag before the H-beam length rule is applied.
                            BMX.IsFlat = True
                            v.L = GetWeldLengthHbeam(BMX, v.SideIndex, angDIF, WbyNGD_Limit)
                    End Select
                ' L is left unchanged for plate struts.
                Case 1
                    'THIS IS A PLATE STRUT
            End Select
        End Sub
        ''' <summary>
        ''' Waler-side counterpart of the strut overload. The beam comes from the waler section at
        ''' WL_Index, and ConnectionBeamType is not consulted.
        ''' </summary>
        Shared Sub AdjustWeldLength(ByRef S3 As MOD_Wales3D.WaleSegment,
                                   ByRef v As MOD_SteelConnectionData.Weld,
                                   ByRef angDIF As Double,
                                    ByRef CI As SteelConnectionInstance,
                                   ByRef P3 As MOD_3D_Project.Project3D_Deep)
            'ASSUMES THAT THE UPDATED SECTION BEING PASSED IS OF TYPE PLATE
            'ALSO ASSUMES THAT WELD TYPES ARE NOT CHECKED SO THAT IF SOMEONE ACCIDENTALLY CHANGES THEM, THIS WILL NOT AFFECT THEM.
            Dim WbyNGD_Limit As Double
            Dim WGD_Limit As Double
            WbyNGD_Limit = CI.ConnectionDepthLimit(P3.WaleSegments, P3.WaleSections, P3)
            Select Case S3.WalerSectionType
                Case 0
                    Dim BM As MOD_SteelBeams.SteelBeam = P3.WaleSections(S3.WL_Index).BM
                    Select Case BM.Type
                        ' A type 1 waler beam leaves L unchanged.
                        Case 1
                            ''Note for future: top and bottom welds lengths will be recalculated in FEMX
                        Case 2
                            ' Same rule as the strut case: sides 1 and 7 are angle-stretched and
                            ' capped by the depth limit, sides 4 and 10 are not stretched, and
                            ' other sides get 0.
                            Select Case v.SideIndex
                                Case 7
                                    WGD_Limit = (BM.bf - 6 * BM.tP) / Math.Abs(Math.Cos(angDIF))
                                    WGD_Limit = Math.Min(WGD_Limit, WbyNGD_Limit)
                                Case 1
                                    WGD_Limit = (BM.bf - 6 * BM.tP) / Math.Abs(Math.Cos(angDIF))
                                    WGD_Limit = Math.Min(WGD_Limit, WbyNGD_Limit)
                                Case 4
                                    WGD_Limit = (BM.D - 6 * BM.tP)
                                Case 10
                                    WGD_Limit = (BM.D - 6 * BM.tP)
                            End Select
                            v.L = WGD_Limit
                        Case Else
                            ' Other beam types use GetWeldLengthHbeam on the waler beam.
                            v.L = GetWeldLengthHbeam(BM, v.SideIndex, angDIF, WbyNGD_Limit)
                    End Select
                ' WalerSectionType 1 leaves L unchanged.
                Case 1
            End Select
        End Sub

    End Class
End Module

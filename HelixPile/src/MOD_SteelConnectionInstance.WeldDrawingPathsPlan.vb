' Builds plan-view drawing paths for the welds of one steel connection: strut welds from the
' strut's beam section and connector welds on a stub beam. Each strut weld path is first drawn as
' a small polygon in a local frame around the origin. Its shape depends on the beam type, whether
' the beam lies flat, and the weld's SideIndex, and it is stretched by the skew angle AngDIF and
' scaled by MyI.ConvDX. The finished paths are rotated to the waler direction and moved to NSTR.
' For ConnectionBeamType 1, four rectangular connector weld paths are built and placed along the
' strut axis near its start or end node. Base plate welds are then handed to
' SetBasePlateWeldsAndPaths.
Partial Module MOD_SteelConnectionInstance

    Partial Public Class SteelConnectionGenerator
        ''' <summary>
        ''' Fills v.StrutWelds(i).Path and v.ConnectorWelds in place. Points are appended with
        ''' AddRange and transformed in place, so the order clear, build, rotate, move must hold.
        ''' AngDIF is the skew between strut and waler in radians. Widths are divided by
        ''' Abs(Cos(AngDIF)), so an AngDIF close to ±π/2 makes them grow without bound.
        ''' </summary>
        Public Shared Sub SetWeldDrawingPathsPlan(ByRef v As SteelConnectionInstance, ByRef S3 As Strut3DD, ByRef AngDIF As Double,
                                           IsStart As Boolean,
                                           ByRef MyI As ProjectInformation,
                                           ByRef AngRadWaler As Double, ByRef NSTR As NODE, ByRef WSEG As WaleSegment, ByRef NODEPL As NODE,
                                           ByRef P33 As Project3D_Deep)

            ' Paths must be emptied first because every case below appends with AddRange. Without
            ' this, a second call would stack a new polygon onto the old one and then rotate and
            ' move both.
            For Each wld In v.StrutWelds
                wld.Path.Clear()
            Next

            ' Only section type 0 gets strut weld paths. For any other value every strut path
            ' stays empty and is skipped by the Count > 0 check further down.
            Dim SType = S3.StrutSectionType

            If SType = 0 Then


                Dim Bm As SteelBeam
                ' ConnectionBeamType 0 welds the strut's own beam from the project list. Any other
                ' type uses the connector beam and treats it as flat, so only the flat branches
                ' apply to it.
                If v.ConnectionBeamType = 0 Then
                    Bm = P33.Struts(S3.SP_Index).BM
                Else
                    Bm = v.ConnectorBeam
                    Bm.IsFlat = True
                End If
                ' Beam types not listed here draw no strut weld paths.
                Select Case Bm.Type
                    Case SteelBeamType.WT_Section, SteelBeamType.RolledBeams
                        If Bm.IsFlat Then
                            ' The section depth D crosses the waler at the skew angle, so its
                            ' footprint along local Y grows by 1/|cos|. For example, D = 10 and
                            ' AngDIF = 60° (cos 0.5) give d1 = 20 × ConvDX.
                            Dim d1 As Double = Bm.D / Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX
                            ' d2 is the clear depth between the flanges, projected the same way. D
                            ' = 10 and tf = 1 at AngDIF = 0 give d2 = 8 × ConvDX.
                            Dim d2 As Double = (Bm.D - 2 * Bm.tf) / Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX

                            For Each wld In v.StrutWelds

                                ' The weld size t is split into a local X run (t·|cos|) and a
                                ' signed Y shift (t·sin), so the far edge of each polygon leans
                                ' with the skew. For example, t = 0.5 at 30° gives WSegTi ≈ 0.433
                                ' and WSegTs = 0.25, both times ConvDX.
                                Dim WSegTi As Double = wld.t * Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX
                                Dim WSegTs As Double = wld.t * Math.Sin(AngDIF) * MyI.ConvDX
                                Select Case wld.SideIndex
                                    Case 0
                                        ' SideIndex 0 is a four-point polygon across the whole
                                        ' depth. At X = 0 it spans Dw1 = d1 + 2t, one weld size
                                        ' past each face. At X = WSegTi it spans d1, shifted by
                                        ' WSegTs. With d1 = 20 and t = 0.5, Y runs from +10.5 to
                                        ' −10.5 at X = 0.
                                        Dim Dw1 As Double = d1 + 2 * wld.t * MyI.ConvDX
                                        Dim LST0 As New List(Of Node3D)
                                        LST0.Add(New Node3D With {.X = 0, .Y = 0.5 * Dw1})
                                        LST0.Add(New Node3D With {.X = 0, .Y = -0.5 * Dw1})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs - 0.5 * d1})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs + 0.5 * d1})
                                        wld.Path.AddRange(LST0)
                                    Case 7
                                        'both
                                        Dim LST0 As New List(Of Node3D)
                                        Dim Dw1 As Double = d1 + 2 * wld.t * MyI.ConvDX

                                        ' Triangle on the negative outer face: it starts at the
                                        ' face (−d1/2), runs out by one weld size (−Dw1/2), and
                                        ' closes at the skewed point WSegTi, WSegTs − d1/2.
                                        LST0.Add(New Node3D With {.X = 0, .Y = -0.5 * d1})
                                        LST0.Add(New Node3D With {.X = 0, .Y = -0.5 * Dw1})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs - 0.5 * d1})

                                        wld.Path.AddRange(LST0)

                                    Case 9
                                        'both
                                        Dim LST0 As New List(Of Node3D)
                                        ' Uses the inner clear depth d2, and Dw1 is smaller than
                                        ' d2. The triangle therefore grows inward from the
                                        ' negative inner flange face instead of outward.
                                        Dim Dw1 As Double = d2 - 2 * wld.t * MyI.ConvDX
                                        LST0.Add(New Node3D With {.X = 0, .Y = -0.5 * d2})
                                        LST0.Add(New Node3D With {.X = 0, .Y = -0.5 * Dw1})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs - 0.5 * d2})
                                        wld.Path.AddRange(LST0)
                                    Case 11
                                        Dim LST0 As New List(Of Node3D)
                                        Dim Dw1 As Double = d2 - 2 * wld.t * MyI.ConvDX

                                        ' Mirror of case 9 on the positive inner flange face.
                                        LST0.Add(New Node3D With {.X = 0, .Y = 0.5 * d2})
                                        LST0.Add(New Node3D With {.X = 0, .Y = 0.5 * Dw1})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs + 0.5 * d2})

                                        wld.Path.AddRange(LST0)

                                        'WSEG
                                    Case 1
                                        Dim LST0 As New List(Of Node3D)
                                        Dim Dw1 As Double = d1 + 2 * wld.t * MyI.ConvDX
                                        ' Mirror of case 7 on the positive outer face.
                                        LST0.Add(New Node3D With {.X = 0, .Y = 0.5 * d1})
                                        LST0.Add(New Node3D With {.X = 0, .Y = 0.5 * Dw1})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs + 0.5 * d1})
                                        wld.Path.AddRange(LST0)
                                    Case 10
                                        Dim LST0 As New List(Of Node3D)
                                        ' Cases 10 and 4 ignore the section size. They centre a
                                        ' polygon of length wld.L on the origin: HT is half of L
                                        ' in drawing units. Here both cases produce identical
                                        ' points.
                                        Dim HT As Double = wld.L * MyI.ConvDX * 0.5
                                        LST0.Add(New Node3D With {.X = 0, .Y = HT})
                                        LST0.Add(New Node3D With {.X = 0, .Y = -HT})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs - HT})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs + HT})
                                        wld.Path.AddRange(LST0)
                                    Case 4
                                        Dim LST0 As New List(Of Node3D)

                                        Dim HT As Double = wld.L * MyI.ConvDX * 0.5
                                        LST0.Add(New Node3D With {.X = 0, .Y = HT})
                                        LST0.Add(New Node3D With {.X = 0, .Y = -HT})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs - HT})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs + HT})
                                        wld.Path.AddRange(LST0)
                                End Select
                            Next
                        Else
                            ' A beam that is not flat presents its flange width bf across local Y,
                            ' so bf takes the place of D in the projection.
                            Dim d1 As Double = Bm.bf / Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX
                            Dim d2 As Double = Bm.tw / Math.Abs(Math.Cos(AngDIF))

                            For Each wld In v.StrutWelds

                                Dim WSegTi As Double = wld.t * Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX
                                Dim WSegTs As Double = wld.t * Math.Sin(AngDIF) * MyI.ConvDX
                                Select Case wld.SideIndex
                                    Case 0
                                        ' Same full-width four-point polygon as the flat case 0,
                                        ' measured across bf instead of D.
                                        Dim Dw1 As Double = d1 + 2 * wld.t * MyI.ConvDX
                                        Dim LST0 As New List(Of Node3D)
                                        LST0.Add(New Node3D With {.X = 0, .Y = 0.5 * Dw1})
                                        LST0.Add(New Node3D With {.X = 0, .Y = -0.5 * Dw1})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs - 0.5 * d1})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs + 0.5 * d1})
                                        wld.Path.AddRange(LST0)
                                    Case 7
                                        'both
                                        Dim LST0 As New List(Of Node3D)

                                        ' In this orientation cases 7 and 1 are length-based,
                                        ' centred polygons of length wld.L rather than face
                                        ' triangles.
                                        Dim HT As Double = wld.L * MyI.ConvDX * 0.5
                                        LST0.Add(New Node3D With {.X = 0, .Y = HT})
                                        LST0.Add(New Node3D With {.X = 0, .Y = -HT})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs - HT})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs + HT})

                                        wld.Path.AddRange(LST0)
                                    Case 1
                                        'both
                                        Dim LST0 As New List(Of Node3D)
                                        Dim HT As Double = wld.L * MyI.ConvDX * 0.5
                                        LST0.Add(New Node3D With {.X = 0, .Y = HT})
                                        LST0.Add(New Node3D With {.X = 0, .Y = -HT})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs - HT})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs + HT})

                                        wld.Path.AddRange(LST0)
                                        'WSEG
                                    Case 10
                                        Dim LST0 As New List(Of Node3D)
                                        ' Triangle on the positive flange tip: from one weld size
                                        ' outside (Dw1/2) back to the tip (d1/2), then to the
                                        ' skewed point.
                                        Dim Dw1 As Double = d1 + 2 * wld.t * MyI.ConvDX
                                        LST0.Add(New Node3D With {.X = 0, .Y = 0.5 * Dw1})
                                        LST0.Add(New Node3D With {.X = 0, .Y = 0.5 * d1})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs + 0.5 * d1})
                                        wld.Path.AddRange(LST0)
                                    Case 4
                                        Dim LST0 As New List(Of Node3D)
                                        Dim Dw1 As Double = d1 + 2 * wld.t * MyI.ConvDX
                                        ' Mirror of case 10 on the negative flange tip.
                                        LST0.Add(New Node3D With {.X = 0, .Y = -0.5 * Dw1})
                                        LST0.Add(New Node3D With {.X = 0, .Y = -0.5 * d1})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs - 0.5 * d1})
                                        wld.Path.AddRange(LST0)
                                    ' SideIndex 2 and 3 add no points, so these welds keep empty
                                    ' paths and are not transformed.
                                    Case 2
                                        'FL2
                                    Case 3
                                        'FL1
                                End Select
                            Next
                        End If
                    Case SteelBeamType.T_Section
                        ' A T-section draws only SideIndex 0, whatever its IsFlat setting. Every
                        ' other side index is left empty.
                        Dim d1 As Double = Bm.D / Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX
                        For Each wld In v.StrutWelds
                            ' The same full-depth polygon as the other types' case 0, with the
                            ' weld components worked out inside the check.
                            If wld.SideIndex = 0 Then
                                Dim Dw1 As Double = d1 + 2 * wld.t * MyI.ConvDX
                                Dim LST0 As New List(Of Node3D)
                                Dim WSegTi As Double = wld.t * Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX
                                Dim WSegTs As Double = wld.t * Math.Sin(AngDIF) * MyI.ConvDX
                                LST0.Add(New Node3D With {.X = 0, .Y = 0.5 * Dw1})
                                LST0.Add(New Node3D With {.X = 0, .Y = -0.5 * Dw1})
                                LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs - 0.5 * d1})
                                LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs + 0.5 * d1})
                                wld.Path.AddRange(LST0)
                            End If
                        Next
                    ' A flat W-section follows the rolled-beam flat layout except that it has no
                    ' inner-flange cases 9 and 11. Those side indices draw nothing here.
                    Case SteelBeamType.W_Section
                        If Bm.IsFlat Then
                            Dim d1 As Double = Bm.D / Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX

                            For Each wld In v.StrutWelds

                                Dim WSegTi As Double = wld.t * Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX
                                Dim WSegTs As Double = wld.t * Math.Sin(AngDIF) * MyI.ConvDX
                                Select Case wld.SideIndex
                                    Case 0
                                        Dim Dw1 As Double = d1 + 2 * wld.t * MyI.ConvDX
                                        Dim LST0 As New List(Of Node3D)
                                        LST0.Add(New Node3D With {.X = 0, .Y = 0.5 * Dw1})
                                        LST0.Add(New Node3D With {.X = 0, .Y = -0.5 * Dw1})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs - 0.5 * d1})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs + 0.5 * d1})
                                        wld.Path.AddRange(LST0)
                                    Case 7
                                        'both
                                        Dim LST0 As New List(Of Node3D)
                                        Dim Dw1 As Double = d1 + 2 * wld.t * MyI.ConvDX

                                        LST0.Add(New Node3D With {.X = 0, .Y = -0.5 * d1})
                                        LST0.Add(New Node3D With {.X = 0, .Y = -0.5 * Dw1})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs - 0.5 * d1})

                                        wld.Path.AddRange(LST0)
                                    Case 1
                                        Dim LST0 As New List(Of Node3D)
                                        Dim Dw1 As Double = d1 + 2 * wld.t * MyI.ConvDX
                                        LST0.Add(New Node3D With {.X = 0, .Y = 0.5 * d1})
                                        LST0.Add(New Node3D With {.X = 0, .Y = 0.5 * Dw1})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs + 0.5 * d1})
                                        wld.Path.AddRange(LST0)
                                        'WSEG
                                    Case 10
                                        Dim LST0 As New List(Of Node3D)
                                        Dim HT As Double = wld.L * MyI.ConvDX * 0.5
                                        LST0.Add(New Node3D With {.X = 0, .Y = HT})
                                        LST0.Add(New Node3D With {.X = 0, .Y = -HT})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs - HT})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs + HT})
                                        wld.Path.AddRange(LST0)
                                    Case 4
                                        Dim LST0 As New List(Of Node3D)

                                        Dim HT As Double = wld.L * MyI.ConvDX * 0.5
                                        LST0.Add(New Node3D With {.X = 0, .Y = HT})
                                        LST0.Add(New Node3D With {.X = 0, .Y = -HT})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs - HT})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs + HT})
                                        wld.Path.AddRange(LST0)
                                    Case 2
                                        'FL2
                                    Case 3
                                        'FL1
                                End Select
                            Next
                        Else
                            ' A W-section that is not flat uses the same bf-based layout as the
                            ' rolled beam that is not flat.
                            Dim d1 As Double = Bm.bf / Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX

                            For Each wld In v.StrutWelds

                                Dim WSegTi As Double = wld.t * Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX
                                Dim WSegTs As Double = wld.t * Math.Sin(AngDIF) * MyI.ConvDX
                                Select Case wld.SideIndex
                                    Case 0
                                        Dim Dw1 As Double = d1 + 2 * wld.t * MyI.ConvDX
                                        Dim LST0 As New List(Of Node3D)
                                        LST0.Add(New Node3D With {.X = 0, .Y = 0.5 * Dw1})
                                        LST0.Add(New Node3D With {.X = 0, .Y = -0.5 * Dw1})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs - 0.5 * d1})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs + 0.5 * d1})
                                        wld.Path.AddRange(LST0)
                                    Case 7
                                        'both
                                        Dim LST0 As New List(Of Node3D)
                                        Dim HT As Double = wld.L * MyI.ConvDX * 0.5
                                        LST0.Add(New Node3D With {.X = 0, .Y = HT})
                                        LST0.Add(New Node3D With {.X = 0, .Y = -HT})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs - HT})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs + HT})

                                        wld.Path.AddRange(LST0)
                                    Case 1
                                        'both
                                        Dim LST0 As New List(Of Node3D)
                                        Dim HT As Double = wld.L * MyI.ConvDX * 0.5
                                        LST0.Add(New Node3D With {.X = 0, .Y = HT})
                                        LST0.Add(New Node3D With {.X = 0, .Y = -HT})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs - HT})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs + HT})

                                        wld.Path.AddRange(LST0)
                                        'WSEG
                                    Case 10
                                        Dim LST0 As New List(Of Node3D)
                                        Dim Dw1 As Double = d1 + 2 * wld.t * MyI.ConvDX
                                        LST0.Add(New Node3D With {.X = 0, .Y = 0.5 * Dw1})
                                        LST0.Add(New Node3D With {.X = 0, .Y = 0.5 * d1})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs + 0.5 * d1})
                                        wld.Path.AddRange(LST0)
                                    Case 4
                                        Dim LST0 As New List(Of Node3D)
                                        Dim Dw1 As Double = d1 + 2 * wld.t * MyI.ConvDX
                                        LST0.Add(New Node3D With {.X = 0, .Y = -0.5 * Dw1})
                                        LST0.Add(New Node3D With {.X = 0, .Y = -0.5 * d1})
                                        LST0.Add(New Node3D With {.X = WSegTi, .Y = WSegTs - 0.5 * d1})
                                        wld.Path.AddRange(LST0)
                                    Case 2
                                        'FL2
                                    Case 3
                                        'FL1
                                End Select
                            Next
                        End If
                End Select

            End If
            ' The local X axis is turned to AngRadWaler − π/2. For example, a waler at π/2 gives
            ' ang = 0, and the paths are only moved.
            Dim ang = AngRadWaler - Math.PI / 2
            For Each wld In v.StrutWelds
                ' Empty paths come from unmatched side indices or a section type other than 0, and
                ' are left untouched.
                If wld.Path.Count > 0 Then
                    ' The rotation must come before the move, because every path was built around
                    ' the local origin. Moving first would swing the points about the wrong
                    ' centre.
                    Rotate_CoordinatesMult(wld.Path, 0, 0, ang)
                    Node3D.MoveList(wld.Path, NSTR.X, NSTR.Y, NSTR.Z)
                End If
            Next


            ' ConnectorWelds is emptied for every ConnectionBeamType. It is rebuilt only when the
            ' type is 1, and stays empty for 0 and for 2 or more.
            If v.ConnectionBeamType > 0 Then
                v.ConnectorWelds.Clear()
                If v.ConnectionBeamType < 2 Then
                    Dim NoDeS As New List(Of NODE)
                    ' NoDeS(0) and NoDeS(1) are read below as the strut's start and end nodes, so
                    ' this list needs at least two entries.
                    NoDeS = S3.GetStartEndNodes(0, P33.NODES, MyI, P33.WaleSegments, False, P33, False, False)
                    ' Dist0 is the distance used below to move the anchor node away from the strut
                    ' end along the strut direction.
                    Dim Dist0 = v.ReturnDistanceForStub(MyI, S3, P33)
                    ' DTCS is half the strut's plan width, and DWle adds one connector weld size
                    ' beyond it. Each connector weld is therefore a band of weld width along the
                    ' strut face. If PlanWidth returns 12, DTCS = 6 and DWle = 6 + ConnectorWeld ×
                    ' ConvDX.
                    Dim DTCS As Double = 0.5 * S3.PlanWidth(P33)
                    Dim DWle As Double = DTCS + v.ConnectorWeld * MyI.ConvDX
                    ' Len is the stub length along local X. tw is half the connector web thickness
                    ' and is used as ±Z, which puts one set of paths on each face of the web.
                    Dim Len = v.Stub_L * MyI.ConvDX
                    Dim tw = v.ConnectorBeam.tw * MyI.ConvDX * 0.5
                    ' Rectangle on the +Y face at Z = +tw, running from X = 0 to X = Len between
                    ' DTCS and DWle.
                    Dim LST0 As New List(Of Node3D)
                    'x+
                    LST0.Add(New Node3D With {.X = 0, .Y = DTCS, .Z = tw})
                    LST0.Add(New Node3D With {.X = 0, .Y = DWle, .Z = tw})
                    LST0.Add(New Node3D With {.X = Len, .Y = DWle, .Z = tw})
                    LST0.Add(New Node3D With {.X = Len, .Y = DTCS, .Z = tw})
                    Dim Wel = New Weld
                    Wel.Path.AddRange(LST0)
                    ' Mirror rectangle on the −Y side at the same Z = +tw.
                    Dim LST1 As New List(Of Node3D)
                    '-x
                    LST1.Add(New Node3D With {.X = 0, .Y = -DTCS, .Z = tw})
                    LST1.Add(New Node3D With {.X = 0, .Y = -DWle, .Z = tw})
                    LST1.Add(New Node3D With {.X = Len, .Y = -DWle, .Z = tw})
                    LST1.Add(New Node3D With {.X = Len, .Y = -DTCS, .Z = tw})
                    Dim Wel1 = New Weld
                    Wel1.Path.AddRange(LST1)

                    ' Repeats the +Y rectangle at Z = −tw for the opposite web face.
                    Dim LST0B As New List(Of Node3D)
                    'x+
                    LST0B.Add(New Node3D With {.X = 0, .Y = DTCS, .Z = -tw})
                    LST0B.Add(New Node3D With {.X = 0, .Y = DWle, .Z = -tw})
                    LST0B.Add(New Node3D With {.X = Len, .Y = DWle, .Z = -tw})
                    LST0B.Add(New Node3D With {.X = Len, .Y = DTCS, .Z = -tw})
                    Dim WelB = New Weld
                    WelB.Path.AddRange(LST0B)
                    ' Repeats the −Y rectangle at Z = −tw.
                    Dim LST1B As New List(Of Node3D)
                    '-x
                    LST1B.Add(New Node3D With {.X = 0, .Y = -DTCS, .Z = -tw})
                    LST1B.Add(New Node3D With {.X = 0, .Y = -DWle, .Z = -tw})
                    LST1B.Add(New Node3D With {.X = Len, .Y = -DWle, .Z = -tw})
                    LST1B.Add(New Node3D With {.X = Len, .Y = -DTCS, .Z = -tw})
                    Dim Wel1B = New Weld
                    Wel1B.Path.AddRange(LST1B)

                    ' They are added in this order: +Y/+tw, −Y/+tw, +Y/−tw, −Y/−tw.
                    v.ConnectorWelds.Add(Wel)
                    v.ConnectorWelds.Add(Wel1)
                    v.ConnectorWelds.Add(WelB)
                    v.ConnectorWelds.Add(Wel1B)

                    Dim ANGSoil As Double
                    ' At the start the direction runs from the start node toward the end node.
                    ' Otherwise it runs from the end toward the start, so local +X points into the
                    ' strut from the chosen end.
                    If IsStart Then
                        ANGSoil = FindAnglefromX(NoDeS(0), NoDeS(1))
                        ' The anchor node is OffSetNodeObj applied to the start node with Dist0
                        ' and ANGSoil. Only the local list entry is replaced, not the project
                        ' node.
                        NoDeS(0) = OffSetNodeObj(NoDeS(0), Dist0, ANGSoil, 0)

                        For Each wld In v.ConnectorWelds
                            If wld.Path.Count > 0 Then
                                ' Each path is rotated to the strut direction and then moved to
                                ' the anchor node, the same rotate-then-move order used for the
                                ' strut welds.
                                Rotate_CoordinatesMult(wld.Path, 0, 0, ANGSoil)
                                Node3D.MoveList(wld.Path, NoDeS(0).X, NoDeS(0).Y, NoDeS(0).Z)
                            End If
                        Next

                    Else
                        ANGSoil = FindAnglefromX(NoDeS(1), NoDeS(0))
                        ' The same anchor placement, taken from the end node with the angle
                        ' reversed.
                        NoDeS(1) = OffSetNodeObj(NoDeS(1), Dist0, ANGSoil, 0)

                        For Each wld In v.ConnectorWelds
                            If wld.Path.Count > 0 Then
                                Rotate_CoordinatesMult(wld.Path, 0, 0, ANGSoil)
                                Node3D.MoveList(wld.Path, NoDeS(1).X, NoDeS(1).Y, NoDeS(1).Z)
                            End If
                        Next

                    End If
                End If
            Else
                v.ConnectorWelds.Clear()
            End If
            ' Base plate welds are handled last. They get the same IsStart flag and waler angle,
            ' plus the plate node NODEPL.
            SetBasePlateWeldsAndPaths(v, S3, WSEG, P33.WaleSections, IsStart, AngRadWaler, MyI, NODEPL, P33.BearingPlates)

        End Sub

    End Class

End Module

' Works out how strip loads, footings and point loads bear on the slices of a sliding surface, for
' the load case MyN. Qy_StripLoad clips one linearly varying surcharge to a slice's x-range, or to
' its outline, and returns the trapezoid resultant times LF; it also hands the clipped end
' intensities back through q1Z and q2Z. Qy_footings and Qy_PointLoad work out loads per slice and
' add them to each slice's QsurY. Because they add to QsurY and never reset it, repeated calls
' stack their loads.
Partial Module MOD_SlopeStabl

#Region "Class Sliding_Surface"

    Partial Public Class SlidingSurface

        ''' <summary>
        ''' Vandosi erchet strip surcharge
        ''' </summary>
        ''' <remarks>S.Qy_StripLoad. paeri cafa Qy-s gamomtvleli moduli, rac SUR striponi erchetshi modis.xs1-dan xs2-mde</remarks>
        Public Function Qy_StripLoad(ByRef MyN As Integer _
                                       , ByRef SUR As Surcharge _
                                       , ByRef xs1 As Double _
                                       , ByRef ys1 As Double _
                                       , ByRef xs2 As Double _
                                       , ByRef ys2 As Double _
                                       , ByRef yt1 As Double _
                                       , ByRef yt2 As Double _
                                       , ByRef DS As DesignSection _
                                       , ByRef q1Z As Double _
                                       , ByRef q2Z As Double _
                                       , ByRef LF As Double _
                                       , ByRef P3 As Project3D_Deep _
                                       ) As Double
            Dim x1, x2, Z, Z1, Z2 As Double
            Dim Qy As Double = 0
            Dim b1, b2, k1, k2, dx, dz As Double
            ' Index of the last boundary point stored: -1 means none, 0 means one, 1 means two.
            ' Collection stops at two points, which fit the two-element arrays below.
            Dim MyDiscreetPoint As Double = -1
            Dim dYY1(1), dZZ1(1), dlength(1), dQy(1) As Double


            ' An inactive load for case MyN skips every branch, so Qy stays 0 and the result is 0.
            If SUR.IsActive(MyN) = True Then
                If SUR.IsSurface = True Then

                    ' Both ends left of xs1, or both right of xs2, means the load misses this
                    ' x-range.
                    If SUR.x(0) < xs1 And SUR.x(1) < xs1 Then GoTo ExitFunction
                    If SUR.x(0) > xs2 And SUR.x(1) > xs2 Then GoTo ExitFunction

                    ' Intensity change per unit x, used to interpolate Qz at the clipped ends.
                    Z = (SUR.Qz(1, MyN) - SUR.Qz(0, MyN)) / (SUR.x(1) - SUR.x(0))
                    Z2 = (SUR.z(1, MyN) - SUR.z(0, MyN)) / (SUR.x(1) - SUR.x(0))

                    ' The load spans the whole range, so both ends are clipped to xs1 and xs2.
                    ' Example: x=(0,10), Qz=(10,20), xs1=2 and xs2=4 give q1Z=12 and q2Z=14.
                    If SUR.x(0) < SUR.x(1) AndAlso (SUR.x(0) < xs1 And SUR.x(1) > xs2) Then
                        x1 = xs1
                        q1Z = (SUR.Qz(0, MyN) + Z * (x1 - SUR.x(0)))
                        x2 = xs2
                        q2Z = (SUR.Qz(0, MyN) + Z * (x2 - SUR.x(0)))
                    ElseIf SUR.x(0) >= SUR.x(1) AndAlso (SUR.x(1) < xs1 And SUR.x(0) > xs2) Then
                        x1 = xs1
                        q1Z = (SUR.Qz(0, MyN) + Z * (x1 - SUR.x(0)))
                        x2 = xs2
                        q2Z = (SUR.Qz(0, MyN) + Z * (x2 - SUR.x(0)))
                    ElseIf SUR.x(0) >= xs1 And SUR.x(0) <= xs2 Then
                        x1 = SUR.x(0)
                        q1Z = (SUR.Qz(0, MyN))
                        If SUR.x(1) >= xs1 And SUR.x(1) <= xs2 Then
                            x2 = SUR.x(1)
                            q2Z = (SUR.Qz(1, MyN))
                        ElseIf SUR.x(1) > xs2 Then
                            x2 = xs2
                            q2Z = q1Z + Z * (x2 - x1)
                        ElseIf (SUR.x(1) < xs1) Then
                            x2 = xs1
                            q2Z = q1Z + Z * (x2 - x1)
                        End If
                    ElseIf SUR.x(1) >= xs1 And SUR.x(1) <= xs2 Then
                        x2 = SUR.x(1)
                        q2Z = (SUR.Qz(1, MyN))
                        If (SUR.x(0) > xs2) Then
                            x1 = xs2
                            q1Z = q2Z + Z * (x1 - x2)
                        ElseIf (SUR.x(0)) < xs1 Then
                            x1 = xs1
                            q1Z = q2Z + Z * (x1 - x2)
                        End If
                    Else
                        GoTo ExitFunction
                    End If


                    ' The load acts along the ground line, so its length comes from ground heights
                    ' at the clipped ends, not from the horizontal span alone.
                    Z1 = Y_SurfaceGeneral(MyN, x1, DS, P3)
                    Z2 = Y_SurfaceGeneral(MyN, x2, DS, P3)
                    dx = x1 - x2
                    dz = Z1 - Z2
                    k1 = q1Z
                    k2 = q2Z
                    dlength(0) = System.Math.Sqrt(dz ^ 2 + dx ^ 2)
                    ' Trapezoid resultant. With q=12 and 14 on flat ground 2 long this gives 26
                    ' before LF.
                    Qy = (k1 + k2) * dlength(0) / 2

                ElseIf SUR.IsSurface = False Then
                    ' The slice is bounded by vertical lines at xs1 and xs2, a top line from yt1
                    ' to yt2 and a bottom line from ys1 to ys2; k1 and k2 are the slopes of the
                    ' top and bottom lines.
                    k1 = (yt2 - yt1) / (xs2 - xs1)
                    k2 = (ys2 - ys1) / (xs2 - xs1)

                    ' A vertical load segment has no x-extent, so it is clipped in z against the
                    ' top (b1) and bottom (b2) of the slice at that x, and intensity is
                    ' interpolated per unit z.
                    If SUR.x(0) = SUR.x(1) Then
                        Z1 = SUR.Qz(1, MyN) - SUR.Qz(0, MyN)
                        Z2 = SUR.z(1, MyN) - SUR.z(0, MyN)

                        Z = Z1 / Z2
                        b1 = yt1 + k1 * (SUR.x(0) - xs1)
                        b2 = ys1 + k2 * (SUR.x(0) - xs1)

                        If xs1 <= SUR.x(0) And SUR.x(0) <= xs2 Then

                            ' The whole segment lies above the top or below the bottom, so nothing
                            ' acts on the slice.
                            If (SUR.z(0, MyN) >= b1) And (SUR.z(1, MyN) >= b1) Then
                                Qy = 0
                                GoTo ExitFunction
                            End If
                            If SUR.z(0, MyN) <= b2 And SUR.z(1, MyN) <= b2 Then
                                Qy = 0
                                GoTo ExitFunction
                            End If
                            If b2 <= SUR.z(0, MyN) And SUR.z(0, MyN) <= b1 Then

                                If b2 <= SUR.z(1, MyN) And SUR.z(1, MyN) <= b1 Then
                                    ' Both ends lie inside the slice, so the full trapezoid over
                                    ' the vertical length is used.
                                    Qy = Math.Abs(SUR.z(0, MyN) - SUR.z(1, MyN)) * (SUR.Qz(0, MyN) + SUR.Qz(1, MyN)) / 2
                                    GoTo ExitFunction
                                Else

                                    ' The x(0) end is inside and the other end runs past the top
                                    ' or the bottom; the segment is cut at b1 or b2.
                                    If SUR.z(1, MyN) > b1 Then
                                        q2Z = Z * (b1 - SUR.z(0, MyN)) + SUR.Qz(0, MyN)
                                        Qy = (SUR.Qz(0, MyN) + q2Z) * Math.Abs(b1 - SUR.z(0, MyN)) / 2
                                        GoTo ExitFunction
                                    ElseIf SUR.z(1, MyN) < b2 Then
                                        q2Z = Z * (b2 - SUR.z(0, MyN)) + SUR.Qz(0, MyN)
                                        Qy = (SUR.Qz(0, MyN) + q2Z) * Math.Abs(b2 - SUR.z(0, MyN)) / 2
                                        GoTo ExitFunction
                                    End If


                                End If

                            End If


                            ' Reached only when the x(0) end is outside [b2,b1]; the x(1) end
                            ' keeps its own intensity unless it is also cut.
                            q2Z = SUR.Qz(1, MyN)


                            ' The x(0) end lies above the top. It is cut at b1, and also at b2 if
                            ' the segment passes right through the slice.
                            If SUR.z(0, MyN) > b1 Then
                                q1Z = Z * (b1 - SUR.z(0, MyN)) + SUR.Qz(0, MyN)
                                If SUR.z(1, MyN) < b2 Then
                                    q2Z = Z * (b2 - SUR.z(0, MyN)) + SUR.Qz(0, MyN)
                                    Qy = (q1Z + q2Z) * Math.Abs(b1 - b2) / 2
                                    GoTo ExitFunction
                                End If
                                Qy = (q1Z + q2Z) * Math.Abs(b1 - SUR.z(1, MyN)) / 2
                                GoTo ExitFunction
                            End If


                            ' Mirror case: the x(0) end lies below the bottom.
                            If SUR.z(0, MyN) < b2 Then
                                q1Z = Z * (b2 - SUR.z(0, MyN)) + SUR.Qz(0, MyN)
                                If SUR.z(1, MyN) > b1 Then
                                    q2Z = Z * (b1 - SUR.z(0, MyN)) + SUR.Qz(0, MyN)
                                    Qy = (q1Z + q2Z) * Math.Abs(b1 - b2) / 2
                                    GoTo ExitFunction
                                End If
                                Qy = (q1Z + q2Z) * Math.Abs(b2 - SUR.z(1, MyN)) / 2
                                GoTo ExitFunction
                            End If

                        End If



                    End If

                    ' General sloping segment: intensity is interpolated per unit x from the x(0)
                    ' end.
                    Z = (SUR.Qz(1, MyN) - SUR.Qz(0, MyN)) / (SUR.x(1) - SUR.x(0))
                    Z2 = (SUR.z(1, MyN) - SUR.z(0, MyN)) / (SUR.x(1) - SUR.x(0))

                    Dim CX1, CY1 As Double
                    ' Top and bottom heights at the x(0) end's x, used to test whether that
                    ' endpoint lies inside the slice.
                    b1 = yt1 + k1 * (SUR.x(0) - xs1)
                    b2 = ys1 + k2 * (SUR.x(0) - xs1)

                    If xs1 <= SUR.x(0) And SUR.x(0) <= xs2 Then
                        If SUR.z(0, MyN) <= b1 And SUR.z(0, MyN) >= b2 Then
                            MyDiscreetPoint += 1
                            dYY1(MyDiscreetPoint) = SUR.x(0)
                            dZZ1(MyDiscreetPoint) = SUR.z(0, MyN)
                            If MyDiscreetPoint = 1 Then GoTo MakeQY
                        End If
                    End If

                    ' Heights recomputed at the x(1) end's x for the same test.
                    b1 = yt1 + k1 * (SUR.x(1) - xs1)
                    b2 = ys1 + k2 * (SUR.x(1) - xs1)
                    If xs1 <= SUR.x(1) And SUR.x(1) <= xs2 Then
                        If SUR.z(1, MyN) <= b1 And SUR.z(1, MyN) >= b2 Then
                            MyDiscreetPoint += 1
                            dYY1(MyDiscreetPoint) = SUR.x(1)
                            dZZ1(MyDiscreetPoint) = SUR.z(1, MyN)
                            If MyDiscreetPoint = 1 Then GoTo MakeQY
                        End If
                    End If


                    ' The left side, right side, top and bottom are tested in turn for crossings
                    ' with the load segment; each reported crossing point (CX1, CY1) adds a point
                    ' until two are found.
                    If LineSegmentsIntesect(xs1, ys1, xs1, yt1, SUR.x(0), SUR.z(0, MyN), SUR.x(1), SUR.z(1, MyN), CX1, CY1) = True Then
                        MyDiscreetPoint += 1
                        dYY1(MyDiscreetPoint) = CX1
                        dZZ1(MyDiscreetPoint) = CY1
                        If MyDiscreetPoint = 1 Then GoTo MakeQY
                    End If

                    If LineSegmentsIntesect(xs2, ys2, xs2, yt2, SUR.x(0), SUR.z(0, MyN), SUR.x(1), SUR.z(1, MyN), CX1, CY1) = True Then
                        MyDiscreetPoint += 1
                        dYY1(MyDiscreetPoint) = CX1
                        dZZ1(MyDiscreetPoint) = CY1
                        If MyDiscreetPoint = 1 Then GoTo MakeQY
                    End If

                    If LineSegmentsIntesect(xs1, yt1, xs2, yt2, SUR.x(0), SUR.z(0, MyN), SUR.x(1), SUR.z(1, MyN), CX1, CY1) = True Then
                        MyDiscreetPoint += 1
                        dYY1(MyDiscreetPoint) = CX1
                        dZZ1(MyDiscreetPoint) = CY1
                        If MyDiscreetPoint = 1 Then GoTo MakeQY
                    End If


                    If LineSegmentsIntesect(xs1, ys1, xs2, ys2, SUR.x(0), SUR.z(0, MyN), SUR.x(1), SUR.z(1, MyN), CX1, CY1) = True Then
                        MyDiscreetPoint += 1
                        dYY1(MyDiscreetPoint) = CX1
                        dZZ1(MyDiscreetPoint) = CY1
                        If MyDiscreetPoint = 1 Then GoTo MakeQY
                    End If
                    ' Fewer than two points were found, so the segment does not pass through the
                    ' slice.
                    Qy = 0
                    GoTo ExitFunction

MakeQY:
                    ' Intensity at each point comes from its x alone, and the resultant is the
                    ' trapezoid over the true length between the two points.
                    If MyDiscreetPoint = 1 Then
                        dQy(0) = (SUR.Qz(0, MyN) + Z * (dYY1(0) - SUR.x(0)))
                        dQy(1) = (SUR.Qz(0, MyN) + Z * (dYY1(1) - SUR.x(0)))
                        dx = dYY1(0) - dYY1(1)
                        dz = dZZ1(0) - dZZ1(1)
                        dlength(0) = System.Math.Sqrt(dx ^ 2 + dz ^ 2)
                        Qy = dlength(0) * (dQy(0) + dQy(1)) / 2
                    End If
                End If


            End If

ExitFunction:
            ' Every path ends here, so LF scales each nonzero result; a zero result stays zero.
            Return Qy * LF
        End Function


        Public Sub Qy_footings(ByRef MyN As Integer _
                           , ByRef S As SlidingSurface _
                           , ByRef DS As DesignSection _
                            , ByRef F1 As List(Of Footing) _
                                   , ByRef y1 As Double _
                                   , ByRef y2 As Double _
                                   , ByVal ModifyToLinear As Boolean _
                                , ByRef DRSide As Integer _
                                , ByRef tempUserCode As General_SoilCode _
                            , ByRef SoilCase1 As Integer _
                            , ByRef UseStandardFactorB As Boolean _
                            , ByRef StandardFactor As Double _
                            , ByRef UseSoilCode As Boolean _
                                   , ByRef SLP As SlopePoint _
                                  , ByRef P3 As Project3D_Deep _
                                   )
            ' With no footings the slices are left unchanged.
            If F1.Count = 0 Then Exit Sub
            Dim dummy22 As String
            Dim i, j, r As Integer
            Dim LoadF As Double = 1


            ' dy holds one running total per slice, summed over all footings before any slice is
            ' touched.
            r = S.Slices.GetUpperBound(0)
            Dim dy(r) As Double

            For j = 0 To F1.Count - 1
                dummy22 = ""
                ' Each footing's own load factor, for this case and soil setting, scales its
                ' contribution to every slice.
                LoadF = LoadFactorSlope_Footing(MyN, F1(j), j, DS, UseSoilCode, tempUserCode _
                                                , SoilCase1, dummy22 _
                                                 , DRSide, UseStandardFactorB _
                                                 , StandardFactor, SLP.X, SLP.Y)
                For i = 0 To r
                    ' An exception for one footing and slice is dropped, so that pair adds nothing
                    ' and the loop goes on.
                    Try
                        dy(i) = dy(i) + LoadF * P_FootingWithinSlice(F1(j), MyN, y1, y2, S.Slices(i).Xs1, S.Slices(i).Xs2, DS, S.Slices(i).Zs1, S.Slices(i).Zs2, P3)
                    Catch ex As Exception
                    End Try
                Next
            Next
            ' Dividing by the y-width turns the summed footing loads into load per unit length
            ' along y.
            If ModifyToLinear = True Then
                For i = 0 To r
                    dy(i) = dy(i) / (Math.Abs(y2 - y1))
                Next

            End If


            ' Added to any existing QsurY, so loads from other routines are kept.
            For i = 0 To r
                S.Slices(i).QsurY += dy(i)
            Next


        End Sub


        Public Sub Qy_PointLoad(ByRef MyN1 As Integer, ByRef L As PointLoad, ByRef S As SlidingSurface, ByRef DS As DesignSection, ByRef LF As Double, ByRef yMin As Double, ByRef Ymax As Double, ByRef P3 As Project3D_Deep)
            ' The case index is capped at the last entry of IsActive, so a higher MyN1 falls back
            ' to that last case for IsActive, Z and Pz.
            Dim MyN As Integer = Math.Min(MyN1, L.IsActive.GetUpperBound(0))
            If L.IsActive(MyN) = False Then Exit Sub
            ' Loads outside the y-range [yMin, Ymax] do not act on this section.
            If L.Y < yMin Or L.Y > Ymax Then Exit Sub
            Dim Z1, Z2 As Double
            Dim j As Integer

            For j = 0 To S.Slices.GetUpperBound(0)
                ' The half-open test [Xs1, Xs2) gives a load on a shared slice edge to the
                ' right-hand slice only.
                If L.X >= S.Slices(j).Xs1 And L.X < S.Slices(j).Xs2 Then
                    Z1 = Y_SurfaceGeneral(MyN, L.X, DS, P3)
                    ' Height of the slice base under the load, interpolated linearly between Zs1
                    ' and Zs2.
                    Z2 = (S.Slices(j).Zs2 - S.Slices(j).Zs1) / S.Slices(j).DX * (L.X - S.Slices(j).Xs1) + S.Slices(j).Zs1

                    ' The load counts only if its point lies between the base and the ground
                    ' surface.
                    If Z1 >= L.Z(MyN) And L.Z(MyN) >= Z2 Then
                        ' The point load is spread over the y-width; for example Pz=100, LF=1.5
                        ' and a width of 3 add 50. Only the first matching slice receives it.
                        S.Slices(j).QsurY += L.Pz(MyN) * LF / Math.Abs(Ymax - yMin)
                        Exit Sub
                    End If
                End If
            Next
        End Sub

    End Class

#End Region

End Module

' Works out how strip surcharge loads act on one slope stability slice, and where the forces
' between neighbouring slices sit. A surcharge line is clipped to the part of it that lies within
' the slice's x range and between its top and base lines; the load values at the two clipped ends
' are scaled by the load factor and passed on to Surcharge_GenerateMomentsForcesXYToSlice.
' GenerateNormalStresses spreads the base normal force N and shear tB along the base, and turns
' the side forces into per-height values. IntersliceForceLocation uses a moment balance about a
' base point to place the thrust line on one side, chosen by DR_Side.
Partial Module MOD_SlopeStabl
    Partial Public Class SlopeSlice

        ''' <summary>
        ''' Clips surcharge MyS, using profile MyN, to the slice and finds end points A and B with
        ''' their Qx and Qz loads. It exits early when the surcharge misses the slice, belongs to
        ''' another wall, or its clipped part cannot be found. A vertical surcharge line (equal x
        ''' ends) is clipped by its z values. A sloping line is clipped first in x and then against
        ''' the top and base lines.
        ''' </summary>
        Public Sub Surcharge_GenerateMFXonSlice(ByRef MyS As MOD_StripSurcharges.Surcharge, ByRef MyN As Integer, ByRef DR_Side As Integer, ByRef MyLF As Double, ByRef GenerateMomentOnSliceB As Boolean, ByRef OptionAddVerticalToSliceB As Boolean)
            ' The x ranges overlap. Touching ends count, so a surcharge from 0 to 2 still reaches
            ' a slice from 2 to 4.
            If MyS.x(0) <= Xs2 And MyS.x(1) >= Xs1 Then
                Dim A_x As Double
                Dim B_x As Double
                Dim A_z As Double
                Dim B_z As Double

                Dim A_Qx As Double
                Dim B_Qx As Double
                Dim A_Qz As Double
                Dim B_Qz As Double

                If MyS.x(0) = MyS.x(1) Then
                    ' A negative WallIndex applies the vertical surcharge to any slice; otherwise
                    ' only a slice with the same WallIndex takes it.
                    If MyS.WallIndex >= 0 Then
                        If WallIndex <> MyS.WallIndex Then
                            Exit Sub
                        End If
                    End If

                    A_x = MyS.x(0)

                    Dim A_z_top As Double
                    Dim A_z_last As Double
                    ' Heights of the slice top and base at the surcharge's x, used as the clip
                    ' limits for its z range.
                    A_z_top = Mod_Math.Find_VALinBetweenX(A_x, Xs1, ZT1, Xs2, ZT2)
                    A_z_last = Mod_Math.Find_VALinBetweenX(A_x, Xs1, Zs1, Xs2, Zs2)

                    A_z = MyS.z(0, MyN)
                    B_x = A_x
                    B_z = MyS.z(1, MyN)

                    Dim A_in As Boolean
                    Dim B_in As Boolean
                    A_in = PointInSlice(A_x, A_z)
                    B_in = PointInSlice(B_x, B_z)

                    If A_in And B_in Then
                        A_Qx = MyS.Qx(0, MyN)
                        B_Qx = MyS.Qx(1, MyN)

                        A_Qz = MyS.Qz(0, MyN)
                        B_Qz = MyS.Qz(1, MyN)

                    ElseIf (A_in = False) And (B_in = True) Then
                        ' End A is outside the slice, so it moves to the top height if it lies
                        ' above it, otherwise to the base height. Its loads are interpolated by z
                        ' along the surcharge.
                        If A_z > A_z_top Then
                            A_Qx = Mod_Math.Find_VALinBetweenX(A_z_top, MyS.z(0, MyN), MyS.Qx(0, MyN), MyS.z(1, MyN), MyS.Qx(1, MyN))
                            A_Qz = Mod_Math.Find_VALinBetweenX(A_z_top, MyS.z(0, MyN), MyS.Qz(0, MyN), MyS.z(1, MyN), MyS.Qz(1, MyN))
                            A_z = A_z_top
                        Else
                            A_Qx = Mod_Math.Find_VALinBetweenX(A_z_last, MyS.z(0, MyN), MyS.Qx(0, MyN), MyS.z(1, MyN), MyS.Qx(1, MyN))
                            A_Qz = Mod_Math.Find_VALinBetweenX(A_z_last, MyS.z(0, MyN), MyS.Qz(0, MyN), MyS.z(1, MyN), MyS.Qz(1, MyN))
                            A_z = A_z_last
                        End If

                    ElseIf (A_in = True) And (B_in = False) Then
                        ' A_z_top and A_z_last also serve for end B, since both ends of a vertical
                        ' line share one x.
                        If B_z > A_z_top Then
                            B_Qx = Mod_Math.Find_VALinBetweenX(A_z_top, MyS.z(0, MyN), MyS.Qx(0, MyN), MyS.z(1, MyN), MyS.Qx(1, MyN))
                            B_Qz = Mod_Math.Find_VALinBetweenX(A_z_top, MyS.z(0, MyN), MyS.Qz(0, MyN), MyS.z(1, MyN), MyS.Qz(1, MyN))
                            B_z = A_z_top
                        Else
                            B_Qx = Mod_Math.Find_VALinBetweenX(A_z_last, MyS.z(0, MyN), MyS.Qx(0, MyN), MyS.z(1, MyN), MyS.Qx(1, MyN))
                            B_Qz = Mod_Math.Find_VALinBetweenX(A_z_last, MyS.z(0, MyN), MyS.Qz(0, MyN), MyS.z(1, MyN), MyS.Qz(1, MyN))
                            B_z = A_z_last
                        End If
                    Else
                        ' Both ends lie on the same side outside the slice, so nothing reaches it.
                        ' Otherwise the line spans the slice: A goes to the base and B to the top.
                        If (A_z > A_z_top And B_z > A_z_top) OrElse (A_z < A_z_last And B_z < A_z_last) Then
                            Exit Sub
                        Else
                            'do prierezu
                            A_Qx = Mod_Math.Find_VALinBetweenX(A_z_last, MyS.z(0, MyN), MyS.Qx(0, MyN), MyS.z(1, MyN), MyS.Qx(1, MyN))
                            A_Qz = Mod_Math.Find_VALinBetweenX(A_z_last, MyS.z(0, MyN), MyS.Qz(0, MyN), MyS.z(1, MyN), MyS.Qz(1, MyN))
                            A_z = A_z_last

                            'od prierezu
                            B_Qx = Mod_Math.Find_VALinBetweenX(A_z_top, MyS.z(0, MyN), MyS.Qx(0, MyN), MyS.z(1, MyN), MyS.Qx(1, MyN))
                            B_Qz = Mod_Math.Find_VALinBetweenX(A_z_top, MyS.z(0, MyN), MyS.Qz(0, MyN), MyS.z(1, MyN), MyS.Qz(1, MyN))
                            B_z = A_z_top
                        End If
                    End If
                Else
                    ' Keeps only the overlap in x. For a surcharge from 0 to 6 on a slice from 2
                    ' to 4, A_x = 2 and B_x = 4.
                    A_x = Math.Max(Xs1, MyS.x(0))
                    B_x = Math.Min(Xs2, MyS.x(1))
                    ' A surface surcharge lies on the slice top, so its z values come from the top
                    ' line and need no in-slice test.
                    If MyS.IsSurface Then
                        A_z = Mod_Math.Find_VALinBetweenX(A_x, Xs1, ZT1, Xs2, ZT2)
                        B_z = Mod_Math.Find_VALinBetweenX(B_x, Xs1, ZT1, Xs2, ZT2)

                        A_Qx = Mod_Math.Find_VALinBetweenX(A_x, MyS.x(0), MyS.Qx(0, MyN), MyS.x(1), MyS.Qx(1, MyN))
                        B_Qx = Mod_Math.Find_VALinBetweenX(B_x, MyS.x(0), MyS.Qx(0, MyN), MyS.x(1), MyS.Qx(1, MyN))
                        A_Qz = Mod_Math.Find_VALinBetweenX(A_x, MyS.x(0), MyS.Qz(0, MyN), MyS.x(1), MyS.Qz(1, MyN))
                        B_Qz = Mod_Math.Find_VALinBetweenX(B_x, MyS.x(0), MyS.Qz(0, MyN), MyS.x(1), MyS.Qz(1, MyN))

                    Else
                        A_z = Mod_Math.Find_VALinBetweenX(A_x, MyS.x(0), MyS.z(0, MyN), MyS.x(1), MyS.z(1, MyN))
                        B_z = Mod_Math.Find_VALinBetweenX(B_x, MyS.x(0), MyS.z(0, MyN), MyS.x(1), MyS.z(1, MyN))

                        Dim A_in As Boolean
                        Dim B_in As Boolean
                        A_in = PointInSlice(A_x, A_z)
                        B_in = PointInSlice(B_x, B_z)

                        ' A load line lying wholly inside the slice takes its loads at the clipped ends.
                        If A_in And B_in Then
                            A_Qx = Mod_Math.Find_VALinBetweenX(A_x, MyS.x(0), MyS.Qx(0, MyN), MyS.x(1), MyS.Qx(1, MyN))
                            B_Qx = Mod_Math.Find_VALinBetweenX(B_x, MyS.x(0), MyS.Qx(0, MyN), MyS.x(1), MyS.Qx(1, MyN))
                            A_Qz = Mod_Math.Find_VALinBetweenX(A_x, MyS.x(0), MyS.Qz(0, MyN), MyS.x(1), MyS.Qz(1, MyN))
                            B_Qz = Mod_Math.Find_VALinBetweenX(B_x, MyS.x(0), MyS.Qz(0, MyN), MyS.x(1), MyS.Qz(1, MyN))
                        ElseIf (Not A_in) And B_in Then
                            Dim A_zTop As Double
                            Dim A_zBase As Double
                            Dim A_xCut As Double
                            Dim A_zCut As Double
                            A_zTop = Mod_Math.Find_VALinBetweenX(A_x, Xs1, ZT1, Xs2, ZT2)
                            A_zBase = Mod_Math.Find_VALinBetweenX(A_x, Xs1, Zs1, Xs2, Zs2)
                            If A_z > A_zTop Then
                                ' A is above the top, so A is replaced by the point where the
                                ' surcharge crosses the top line. The method exits if there is no
                                ' crossing.
                                If Not Mod_Math.LineSegmentsIntesect(A_x, A_z, B_x, B_z, Xs1, ZT1, Xs2, ZT2, A_xCut, A_zCut) Then
                                    Exit Sub
                                End If
                                A_Qx = Mod_Math.Find_VALinBetweenX(A_xCut, MyS.x(0), MyS.Qx(0, MyN), MyS.x(1), MyS.Qx(1, MyN))
                                A_Qz = Mod_Math.Find_VALinBetweenX(A_xCut, MyS.x(0), MyS.Qz(0, MyN), MyS.x(1), MyS.Qz(1, MyN))
                                A_x = A_xCut
                                A_z = A_zCut
                            Else
                                ' Reached when A is not above the top. A must then be below the
                                ' base and the surcharge must cross the base line, or the method
                                ' exits.
                                If Not (A_z < A_zBase) OrElse Not Mod_Math.LineSegmentsIntesect(A_x, A_z, B_x, B_z, Xs1, Zs1, Xs2, Zs2, A_xCut, A_zCut) Then
                                    Exit Sub
                                End If
                                A_Qx = Mod_Math.Find_VALinBetweenX(A_xCut, MyS.x(0), MyS.Qx(0, MyN), MyS.x(1), MyS.Qx(1, MyN))
                                A_Qz = Mod_Math.Find_VALinBetweenX(A_xCut, MyS.x(0), MyS.Qz(0, MyN), MyS.x(1), MyS.Qz(1, MyN))
                                A_x = A_xCut
                                A_z = A_zCut
                            End If
                        ElseIf A_in And (Not B_in) Then
                            Dim B_zTop As Double
                            Dim B_zBase As Double
                            Dim B_xCut As Double
                            Dim B_zCut As Double
                            B_zTop = Mod_Math.Find_VALinBetweenX(B_x, Xs1, ZT1, Xs2, ZT2)
                            B_zBase = Mod_Math.Find_VALinBetweenX(B_x, Xs1, Zs1, Xs2, Zs2)
                            If B_z > B_zTop Then
                                If Not Mod_Math.LineSegmentsIntesect(A_x, A_z, B_x, B_z, Xs1, ZT1, Xs2, ZT2, B_xCut, B_zCut) Then
                                    Exit Sub
                                End If
                                B_Qx = Mod_Math.Find_VALinBetweenX(B_xCut, MyS.x(0), MyS.Qx(0, MyN), MyS.x(1), MyS.Qx(1, MyN))
                                B_Qz = Mod_Math.Find_VALinBetweenX(B_xCut, MyS.x(0), MyS.Qz(0, MyN), MyS.x(1), MyS.Qz(1, MyN))
                                B_x = B_xCut
                                B_z = B_zCut
                            Else
                                If Not (B_z < B_zBase) OrElse Not Mod_Math.LineSegmentsIntesect(A_x, A_z, B_x, B_z, Xs1, Zs1, Xs2, Zs2, B_xCut, B_zCut) Then
                                    Exit Sub
                                End If
                                B_Qx = Mod_Math.Find_VALinBetweenX(B_xCut, MyS.x(0), MyS.Qx(0, MyN), MyS.x(1), MyS.Qx(1, MyN))
                                B_Qz = Mod_Math.Find_VALinBetweenX(B_xCut, MyS.x(0), MyS.Qz(0, MyN), MyS.x(1), MyS.Qz(1, MyN))
                                B_x = B_xCut
                                B_z = B_zCut
                            End If
                        Else
                            Dim Top_xCut As Double
                            Dim Top_zCut As Double
                            Dim Base_xCut As Double
                            Dim Base_zCut As Double
                            Dim TopCut As Double
                            Dim BaseCut As Double
                            ' CDbl of a Boolean gives -1 for True and 0 for False, so a zero here
                            ' means that line is not crossed.
                            TopCut = CDbl(Mod_Math.LineSegmentsIntesect(MyS.x(0), MyS.z(0, MyN), MyS.x(1), MyS.z(1, MyN), Xs1, ZT1, Xs2, ZT2, Top_xCut, Top_zCut))
                            BaseCut = CDbl(Mod_Math.LineSegmentsIntesect(MyS.x(0), MyS.z(0, MyN), MyS.x(1), MyS.z(1, MyN), Xs1, Zs1, Xs2, Zs2, Base_xCut, Base_zCut))
                            If TopCut = 0 Or BaseCut = 0 Then
                                Exit Sub
                            End If

                            ' With both ends outside, the line must cross both the top and the
                            ' base. A becomes the top crossing and B the base crossing.
                            A_x = Top_xCut
                            A_z = Top_zCut
                            A_Qx = Mod_Math.Find_VALinBetweenX(A_x, MyS.x(0), MyS.Qx(0, MyN), MyS.x(1), MyS.Qx(1, MyN))
                            A_Qz = Mod_Math.Find_VALinBetweenX(A_x, MyS.x(0), MyS.Qz(0, MyN), MyS.x(1), MyS.Qz(1, MyN))

                            B_x = Base_xCut
                            B_z = Base_zCut
                            B_Qx = Mod_Math.Find_VALinBetweenX(B_x, MyS.x(0), MyS.Qx(0, MyN), MyS.x(1), MyS.Qx(1, MyN))
                            B_Qz = Mod_Math.Find_VALinBetweenX(B_x, MyS.x(0), MyS.Qz(0, MyN), MyS.x(1), MyS.Qz(1, MyN))
                        End If
                    End If
                End If

                ' Applies the load factor to all four end loads before they are turned into slice
                ' forces and moments.
                A_Qx *= MyLF
                B_Qx *= MyLF
                A_Qz *= MyLF
                B_Qz *= MyLF

                Surcharge_GenerateMomentsForcesXYToSlice(A_Qx, A_Qz, A_x, A_z, B_Qx, B_Qz, B_x, B_z, DR_Side, GenerateMomentOnSliceB, OptionAddVerticalToSliceB)
            End If
        End Sub

        ''' <summary>
        ''' Turns the base normal force N into end stresses in the ratio sveL to sveR, with mean N /
        ''' L. Example: N = 100, L = 5, sveL = 30, sveR = 10 gives sveAv = 20, Nsigma1 = 30 and
        ''' Nsigma2 = 10. When sveAv is zero, the base stresses are left unchanged.
        ''' </summary>
        Public Sub GenerateNormalStresses(ByRef MyFS As Double)
            Dim a1 As Double
            Dim sveAv As Double
            sveAv = (sveL + sveR) * 0.5
            If sveAv <> 0 Then
                a1 = N / L
                Nsigma1 = a1 * sveL / sveAv
                Nsigma2 = a1 * sveR / sveAv

                Dim TauAvCurb As Double
                TauAvCurb = tB / L

                ' Shear at each base end is strength divided by MyFS, where strength is normal
                ' stress times the tangent of FR plus c.
                tBase1 = (Nsigma1 * Math.Tan(FR1) + c1) / MyFS
                tBase2 = (Nsigma2 * Math.Tan(FR2) + c2) / MyFS

                Dim a3 As Double
                a3 = 0.5 * (tBase1 + tBase2)

                ' Scales both end shears by the same ratio so their mean equals tB / L while their
                ' ratio stays the same. If a3 is zero, the shears are left unscaled.
                If TauAvCurb <> a3 And a3 <> 0 Then
                    tBase1 *= TauAvCurb / a3
                    tBase2 *= TauAvCurb / a3
                End If

            End If

            ' A side is handled only when it has positive height. This avoids division by zero;
            ' otherwise the previous tSideL and eSideL are kept.
            If Zs1 < ZT1 Then
                tSideL = -DR_Side * TL / (ZT1 - Zs1)
                ' A stress growing linearly from zero with total force E over height h has
                ' gradient 2E / h squared. For EiL = 50 and h = 5, the gradient is 4.
                eSideL = 2 * EiL / (ZT1 - Zs1) ^ 2
            End If

            If Zs2 < ZT2 Then
                tSideR = DR_Side * TR / (ZT2 - Zs2)
                eSideR = 2 * EiR / (ZT2 - Zs2) ^ 2
            End If
        End Sub

        ''' <summary>
        ''' Finds the height of the interslice force on the side set by DR_Side. It takes moments
        ''' about a base point, using Zfirst as the height of the force on the opposite side, then
        ''' keeps the result inside a band of the side height.
        ''' </summary>
        Public Sub IntersliceForceLocation(ByRef Zfirst As Double, ByRef BaseReactOnMiddleThird As Boolean, ByVal DR_Side As Integer)

            Dim zbase As Double
            Dim xbase As Double
            Dim X_2 As Double
            Dim X_1 As Double
            Dim H As Double
            zbase = 0.5 * (Zs1 + Zs2)
            xbase = 0.5 * (Xs1 + Xs2)

            X_1 = xbase - Xs1
            X_2 = Xs2 - xbase
            ' For DR_Side zero or below, the right-side height ZeiR is solved for.
            If DR_Side <= 0 Then
                If BaseReactOnMiddleThird = True Then
                    ' The base point moves to one third of the way from the right end. X_1 and X_2
                    ' split DX in the ratio 2 to 1.
                    X_2 = DX / 3
                    X_1 = 2 * DX / 3
                    zbase = Zs2 + (Zs1 - Zs2) / 3
                End If

                If EiR <> 0 Then
                    ' Solves EiR(ZeiR - zbase) = MFX + EiL(Zfirst - zbase) - TL X_1 - TR X_2. A
                    ' zero EiR gives mid-height instead.
                    ZeiR = (MFX + EiL * (Zfirst - zbase) - TL * X_1 - TR * X_2) / EiR + zbase
                Else
                    ZeiR = 0.5 * (ZT2 + Zs2)
                End If

                ' Clamps the height to between 5% and 65% of the side height. For Zs2 = 10 and ZT2
                ' = 20, a result of 18 becomes 16.5.
                H = ZT2 - Zs2
                If ZeiR < Zs2 + 0.05 * H Then
                    ZeiR = Zs2 + 0.05 * H
                End If
                If ZeiR > Zs2 + 0.65 * H Then
                    ZeiR = Zs2 + 0.65 * H
                End If
            Else
                ' Mirror case for the left side. The base point sits one third of the way from the
                ' left end, and EiL is the divisor.
                If BaseReactOnMiddleThird = True Then
                    X_1 = DX / 3
                    X_2 = 2 * DX / 3
                    zbase = Zs1 + (Zs2 - Zs1) / 3
                End If

                If EiL <> 0 Then
                    ZeiL = (MFX + EiR * (Zfirst - zbase) - TL * X_1 - TR * X_2) / EiL + zbase
                Else
                    ZeiL = 0.5 * (ZT1 + Zs1)
                End If

                H = ZT1 - Zs1
                If ZeiL < Zs1 + 0.05 * H Then
                    ZeiL = Zs1 + 0.05 * H
                End If
                ' The upper limit on this side is 70% of the height, unlike the 65% used on the
                ' right.
                If ZeiL > Zs1 + 0.7 * H Then
                    ZeiL = Zs1 + 0.7 * H
                End If
            End If
        End Sub

    End Class


End Module

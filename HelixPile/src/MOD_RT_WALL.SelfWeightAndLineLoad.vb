' Computes vertical loads for a retaining-wall model: the line-load share on one polyline segment,
' the wall's self-weight and centroid, and the vertical stress at a point. Calc_RT_Line_QyLineLoad
' finds the segment of RL whose x-span holds the load and writes the factored load for stage MyN
' into QLy. Calc_RT_Wall_SelfW returns weight and centroid through ByRef outputs, removing gallery
' areas from the section. SVE_RT clamps X to the stage surface, picks a boring, delegates to
' SVE_BASE, then optionally adds field surcharges.
Imports DEVEXLink
Imports DEVEXLink.SHARED_ASD_FUNCTIONS
Imports DEVEXLink.DEVEXLinkCode
Imports GMap.NET.MapProviders
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_Drawing
Imports DEVEXLinkGEO
Imports DEVEXLinkGEO.MOD_Geo
Imports DEVEXLinkGEO.SHARED_SoilGeoFunctions
Imports Microsoft.VisualBasic.ApplicationServices
Imports HelixPile.MOD_CPT
Partial Module MOD_RT_WALL

    Public Sub Calc_RT_Line_QyLineLoad(ByRef RL As RT_Line, ByRef MyN As Integer, ByRef L As LineLoad, ByRef LF As Double)
        If RL.xp Is Nothing = False Then
            Dim NV As Integer = RL.xp.GetUpperBound(0)
            ' A polyline whose two end x values are equal has no width and receives no load.
            If RL.xp(0) <> RL.xp(NV) Then
                Dim XR As Double = Math.Max(RL.xp(0), RL.xp(NV)), XL As Double = Math.Min(RL.xp(0), RL.xp(NV))
                If L.X >= XL And L.X <= XR Then
                    For k As Integer = 0 To NV - 1
                        ' The first segment whose x-range holds L.X wins, so a load at a shared
                        ' vertex goes to the lower index.
                        If Math.Min(RL.xp(k), RL.xp(k + 1)) <= L.X And Math.Max(RL.xp(k + 1), RL.xp(k)) >= L.X Then
                            Dim Y As Double = Find_VALinBetweenX(L.X, RL.xp(k), RL.yp(k), RL.xp(k + 1), RL.yp(k + 1))
                            ' A load lying below the segment at that x stops the search, so
                            ' nothing is written.
                            If L.Z(MyN) < Y Then Exit For

                            ' Only this one segment is set; for example Pz of 10 with LF of 1.5
                            ' gives 15.
                            RL.QLy(k, MyN) = L.Pz(MyN) * LF
                            Exit Sub
                        End If
                    Next
                End If
            End If
        End If

    End Sub

    Public Sub Calc_RT_Wall_SelfW(ByRef R As RT_Wall, ByRef W As Double, ByRef Xc As Double, ByRef Yc As Double,
                                    ByRef gWall As Double, ByRef MyI As ProjectInformation, ByRef Xwall As Double)
        ' Any exception is passed on to the caller; outputs may hold values assigned before the failure.
        Try
            ' Type 14 takes weight and centroid from the blocks, so galleries and gWall are not
            ' applied.
            If R.Type = 14 Then
                W = SegmentalBlock.WeightAndCentroid(R.Blocks, Xc, Yc, MyI)
            Else
                Dim A As Double = Region_Area(R.x, R.y, False)
                Region_Area_Centroid(R.x, R.y, A, Xc, Yc)

                If R.Galleries.Count > 0 Then
                    ' Area is made positive first so that the vertex order of the section cannot
                    ' flip the subtraction.
                    A = Math.Abs(A)
                    For Each G In R.Galleries
                        Dim Xg As Double = Xwall + G.x, Yg As Double = R.y(0) + G.y, Ag As Double = Math.PI / 4 * G.r ^ 2
                        Dim AT As Double = A - Ag
                        ' Example: A of 10 at Xc of 2, gallery with r of 1 at Xg of 3 gives Ag of
                        ' about 0.785, AT of 9.215 and a new Xc of about 1.915.
                        Dim Xnew As Double = (A * Xc - Ag * Xg) / (AT)
                        Dim Ynew As Double = (A * Yc - Ag * Yg) / (AT)
                        Xc = Xnew
                        Yc = Ynew
                        A = AT
                    Next
                End If

                W = Math.Abs(A) * gWall
            End If
            If R.GeneralType = WallGeneralType.Grillage Then
                ' Grillage weight is scaled by width over spacing, so 0.5 over 2 keeps a quarter.
                W = W * (R.WidthH / R.SpaceH)
            End If
            If Double.IsNaN(W) OrElse Double.IsInfinity(W) Then
                Throw New ArithmeticException("Wall self weight is not a finite value.")
            End If


        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Function SVE_RT(ByVal MyN As Integer, ByVal X1 As Double, ByVal Y As Double, ByVal ELW As Double, ByVal u As Double, ByRef MyST As Stage, ByRef MyB As Boring,
                             ByRef MyW As WallInstance, ByVal AddWaterAboveY As Boolean, ByVal MyU As Integer, ByRef MySoils As List(Of Soil), ByRef DS As DesignSection, ByRef R As RT_Wall,
                           ByRef UseCustomLines As Boolean, ByRef tempUserCode As General_SoilCode, ByRef IncludeSlabsB As Boolean, ByRef IncludeFieldSurchargesB As Boolean, ByRef p3 As Project3D_Deep, ByRef xDIR As Double) As Double
        Dim SVE As Double, X As Double = X1
        ' The sign of xDIR picks which surface end clamps X; zero leaves X as given.
        If xDIR <> 0 Then
            If xDIR > 0 Then
                Dim xR As Double = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X
                If X > xR Then X = xR
            Else
                Dim xL As Double = MyST.SurfaceR(0).X
                If X < xL Then X = xL
            End If
        End If
        If UseCustomLines = True Then
            Dim MyEQvB As New Boring(False, False)
            ' With custom lines, an equivalent boring is built at the clamped X and used in place
            ' of MyB.
            DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, DS, MyEQvB, MySoils, p3)
            SVE = SVE_BASE(MyN, X, Y, ELW, u, MyST, MyEQvB, MyW, AddWaterAboveY, MyU, MySoils, DS, R, p3)
        Else
            SVE = SVE_BASE(MyN, X, Y, ELW, u, MyST, MyB, MyW, AddWaterAboveY, MyU, MySoils, DS, R, p3)

        End If


        ' Surcharges are added after SVE_BASE, at the same clamped X.
        If IncludeFieldSurchargesB = True Then
            If DS.Surcharges.Count <> 0 Then
                Dim MyqL = QfieldSuchargesAtX(MyN, X, DS.Surcharges)
                SVE = SVE + MyqL
            End If
        End If

        Return SVE
    End Function


End Module

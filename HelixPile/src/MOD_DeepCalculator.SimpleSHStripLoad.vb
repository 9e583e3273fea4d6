' Computes the lateral pressure at point P from one strip surcharge by cutting the strip into
' short pieces and adding up what DH_StripLoad returns for each piece. Loads at row MyN are
' interpolated linearly between the strip's two end values Qx and Qz. Piece geometry comes from
' one of three sources: the ground surface from Y_Surface, the strip's own straight line from z(0)
' to z(1), or a vertical run along z when both ends share one x. The left and right surface
' heights above the wall's lower end give the embedment depth passed along. Any failure inside the
' main calculation returns zero.
Imports System.Drawing.Drawing2D
Imports HelixPile.MOD_MultiThreading
Imports HelixPile.MODgraphs
Imports HelixPile.MODmath
Imports HelixPile.MOD_Formulas.MOD_FORMULAS


Partial Module MOD_DeepCalculator

    Partial Public Class DeepCalculatorSimple


#Region "Loads"

        Public Shared Function SH_StripLoad(ByVal MyS As MOD_StripSurcharges.Surcharge, ByVal MyN As Integer, ByVal P As Dpoint, ByVal v As Double, ByVal IsSurface As Boolean, ByRef MyST As MOD_StageClass.Stage, ByRef MyWinst As MOD_WallResults.WallInstance, ByRef DS As MOD_DesignSection.DesignSection, ByRef UseRigidityEquations As Boolean, ByRef CutOffAboveLoad As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep, Optional ByVal IgnoreSide As Integer = 0) As Double

            Dim PrevPoint, CurPoint, PrevLoad, CurLoad As Dpoint
            Dim CurX, Yr, HeightLeft, HeightRight As Double
            Dim Idx As Integer
            Dim CurZ, SlopeQx, DeltaX, DeltaZ As Double
            ' Fifty pieces is the floor; longer strips get more so each piece stays at most
            ' MinStep wide.
            Dim NumSteps As Integer = 50
            Dim StepLen, SlopeQz, SlopeZ, SurfY As Double
            Dim Result As Double = 0
            Dim EmbedDepth As Double

            DeltaX = MyS.x(1) - MyS.x(0)
            DeltaZ = MyS.z(1, MyN) - MyS.z(0, MyN)

            If Math.Abs(DeltaX) > 0 Then
                Dim MinStep As Double = 0.5
                If DS.ProjectInfo.UnitSystem > 1 Then
                    MinStep = 0.25
                End If
                ' For example, with DeltaX 40 and MinStep 0.5, 80 pieces are used, or 160 when
                ' UnitSystem is above 1. With DeltaX 10, 20 is below the floor, so 50 pieces are
                ' used.
                NumSteps = CInt(Math.Max(NumSteps, Math.Abs(DeltaX) / MinStep))
            End If

            ' If the surface array is absent, the empty Catch leaves the height at zero, and the
            ' next step then turns it into 1.
            Try
                HeightLeft = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y - (MyWinst.Top - MyWinst.L)
            Catch ex As Exception
            End Try
            Try
                HeightRight = MyST.SurfaceR(0).Y - (MyWinst.Top - MyWinst.L)
            Catch ex As Exception
            End Try

            ' Replacing non-positive heights with 1 keeps EmbedDepth above zero.
            If HeightLeft <= 0 Then HeightLeft = 1
            If HeightRight <= 0 Then HeightRight = 1

            Try
                ' A strip whose two ends match in both x and z has no extent and contributes
                ' nothing.
                If MyS.x(0) = MyS.x(1) And MyS.z(0, MyN) = MyS.z(1, MyN) Then Return Result

                If Not MyS.IsOnWall Then

                    ' Only the strip's second end picks the side: at or left of the wall's X uses
                    ' the left height.
                    If MyS.x(1) <= MyWinst.X Then
                        EmbedDepth = HeightLeft
                    Else
                        EmbedDepth = HeightRight
                    End If

                    ' A negative IgnoreSide drops strips lying wholly left of P, and a positive
                    ' one drops strips wholly right of P. Either nonzero value also drops a strip
                    ' whose x-range strictly contains P.X.
                    If IgnoreSide <> 0 Then
                        If IgnoreSide < 0 Then
                            If Math.Max(MyS.x(0), MyS.x(1)) < P.X Then Return 0
                        Else
                            If Math.Min(MyS.x(0), MyS.x(1)) > P.X Then Return 0
                        End If
                        If P.X > MyS.x(0) And P.X < MyS.x(1) Then Return 0
                    End If

                    ' Surface strips follow the real ground, so each piece's endpoints are read
                    ' from Y_Surface and the strip's own z values are not used for the pieces.
                    If MyS.IsSurface Then
                        StepLen = DeltaX / NumSteps
                        PrevPoint.X = MyS.x(0)
                        PrevPoint.Y = MyS.z(0, MyN)
                        PrevLoad.X = MyS.Qx(0, MyN)
                        PrevLoad.Y = MyS.Qz(0, MyN)

                        ' This returns zero before any division by DeltaX, so a surface strip with
                        ' equal end x values adds nothing.
                        If DeltaX = 0 Then Return 0

                        Try
                            SlopeQx = (MyS.Qx(1, MyN) - MyS.Qx(0, MyN)) / DeltaX
                        Catch ex As Exception
                            SlopeQx = 0
                        End Try
                        Try
                            SlopeQz = (MyS.Qz(1, MyN) - MyS.Qz(0, MyN)) / DeltaX
                        Catch ex As Exception
                            SlopeQz = 0
                        End Try

                        Yr = 0
                        CurX = MyS.x(0) + StepLen
                        For Idx = 1 To NumSteps
                            PrevPoint.X = CurX - StepLen
                            PrevPoint.Y = MOD_SVE.Y_Surface(MyN, CurX - StepLen, MyST, MyWinst, P3, False)
                            CurPoint.X = CurX
                            CurPoint.Y = MOD_SVE.Y_Surface(MyN, CurX, MyST, MyWinst, P3, False)
                            ' The load grows linearly from the first end. For Qz from 10 to 20
                            ' over DeltaX 5, SlopeQz is 2, so at x0 + 2.5 the load is 15.
                            CurLoad.X = MyS.Qx(0, MyN) + SlopeQx * (CurX - MyS.x(0))
                            CurLoad.Y = MyS.Qz(0, MyN) + SlopeQz * (CurX - MyS.x(0))
                            ' Only this branch passes UseRigidityEquations and EmbedDepth through;
                            ' Yr stays 0.
                            Result += DH_StripLoad(PrevLoad, CurLoad, PrevPoint, CurPoint, P, v, IsSurface, Yr, UseRigidityEquations, EmbedDepth, 0, DS.ProjectInfo)
                            PrevLoad = CurLoad
                            CurX += StepLen
                        Next

                    ElseIf MyS.x(0) <> MyS.x(1) Then
                        ' Strips off the surface with distinct end x values follow their own
                        ' straight line between the two z values.
                        StepLen = DeltaX / NumSteps
                        PrevPoint.X = MyS.x(0)
                        PrevPoint.Y = MyS.z(0, MyN)
                        PrevLoad.X = MyS.Qx(0, MyN)
                        PrevLoad.Y = MyS.Qz(0, MyN)

                        Try
                            SlopeZ = (MyS.z(1, MyN) - MyS.z(0, MyN)) / DeltaX
                        Catch ex As Exception
                            SlopeZ = 0
                        End Try
                        Try
                            SlopeQx = (MyS.Qx(1, MyN) - MyS.Qx(0, MyN)) / DeltaX
                        Catch ex As Exception
                            SlopeQx = 0
                        End Try
                        Try
                            SlopeQz = (MyS.Qz(1, MyN) - MyS.Qz(0, MyN)) / DeltaX
                        Catch ex As Exception
                            SlopeQz = 0
                        End Try

                        Yr = 0
                        ' When CutOffAboveLoad is -1 and P is at or above the strip's lower end,
                        ' the whole strip is skipped.
                        If Not (CutOffAboveLoad = -1 And P.Y >= Math.Min(MyS.z(0, MyN), MyS.z(1, MyN))) Then
                            CurX = MyS.x(0) + StepLen
                            For Idx = 1 To NumSteps
                                CurPoint.X = CurX
                                SurfY = MOD_SVE.Y_Surface(MyN, CurX, MyST, MyWinst, P3, False)
                                CurPoint.Y = MyS.z(0, MyN) + SlopeZ * (CurX - MyS.x(0))
                                ' Each piece is checked against the ground at its x. A piece above
                                ' the ground carries no load, one exactly on it counts as a
                                ' surface load, and one below it counts as buried. This resets
                                ' IsSurface for the call that follows.
                                If CurPoint.Y > SurfY Then
                                    CurLoad.X = 0
                                    CurLoad.Y = 0
                                ElseIf CurPoint.Y = SurfY Then
                                    CurLoad.X = MyS.Qx(0, MyN) + SlopeQx * (CurX - MyS.x(0))
                                    CurLoad.Y = MyS.Qz(0, MyN) + SlopeQz * (CurX - MyS.x(0))
                                    IsSurface = True
                                Else
                                    CurLoad.X = MyS.Qx(0, MyN) + SlopeQx * (CurX - MyS.x(0))
                                    CurLoad.Y = MyS.Qz(0, MyN) + SlopeQz * (CurX - MyS.x(0))
                                    IsSurface = False
                                End If
                                If Not MyS.IsSurface Then
                                    ' Yr is the general surface height at the piece's start minus
                                    ' that start's y.
                                    Yr = MOD_SVE.Y_SurfaceGeneral(MyN, PrevPoint.X, DS, P3) - PrevPoint.Y
                                End If
                                Result += DH_StripLoad(PrevLoad, CurLoad, PrevPoint, CurPoint, P, v, IsSurface, Yr, False, 0, 0, DS.ProjectInfo)
                                ' The end of this piece becomes the start of the next, so the
                                ' pieces chain along the line.
                                PrevPoint = CurPoint
                                PrevLoad = CurLoad
                                CurX += StepLen
                            Next
                        End If

                    Else
                        ' Both ends share one x, so the strip is vertical, the pieces step along
                        ' z, and loads are interpolated against z. DeltaZ is nonzero here because
                        ' equal x with equal z already returned.
                        StepLen = DeltaZ / NumSteps
                        PrevPoint.X = MyS.x(0)
                        PrevPoint.Y = MyS.z(0, MyN)
                        PrevLoad.X = MyS.Qx(0, MyN)
                        PrevLoad.Y = MyS.Qz(0, MyN)

                        Try
                            SlopeQx = (MyS.Qx(1, MyN) - MyS.Qx(0, MyN)) / DeltaZ
                        Catch ex As Exception
                            SlopeQx = 0
                        End Try
                        Try
                            SlopeQz = (MyS.Qz(1, MyN) - MyS.Qz(0, MyN)) / DeltaZ
                        Catch ex As Exception
                            SlopeQz = 0
                        End Try

                        If Not MyS.IsSurface Then
                            ' Yr holds the general surface height at this x, and each piece is
                            ' given Yr minus its own z.
                            Yr = MOD_SVE.Y_SurfaceGeneral(MyN, PrevPoint.X, DS, P3)
                        End If

                        For Idx = 1 To NumSteps
                            CurZ = MyS.z(0, MyN) + StepLen * Idx
                            CurPoint.X = PrevPoint.X
                            CurPoint.Y = CurZ
                            SurfY = MOD_SVE.Y_Surface(MyN, CurPoint.X, MyST, MyWinst, P3, False)
                            ' A piece whose z is above the ground at this x adds nothing, but the
                            ' chain of points still advances.
                            If Not (SurfY < CurPoint.Y) Then
                                CurLoad.X = MyS.Qx(0, MyN) + SlopeQx * (CurZ - MyS.z(0, MyN))
                                CurLoad.Y = MyS.Qz(0, MyN) + SlopeQz * (CurZ - MyS.z(0, MyN))
                                Result += DH_StripLoad(PrevLoad, CurLoad, PrevPoint, CurPoint, P, v, IsSurface, Yr - CurPoint.Y, False, EmbedDepth, 0, DS.ProjectInfo)
                            End If
                            PrevPoint = CurPoint
                            PrevLoad = CurLoad
                        Next
                    End If
                End If
            Catch ex As Exception
                ' An exception anywhere here discards the partial sum, so the caller sees zero
                ' rather than a partial load.
                Result = 0
            End Try

            Return Result

        End Function


#End Region

    End Class
End Module

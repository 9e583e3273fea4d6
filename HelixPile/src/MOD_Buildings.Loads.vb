Imports HelixPile.MOD_DeepCalculator
Imports HelixPile.MOD_Footings

Partial Module MOD_Buildings

    ''' <summary>True when a per-stage flag array is set for stage n; stages past its end reuse the last entry.</summary>
    Private Function BldgActive(ByRef a() As Boolean, ByVal n As Integer) As Boolean
        Return a IsNot Nothing AndAlso a.Length > 0 AndAlso a(Math.Max(0, Math.Min(n, a.GetUpperBound(0))))
    End Function

    ''' <summary>
    ''' Vertical stress at (x, y, z) from the footings of every building active in stage MyN. Each
    ''' footing is a loaded footing of the project (Footing_Sz: Boussinesq/Mindlin point load or the
    ''' integrated contact pressure), so the code factor of the stage is applied there.
    ''' </summary>
    Public Function Calculate_SZ_BuildingFootings_AtPoint(ByRef MyN As Integer, ByRef BL As List(Of Building), ByRef x As Double, ByRef y As Double, ByRef z As Double,
                                                          ByRef v As Double, ByRef ST As Stage, ByRef MyW As WallResults, ByRef DS As DesignSection,
                                                          ByRef tempUserCode As General_SoilCode, ByRef P3 As Project3D_Deep) As Double
        Dim Sum As Double
        If BL Is Nothing Then Return 0
        For Each B As Building In BL
            If B.Foot Is Nothing OrElse Not BldgActive(B.IsActive, MyN) Then Continue For
            Dim FL As New List(Of Footing)
            For Each F As Footing In B.Foot
                If F IsNot Nothing Then FL.Add(F)
            Next
            Sum += DeepCalculatorSimple.Calculate_SZ_Footings_AtPoint(MyN, FL, x, y, z, v, ST, MyW, DS, P3)
        Next
        Return Sum
    End Function

    ''' <summary>
    ''' Horizontal stress at (x, y, z) from the footings of every building active in stage MyN, each
    ''' footing by Calc_SX3D_Footing_AtPoint (Boussinesq/Mindlin point load or integrated footing,
    ''' IgnoreSide filter as for the project footings). MyLF is the load factor (the code's F_LP).
    ''' </summary>
    Public Function Calculate_SX_BuildingFootings_AtPoint(ByRef MyN As Integer, ByRef BL As List(Of Building), ByRef x As Double, ByRef y As Double, ByRef z As Double,
                                                          ByRef v As Double, ByRef ST As Stage, ByRef MyW As WallResults, ByRef DS As DesignSection,
                                                          ByVal IgnoreSide As Integer, ByRef THETArad As Double, ByVal MyLF As Double,
                                                          ByRef tempWarningMindlin As Boolean, ByRef P3 As Project3D_Deep) As Double
        Dim Sum As Double
        If BL Is Nothing Then Return 0
        For Each B As Building In BL
            If B.Foot Is Nothing OrElse Not BldgActive(B.IsActive, MyN) Then Continue For
            For Each F As Footing In B.Foot
                If F Is Nothing Then Continue For
                Try
                    Sum += CDbl(DeepCalculatorSimple.Calc_SX3D_Footing_AtPoint(MyN, F, ST, x, y, z, IgnoreSide, THETArad, MyW, v, MyLF, tempWarningMindlin, DS, P3))
                Catch ex As Exception
                End Try
            Next
        Next
        Return Sum
    End Function

    ''' <summary>
    ''' Lateral pressures on the wall from the footings of one building: each active, loaded footing
    ''' is applied as a project footing (Calculate_Footing_Sx_Wall) with the building load factor LF.
    ''' </summary>
    Public Sub Calculate_BuildingSurchargeOnWall(ByRef MyN As Integer, ByRef B As Building, ByRef Foot(,) As Footing, ByRef MyW As WallResults, ByRef MyB As Boring,
                                                 ByRef ST As Stage, ByRef DS As DesignSection, ByVal LF As Double, ByRef MyWi As WallInstance,
                                                 ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef P3 As Project3D_Deep)
        If Foot Is Nothing Then Exit Sub
        For Each F As Footing In Foot
            If F Is Nothing OrElse Not BldgActive(F.IsActive, MyN) Then Continue For
            If F.P(Math.Min(MyN, F.P.GetUpperBound(0))) = 0 Then Continue For
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbTab & "   " & F.Name & ": LF= " & LF)
            DeepCalculatorSimple.Calculate_Footing_Sx_Wall(F, MyN, ST, MyW, False, DS, LF, MyWi, MyScratch, P3)
        Next
    End Sub

    Partial Public Class Building

        ''' <summary>
        ''' Gravity load takedown for stage MyN (tributary method): each floor panel (area x (DL + LL)
        ''' plus slab self weight) is shared equally by its corner supports, beams and walls give half
        ''' their weight to the column line nearest each end at their level, and the columns carry it
        ''' down with their self weight to the footings. Sets Foot.P (compression positive), the column
        ''' axial forces Pt/Pb (tension positive) and the beam reactions R1z/R2z. ResetLoads clears the
        ''' stage's stored loads first.
        ''' </summary>
        Public Sub CALC_BuildingLoads(ByVal MyN As Integer, ByVal ResetLoads As Boolean, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep)
            If Foot Is Nothing Then Exit Sub
            If ResetLoads Then Reset_BuildingLoads(MyN)
            Dim nX As Integer = Foot.GetUpperBound(0), nY As Integer = Foot.GetUpperBound(1)
            Dim nK As Integer = If(Columns Is Nothing, -1, Columns.GetUpperBound(2))
            Dim Nd(nX, nY, nK + 1) As Double 'load at footing (0) and at the top of column k (k + 1)
            Dim On_ As Boolean = BldgActive(IsActive, MyN)
            Dim i, j, k As Integer
            If On_ Then
                Dim gC As Double = 0
                Try
                    gC = Concrete(0).g
                Catch ex As Exception
                End Try
                'floors
                If Floors IsNot Nothing Then
                    For Each F As Floor In Floors
                        If F Is Nothing OrElse Not BldgActive(F.IsActive, MyN) OrElse F.X Is Nothing Then Continue For
                        Dim WDL, WLL, W As Double
                        Try
                            W = CALC_BuildingFloorWeight(MyN, F, WDL, WLL, True) + Region_Area(F.X, F.Y, True) * F.T * gC
                        Catch ex As Exception
                            Continue For
                        End Try
                        Try
                            Dim s As Integer = Math.Min(MyN, F.WDL.GetUpperBound(0))
                            F.WDL(s) = WDL : F.WLL(s) = WLL
                        Catch ex As Exception
                        End Try
                        Dim nc As Integer = F.X.GetUpperBound(0)
                        For c As Integer = 0 To nc
                            Dim ii, jj, kk As Integer
                            Try
                                ii = F.Sup_ColIndexI(c) : jj = F.Sup_ColIndexJ(c) : kk = F.Sup_ColIndexK(c) + 1
                                If ii < 0 Or ii > nX Or jj < 0 Or jj > nY Or kk < 0 Or kk > nK + 1 Then Throw New IndexOutOfRangeException
                            Catch ex As Exception
                                NearestNode(F.X(c), F.Y(c), F.Z, ii, jj, kk)
                            End Try
                            Nd(ii, jj, kk) += W / (nc + 1)
                        Next
                    Next
                End If
                'beams
                If Beams IsNot Nothing Then
                    For Each Bm As BuildingBeam In Beams
                        If Bm Is Nothing OrElse Not BldgActive(Bm.IsActive, MyN) Then Continue For
                        Dim W As Double = 0
                        Try
                            W = CALC_BuildingBeamWeight(MyN, Bm, True)
                        Catch ex As Exception
                        End Try
                        Dim a1, b1, c1, a2, b2, c2 As Integer
                        NearestNode(Bm.X1, Bm.Y1, Bm.Z1, a1, b1, c1)
                        NearestNode(Bm.X2, Bm.Y2, Bm.Z2, a2, b2, c2)
                        Nd(a1, b1, c1) += W / 2 : Nd(a2, b2, c2) += W / 2
                        Try
                            Bm.R1z(MyN) = W / 2 : Bm.R2z(MyN) = W / 2
                        Catch ex As Exception
                        End Try
                    Next
                End If
                'walls (bearing at their base elevation)
                If Walls IsNot Nothing Then
                    For Each Wl As BuildingWall In Walls
                        If Wl Is Nothing OrElse Not BldgActive(Wl.IsActive, MyN) Then Continue For
                        Dim W As Double = CALC_BuildingWallWeight(MyN, Wl, True)
                        Dim a1, b1, c1, a2, b2, c2 As Integer
                        NearestNode(Wl.xb1, Wl.yb1, Wl.zb, a1, b1, c1)
                        NearestNode(Wl.xb2, Wl.yb2, Wl.zb, a2, b2, c2)
                        Nd(a1, b1, c1) += W / 2 : Nd(a2, b2, c2) += W / 2
                    Next
                End If
                'columns, top down
                For k = nK To 0 Step -1
                    For i = 0 To nX
                        For j = 0 To nY
                            Dim C As BuildingColumn = Columns(i, j, k)
                            If C Is Nothing OrElse Not BldgActive(C.IsActive, MyN) Then
                                Nd(i, j, k) += Nd(i, j, k + 1)
                                Continue For
                            End If
                            Dim Wc As Double = 0
                            Try
                                Wc = CDbl(CALC_BuildingColumnWeight(MyN, C, True))
                            Catch ex As Exception
                            End Try
                            C.Pt(MyN) = -Nd(i, j, k + 1)
                            C.Pb(MyN) = C.Pt(MyN) - Wc
                            If k > 0 AndAlso BldgActive(C.IsSupportedOnFooting, MyN) Then
                                Nd(i, j, 0) -= C.Pb(MyN)
                            Else
                                Nd(i, j, k) -= C.Pb(MyN)
                            End If
                        Next
                    Next
                Next
            End If
            For i = 0 To nX
                For j = 0 To nY
                    If Foot(i, j) IsNot Nothing AndAlso Foot(i, j).P IsNot Nothing AndAlso MyN <= Foot(i, j).P.GetUpperBound(0) Then Foot(i, j).P(MyN) = Nd(i, j, 0)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Load node nearest to a plan point at elevation z: the footing grid line (i, j) closest in
        ''' plan, and the level (0 = footing, k + 1 = top of column k) whose elevation is closest to z.
        ''' </summary>
        Private Sub NearestNode(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByRef i As Integer, ByRef j As Integer, ByRef lev As Integer)
            Dim dMin As Double = Double.MaxValue
            For a As Integer = 0 To Foot.GetUpperBound(0)
                For b As Integer = 0 To Foot.GetUpperBound(1)
                    If Foot(a, b) Is Nothing Then Continue For
                    Dim d As Double = (Foot(a, b).x - x) ^ 2 + (Foot(a, b).y - y) ^ 2
                    If d < dMin Then dMin = d : i = a : j = b
                Next
            Next
            lev = 0
            If Columns Is Nothing Then Exit Sub
            dMin = If(Columns(i, j, 0) Is Nothing, Math.Abs(Foot(i, j).z - z), Math.Abs(Columns(i, j, 0).Zb - z))
            For k As Integer = 0 To Columns.GetUpperBound(2)
                If Columns(i, j, k) Is Nothing Then Continue For
                If Math.Abs(Columns(i, j, k).Zt - z) < dMin Then dMin = Math.Abs(Columns(i, j, k).Zt - z) : lev = k + 1
            Next
        End Sub
    End Class

End Module

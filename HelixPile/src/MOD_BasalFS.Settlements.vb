Partial Module MOD_BasalFS

    ' Ground surface settlement behind the wall (retained side), from the wall deflection:
    ' spandrel and concave profiles of Hsieh & Ou (1998), scaled by volume equivalence of the
    ' cantilever (spandrel) and deep-inward (concave) parts of the deflection profile (settlement
    ' volume = ratio x deflection volume; ratio SETTL_RAT_CANT / _SUP_INPLACE / _SUP_REMOVED).
    ' Profiles are stored in ST.SETTL_xy (X, ground EL), ST.SETTL_dv (settlement) and ST.SETTL_dH,
    ' in the units of the wall displacements; point 0 is at the wall.

    ''' <summary>Hsieh &amp; Ou (1998) normalised spandrel (Concave = False) or concave profile at u = d/He.</summary>
    Private Function SETTL_HsiehOu(ByVal u As Double, ByVal Concave As Boolean) As Double
        If u < 0 OrElse u > 4 Then Return 0
        If u > 2 Then Return 0.2 - 0.05 * u
        If Not Concave Then Return 1 - 0.636 * Math.Sqrt(u)
        If u <= 0.5 Then Return 1.6 * u + 0.5
        Return 1.3 - 0.6 * u
    End Function

    ''' <summary>Wall side geometry of stage ST: retained-side direction (+1 right), wall face X, ground EL there and excavation depth.</summary>
    Private Function SETTL_Geometry(ByRef ST As Stage, ByRef Dir As Integer, ByRef X0 As Double, ByRef Y0 As Double) As Double
        Dim nL As Integer = ST.SurfaceL.GetUpperBound(0)
        If ST.SurfaceL(nL).Y < ST.SurfaceR(0).Y Then
            Dir = 1 : X0 = ST.SurfaceR(0).X : Y0 = ST.SurfaceR(0).Y
        Else
            Dir = -1 : X0 = ST.SurfaceL(nL).X : Y0 = ST.SurfaceL(nL).Y
        End If
        Return Math.Abs(ST.SurfaceL(nL).Y - ST.SurfaceR(0).Y)
    End Function

    ''' <summary>
    ''' Deflection volumes of stage MyN toward the excavation, from the wall toe up to the ground
    ''' (Y0): Ahs = cantilever part (triangle from the surface deflection to zero at the toe, capped
    ''' by the profile), Ahc = the rest. Returns the surface deflection. With SETTL_Spring_Clough the
    ''' profile is scaled to the (modified) Clough 1989 maximum.
    ''' </summary>
    Private Function SETTL_WallVolumes(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef ST As Stage, ByVal Dir As Integer, ByVal Y0 As Double, ByRef Ahs As Double, ByRef Ahc As Double) As Double
        Dim EL() As Double = MyW.RES.EL
        Dim n As Integer = Math.Min(EL.GetUpperBound(0), MyW.dx.GetUpperBound(0))
        Dim d(n) As Double, dMax, sum As Double
        For i = 0 To n : d(i) = -Dir * MyW.dx(i, MyN) : sum += d(i) : Next
        If sum < 0 Then For i = 0 To n : d(i) = -d(i) : Next
        For i = 0 To n : dMax = Math.Max(dMax, d(i)) : Next
        If ST.SETTL_Spring_Clough AndAlso ST.Clough_IsCalculated AndAlso ST.DX_Clough > 0 AndAlso dMax > 0 Then
            For i = 0 To n : d(i) *= ST.DX_Clough / dMax : Next
        End If
        Dim yTop As Double = Math.Min(Y0, Math.Max(EL(0), EL(n))), yToe As Double = Math.Min(EL(0), EL(n))
        Dim dS As Double = Math.Max(Find_VALinBetweenXarray(yTop, EL, d, n), 0)
        Ahs = 0 : Ahc = 0
        If yTop <= yToe Then Return dS
        For i = 0 To n - 1
            Dim za As Double = Math.Min(EL(i), yTop), zb As Double = Math.Min(EL(i + 1), yTop)
            If za = zb Then Continue For
            Dim da As Double = Find_VALinBetweenXarray(za, EL, d, n), db As Double = Find_VALinBetweenXarray(zb, EL, d, n)
            Dim ca As Double = Math.Min(Math.Max(da, 0), dS * (za - yToe) / (yTop - yToe))
            Dim cb As Double = Math.Min(Math.Max(db, 0), dS * (zb - yToe) / (yTop - yToe))
            Dim h As Double = Math.Abs(za - zb)
            Ahs += 0.5 * h * (ca + cb)
            Ahc += 0.5 * h * (Math.Max(da - ca, 0) + Math.Max(db - cb, 0))
        Next
        Return dS
    End Function

    ''' <summary>Linear interpolation of V over the monotonic abscissas X(0..n); ends are held.</summary>
    Private Function Find_VALinBetweenXarray(ByVal z As Double, ByRef Xs() As Double, ByRef V() As Double, ByVal n As Integer) As Double
        For i = 0 To n - 1
            If (z - Xs(i)) * (z - Xs(i + 1)) <= 0 Then
                If Xs(i + 1) = Xs(i) Then Return V(i)
                Return V(i) + (V(i + 1) - V(i)) * (z - Xs(i)) / (Xs(i + 1) - Xs(i))
            End If
        Next
        If Math.Abs(z - Xs(0)) < Math.Abs(z - Xs(n)) Then Return V(0) Else Return V(n)
    End Function

    ''' <summary>Settlement/deflection volume ratio: cantilever, supports in place, or a support of this wall removed.</summary>
    Private Function SETTL_Ratio(ByVal MyN As Integer, ByRef ST As Stage, ByRef SP As List(Of Support), ByVal Windex As Integer) As Double
        Dim anyNow, removed As Boolean
        For Each S In SP
            If S.WallIndex <> Windex AndAlso S.WallIndexEnd <> Windex Then Continue For
            If S.IsActive(MyN) Then anyNow = True : Continue For
            For k = 0 To MyN - 1
                If S.IsActive(k) Then removed = True : Exit For
            Next
        Next
        If removed Then Return ST.SETTL_RAT_SUP_REMOVED
        If anyNow Then Return ST.SETTL_RAT_SUP_INPLACE
        Return ST.SETTL_RAT_CANT
    End Function

    Public Sub STORER_SETTLEMENTS(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef ST As Stage, ByRef SP As List(Of Support), ByRef MyB As Boring, ByVal Windex As Integer,
                                  ByVal MyU As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection,
                                  ByRef UseCustomLineMode As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean,
                                  ByRef MyXML As MyXML_Result, ByRef MyWinst As WallInstance, ByRef dsindex As Integer, ByRef P3 As Project3D_Deep)
        ST.SETTL_Calculated = False
        Try
            Dim Dir As Integer, X0, Y0, Ahs, Ahc As Double
            Dim He As Double = SETTL_Geometry(ST, Dir, X0, Y0)
            If He <= 0 Then Exit Sub
            ST.SETTL_DxSurface = SETTL_WallVolumes(MyN, MyW, ST, Dir, Y0, Ahs, Ahc)
            Dim rat As Double = SETTL_Ratio(MyN, ST, SP, Windex)
            ST.SETTL_Ahs = Ahs : ST.SETTL_Ahc = Ahc : ST.SETTL_AVX = Ahs + Ahc
            ST.SETTL_Avs = rat * Ahs : ST.SETTL_Avc = rat * Ahc : ST.SETTL_AVY = ST.SETTL_Avs + ST.SETTL_Avc
            ' areas under the normalised profiles over 0..4He: spandrel 0.9007 He, concave 1.375 He
            ST.SETTL_Dvsmax = ST.SETTL_Avs / (0.9007 * He)
            ST.SETTL_Dvcmax = ST.SETTL_Avc / (1.375 * He)
            Dim nD As Integer = Math.Max(ST.SETTL_nD, 2)
            Dim Lx As Double = Math.Max(ST.SETTL_iFP, 0.5) * He
            ReDim ST.SETTL_xy(nD), ST.SETTL_dv(nD), ST.SETTL_dH(nD)
            ST.SETTL_Max = 0 : ST.SETTL_Min = 0
            For k = 0 To nD
                Dim dist As Double = Lx * k / nD, u As Double = dist / He
                ST.SETTL_xy(k) = New Dpoint With {.X = X0 + Dir * dist, .Y = Y0}
                ST.SETTL_dv(k) = ST.SETTL_Dvsmax * SETTL_HsiehOu(u, False) + ST.SETTL_Dvcmax * SETTL_HsiehOu(u, True)
                ST.SETTL_dH(k) = If(rat > 0, ST.SETTL_dv(k) / rat, 0)
                ST.SETTL_Max = Math.Max(ST.SETTL_Max, ST.SETTL_dv(k)) : ST.SETTL_Min = Math.Min(ST.SETTL_Min, ST.SETTL_dv(k))
            Next
            ST.SETTL_Calculated = True
            tempECHO &= MySpaceS & "Stage " & MyN & ": settlement (Hsieh & Ou 1998, volume ratio " & Math.Round(rat, 3) & ") max= " & Math.Round(ST.SETTL_Max, 3) & vbCrLf
            SETTL_Record(ST, rat, OptRecordXML, MyXML, P3, "Hsieh & Ou (1998) spandrel and concave profiles from wall deflection volumes:")
        Catch ex As Exception
            ST.SETTL_Calculated = False
        End Try
    End Sub

    ''' <summary>
    ''' FE variant: the ground surface settlements (and horizontal movements) of the FE results for
    ''' stage MyN (DS.FemSurfaceSettlementResults) are sampled on the retained side over the same
    ''' extent; volumes are still reported from the wall deflection. Without FE surface results the
    ''' profile is derived from the FE wall deflections as in STORER_SETTLEMENTS.
    ''' </summary>
    Public Sub STORER_SETTLEMENTSFEM(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef ST As Stage, ByRef SP As List(Of Support), ByRef MyB As Boring, ByVal Windex As Integer,
                                     ByVal MyU As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection,
                                     ByRef UseCustomLineMode As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean,
                                     ByRef MyXML As MyXML_Result, ByRef MyWinst As WallInstance, ByRef dsindex As Integer, ByRef P3 As Project3D_Deep)
        Dim RR = MOD_TunnelSettlementCalcs.TunnelSettlementResults2D.GetObjectForStage(DS.FemSurfaceSettlementResults, MyN)
        STORER_SETTLEMENTS(MyN, MyW, ST, SP, MyB, Windex, MyU, MySoils, tempUserCode, DS, UseCustomLineMode, tempECHO, MySpaceS, OptRecordXML, MyXML, MyWinst, dsindex, P3)
        If RR Is Nothing OrElse RR.P.Count < 2 OrElse Not ST.SETTL_Calculated Then Exit Sub
        Dim hasDX As Boolean = RR.DXPT IsNot Nothing AndAlso RR.DXPT.Count >= RR.P.Count
        Dim area As Double
        ST.SETTL_Max = 0 : ST.SETTL_Min = 0
        For k = 0 To ST.SETTL_xy.GetUpperBound(0)
            Dim x As Double = ST.SETTL_xy(k).X
            ST.SETTL_dv(k) = RR.GetSettlementAtX(x)
            ST.SETTL_dH(k) = If(hasDX, RR.GetDXAtX(x), 0)
            ST.SETTL_Max = Math.Max(ST.SETTL_Max, ST.SETTL_dv(k)) : ST.SETTL_Min = Math.Min(ST.SETTL_Min, ST.SETTL_dv(k))
            If k > 0 Then area += 0.5 * Math.Abs(x - ST.SETTL_xy(k - 1).X) * (ST.SETTL_dv(k) + ST.SETTL_dv(k - 1))
        Next
        ST.SETTL_AVY = area
        If hasDX Then ST.SETTL_DxSurface = Math.Abs(ST.SETTL_dH(0))
        SETTL_Record(ST, If(ST.SETTL_AVX > 0, area / ST.SETTL_AVX, 0), OptRecordXML, MyXML, P3, "Ground surface settlements from the finite element results:")
    End Sub

    Private Sub SETTL_Record(ByRef ST As Stage, ByVal rat As Double, ByVal OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef P3 As Project3D_Deep, ByVal Title As String)
        If Not OptRecordXML OrElse MyXML Is Nothing Then Exit Sub
        Dim I = P3.GeneralInfo
        MyXML.Add_SimpleText(Title)
        MyXML.Add_SimpleEqual("A", "hs", CStr(Math.Round(ST.SETTL_Ahs, 4)), "") : MyXML.Add_SimpleEqual("A", "hc", CStr(Math.Round(ST.SETTL_Ahc, 4)), "")
        MyXML.Add_SimpleEqual("A", "vz/A.hx", CStr(Math.Round(rat, 3)), "")
        MyXML.Add_SimpleEqual(GREEK_DELTA, "h.surface", CStr(Math.Round(ST.SETTL_DxSurface, I.RoundDX)), I.UnitD)
        MyXML.Add_SimpleEqual(GREEK_DELTA, "v.max", CStr(Math.Round(ST.SETTL_Max, I.RoundDX)), I.UnitD)
    End Sub

End Module

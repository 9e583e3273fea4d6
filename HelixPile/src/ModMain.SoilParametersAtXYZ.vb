Partial Module ModMain
#Region "UNITS CONVERSIONS"
    ''' <summary>
    ''' Scales every node in place by the factors in U, so calling twice applies the conversion
    ''' twice. Heads and coordinates use U.L, u uses U.S, and both permeabilities use U.Dx. An empty
    ''' grid is left as is.
    ''' </summary>
    Public Sub ModifyUnits_FlowNet(ByRef G As GroundWaterPoint(,), U As UnitConversion, DoRound As Boolean)
        Dim i, j As Integer
        Dim iU, jU As Integer
        iU = G.GetUpperBound(0)
        jU = G.GetUpperBound(1)
        For i = 0 To iU
            For j = 0 To jU
                G(i, j).H *= U.L
                G(i, j).Ho *= U.L
                G(i, j).Hp *= U.L
                G(i, j).u *= U.S
                G(i, j).kx *= U.Dx
                G(i, j).ky *= U.Dx
                G(i, j).X *= U.L
                G(i, j).Y *= U.L
            Next
        Next
        ' Rounding runs only after every node has been scaled. X and Y are never rounded, and kx
        ' and ky use a fixed 9 decimals instead of a precision from U.
        If DoRound = True Then
            For i = 0 To iU
                For j = 0 To jU
                    G(i, j).H = Math.Round(G(i, j).H, U.rL)
                    G(i, j).Ho = Math.Round(G(i, j).Ho, U.rL)
                    G(i, j).Hp = Math.Round(G(i, j).Hp, U.rL)
                    G(i, j).u = Math.Round(G(i, j).u, U.rS)
                    G(i, j).kx = Math.Round(G(i, j).kx, 9)
                    G(i, j).ky = Math.Round(G(i, j).ky, 9)
                Next
            Next
        End If

    End Sub
    Public Sub ModifyUnits_ProjectInfo(ByRef MyI As ProjectInformation, U As UnitConversion, DoRound As Boolean)
        MyI.Left *= U.L
        MyI.Right *= U.L
        MyI.Top *= U.L
        MyI.Bottom *= U.L
        If DoRound = True Then
            ' Rounds to a fixed 3 decimals, not U.rL.
            MyI.Left = Math.Round(MyI.Left, 3)
            MyI.Right = Math.Round(MyI.Right, 3)
            MyI.Top = Math.Round(MyI.Top, 3)
            MyI.Bottom = Math.Round(MyI.Bottom, 3)
        End If
    End Sub
    Public Sub ModifyUnits_SheetPile(ByRef S As SheetPile, U As UnitConversion, DoRound As Boolean)
        S.b *= U.D
        S.h *= U.D
        S.Tf *= U.D
        S.Tw *= U.D
        ' The length factor is divided out of A, Ixx and Sxx, treating them as quantities per
        ' length of wall. Example: U.A = 4 and U.L = 2 turn A = 3 into 6.
        S.A *= (U.A / U.L)
        S.Ixx *= (U.I / U.L)
        S.Sxx *= (U.Sx / U.L)
        ' A Zxx of zero or below is treated as absent and is left untouched by both scaling and
        ' rounding.
        If S.Zxx > 0 Then S.Zxx *= (U.Sx / U.L)
        S.W *= U.W

        If DoRound = True Then
            S.b = Math.Round(S.b, U.rD)
            S.h = Math.Round(S.h, U.rD)
            S.Tf = Math.Round(S.Tf, U.rD)
            S.Tw = Math.Round(S.Tw, U.rD)
            S.A = Math.Round(S.A, U.rA)
            S.Ixx = Math.Round(S.Ixx, U.rI)
            S.Sxx = Math.Round(S.Sxx, U.rSx)
            If S.Zxx > 0.0# Then S.Zxx = Math.Round(S.Zxx, U.rSx)
            S.W = Math.Round(S.W, U.rW)

        End If
    End Sub
    Public Sub ModifyUnits_SteelStrut(ByRef S As Strut, U As UnitConversion, DoRound As Boolean)
        S.BM.bf *= U.D
        S.BM.D *= U.D
        S.BM.k *= U.D
        S.BM.rT *= U.D
        S.BM.rX *= U.D
        S.BM.rY *= U.D
        S.BM.T *= U.D
        S.BM.tf *= U.D
        S.BM.tP *= U.D
        S.BM.tw *= U.D
        S.BM.A *= U.A
        S.BM.Fy *= U.fc
        S.Fall *= U.F
        S.Fmax *= U.F
        S.BM.Ixx *= U.I
        S.BM.Iyy *= U.I
        S.BM.J *= U.I
        ' Section moduli take U.I / U.D, one length power less than the inertias.
        S.BM.Sxx *= (U.I / U.D)
        S.BM.Syy *= (U.I / U.D)
        S.BM.Zxx *= (U.I / U.D)
        S.BM.Zyy *= (U.I / U.D)
        S.Lb *= U.L
        S.Hspace *= U.L
        S.BM.W *= U.W
        S.BM.E *= U.E
        ' Cw scales with length to the sixth power and is rounded to a fixed 1 decimal below.
        S.BM.Cw *= (U.D ^ 6)
        If DoRound = True Then
            S.BM.bf = Math.Round(S.BM.bf, U.rD)
            S.BM.D = Math.Round(S.BM.D, U.rD)
            S.BM.k = Math.Round(S.BM.k, U.rD)
            S.BM.rT = Math.Round(S.BM.rT, U.rD)
            S.BM.rX = Math.Round(S.BM.rX, U.rD)
            S.BM.rY = Math.Round(S.BM.rY, U.rD)
            S.BM.T = Math.Round(S.BM.T, U.rD)
            S.BM.tf = Math.Round(S.BM.tf, U.rD)
            S.BM.tP = Math.Round(S.BM.tP, U.rD)
            S.BM.tw = Math.Round(S.BM.tw, U.rD)
            S.BM.A = Math.Round(S.BM.A, U.rA)
            S.BM.Cw = Math.Round(S.BM.Cw, 1)
            S.BM.Fy = Math.Round(S.BM.Fy, U.rfc)
            S.Fall = Math.Round(S.Fall, U.rF)
            S.Fmax = Math.Round(S.Fmax, U.rF)
            S.BM.Ixx = Math.Round(S.BM.Ixx, U.rI)
            S.BM.Iyy = Math.Round(S.BM.Iyy, U.rI)
            S.BM.J = Math.Round(S.BM.J, U.rI)
            S.BM.Sxx = Math.Round(S.BM.Sxx, U.rSx)
            S.BM.Syy = Math.Round(S.BM.Syy, U.rSx)
            S.BM.Zxx = Math.Round(S.BM.Zxx, U.rSx)
            S.BM.Zyy = Math.Round(S.BM.Zyy, U.rSx)
            S.Lb = Math.Round(S.Lb, U.rL)
            S.Hspace = Math.Round(S.Hspace, U.rL)
            S.BM.W = Math.Round(S.BM.W, U.rW)
            S.BM.E = Math.Round(S.BM.E, U.rE)
        End If
    End Sub
#End Region
#Region "MISC"
    ''' <summary>
    ''' Blends blue, green and red along factor. A factor at or below 0 gives blue, and one at or
    ''' above 1 gives red.
    ''' </summary>
    Public Function interpolatedColor(factor As Double) As Color
        Dim Colors As Color() = New Color() {Color.FromArgb(255, 0, 0, 255), Color.FromArgb(255, 0, 255, 0), Color.FromArgb(255, 255, 0, 0)}
        If factor <= 0 Then
            Return Colors(Colors.GetLowerBound(0))
        ElseIf factor >= 1.0# Then
            Return Colors(Colors.GetUpperBound(0))
        End If
        ' lower is the colour just below factor, and fact is the share of the range each pair
        ' covers. The loop then turns factor into the fraction within that pair. Example: factor
        ' 0.75 gives lower 1 (green to red), fact 0.5 and a local factor of 0.5, so R and G are
        ' near 128 and B is 0.
        Dim lower = CInt(Math.Floor(CDec((Colors.GetUpperBound(0) - Colors.GetLowerBound(0)) * factor)) + Colors.GetLowerBound(0))
        Dim llim = Colors(lower)
        Dim ulim = If(lower < Colors.GetUpperBound(0), Colors(lower + 1), llim)
        Dim fact As Double = 1.0# / (Colors.GetUpperBound(0) - Colors.GetLowerBound(0))
        While factor >= fact
            factor = factor - fact
        End While
        factor /= fact
        Return System.Drawing.Color.FromArgb(255,
                                 ulim.R * factor + llim.R * (1.0# - factor),
                                 ulim.G * factor + llim.G * (1.0# - factor),
                                 ulim.B * factor + llim.B * (1.0# - factor))
    End Function
    ''' <summary>
    ''' Same blend over any palette. Nothing or an empty array gives black, and a single colour is
    ''' returned as is.
    ''' </summary>
    Public Function interpolatedColor(factor As Double, ByRef Colors() As Color) As Color
        If Colors Is Nothing Then Return Color.Black
        If Colors.Length = 0 Then Return Color.Black
        If Colors.Length = 1 Then Return Colors(Colors.GetLowerBound(0))
        If factor <= 0 Then
            Return Colors(Colors.GetLowerBound(0))
        ElseIf factor >= 1.0# Then
            Return Colors(Colors.GetUpperBound(0))
        End If
        Dim lower = CInt(Math.Floor(CDec((Colors.GetUpperBound(0) - Colors.GetLowerBound(0)) * factor)) + Colors.GetLowerBound(0))
        Dim llim = Colors(lower)
        Dim ulim = If(lower < Colors.GetUpperBound(0), Colors(lower + 1), llim)
        Dim fact As Double = 1.0# / (Colors.GetUpperBound(0) - Colors.GetLowerBound(0))
        While factor >= fact
            factor = factor - fact
        End While
        factor /= fact
        Return System.Drawing.Color.FromArgb(255,
                                 ulim.R * factor + llim.R * (1.0# - factor),
                                 ulim.G * factor + llim.G * (1.0# - factor),
                                 ulim.B * factor + llim.B * (1.0# - factor))
    End Function
#End Region
#Region "SOIL PARAMETERS"
    ''' <summary>
    ''' Sets MyVAL's c and FR from SL according to the undrained analysis mode. A soil type other
    ''' than 1, or a mode outside 0 to 3, leaves MyVAL as it was. In mode 2, a soil not marked
    ''' undrained also keeps MyVAL's values.
    ''' </summary>
    Public Sub AdjustSoilForUndrainedState(ByRef UndrainedAnalysis As Integer, ByRef SL As Soil, ByRef MyVAL As Soil)
        If SL.SoilType <> 1 Then Exit Sub 'only adjust clay soils
        Select Case UndrainedAnalysis
            Case 0
                'leaves C and FR regardless
                MyVAL.c = SL.c
                MyVAL.FR = SL.FR
            Case 1
                'use Su regardless
                MyVAL.FR = 0.0#
                MyVAL.c = SL.Su
            Case 2
                'check clay state, use Su or C/Phi
                If SL.IsUndrained = True Then
                    MyVAL.FR = 0.0#
                    MyVAL.c = SL.Su
                End If
            Case 3
                'use Phiu and Su
                MyVAL.FR = SL.FRu
                MyVAL.c = SL.Su
        End Select
    End Sub


    '''''''''''''''  1'STRENGTH array assignment function in terms of strength reduction factor C/C_fos_ij (SvE pg 231)
    Public Function SoilAt_XYZ_DS(ByRef MyN As Integer, ByRef X As Double, ByRef Z As Double, ByRef DS As DesignSection, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef UseRadians As Boolean, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef ForceNailMassParametersB As Boolean, ByRef Slabs As ConcreteSection(), ByRef P3 As Project3D_Deep, Optional ShearAngleRad As Double = 0.0#) As Soil
        ' Returns the soil at (X, Z) for stage MyN, with strata taken from one of three sources:
        ' the boring as given, the boring adjusted for soil zones, or an equivalent boring built
        ' from the first layer line. For sloping clay, c is then replaced by a slope-derived Su,
        ' except in Phiu–Su mode.
        Dim Uslopes As Integer, wallI As Integer
        Dim wallST As Stage

        'Use custom or original stratigraphy determination function
        Dim myVAL As New Soil(False)

        'determine proper stratigraphy condiiton
        If UseCustomLineMode = False Then
            If DS.SoilZones.Count = 0 Then
                'trivial case, no soil zones
                myVAL = SoilAt_XYZ_BASE(MyN, X, Z, DS, MyB, MySoils, tempUserCode, UseRadians, UseSlopeCodeB, ForceNailMassParametersB, P3, ShearAngleRad)


                'SLOPE AT X--------
                'account for sloping undrained clay
                If myVAL.SoilType = 1 And myVAL.UseClaySVEslope AndAlso DS.Staging(DS.GetWallIndexAtX(X)).S(MyN).UndrainedAnalysis <> 3 Then

                    ' Stages beyond the last slope search entry reuse the last one.
                    Uslopes = Math.Min(MyN, DS.SlopeSR.GetUpperBound(0))
                    ' The slope Su and the test above both use the stage of the wall found at X.
                    wallI = DS.GetWallIndexAtX(X)
                    wallST = DS.Staging(wallI).S(MyN)

                    'get slope applied su at given elevation
                    myVAL.c = SoilSuAt_XYZ(MyN, X, Z, wallST, MyB, MySoils, tempUserCode, True, UseSlopeCodeB, DS.SlopeSR(Uslopes), myVAL, DS, Slabs, P3)

                End If


                'additional soil zones which affect multiple boring interpretations and therefore affect stratigraphy assignment
            Else

                'lines exist for modifying wall mode layering
                'MUST account for multi-wall setups:
                'get equivalent boring strat and modifying soil zones

                'get modified boring:
                'modify boring for excavation line

                Dim myABlivI As New Boring(False, False)
                ' Zones are applied to myABlivI rather than to MyB, and the slope Su below uses
                ' the same adjusted boring.
                MyB.CopyTo(myABlivI, False, False)
                SoilZone.AdjustBoringForZones(myABlivI, MyN, X, MySoils, DS.SoilZones)

                'get SoilAt return type as normal
                myVAL = SoilAt_XYZ_BASE(MyN, X, Z, DS, myABlivI, MySoils, tempUserCode, UseRadians, UseSlopeCodeB, ForceNailMassParametersB, P3, ShearAngleRad)


                'SLOPE AT X--------
                'account for sloping undrained clay
                If myVAL.SoilType = 1 And myVAL.UseClaySVEslope AndAlso DS.Staging(DS.GetWallIndexAtX(X)).S(MyN).UndrainedAnalysis <> 3 Then

                    Uslopes = Math.Min(MyN, DS.SlopeSR.GetUpperBound(0))
                    wallI = DS.GetWallIndexAtX(X)
                    wallST = DS.Staging(wallI).S(MyN)

                    'get slope applied su at given elevation
                    myVAL.c = SoilSuAt_XYZ(MyN, X, Z, wallST, myABlivI, MySoils, tempUserCode, True, UseSlopeCodeB, DS.SlopeSR(Uslopes), myVAL, DS, Slabs, P3)

                End If

            End If

        Else

            Dim myABlivI As New Boring(False, False)
            ' In custom line mode the strata come from the first layer line only. Zones are
            ' applied on top only when any exist.
            DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, DS, myABlivI, MySoils, P3)
            If DS.SoilZones.Count > 0 Then
                SoilZone.AdjustBoringForZones(myABlivI, MyN, X, MySoils, DS.SoilZones)
            End If
            myVAL = SoilAt_XYZ_BASE(MyN, X, Z, DS, myABlivI, MySoils, tempUserCode, UseRadians, UseSlopeCodeB, ForceNailMassParametersB, P3, ShearAngleRad)

            'account for sloping undrained clay
            If myVAL.SoilType = 1 And myVAL.UseClaySVEslope AndAlso DS.Staging(DS.GetWallIndexAtX(X)).S(MyN).UndrainedAnalysis <> 3 Then

                Uslopes = Math.Min(MyN, DS.SlopeSR.GetUpperBound(0))
                wallI = DS.GetWallIndexAtX(X)
                wallST = DS.Staging(wallI).S(MyN)

                'get slope applied su at given elevation
                myVAL.c = SoilSuAt_XYZ(MyN, X, Z, wallST, myABlivI, MySoils, tempUserCode, True, UseSlopeCodeB, DS.SlopeSR(Uslopes), myVAL, DS, Slabs, P3)

            End If
        End If
        Return myVAL
    End Function


    ''' <summary>
    ''' Same flow as SoilAt_XYZ_DS, but with the stage and wall supplied by the caller. j stays 0,
    ''' so only the first slope search entry is ever used.
    ''' </summary>
    Public Function SoilAt_XYZ(MyN As Integer, X As Double, Z As Double, ByRef MyST As Stage, ByRef MyB As Boring, ByRef MyW As WallInstance, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef UseRadians As Boolean, ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef ForceNailMassParametersB As Boolean, ByRef Slabs As ConcreteSection(), ByRef P3 As Project3D_Deep, Optional ShearAngleRad As Double = 0.0#) As Soil

        Dim myVAL As New Soil(False)
        Dim j As Integer = 0    'index for current slopeSR loop (wall index is not relevant to al most all cases, which is why it is assumed 0 unless multiple waull case is detected
        'single slope code for clay

        'determine proper stratigraphy condiiton
        If UseCustomLineMode = False Then
            If DS.SoilZones.Count = 0 Then
                'trivial case, no soil zones
                myVAL = SoilAt_XYZ_BASE(MyN, X, Z, MyST, MyB, MyW, MySoils, tempUserCode, UseRadians, UseSlopeCodeB, DS.SlopeSR(j), DS, P3, ShearAngleRad)

                'SLOPE AT SU--------
                'account for sloping undrained clay
                If myVAL.SoilType = 1 And myVAL.UseClaySVEslope AndAlso MyST.UndrainedAnalysis <> 3 Then
                    'get slope applied su at given elevation
                    myVAL.c = SoilSuAt_XYZ(MyN, X, Z, MyST, MyB, MySoils, tempUserCode, True, UseSlopeCodeB, DS.SlopeSR(j), myVAL, DS, Slabs, P3)
                End If


                'additional soil zones which affect multiple boring interpretations and therefore affect stratigraphy assignment
            Else
                'lines exist for modifying wall mode layering
                'get equivalent boring strat and modifying soil zones
                'modify boring for excavation line

                'get modified boring:
                Dim myABlivI As New Boring(False, False)
                MyB.CopyTo(myABlivI, False, False)
                SoilZone.AdjustBoringForZones(myABlivI, MyN, X, MySoils, DS.SoilZones)

                'get SoilAt return type as normal
                myVAL = SoilAt_XYZ_BASE(MyN, X, Z, MyST, myABlivI, MyW, MySoils, tempUserCode, UseRadians, UseSlopeCodeB, DS.SlopeSR(j), DS, P3, ShearAngleRad)

                'account for sloping undrained clay
                If myVAL.SoilType = 1 And myVAL.UseClaySVEslope AndAlso MyST.UndrainedAnalysis <> 3 Then
                    'get slope applied su at given elevation
                    myVAL.c = SoilSuAt_XYZ(MyN, X, Z, MyST, myABlivI, MySoils, tempUserCode, True, UseSlopeCodeB, DS.SlopeSR(j), myVAL, DS, Slabs, P3)
                End If

            End If

        Else
            Dim myABlivI As New Boring(False, False)
            DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, DS, myABlivI, MySoils, P3)

            If DS.SoilZones.Count > 0 Then
                SoilZone.AdjustBoringForZones(myABlivI, MyN, X, MySoils, DS.SoilZones)
            End If

            myVAL = SoilAt_XYZ_BASE(MyN, X, Z, MyST, myABlivI, MyW, MySoils, tempUserCode, UseRadians, UseSlopeCodeB, DS.SlopeSR(j), DS, P3, ShearAngleRad)

            'SLOPE AT SU--------
            'account for sloping undrained clay
            If myVAL.SoilType = 1 And myVAL.UseClaySVEslope AndAlso MyST.UndrainedAnalysis <> 3 Then

                'get slope applied su at given elevation
                myVAL.c = SoilSuAt_XYZ(MyN, X, Z, MyST, myABlivI, MySoils, tempUserCode, True, UseSlopeCodeB, DS.SlopeSR(j), myVAL, DS, Slabs, P3)

            End If
        End If
        Return myVAL
    End Function

    '''''''''''''''  1'STRENGTH array assignment function in terms of strength reduction factor C/C_fos_ij (SvE pg 231)
    Public Function SoilAt_XYZ_BASE(MyN As Integer, X As Double, Z As Double, ByRef MyST As Stage, ByRef MyB As Boring, ByRef MyW As WallInstance, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef UseRadians As Boolean, ByRef UseSlopeSearchCode As Boolean, ByRef SL As SlopeSearch, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep, Optional ThetaAngleRad As Double = 0.0#) As Soil

        'SEE SVE 21.5.4 for friction angle definitions in Eqs 21.19-21.23
        'cr is assumed 1.0 (ignored) so FR_cv = FR
        Dim i As Integer, Z_SL As Integer
        Dim myVAL As New Soil(False)
        Dim CFSvl As Double, CFa As Double


        'set boundary values
        myVAL.c = 0.0
        myVAL.FR = 0.0
        myVAL.gd = 0.0
        myVAL.gt = 0.0


        'define location index i on soil column with respect to elevation Z
        Dim yTop As Double = Y_Surface(MyN, X, MyST, MyW, P3, False)

        'SOIL BELOW TOP SURFACE (soil above grade keeps the boundary values)
        If Z <= yTop Then
            Z_SL = 1
            ' A point at or above the top of layer 1, but still at or below grade, takes layer 1
            ' without searching.
            If Z >= MyB.MyLayers(1).EL Then GoTo myTAG

            ' Z_SL ends at the highest index whose EL lies above Z. With elevations falling as the
            ' index grows, that is the layer holding Z, and a point exactly on a boundary belongs
            ' to the layer above. Example: EL(1)=10, EL(2)=5, EL(3)=0 gives Z=3 -> 2, Z=5 -> 1,
            ' Z=-2 -> 3.
            For i = 0 To MyB.Nlayers
                If Z < MyB.MyLayers(i).EL Then
                    Z_SL = i
                Else
                    'do nothing
                End If
            Next

myTAG:
            MySoils(MyB.MyLayers(Z_SL).LayerIndx).CopyTo(myVAL, False, False)

            'UNDRAINED CHECK
            If MySoils(MyB.MyLayers(Z_SL).LayerIndx).SoilType = 1 Then
                Select Case MyST.UndrainedAnalysis
                    Case 0
                        'leaves C and FR regardless
                        myVAL.c = MySoils(MyB.MyLayers(Z_SL).LayerIndx).c
                        myVAL.FR = MySoils(MyB.MyLayers(Z_SL).LayerIndx).FR
                    Case 1
                        'use Su regardless
                        myVAL.FR = 0.0#
                        myVAL.c = MySoils(MyB.MyLayers(Z_SL).LayerIndx).Su
                    Case 2
                        'check clay state, use Su or C/Phi
                        If MySoils(MyB.MyLayers(Z_SL).LayerIndx).IsUndrained = True Then
                            myVAL.FR = 0.0#
                            myVAL.c = MySoils(MyB.MyLayers(Z_SL).LayerIndx).Su
                        End If
                    Case 3
                        'use Phiu and Su
                        myVAL.FR = MySoils(MyB.MyLayers(Z_SL).LayerIndx).FRu
                        myVAL.c = MySoils(MyB.MyLayers(Z_SL).LayerIndx).Su
                End Select
            End If

            'compute Anisotropic strength now (AFTER USING UNDRAINED STRATEGY)
            If myVAL.AnisotropyModel > 0 Then myVAL.SetAdjustedStrength(ThetaAngleRad, True, MyST.UndrainedAnalysis)
        End If


        'GET SLOPES
        Dim CFl As Double, PFl As Double
        Dim UseUserCode As Boolean = False

        'adjust stabiilty slope angle strength factor
        If MyST.UseMultipleCodes = True OrElse UseSlopeSearchCode = False Then
            'use stage strength factors from the stage soil code

            If myVAL.UseInVariation = True And MyST.SoilCode_Use = True And MyST.UseMultipleCodes = False Then
                CFl = 1.0#
                CFSvl = 1.0#
                PFl = 1.0#
                CFa = 1.0#

                PFl = MOD_SoilCodes.SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Fr
                CFl = MOD_SoilCodes.SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_C
                CFSvl = MOD_SoilCodes.SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Su
            Else
                'factors come from the user code, if any
                UseUserCode = True
            End If
        End If

        ' With a single code and the slope search code selected, the slope search factors are used
        ' instead of the stage factors. CFa is reset to 1 and then chosen per soil below.
        If UseUserCode = False Then
            'adjust stabiilty slope angle strength factor
            If UseSlopeSearchCode = True Then
                'use slope search strength factors
                CFa = 1.0#
                PFl = MOD_SoilCodes.SoilCodes(SL.SoilCode_Index).S(SL.SoilCode_Case).F_Fr
                CFl = MOD_SoilCodes.SoilCodes(SL.SoilCode_Index).S(SL.SoilCode_Case).F_C
                CFSvl = MOD_SoilCodes.SoilCodes(SL.SoilCode_Index).S(SL.SoilCode_Case).F_Su
            End If

            'determine if undrained and IF UNDRAINED, use CFSVL else use CFl or whichever
            If MySoils(MyB.MyLayers(Z_SL).LayerIndx).SoilType = 1 Then

                ' CFa divides c. It is the Su factor when c holds Su and the c/phi factor when c
                ' holds drained cohesion, matching the strength picked earlier for the same mode.
                Select Case MyST.UndrainedAnalysis

                    Case 0  'use C/phi Safety Factors regardless
                        CFa = CFl
                    Case 1  'Su
                        CFa = CFSvl
                    Case 2  'use based on undrained state
                        If MySoils(MyB.MyLayers(Z_SL).LayerIndx).IsUndrained = True Then
                            CFa = CFSvl
                        Else
                            CFa = CFl
                        End If

                    Case 3  'Phiu and su

                        CFa = CFSvl     'Mod again for Phiu-Su data file inputs/outputs: Repatch to CFSvl for deep design sheme

                End Select


                'convert sa's from C/Phi model into Undrained Analysis Model if applicable (PhiU computed, Su computed)
                '=0 per eq 21.12, for checking eq consistency, otherwise use: FRu = atan(tan(FRu)/CF_Su)

                'PART (1)
                myVAL.FRu = Math.Atan(Math.Tan(myVAL.FRu * Math.PI / 180) / CFSvl) * 180 / Math.PI
                'PART (2)
                myVAL.FRcv = Math.Atan(Math.Tan(myVAL.FRcv * Math.PI / 180) / PFl) * 180 / Math.PI
                'PART (3)
                myVAL.FRpeak = Math.Atan(Math.Tan(myVAL.FRpeak * Math.PI / 180) / PFl) * 180 / Math.PI

            Else
                CFa = CFl
                ' FRcv and FRpeak are derived from FR before FR itself is reduced at the end of
                ' this block. Moving them after that step would reduce them twice.
                myVAL.FRcv = Math.Atan(Math.Tan(myVAL.FR * Math.PI / 180) / PFl) * 180 / Math.PI
                myVAL.FRpeak = Math.Atan(Math.Tan(myVAL.FR * Math.PI / 180) / PFl) * 180 / Math.PI
            End If


            'check clay and undrained analysis use Phi=0 strength assignments


            If MySoils(MyB.MyLayers(Z_SL).LayerIndx).SoilType = 1 And MyST.UndrainedAnalysis = 3 Then
                ' For Phiu–Su analysis of clay, the Su factor replaces the friction factor for FR
                ' only. FRcv and FRpeak above have already used the original PFl.
                PFl = CFSvl
            End If

            ' Angles are reduced through their tangent, not divided directly. Example: FR = 30 deg
            ' with PFl = 1.25 gives atan(0.577 / 1.25), about 24.8 deg. Likewise c = 50 with CFa =
            ' 1.5 gives 33.3.
            myVAL.FR = Math.Atan(Math.Tan(myVAL.FR * Math.PI / 180) / PFl) * 180 / Math.PI
            myVAL.c = myVAL.c / CFa

        ElseIf myVAL.UseInVariation = True And MyST.UseMultipleCodes = True Then
            'use the user code strength factors
            CFl = 1.0#
            CFSvl = 1.0#
            PFl = 1.0#
            CFa = 1.0#

            ' Only the first case of the user code is read.
            PFl = tempUserCode.S(0).F_Fr
            CFl = tempUserCode.S(0).F_C
            CFSvl = tempUserCode.S(0).F_Su

            If MySoils(MyB.MyLayers(Z_SL).LayerIndx).SoilType = 1 Then

                Select Case MyST.UndrainedAnalysis

                    Case 0  'use C/phi Safety Factors regardless
                        CFa = CFl
                    Case 1  'Su
                        CFa = CFSvl
                    Case 2  'use based on undrained state
                        If MySoils(MyB.MyLayers(Z_SL).LayerIndx).IsUndrained = True Then
                            CFa = CFSvl
                        Else
                            CFa = CFl
                        End If

                    Case 3  'Phiu and su
                        CFa = CFSvl

                End Select

                myVAL.FRu = Math.Atan(Math.Tan(myVAL.FRu * Math.PI / 180) / CFSvl) * 180 / Math.PI
                myVAL.FRcv = Math.Atan(Math.Tan(myVAL.FRcv * Math.PI / 180) / PFl) * 180 / Math.PI
                myVAL.FRpeak = Math.Atan(Math.Tan(myVAL.FRpeak * Math.PI / 180) / PFl) * 180 / Math.PI

            Else
                CFa = CFl
            End If

            If MySoils(MyB.MyLayers(Z_SL).LayerIndx).SoilType = 1 And MyST.UndrainedAnalysis = 3 Then
                PFl = CFSvl
            End If

            myVAL.FR = Math.Atan(Math.Tan(myVAL.FR * Math.PI / 180) / PFl) * 180 / Math.PI
            myVAL.c = myVAL.c / CFa
        End If

        'A WARNING ON NON DIMENSIONAL OR DIMENSIONAL SAFETY FACTORS for slope analysis
        'NO CONVERSIONS OF FR are necessary for FOS= tan(fos)/tan(f) vs tan(fos/f)
        'IN SlopeStabil. it is the same thing.


        'CONVERT TO RADIANS  IF REQUIRED..
        If UseRadians Then
            ' Only FR, FRcv and FRpeak are converted, so FRu stays in degrees. All the factoring
            ' above works in degrees, so this must remain the last step.
            myVAL.FR *= Math.PI / 180
            myVAL.FRcv *= Math.PI / 180
            myVAL.FRpeak *= Math.PI / 180
        End If

        Return myVAL

    End Function

#End Region

End Module

' Estimates the ultimate pull-out capacity of a tieback's fixed length by sampling nF+1 equally
' spaced nodes along it and summing perimeter times unit resistance with the trapezoid rule. The
' fixed length starts Lfree back from the head along the tieback angle and runs a further Lfix in
' the same direction. Flags choose one of three cases: a user pressure applied over the whole
' fixed length, friction and adhesion derived from effective stresses at each node, or a bond
' value taken from the soil at each node. Node coordinates, stresses and unit resistances are
' written into STRP, and text describing the method is appended to tempECHO.
Imports HelixPile.MOD_StageClass

Partial Module MOD_Tiebacks
    Partial Public Class Tieback

        ''' <summary>
        ''' STRP receives per-node results. Any support type other than 0 with UseSoilBonds False
        ''' leaves the result at the function's default of zero.
        ''' </summary>
        Public Function Tieback_CAPG(ByVal MyN As Integer, ByRef MyTB As Support, ByRef MyST As Stage, ByRef GWT As GroundWaterStageData, ByVal MyB As Boring, ByVal nF As Integer, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef UseSoilBonds As Boolean, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef tempECHO As String, ByRef STRP As StressPoint, ByRef P3 As Project3D_Deep) As Double

            ' Each STRP array gets upper bound nF, giving nF+1 nodes from the start of the fixed
            ' length (index 0) to its end (index nF). ReDim without Preserve discards values from
            ' any earlier call.
            ReDim STRP.c(nF) : ReDim STRP.X(nF) : ReDim STRP.Y(nF) : ReDim STRP.Z(nF)
            ReDim STRP.Vpile(nF)

            ReDim STRP.Omega(nF) : ReDim STRP.NHsectionID(nF)
            ReDim STRP.HasExternalCasing(nF) : ReDim STRP.percentageL(nF) : ReDim STRP.Lid(nF)
            ReDim STRP.PER(nF) : ReDim STRP.SHeff(nF) : ReDim STRP.SVeff(nF) : ReDim STRP.SVtot(nF)
            ReDim STRP.KhLat(nF) : ReDim STRP.KaLat(nF) : ReDim STRP.KpLat(nF) : ReDim STRP.SVtot(nF)
            ReDim STRP.fr(nF) : ReDim STRP.tf_shaft(nF) : ReDim STRP.tf_down(nF)
            ReDim STRP.dyGlobal(nF) : ReDim STRP.tf_shaftForTorque(nF)
            ReDim STRP.tf_cylinder(nF)
            ReDim STRP.N60(nF)
            ReDim STRP.N60_NotDepthCorrected(nF) : ReDim STRP.Nspt(nF) : ReDim STRP.N10(nF)
            ReDim STRP.q(nF)

            ReDim STRP.D_Cylinder(nF) : ReDim STRP.D_Shaft(nF)
            ReDim STRP.D_FINS(nF)
            ReDim STRP.xWidth(nF) : ReDim STRP.yWidth(nF) : ReDim STRP.dz_soil(nF)
            ReDim STRP.uWaveX(nF) : ReDim STRP.uWaveY(nF) : ReDim STRP.uFlowX(nF) : ReDim STRP.uFlowY(nF)
            ReDim STRP.FRADIAL(nF)

            Dim i As Integer
            ' These local arrays have the same nF+1 bounds as STRP. AxialForce holds the
            ' fixed-length diameter at every node, not a force.
            Dim AxialForce(nF), ks(nF), tf_cyl(nF) As Double
            Dim dz As Double
            Dim Sigma_il As Soil = New Soil(False)
            Dim tempSoil As Soil = New Soil(False)
            Dim Gam_w As Double = 1000#
            Dim POC_pot As Double

            Dim ConvL_toInternational As Double
            ' This branch sets the factor applied to the capacity. MyU 1 uses a fixed 0.144, other
            ' systems use ConvC, and MyU 5 scales that by 10000. Gam_w is 1/ConvC in both cases,
            ' so dividing cohesion by it multiplies by ConvC.
            If MyU = 1 Then
                Gam_w = 1 / DS.ProjectInfo.ConvC
                ConvL_toInternational = 0.144
            Else
                Gam_w = 1 / DS.ProjectInfo.ConvC
                ConvL_toInternational = DS.ProjectInfo.ConvC
                If MyU = 5 Then ConvL_toInternational *= 10000
            End If

            Dim iLay, iLayHead As Integer

            ' This is the tieback angle in radians. Nodes step by cos(alfa) in X and sin(alfa) in
            ' Z, so each step has length dz along the tieback axis.
            Dim alfa As Double = MyTB.Angle * Math.PI / 180.0

            ' With a user pressure (type 0 and IsPressured), the capacity is the closed form
            ' π·D·Pressure·Lfix times the unit factor, and STRP is left unfilled. For example, D
            ' 0.15, pressure 100 and Lfix 6 give about 282.7 before conversion.
            If UseSoilBonds = False Then
                '----- anchor when applied as a support (from limit load input):
                If MyTB.Type = 0 And IsPressured = True Then

                    'Apply pressure for the whole anchor length
                    Tieback_CAPG = Math.PI * (Me.Dfix / DS.ProjectInfo.ConvLD) * Pressure * MyTB.Lfix * ConvL_toInternational
                    tempECHO = tempECHO & "User pressure bond (tieback section): qU= " & CStr(Pressure)

                ElseIf MyTB.Type = 0 Then

                    Dim Lead As Double
                    Dim AdhesionFactor As Double

                    ' The start of the fixed length is found by walking Lfree back from the head
                    ' along the tieback direction.
                    STRP.X(0) = MyTB.X - MyTB.Lfree * Math.Cos(alfa)
                    STRP.Z(0) = MyTB.Z - MyTB.Lfree * Math.Sin(alfa)

                    Lead = Water_EL(MyN, GWT, STRP.X(0))
                    POC_pot = Water_UatXYZ(MyN, GWT, MyST, MyST, STRP.X(0), STRP.Z(0), 0.0F, MyU, DS.ProjectInfo, DS)

                    ' In custom line mode, the equivalent boring for this X is generated before
                    ' the stress, soil and layer lookups at the same X. Every node below keeps
                    ' this order.
                    If UseCustomLineMode = True Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, STRP.X(0), DS, MyB, MySoils, P3)

                    STRP.SVeff(0) = SVE(MyN, STRP.X(0), STRP.Z(0), Lead, POC_pot, MyST, MyB, True, MyU, MySoils, DS, True, False, MOD_SoilCodes.SoilCodes(0), False)
                    STRP.SVtot(0) = STRP.SVeff(0) + POC_pot

                    AxialForce(0) = Dfix / DS.ProjectInfo.ConvLD
                    dz = MyTB.Lfix / nF

                    'soil at head point
                    Sigma_il = SoilAt_XYZ(MyN, STRP.X(0), STRP.Z(0), MyST, MyB, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, False)

                    'layer at head point
                    iLayHead = LayerAt_XYZ(MyN, STRP.X(0), STRP.Z(0), MyST, MyB, DS, False)
                    ' A negative layer index means no layer was found at the point, so the
                    ' horizontal stress is set to zero rather than read from Ko.
                    If iLayHead >= 0 Then
                        STRP.SHeff(0) = STRP.SVeff(0) * MyB.Ko(iLayHead)
                    Else
                        STRP.SHeff(0) = 0.0F
                    End If
                    ' ks averages the vertical stress resolved with cos(alfa) and the horizontal
                    ' stress resolved with sin(alfa), with the horizontal term entering twice. For
                    ' example, SVeff 100, SHeff 50 and alfa 30° give (86.6+25+25)/2 ≈ 68.3.
                    ks(0) = (Math.Abs(STRP.SVeff(0) * Math.Cos(alfa)) + Math.Abs(STRP.SHeff(0) * Math.Sin(alfa)) + Math.Abs(STRP.SHeff(0) * Math.Sin(alfa))) / 2.0F  'normal component to tieback
                    ' This head value combines friction with c/Gam_w. Node 0 is evaluated again
                    ' below, and that result replaces this one.
                    STRP.tf_shaft(0) = ks(0) * Math.Tan(Sigma_il.FR * Math.PI / 180.0) + Sigma_il.c / Gam_w

                    Dim DFR_mult_TB As Double
                    tempECHO = tempECHO & " Integral sv.eff at each node" & CStr(Pressure)
                    ' DFRmult scales only the friction part of the unit resistance. The trace
                    ' records it only when it differs from 1.
                    If UseDFR_mult = True Then DFR_mult_TB = DFRmult Else DFR_mult_TB = 1.0F
                    If DFR_mult_TB <> 1.0F Then tempECHO = tempECHO & " x FRmult(" & CStr(Math.Round(DFR_mult_TB, 3)) & ")"

                    ' Node 0 is evaluated a second time, now passing tempUserCode to SVE. Its
                    ' SVeff, SVtot, SHeff and tf_shaft replace those written above.
                    i = 0
                    Lead = Water_EL(MyN, GWT, STRP.X(i))
                    POC_pot = Water_UatXYZ(MyN, GWT, MyST, MyST, STRP.X(i), STRP.Z(i), 0.0F, MyU, DS.ProjectInfo, DS)

                    If UseCustomLineMode = True Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, STRP.X(i), DS, MyB, MySoils, P3)

                    STRP.SVeff(i) = SVE(MyN, STRP.X(i), STRP.Z(i), Lead, POC_pot, MyST, MyB, True, MyU, MySoils, DS, True, False, tempUserCode, True)
                    STRP.SVtot(i) = STRP.SVeff(i) + POC_pot

                    AxialForce(i) = AxialForce(0)

                    'soil at head point
                    tempSoil = SoilAt_XYZ(MyN, STRP.X(i), STRP.Z(i), MyST, MyB, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, False)

                    'layer at head point
                    iLay = LayerAt_XYZ(MyN, STRP.X(i), STRP.Z(i), MyST, MyB, DS, False)
                    If iLay >= 0 Then
                        STRP.SHeff(0) = STRP.SVeff(0) * MyB.Ko(iLay)
                    Else
                        STRP.SHeff(0) = 0.0F
                    End If

                    ' The adhesion factor defaults to 1 and is looked up only for soils with
                    ' positive cohesion. Cohesionless soil therefore gives a tf_cyl of zero.
                    AdhesionFactor = 1.0F
                    If tempSoil.c > 0.0F Then
                        AdhesionFactor = TB_Adhesion(Me, tempSoil.c / Gam_w)
                    End If
                    ks(i) = (Math.Abs(STRP.SVeff(i) * Math.Cos(alfa)) + Math.Abs(STRP.SHeff(i) * Math.Sin(alfa)) + Math.Abs(STRP.SHeff(i) * Math.Sin(alfa))) / 2.0F  'normal component to tieback
                    ' Friction and adhesion are kept apart here, with tf_shaft = DFR·ks·tan(φ) and
                    ' tf_cyl = adhesion × Cmult × c/Gam_w. The integral adds the two.
                    STRP.tf_shaft(i) = DFR_mult_TB * ks(i) * Math.Tan(tempSoil.FR * Math.PI / 180.0)
                    tf_cyl(i) = AdhesionFactor * Me.Cmult * tempSoil.c / Gam_w

                    STRP.D_Shaft(0) = AxialForce(0)
                    ' Nodes 1..nF march from the start node in steps of dz = Lfix/nF. With nF of
                    ' 0, this loop does not run and the capacity stays zero.
                    For i = 1 To nF
                        STRP.X(i) = STRP.X(0) - dz * Math.Cos(alfa) * i
                        STRP.Z(i) = STRP.Z(0) - dz * Math.Sin(alfa) * i
                        STRP.D_Shaft(i) = AxialForce(0)

                        Lead = Water_EL(MyN, GWT, STRP.X(i)) : POC_pot = Water_UatXYZ(MyN, GWT, MyST, MyST, STRP.X(i), STRP.Z(i), 0.0F, MyU, DS.ProjectInfo, DS)

                        If UseCustomLineMode = True Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, STRP.X(i), DS, MyB, MySoils, P3)

                        ' Interior nodes call SVE with the default soil code, unlike the node-0
                        ' pass.
                        STRP.SVeff(i) = SVE(MyN, STRP.X(i), STRP.Z(i), Lead, POC_pot, MyST, MyB, True, MyU, MySoils, DS, True, False, MOD_SoilCodes.SoilCodes(0), False)
                        STRP.SVtot(i) = STRP.SVeff(i) + POC_pot

                        AxialForce(i) = AxialForce(0)

                        'soil at next node
                        tempSoil = SoilAt_XYZ(MyN, STRP.X(i), STRP.Z(i), MyST, MyB, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, False)

                        'layer at next node
                        iLay = LayerAt_XYZ(MyN, STRP.X(i), STRP.Z(i), MyST, MyB, DS, False)
                        If iLay >= 0 Then
                            STRP.SHeff(i) = STRP.SVeff(i) * MyB.Ko(iLay)
                        Else
                            STRP.SHeff(i) = 0.0F
                        End If

                        AdhesionFactor = 1.0F
                        If tempSoil.c > 0.0F Then
                            AdhesionFactor = TB_Adhesion(Me, tempSoil.c / Gam_w)
                        End If

                        ks(i) = (Math.Abs(STRP.SVeff(i) * Math.Cos(alfa)) + Math.Abs(STRP.SHeff(i) * Math.Sin(alfa)) + Math.Abs(STRP.SHeff(i) * Math.Sin(alfa))) / 2.0F  'normal component to tieback
                        STRP.tf_shaft(i) = DFR_mult_TB * ks(i) * Math.Tan(tempSoil.FR * Math.PI / 180.0)
                        tf_cyl(i) = AdhesionFactor * Me.Cmult * tempSoil.c / Gam_w

                        ' Each trapezoid step between nodes i-1 and i adds π·dz times the average
                        ' of (friction + adhesion) × diameter. For example, dz 1, diameter 0.15
                        ' and unit resistances 10 and 12 add π·(1.5+1.8)/2 ≈ 5.18.
                        Tieback_CAPG += Math.PI * dz * ((STRP.tf_shaft(i - 1) + tf_cyl(i - 1)) * AxialForce(i - 1) + (STRP.tf_shaft(i) + tf_cyl(i)) * AxialForce(i)) / 2.0F

                    Next

                End If

            ElseIf UseSoilBonds = True Then

                ' Bond mode uses neither stresses nor pore pressure. Each node's unit resistance
                ' is the Bond of the soil found there, or zero outside any layer.
                tempECHO = tempECHO & " From qSkin.ultimate each soil type"

                STRP.X(0) = MyTB.X - MyTB.Lfree * Math.Cos(alfa)
                STRP.Z(0) = MyTB.Z - MyTB.Lfree * Math.Sin(alfa)

                AxialForce(0) = Dfix / DS.ProjectInfo.ConvLD
                dz = MyTB.Lfix / nF

                If UseCustomLineMode = True Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, STRP.X(0), DS, MyB, MySoils, P3)

                'soil at head point
                Sigma_il = SoilAt_XYZ(MyN, STRP.X(0), STRP.Z(0), MyST, MyB, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, False)

                'layer at head point
                iLayHead = LayerAt_XYZ(MyN, STRP.X(0), STRP.Z(0), MyST, MyB, DS, False)
                If iLayHead >= 0 Then
                    STRP.tf_shaft(0) = Sigma_il.Bond
                Else
                    STRP.tf_shaft(0) = 0.0F
                End If

                ' Node 0 is looked up again at the same point, and its tf_shaft replaces the head
                ' value set just above.
                i = 0 : AxialForce(i) = AxialForce(0) : STRP.D_Shaft(i) = AxialForce(0)

                If UseCustomLineMode = True Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, STRP.X(i), DS, MyB, MySoils, P3)

                'soil at head point
                tempSoil = SoilAt_XYZ(MyN, STRP.X(i), STRP.Z(i), MyST, MyB, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, False)

                'layer at head point
                iLay = LayerAt_XYZ(MyN, STRP.X(i), STRP.Z(i), MyST, MyB, DS, False)
                If iLay >= 0 Then
                    STRP.tf_shaft(i) = tempSoil.Bond
                Else
                    STRP.tf_shaft(i) = 0.0F
                End If

                For i = 1 To nF

                    STRP.X(i) = STRP.X(0) - dz * Math.Cos(alfa) * i
                    STRP.Z(i) = STRP.Z(0) - dz * Math.Sin(alfa) * i

                    AxialForce(i) = AxialForce(0)
                    STRP.D_Shaft(i) = AxialForce(0)

                    If UseCustomLineMode = True Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, STRP.X(i), DS, MyB, MySoils, P3)

                    'soil at next node
                    tempSoil = SoilAt_XYZ(MyN, STRP.X(i), STRP.Z(i), MyST, MyB, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, False)

                    'layer at next node
                    iLay = LayerAt_XYZ(MyN, STRP.X(i), STRP.Z(i), MyST, MyB, DS, False)

                    If iLay >= 0 Then
                        STRP.tf_shaft(i) = tempSoil.Bond
                    Else
                        STRP.tf_shaft(i) = 0.0F
                    End If

                    ' Each step adds the trapezoid average of bond × diameter. For example, bonds
                    ' 20 and 30 with diameter 0.2 and dz 0.5 add π·0.5·(4+6)/2 ≈ 7.85.
                    Tieback_CAPG += Math.PI * dz * (STRP.tf_shaft(i - 1) * AxialForce(i - 1) + STRP.tf_shaft(i) * AxialForce(i)) / 2.0F
                Next
                ' In this branch the unit factor is applied once, to the summed total after all
                ' steps.
                Tieback_CAPG *= ConvL_toInternational
            End If

        End Function

    End Class

End Module

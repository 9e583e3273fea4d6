' Computes the ground pull-out capacity along a tieback's fixed length, as a Double, and appends a
' text trace of the method to tempECHO. It works in one of three modes. A user pressure bond gives
' π·D·q·Lfix directly. A frictional integral samples effective stress, lateral stress, friction
' and adhesion at nF+1 nodes along the bond and integrates them by the trapezoid rule. A soil-bond
' mode integrates each soil's Bond value the same way. Soil, layer and stress lookups at each node
' depend on the equivalent boring being regenerated first when UseCustomLineMode is set.
Option Explicit On
Partial Module MOD_Tiebacks


    Partial Public Class Tieback

        '------------------------------------------------------------------------------------------
        Public Function Tieback_CAPG(ByVal MyN As Integer, ByRef MyTB As Support, ByRef MyST As Stage, ByRef GWT As GroundWaterStageData, ByVal MyB As Boring, ByVal nF As Integer, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef UseSoilBonds As Boolean, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef tempECHO As String, ByRef P3 As Project3D_Deep) As Double
            Dim i As Integer
            Dim k As Integer
            Dim k0 As Integer
            Dim MyX(nF) As Double
            Dim MyZ(nF) As Double
            Dim MyD(nF) As Double
            Dim MyVeff(nF) As Double
            Dim MyVeff_A(nF) As Double
            Dim MySuff(nF) As Double
            Dim MyKof_f(nF) As Double
            Dim MyFI(nF) As Double
            Dim MyCo(nF) As Double
            Dim MyCc(nF) As Double
            Dim CapG As Double
            Dim dz As Double
            Dim tempSoil As New Soil(False)
            Dim MyMat As New Soil(False)
            Dim k_SU As Double = 1000
            Dim k_SIG As Double


            ' k_SU divides cohesion to put it in stress units. k_SIG scales the result of the
            ' pressure and soil-bond modes only, not the frictional integral. When MyU = 5, k_SIG
            ' is ConvC multiplied by 10000.
            If MyU = 1 Then
                k_SU = 1 / DS.ProjectInfo.ConvC
                k_SIG = 0.144
            Else
                k_SU = 1 / DS.ProjectInfo.ConvC
                k_SIG = DS.ProjectInfo.ConvC
                If MyU = 5 Then k_SIG = k_SIG * 10000

            End If

            ' The angle is converted from degrees to radians. Nodes step from the head by
            ' subtracting L·cos(Teta) in X and L·sin(Teta) in Z.
            Dim Teta As Double = MyTB.Angle * Math.PI / 180

            '
            ' GENERAL FORMULA
            '
            ' Fcapg = pi * dfix * Integral( SUM( c * dA(z) * Tan(Fi) + K0 * veff(z) * dtan(teta) * dA(z))*dz
            '

            If Not UseSoilBonds Then
                ' Only Type 0 is handled when soil bonds are off, so any other type returns 0.
                ' Example: D = 0.15, Pressure = 100 and Lfix = 10 give π·0.15·100·10 ≈ 471.2,
                ' which is then multiplied by k_SIG.
                If MyTB.Type = 0 And IsPressured Then
                    CapG = Math.PI * (Dfix / DS.ProjectInfo.ConvLD) * Pressure * MyTB.Lfix * k_SIG
                    tempECHO = tempECHO & "User pressure bond (tieback section): qU= " & Pressure
                ElseIf MyTB.Type = 0 Then

                    ' Node 0 is the start of the bonded zone, reached by moving back Lfree along
                    ' the tieback axis from the head.
                    MyX(0) = MyTB.X - MyTB.Lfree * Math.Cos(Teta)
                    MyZ(0) = MyTB.Z - MyTB.Lfree * Math.Sin(Teta)

                    Dim _H_W As Double = Water_EL(MyN, GWT, MyX(0))
                    Dim _U_W As Double = Water_UatXYZ(MyN, GWT, MyST, MyST, MyX(0), MyZ(0), 0, MyU, DS.ProjectInfo, DS) ' temporary, to resolve seepage/weep-out phreatic lines 20141203

                    ' The equivalent boring is rebuilt at this X before SVE and SoilAt_XYZ are
                    ' called, so that they read the soil column under this node.
                    If UseCustomLineMode Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, MyX(0), DS, MyB, MySoils, P3)

                    MyVeff(0) = SVE(MyN, MyX(0), MyZ(0), _H_W, _U_W, MyST, MyB, True, MyU, MySoils, DS, True, False, MOD_SoilCodes.SoilCodes(0), False)

                    MyD(0) = Dfix / DS.ProjectInfo.ConvLD

                    ' nF segments give nF+1 nodes, matching arrays indexed 0..nF. With nF = 0 the
                    ' loop below does not run and the capacity stays 0.
                    dz = MyTB.Lfix / nF

                    MyMat = SoilAt_XYZ(MyN, MyX(0), MyZ(0), MyST, MyB, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, False)
                    k0 = LayerAt_XYZ(MyN, MyX(0), MyZ(0), MyST, MyB, DS, False)
                    ' A negative layer index means no layer was found at the point, so the lateral
                    ' stress is taken as zero.
                    If k0 >= 0 Then MyKof_f(0) = MyVeff(0) * MyB.Ko(k0) Else MyKof_f(0) = 0

                    ' The normal stress on the inclined bond is the average of the vertical part
                    ' and twice the lateral part. Example: σv = 100, Ko = 0.5, θ = 30° gives (86.6
                    ' + 25 + 25) / 2 = 68.3.
                    MyVeff_A(0) = (Math.Abs(MyVeff(0) * Math.Cos(Teta)) + Math.Abs(MyKof_f(0) * Math.Sin(Teta)) + Math.Abs(MyKof_f(0) * Math.Sin(Teta))) / 2
                    MyCo(0) = MyVeff_A(0) * Math.Tan(MyMat.FR * Math.PI / 180) + MyMat.c / k_SU

                    tempECHO = tempECHO & " Integral sv.eff at each node" & Pressure

                    '---------------------------------------------------------------------------------------------------------
                    'DFRmult and UseDFR_mult are members of the Tieback class

                    Dim DFRmult_tech_effect As Double
                    ' The technique multiplier scales only the frictional term (MyCo below), never
                    ' adhesion.
                    If UseDFR_mult Then
                        DFRmult_tech_effect = DFRmult
                    Else
                        DFRmult_tech_effect = 1
                    End If

                    If DFRmult_tech_effect <> 1 Then tempECHO = tempECHO & " x FRmult(" & Math.Round(DFRmult_tech_effect, 3) & ")"
                    '--------------------------------------------------------------------------------------------------------

                    i = 0
                    ' Node 0 is evaluated again here so that friction (MyCo) and adhesion (MyCc)
                    ' are stored separately, which is the form the integral uses.
                    _H_W = Water_EL(MyN, GWT, MyX(i))
                    _U_W = Water_UatXYZ(MyN, GWT, MyST, MyST, MyX(i), MyZ(i), 0, MyU, DS.ProjectInfo, DS) ' temporary, to resolve seepage/weep-out phreatic lines 20141203

                    If UseCustomLineMode Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, MyX(i), DS, MyB, MySoils, P3)

                    MyVeff(i) = SVE(MyN, MyX(i), MyZ(i), _H_W, _U_W, MyST, MyB, True, MyU, MySoils, DS, True, False, MOD_SoilCodes.SoilCodes(0), False)

                    MyD(i) = MyD(0)

                    tempSoil = SoilAt_XYZ(MyN, MyX(i), MyZ(i), MyST, MyB, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, False)
                    k = LayerAt_XYZ(MyN, MyX(i), MyZ(i), MyST, MyB, DS, False)
                    If k >= 0 Then MyKof_f(0) = MyVeff(0) * MyB.Ko(k) Else MyKof_f(0) = 0

                    ' you must use rough approximation for Adhesion
                    Dim kadh As Double = 1
                    ' The adhesion factor comes from TB_Adhesion only for cohesive soil. A
                    ' cohesionless node keeps kadh = 1, and its c of 0 gives zero adhesion anyway.
                    If tempSoil.c > 0 Then kadh = TB_Adhesion(Me, tempSoil.c / k_SU)

                    MyVeff_A(i) = (Math.Abs(MyVeff(i) * Math.Cos(Teta)) + Math.Abs(MyKof_f(i) * Math.Sin(Teta)) + Math.Abs(MyKof_f(i) * Math.Sin(Teta))) / 2
                    MyCo(i) = DFRmult_tech_effect * MyVeff_A(i) * Math.Tan(tempSoil.FR * Math.PI / 180)
                    ' Cmult scales adhesion on top of kadh.
                    MyCc(i) = kadh * Cmult * tempSoil.c / k_SU ' DFR doesn't effect adhesion

                    ' Each step adds the trapezoid area between the previous node and this one,
                    ' using perimeter π·D times unit resistance. Example: resistances of 20 and 30
                    ' with D = 0.15 and dz = 1 add π·(3 + 4.5) / 2 ≈ 11.78.
                    For i = 1 To nF
                        MyX(i) = MyX(0) - dz * Math.Cos(Teta) * i
                        MyZ(i) = MyZ(0) - dz * Math.Sin(Teta) * i

                        _H_W = Water_EL(MyN, GWT, MyX(i))
                        _U_W = Water_UatXYZ(MyN, GWT, MyST, MyST, MyX(i), MyZ(i), 0, MyU, DS.ProjectInfo, DS) ' temporary, to resolve seepage/weep-out phreatic lines 20141203

                        If UseCustomLineMode Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, MyX(i), DS, MyB, MySoils, P3)

                        MyVeff(i) = SVE(MyN, MyX(i), MyZ(i), _H_W, _U_W, MyST, MyB, True, MyU, MySoils, DS, True, False, MOD_SoilCodes.SoilCodes(0), False)

                        MyD(i) = MyD(0)

                        tempSoil = SoilAt_XYZ(MyN, MyX(i), MyZ(i), MyST, MyB, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, False)
                        k = LayerAt_XYZ(MyN, MyX(i), MyZ(i), MyST, MyB, DS, False)
                        ' The lateral stress uses the coefficient Ko of the layer found at this
                        ' node, applied to this node's effective vertical stress.
                        If k >= 0 Then MyKof_f(i) = MyVeff(i) * MyB.Ko(k) Else MyKof_f(i) = 0

                        ' you must use rough approximation for Adhesion
                        kadh = 1
                        If tempSoil.c > 0 Then kadh = TB_Adhesion(Me, tempSoil.c / k_SU)

                        '---------------------------------------------------------------------------------------------------------
                        MyVeff_A(i) = (Math.Abs(MyVeff(i) * Math.Cos(Teta)) + Math.Abs(MyKof_f(i) * Math.Sin(Teta)) + Math.Abs(MyKof_f(i) * Math.Sin(Teta))) / 2
                        MyCo(i) = DFRmult_tech_effect * MyVeff_A(i) * Math.Tan(tempSoil.FR * Math.PI / 180)
                        MyCc(i) = kadh * Cmult * tempSoil.c / k_SU ' DFR doesn't effect adhesion
                        '--------------------------------------------------------------------------------------------------------

                        CapG = CapG + Math.PI * _
                            dz * _
                            ((MyCo(i - 1) + MyCc(i - 1)) * MyD(i - 1) + _
                             (MyCo(i) + MyCc(i)) * MyD(i)) / _
                            2

                    Next i
                End If
            ElseIf UseSoilBonds Then
                ' In this mode each soil's Bond value is an ultimate skin stress. It is integrated
                ' directly, without stress, water or angle effects.
                tempECHO = tempECHO & " From qSkin.ultimate each soil type"

                MyX(0) = MyTB.X - MyTB.Lfree * Math.Cos(Teta)
                MyZ(0) = MyTB.Z - MyTB.Lfree * Math.Sin(Teta)
                MyD(0) = Dfix / DS.ProjectInfo.ConvLD
                ' The node geometry and spacing are the same as in the frictional mode.
                dz = MyTB.Lfix / nF

                If UseCustomLineMode Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, MyX(0), DS, MyB, MySoils, P3)

                MyMat = SoilAt_XYZ(MyN, MyX(0), MyZ(0), MyST, MyB, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, False)
                k0 = LayerAt_XYZ(MyN, MyX(0), MyZ(0), MyST, MyB, DS, False)
                ' A node outside every layer contributes no bond.
                If k0 >= 0 Then MyCo(0) = MyMat.Bond Else MyCo(0) = 0

                i = 0
                MyD(i) = MyD(0)

                If UseCustomLineMode Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, MyX(i), DS, MyB, MySoils, P3)

                tempSoil = SoilAt_XYZ(MyN, MyX(i), MyZ(i), MyST, MyB, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, False)
                k = LayerAt_XYZ(MyN, MyX(i), MyZ(i), MyST, MyB, DS, False)
                ' Node 0 is set again from the same lookup, which makes MyCo(0) the starting value
                ' of the trapezoid sum.
                If k >= 0 Then MyCo(i) = tempSoil.Bond Else MyCo(i) = 0

                For i = 1 To nF
                    MyX(i) = MyX(0) - dz * Math.Cos(Teta) * i
                    MyZ(i) = MyZ(0) - dz * Math.Sin(Teta) * i
                    MyD(i) = MyD(0)

                    ' The boring is regenerated per node here too, before the soil and layer
                    ' lookups that depend on it.
                    If UseCustomLineMode Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, MyX(i), DS, MyB, MySoils, P3)

                    tempSoil = SoilAt_XYZ(MyN, MyX(i), MyZ(i), MyST, MyB, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, False)
                    k = LayerAt_XYZ(MyN, MyX(i), MyZ(i), MyST, MyB, DS, False)
                    If k >= 0 Then MyCo(i) = tempSoil.Bond Else MyCo(i) = 0

                    ' This is the trapezoid step with Bond as the unit resistance. Example: bonds
                    ' of 50 and 80 with D = 0.2 and dz = 0.5 add π·0.5·(10 + 16) / 2 ≈ 20.4.
                    CapG = CapG + Math.PI * dz * (MyCo(i - 1) * MyD(i - 1) + MyCo(i) * MyD(i)) / 2
                Next i

                ' Unit scaling is applied once to the summed integral rather than to every node.
                CapG = CapG * k_SIG
            End If

            ' CapG starts at 0, so a Type other than 0 with soil bonds off returns 0.
            Return CapG
        End Function
        '------------------------------------------------------------------------------------------

    End Class 'END PARTIAL CLASS TIEBACK

End Module

' Computes the ultimate pull-out capacity of a tieback's fixed (grouted) zone, picks adhesion
' factors for cohesive soil, and writes a tieback section's settings to XML. Tieback_CAPG follows
' one of three routes. It can use a user pressure bond over the whole fixed length. It can
' integrate skin friction from effective vertical stress plus reduced cohesion along the bar. Or
' it can integrate per-layer bond values. The stress route calls TB_Adhesion at each node, and
' that function reads the Adhesion_Mode, Clim/aC and Cmult fields that WriteToXML saves.
Imports System.Math
Imports System.Collections.Generic
Imports Clipper2Lib
Imports MathNet.Numerics.Statistics
Imports DeepEx.PropertyGridFinalNS


Partial Module MOD_Tiebacks
    Partial Public Class Tieback

        ''' <summary>
        ''' Returns capacity as a force: a sum of perimeter × length × unit skin resistance. MyBB is
        ''' only read through CopyTo, and all soil and stress lookups go to the local MyBBpile. nF
        ''' sets how many equal increments the fixed length Lfix is split into.
        ''' </summary>
        Public Shared Function Tieback_CAPG(ByVal MyN As Integer, ByRef MyTB As Support, ByRef MyST As Stage, ByRef GWT As GroundWaterStageData, ByRef myW As WallInstance, ByRef MyBB As Boring,
                                     ByVal nF As Integer, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection,
                                     ByRef UseSoilBonds As Boolean, ByRef TBsection As Tieback, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean,
                                     ByRef tempECHO As String, ByRef Wres As WallResults, ByRef P3 As Project3D_Deep) As Double

            ' Receives the boring data from MyBB. When UseCustomLineMode is set,
            ' GenerateEquivalentBoringAtX rebuilds this boring at each node's X before the soil
            ' lookups, so that call must stay ahead of SVE, SoilAt_XYZ and LayerAt_XYZ.
            Dim MyBBpile As New Boring(True, False)
            Dim i As Integer

            MyBB.CopyTo(MyBBpile, False, False)
            ' VB bounds make each array nF+1 long (0..nF): one entry per node at both ends of
            ' every increment.
            Dim Xi(nF) As Double
            Dim Zi(nF) As Double
            Dim Dpile(nF) As Double 'm
            Dim fi(nF) As Double
            Dim sveX(nF) As Double
            Dim Xwi(nF) As Double
            Dim Xwi_Soil(nF) As Double
            Dim Adh_i(nF) As Double

            Dim water_i As Double
            Dim u_i As Double
            Dim PileT_Kie As Double
            Dim Len_L As Double 'length of increment
            Dim LayerK As Soil
            Dim tempSoil As Soil
            ' fU is overwritten in both unit branches below to 1/ConvC, so c/fU is cohesion
            ' multiplied by ConvC.
            Dim fU As Double = 1000.0
            Dim ConvBond As Double
            Dim kys As Integer
            Dim kys0 As Integer
            Dim AngleRAD As Double

            ' ConvBond scales only the pressure-bond and soil-bond results; the
            ' friction-plus-adhesion integration never multiplies by it.
            If MyU = 1 Then
                fU = 1.0 / DS.ProjectInfo.ConvC
                ConvBond = 0.144
            Else
                fU = 1.0 / DS.ProjectInfo.ConvC
                ConvBond = DS.ProjectInfo.ConvC
                If MyU = 5 Then
                    ConvBond *= 10000.0
                End If
            End If

            AngleRAD = MyTB.Angle * PI / 180

            Dim Fr2 As Double
            Dim Fr1 As Double
            Dim cASD As Double

            ' If soil bonds are off and MyTB.Type is not 0, neither inner branch runs and the
            ' function returns 0.
            If Not UseSoilBonds Then
                If MyTB.Type = 0 And TBsection.IsPressured Then
                    ' Closed form with uniform bond over the fixed length, e.g. diameter 0.15,
                    ' Pressure 100, Lfix 10 gives PI·0.15·100·10 ≈ 471.2, then times ConvBond.
                    PileT_Kie = PI * (TBsection.Dfix / DS.ProjectInfo.ConvLD) * TBsection.Pressure * MyTB.Lfix * ConvBond
                    tempECHO &= "User pressure bond (tieback section): qU= " & TBsection.Pressure
                ElseIf MyTB.Type = 0 Then
                    ' The fixed zone starts where the free length ends: go back from the head (X,
                    ' Z) by Lfree along the inclination.
                    Xi(0) = MyTB.X - MyTB.Lfree * Cos(AngleRAD)
                    Zi(0) = MyTB.Z - MyTB.Lfree * Sin(AngleRAD)
                    water_i = Water_EL(MyN, GWT, Xi(0), myW.X, DS.Staging(0).S(MyN))
                    u_i = Water_UatXYZ(MyN, GWT, myW, MyST, MyST, Xi(0), Zi(0), 0.0, MyU, DS.ProjectInfo, DS, Wres, P3)
                    If UseCustomLineMode Then
                        DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, Xi(0), DS, MyBBpile, MySoils, P3)
                    End If
                    sveX(0) = SVE(P3.Slabs, MyN, Xi(0), Zi(0), water_i, u_i, MyST, MyBBpile, myW, True, MyU, MySoils, DS, True, False, SoilCodes(0), False, P3)
                    'Dfix=diameter of the fixed zone
                    Dpile(0) = TBsection.Dfix / DS.ProjectInfo.ConvLD
                    Len_L = MyTB.Lfix / nF

                    tempSoil = SoilAt_XYZ(MyN, Xi(0), Zi(0), MyST, MyBBpile, myW, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, False, P3.Slabs, P3, 0.0)
                    kys0 = LayerAt_XYZ(MyN, Xi(0), Zi(0), MyST, MyBBpile, myW, DS, False, P3.Soils, P3)
                    If kys0 >= 0 Then
                        Xwi(0) = sveX(0) * MyBBpile.MyLayers(kys0).Ko
                    Else
                        Xwi(0) = 0.0
                    End If

                    ' Normal stress on the bar averages the vertical stress projected by cos and
                    ' the lateral Ko stress projected by sin. E.g. sv 100, Ko 0.5, 30°: (86.6 + 25
                    ' + 25)/2 = 68.3.
                    Xwi_Soil(0) = (Abs(sveX(0) * Cos(AngleRAD)) + Abs(Xwi(0) * Sin(AngleRAD)) + Abs(Xwi(0) * Sin(AngleRAD))) / 2

                    fi(0) = Xwi_Soil(0) * Tan(tempSoil.FR * PI / 180) + tempSoil.c / fU

                    tempECHO &= " Integral sv.eff at each node" & TBsection.Pressure
                    ' In Adhesion_Mode 1 the fixed Cmult multiplies adhesion directly. Other modes
                    ' keep Fr2 at 1 and use TB_Adhesion instead.
                    If TBsection.Adhesion_Mode = 1 Then
                        Fr2 = TBsection.Cmult
                    Else
                        Fr2 = 1.0
                    End If

                    If TBsection.UseDFR_mult Then
                        Fr1 = TBsection.DFRmult
                    Else
                        Fr1 = 1.0
                    End If
                    If Fr2 <> 1.0 Then tempECHO &= " x Cmult(" & Round(Fr2, 3) & ")"
                    If Fr1 <> 1.0 Then tempECHO &= " x FRmult(" & Round(Fr1, 3) & ")"

                    'solve first node of the fixed zone
                    i = 0
                    ' Node 0 is evaluated again so that its fi and Adh_i are computed the same way
                    ' as the later nodes, with Fr1 and the adhesion factor included. The trapezoid
                    ' sum reads these values as its i-1 end.
                    water_i = Water_EL(MyN, GWT, Xi(i), myW.X, DS.Staging(0).S(MyN))
                    u_i = Water_UatXYZ(MyN, GWT, myW, MyST, MyST, Xi(i), Zi(i), 0.0, MyU, DS.ProjectInfo, DS, Wres, P3)
                    If UseCustomLineMode Then
                        DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, Xi(i), DS, MyBBpile, MySoils, P3)
                    End If
                    sveX(i) = SVE(P3.Slabs, MyN, Xi(i), Zi(i), water_i, u_i, MyST, MyBBpile, myW, True, MyU, MySoils, DS, True, False, tempUserCode, True, P3)
                    Dpile(i) = Dpile(0)
                    LayerK = SoilAt_XYZ(MyN, Xi(i), Zi(i), MyST, MyBBpile, myW, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, False, P3.Slabs, P3, 0.0)
                    kys = LayerAt_XYZ(MyN, Xi(i), Zi(i), MyST, MyBBpile, myW, DS, False, P3.Soils, P3)
                    ' A negative layer index means no layer at the point, so lateral stress and
                    ' friction from it become zero.
                    If kys >= 0 Then
                        Xwi(0) = sveX(0) * MyBBpile.MyLayers(kys).Ko
                    Else
                        Xwi(0) = 0.0
                    End If
                    ' cASD is reset at each node and changes only for cohesive soil (c > 0) in
                    ' any Adhesion_Mode other than 1 (mode 1 applies Cmult through Fr2).
                    cASD = 1
                    If LayerK.c > 0.0# Then
                        If TBsection.Adhesion_Mode <> 1 Then cASD = TBsection.TB_Adhesion(TBsection, LayerK.c / fU)
                    End If

                    Xwi_Soil(i) = (Abs(sveX(i) * Cos(AngleRAD)) + Abs(Xwi(i) * Sin(AngleRAD)) + Abs(Xwi(i) * Sin(AngleRAD))) / 2

                    ' Friction and adhesion are kept in separate arrays and added only inside the
                    ' trapezoid sum. Fr1 scales friction only, and cASD·Fr2 scales cohesion only.
                    fi(i) = Fr1 * Xwi_Soil(i) * Tan(LayerK.FR * PI / 180)
                    Adh_i(i) = cASD * Fr2 * LayerK.c / fU

                    'remaining nodes along the fixed length
                    For i = 1 To nF

                        ' Nodes step deeper along the bar by Len_L each, with node nF at the far
                        ' end of Lfix. After each node, the pass adds a trapezoid. E.g. Len_L 1,
                        ' diameter 0.15, unit resistance 50 at both ends: PI·1·(7.5+7.5)/2 ≈
                        ' 23.56.
                        Xi(i) = Xi(0) - Len_L * Cos(AngleRAD) * i
                        Zi(i) = Zi(0) - Len_L * Sin(AngleRAD) * i

                        water_i = Water_EL(MyN, GWT, Xi(i), myW.X, DS.Staging(0).S(MyN))
                        u_i = Water_UatXYZ(MyN, GWT, myW, MyST, MyST, Xi(i), Zi(i), 0.0, MyU, DS.ProjectInfo, DS, Wres, P3)
                        If UseCustomLineMode Then
                            DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, Xi(i), DS, MyBBpile, MySoils, P3)
                        End If
                        sveX(i) = SVE(P3.Slabs, MyN, Xi(i), Zi(i), water_i, u_i, MyST, MyBBpile, myW, True, MyU, MySoils, DS, True, False, SoilCodes(0), False, P3)
                        Dpile(i) = Dpile(0)
                        LayerK = SoilAt_XYZ(MyN, Xi(i), Zi(i), MyST, MyBBpile, myW, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, False, P3.Slabs, P3, 0.0)
                        kys = LayerAt_XYZ(MyN, Xi(i), Zi(i), MyST, MyBBpile, myW, DS, False, P3.Soils, P3)
                        If kys >= 0 Then
                            Xwi(i) = sveX(i) * MyBBpile.MyLayers(kys).Ko
                        Else
                            Xwi(i) = 0.0
                        End If

                        cASD = 1
                        If LayerK.c > 0.0# Then
                            If TBsection.Adhesion_Mode <> 1 Then cASD = TBsection.TB_Adhesion(TBsection, LayerK.c / fU)
                        End If
                        Xwi_Soil(i) = (Abs(sveX(i) * Cos(AngleRAD)) + Abs(Xwi(i) * Sin(AngleRAD)) + Abs(Xwi(i) * Sin(AngleRAD))) / 2

                        fi(i) = Fr1 * Xwi_Soil(i) * Tan(LayerK.FR * PI / 180)
                        Adh_i(i) = cASD * Fr2 * LayerK.c / fU

                        'trapezoidal integration of skin friction along the fixed length
                        PileT_Kie += PI * Len_L * ((fi(i - 1) + Adh_i(i - 1)) * Dpile(i - 1) + (fi(i) + Adh_i(i)) * Dpile(i)) / 2
                    Next
                End If
            ElseIf UseSoilBonds Then
                ' Uses each layer's stored ultimate bond as the unit skin resistance, so no
                ' stress, groundwater or adhesion factor enters this route.
                tempECHO &= " From qSkin.ultimate each soil type"
                Xi(0) = MyTB.X - MyTB.Lfree * Cos(AngleRAD)
                Zi(0) = MyTB.Z - MyTB.Lfree * Sin(AngleRAD)
                Dpile(0) = TBsection.Dfix / DS.ProjectInfo.ConvLD
                Len_L = MyTB.Lfix / nF
                If UseCustomLineMode Then
                    DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, Xi(0), DS, MyBBpile, MySoils, P3)
                End If
                tempSoil = SoilAt_XYZ(MyN, Xi(0), Zi(0), MyST, MyBBpile, myW, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, False, P3.Slabs, P3, 0.0)
                kys0 = LayerAt_XYZ(MyN, Xi(0), Zi(0), MyST, MyBBpile, myW, DS, False, P3.Soils, P3)
                ' The start node gets a bond only if it falls inside a layer. The block below then
                ' re-reads node 0 with the section-type check.
                If kys0 >= 0 Then
                    fi(0) = tempSoil.Bond
                Else
                    fi(0) = 0.0
                End If

                i = 0
                Dpile(i) = Dpile(0)
                If UseCustomLineMode Then
                    DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, Xi(i), DS, MyBBpile, MySoils, P3)
                End If
                LayerK = SoilAt_XYZ(MyN, Xi(i), Zi(i), MyST, MyBBpile, myW, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, False, P3.Slabs, P3, 0.0)
                kys = LayerAt_XYZ(MyN, Xi(i), Zi(i), MyST, MyBBpile, myW, DS, False, P3.Soils, P3)
                If kys >= 0 Then
                    fi(i) = LayerK.Bond
                    ' Section types 3 and 4 take the layer's BondConcreteWalls value instead of
                    ' Bond.
                    If TBsection.Type = 3 Or TBsection.Type = 4 Then
                        fi(i) = LayerK.BondConcreteWalls
                    End If
                Else
                    fi(i) = 0.0
                End If

                ' Reset explicitly because this sum starts from node 0's value set above.
                PileT_Kie = 0.0
                For i = 1 To nF
                    Xi(i) = Xi(0) - Len_L * Cos(AngleRAD) * i
                    Zi(i) = Zi(0) - Len_L * Sin(AngleRAD) * i
                    Dpile(i) = Dpile(0)
                    If UseCustomLineMode Then
                        DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, Xi(i), DS, MyBBpile, MySoils, P3)
                    End If
                    LayerK = SoilAt_XYZ(MyN, Xi(i), Zi(i), MyST, MyBBpile, myW, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, False, P3.Slabs, P3, 0.0)
                    kys = LayerAt_XYZ(MyN, Xi(i), Zi(i), MyST, MyBBpile, myW, DS, False, P3.Soils, P3)
                    If kys >= 0 Then
                        fi(i) = LayerK.Bond
                        If TBsection.Type = 3 Or TBsection.Type = 4 Then
                            fi(i) = LayerK.BondConcreteWalls
                        End If
                    Else
                        fi(i) = 0.0
                    End If
                    ' Same trapezoid rule as the stress route, without a separate adhesion term.
                    ' E.g. bonds 80 and 100 over Len_L 0.5 at diameter 0.2: PI·0.5·(16+20)/2 ≈
                    ' 28.27.
                    PileT_Kie += PI * Len_L * (fi(i - 1) * Dpile(i - 1) + fi(i) * Dpile(i)) / 2
                Next
                ' Unit conversion is applied once to the finished sum rather than per increment.
                PileT_Kie *= ConvBond
            End If

            Return PileT_Kie
        End Function


        ''' <summary>
        ''' Gives the multiplier applied to cohesion c, which is already in the units Tieback_CAPG
        ''' passes (c/fU). Any mode not listed returns 1. Tieback_CAPG never calls this in mode 1,
        ''' but the case is kept for other callers.
        ''' </summary>
        Public Function TB_Adhesion(ByRef TB As Tieback, ByVal c As Double) As Double
            Dim Cmod As Double = 1.0
            Select Case TB.Adhesion_Mode
                Case 0 '0=linear bilinear
                    'Clim1   aC1    Clim2   aC2
                    If c <= TB.Clim1 Then Cmod = TB.aC1
                    ' Linear transition between the two limits. E.g. Clim1 25, aC1 1, Clim2 100,
                    ' aC2 0.5, c 50 gives 1 + 25·(−0.5)/75 ≈ 0.833.
                    If c > TB.Clim1 And c < TB.Clim2 Then Cmod = TB.aC1 + (c - TB.Clim1) * (TB.aC2 - TB.aC1) / (TB.Clim2 - TB.Clim1)
                    If c >= TB.Clim2 Then Cmod = TB.aC2

                Case 1 'fixed Cmult value
                    Cmod = TB.Cmult

                ' Factor falls as cohesion grows and is clamped to 0.25–3. E.g. with uCm 1.12, c
                ' 0.5 gives 2.24 and c 0.2 gives 5.6, which is cut to 3. With c = 0 the factor
                ' stays 1.
                Case 2 'inverse to cohesion
                    If c > 0.0# Then
                        Dim uCm As Double = 1.12
                        If MOD_3D_Project.GeneralInfo().UnitSystem = 2 Then
                            uCm = 56.2
                        End If
                        If MOD_3D_Project.GeneralInfo().UnitSystem > 2 Then
                            'convert to given unit system
                            uCm = 56.2 * UnitConvert(1).S / UnitConvert(MOD_3D_Project.GeneralInfo().UnitSystem - 1).S
                        End If
                        Cmod = uCm / c
                        Cmod = Min(Cmod, 3)
                        Cmod = Max(Cmod, 0.25)
                    End If
                ' Modes 3, 4 and 12 hand the alpha factor to the CFA or drilled-pile method
                ' classes, using the project's general info.
                Case 3
                    Dim tempCFA As New FHWA_CFA_Methods
                    Cmod = tempCFA.FHWA_adhesion_alpha(c, MOD_3D_Project.Project3D.GeneralInfo)
                Case 4, 12
                    Dim tempCFA As New FHWA_DRILLED_PILE_METHODS
                    Cmod = tempCFA.FHWA_adhesion_alpha(c, MOD_3D_Project.Project3D.GeneralInfo)
            End Select
            Return Cmod
        End Function

        ''' <summary>
        ''' Writes one TiebackSection element with the ID attribute and one child element per
        ''' setting. A loader must match these element names.
        ''' </summary>
        Public Sub WriteToXML(ByRef X As Xml.XmlWriter, ByRef ID As String)
            X.WriteStartElement("TiebackSection")
            X.WriteAttributeString("ID", ID)
            X.WriteElementString("Name", Name)
            ' Colors are stored as ARGB integers.
            X.WriteElementString("StrandColor", StrandColor.ToArgb)
            X.WriteElementString("FixColor", FixColor.ToArgb)
            X.WriteElementString("Fmax", Fmax)
            X.WriteElementString("Fall", Fall)
            X.WriteElementString("FmaxGEO", FmaxGEO)
            X.WriteElementString("FallGEO", FallGEO)
            X.WriteElementString("FSgeo", FSgeo)
            X.WriteElementString("UserGeoCap", UserGeoCap)
            X.WriteElementString("IsPressured", IsPressured)
            X.WriteElementString("Pressure", Pressure)
            X.WriteElementString("Efree", Efree)
            X.WriteElementString("Nstrands", Nstrands)
            X.WriteElementString("Dstrand", Dstrand)
            X.WriteElementString("Dinternal", Dinternal)
            X.WriteElementString("Astrand", Astrand)
            X.WriteElementString("Fy", Fy)
            X.WriteElementString("Afree", Afree)
            X.WriteElementString("Efix", Efix)
            X.WriteElementString("Afix", Afix)
            X.WriteElementString("Dfix", Dfix)
            X.WriteElementString("Fc", Fc)
            X.WriteElementString("AllSTR", AllSTR)
            X.WriteElementString("UseDFR_mult", UseDFR_mult)
            X.WriteElementString("DFRmult", DFRmult)
            X.WriteElementString("Cmult", Cmult)

            ' TB_Adhesion also handles modes 3, 4 and 12. Clim1, aC1, Clim2 and aC2 below are the
            ' breakpoints read by mode 0.
            X.WriteElementString("Adhesion_Mode", Adhesion_Mode) '0=linear bilinear, 1=fixed Cmult value, 2=inverse to cohesion
            X.WriteElementString("Clim1", Clim1)
            X.WriteElementString("aC1", aC1)
            X.WriteElementString("Clim2", Clim2)
            X.WriteElementString("aC2", aC2)
            X.WriteElementString("UseWire", UseWire)
            X.WriteElementString("UseHelical", UseHelical)
            X.WriteElementString("Helical_Index", Helical_Index)
            X.WriteElementString("ConcMatIndex", ConcMatIndex)
            X.WriteElementString("RebarMatIndex", RebarMatIndex)
            X.WriteElementString("BarName", BarName)
            X.WriteElementString("Manufacturer", Manufacturer)
            X.WriteElementString("Telephone", Telephone)
            X.WriteElementString("ManWeb", ManWeb)
            X.WriteElementString("ManCountry", ManCountry)
            X.WriteElementString("Ixx", Ixx)
            X.WriteElementString("Sxx", Sxx)
            X.WriteElementString("Zxx", Zxx)
            X.WriteElementString("MUxx", MUxx)
            X.WriteElementString("VUxx", VUxx)
            X.WriteElementString("Type", Type)
            ' Closes the TiebackSection element opened at the start, so each call yields one
            ' balanced element.
            X.WriteEndElement()

        End Sub

    End Class

End Module

' Builds and stores the stiffness set of an equivalent 3D plate element, either from a
' retaining-wall section, a lagging section, a thickness and material pair, or a lining section.
' Each generator fills a Plate3Dproperties instance, converting moduli with the project's unit
' system and deriving shear moduli through the shared G12 and G13 formulas. Equivalent moduli are
' chosen so that modulus times plate inertia, or modulus times area, matches the real section.
' WallAxialArea supplies the axial area per unit wall length that the wall generator turns into
' A1. A companion class routes a wall type to the unbraced-length setup routine that suits it.
Imports DeepEx2
Imports MathNet.Numerics

Imports OpenTK
Imports System.Math

Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.LinearAlgebra.Double

Imports Clipper2Lib
Imports Microsoft.Office.Interop.Word
Imports System.Reflection

Partial Module MOD_Walls

#Region "Sub-classes"

    Public Class Plate3Dproperties
        Public d As Double
        Public gamma As Double
        Public E1 As Double
        Public E2 As Double
        Public G12 As Double
        Public G13 As Double
        Public G23 As Double
        Public v12 As Double
        Public v As Double
        Public A1 As Double
        Public A2 As Double
        Public A12 As Double
        Public A13 As Double
        Public A23 As Double
        Public I1 As Double
        Public I2 As Double
        Public I12 As Double

        ''' <summary>
        ''' All fields are Doubles, so the member-wise copy is fully independent of the source.
        ''' </summary>
        Public Function Clone() As Plate3Dproperties
            Return CType(MemberwiseClone(), Plate3Dproperties)
        End Function

        ''' <summary>
        ''' Writes one element named GENNAME with an ID attribute and one child per field; CStr
        ''' follows the current culture, which is the same culture CDbl uses when ReadXML reads the
        ''' text back.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String, Optional GENNAME As String = "Plate3Dproperties")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("d", CStr(d))
            w.WriteElementString("gamma", CStr(gamma))
            w.WriteElementString("E1", CStr(E1))
            w.WriteElementString("E2", CStr(E2))
            w.WriteElementString("G12", CStr(G12))
            w.WriteElementString("G13", CStr(G13))
            w.WriteElementString("G23", CStr(G23))
            w.WriteElementString("v12", CStr(v12))
            w.WriteElementString("v", CStr(v))
            w.WriteElementString("A1", CStr(A1))
            w.WriteElementString("A2", CStr(A2))
            w.WriteElementString("A12", CStr(A12))
            w.WriteElementString("A13", CStr(A13))
            w.WriteElementString("A23", CStr(A23))
            w.WriteElementString("I1", CStr(I1))
            w.WriteElementString("I2", CStr(I2))
            w.WriteElementString("I12", CStr(I12))
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Matches children by local name, so order does not matter; unknown names are ignored, a
        ''' missing field keeps its current value (0 on a new instance), and non-numeric text makes
        ''' CDbl throw.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As System.Xml.XmlNodeList)
            For Each xn As System.Xml.XmlNode In wn
                Select Case xn.LocalName
                    Case "d"
                        d = CDbl(xn.InnerText)
                    Case "gamma"
                        gamma = CDbl(xn.InnerText)
                    Case "E1"
                        E1 = CDbl(xn.InnerText)
                    Case "E2"
                        E2 = CDbl(xn.InnerText)
                    Case "G12"
                        G12 = CDbl(xn.InnerText)
                    Case "G13"
                        G13 = CDbl(xn.InnerText)
                    Case "G23"
                        G23 = CDbl(xn.InnerText)
                    Case "v12"
                        v12 = CDbl(xn.InnerText)
                    Case "v"
                        v = CDbl(xn.InnerText)
                    Case "A1"
                        A1 = CDbl(xn.InnerText)
                    Case "A2"
                        A2 = CDbl(xn.InnerText)
                    Case "A12"
                        A12 = CDbl(xn.InnerText)
                    Case "A13"
                        A13 = CDbl(xn.InnerText)
                    Case "A23"
                        A23 = CDbl(xn.InnerText)
                    Case "I1"
                        I1 = CDbl(xn.InnerText)
                    Case "I2"
                        I2 = CDbl(xn.InnerText)
                    Case "I12"
                        I12 = CDbl(xn.InnerText)
                End Select
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Stateless factory; every method is Shared and returns a new plate, or Nothing for an
    ''' unhandled lagging type.
    ''' </summary>
    Public Class Plate3DpropertyGenerator
        ''' <summary>
        ''' FEM3DMODE picks a computed orthotropic plate (0), ratio-driven percentages (1) or the
        ''' wall's own user plate (2).
        ''' </summary>
        Public Shared Function GeneratePlate3DfromWallSection(ByRef w As Wall, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep, ByRef tempECHO As String) As Plate3Dproperties

            Dim R As New Plate3Dproperties
            ' The plate thickness is the wall width, so every equivalent modulus below is referred
            ' to w.W rather than to the structural thickness T.
            R.d = w.W

            Dim E As Double

            ' E has no value before this call; whatever the call leaves in it feeds the thickness
            ' calculation and every stiffness term below.
            MOD_NL.WINPARA_SetDefaultWallMaterial(w, 0, Nothing, E, P3.Concrete, P3.Steel, 0, P3.Timber, P3.RebarSteel)

            ' T is computed while E is still in its unconverted units; the unit conversion only
            ' happens afterwards.
            Dim T As Double = PAR_GEN_WALL_TH(w, E, MyI.UnitSystem, MyI, tempECHO, Nothing, False, 0, Nothing, P3, False)

            Dim Emat As Double = P3.Concrete(w.ConcMatIndex).E
            ' Both moduli get the same factor: 144 in unit system 1, MyI.ConvE otherwise.
            If MyI.UnitSystem = 1 Then
                'FT
                E = E * 144
                Emat = Emat * 144
            Else
                'METRIC
                E = E * MyI.ConvE
                Emat = Emat * MyI.ConvE
            End If

            ' Inertia per unit width of a solid slab of the structural thickness T.
            Dim InertiaConc As Double = (T ^ 3) / 12

            ' E1 = E·(T/d)³, so E1·d³/12 equals E·T³/12 and bending stiffness is kept; e.g. E =
            ' 30000, T = 0.8, d = 0.6 gives E1 = 30000·64/27 ≈ 71111.
            R.E1 = Plate3DpropertyGenerator.ReturnEquivalentE(E, InertiaConc, R.d)

            ' From here InertiaConc is the geometric inertia of the plate thickness d, paired with
            ' E1 as I1.
            InertiaConc = R.d ^ 3 / 12

            'calcoli gamma "equivalente"
            Dim WeightDensity As Double = SeismicWallResultCalculator.Calculate_WallLinearWeight(w, MyI, P3.Steel, P3.Concrete, P3.RebarSteel, P3.Timber)
            ' Dividing the linear weight by the plate thickness spreads the wall weight over a
            ' unit weight that the plate element can use.
            R.gamma = WeightDensity / R.d


            ' Multiplying by E/E1 keeps E1·A1 equal to E times the real area, so axial stiffness
            ' survives the change of modulus.
            R.A1 = Plate3DpropertyGenerator.WallAxialArea(w, MyI, P3.Steel, P3.Concrete, P3.RebarSteel, P3.RebarSteel) * E / R.E1

            'Simply generated values 
            R.v12 = 0.0
            ' v is fixed at 0.15 and v12 at 0 for every computed mode.
            R.v = 0.15
            R.I1 = InertiaConc

            ' Divisors applied to I1 and A1 to get the weaker transverse, twisting and shear
            ' terms; case 12 overwrites three of them.
            Dim RATI2 As Double = 100
            Dim RATI12 As Double = 30
            Dim RATA13 As Double = 6
            Dim RATA23 As Double = 20
            Dim RATI1212 As Double = 10
            Dim RATA1213 As Double = 3

            Select Case w.FEM3DMODE

                Case 0 'ISOTROPIC

                    ' A WallType not listed below leaves E2 and I2 at 0, so the rescaling after
                    ' this block also zeroes A2.
                    Select Case w.WallType

                        ' A12 and A23 stay 0 here, so G23 comes out as 0.
                        Case 0
                            R.I2 = R.I1 / 100
                            R.E2 = ReturnEquivalentE(E, R.I2, R.d)
                            R.I12 = R.I2 'Not Use 
                            R.A13 = R.A1 / 100
                            R.A2 = R.A1 / 1000

                        Case 1

                            'A1 BASE CALCULATED !!! 
                            R.I2 = R.I1 / RATI2
                            ' With I2 = I1/100 = d³/1200, E2 = E/100 whatever d is.
                            R.E2 = ReturnEquivalentE(E, R.I2, R.d)
                            R.I12 = R.I1 / RATI12
                            R.A13 = R.A1 / RATA13
                            R.A23 = R.A1 / RATA23
                            ' A2 uses the I2 divisor, giving A1/100 before the E2/E1 rescaling.
                            R.A2 = R.A1 / RATI2

                        Case 2
                            '30/05/2019
                            R.I2 = (w.W / 2) ^ 3 / 12 * Emat / E
                            'vol2 NON 60
                            '5 luglio 2019
                            R.I2 = Min(R.I2, R.I1 * 0.1)
                            ' I2 takes half the wall width, scaled by Emat/E, and is capped at a
                            ' tenth of I1 before E2 is derived, so E2 never exceeds E/10.
                            R.E2 = ReturnEquivalentE(E, R.I2, R.d)
                            R.I12 = R.I1 / RATI1212
                            R.A12 = R.A1 / RATA1213
                            R.A13 = R.A1 / RATA1213
                            ' An absolute half-width area, not a fraction of A1.
                            R.A2 = w.W / 2


                        Case 3

                            R.I2 = R.I1 / 100
                            R.E2 = ReturnEquivalentE(E, R.I2, R.d)
                            R.I12 = R.I1 * 2 'Not Use 

                            R.A2 = w.W
                            R.A2 = R.A1 / 1000

                        Case 4

                            ' E2 equals E1 here, so the E2/E1 rescaling below leaves A2 and I2
                            ' unchanged.
                            R.E2 = R.E1
                            R.I2 = R.I1
                            R.I12 = R.I1
                            R.A2 = w.W
                            R.A12 = R.A1
                            R.A13 = w.W

                        Case 5

                            ' Uses the stored, unconverted moduli; only their ratio matters, so
                            ' the unit factors would cancel anyway.
                            R.I2 = w.W ^ 3 / 12 * P3.Concrete(w.ConcMatIndex).E / P3.Steel(w.SteelMatIndex).E
                            R.E2 = ReturnEquivalentE(E, R.I2, R.d)
                            R.I12 = R.I1
                            R.A2 = w.W
                            R.A12 = w.W
                            R.A13 = w.W


                        Case 6
                            R.E2 = R.E1
                            R.I2 = R.I1
                            R.I12 = R.I1
                            R.A2 = w.W
                            R.A12 = w.W
                            R.A13 = w.W

                        ' Cases 8 to 11 share the same formulas; A2 is A1/30 through the twisting
                        ' divisor.
                        Case 8
                            R.I2 = R.I1 / RATI2
                            R.E2 = ReturnEquivalentE(E, R.I2, R.d)
                            R.I12 = R.I1 / RATI12
                            R.A13 = R.A1 / RATA13
                            R.A23 = R.A1 / RATA23
                            R.A2 = R.A1 / RATI12

                        Case 9
                            R.I2 = R.I1 / RATI2
                            R.E2 = ReturnEquivalentE(E, R.I2, R.d)
                            R.I12 = R.I1 / RATI12
                            R.A13 = R.A1 / RATA13
                            R.A23 = R.A1 / RATA23
                            R.A2 = R.A1 / RATI12
                        Case 10
                            R.I2 = R.I1 / RATI2
                            R.E2 = ReturnEquivalentE(E, R.I2, R.d)
                            R.I12 = R.I1 / RATI12
                            R.A13 = R.A1 / RATA13
                            R.A23 = R.A1 / RATA23
                            R.A2 = R.A1 / RATI12

                        Case 11

                            R.I2 = R.I1 / RATI2
                            R.E2 = ReturnEquivalentE(E, R.I2, R.d)
                            R.I12 = R.I1 / RATI12
                            R.A13 = R.A1 / RATA13
                            R.A23 = R.A1 / RATA23
                            R.A2 = R.A1 / RATI12

                        Case 12

                            ' With these divisors at 1, I2 = I1, A13 = A1 and A23 = A1, so E2 = E;
                            ' I12 and A2 still use 30.
                            RATI2 = 1
                            RATA13 = 1
                            RATA23 = 1

                            R.I2 = R.I1 / RATI2
                            R.E2 = ReturnEquivalentE(E, R.I2, R.d)
                            R.I12 = R.I1 / RATI12
                            R.A13 = R.A1 / RATA13
                            R.A23 = R.A1 / RATA23
                            R.A2 = R.A1 / RATI12
                    End Select

                    'I calcoli qui sotto sono sempre validi: dipedendono solo da A1 e I1
                    R.A2 *= R.E2 / R.E1
                    ' Together with the A2 line, scales the transverse terms by E2/E1; in case 1
                    ' with T = d, E1 = E and E2 = E/100, so I2 ends at I1/10000 and A2 at
                    ' A1/10000.
                    R.I2 *= R.E2 / R.E1
                    ' With I12 = I1/30 = d³/360 and v = 0.15, G12 = 6E/(360·1.15) ≈ E/69.
                    R.G12 = G12(E, R.v, R.I12, R.d)
                    ' With A13 = A1/6 and A1 = d, G13 = E/(12·1.15) ≈ E/13.8.
                    R.G13 = G13(E, R.v, R.A13, R.d)
                    R.G23 = G13(E, R.v, R.A23, R.d)


                Case 1 'SIMPLIFIED
                    ' Ratios are percentages of I1 and A1; e.g. FEM3D_RATIOI2 = 10 gives I2 =
                    ' 0.1·I1.
                    R.I2 = R.I1 * w.FEM3D_RATIOI2 / 100
                    R.I12 = R.I1 * w.FEM3D_RATIOI12 / 100
                    ' A2 and A12 both use the A13 percentage.
                    R.A2 = R.A1 * w.FEM3D_RATIOA13 / 100
                    R.A12 = R.A1 * w.FEM3D_RATIOA13 / 100
                    R.A13 = R.A12
                    R.A23 = R.A1 * w.FEM3D_RATIOA23 / 100
                    ' E2 equals E1, so the terms are not rescaled as in mode 0.
                    R.E2 = R.E1

                    R.G12 = G12(E, R.v, R.I12, R.d)
                    R.G13 = G13(E, R.v, R.A13, R.d)
                    R.G23 = G13(E, R.v, R.A23, R.d)

                Case 2 ' USER DEFINED
                    ' Every computed value is discarded; the clone keeps later edits of the
                    ' returned plate away from the wall's stored USERPLATE.
                    R = w.USERPLATE.Clone()

            End Select

            ' A FEM3DMODE other than 0, 1 or 2 returns only d, E1, gamma, A1, v, v12 and I1 set,
            ' with all other fields at 0.
            Return R

        End Function
        ''' <summary>
        ''' Isotropic plate of thickness T in a single material; the modulus gets the same unit
        ''' factors as the wall path.
        ''' </summary>
        Public Shared Function GeneratePlateFromThicknessAndMaterial(ByRef T As Double, ByRef mat As StructuralMaterial, ByRef MyI As ProjectInformation) As Plate3Dproperties

            Dim R As New Plate3Dproperties

            Dim Emat As Double = mat.E
            If MyI.UnitSystem = 1 Then
                'FT
                Emat = Emat * 144
            Else
                'METRIC
                Emat = Emat * MyI.ConvE
            End If

            R.d = T

            R.E1 = Emat
            R.E2 = Emat

            R.v = mat.v
            ' Unlike the wall path, v12 takes the material's Poisson ratio.
            R.v12 = R.v

            R.A1 = T
            R.A2 = T
            R.I1 = RectIxx(1, T)
            R.I2 = R.I1
            R.I12 = R.I1
            R.A12 = R.A1
            R.A13 = R.A1
            R.A23 = R.A1

            R.gamma = mat.g

            R.G12 = G12(Emat, R.v, R.I12, R.d)
            ' With A13 = d = T, G13 reduces to Emat/(2(1+v)), the usual isotropic shear modulus.
            R.G13 = G13(Emat, R.v, R.A13, R.d)
            R.G23 = G13(Emat, R.v, R.A23, R.d)

            Return R

        End Function
        ''' <summary>
        ''' LagType selects the section table and material; each thickness is scaled by ConvDX
        ''' before the plate is built.
        ''' </summary>
        Public Shared Function GenerateFromWallSectionLagging(ByRef w As Wall,
                                                          ByRef MyI As ProjectInformation,
                                                          ByRef P3 As Project3D_Deep) As Plate3Dproperties

            Select Case w.LagType
                Case Is = 0
                    Return GeneratePlateFromThicknessAndMaterial(P3.TimberLaggingSections(w.LagIndex_Timber).Thick * P3.GeneralInfo.ConvDX, P3.Timber(P3.TimberLaggingSections(w.LagIndex_Timber).TimberMat_Index), MyI)
                Case Is = 1
                    Return GeneratePlateFromThicknessAndMaterial(P3.ConcreteLaggingSections(w.LagIndex_Conc).MySlab.H * P3.GeneralInfo.ConvDX, P3.Concrete(P3.ConcreteLaggingSections(w.LagIndex_Conc).MySlab.ConcMatIndex), MyI)

                Case Is = 2
                    ' The steel plate always takes the first steel material.
                    Return GeneratePlateFromThicknessAndMaterial(w.Lag_SteelT * P3.GeneralInfo.ConvDX, P3.Steel(0), MyI)
                Case Else
                    ' Callers must handle Nothing for any other LagType.
                    Return Nothing
            End Select


        End Function
        ''' <summary>
        ''' Copies the lining's equivalent thickness, modulus, inertia and weight without unit
        ''' conversion; the result is isotropic.
        ''' </summary>
        Public Shared Function GeneratePlate3DLiningSection(ByRef L As LiningSection) As Plate3Dproperties
            Dim R As New Plate3Dproperties

            R.d = L.heq

            R.E1 = L.Eeq
            R.E2 = L.Eeq

            ' Fixed Poisson ratio, so G13 = G23 = Eeq/2.3 when A13 = heq.
            R.v = 0.15
            R.v12 = R.v
            R.I1 = L.Ieq
            R.I2 = L.Ieq

            R.I12 = R.I1

            R.A1 = L.heq
            R.A2 = R.A1
            R.A13 = R.A1
            R.A23 = R.A1
            R.A12 = R.A1

            R.gamma = L.Weq

            R.G12 = G12(R.E1, R.v, R.I12, R.d)
            R.G13 = G13(R.E1, R.v, R.A13, R.d)
            R.G23 = G13(R.E1, R.v, R.A23, R.d)

            Return R
        End Function

        ''' <summary>
        ''' Returns the equivalent axial area per unit wall length, dividing the section area by the
        ''' spacing S at the end.
        ''' </summary>
        Public Shared Function WallAxialArea(ByRef MyW As Wall,
                                     ByRef MyI As ProjectInformation,
                                     ByRef MSTL() As StructuralMaterial,
                                     ByRef MCONC() As StructuralMaterial,
                                     ByRef MREB() As StructuralMaterial,
                                     ByRef MTIMB() As StructuralMaterial) As Double

            Dim AREAeq As Double

            ' Squared length factor, used to bring section areas stored in other units back to the
            ' project's length units.
            Dim scaleFact As Double = MyI.ConvLD ^ 2


            'diverso nel caso in cui sia considerata o meno l'armatura

            Select Case MyW.WallType

                Case 0

                    'verifico se si tratta di un profilato
                    Select Case MyW.WallTypeClassIndex

                        ' Circular and square profiles use W directly and skip the scaleFact
                        ' division.
                        Case 33

                            AREAeq = MyW.W ^ 2 * Math.PI / 4

                        Case 42

                            AREAeq = MyW.W ^ 2

                        Case Else

                            ' Without reinforcement or plain concrete, only the embedded beam's
                            ' area counts.
                            If Not MyW.UseReinforcement And Not MyW.UsePlainConcrete Then

                                'caso di parete molto irrigidita e puntone non armato
                                AREAeq = MyW.Beam.A / scaleFact

                            Else

                                'computo in maniera grezza il coeff. di omogenizzazione del calcestruzzo a partire dai moduli elastici (condizioni elastiche)

                                Dim nConc As Double = MCONC(MyW.ConcMatIndex).E / MSTL(MyW.SteelMatIndex).E


                                If MyW.UsePlainConcrete Then
                                    AREAeq = MyW.Diaphragm(0).A / scaleFact
                                Else
                                    ' The bars' area is taken out and added back divided by nConc,
                                    ' giving a concrete-equivalent area; A = 0.5, N·Ast = 0.003,
                                    ' nConc = 1/7 gives 0.5 − 0.003 + 0.021 = 0.518.
                                    AREAeq = (MyW.Diaphragm(0).A -
                                    MyW.Diaphragm(0).RStop(0).N * MyW.Diaphragm(0).RStop(0).R.Ast +
                                    MyW.Diaphragm(0).RStop(0).N * MyW.Diaphragm(0).RStop(0).R.Ast / nConc) / scaleFact
                                End If


                            End If


                    End Select


                Case 1


                    AREAeq = MyW.Sheet.A * MyW.S / scaleFact


                Case 2


                    Dim AreaBigPile As Double
                    Dim AreaEmptyPile As Double
                    Dim nConc As Double
                    If MyW.Secant_MultipleEmptyPiles Then

                        ' When empty pile size is not given separately, empty piles are taken with
                        ' the same size as the main pile.
                        AreaBigPile = MyW.W * MyI.ConvLD
                        AreaEmptyPile = AreaBigPile
                        Dim NumEmptyPiles As Integer = MyW.Secant_NemptyPiles
                        If MyW.Secant_EmptyPile_Different Then AreaEmptyPile = MyW.Secant_EmptyPile_Size * MyI.ConvLD
                        AreaBigPile = SecantWall_Area(MyW.W * MyI.ConvLD, AreaEmptyPile, MyW.S * MyI.ConvLD, NumEmptyPiles)

                    Else

                        If MyW.Secant_EmptyPile_Different Then

                            AreaBigPile = SecantWall_Area(MyW.W * MyI.ConvLD, MyW.Secant_EmptyPile_Size * MyI.ConvLD, MyW.S * MyI.ConvLD, 1)

                        Else

                            ' The result is doubled before the reinforcement rules below apply.
                            AreaBigPile = Area_InteresectingCircles(MyW.Diaphragm(0).H, 0.5 * MyW.S * MyI.ConvLD) * 2

                        End If

                    End If


                    nConc = MCONC(MyW.ConcMatIndex).E / MSTL(MyW.SteelMatIndex).E


                    ' This branch scales the concrete by nConc and adds the beam area, giving a
                    ' steel-equivalent area, whereas the reinforced branch gives a
                    ' concrete-equivalent one.
                    If Not MyW.UseReinforcement And Not MyW.UsePlainConcrete Then

                        '9 PULTO GSTARCAD (CONSERVATIVO)
                        AREAeq = ((AreaBigPile - MyW.Beam.A) * nConc + MyW.Beam.A) / scaleFact
                    Else

                        If MyW.UsePlainConcrete Then

                            AREAeq = AreaBigPile / scaleFact
                        Else
                            AREAeq = (AreaBigPile -
                    MyW.Diaphragm(0).RStop(0).N * MyW.Diaphragm(0).RStop(0).R.Ast +
                    MyW.Diaphragm(0).RStop(0).N * MyW.Diaphragm(0).RStop(0).R.Ast / nConc) / scaleFact
                        End If

                    End If

                Case 3


                    If Not MyW.UseReinforcement And Not MyW.UsePlainConcrete Then

                        'caso di parete molto irrigidita e trave non armata
                        AREAeq = MyW.Beam.A / scaleFact




                    Else

                        'computo in maniera grezza il coeff. di omogenizzazione del calcestruzzo a partire dai moduli elastici
                        Dim nConc As Double = MCONC(MyW.ConcMatIndex).E / MSTL(MyW.SteelMatIndex).E

                        If MyW.UsePlainConcrete Then
                            AREAeq = MyW.Diaphragm(0).A / scaleFact
                        Else

                            AREAeq = (MyW.Diaphragm(0).A -
                          MyW.Diaphragm(0).RStop(0).N * MyW.Diaphragm(0).RStop(0).R.Ast +
                          MyW.Diaphragm(0).RStop(0).N * MyW.Diaphragm(0).RStop(0).R.Ast / nConc) / scaleFact

                        End If

                    End If


                Case 4


                    'computo in maniera grezza il coeff. di omogenizzazione del calcestruzzo a partire dai moduli elastici
                    Dim nConc As Double = MCONC(MyW.ConcMatIndex).E / MSTL(MyW.SteelMatIndex).E

                    ' Same transformation as the single-layer case, applied to top and bottom bar
                    ' layers together.
                    AREAeq = (MyW.Diaphragm(0).A -
                            MyW.Diaphragm(0).RStop(0).N * MyW.Diaphragm(0).RStop(0).R.Ast -
                            MyW.Diaphragm(0).RSbot(0).N * MyW.Diaphragm(0).RSbot(0).R.Ast +
                           (MyW.Diaphragm(0).RStop(0).N * MyW.Diaphragm(0).RStop(0).R.Ast +
                            MyW.Diaphragm(0).RSbot(0).N * MyW.Diaphragm(0).RSbot(0).R.Ast) / nConc) / scaleFact

                Case 5

                    'computo in maniera grezza il coeff. di omogenizzazione del calcestruzzo a partire dai moduli elastici
                    Dim nConc As Double = MCONC(MyW.ConcMatIndex).E / MSTL(MyW.SteelMatIndex).E


                    ' The beam area is multiplied by the top-layer count N, while the remaining
                    ' concrete is scaled by nConc.
                    AREAeq = ((MyW.Diaphragm(0).A - MyW.Beam.A) * nConc + MyW.Diaphragm(0).RStop(0).N * MyW.Beam.A) / scaleFact

                Case 8

                    AREAeq = MyW.CombinedSheet.A * MyW.S / scaleFact
                Case 9
                    AREAeq = MyW.MyBoxSheet.SheetEquivalent.A * MyW.S / scaleFact

                Case 10

                    ' No scaleFact here, so after the final division the result is simply W.
                    AREAeq = MyW.W * MyW.S

                Case 11

                    ' Same as the sheet case but reduced by a further factor of 10.
                    AREAeq = MyW.Sheet.A * MyW.S / scaleFact / 10

                Case 12

                    AREAeq = MyW.CorrugatedSheet.A * MyW.S / scaleFact

            End Select

            ' Any WallType not listed leaves AREAeq at 0 and returns 0; S = 0 gives an infinite or
            ' NaN Double.
            Return (AREAeq / MyW.S)

        End Function


        ''' <summary>
        ''' Modulus that makes a solid plate of thickness d as stiff in bending as Emat·I1: E·d³/12
        ''' = Emat·I1.
        ''' </summary>
        Public Shared Function ReturnEquivalentE(ByRef Emat As Double, ByRef I1 As Double, ByRef d As Double) As Double
            Return 12 * Emat * I1 / d ^ 3
        End Function
        ''' <summary>
        ''' Twisting shear modulus scaled by I12; with I12 = d³/12 it reduces to E/(2(1+v)).
        ''' </summary>
        Public Shared Function G12(ByRef E As Double, ByRef v As Double, ByRef I12 As Double, ByRef d As Double) As Double
            Return 6 * E * I12 / ((1 + v) * d ^ 3)
        End Function
        ''' <summary>
        ''' Transverse shear modulus scaled by the shear area A13; with A13 = d it reduces to
        ''' E/(2(1+v)).
        ''' </summary>
        Public Shared Function G13(ByRef E As Double, ByRef v As Double, ByRef A13 As Double, ByRef d As Double) As Double
            Return E * A13 / (2 * (1 + v) * d)
        End Function


    End Class

    'UNBRACED LENGTH TEMPORARY DEFINITION DUE TO THE VARIOUS CASES...
    Partial Public Class WallUnbracedLengthTemporary
        Public Lux() As Double
        Public Lb() As Double

        Public nSP As Integer = -1
        Public i_SP() As Integer
        Public N_SP() As Integer

        Public iBase As Integer

        Public tempY As Double
        Public n As Integer

        ''' <summary>
        ''' Chooses the unbraced-length routine and its arguments from the wall type; some types,
        ''' and reinforced variants of types 0, 2 and 3, call nothing and leave the fields
        ''' unchanged.
        ''' </summary>
        Public Sub SetFromWallType(ByRef MyW As WallBeamResults, ByRef MySP As List(Of Support), ByRef Windex As Integer, ByRef MyN As Integer, ByRef MyST As Stage, ByRef MyWsec As Wall)

            Select Case MyWsec.WallType

                Case 0

                    If MyWsec.WallTypeClassIndex = 33 Then
                        SetFromWallResultsSoldierPile(MyW, MySP, Windex, MyN, MyST, MyWsec.Lb)
                    ElseIf MyWsec.WallTypeClassIndex = 42 Then
                        SetFromWallResultsSoldierPile(MyW, MySP, Windex, MyN, MyST, MyWsec.Lb)
                    Else

                        ' Other class indices of wall type 0 use the soldier-pile routine only
                        ' when unreinforced.
                        If Not MyWsec.UseReinforcement Then
                            SetFromWallResultsSoldierPile(MyW, MySP, Windex, MyN, MyST, MyWsec.Lb)
                        End If

                    End If

                Case 1
                    ' Most continuous-wall types pass 0.01 for both trailing arguments.
                    SetFromWallResultsContinuousWall(MyW, MySP, Windex, MyN, MyST, 0.01, 0.01)

                Case 2

                    If Not MyWsec.UseReinforcement Then
                        If Not MyWsec.HasReinforcedSecondaryPile Then
                            SetFromWallResultsContinuousWall(MyW, MySP, Windex, MyN, MyST, 0.01, 0.01)
                        Else
                            SetFromWallResultsContinuousWall(MyW, MySP, Windex, MyN, MyST, 0.01, 0.01)
                        End If
                    Else

                        If MyWsec.UsePlainConcrete Then
                        End If

                    End If

                Case 3

                    If Not MyWsec.UseReinforcement Then
                        SetFromWallResultsContinuousWall(MyW, MySP, Windex, MyN, MyST, 0.01, 0.01)
                    Else
                        If MyWsec.UsePlainConcrete Then
                        End If
                    End If

                Case 5
                    SetFromWallResultsContinuousWall(MyW, MySP, Windex, MyN, MyST, 0.01, 0.01)

                Case 8
                    If Not MyWsec.WallTypeClassIndex = 46 Then
                        SetFromCombinedWall(MyW, MySP, Windex, MyN, MyST)
                    Else
                        SetFromCombinedWall(MyW, MySP, Windex, MyN, MyST)
                    End If

                Case 9
                    SetFromWallResultsContinuousWall(MyW, MySP, Windex, MyN, MyST, 0.01, 0.01)

                Case 10
                    ' Wall type 10 passes 1.0 and the absolute value of the section's Lb instead.
                    SetFromWallResultsContinuousWall(MyW, MySP, Windex, MyN, MyST, 1.0, Abs(MyWsec.Lb))

                Case 11

                    ' Wall type 11 is set up only when the stage uses wall axial load.
                    If MyST.UseWallAxial Then
                        SetFromWallResultsContinuousWall(MyW, MySP, Windex, MyN, MyST, 1.0, 0.01)
                    End If

            End Select

        End Sub

    End Class

#End Region


End Module

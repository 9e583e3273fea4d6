' Computes and scales the bending capacities of wall members, and builds equivalent steel-beam
' properties for sheet piles and concrete-filled sections. Mcapacity_PlainWall fills the left and
' right capacity arrays of a WallBeamResults for every node, and the Mcap_DIVIDE overloads then
' divide those arrays in place by a factor of safety, optionally logging both values to each
' node's XML result. AdjustSteelBeamPropertiesForFilledRC sizes the concrete core inside a steel
' section and combines steel and concrete moment capacities. It uses
' ConcreteWallSectionGetElasticPlasticStrengthsAtZeroAxial for the concrete moments about 0 and 90
' degrees.
Option Strict Off
Option Explicit On
Imports HelixPile.MOD_Math
Imports HelixPile.LinearAlgebra
Partial Module MOD_Walls

    ''' <summary>
    ''' Divides the left and right capacities of load case MyN in place for nodes 0 to Nd, so each
    ''' call scales the stored values again. For example, an ultimate capacity of 300 with FS 1.5
    ''' becomes 200. Because these are Doubles, an FS of zero gives infinity rather than an
    ''' exception.
    ''' </summary>
    Sub Mcap_DIVIDE(ByVal MyN As Integer, ByRef MyW As WallResults, FS As Double, ByRef OptPassXML As Boolean, ByRef MyI As ProjectInformation)
        Dim i As Integer
        If OptPassXML = False Then
            For i = 0 To MyW.Nd
                MyW.RES.MultL(i, MyN) /= FS
                MyW.RES.MultR(i, MyN) /= FS
            Next i

        Else
            'create XML data here
            Dim CAPL As Double, CAPR As Double
            For i = 0 To MyW.Nd
                ' The ultimate values are saved before the division so that the XML fraction can
                ' show the design value, the ultimate value and FS together.
                CAPL = MyW.RES.MultL(i, MyN)
                CAPR = MyW.RES.MultR(i, MyN)
                MyW.RES.MultL(i, MyN) /= FS
                MyW.RES.MultR(i, MyN) /= FS

                With MyW.RES.MyXML(i, MyN)
                    .Add_TwoParameterFractionExtended("Left side design moment capacity M", "cap.des.L", "M", "cap.ult.L",
                                               , "FS",, , Math.Round(MyW.RES.MultL(i, MyN), MyI.RoundF), MyI.UnitF,
                                                Math.Round(CAPL, MyI.RoundF),,, Math.Round(FS, 3))
                End With
                With MyW.RES.MyXML(i, MyN)
                    .Add_TwoParameterFractionExtended("Right side design moment capacity M", "cap.des.R", "M", "cap.ult.R",
                                               , "FS",, , Math.Round(MyW.RES.MultR(i, MyN), MyI.RoundF), MyI.UnitF,
                                                Math.Round(CAPR, MyI.RoundF), , , Math.Round(FS, 3))
                End With
            Next i

        End If
    End Sub
    ''' <summary>
    ''' Same scaling as the WallResults overload, but for the arrays held directly on
    ''' WallBeamResults instead of under RES.
    ''' </summary>
    Sub Mcap_DIVIDE(ByVal MyN As Integer, ByRef MyW As WallBeamResults, FS As Double, ByRef OptPassXML As Boolean, ByRef MyI As ProjectInformation)
        Dim i As Integer
        If OptPassXML = False Then
            For i = 0 To MyW.Nd
                MyW.MultL(i, MyN) /= FS
                MyW.MultR(i, MyN) /= FS
            Next i

        Else
            'create XML data here
            Dim CAPL As Double, CAPR As Double
            For i = 0 To MyW.Nd
                CAPL = MyW.MultL(i, MyN)
                CAPR = MyW.MultR(i, MyN)
                MyW.MultL(i, MyN) /= FS
                MyW.MultR(i, MyN) /= FS

                With MyW.MyXML(i, MyN)
                    .Add_TwoParameterFractionExtended("Left side design moment capacity M", "cap.des.L", "M", "cap.ult.L",
                                               , "FS",, , Math.Round(MyW.MultL(i, MyN), MyI.RoundF), MyI.UnitF,
                                                Math.Round(CAPL, MyI.RoundF),,, Math.Round(FS, 3))
                End With
                With MyW.MyXML(i, MyN)
                    .Add_TwoParameterFractionExtended("Right side design moment capacity M", "cap.des.R", "M", "cap.ult.R",
                                               , "FS",, , Math.Round(MyW.MultR(i, MyN), MyI.RoundF), MyI.UnitF,
                                                Math.Round(CAPR, MyI.RoundF), , , Math.Round(FS, 3))

                End With
            Next i

        End If
    End Sub

    ''' <summary>
    ''' Gives every node of load case MyN one plain-concrete moment capacity, using that node's
    ''' axial force MyW.P. The same value is written to both the left and right arrays. Any
    ''' exception leaves the arrays as far as they were filled.
    ''' </summary>
    Friend Sub Mcapacity_PlainWall(ByRef MyN As Integer, ByRef MyW As WallBeamResults, ByRef MyU As Integer, ByRef MyI As ProjectInformation, ByRef MyWsec As Wall, ByRef MyXML As MyXML_Result)
        Try
            Dim i As Integer
            Dim C As Double
            Dim A As Double
            Dim Fc As Double
            Dim FTYC As Double
            Dim Mcc As Double
            ' C is the elastic section modulus of the first diaphragm, Ixx divided by half the
            ' depth. For example, Ixx 1000 and H 10 give C 200.
            C = MyWsec.Diaphragm(0).Ixx / (0.5 * MyWsec.Diaphragm(0).H)
            A = MyWsec.Diaphragm(0).A
            Fc = MyWsec.Fc

            Dim S_cR As New MyXML_Result


            ' In mode 1 the tension and compression strengths are each reduced by 0.6. Any other
            ' mode takes tension as FcTP percent of Fc and leaves compression unreduced.
            If MyWsec.PlainConcreteCodeMode = 1 Then
                Dim Gamma_Conc As Double = Project3D.Concrete(MyWsec.ConcMatIndex).g
                Dim iWW As Double = WaterSetDensity(0, MyI)

                Dim OmitedLambda As Boolean = False
                FTYC = 0.6 * RCsolver.ACI_318_fcTension(MyWsec.Fc, MyI, MyXML)

                Fc = 0.6 * Fc
                ' If the concrete unit weight is below 2.25 times the water density from
                ' WaterSetDensity, both design strengths get a further 0.75 factor and the flag
                ' records lightweight concrete for the report.
                If Gamma_Conc < iWW * 2.25 Then
                    FTYC = FTYC * 0.75
                    Fc = Fc * 0.75
                    OmitedLambda = True

                End If

                ' S_cR is built once here and copied into every node's XML row below. When MyXML
                ' is Nothing it stays empty, so the copy adds nothing.
                If Not MyXML Is Nothing Then
                    S_cR.Add_SimpleText("Unreinforced concrete wall capacity per ACI 318-19 using concrete " & GREEK_PHI)
                    If OmitedLambda = True Then
                        MyXML.Add_SimpleEqual(GREEK_Lamda, , "0.75", "light weight concrete")
                    Else
                        MyXML.Add_SimpleEqual(GREEK_Lamda, , "1", "normal weight concrete")
                    End If
                    S_cR.Add_SimpleEqual(GREEK_PHI & "f", "t.des", "0.6 " & GREEK_Lamda & " fc.tension = " & Math.Round(FTYC, MyI.RoundF + 1), MyI.UnitFy)
                    S_cR.Add_SimpleEqual(GREEK_PHI & "f", "c.des", "0.6 " & GREEK_Lamda & " fc = " & Math.Round(Fc, MyI.RoundF + 1), MyI.UnitFy)

                End If
            Else
                ' For example, FcTP 10 with Fc 30 gives a tension strength of 3.
                FTYC = MyWsec.FcTP * MyWsec.Fc / 100
                If Not MyXML Is Nothing Then
                    S_cR.Add_SimpleText("Unreinforced concrete wall capacity directly from material tension strength: ")

                    S_cR.Add_SimpleEqual("f", "t.des", Math.Round(MyWsec.FcTP / 100, 2) & " fc = " & Math.Round(FTYC, MyI.RoundF + 1), MyI.UnitFy)
                    S_cR.Add_SimpleEqual("f", "c.des", Math.Round(Fc, MyI.RoundF + 1), MyI.UnitFy)
                End If

            End If

            For i = 0 To MyW.MultL.GetUpperBound(0)

                MyW.MyXML(i, MyN).MyRow.AddRange(S_cR.MyRow)
                ' PlainConcrete_Mcap receives the node's XML entry after the shared strength lines
                ' have been added, so its own output follows them.
                Mcc = PlainConcrete_Mcap(C, A, MyW.P(i, MyN), FTYC, Fc, MyU, MyI, MyW.MyXML(i, MyN))
                MyW.MultL(i, MyN) = Mcc
                MyW.MultR(i, MyN) = Mcc
            Next i

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Turns sheet-pile properties per unit width into a SteelBeam by multiplying areas, inertias,
    ''' moduli and weight by MySpacing. Several missing or derived properties are filled from others
    ''' so the beam checks get nonzero values.
    ''' </summary>
    Public Function ReturnEquivalentBeamFromSheetPile(ByRef MySheet As SheetPile, ByRef Esteel As Double, ByRef FySteel As Double, ByRef MySpacing As Double, ByRef MyI As ProjectInformation, Optional AllowPlasticZxx As Boolean = False) As SteelBeam

        Dim MySteelBeam As New SteelBeam

        MySteelBeam.Type = 1
        MySteelBeam.IsCustom = False
        MySteelBeam.A = MySheet.A * MySpacing
        MySteelBeam.bf = MySheet.b * 0.66
        MySteelBeam.tf = MySheet.Tf
        ' A flange thickness of zero is replaced by A/(1.5*ConvLD). The same substitute is used
        ' for tP and tw further down.
        If MySheet.Tf = 0 Then
            MySteelBeam.tf = MySheet.A / (1.5 * MyI.ConvLD)
        End If
        MySteelBeam.D = MySheet.h
        MySteelBeam.T = MySteelBeam.D - 2 * MySteelBeam.tf
        MySteelBeam.tP = MySheet.Tf
        If MySheet.Tf = 0 Then
            MySteelBeam.tP = MySheet.A / (1.5 * MyI.ConvLD)
        End If
        MySteelBeam.E = Esteel
        MySteelBeam.Ixx = MySheet.Ixx * MySpacing
        MySteelBeam.Iyy = MySteelBeam.Ixx
        MySteelBeam.J = MySteelBeam.Ixx * 2
        MySteelBeam.E = Esteel
        MySteelBeam.IsComposite = False
        MySteelBeam.W = 0
        ' Zxx defaults to the elastic modulus Sxx, unless AllowPlasticZxx is set. Then it takes
        ' the sheet's own Zxx, or a computed plastic modulus when that is zero or negative.
        MySteelBeam.Zxx = MySheet.Sxx * MySpacing

        If AllowPlasticZxx = True Then

            If MySheet.Zxx <= 0 Then
                MySteelBeam.Zxx = SheetPilePlasticSectionModulus(MySheet, MyI) * MySpacing ' add plastic modulus
            Else
                MySteelBeam.Zxx = MySheet.Zxx * MySpacing
            End If


        End If

        MySteelBeam.Zyy = MySteelBeam.Zxx
        MySteelBeam.Fy = FySteel
        MySteelBeam.k = MySteelBeam.tf
        MySteelBeam.Cw = 10000000 * MySpacing
        If MyI.UnitSystem > 1 Then
            ' Cw has length to the sixth power, so unit systems above 1 scale it by the sixth
            ' power of the length-conversion ratio.
            MySteelBeam.Cw *= (UnitConvert(0).Dx / UnitConvert(MyI.UnitSystem - 1).Dx) ^ 6
        End If

        Try
            ' Uses the unscaled Ixx and A, because the spacing factor would cancel in the ratio.
            MySteelBeam.rX = Math.Sqrt(MySheet.Ixx / MySheet.A)
        Catch ex As Exception
            MySteelBeam.rX = 0
        End Try

        MySteelBeam.rY = MySteelBeam.rX
        MySteelBeam.rT = MySteelBeam.rX
        MySteelBeam.Sxx = MySheet.Sxx * MySpacing
        MySteelBeam.Syy = MySheet.Sxx * MySpacing
        MySteelBeam.tf = MySteelBeam.tP
        MySteelBeam.tw = MySheet.Tw
        If MySteelBeam.tw = 0 Then
            MySteelBeam.tw = MySheet.A / (1.5 * MyI.ConvLD)
        End If
        MySteelBeam.W = MySheet.W * MySpacing
        MySteelBeam.J = 2 * MySteelBeam.Ixx

        Return MySteelBeam
    End Function


    ''' <summary>
    ''' First sets the concrete core as a circle whose diameter is the steel depth less two plate
    ''' thicknesses, then copies the core's rebar area, net concrete area and material values onto
    ''' the beam. The moment capacities are then either recalculated or rebuilt from previously
    ''' stored concrete capacities.
    ''' </summary>
    Public Sub AdjustSteelBeamPropertiesForFilledRC(ByRef S As SteelBeam, ByRef c As ConcreteSection, ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MyI As ProjectInformation, OptSetPlasticElasticMomentStrengths As Boolean, ByRef MyC As ConcreteCode, ByRef MCAPEL_CONC_L As Double, ByRef MCAPEL_CONC_R As Double, ByRef MCAPELY_CONC_L As Double, ByRef MCAPELY_CONC_R As Double, OptPassConcreteMomentCapsToBeam As Boolean, OptMomentDirection As Boolean)
        'adjust steel beam property to fill with RC and be consistent with the sections in MCONC() and MREB()

        c.H = S.D - 2 * S.tP
        c.A = 0.25 * PI * c.H ^ 2
        S.Asr = c.ReturnTotalLongBarArea()
        S.Ac = c.ReturnNetConcreteArea(S.Asr, MCONC, MREB, MyI)
        S.fc = MCONC(c.ConcMatIndex).Fc
        S.Ec = MCONC(c.ConcMatIndex).E
        S.Erebar = MREB(c.RebarMatIndex).E
        S.FyRebar = MREB(c.RebarMatIndex).Fb


        If OptSetPlasticElasticMomentStrengths = True Then
            'recalculate moments two and set beam values
            Dim PHI As Double = 0.9
            ' Without partial safety factors the code's Fb factor is used. With them, the
            ' reciprocal of gSteel is used, so dividing by PHI later removes that reduction.
            If MyC.UsesGamma = False Then
                PHI = MyC.Fb
            Else
                PHI = 1 / MyC.gSteel
            End If

            Dim MEL_xx As Double
            Dim MEL_yy As Double
            Dim MPL_xx As Double
            Dim MPL_yy As Double
            Dim mtemp_rc As Double
            Dim mtemp_rc2 As Double
            Dim mtemp_rc3 As Double
            Dim mtemp_rc4 As Double
            Dim chi As Double
            chi = 0

            Dim TS As SteelBeam = S 'back up the original values from the beam
            Dim CC As New ConcreteSection(0)
            c.Copy(CC)
            Dim SkipPlasticCalc As Boolean = True
            ' SkipPlasticCalc is passed by value, so it is still True afterwards. The plastic
            ' moment is then the concrete elastic moment plus Zxx*Fy of the steel, and the elastic
            ' moment adds Sxx*Fy.
            ConcreteWallSectionGetElasticPlasticStrengthsAtZeroAxial(CC, chi, True, True, True, 0, True, 1, MCONC, MREB, MyI, MyC, mtemp_rc, mtemp_rc2, mtemp_rc3, mtemp_rc4, SkipPlasticCalc)
            'call concrete section moment calculation to find MEL and MPL for concrete
            MEL_xx = (Math.Min(mtemp_rc, mtemp_rc2)) / PHI
            ' These per-side concrete capacities are returned through ByRef so that a later call
            ' with OptSetPlasticElasticMomentStrengths False can reuse them.
            MCAPEL_CONC_L = Math.Abs(mtemp_rc / PHI)
            MCAPEL_CONC_R = Math.Abs(mtemp_rc2 / PHI)
            If SkipPlasticCalc = True Then
                MPL_xx = MEL_xx
                MEL_xx += TS.Sxx * TS.Fy * MyI.ConvFY / MyI.ConvLD
                MPL_xx += TS.Zxx * TS.Fy * MyI.ConvFY / MyI.ConvLD
            Else
                MPL_xx = (Math.Min(mtemp_rc3, mtemp_rc4)) / PHI
            End If

            S.Mpls_xx = MPL_xx
            S.Mel_xx = MEL_xx

            'do Y direction
            Dim MEL_Left_YY As Double
            Dim MEL_Right_YY As Double
            Dim MPL__Left_YY As Double
            Dim MPL__Right_YY As Double

            ' Repeats the calculation at 90 degrees for the y axis, reusing the same temporaries,
            ' which are overwritten.
            ConcreteWallSectionGetElasticPlasticStrengthsAtZeroAxial(CC, 90, True, True, True, 0, True, 1, MCONC, MREB, MyI, MyC, mtemp_rc, mtemp_rc2, mtemp_rc3, mtemp_rc4, SkipPlasticCalc)

            'call concrete section moment calculation to find MEL and MPL for concrete
            MEL_Left_YY = (Math.Min(mtemp_rc, mtemp_rc2)) / PHI
            MPL__Left_YY = (Math.Min(mtemp_rc3, mtemp_rc4)) / PHI

            MCAPELY_CONC_L = Math.Abs(mtemp_rc / PHI)
            MCAPELY_CONC_R = Math.Abs(mtemp_rc2 / PHI)

            If SkipPlasticCalc = True Then
                MPL__Left_YY = MEL_Left_YY
                MEL_Left_YY += TS.Syy * TS.Fy * MyI.ConvFY / MyI.ConvLD
                MPL__Left_YY += TS.Zyy * TS.Fy * MyI.ConvFY / MyI.ConvLD
            Else
                MPL__Left_YY = (Math.Min(mtemp_rc3, mtemp_rc4)) / PHI
            End If

            S.Mpls_yy = MPL__Left_YY
            S.Mel_yy = MEL_Left_YY

        Else
            Dim SUMMR As Double = 0

            Dim SUMMPL As Double = 0


            ' Rebuilds the moments from steel alone plus the stored concrete capacities. For
            ' example, Sxx 100, Fy 50 and unit factors of 1 give 5000, and with left 800 and right
            ' 600 the smaller, 600, is added to give 5600.
            If OptPassConcreteMomentCapsToBeam = True Then
                SUMMR += S.Sxx * S.Fy * MyI.ConvFY / MyI.ConvLD
                SUMMPL += S.Zxx * S.Fy * MyI.ConvFY / MyI.ConvLD
                S.Mpls_xx = SUMMPL
                S.Mel_xx = SUMMR
                ' False takes the smaller of the two sides. True takes the left-side capacity.
                If OptMomentDirection = False Then
                    S.Mpls_xx += Math.Min(MCAPEL_CONC_L, MCAPEL_CONC_R)
                    S.Mel_xx += Math.Min(MCAPEL_CONC_L, MCAPEL_CONC_R)
                ElseIf OptMomentDirection = True Then
                    S.Mpls_xx += MCAPEL_CONC_L
                    S.Mel_xx += MCAPEL_CONC_L
                Else
                    S.Mpls_xx += MCAPEL_CONC_R
                    S.Mel_xx += MCAPEL_CONC_R
                End If

                Dim MPRIME As Double
                Dim MRPRIME As Double
                MPRIME = 0
                MRPRIME = 0
                MRPRIME += S.Sxx * S.Fy * MyI.ConvFY / MyI.ConvLD
                MPRIME += S.Zxx * S.Fy * MyI.ConvFY / MyI.ConvLD
                S.Mpls_yy = MPRIME
                S.Mel_yy = MRPRIME
                If OptMomentDirection = False Then
                    S.Mpls_yy += Math.Min(MCAPELY_CONC_L, MCAPELY_CONC_R)
                    S.Mel_yy += Math.Min(MCAPELY_CONC_L, MCAPELY_CONC_R)
                ElseIf OptMomentDirection = True Then
                    S.Mpls_yy += MCAPELY_CONC_L
                    S.Mel_yy += MCAPELY_CONC_L
                Else
                    S.Mpls_yy += MCAPELY_CONC_R
                    S.Mel_yy += MCAPELY_CONC_R
                End If
                ' The beam is flagged as encased and composite only in this branch, not after a
                ' full recalculation.
                S.IsEncased = True
                S.IsComposite = True

            End If
        End If


    End Sub

    ''' <summary>
    ''' Builds a detailed section at angle ang, generates its capacity envelope with a fixed PHI of
    ''' 0.65, and reads the left and right allowable moments at zero axial load. Plastic moments are
    ''' computed only when SkipPlasticCalc is False, otherwise MPL_LEFT and MPL_RIGHT keep their
    ''' incoming values.
    ''' </summary>
    Public Sub ConcreteWallSectionGetElasticPlasticStrengthsAtZeroAxial(ByRef S As ConcreteSection, ByRef ang As Double, ByRef OptSetReinforcement1 As Boolean, ByRef OptReSlice As Boolean, ByRef OptConsiderSectionPlacements As Boolean, ByRef SEC_POS As Integer, ByRef isBeam1 As Boolean, ByRef GeneralMode As Integer, ByRef Concrete() As StructuralMaterial, ByRef RebarSteel() As StructuralMaterial, ByRef MyI As ProjectInformation, ByRef MyC As ConcreteCode, ByRef MEL_LEFT As Double, ByRef MEL_RIGHT As Double, ByRef MPL_LEFT As Double, ByRef MPL_RIGHT As Double, Optional ByVal SkipPlasticCalc As Boolean = True)
        Dim DS As New ConcreteDetailedSection

        ' Design strengths have to be passed from the code to the section before the detailed
        ' section and envelope are built from it.
        S.Pass_Fcd_Fyd(MyC)

        DS.SetFromConcreteSection(S, ang, True, True, True, 0, True, 1, Concrete, RebarSteel, MyI)
        Dim PHI As Double = 0.65
        DS.GenerateEnvelope(RebarSteel, Concrete, S, MyC, PHI, MyI,,, 0)

        'Then we can get yielding moments along x-axis:
        DS.DetermineAllowableMomentsFromEnvelope(MEL_LEFT, MEL_RIGHT, 0, True)
        If SkipPlasticCalc = False Then
            DS.ReturnPlasticMomentStrengths(RebarSteel, Concrete, S, MyC, PHI, MyI, MPL_LEFT, MPL_RIGHT)
        End If

    End Sub
End Module

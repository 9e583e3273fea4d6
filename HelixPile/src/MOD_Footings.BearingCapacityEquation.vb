' Computes the ultimate bearing pressure qU of a footing as the sum of three terms: a cohesion
' term, an overburden term and a unit-weight term. Each term is a bearing capacity factor
' multiplied by shape, depth and inclination factors, and the last two terms are also multiplied
' by base-tilt factors. Two overloads of BearingCapacityEquation_qU follow the same order. First
' they derive a load inclination angle and an adhesion resistance, then they get the N factors,
' then the shape, depth and inclination factors from the FOOT_ helpers, then bq and bg, and
' finally they combine everything. The first overload reports each value to a MyXML_Result and to
' a ScratchWriter. The second uses a MyXML_Result as a plain text log.
Imports HelixPile.MOD_Deep
Imports HelixPile.MOD_XmlResults
Imports System.IO
Imports System.Math
Imports HelixPile.MOD_Integrity
Imports Clipper2Lib
Imports HelixPile.MOD_Create3D
Imports HelixPile.MOD_Shapes

Partial Module MOD_Footings

    Partial Public Class Footing


#Region "Bearing Capacity Equation"

        ''' <summary>
        ''' Besides returning qU, this overload writes to MyXML without any check, so MyXML must not
        ''' be Nothing. Every MyScratch write is guarded, so a Nothing scratch writer only skips the
        ''' text listing.
        ''' </summary>
        Public Function BearingCapacityEquation_qU(ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, B As Double, ByRef L As Double, IsStrip As Boolean, IsCircle As Boolean, ByRef Df As Double, ByRef BetaDeg As Double,
                            ByRef gAVE As Double, ByRef C As Double, ByRef FR As Double, ByRef q As Double, ByRef ThetaBaseRAD As Double, ByRef a_c_CotPHI As Double, ByRef Fx As Double,
                            ByRef Nres As Double, ByRef BC_EQUATION As Integer, ByRef MyXML As MyXML_Result) As Double

            'ultimate bearing capacity used for calculation of factor of safety against bearing failure
            'B - footing effective width, L - footing effective length
            'Df - footing embedment depth
            'gAVE - unit weight of soil backfill, in kN/m3
            'C - Soil cohesion, in kN/m2
            'FR - soil friction angle, in deg
            'q - overburden pressure at elevation of the bottom of footing
            'ThetaBaseRAD - base inclination, in rad
            'a_c_CotPHI - pile cohesion contacting soil = pile adhesion or full pile cohesion
            'Fx-horizontal load
            'Nres-normal force
            'BC_EQUATION code for bearing capacity factor equations not used yet
            'MyXML - write output data in xml format to send to output file

            Dim qU As Double

            Dim Nc As Double
            Dim Nq As Double
            Dim Ng As Double
            Dim Fcs As Double
            Dim Fqs As Double
            Dim Fgs As Double
            Dim Fcd As Double
            Dim Fqd As Double
            Dim Fgd As Double
            Dim Fci As Double
            Dim Fqi As Double
            Dim Fgi As Double
            Dim bq As Double = 1.0
            Dim bg As Double = 1.0
            Dim rPhi As Double
            Dim i2 As Integer


            ' B2 goes only to the three inclination factor helpers and is 0 for a strip. The shape
            ' and depth helpers, and the unit-weight term of qU, still receive the real B.
            Dim B2 As Double = B
            If IsStrip = True Then B2 = 0

            'WRITE OUTPUT EQUATIONS
            Dim EQ_text As String

            ' Values are rounded to 3 decimals only for the report; every calculation below uses
            ' the unrounded inputs.
            Call MyXML.Add_SimpleEqual("B", "", Math.Round(B, 3), MOD_3D_Project.Project3D.GeneralInfo.UnitL & " foundation effective width")
            Call MyXML.Add_SimpleEqual("L", "", Math.Round(L, 3), MOD_3D_Project.Project3D.GeneralInfo.UnitL & " foundation effective length")
            Call MyXML.Add_SimpleEqual(GREEK_THETA, "base", Math.Round(BetaDeg, 3), "deg base wall rotation")

            rPhi = RAD(FR)
            ' Load inclination angle in radians, atan(|Fx| / (|Nres| + a_c_CotPHI)). For example,
            ' Fx = 30, Nres = 100 and a_c_CotPHI = 0 give atan(0.3) ≈ 0.291. Fx = 0 gives 0. A
            ' zero denominator makes the Double division return Infinity (angle π/2), or NaN when
            ' Fx is also 0, and that value then flows into the inclination factors.
            Dim r As Double = System.Math.Atan(System.Math.Abs(Fx) / (System.Math.Abs(Nres) + (a_c_CotPHI)))
            ' Adhesion resistance a_c_CotPHI·tan(φ), used only by FOOT_Fci. For example, 20 with φ
            ' = 30° gives about 11.547.
            Dim PHIres As Double = a_c_CotPHI * System.Math.Tan(rPhi)
            Call MyXML.Add_FractionOneByTwo(GREEK_THETA, "r", "atan(|Fx|)", "", "", "N", "res", "", GREEK_ALPHA, "c.cotPHI", "", Math.Round(r, 3), " radians")

            ' The equation code is passed to every factor helper except FOOT_Nc and FOOT_Nq, which
            ' receive only FR (plus the output object for Nc).
            i2 = BC_EQUATION
            EQ_text = "Bearing capacity factors:"
            Call MyXML.Add_SimpleText(EQ_text)
            ' Nc and Nq must exist before the shape and depth factors, because FOOT_Fcs and
            ' FOOT_Fcd take both as inputs.
            Nc = FOOT_Nc(FR, MyXML)
            Nq = FOOT_Nq(FR)
            Ng = FOOT_Ng(i2, FR, MyXML)

            EQ_text = "Shape factors:"
            Call MyXML.Add_SimpleText(EQ_text)
            Fcs = FOOT_Fcs(i2, B, L, IsStrip, FR, Nq, Nc, MyXML)
            Fqs = FOOT_Fqs(i2, B, L, IsStrip, FR, MyXML)
            Fgs = FOOT_Fgs(i2, B, L, IsStrip, FR, MyXML)
            ' For a circular footing, the unit-weight shape factor from FOOT_Fgs is discarded and
            ' replaced by a fixed 0.6. The cohesion and overburden shape factors are kept.
            If IsCircle = True Then
                Fgs = 0.6
                Call MyXML.Add_SimpleEqual("F", "gs", "0.3/0.5= 0.15", " for circular footing")
            End If

            EQ_text = "Depth modification factors:"
            Call MyXML.Add_SimpleText(EQ_text)
            Fcd = FOOT_Fcd(i2, B, Df, IsStrip, FR, Nq, Nc, MyXML)
            Fqd = FOOT_Fqd(i2, B, Df, FR, MyXML)
            Fgd = FOOT_Fgd(i2, B, Df, FR, MyXML)

            EQ_text = "Inclination factors:"
            Call MyXML.Add_SimpleText(EQ_text)
            ' Fqi is computed before Fci because FOOT_Fci takes Fqi as an input. Fqi and Fgi use
            ' the angle r, while Fci uses PHIres instead.
            Fqi = FOOT_Fqi(i2, BetaDeg, r, B2, L, Fx, Nres, a_c_CotPHI, MyXML)
            Fci = FOOT_Fci(i2, BetaDeg, Fqi, Nq, FR, PHIres, Fx, B2, L, Nc, MyXML)
            Fgi = FOOT_Fgi(i2, BetaDeg, FR, B2, L, r, Fx, Nres, a_c_CotPHI, MyXML)

            'Gourley and Greimann BASE ROTATION bq, bg
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ")
            ' Exact comparison: only a base angle of exactly 0 skips the tilt factors, leaving bq
            ' and bg at their initial 1.0 so they drop out of qU.
            If ThetaBaseRAD <> 0 Then
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("     Qu = Nc * Fcs * Fcd * Fci * C + Nq * q * Fqs * Fqd * Fqi * bq + Ng * 0.5 * gAVE * B * Fgs * Fgd * Fgi * bg, where: ")
                ' The tilt helpers receive the friction angle converted to radians, whereas the
                ' other factor helpers receive FR as given.
                bq = Foot_bq(ThetaBaseRAD, RAD(FR), MyXML)
                bg = Foot_bg(ThetaBaseRAD, RAD(FR), MyXML)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("     bq = " & CStr(Math.Round(bq, 3)) & " factor for tilted footing, Vesic 1975")
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("     bg = " & CStr(Math.Round(bg, 3)) & " factor for tilted footing, Vesic 1975")
            Else
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("     Qu = Nc * Fcs * Fcd * Fci * C + Nq * q * Fqs * Fqd * Fqi + Ng * 0.5 * gAVE * B * Fgs * Fgd * Fgi , where: ")
                Call MyXML.Add_SimpleEqual("b", "q", "1", " base angle not inclined")
                Call MyXML.Add_SimpleEqual("b", "g", "1", " base angle not inclined")
            End If
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ")

            ' The scratch listing prints the factors and inputs in the order they appear in the qU
            ' formula, each rounded to 3 decimals. bq and bg appear above only when the base is
            ' tilted.
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("     Nc = " & CStr(Math.Round(Nc, 3)))
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("     Fcs = " & CStr(Math.Round(Fcs, 3)))
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("     Fcd = " & CStr(Math.Round(Fcd, 3)))
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("     Fci = " & CStr(Math.Round(Fci, 3)))
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("     C = " & CStr(Math.Round(C, 3)))
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("     Nq = " & CStr(Math.Round(Nq, 3)))
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("     q = " & CStr(Math.Round(q, 3)))
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("     Fqs = " & CStr(Math.Round(Fqs, 3)))
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("     Fqd = " & CStr(Math.Round(Fqd, 3)))
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("     Fqi = " & CStr(Math.Round(Fqi, 3)))
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("     Ng = " & CStr(Math.Round(Ng, 3)))
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("     gAVE = " & CStr(Math.Round(gAVE, 3)))
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("     B = " & CStr(Math.Round(B, 3)))
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("     Fgs = " & CStr(Math.Round(Fgs, 3)))
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("     Fgd = " & CStr(Math.Round(Fgd, 3)))
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("     Fgi = " & CStr(Math.Round(Fgi, 3)))


            ' Worked example with every modification factor equal to 1 and Nc = 30, C = 10, Nq =
            ' 18, q = 20, Ng = 15, gAVE = 18, B = 2. The terms are 300 + 360 + 15·0.5·18·2 = 270,
            ' so qU = 930. With C = 0, the cohesion term vanishes whatever its factors are.
            qU = Nc * Fcs * Fcd * Fci * C + Nq * q * Fqs * Fqd * Fqi * bq + Ng * 0.5 * gAVE * B * Fgs * Fgd * Fgi * bg

            ' The XML record carries the formula text, the rounded result and the project's UnitS
            ' label; the returned value is not rounded.
            Call MyXML.Add_SimpleEqual("q", "u", " Nc Fcs Fcd Fci (c or Su) + Nq q Fqs Fqd Fqi bq + Ng  0.5 gAVE B Fgs Fgd Fgi bg = " & CStr(Math.Round(qU, 3)), MOD_3D_Project.Project3D.GeneralInfo.UnitS)

            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ")
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("     So, Qu = " & CStr(Math.Round(qU, 3)))

            Return qU

        End Function

        ''' <summary>
        ''' Same calculation as the overload above, but MyScratch here is a MyXML_Result, and lines
        ''' are added with Add_SimpleText only when it is not Nothing. The factor helpers are called
        ''' without an output object, so this overload itself writes nothing when MyScratch is
        ''' Nothing. It also omits the initial B, L and base angle records and the bq = 1 and bg = 1
        ''' lines for an untilted base.
        ''' </summary>
        Public Function BearingCapacityEquation_qU(ByRef MyScratch As MyXML_Result, B As Double, ByRef L As Double, IsStrip As Boolean, IsCircle As Boolean, ByRef Df As Double, ByRef BetaDeg As Double,
                    ByRef gAVE As Double, ByRef C As Double, ByRef FR As Double, ByRef q As Double, ByRef ThetaBaseRAD As Double, ByRef a_c_CotPHI As Double, ByRef Fx As Double,
                   ByRef Nres As Double, ByRef BC_EQUATION As Integer) As Double

            'ultimate bearing capacity used for calculation of factor of safety against bearing failure
            'B - footing effective width, L - footing effective length
            'Df - footing embeddment depth
            'gAVE - unit weight of soil backfill, in kN/m3
            'C - Soil cohesion, in kN/m2
            'FR - soil friction angle, in deg
            'q - overburden pressure at elevation of the bottom of footing
            'ThetaBaseRAD - base inclination, in rad
            'a_c_CotPHI - pile cohesion contacting soil = pile adhesion or full pile cohesion
            'Fx-horizontal load
            'Nres-normal force
            'BC_EQUATION code for bearing capacity factor equations not used yet

            Dim qU As Double

            Dim Nc As Double
            Dim Nq As Double
            Dim Ng As Double
            Dim Fcs As Double
            Dim Fqs As Double
            Dim Fgs As Double
            Dim Fcd As Double
            Dim Fqd As Double
            Dim Fgd As Double
            Dim Fci As Double
            Dim Fqi As Double
            Dim Fgi As Double
            Dim bq As Double = 1.0
            Dim bg As Double = 1.0
            Dim rPhi As Double
            Dim i2 As Integer


            ' As in the first overload, the zero width for a strip reaches only the inclination
            ' helpers.
            Dim B2 As Double = B
            If IsStrip = True Then B2 = 0


            rPhi = RAD(FR)
            ' Same inclination angle and adhesion resistance as the first overload; a zero
            ' denominator gives Infinity or NaN rather than an exception.
            Dim r As Double = System.Math.Atan(System.Math.Abs(Fx) / (System.Math.Abs(Nres) + (a_c_CotPHI)))
            Dim PHIres As Double = a_c_CotPHI * System.Math.Tan(rPhi)

            i2 = BC_EQUATION
            ' Nc and Nq must again precede FOOT_Fcs and FOOT_Fcd, which use them.
            Nc = FOOT_Nc(FR)
            Nq = FOOT_Nq(FR)
            Ng = FOOT_Ng(i2, FR)

            Fcs = FOOT_Fcs(i2, B, L, IsStrip, FR, Nq, Nc)
            Fqs = FOOT_Fqs(i2, B, L, IsStrip, FR)
            Fgs = FOOT_Fgs(i2, B, L, IsStrip, FR)
            ' The fixed 0.6 replaces the computed unit-weight shape factor here too, without a
            ' report line.
            If IsCircle = True Then
                Fgs = 0.6
            End If

            Fcd = FOOT_Fcd(i2, B, Df, IsStrip, FR, Nq, Nc)
            Fqd = FOOT_Fqd(i2, B, Df, FR)
            Fgd = FOOT_Fgd(i2, B, Df, FR)

            ' Fqi must be computed before Fci, which takes it as an input.
            Fqi = FOOT_Fqi(i2, BetaDeg, r, B2, L, Fx, Nres, a_c_CotPHI)
            Fci = FOOT_Fci(i2, BetaDeg, Fqi, Nq, FR, PHIres, Fx, B2, L, Nc)
            Fgi = FOOT_Fgi(i2, BetaDeg, FR, B2, L, r, Fx, Nres, a_c_CotPHI)

            'Gourley and Greimann BASE ROTATION bq, bg
            If MyScratch IsNot Nothing Then MyScratch.Add_SimpleText("    ")
            ' Only an exactly zero base angle leaves bq and bg at 1.0.
            If ThetaBaseRAD <> 0 Then
                If MyScratch IsNot Nothing Then MyScratch.Add_SimpleText("Qu = Nc * Fcs * Fcd * Fci * C + Nq * q * Fqs * Fqd * Fqi * bq + Ng * 0.5 * gAVE * B * Fgs * Fgd * Fgi * bg, where: ")
                bq = Foot_bq(ThetaBaseRAD, RAD(FR))
                bg = Foot_bg(ThetaBaseRAD, RAD(FR))
                If MyScratch IsNot Nothing Then MyScratch.Add_SimpleText("bq = " & CStr(Math.Round(bq, 3)) & " factor for tilted footing, Vesic 1975")
                If MyScratch IsNot Nothing Then MyScratch.Add_SimpleText("bg = " & CStr(Math.Round(bg, 3)) & " factor for tilted footing, Vesic 1975")
            Else
                If MyScratch IsNot Nothing Then MyScratch.Add_SimpleText("Qu = Nc * Fcs * Fcd * Fci * C + Nq * q * Fqs * Fqd * Fqi + Ng * 0.5 * gAVE * B * Fgs * Fgd * Fgi , where: ")
            End If
            If MyScratch IsNot Nothing Then MyScratch.Add_SimpleText("    ")

            ' The text log repeats the first overload's listing without its leading indentation.
            If MyScratch IsNot Nothing Then MyScratch.Add_SimpleText("Nc = " & CStr(Math.Round(Nc, 3)))
            If MyScratch IsNot Nothing Then MyScratch.Add_SimpleText("Fcs = " & CStr(Math.Round(Fcs, 3)))
            If MyScratch IsNot Nothing Then MyScratch.Add_SimpleText("Fcd = " & CStr(Math.Round(Fcd, 3)))
            If MyScratch IsNot Nothing Then MyScratch.Add_SimpleText("Fci = " & CStr(Math.Round(Fci, 3)))
            If MyScratch IsNot Nothing Then MyScratch.Add_SimpleText("C = " & CStr(Math.Round(C, 3)))
            If MyScratch IsNot Nothing Then MyScratch.Add_SimpleText("Nq = " & CStr(Math.Round(Nq, 3)))
            If MyScratch IsNot Nothing Then MyScratch.Add_SimpleText("q = " & CStr(Math.Round(q, 3)))
            If MyScratch IsNot Nothing Then MyScratch.Add_SimpleText("Fqs = " & CStr(Math.Round(Fqs, 3)))
            If MyScratch IsNot Nothing Then MyScratch.Add_SimpleText("Fqd = " & CStr(Math.Round(Fqd, 3)))
            If MyScratch IsNot Nothing Then MyScratch.Add_SimpleText("Fqi = " & CStr(Math.Round(Fqi, 3)))
            If MyScratch IsNot Nothing Then MyScratch.Add_SimpleText("Ng = " & CStr(Math.Round(Ng, 3)))
            If MyScratch IsNot Nothing Then MyScratch.Add_SimpleText("gAVE = " & CStr(Math.Round(gAVE, 3)))
            If MyScratch IsNot Nothing Then MyScratch.Add_SimpleText("B = " & CStr(Math.Round(B, 3)))
            If MyScratch IsNot Nothing Then MyScratch.Add_SimpleText("Fgs = " & CStr(Math.Round(Fgs, 3)))
            If MyScratch IsNot Nothing Then MyScratch.Add_SimpleText("Fgd = " & CStr(Math.Round(Fgd, 3)))
            If MyScratch IsNot Nothing Then MyScratch.Add_SimpleText("Fgi = " & CStr(Math.Round(Fgi, 3)))


            ' Same formula as the first overload, so any change to the equation has to be made in
            ' both places to keep the two results equal.
            qU = Nc * Fcs * Fcd * Fci * C + Nq * q * Fqs * Fqd * Fqi * bq + Ng * 0.5 * gAVE * B * Fgs * Fgd * Fgi * bg

            If MyScratch IsNot Nothing Then MyScratch.Add_SimpleText("    ")
            ' The logged value is rounded to 3 decimals, while the caller receives the unrounded
            ' qU.
            If MyScratch IsNot Nothing Then MyScratch.Add_SimpleText("So, Qu = " & CStr(Math.Round(qU, 3)))

            Return qU

        End Function

#End Region '#Region "Bearing Capacity Equation"

    End Class 'Public Class Footing

End Module 'Partial Public Module MOD_Footings

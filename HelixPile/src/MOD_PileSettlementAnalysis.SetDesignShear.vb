' Computes, for one analysis stage MyN, the side resistance at every stress point of a pile and
' writes a step-by-step explanation of the equations into the MyXL report.
' SetStressPointDesignShear first sets unit and multiplier factors and writes the report text. It
' then finds the effective embedded length and fills tf_cylinder, tf_shaft and tf_shaftForTorque
' point by point from the effective stresses. After that it overrides tf_shaft with bond or
' grout-pressure values where grout or an external casing applies, zeroes the free length and
' optionally caps the results. AdjustDesignShearForNonRedundantPiles scales the finished arrays,
' so it must be called after SetStressPointDesignShear, which assigns them outright.
Partial Module MOD_PileSettlementAnalysis
    
    
    Partial Public Class PileAnalysisCalculator
        ''' <summary>
        ''' Reads STRP.Z, X, SVeff, SHeff, c, fr, D_Shaft, q and SL, and writes STRP.tf_cylinder,
        ''' tf_shaft, tf_shaftForTorque and, for pressured grout, q; tempECHO is only appended to.
        ''' Every per-point array is indexed up to the upper bound of STRP.Z.
        ''' </summary>
        Public Sub SetStressPointDesignShear(ByRef MyN As Integer,
                                             ByRef STRP As StressPoint,
                                             ByRef UseSoilBonds As Boolean,
                                             ByRef DS As DesignSection,
                                             ByRef HA As Helical_Analysis_Settings,
                                             ByRef tempECHO As String,
                                             ByRef HS As Helical_Anchor,
                                             ByRef MyXL As MyXML_Result,
                                             ByRef HP As Helical_Pile)

            Dim k As Integer
            Dim na As Integer
            ' Fc2 converts a bond value q or a grout pressure into the stress unit of tf_shaft in
            ' the overrides further down: it is 0.144 for UnitSystem 1, otherwise ConvC, and ConvC
            ' times 10000 for UnitSystem 5.
            Dim Fc2 As Double = 1.0
            Dim FICo1 As Double = 1.0
            If DS.ProjectInfo.UnitSystem = 1 Then
                FICo1 = 1 / DS.ProjectInfo.ConvC
                Fc2 = 0.144
            Else
                FICo1 = 1 / DS.ProjectInfo.ConvC
                Fc2 = DS.ProjectInfo.ConvC
                If DS.ProjectInfo.UnitSystem = 5 Then
                    Fc2 = Fc2 * 10000
                End If
            End If
            Dim DZpile As Double
            Dim MULT_FrFactor As Double = HA.Return_Friction_Factor
            ' The friction factor is capped at 1, so it can only lower the frictional part; an
            ' input of 1.2 becomes 1.0.
            MULT_FrFactor = Math.Min(MULT_FrFactor, 1.0F)
            ' The echo string changes only when the factor differs from 1; for example, 0.85
            ' appends " x FRmult(0.85)".
            If MULT_FrFactor <> 1 Then tempECHO = tempECHO & " x FRmult(" & Math.Round(MULT_FrFactor, 3) & ")"
            ' TFsideAV gets na+1 entries, one per stress point, matching the loops that run from 0
            ' to na.
            na = STRP.Z.GetUpperBound(0)
            Dim fINT As Double
            Dim TFsideAV(na) As Double
            Dim Pile_Angle As Double = HP.Angle * Math.PI / 180
            Dim Mult_Grout As Double
            Dim MULT_Shaft_D As Double = 1.0
            Dim MULT_Shaft_C As Double = 1.0
            Dim MULT_Shaft_F As Double = 1.0
            Dim Mult_Shaft As Boolean, GroutIsExternal As Boolean
            Dim Lembeded_EFF As Double

            MyXL.Add_SimpleText("Basic description of shaft and cylinder body strength calculations, stage: " & MyN)

            ' GroutIsExternal becomes True only when the grout diameter exceeds Dp; it drives only
            ' the report lines, while the resistance loop re-tests the diameters itself.
            If HP.ShaftIsGrouted Then
                MyXL.Add_SimpleEqual("Pile is grouted, grout diameter specified as D", "grout", Math.Round(HP.ShaftGroutDiameter, Project3D.GeneralInfo.RoundDX), Project3D.GeneralInfo.UnitD)
                If HP.ShaftGroutDiameter > HS.Dp Then
                    MyXL.Add_SimpleEqual("Pile is grouted externally since grout diameter is greater than pile size D", "pile", Math.Round(HS.Dp, Project3D.GeneralInfo.RoundDX), Project3D.GeneralInfo.UnitD)
                    If HP.ShaftGroutLimitLength Then
                        MyXL.Add_SimpleEqual("Grout column extends from tip of pile to L", "limit.grout", Math.Round(HP.ShaftGrout_Offset, 3), Project3D.GeneralInfo.UnitL & ", from bottom.")
                    End If
                    GroutIsExternal = True
                End If
            End If

            ' MULT_Shaft_F receives the cohesion multiplier and MULT_Shaft_C the friction
            ' multiplier; the resistance loop applies C to the tangent term and F to the c term,
            ' matching the report labels.
            If HA.Use_AdditionalMultipliersOnShaft Then
                MULT_Shaft_F = HA.MULT_Shaft_Cohesion
                MULT_Shaft_C = HA.MULT_Shaft_Friction
                MyXL.Add_SimpleText("Additional multipliers are assumed on cohesive and frictional resistance:")
                MyXL.Add_SimpleEqual("M", "mult.C", Math.Round(MULT_Shaft_F, 3), " multiplier of cohesion or undrained shear strength")
                MyXL.Add_SimpleEqual("M", "mult." & Mod_Math.GREEK_PHI, Math.Round(MULT_Shaft_C, 3), " multiplier of frictional resistance")

                Mult_Shaft = True
            End If
            If HA.UseShaftDisturbanceFactor Then
                ' Negative disturbance factors are clamped to zero; this factor multiplies only
                ' the cohesive term of tf_shaft, never the frictional term or tf_cylinder.
                MULT_Shaft_D = Math.Max(HA.ShaftDistrurbanceFactor, 0.0)
                MyXL.Add_SimpleText("Additional disturbance factor is assumed on shaft resistance:")
                MyXL.Add_SimpleEqual(Mod_Math.GREEK_ALPHA, "D.Shaft", Math.Round(MULT_Shaft_D, 3), " additional factor on shaft resistance.")

            End If
            If GroutIsExternal Then MyXL.Add_SimpleEqual(Mod_Math.GREEK_DELTA, "grout", Math.Round(HA.DFRC, 2), "% interface friction between soil and concrete.")
            MyXL.Add_SimpleEqual(Mod_Math.GREEK_DELTA, "steel", Math.Round(HA.DFRP, 2), "% interface friction between soil and steel.")
            If HA.UseSoilBonds And GroutIsExternal Then
                MyXL.Add_SimpleText("Analysis is utilizing bond values (in soil types) for resistance between concrete and soil.")
            End If

            ' Report text only: the lateral stress SHeff arrives already in STRP, and a method
            ' number not listed here writes no equation.
            Select Case HA.Shaft_Friction_Method
                Case 0
                    MyXL.Add_SimpleText("Lateral earth stresses determined with Ko approach:")
                    MyXL.Add_TwoParameterSubtract("k", "h", "1", "", "sin(" & Mod_Math.GREEK_PHI & ")", "", " at-rest earth pressure", "")
                Case 1
                    MyXL.Add_SimpleText("Lateral earth stresses determined with Mitch-Clemence approach:")
                    MyXL.Add_TwoParameterLastParenthesesPower("k", "h", "0.09", "", "e", "", "0.08 " & Mod_Math.GREEK_PHI, " normal stress", " ")
                Case 9
                    MyXL.Add_TwoParameterLastParenthesesPower("k", "h", "(0.0012/tan(" & Mod_Math.GREEK_PHI & "))", "", "e", "", "0.1536 " & Mod_Math.GREEK_PHI, " normal stress", " ")
            End Select
            MyXL.Add_SimpleText("Adhesion values determine from cohesion or undrained shear strength with the following method:")

            ' Report text only; the adhesion factor actually used comes from Tieback.TB_AdhesionTB
            ' with the same HA.MyTB settings.
            Select Case HA.MyTB.Adhesion_Mode
                Case 0
                    MyXL.Add_SimpleText("By using a tri-linear approach similar to API, where:")
                    MyXL.Add_SimpleEqual(Mod_Math.GREEK_ALPHA, "c.factor.1", Math.Round(HA.MyTB.aC1, 3), " when c is smaller than c= " & Math.Round(HA.MyTB.Clim1, Project3D.GeneralInfo.RoundF) & GeneralInfo.UnitS)
                    MyXL.Add_SimpleEqual(Mod_Math.GREEK_ALPHA, "c.factor.2", Math.Round(HA.MyTB.aC2, 3), " when c is greater than c= " & Math.Round(HA.MyTB.Clim2, Project3D.GeneralInfo.RoundF) & GeneralInfo.UnitS)
                    MyXL.Add_SimpleText("A linear interpolation is assumed for intermediate values")
                Case 1
                    MyXL.Add_SimpleEqual(Mod_Math.GREEK_ALPHA, "c.single", Math.Round(HA.MyTB.Cmult, 3), " single factor for all soil types that have a cohesive component.")
                Case 2
                    ' The displayed hyperbolic constant is 1.12 by default and 56.2 for UnitSystem
                    ' 2; higher systems scale 56.2 by the ratio of UnitConvert stress entries,
                    ' rounded to RoundF+1 digits.
                    Dim Max_Limits As Double = 1.12
                    If GeneralInfo.UnitSystem = 2 Then Max_Limits = 56.2
                    If GeneralInfo.UnitSystem > 2 Then Max_Limits = Math.Round(56.2 * UnitConvert(1).S / UnitConvert(GeneralInfo.UnitSystem - 1).S, Project3D.GeneralInfo.RoundF + 1)
                    MyXL.Add_SimpleText("Alternative FHWA GEC 4 approach assumed, with hyperbolic method where:")
                    MyXL.Add_TwoParameterFraction(Mod_Math.GREEK_ALPHA, "c.Hyperbolic", Max_Limits & GeneralInfo.UnitS, "", "c or S", "u", " adhesion factor, per FHWA GEC 4", " ")
                    MyXL.Add_SimpleText("But maximum factor is limited to 3.5")
                Case 8
                    MyXL.Add_SimpleText("Bowles foundation manual (1997)")
                Case 10
                    MyXL.Add_SimpleText("Oneil-Reise drilled piles (1987)")
                Case 6
                    MyXL.Add_SimpleText("Randolph-Murphy driven piles (1987)")
                Case 7
                    MyXL.Add_SimpleText("Semple-Rigden driven offshore piles (1984)")
                Case 9
                    MyXL.Add_FractionTwoByOne("Sladen " & Mod_Math.GREEK_ALPHA, " ",
                                                "c", "1", "", "S", "u", "-0.45",
                                                Mod_Math.GREEK_Sigma, "v.eff", "-0.45", " based on pile type", " ")
                    MyXL.Add_SimpleText("c1= 0.2 helicals (estimate), 0.4 drilled, 0.45 drilled-in-disp, 0.5 driven")
                Case 11
                    MyXL.Add_SimpleText("USACE trilinear approach 1.0 to Su=0.5 ksf, and 0.5 beyond Su= 1.5ksf")
            End Select

            MyXL.Add_SimpleEqual(Mod_Math.GREEK_BETA, "", Math.Round(Pile_Angle * 180 / Math.PI, 2), "degrees, pile angle")

            MyXL.Add_TwoParameterMultiply(Mod_Math.GREEK_Sigma, "he", "K", "h", Mod_Math.GREEK_Sigma, "ve", " lateral confining soil stress", " ")
            MyXL.Add_SimpleEqual(Mod_Math.GREEK_Sigma, "ve", "Vertical effective soil stress", ": calculated along pile.")
            ' This is the same averaged normal stress that the resistance loop computes into
            ' TFsideAV.
            MyXL.Add_ThreeParameterAdd(Mod_Math.GREEK_Sigma, "normal", "0.5 cos(" & Mod_Math.GREEK_BETA & ") " & Mod_Math.GREEK_Sigma, "ve", "", "+", "0.5 sin(" & Mod_Math.GREEK_BETA & ") " & Mod_Math.GREEK_Sigma, "he", "", "+",
                                       "0.5 " & Mod_Math.GREEK_Sigma, "he", "", " average normal stress.", " ")

            MyXL.Add_SimpleText("For shaft-to-soil resistance the following general equations are used:")
            If Mult_Shaft Then
                MyXL.Add_ThreeParameterMultiply(Mod_Math.GREEK_TAU, "side." & Mod_Math.GREEK_PHI, "M", "mult." & Mod_Math.GREEK_PHI, Mod_Math.GREEK_Sigma, "normal", "tan(" & Mod_Math.GREEK_DELTA & " x " & Mod_Math.GREEK_PHI & ")", "", " frictional resistance", " ")
                MyXL.Add_ThreeParameterMultiply(Mod_Math.GREEK_TAU, "side.c or Su", "M", "mult.C", Mod_Math.GREEK_ALPHA, "all effects", " (c or Su)", "", " cohesional resistance", " ")
            Else
                MyXL.Add_TwoParameterMultiply(Mod_Math.GREEK_TAU, "side." & Mod_Math.GREEK_PHI, Mod_Math.GREEK_Sigma, "normal", "tan(" & Mod_Math.GREEK_DELTA & " x " & Mod_Math.GREEK_PHI & ")", "", " frictional resistance", " ")
                MyXL.Add_TwoParameterMultiply(Mod_Math.GREEK_TAU, "side.c or Su", Mod_Math.GREEK_ALPHA, "all effects", " (c or Su)", "", " cohesional resistance", " ")
            End If
            MyXL.Add_TwoParameterAdd(Mod_Math.GREEK_TAU, "total", Mod_Math.GREEK_TAU, "side." & Mod_Math.GREEK_PHI, Mod_Math.GREEK_TAU, "side.c or Su", " total side resistance equation", " ")

            MyXL.Add_SimpleText("Cylinder body strength determine from following approach:")
            MyXL.Add_TwoParameterMultiply(Mod_Math.GREEK_TAU, "CYL." & Mod_Math.GREEK_PHI, Mod_Math.GREEK_Sigma, "normal", "tan(" & Mod_Math.GREEK_PHI & ")", "", " frictional resistance", " ")
            MyXL.Add_TwoParameterMultiply(Mod_Math.GREEK_TAU, "CYL.c or Su", Mod_Math.GREEK_ALPHA, "all effects", " (c or Su)", "", " cohesional resistance", " ")
            MyXL.Add_TwoParameterAdd(Mod_Math.GREEK_TAU, "total", Mod_Math.GREEK_TAU, "CYL." & Mod_Math.GREEK_PHI, Mod_Math.GREEK_TAU, "CYL.c or Su", " total side resistance equation along cylinder body", " ")

            Dim zavLVL As Double

            ' The first stress point at or below the ground surface at its own X sets Lembeded_EFF
            ' as its distance from the start; if no point qualifies, the value stays 0 and DR
            ' becomes 0.
            For k = 0 To na
                zavLVL = Y_SurfaceGeneral(MyN, STRP.X(k), DS)
                If STRP.Z(k) <= zavLVL Then
                    Lembeded_EFF = StressPointDistanceFromStart(k, STRP)
                    Exit For
                End If
            Next

            For k = 0 To na
                ' Absolute stresses are averaged. With SVeff 100, SHeff 50 and angle 0, this gives
                ' (100+0)/2+25 = 75; at 90 degrees it gives (0+50)/2+25 = 50.
                TFsideAV(k) = (Math.Abs(STRP.SVeff(k) * Math.Cos(Pile_Angle)) + Math.Abs(STRP.SHeff(k) * Math.Sin(Pile_Angle))) / 2 +
                        Math.Abs(STRP.SHeff(k)) / 2
                fINT = 1.0
                ' DR, the embedded length over the shaft diameter at this point, is passed to the
                ' adhesion routine together with the install method.
                Dim DR As Double = Lembeded_EFF / STRP.D_Shaft(k)
                ' fINT stays 1 for points without cohesion, where the c term is zero anyway.
                If STRP.c(k) > 0 Then fINT = Tieback.TB_AdhesionTB(HA.MyTB, STRP.c(k), STRP.SVeff(k), DR, HP.PileInstallMethod)
                ' The cylinder body uses the full friction angle and none of the interface
                ' fractions, friction factor or shaft multipliers.
                STRP.tf_cylinder(k) = TFsideAV(k) * Math.Tan(STRP.fr(k) * Math.PI / 180) + STRP.c(k) * fINT

                ' Mult_Grout is the fraction of the friction angle mobilised at the interface:
                ' DFRP% for steel and DFRC% for concrete. Later checks override the first choice
                ' in order: grout limit, external pipe, external RC.
                If Not HP.ShaftIsGrouted Then
                    Mult_Grout = HA.DFRP / 100
                Else
                    If HP.ShaftGroutDiameter > HS.Dp Then
                        Mult_Grout = HA.DFRC / 100
                    Else
                        Mult_Grout = HA.DFRP / 100
                    End If
                    If HP.ShaftGroutLimitLength Then
                        DZpile = StressPointDistanceFromPileStart(HP, STRP, k)
                        ' Points farther from the pile start than Lfix+Lfree-ShaftGrout_Offset
                        ' revert to the steel fraction; Lfix 10, Lfree 2 and offset 4 give a limit
                        ' of 8, so a point at 9 uses DFRP.
                        If DZpile > HP.Lfix + HP.Lfree - HP.ShaftGrout_Offset Then
                            Mult_Grout = HA.DFRP / 100
                        End If
                    End If
                    If HS.HasExternalPipe Then
                        DZpile = StressPointDistanceFromPileStart(HP, STRP, k)
                        ' Points beyond Lexternal keep the fraction chosen above. Nearer points
                        ' below the grout limit pick steel or concrete by comparing the grout
                        ' diameter with the external pipe diameter; this limit uses
                        ' ShaftGrout_Offset even when the length limit is off.
                        If DZpile > HP.Lexternal Then

                        ElseIf DZpile < HP.Lfix + HP.Lfree - HP.ShaftGrout_Offset Then
                            If HP.ShaftGroutDiameter < HS.ExternalPipe.Dp Then
                                Mult_Grout = HA.DFRP / 100
                            Else
                                Mult_Grout = HA.DFRC / 100
                            End If
                        End If
                    End If
                    If HS.HasExternalRC Then
                        DZpile = StressPointDistanceFromPileStart(HP, STRP, k)
                        ' With an external RC, points nearer than Lexternal use concrete; a point
                        ' exactly at Lexternal keeps its earlier fraction.
                        If DZpile > HP.Lexternal Then

                        ElseIf DZpile < HP.Lexternal Then
                            Mult_Grout = HA.DFRC / 100
                        End If
                    End If
                End If
                ' Worked example: multiplier 1, friction factor 0.9, TFsideAV 75, fr 30 and
                ' Mult_Grout 0.7 give 0.9*75*tan(21°) ≈ 25.9, plus c*fINT times the disturbance
                ' and cohesion multipliers.
                STRP.tf_shaft(k) = MULT_Shaft_C * MULT_FrFactor * TFsideAV(k) * Math.Tan(STRP.fr(k) * Math.PI / 180 * Mult_Grout) + STRP.c(k) * fINT * MULT_Shaft_D * MULT_Shaft_F
                ' The torque copy is taken before the bond, pressure and cap overrides, so only
                ' the free-length zeroing later changes it.
                STRP.tf_shaftForTorque(k) = STRP.tf_shaft(k)


            Next



            ' Overrides apply only to a grouted shaft whose grout diameter is at least Dp. Bond
            ' values q*Fc2 replace the computed tf_shaft, and a pressured grout then replaces both
            ' q and tf_shaft, so pressure wins when both are on.
            If HP.ShaftIsGrouted Then
                If Not HS.HasExternalPipe Then
                    If Not HP.ShaftGroutLimitLength Then
                        If Not HS.Dp > HP.ShaftGroutDiameter Then
                            If UseSoilBonds Then
                                For k = 0 To na
                                    STRP.tf_shaft(k) = STRP.q(k) * Fc2
                                Next
                            End If
                            If HA.MyTB.IsPressured Then
                                For k = 0 To na : STRP.q(k) = HA.MyTB.Pressure
                                    STRP.tf_shaft(k) = HA.MyTB.Pressure * Fc2 : Next
                            End If
                        End If
                    Else
                        ' With a limited grout column, only points whose distance is at most
                        ' Lfix+Lfree-ShaftGrout_Offset are overridden; farther points keep the
                        ' friction-based value.
                        If Not HS.Dp > HP.ShaftGroutDiameter Then
                            If UseSoilBonds Then
                                For k = 0 To na
                                    DZpile = StressPointDistanceFromPileStart(HP, STRP, k)
                                    If Not DZpile > HP.Lfix + HP.Lfree - HP.ShaftGrout_Offset Then STRP.tf_shaft(k) = STRP.q(k) * Fc2
                                Next
                            End If
                            If HA.MyTB.IsPressured Then
                                For k = 0 To na
                                    DZpile = StressPointDistanceFromPileStart(HP, STRP, k)
                                    If Not DZpile > HP.Lfix + HP.Lfree - HP.ShaftGrout_Offset Then
                                        STRP.q(k) = HA.MyTB.Pressure
                                        STRP.tf_shaft(k) = HA.MyTB.Pressure * Fc2
                                    End If
                                Next
                            End If
                        End If
                    End If
                Else
                    ' With an external pipe, the override limit is the full length Lfix+Lfree,
                    ' shortened by the offset when the length limit is on. Points inside it take
                    ' the bond or pressure value beyond Lexternal, or inside Lexternal only when
                    ' the grout is wider than the external pipe.
                    If Not HS.Dp > HP.ShaftGroutDiameter Then
                        Dim LLmtGrout As Double = HP.Lfix + HP.Lfree
                        If HP.ShaftGroutLimitLength Then LLmtGrout -= HP.ShaftGrout_Offset

                        If UseSoilBonds Then
                            For k = 0 To na
                                DZpile = StressPointDistanceFromPileStart(HP, STRP, k)
                                If Not DZpile > LLmtGrout Then
                                    If DZpile > HP.Lexternal Then
                                        STRP.tf_shaft(k) = STRP.q(k) * Fc2
                                    ElseIf HP.ShaftGroutDiameter > HS.ExternalPipe.Dp Then
                                        STRP.tf_shaft(k) = STRP.q(k) * Fc2
                                    End If

                                End If
                            Next
                        End If
                        If HA.MyTB.IsPressured Then
                            For k = 0 To na
                                DZpile = StressPointDistanceFromPileStart(HP, STRP, k)
                                If Not DZpile > LLmtGrout Then
                                    If DZpile > HP.Lexternal Then
                                        STRP.q(k) = HA.MyTB.Pressure
                                        STRP.tf_shaft(k) = HA.MyTB.Pressure * Fc2
                                    ElseIf HP.ShaftGroutDiameter > HS.ExternalPipe.Dp Then
                                        STRP.q(k) = HA.MyTB.Pressure
                                        STRP.tf_shaft(k) = HA.MyTB.Pressure * Fc2
                                    End If

                                End If
                            Next

                        End If
                    End If
                End If
            End If


            ' This uses the UseSoilBonds argument, not HA.UseSoilBonds. Exit For stops at the
            ' first point at or beyond Lexternal, so it relies on points being ordered by
            ' increasing distance from the pile start.
            If HS.HasExternalRC And UseSoilBonds Then
                For k = 0 To na
                    DZpile = StressPointDistanceFromPileStart(HP, STRP, k)
                    If DZpile < HP.Lexternal Then
                        STRP.tf_shaft(k) = STRP.q(k) * Fc2
                    Else
                        Exit For
                    End If
                Next
            End If

            ' Zeroing runs after every override, so points within the free length Lfree carry no
            ' shaft, torque or cylinder resistance and no bond value, whatever was set above.
            For k = 0 To na
                DZpile = StressPointDistanceFromPileStart(HP, STRP, k)
                If DZpile < HP.Lfree Then
                    STRP.q(k) = 0.0
                    STRP.tf_shaft(k) = 0.0
                    STRP.tf_shaftForTorque(k) = 0.0
                    STRP.tf_cylinder(k) = 0.0
                    STRP.q(k) = 0.0
                End If
            Next
            ' Only mode 1 caps resistance: each point except saturated rock is limited to the FHWA
            ' 1999 sand maximum for both shaft and cylinder, while tf_shaftForTorque stays
            ' uncapped.
            Select Case HA.LimitShaftResistanceMode
                Case 1 : Dim fmax As Double = FHWA_DRILLED_PILE_METHODS.FHWA_1999_qsMaxSands(GeneralInfo)
                    For k = 0 To STRP.tf_shaft.GetUpperBound(0)
                        If STRP.SL(k).SoilType <> SoilType.Saturated_Rock Then STRP.tf_shaft(k) = Math.Min(STRP.tf_shaft(k), fmax) : STRP.tf_cylinder(k) = Math.Min(STRP.tf_cylinder(k), fmax)
                    Next
            End Select


        End Sub
        ''' <summary>
        ''' Applies only when the pile is non-redundant and the first entry S(0) of the soil code
        ''' enables the extra factor. Calling it twice applies the factor twice, and
        ''' tf_shaftForTorque and q are left unscaled.
        ''' </summary>
        Public Sub AdjustDesignShearForNonRedundantPiles(ByRef MyN As Integer,
                                             ByRef STRP As StressPoint, ByRef HP As Helical_Pile,
                                         ByRef tempUserCode As General_SoilCode,
                                         ByRef MyXL As MyXML_Result)

            If HP.IsNotRedundant AndAlso tempUserCode.S(0).HasAdditionalPHIforNonRedundantPiles Then
                Dim MULTnonRedun As Double = tempUserCode.S(0).PHI_NON_REDUNDANT_PILES
                MyXL.Add_SimpleEqual(Mod_Math.GREEK_PHI, "non-redundant", Math.Round(MULTnonRedun, 3), " applied on top of other factors for nonredundant pile.")
                ' Each point is scaled by the same factor; 0.8 turns a tf_shaft of 25 into 20.
                For k = 0 To STRP.tf_shaft.GetUpperBound(0)
                    STRP.tf_shaft(k) *= MULTnonRedun
                    STRP.tf_cylinder(k) *= MULTnonRedun
                Next
            End If


        End Sub
    End Class
End Module

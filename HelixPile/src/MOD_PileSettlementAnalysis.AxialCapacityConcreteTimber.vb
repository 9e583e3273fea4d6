' Computes the design axial structural capacity of a pile section and writes each step of the
' working into the MyXML report. The capacity is a sum of material contributions. Each
' contribution is a design stress from C.ReturnDesignFy_Material multiplied by an area and by
' MyI.ConvFY. Timber sections use their own branch. Other sections add concrete, then steel
' sections, then longitudinal rebar. They then compare against a variant that ignores external
' steel, and finally adjust for prestress. A negative LoadType is treated as tension throughout.
' The second function handles a single steel section on its own.
Partial Module MOD_PileSettlementAnalysis

    Partial Public Class PileAnalysisCalculator


        ''' <summary>
        ''' Calculate axial structural capacity of the pile per PileStrFactor settings
        ''' </summary>
        Public Function AxialCapacityWithPileSTRcodeConcTimb(ByRef P3 As Project3D_Deep,
                                          ByRef HA As Helical_Analysis_Settings, ByRef SP As Helical_Pile,
                                          ByRef LoadType As Integer, ByRef C As PileResistanceSTR, ByRef MyI As ProjectInformation,
                                                             ByRef CSEC As ConcreteSection,
                                          ByRef MyXML As MyXML_Result, ByRef IsConfinedByRock As Boolean, Optional Atapered As Single = 0) As Double
            MyXML.Add_SimpleText("Calculate axial structural pile capacity per " + C.Decribe)
            Dim Fy, Fy_R, Fy_c, Area, Fy_rebar, Fy_total, Fy_bar As Double
            Dim SteelArea As Double
            Dim UseStreel As Boolean
            Dim I As Integer
            Dim Alpha_t As Double
            Dim ConcArea As Double
            Dim Fy_steel_int, Fy_conc As Double
            Dim UltArea, UltArea_int, UltArea_ext, UltArea_rebar As Double

            'timber
            Dim timberFc As Double
            Dim asKip, CmTimb As Double
            Dim longBarArea As Double


            Fy = 0

            'TIMBER PILES
            If CSEC.Type = ConcreteSection.Concrete_pile_type.GT Then

                ' The gross area is that of a circle of diameter H, so H = 12 gives about 113.1
                ' area units. A positive Atapered replaces it, for example with the area at a
                ' tapered cross-section.
                Area = Math.PI * CSEC.H ^ 2 * 0.25
                If Atapered > 0 Then
                    Area = Atapered
                End If
                timberFc = P3.Timber(CSEC.TimberMatIndex).Fc
                ' A negative LoadType is tension, so the first tabulated tensile strength Ft(0)
                ' replaces Fc as the input stress.
                If LoadType < 0 Then
                    timberFc = P3.Timber(CSEC.TimberMatIndex).Ft(0)
                End If


                Fy_total = C.ReturnDesignFy_Material(LoadType, MyI, timberFc, SP, CSEC.H, PILETYPE_MAT_TIMBER, False, "f", "c.timb.des", MyXML)

                ' A zero from the code routine means no design stress is prescribed. The fallback
                ' is then 0.33 times Fc, so Fc = 1200 gives 396.
                If Fy_total = 0 Then
                    Fy_total = 0.33 * P3.Timber(CSEC.TimberMatIndex).Fc
                    MyXML.Add_SimpleEqual("Code does not prescribe a design stress for timber: use 0.33 fc, f", "c.timb", Math.Round(Fy_total, MyI.RoundF), MyI.UnitF)
                Else
                    MyXML.Add_SimpleEqual("f", "c.timb.des", Math.Round(Fy_total, MyI.RoundF + 1), MyI.UnitFy + " allowable axial timber strength with only Ckf factor")
                End If

                ' The wet-service factor Cm only changes the stress when HA.TimberPilesUseCMI is
                ' set. Otherwise the report shows Cm = 1 and Fy_total is left as it is.
                If HA.TimberPilesUseCMI Then
                    Dim thisTimberPile As New TimberPileSTRdesign
                    asKip = thisTimberPile.AASHTO_Cf
                    CmTimb = thisTimberPile.AASHTO_Cm_WetServiceFactorFco(CSEC.H, Fy_total, asKip, MyI)
                    MyXML.Add_SimpleEqual("C", "m", Math.Round(CmTimb, 3), " per table AASHTO 9th 8.4.4.3.1")

                    Fy_total *= CmTimb
                    MyXML.Add_TwoParameterMultiply("f", "c.timb.des", "C", "m", "f", "c.timb.des", Math.Round(Fy_total, MyI.RoundF + 1), MyI.UnitFy)

                Else
                    MyXML.Add_SimpleEqual("C", "m", "1", " for timber piles")
                End If


                MyXML.Add_SimpleEqual("Timber pile section area A", "timb", Math.Round(Area, MyI.RoundA), MyI.UnitA)
                ' Fy is still zero here, so the timber result is simply stress times area times
                ' the unit conversion factor.
                Fy += Fy_total * Area * MyI.ConvFy
                MyXML.Add_TwoParameterMultiply("Timber design capacity R", "STR.TIMB", "A", "timb", "f", "c.timb.des", Math.Round(Fy, MyI.RoundF), MyI.UnitF)


                'others
            Else

                ' The bar area is read first because the net concrete area is computed from it,
                ' presumably the gross section less the bar area.
                longBarArea = CSEC.ReturnTotalLongBarArea
                ConcArea = CSEC.ReturnNetConcreteArea(longBarArea, P3)

                'Calculate maximum concrete strength
                If LoadType >= 0 And ConcArea > 0 Then

                    'do caclulations for concrete
                    Dim concreteD_forCharstics As Double = CSEC.H
                    ' Concrete only contributes when LoadType is zero or positive (not tension)
                    ' and some net area remains. The diameter used to pick concrete
                    ' characteristics is the larger of H and the casing-plus-section diameter when
                    ' an external casing exists.
                    If CSEC.HasExternalCasing Then concreteD_forCharstics = Math.Max(concreteD_forCharstics, CSEC.ExternalCasingAndSectionDiameter())
                    ' The concrete material category depends on whether the pile is confined by
                    ' rock and on the section and pile data. It is passed on as the material type
                    ' for the design stress lookup.
                    Dim C_type = ReturnPileConcreteType(IsConfinedByRock, CSEC, SP)

                    Fy_c = C.ReturnDesignFy_Material(LoadType, MyI, CSEC.Fc, SP, concreteD_forCharstics, C_type, CSEC.HasExternalCasing, "f", "c", MyXML)


                    MyXML.Add_SimpleEqual("Net concrete area A", "conc", Math.Round(ConcArea, MyI.RoundA), MyI.UnitA)
                    MyXML.Add_SimpleEqual("Design concrete stress f", "c.des", Math.Round(Fy_c, MyI.RoundF), MyI.UnitFy)
                    ' Concrete capacity starts the running total that the steel and rebar
                    ' contributions are added to.
                    Fy += Fy_c * ConcArea * MyI.ConvFY
                    MyXML.Add_TwoParameterMultiply("Concrete design capacity R", "STR.CONC", "A", "conc", "f", "c.des", Math.Round(Fy, MyI.RoundF), MyI.UnitF)


                End If

                'Steel section capacity calculation
                If CSEC.HasSteelBeams Then
                    ' Each steel section is classed as external or internal. External sections are
                    ' looked up as material type 2 with no casing flag. Internal sections are
                    ' looked up as type 1 and receive HasExternalCasing as the flag, which can
                    ' change their design stress. External areas accumulate in UltArea_ext, and
                    ' internal capacities accumulate in UltArea_int. Both feed the casing-ignored
                    ' check further down.
                    If CSEC.SteelBMS.Count > 0 Then

                        'used to determine if cap resists only max loads OR also concrete etc... look at function below....
                        UseStreel = CSEC.HasExternalCasing

                        For i = 0 To CSEC.SteelBMS.Count - 1
                            If CSEC.SteelBMS(i).IsInternal = False Then
                                MyXML.Add_SimpleText("Structural strength for external steel section: " + CSEC.SteelBMS(i).BM.DES)
                                Fy_bar = CSEC.SteelBMS(i).BM.D

                                Fy_R = C.ReturnDesignFy_Material(LoadType, MyI, CSEC.SteelBMS(i).BM.Fy, SP, Fy_bar, 2, False, "f", "y.ext", MyXML)


                                SteelArea = CSEC.SteelBMS(i).BM.A
                                ' Summing the raw external steel area, not its capacity, is enough
                                ' here: the later check only needs to know whether any external
                                ' steel exists.
                                UltArea_ext += SteelArea
                                MyXML.Add_SimpleEqual("Steel area A", "st." + CStr(i), Math.Round(SteelArea, MyI.RoundA), MyI.UnitA)
                                MyXML.Add_SimpleEqual("Design steel stress f", "y.des." + CStr(i), Math.Round(Fy_R, MyI.RoundF), MyI.UnitFy)
                                Fy_steel_int = Fy_R * SteelArea * MyI.ConvFY

                                MyXML.Add_TwoParameterMultiply("Steel section capacity R", "STR.STL." + CStr(i), "A", "st." + CStr(i), "f", "y.des." + CStr(i), Math.Round(Fy_steel_int, MyI.RoundF), MyI.UnitF)
                                Fy += Fy_R * SteelArea * MyI.ConvFY

                            Else

                                MyXML.Add_SimpleText("Structural strength for internal steel section: " + CSEC.SteelBMS(i).BM.DES)
                                Fy_bar = CSEC.SteelBMS(i).BM.D
                                Fy_R = C.ReturnDesignFy_Material(LoadType, MyI, CSEC.SteelBMS(i).BM.Fy, SP, Fy_bar, 1, UseStreel, "f", "y.int", MyXML)
                                SteelArea = CSEC.SteelBMS(i).BM.A
                                MyXML.Add_SimpleEqual("Steel area A", "st." + CStr(i), Math.Round(SteelArea, MyI.RoundA), MyI.UnitA)
                                MyXML.Add_SimpleEqual("Design steel stress f", "y.des." + CStr(i), Math.Round(Fy_R, MyI.RoundF), MyI.UnitFy)
                                Fy_steel_int = Fy_R * SteelArea * MyI.ConvFY
                                MyXML.Add_TwoParameterMultiply("Steel section capacity R", "STR.STL." + CStr(i), "A", "st." + CStr(i), "f", "y.des." + CStr(i), Math.Round(Fy_steel_int, MyI.RoundF), MyI.UnitF)
                                Fy += Fy_R * SteelArea * MyI.ConvFY
                                ' Internal steel capacity is kept apart so it can be reused in the
                                ' total that leaves out external steel.
                                UltArea_int += Fy_steel_int

                            End If

                            UltArea += Fy_steel_int

                        Next

                    End If


                End If


                'REBAR
                If longBarArea > 0 Then

                    ' Rebar uses material type 3 with the section depth H and no casing flag. The
                    ' same stress is applied to the whole longitudinal bar area.
                    Fy_rebar = C.ReturnDesignFy_Material(LoadType, MyI, CSEC.Fy, SP, (CSEC.H), 3, False, "f", "ry", MyXML)
                    MyXML.Add_SimpleEqual("Reinforcement area A", "rb", Math.Round(longBarArea, MyI.RoundA), MyI.UnitA)
                    MyXML.Add_SimpleEqual("Design rebar stress f", "ry.des", Math.Round(Fy_rebar, MyI.RoundF), MyI.UnitFy)

                    Fy_steel_int = Fy_rebar * longBarArea * MyI.ConvFY
                    MyXML.Add_TwoParameterMultiply("Reinforcement capacity R", "STR.REB", "A", "rb", "f", "ry.des", Math.Round(Fy_steel_int, MyI.RoundF), MyI.UnitF)
                    ' The rebar capacity is stored so the casing-ignored total can add it without
                    ' recomputing.
                    UltArea_rebar = Fy_steel_int

                    Fy += Fy_rebar * longBarArea * MyI.ConvFY

                End If


                ' At this point Fy is the sum of concrete, all steel sections and rebar, all in
                ' force units.
                MyXML.Add_ThreeParameterAdd("Total axial structural capacity R", "STR.CAP", "R", "STR.CONCRETE", "", "+", "R", "STR.STEEL", "", "+", "R", "STR.REBAR", "", Math.Round(Fy, MyI.RoundF), MyI.UnitF + ", design capacity per code")

                'CHECK INGORE INT STARRUP SITUATION
                If UltArea_ext > 0 And ConcArea > 0 And LoadType > 0 Then

                    'do caclulations for concrete
                    Dim concreteD_forCharstics As Double = CSEC.H
                    ' This alternative only applies for LoadType strictly positive, with external
                    ' steel and net concrete present. Concrete is re-rated as material type 9 with
                    ' the casing flag set. The external steel is then dropped, and the result is
                    ' concrete plus rebar plus internal steel. The larger of the two totals is
                    ' kept. For example, 500 with casing against 420 + 60 + 30 = 510 gives 510.
                    If CSEC.HasExternalCasing Then concreteD_forCharstics = Math.Max(concreteD_forCharstics, CSEC.ExternalCasingAndSectionDiameter())
                    Fy_c = C.ReturnDesignFy_Material(LoadType, MyI, CSEC.Fc, SP, concreteD_forCharstics, 9, True, "f", "c", MyXML)
                    MyXML.Add_SimpleEqual("Design concrete stress f", "c.des", Math.Round(Fy_c, MyI.RoundF), MyI.UnitFy & " increased if casing is ignored")

                    Fy_conc = Fy_c * ConcArea * MyI.ConvFY
                    MyXML.Add_TwoParameterMultiply("Concrete design capacity R", "STR.CONC.INC", "A", "conc", "f", "c.des", Math.Round(Fy_conc, MyI.RoundF), MyI.UnitF)

                    ' UltArea_ext holds area, not capacity, so it is deliberately absent from this
                    ' sum. Only the internal steel and rebar capacities are added.
                    Fy_conc = Fy_conc + UltArea_rebar + UltArea_int
                    MyXML.Add_ThreeParameterAdd("Ingoring casing R", "STR.CAP.INC", "R", "STR.CONCRETE.INC", "", "+", "R", "STR.STEEL>INT", "", "+", "R", "STR.REBAR", "", Math.Round(Fy_conc, MyI.RoundF), MyI.UnitF & ", design capacity per code")

                    Fy = Math.Max(Fy, Fy_conc)
                    MyXML.Add_TwoParameterMaxComma("Structural capacity set as R", "STR.CAPf", "R", "STR.CAP", "R", "STR.CAP.INC", Math.Round(Fy, MyI.RoundF), MyI.UnitFy)

                End If

                'part prestressed pile?
                If CSEC.PrestressType > 0 Then
                    ' Prestress adjustments run after the capacity comparison, so they act on
                    ' whichever total was kept.
                    MyXML.Add_SimpleText("Section is prestressed:")
                    ' PRESTRESS FORCE
                    Dim PrestressDim As Double = CSEC.H
                    Dim Frp As Double = CSEC.returnTotalprestressForce
                    MyXML.Add_SimpleEqual("P", "pr", Math.Round(Frp, MyI.RoundF), " total initial prestress force")
                    ' In compression the total initial prestress force is subtracted, so 800 less
                    ' 150 leaves 650.
                    If LoadType >= 0 Then
                        Fy -= Frp
                        MyXML.Add_TwoParameterSubtract("Structural capacity set as R", "STR.CAPf", "R", "STR.CAP", "P", "pr", Math.Round(Fy, MyI.RoundF), MyI.UnitFy)

                    Else
                        ' In tension a factor Alpha_t scales the prestress tendon tensile capacity
                        ' before it is added to the total.
                        Alpha_t = C.ReturnDesignAlpha(LoadType, MyI, CSEC.Fy, SP, PrestressDim, 3, False, "f", "y", MyXML)
                        ' For SP.Type = 2 the full tendon tension capacity times Alpha_t is added.
                        ' Otherwise the initial force is first removed from the tendon capacity:
                        ' 300 - 100 = 200, times 0.9 gives 180 added.
                        If SP.Type = 2 Then

                            MyXML.Add_SimpleText("Pile is driven. Prestressing is internal and does not have to be substracted from capacity.")
                            MyXML.Add_SimpleText("For this reason, tensile capacity of reinforcement added to standard capacity")
                            Frp = CSEC.ReturnTotalprestressTensionCap
                            MyXML.Add_TwoParameterMultiply("R", "TN.PRESTRESSED", GREEK_ALPHA, "y", "R", "PR.ULT.TENSION", Math.Round(Frp * Alpha_t, MyI.RoundF), MyI.UnitF & " net available ultimate prestress capacity")
                            Frp = Frp * Alpha_t
                            Fy += Frp

                            MyXML.Add_TwoParameterAdd("Structural capacity set as R", "STR.CAPf", "R", "STR.CAP", "R", "TN.PRESTRESSED", Math.Round(Fy, MyI.RoundF), MyI.UnitFy)

                        Else
                            MyXML.Add_SimpleText("Pile is not driven. Prestressing is external and needs to be substracted from tensile capacity")
                            Frp = CSEC.ReturnTotalprestressTensionCap() - Frp  ' beacuause tensile capacity has the prestress inlcuded in capacity and already reduced by Frp
                            MyXML.Add_TwoParameterSubtract("R", "TU.PRESTRESSED.NET", "R", "T.PR.ULT", "P", "PR", Math.Round(Frp, MyI.RoundF), MyI.UnitF & " net available ultimate prestress capacity")
                            Frp = Frp * Alpha_t
                            MyXML.Add_TwoParameterMultiply("R", "T.PRESTRESSED.NET", Math.Round(Alpha_t, 3), "", "R", "TU.PRESTRESSED.NET", Math.Round(Frp, MyI.RoundF), MyI.UnitF)
                            Fy += Frp
                            MyXML.Add_TwoParameterAdd("Structural capacity set as R", "STR.CAPf", "R", "STR.CAP", "R", "T.PRESTRESSED.NET", Math.Round(Fy, MyI.RoundF), MyI.UnitFy)
                        End If
                    End If
                End If
            End If

            ' The same variable is returned whichever branch ran. It is in force units after
            ' MyI.ConvFY, reduced or increased by any prestress step.
            Return Fy

        End Function


        ''' <summary>
        ''' Rates a single steel section alone. The material type is 1 for an internal section and 2
        ''' otherwise, matching the types used for steel sections in the function above, and the
        ''' casing flag is always False.
        ''' </summary>
        Public Function AxialCapacityWithPileSTRcodeSteel(ByRef SP As Helical_Pile,
                                          ByRef LoadType As Integer, ByRef C As PileResistanceSTR, ByRef MyI As ProjectInformation,
                                          ByRef BM As SteelBeam, ByRef OptBeamIsInt As Boolean,
                                          ByRef MyXML As MyXML_Result) As Double
            Dim Fy As Double
            Dim Fy_bar As Double
            Dim Fy_R As Double
            Dim SteelArea As Double
            Dim type As Integer = 2
            If OptBeamIsInt Then type = 1

            MyXML.Add_SimpleText("Calculate axial structural pile capacity per " + C.Decribe)

            Fy_bar = BM.D

            Fy_R = C.ReturnDesignFy_Material(LoadType, MyI, BM.Fy, SP, Fy_bar, type, False, "f", "y.ext", MyXML)
            SteelArea = BM.A
            ' Fy starts at zero, so the result is just this section's design stress times its area
            ' times the conversion factor.
            Fy += Fy_R * SteelArea * MyI.ConvFY
            MyXML.Add_SimpleEqual("Steel area A", "st", Math.Round(SteelArea, MyI.RoundA), MyI.UnitA)
            MyXML.Add_SimpleEqual("Design steel stress f", "y.des", Math.Round(Fy_R, MyI.RoundF), MyI.UnitFy)
            MyXML.Add_TwoParameterMultiply("Steel section capacity R", "STR.STL", "A", "st", "f", "y.des", Math.Round(Fy, MyI.RoundF), MyI.UnitF)

            Return Fy

        End Function

    End Class

End Module

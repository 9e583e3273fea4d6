' Computes the structural capacity of one soil reinforcement element for one stage and writes
' every step of the calculation into a result report as it goes. The function gets a resistance
' factor and a width from helpers and normalises the reduction factors. It then branches on the
' support type. Steel strips (8) use yield strength times area, reduced for corrosion after zinc
' depletion when corrosion is examined. Geogrids (9) and geotextiles (10) use a strength per width
' divided by the reduction factors. An optional capacity-loss factor then scales the design value,
' and the ultimate value is recovered by dividing out the resistance factor.
Partial Module MOD_Supports

    Partial Public Class Support

        ''' <summary>
        ''' Returns the factored design capacity and passes the unfactored capacity back through
        ''' pultimSTR. MyN picks the entry in stage 0's S collection whose corrosion settings are
        ''' read.
        ''' </summary>
        Function CalculateSTR_OneStage_OneSoilReinf(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef P3 As Project3D_Deep, ByRef o As SoilReinforcementStageParameters, ByRef pultimSTR As Double, ByRef MyXML As MyXML_Result) As Double
            Dim maxL As Double = Return_b_Geo(DS, P3)
            Dim FS_Support As Double = Return_FS_SoilReinforcement(DS, TempUserCode, MyN, P3)

            MyXML.Add_SimpleEqual(GREEK_PHI, "des.sup", Math.Round(FS_Support, 3), " per code or user preference")

            MyXML.Add_SimpleEqual("b", "geo", Math.Round(maxL, 3), DS.ProjectInfo.UnitL)

            ' A factor that is zero or negative becomes 1, so an unset value leaves the capacity
            ' unchanged instead of zeroing the divisor.
            Dim RCreep As Double
            If (o.RF_C <= 0) Then RCreep = 1 Else RCreep = o.RF_C
            Dim RInstallation As Double
            If (o.RF_D <= 0) Then RInstallation = 1 Else RInstallation = o.RF_D
            Dim RDur As Double
            If (o.RF_I <= 0) Then RDur = 1 Else RDur = o.RF_I
            Dim CapLoss As Double
            ' The stored value is a percentage: 90 becomes 0.9. Zero or negative gives 1, meaning
            ' no loss.
            If (o.CapLoss <= 0) Then CapLoss = 1 Else CapLoss = o.CapLoss / 100

            ' The steel branch never divides by these factors, so for type 8 they are set to 1 and
            ' left out of the report.
            If Me.Type <> 8 Then
                MyXML.Add_SimpleEqual("RF", "c", Math.Round(RCreep, 3), " reduction factor for creep")
                MyXML.Add_SimpleEqual("RF", "i", Math.Round(RDur, 3), " reduction factor for installation")
                MyXML.Add_SimpleEqual("RF", "d", Math.Round(RInstallation, 3), " reduction factor for duration")
            Else
                'in the case of grid-strips creep is not considered
                RCreep = 1
                RInstallation = 1
                RDur = 1
            End If

            Dim pultimL As Double
            Select Case Me.Type

                Case 8
                    MyXML.Add_SimpleText("Support uses steel grid-strip section: " + P3.SteelStrips(Me.Index).Name)

                    MyXML.Add_SimpleEqual("F", "y", Math.Round(P3.SteelStrips(Me.Index).Fy, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitFy + " steel strip or grid yield strength")

                    ' Corrosion settings are read from stage 0 only, whichever stage is being
                    ' designed.
                    If (DS.Staging(0).S(MyN).SheetPileCorrosionSettings.ExamineCorrosion = True) Then
                        MyXML.Add_SimpleEqual("Zinc", "design.life", Math.Round(o.ZincDesignLife, 1), " design life for zinc coating (if provided)")
                        Dim timeZinc As Double = 0
                        If o.UseZincProtection Then
                            timeZinc = o.ZincDesignLife
                            MyXML.Add_SimpleEqual("Zinc", "design.life", timeZinc, " years defined by user")
                        Else
                            MyXML.Add_SimpleEqual("Zinc", "design.life", timeZinc, " years zinc not provided or defined")
                        End If
                        'rust formation
                        Dim timeCorrosion As Double = DS.Staging(0).S(MyN).SheetPileCorrosionSettings.DesignLife - timeZinc

                        ' Corrosion time is design life minus zinc life. For example, 75 years of
                        ' design life with 16 years of zinc leaves 59 years. Without zinc
                        ' protection, the whole design life counts.
                        MyXML.Add_TwoParameterSubtract("Corrosion time after zinc depletion Time", "cor", "Design", "life", "Zinc", "design.life", Math.Round(timeCorrosion, 3), " years")

                        MyXML.Add_SimpleEqual("Corrosion rate in soil r", "steel.loss.soil", Math.Round(DS.Staging(0).S(MyN).SheetPileCorrosionSettings.CorrosionRateSoil, DS.ProjectInfo.RoundDX + 3), DS.ProjectInfo.UnitD + " per year")

                        ' Loss per side is time times rate. For example, 59 years at 0.012 per
                        ' year gives 0.708 in the thickness unit.
                        Dim MaterialLoss = timeCorrosion * DS.Staging(0).S(MyN).SheetPileCorrosionSettings.CorrosionRateSoil

                        MyXML.Add_TwoParameterMultiply("t", "loss", "Time", "cor", "r", "steel.loss.soil", Math.Round(MaterialLoss, DS.ProjectInfo.RoundDX + 3), DS.ProjectInfo.UnitD + " steel loss per side")


                        ' The loss thickness, the report and the rounding digits are passed on,
                        ' and the reduced section area comes back.
                        Dim AreaFinal = P3.SteelStrips(Me.Index).GetAreaWithLoss(MaterialLoss, MyXML, DS.ProjectInfo.RoundDX + 1)

                        MyXML.Add_SimpleEqual("A", "st.final", Math.Round(AreaFinal, DS.ProjectInfo.RoundA), DS.ProjectInfo.UnitA + " final steel strip or grid area")
                        ' ConvFY turns yield stress times area into the force unit used for
                        ' capacities.
                        pultimL = FS_Support * P3.SteelStrips(Me.Index).Fy * AreaFinal * DS.ProjectInfo.ConvFY
                        MyXML.Add_ThreeParameterMultiply("P", "des.STR", GREEK_PHI, "", "F", "y", "A", "st.final", Math.Round(pultimL, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF + " for steel strip")
                    Else
                        pultimL = FS_Support * P3.SteelStrips(Me.Index).Fy * P3.SteelStrips(Me.Index).GetArea() * DS.ProjectInfo.ConvFY
                        MyXML.Add_SimpleEqual("A", "st", Math.Round(P3.SteelStrips(Me.Index).GetArea(), DS.ProjectInfo.RoundA), DS.ProjectInfo.UnitA + " steel strip or grid area")
                        MyXML.Add_ThreeParameterMultiply("P", "des.STR", GREEK_PHI, "", "F", "y", "A", "st", Math.Round(pultimL, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF + " for steel strip")
                    End If

                Case 9
                    ' When the geometric width is 0, the support's S value is used as the width
                    ' instead.
                    If maxL = 0 Then maxL = Me.S

                    MyXML.Add_SimpleText("Support uses geogrid" + P3.GeoGrids(Me.Index).Name)
                    MyXML.Add_SimpleEqual("R", "uls", Math.Round(P3.GeoGrids(Me.Index).ULS), DS.ProjectInfo.UnitWL + " ultimate geogrid strength")

                    MyXML.Add_SimpleEqual("b", "width", Math.Round(maxL, 3), DS.ProjectInfo.UnitL + " reinforcement width")
                    ' Strength per width times width, factored, over the product of reductions.
                    ' For example, 0.75 × 50 × 1 / (1.5 × 1.1 × 1.2) = 37.5 / 1.98 ≈ 18.94.
                    pultimL = FS_Support * P3.GeoGrids(Me.Index).ULS * maxL / (RCreep * RInstallation * RDur)

                    MyXML.Add_FractionTwoByTwo("P", "des.STR", GREEK_PHI, "des.sup", "", "R.uls b", "width", "", "RF.C RF", "i", "", "RF", "d", "", Math.Round(pultimL, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF)

                Case 10
                    'LONG TERM
                    If maxL = 0 Then maxL = Me.S

                    MyXML.Add_SimpleText("Support uses geotextile" + P3.GeoTextiles(Me.Index).Name)
                    MyXML.Add_SimpleEqual("R", "LTS", Math.Round(P3.GeoTextiles(Me.Index).LTS), DS.ProjectInfo.UnitWL + " ultimate longterm geotextile strength")

                    MyXML.Add_SimpleEqual("b", "width", Math.Round(maxL, 3), DS.ProjectInfo.UnitL + " reinforcement width")
                    ' This uses the same formula as the geogrid branch, with long-term strength in
                    ' place of ultimate strength.
                    pultimL = FS_Support * P3.GeoTextiles(Me.Index).LTS * maxL / (RCreep * RInstallation * RDur)


                    MyXML.Add_FractionTwoByTwo("P", "des.STR", GREEK_PHI, "des.sup", "", "R.lts b", "width", "", "RF.C RF", "i", "", "RF", "d", "", Math.Round(pultimL, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF)

            End Select

            'corrosion factor
            If o.UseCapacityLoss Then
                ' This is applied after the type branch, so it scales every type. For any type
                ' other than 8 to 10, pultimL is still 0 here.
                Dim CorrosionFactor As Double = CapLoss
                MyXML.Add_SimpleEqual(GREEK_PHI, "cap.loss", Math.Round(CorrosionFactor, 1), " factor for capacity loss")
                pultimL *= CorrosionFactor
                MyXML.Add_TwoParameterMultiply("P", "des.STR", GREEK_PHI, "cap.loss", "P", "des.STR", Math.Round(pultimL, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF + " design strength adjusted for capacity loss")
            End If

            ' Dividing by the resistance factor removes it but keeps any capacity loss. For
            ' example, 18.94 / 0.75 ≈ 25.25.
            pultimSTR = pultimL / FS_Support

            MyXML.Add_FractionSimple("P", "ult.STR", "", "P", "des.STR", "", "", GREEK_PHI, "des.sup", "", "", Math.Round(pultimSTR, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF)

            Return pultimL

        End Function


    End Class
End Module
